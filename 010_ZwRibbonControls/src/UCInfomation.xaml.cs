/*
 * A WPF user control that shows a title and descriptive text for an item named in a message from
 * the shared message center. The constructor builds the XAML tree, sets the button label from the
 * resource center and subscribes to ID_RGN_1020. OnMessage takes a string payload, compares it
 * case-insensitively with several resource strings, and fills TxtInfoTitle and TxtInfo from the
 * matching branch. UnInit removes that subscription, and SendMessage and PostMessage pass calls
 * through to the same message center.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Animation;
using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// UCInfomation.xaml 的交互逻辑
    /// </summary>
    public partial class UCInfomation : ZwUCBase, ZwRibbonBase.IZwWpfMsg
    {
        #region 温馨提示
        private const string STRING_INFORMATION = "Information";
        #endregion
        #region 频道消息中心
        /// <summary>
        /// Holds the shared static message center from ZwWpfHelp, so the subscribe in Init and the
        /// unsubscribe in UnInit go to the same instance used by other controls.
        /// </summary>
        CWpfMessageCenter m_MsgCenter = ZwRibbonBase.ZwWpfHelp.m_MsgCenter;
        #endregion

        /// <summary>
        /// 构造函数
        /// </summary>
        public UCInfomation()
        {
            // Must run before Init, because Init writes to BtnLabel, which exists only after the
            // XAML has been loaded.
            InitializeComponent();
            Init();
            this.MouseLeftButtonDown += new MouseButtonEventHandler(UCInfomation_MouseLeftButtonDown);
        }

        /// <summary>
        /// Gives the control keyboard focus when it is clicked directly.
        /// </summary>
        void UCInfomation_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Source is the element that raised the click. The control takes focus only when the
            // click lands on the control itself, so clicks on child elements are left to those
            // children.
            if (e.Source.Equals(this))
                this.Focus();
        }

        /// <summary>
        /// 初始化
        /// </summary>
        private void Init()
        {
            //绑定资源
            BtnLabel.Content = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3498", EnumResourceType.String);
            // Left-aligns the label text loaded just above inside the button.
            BtnLabel.HorizontalContentAlignment = HorizontalAlignment.Left;

            //订阅消息
            m_MsgCenter.SubscribeMsg(this, ZwRibbonBase.MsgType.ID_RGN_1020);
        }

        /// <summary>
        /// 撤销
        /// </summary>
        public void UnInit()
        {
            // Matches the SubscribeMsg call in Init with the same message id, so every
            // subscription made at construction can be removed here.
            m_MsgCenter.UnSubscribeMsg(this, ZwRibbonBase.MsgType.ID_RGN_1020);
        }
        #region IMsg 接口

        /// <summary>
        /// Called for subscribed messages. Only ID_RGN_1020 is handled, and any other id falls
        /// through the switch and does nothing.
        /// </summary>
        public void OnMessage(MsgType nId, object wParam, object lParam)
        {

            switch (nId)
            {
                case ZwRibbonBase.MsgType.ID_RGN_1020:
                    // A non-string or null wParam skips the whole block, so both text blocks keep
                    // their current text.
                    if (wParam is string)
                    {
                        // Both fields are cleared first, so a string that matches none of the
                        // checks below leaves the panel blank rather than showing the previous
                        // item.
                        TxtInfoTitle.Text = null;
                        TxtInfo.Text = null;
                        // string.Compare with ignoreCase true returns 0 on a case-insensitive
                        // match. The resource text is looked up again for each message rather than
                        // cached.
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3005", EnumResourceType.String).ToString(), true) == 0)
                        {
                            string str_Text1 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3639", EnumResourceType.String).ToString();
                            string str_Text2 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3707", EnumResourceType.String).ToString();
                            TxtInfoTitle.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3005", EnumResourceType.String).ToString();
                            // Paragraphs are joined with "\n\n", which leaves a blank line between
                            // them. Texts "A" and "B" become "A\n\nB".
                            TxtInfo.Text = str_Text1 + "\n\n" + str_Text2;
                        }
                        // The checks are separate ifs rather than else-if. If two resources held
                        // the same text, every matching block would run, and the last match would
                        // set the final title and body.
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006", EnumResourceType.String).ToString(), true) == 0)
                        {
                            TxtInfoTitle.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006", EnumResourceType.String).ToString();
                            TxtInfo.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3641", EnumResourceType.String).ToString();
                        }
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3015", EnumResourceType.String).ToString(), true) == 0)
                        {
                            string str_TitleText = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3015", EnumResourceType.String).ToString();
                            string str_Text1 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3644", EnumResourceType.String).ToString();
                            string str_Text2 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3645", EnumResourceType.String).ToString();
                            TxtInfoTitle.Text = str_TitleText;
                            TxtInfo.Text = str_Text1 + "\n\n" + str_Text2;
                        }
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016", EnumResourceType.String).ToString(), true) == 0)
                        {
                            // Here the title comes from a different resource id than the string
                            // being compared.
                            TxtInfoTitle.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3722", EnumResourceType.String).ToString();
                            TxtInfo.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3647", EnumResourceType.String).ToString();
                        }
           
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064", EnumResourceType.String).ToString(), true) == 0)
                        {
                            TxtInfoTitle.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3723", EnumResourceType.String).ToString();
                            string str_Text1 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3649", EnumResourceType.String).ToString();
                            string str_Text2 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3708", EnumResourceType.String).ToString();
                            string str_Text3 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3709", EnumResourceType.String).ToString();
                            // Builds three paragraphs with a blank line between each pair:
                            // "A\n\nB\n\nC".
                            TxtInfo.Text = str_Text1 + "\n\n" + str_Text2 + "\n\n" + str_Text3;
                        }
                        // In this branch the body is built from the first and third of the three
                        // fetched strings.
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3677", EnumResourceType.String).ToString(), true) == 0)
                        {
                            TxtInfoTitle.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3724", EnumResourceType.String).ToString();
                            string str_Text1 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3711", EnumResourceType.String).ToString();
                            string str_Text2 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3712", EnumResourceType.String).ToString();
                            string str_Text3 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3713", EnumResourceType.String).ToString();
                            TxtInfo.Text = str_Text1 + "\n\n" + str_Text3;
                        }
                        if (string.Compare(wParam.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3587", EnumResourceType.String).ToString(), true) == 0)
                        {
                            TxtInfoTitle.Text = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3587", EnumResourceType.String).ToString();
                            string str_Text1 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3675", EnumResourceType.String).ToString();
                            string str_Text2 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3720", EnumResourceType.String).ToString();
                            string str_Text3 = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3721", EnumResourceType.String).ToString();
                            TxtInfo.Text = str_Text1 + "\n\n" + str_Text2 + "\n\n" + str_Text3;
                        }
                    }
                    // Ends the ID_RGN_1020 case, whether or not any item string matched.
                    break;
            }
        }

        /// <summary>
        /// 发送数据包
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="oTarget"></param>
        /// <param name="nId"></param>
        /// <param name="wParam"></param>
        /// <param name="lParam"></param>
        public void SendMessage(Object sender, Object oTarget, MsgType nId, Object wParam, Object lParam)
        {
            // Passes the call to the shared message center unchanged. The sender and target come
            // from the caller, not from this control.
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        /// <summary>
        /// 发送消息
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="oTarget"></param>
        /// <param name="nId"></param>
        /// <param name="wParam"></param>
        /// <param name="lParam"></param>
        public void PostMessage(Object sender, Object oTarget, MsgType nId, Object wParam, Object lParam)
        {
            // Passes the call to the shared message center's PostMessage with the same arguments.
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }
        #endregion
    }
}
