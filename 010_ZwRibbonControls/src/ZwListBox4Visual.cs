using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 命名视图列表: 点击一项通知订阅者
    /// </summary>
    public class ZwListBox4Visual : ListBoxBase
    {
        public delegate void ItemClickHandle(object sender, ZwWpfEventArgs e);
        public event ItemClickHandle ItemClickEvent;

        //为 false 时(程序设置当前项), 选择变化不发送
        public bool bCanCurSelSendMsg = true;

        protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonUp(e);
            ListBoxItem item = ItemsControl.ContainerFromElement(this, e.OriginalSource as DependencyObject) as ListBoxItem;
            if (item != null && bCanCurSelSendMsg && ItemClickEvent != null)
            {
                ItemClickEvent(this, new ZwWpfEventArgs(ItemContainerGenerator.ItemFromContainer(item)));
            }
        }
    }
}
