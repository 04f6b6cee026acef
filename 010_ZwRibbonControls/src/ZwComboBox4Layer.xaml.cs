/*
 * A layer combo box whose items show state icons that toggle when clicked. Pressing an icon sets
 * LayerStateBeChanging and marks the press handled. Releasing it then raises
 * PreLayerStateChangeEvent, flips the state chosen by the icon's Tag, flags the layer as modified,
 * raises LayerStateChangeEvent and refreshes the icon's image binding. Switch shows or hides the
 * viewport-freeze column.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 图层下拉框: 每项显示图层的开/冻结/视口冻结/锁定状态及图层名, 点击状态图标切换该状态
    /// </summary>
    public partial class ZwComboBox4Layer : ComboBoxBase
    {
        public static readonly DependencyProperty LayFrozenVisibilityProperty =
            DependencyProperty.Register("LayFrozenVisibility", typeof(Visibility), typeof(ZwComboBox4Layer), new FrameworkPropertyMetadata(Visibility.Collapsed));

        public event ZwEventHandle PreLayerStateChangeEvent;
        public event ZwEventHandle LayerStateChangeEvent;

        //正在切换图层状态: 此时的选择变化不设置当前图层
        public bool LayerStateBeChanging { get; set; }

        public Visibility LayFrozenVisibility
        {
            get { return (Visibility)GetValue(LayFrozenVisibilityProperty); }
            set { SetValue(LayFrozenVisibilityProperty, value); }
        }

        public ZwComboBox4Layer()
        {
            InitializeComponent();
        }

        //模型空间(TILEMODE=1)不显示视口冻结列
        public void Switch(bool bTileMode)
        {
            LayFrozenVisibility = bTileMode ? Visibility.Collapsed : Visibility.Visible;
        }

        private void StateImage_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Marking the press handled stops it routing up to the item, so a click on an icon
            // toggles a state instead of choosing the layer.
            LayerStateBeChanging = true;
            e.Handled = true;
        }

        private void StateImage_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            Image image = sender as Image;
            LayerInfo li = image.DataContext as LayerInfo;
            if (li != null && LayerStateBeChanging)
            {
                ZwWpfEventArgs args = new ZwWpfEventArgs(li);
                if (PreLayerStateChangeEvent != null)
                {
                    PreLayerStateChangeEvent(this, args);
                }

                // The Tag selects the state: 0 on/off, 1 frozen, 2 locked, 5 viewport frozen. Any
                // other integer is still stored in nIndex and marks the layer modified without
                // flipping anything, and a Tag that is not an integer throws here.
                li.nIndex = int.Parse(image.Tag.ToString());
                switch (li.nIndex)
                {
                    case 0:
                        li.IsSwitchOn = !li.IsSwitchOn;
                        break;
                    case 1:
                        li.IsFrozen = !li.IsFrozen;
                        break;
                    case 2:
                        li.IsLocked = !li.IsLocked;
                        break;
                    case 5:
                        li.IsLayFrozen = !li.IsLayFrozen;
                        break;
                }
                li.IsModified = true;

                if (LayerStateChangeEvent != null)
                {
                    LayerStateChangeEvent(this, args);
                }
                image.GetBindingExpression(Image.SourceProperty).UpdateTarget();
            }
            // The flag is cleared on every release. A release with no earlier press on an icon
            // finds the flag false and toggles nothing.
            LayerStateBeChanging = false;
            e.Handled = true;
        }
    }
}
