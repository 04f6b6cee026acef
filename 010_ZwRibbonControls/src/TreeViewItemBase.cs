/*
 * Derives from TreeViewItem and adds nothing beyond calling the base constructor.
 */
using System.Windows.Controls;
using System.Windows;

namespace ZwRibbonControls
{
    public class TreeViewItemBase:TreeViewItem
    {
        public TreeViewItemBase()
            : base()
        {
        }
    }
}
