/*
 * A color combo box. Each item's swatch is painted from its LayerMetaInfo's LayerColor when the
 * swatch loads. The button under the list closes the drop-down and raises DataUpdateEvent with a
 * new, empty LayerMetaInfo, and whoever handles that event chooses the color.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Shapes;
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

        //色块: 颜色记录的字段不能绑定, 在此填充
        private void Swatch_Loaded(object sender, RoutedEventArgs e)
        {
            Rectangle swatch = sender as Rectangle;
            LayerMetaInfo info = swatch.DataContext as LayerMetaInfo;
            if (info != null)
            {
                swatch.Fill = new SolidColorBrush(info.LayerColor);
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // An empty LayerMetaInfo is sent rather than the current item, so handlers can tell
            // this request apart from choosing a listed color.
            ZwWpfEventArgs arg = new ZwWpfEventArgs(new LayerMetaInfo());
            this.IsDropDownOpen = false;
            RaiseEvent(EnumEvent.DataUpdateEvent, arg);
            e.Handled = true;
        }
    }
}
