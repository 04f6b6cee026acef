using System.Windows;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 线宽下拉框: 列出线宽及其图样, 底部按钮请求线宽设置
    /// </summary>
    public partial class ZwComboBox4LineWeight : ComboBoxBase
    {
        private static DependencyProperty BtnNameProperty =
                DependencyProperty.Register("BtnName", typeof(string), typeof(ZwComboBox4LineWeight), new FrameworkPropertyMetadata(null));

        public string BtnName
        {
            get { return (string)GetValue(BtnNameProperty); }
            set { SetValue(BtnNameProperty, value); }
        }

        public ZwComboBox4LineWeight()
        {
            InitializeComponent();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            ZwWpfEventArgs arg = new ZwWpfEventArgs(new LineWeightInfo());
            this.IsDropDownOpen = false;
            RaiseEvent(EnumEvent.DataUpdateEvent, arg);
            e.Handled = true;
        }
    }
}
