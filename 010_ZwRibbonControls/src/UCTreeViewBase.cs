/*
 * Gives a TreeView the IZwWpfMsg methods. SendMessage and PostMessage forward their arguments
 * unchanged to a message center, and OnMessage is an empty virtual hook for subclasses to
 * override.
 */
using System.Windows.Controls;
using System.Windows;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    public class UCTreeViewBase:TreeView, IZwWpfMsg
    {
        /// <summary>
        /// Copied from ZwWpfHelp.m_MsgCenter when the instance is built, so if that static field is
        /// reassigned later, existing trees keep the old center.
        /// </summary>
        protected CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

        public virtual void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        public virtual void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        public virtual void OnMessage(MsgType nId, object wParam, object lParam)
        {
        }
     
    }
}
