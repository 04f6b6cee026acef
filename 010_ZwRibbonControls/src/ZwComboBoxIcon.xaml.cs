using System.Windows;
using System.Windows.Controls;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwComboBoxIcon.xaml에 대한 상호 작용 논리
    /// </summary>
    public partial class ZwComboBoxIcon : ComboBoxBase
    {
        public ZwComboBoxIcon()
        {
            InitializeComponent();
        }
    }
}
