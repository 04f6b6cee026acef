/*
 * Combo box control whose constructor loads its XAML layout and limits the drop-down list to 310
 * device-independent units tall.
 */
using System.Windows;
using System.Windows.Controls;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwComboBox.xaml 的交互逻辑
    /// </summary>
    public partial class ZwComboBox : ComboBoxBase
    {
        public ZwComboBox()
        {
            this.InitializeComponent();
            this.MaxDropDownHeight = 310;
        }
    }
}
