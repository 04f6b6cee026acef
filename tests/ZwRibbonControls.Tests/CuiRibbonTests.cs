using System;
using System.Collections.Generic;
using CppInteropWrapper;
using Xunit;
using ZwRibbonBase;

namespace ZwRibbonControls.Tests
{
    // What the application ribbon rests on that runs without WPF: the edition it reads from the licence, and the
    // workspace notifications it sends reaching the workspace combo.
    public class CuiRibbonTests
    {
        private class Receiver : IZwWpfMsg
        {
            public List<MsgType> Received = new List<MsgType>();

            public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
            {
            }

            public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
            {
            }

            public void OnMessage(MsgType nId, object wParam, object lParam)
            {
                Received.Add(nId);
            }
        }

        [Fact]
        public void TheRefusingLicenceGivesNoLicensedEdition()
        {
            using (CMCppWrapper wrapper = new CMCppWrapper())
            {
                // decoded as the ribbon does on AC_PC_PRODUCT_TYPE_CHANGE: bit 31 = changed, the rest = the edition
                int nAuthType = wrapper.GetCurrentAuthType();
                Assert.NotEqual(0, nAuthType & unchecked((int)0x80000000));
                Assert.False(Enum.IsDefined(typeof(ProdType), nAuthType & 0xfffffff));
            }
        }

        [Fact]
        public void WorkspaceNotificationsReachTheWorkspaceCombo()
        {
            // the range CreateCustomQuickAccessItem registers the workspace combo for
            Receiver combo = new Receiver();
            ZwWpfHelp.m_MsgCenter.RegistObject(combo, 2001900, 2001901);
            try
            {
                // NotifyExeWorkspace after a change, the settings dialog after saving
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, (MsgType)MSG_ID.IDMSG_UIREACTOR, null, null);
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.AC_PC_RIBBON_WS_SET, null, null);
                Assert.Equal(new List<MsgType> { MsgType.AC_PC_RIBBON_UPDATE_TREE, MsgType.AC_PC_RIBBON_WS_SET }, combo.Received);
            }
            finally
            {
                ZwWpfHelp.m_MsgCenter.UnRegist(combo);
            }
        }
    }
}
