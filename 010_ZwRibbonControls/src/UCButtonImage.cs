/*
 * Wraps an inner image control, imageCtl, in a labelled command button. CUIFile reads and writes
 * go straight to imageCtl. Init copies CommandsGroup into imageCtl and then initializes it. The
 * control subscribes to REFLASH_CURRENTFILE_IMAGE when constructed, and UnInit undoes that
 * subscription and also uninitializes imageCtl.
 */
using System.Windows;
using System.Collections.Generic;
using System.Windows.Controls;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    public partial class UCButtonImage : ZwUCBase, IZwWpfMsg
    {
        /// <summary>
        /// Captures the shared message center from ZwWpfHelp when the field is initialized;
        /// subscriptions and all sends go through this one instance.
        /// </summary>
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

        private const string STRING_BUTTONIMAGE = "Button Image";

        /// <summary>
        /// Stores nothing itself, so the value always reflects imageCtl's current CUIFile.
        /// </summary>
        public ICUIFile CUIFile
        {
            get
            {
                return imageCtl.CUIFile;
            }
            set
            {
                imageCtl.CUIFile = value;
            }
        }

        public List<List<ZwMacroGroup>> CommandsGroup
        {
            get;
            set;
        }

        public UCButtonImage()
        {
            InitializeComponent();
            m_MsgCenter.SubscribeMsg(this, MsgType.REFLASH_CURRENTFILE_IMAGE);
        }

        public void UnInit()
        {
            m_MsgCenter.UnSubscribeMsg(this, MsgType.REFLASH_CURRENTFILE_IMAGE);
            imageCtl.UnInit();
        }

        public void Init()
        {
            CmdBtn.Content = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3496", EnumResourceType.STRING_TABLE);
            CmdBtn.HorizontalContentAlignment = HorizontalAlignment.Left;
            // The list is passed by reference only at this point, so set CommandsGroup before
            // Init; a later reassignment reaches imageCtl only if Init is called again.
            imageCtl.CommandsGroup = CommandsGroup;
            imageCtl.Init();
        }

        public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        public void OnMessage(MsgType nId, object wParam, object lParam)
        {
        }
    }
}
