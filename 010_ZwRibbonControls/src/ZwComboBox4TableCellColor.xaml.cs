/*
 * A WPF combo box, derived from ComboBoxBase, that loads its XAML layout, adds a string dependency
 * property BtnName and passes ribbon messages unchanged to the base class.
 */
using System.Windows;
using System.Windows.Controls;
using ZwRibbonBase;
namespace ZwRibbonControls
{
    /// <summary>
    /// ZwComboBox4TableCellColor.xaml 的交互逻辑
    /// </summary>
    public partial class ZwComboBox4TableCellColor : ComboBoxBase
    {
        #region property :mouse click popup button's name
        /// <summary>
        /// The default is null, so BtnName reads null until XAML, a binding or code sets it.
        /// </summary>
        private static DependencyProperty BtnNameProperty =
                   DependencyProperty.Register("BtnName", typeof(string), typeof(ZwComboBox4TableCellColor),
                   new FrameworkPropertyMetadata(null));

        public string BtnName
        {
            get { return (string)this.GetValue(BtnNameProperty); }
            set { this.SetValue(BtnNameProperty, value); }
        }
        #endregion
        private void Button_Click(object sender, RoutedEventArgs e)
        {
        }
        public ZwComboBox4TableCellColor()
        {
            // Builds the elements declared in the XAML.
            InitializeComponent();
        }
        public override void OnMessage(MsgType nId, object wParam, object lParam)
        {
            // Every message type goes to ComboBoxBase unchanged.
            base.OnMessage(nId, wParam, lParam);
        }
    }
}
