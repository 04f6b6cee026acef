using System.Windows;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 颜色下拉框: 列出颜色, 底部按钮请求选择其他颜色
    /// </summary>
    public partial class ZwComboBox4Color : ComboBoxBase
    {
        private static DependencyProperty BtnNameProperty =
                DependencyProperty.Register("BtnName", typeof(string), typeof(ZwComboBox4Color), new FrameworkPropertyMetadata(null));

        public string BtnName
        {
            get { return (string)GetValue(BtnNameProperty); }
            set { SetValue(BtnNameProperty, value); }
        }

        public ZwComboBox4Color()
        {
            InitializeComponent();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            ZwWpfEventArgs arg = new ZwWpfEventArgs(new LayerMetaInfo());
            this.IsDropDownOpen = false;
            RaiseEvent(EnumEvent.DataUpdateEvent, arg);
            e.Handled = true;
        }
    }
}
