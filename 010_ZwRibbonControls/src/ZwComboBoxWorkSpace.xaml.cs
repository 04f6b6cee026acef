/*
 * Code-behind of a XAML workspace combo box, with three string dependency properties and three
 * click handlers. The constructor must run InitializeComponent to build the XAML-defined content.
 * The save-as handler opens a ZwFrmWSSaveas form as a modal dialog. The other two handlers do no
 * work themselves. They send a message through the SendMessage inherited from ComboBoxBase:
 * MsgSelectWorkSpace with both arguments null, or MsgShowCUIEditor with the string "CUI" as its
 * first argument.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using ZwRibbonBase;
using ZwRibbonControls.CUIControls.ZwFrmWorkspace;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwComboBoxWorkSpace.xaml 的交互逻辑
    /// </summary>
    public partial class ZwComboBoxWorkSpace : ComboBoxBase
    {
        public ZwComboBoxWorkSpace()
        {
            InitializeComponent();
        }

        public string BtnSaveAs
        {
            get { return (string)this.GetValue(BtnSaveAsProperty); }
            set { this.SetValue(BtnSaveAsProperty, value); }
        }
        /// <summary>
        /// Each of the three string properties defaults to null and has no change callback, so
        /// setting one only stores the value.
        /// </summary>
        private static DependencyProperty BtnSaveAsProperty = DependencyProperty.Register("BtnSaveAs", typeof(String), typeof(ZwComboBoxWorkSpace), new FrameworkPropertyMetadata(null));

        public string BtnWSset
        {
            get { return (string)this.GetValue(BtnWSsetProperty); }
            set { this.SetValue(BtnWSsetProperty, value); }
        }
        private static DependencyProperty BtnWSsetProperty = DependencyProperty.Register("BtnWSset", typeof(String), typeof(ZwComboBoxWorkSpace), new FrameworkPropertyMetadata(null));

        public string BtnCUI
        {
            get { return (string)this.GetValue(BtnCUIProperty); }
            set { this.SetValue(BtnCUIProperty, value); }
        }
        private static DependencyProperty BtnCUIProperty = DependencyProperty.Register("BtnCUI", typeof(String), typeof(ZwComboBoxWorkSpace), new FrameworkPropertyMetadata(null));

        private void BtnSaveAs_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            GarreBex.ZwNetBase.ShowModalDialog(new ZwFrmWSSaveas());
        }

        private void BtnWSset_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            // Selecting a workspace is left to whoever handles MsgSelectWorkSpace; this control
            // passes no data with it.
            SendMessage(MsgType.MsgSelectWorkSpace, null, null);
        }

        private void BtnCUI_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            SendMessage(MsgType.MsgShowCUIEditor, "CUI", null);
        }
    }
}
