/*
 * Derives from ComboBoxItem and adds nothing; the constructor only calls the base one.
 */
using System.Windows.Controls;
using System.Windows;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    public class ComboBoxItemBase : ComboBoxItem
    {
        public ComboBoxItemBase()
            : base()
        {
        }

    }
}
