/*
 * Drives the property pane's lookup of a ribbon button's command through the shared static message
 * centre ZwWpfHelp.m_MsgCenter. A Pane double records every command object that reaches it. The
 * test sends Msg_DoCmd_Get_MenuMacro_ByID with the MenuMacroID of the first button of the first
 * panel, then checks that the loaded file's matching macro came back as a
 * Msg_ToolBar_CommandChanged message.
 */
using System.Collections.Generic;
using GarreBex;
using Xunit;
using ZwRibbonBase;

namespace GarreBex.Tests
{
    // The CUI editor's property pane over Data/Sample.cuix: it registers for its message range and asks the
    // loaded files for the command of the selected ribbon button by the button's MenuMacroID.
    public class PropertyPaneTests
    {
        /// <summary>
        /// The pane only receives messages, so its SendMessage and PostMessage do nothing.
        /// </summary>
        private class Pane : IZwWpfMsg
        {
            public List<ZwCUIObjectBase> Commands = new List<ZwCUIObjectBase>();

            public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
            {
            }

            public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
            {
            }

            public void OnMessage(MsgType nId, object wParam, object lParam)
            {
                // Only Msg_ToolBar_CommandChanged messages whose wParam is a ZwCUIObjectBase are
                // kept. Other messages in the registered range are ignored.
                if (nId == MsgType.Msg_ToolBar_CommandChanged && wParam is ZwCUIObjectBase)
                    Commands.Add((ZwCUIObjectBase)wParam);
            }
        }

        /// <summary>
        /// Depth-first search: the element itself is returned if it carries a MenuMacroID
        /// attribute, otherwise the first match among its sub-elements in order, and null if there
        /// is none.
        /// </summary>
        private static ZwRibbonElement FirstButton(ZwRibbonElement element)
        {
            if (element.Attrs.ContainsKey("MenuMacroID"))
                return element;
            foreach (ZwRibbonElement sub in element.SubElements)
            {
                ZwRibbonElement button = FirstButton(sub);
                if (button != null)
                    return button;
            }
            return null;
        }

        [Fact]
        public void PaneGetsTheCommandOfARibbonButton()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "PaneSample")));
            ZwRibbonElement button = FirstButton(file.m_Panels[0].Row1);
            Pane pane = new Pane();
            // The pane is registered for ids 2001000 to 2001079 on the static centre. The finally
            // block unregisters it so that no later test sends to a leftover pane.
            ZwWpfHelp.m_MsgCenter.RegistObject(pane, 2001000, 2001079);
            try
            {
                ZwPropertyInfo id = (ZwPropertyInfo)button.GetProperties().m_properties["MenuMacroID"];
                // The id is taken from the button's property list, the same value the pane would
                // show. Sender and target are left null.
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_DoCmd_Get_MenuMacro_ByID, id.value, null);

                // every loaded file answers; this file's answer is its own command
                ZwMenuMacro command = file.m_MenuGroup.MacroGroup[0].Macros.Find(m => m.UID == "ID_Line");
                // Contains is used rather than an exact list, so answers from other files do not
                // fail the test.
                Assert.Contains(command, pane.Commands);
                // The command is read back through the macro's own property list, the path a pane
                // edit would use.
                Assert.Equal("^C^C_line", ((ZwPropertyInfo)command.GetProperties().m_properties["Command"]).value);
            }
            finally
            {
                ZwWpfHelp.m_MsgCenter.UnRegist(pane);
            }
        }
    }
}
