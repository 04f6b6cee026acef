/*
 * A list box that builds each item's look in code and reports clicks on items. For
 * ViewportListInfo items the container gets a horizontal row with the item's image followed by its
 * name. Any other item keeps its default content. On the mouse-up preview, the item under the
 * pointer is found and ItemClickEvent is raised with that item's data.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 视口配置列表: 每项显示图样和名称, 点击一项通知订阅者
    /// </summary>
    public class ZwViewportList : ListBoxBase
    {
        public delegate void ItemClickHandle(object sender, ZwWpfEventArgs e);
        public event ItemClickHandle ItemClickEvent;

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            ViewportListInfo info = item as ViewportListInfo;
            if (info != null)
            {
                StackPanel panel = new StackPanel();
                panel.Orientation = Orientation.Horizontal;
                Image image = new Image();
                image.Source = info.iImage;
                // One unit of space before the image and four between the image and the name.
                image.Margin = new Thickness(1, 0, 4, 0);
                panel.Children.Add(image);
                TextBlock text = new TextBlock();
                text.Text = info.sName;
                text.VerticalAlignment = VerticalAlignment.Center;
                panel.Children.Add(text);
                (element as ListBoxItem).Content = panel;
            }
        }

        protected override void OnPreviewMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnPreviewMouseLeftButtonUp(e);
            // Walks up from the clicked element to its item container; a click on empty space
            // gives null and raises no event.
            ListBoxItem item = ItemsControl.ContainerFromElement(this, e.OriginalSource as DependencyObject) as ListBoxItem;
            if (item != null && ItemClickEvent != null)
            {
                // Subscribers receive the data item, not the ListBoxItem.
                ItemClickEvent(this, new ZwWpfEventArgs(ItemContainerGenerator.ItemFromContainer(item)));
            }
        }
    }
}
