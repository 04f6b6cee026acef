/*
 * A combo box derived from ComboBoxBase whose constructor only builds the content defined in its
 * XAML.
 */
using ZwRibbonBase;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Controls.Primitives;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwCmb4VisualStyle.xaml 的交互逻辑
    /// </summary>
    public partial class ZwCmb4VisualStyle : ComboBoxBase
    {
        public ZwCmb4VisualStyle()
        {
            InitializeComponent();
        }

    }
}
