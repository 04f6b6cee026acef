/*
 * Ties one context-menu choice to one list box item as a ribbon command. Execute turns that choice
 * into messages sent through the shared message center, and does nothing when no item was given.
 */
using ZwRibbonBase;
using GarreBex;
using System.Windows.Controls;

namespace ZwRibbonControls
{
    public class ZwListCommandContextMenuCommand : RibbonCommand
    {
        private EnumContextMenu m_MenuCommand;
        private ListBoxItem m_item;

        /// <summary>
        /// Nothing is checked here, so a null item is accepted and only caught when the command
        /// runs.
        /// </summary>
        public ZwListCommandContextMenuCommand(EnumContextMenu eCmd, ListBoxItem item)
        {
            m_MenuCommand = eCmd;
            m_item = item;
        }
        public override void Execute(object parameter)
        {
            if (null == m_item)
            {
                return;
            }

            switch (m_MenuCommand)
            {
                case EnumContextMenu.Cmd_ModifyMacro:
                    ZwMenuMacro pMacro = new ZwMenuMacro(true);
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_RunMenuMacro, pMacro, null);
                    // A mouse-leave message follows the macro request, and the remove case does
                    // the same.
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_Command_MouseLeave, null, null);
                    break;
                case EnumContextMenu.Cmd_DelCommand:
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_TabPanelOperatorSetup, m_item, null);
                    break;
                case EnumContextMenu.Cmd_RemoveFromList:
                    // Unlike the delete case, which passes the item itself, this case passes only
                    // the item's Content.
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_LibraryRemoveMacro, m_item.Content, null);
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_Command_MouseLeave, null, null);
                    break;
                case EnumContextMenu.Cmd_CopyNode:
                    // The item is kept in the shared static copy slot, so it stays there after
                    // this command finishes.
                    ZwUCHelp.m_CopyNode = m_item;
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Msg_ReleaseLibraryCopy, ZwUCHelp.m_CopyNode, null);
                    break;
                // Any other menu value does nothing.
                default:
                    break;
            }

        }
    }
}
