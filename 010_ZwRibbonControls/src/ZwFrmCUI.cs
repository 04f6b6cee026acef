using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// The CUI editor dialog: it hosts CuiMainWnd. OK saves the edited files but the enterprise file (read only); bModiFied tells the caller
    /// whether anything was edited (OK: rebuild the ribbon, Cancel: reload the files).
    /// </summary>
    public class ZwFrmCUI : Form, IZwWpfMsg
    {
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        private ZwCUIMainTree m_MainTree;
        private ElementHost m_Host;
        private CuiMainWnd m_MainWnd;
        private Button btnOK;
        private Button btnCancel;
        // what the editor sends after it changed the files: the commands' SETFILEMODIFIED, a tree item's rename,
        // the preview refresh after a drop or a workspace change, a property chosen in the property grid
        private static readonly MsgType[] m_EditMessages = new MsgType[]
        {
            MsgType.SETFILEMODIFIED, MsgType.MsgNewUI_PanelsRename, MsgType.PreviewUpdate, MsgType.Msg_DoCmd_UpdatePreView,
        };

        /// <summary>
        /// true once an edit was made
        /// </summary>
        public bool bModiFied { get; set; }

        public ZwFrmCUI()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            m_Host = new ElementHost();
            btnOK = new Button();
            btnCancel = new Button();
            SuspendLayout();

            m_Host.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            m_Host.SetBounds(12, 12, 860, 560);
            btnOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOK.Text = "OK";
            btnOK.SetBounds(696, 582, 85, 25);
            btnOK.Click += new EventHandler(btnOK_Click);
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.Text = "Cancel";
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.SetBounds(787, 582, 85, 25);

            ClientSize = new System.Drawing.Size(884, 619);
            Controls.AddRange(new Control[] { m_Host, btnOK, btnCancel });
            CancelButton = btnCancel;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Customize User Interface";
            ResumeLayout(false);
        }

        public void Init(ZwCUIMainTree mainTree)
        {
            m_MainTree = mainTree;
            ZwUCHelp.G_MainTree = mainTree;
            bModiFied = false;
            foreach (MsgType nId in m_EditMessages)
            {
                m_MsgCenter.SubscribeMsg(this, nId);
            }
            m_MainWnd = new CuiMainWnd();
            m_Host.Child = m_MainWnd;
            m_MainWnd.Init(mainTree);
        }

        public void UnInit()
        {
            foreach (MsgType nId in m_EditMessages)
            {
                m_MsgCenter.UnSubscribeMsg(this, nId);
            }
            if (m_MainWnd != null)
            {
                m_MainWnd.UnInit();
                m_Host.Child = null;
                m_MainWnd = null;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (bModiFied && m_MainTree != null)
            {
                foreach (KeyValuePair<ICUIFile, string> file in m_MainTree.CUIFiles)
                {
                    if (file.Key != m_MainTree.EnterpriseCuiFile)
                    {
                        file.Key.Save(file.Value);
                    }
                }
            }
            DialogResult = DialogResult.OK;
            Close();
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
            bModiFied = true;
        }
    }
}
