/*
 * A combo box derived from ComboBoxBase that builds its XAML content and sets the inherited
 * m_bDropDownClosedLostFocus to false.
 */
using ZwRibbonBase;
using System.Windows.Controls;
using System.Windows;
using System.Windows.Controls.Primitives;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwComboBox2.xaml 的交互逻辑
    /// </summary>
    public partial class ZwComboBox2 : ComboBoxBase
    {
        public ZwComboBox2()
        {
            InitializeComponent();
            // Runs after InitializeComponent, so this value overrides whatever the base class set
            // earlier.
            m_bDropDownClosedLostFocus = false;
        }

    }
}
