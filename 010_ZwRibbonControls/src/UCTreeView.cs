/*
 * A tree view that registers with a shared message center and keeps a flat list of the items
 * announced to it, which it uses to find, expand, select and scroll to items on request. Items
 * enter the list through ADD_TREEITEM messages, and SELECTED_TREEITEM records the current item.
 * The two location messages search that list, one by ribbon element and panel, the other by header
 * text with wrap-around, and then open the item's ancestors, select it and bring it into view. A
 * right-click selects the item under the pointer and opens its context menu, and dragging near the
 * top or bottom edge scrolls. The subscriptions made in the constructor stay active until UnInit
 * is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZwRibbonBase;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Controls;
using System.Windows;
using ZwRibbonControls.CUIControls;
using System.Windows.Input;

namespace ZwRibbonControls
{
    public partial class UCTreeView : UCTreeViewBase, IZwWpfMsg
    {
        /// <summary>
        /// Bands 20 pixels high along the top and bottom edges, recalculated whenever the size
        /// changes, in which a drag scrolls the view.
        /// </summary>
        Rect m_TopRect;
        Rect m_BottomRect;
        /// <summary>
        /// Set once the scroll viewer loads; while it is null, dragging does not scroll.
        /// </summary>
        ScrollViewer m_view;
        /// <summary>
        /// Items in the order their ADD_TREEITEM messages arrived, with no duplicate check; this
        /// order is the search order for text location.
        /// </summary>
        List<ZwTreeViewItem> m_Items = new List<ZwTreeViewItem>();
        Point p1, p2;
        /// <summary>
        /// Last item reported by SELECTED_TREEITEM; a text search starts from its index.
        /// </summary>
        ZwTreeViewItem m_selected;

        private static DependencyProperty IsRenameProperty = DependencyProperty.Register("IsRename", typeof(bool), typeof(TreeViewItem), new FrameworkPropertyMetadata(false));
        private static DependencyProperty IsMouseOnTopProperty = DependencyProperty.Register("IsMouseOnTop", typeof(bool), typeof(TreeViewItem), new FrameworkPropertyMetadata(false));
        private static DependencyProperty IsMouseOnBottomProperty = DependencyProperty.Register("IsMouseOnBottom", typeof(bool), typeof(TreeViewItem), new FrameworkPropertyMetadata(false));

        public UCTreeView()
        {
            InitializeComponent();
            MouseLeftButtonDown += UCTreeView_MouseLeftButtonDown;
            base.AllowDrop = true;
            base.PreviewDragOver += UCTreeView_PreviewDragOver;
            // Each subscription here is matched by an unsubscribe in UnInit.
            ZwWpfHelp.m_MsgCenter.SubscribeMsg(this, MsgType.ADD_TREEITEM);
            ZwWpfHelp.m_MsgCenter.SubscribeMsg(this, MsgType.NeedToLocationItem2);
            ZwWpfHelp.m_MsgCenter.SubscribeMsg(this, MsgType.SELECTED_TREEITEM);
            ZwWpfHelp.m_MsgCenter.SubscribeMsg(this, MsgType.NeedToLocationItem1);
            this.PreviewMouseRightButtonDown += UCTreeView_PreviewMouseRightButtonDown;
        }

        /// <summary>
        /// Hit-tests by screen Y only: an item is hit when the pointer lies strictly inside the
        /// first 16 pixels below its top. Top-level items are tested in order, and each one's
        /// descendants are searched before the next sibling.
        /// </summary>
        void UCTreeView_PreviewMouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
            Point p = e.GetPosition(this);
            Point p1 = this.PointToScreen(p);
            foreach (ZwTreeViewItem item in this.Items)
            {
                if (item.IsVisible)
                {
                    Point p2 = item.PointToScreen(new Point(0, 0));
                    Point p3 = item.PointToScreen(new Point(0, 16));
                    ZwTreeViewItem item2 = null;
                    if (p1.Y > p2.Y && p1.Y < p3.Y)
                    {
                        item.IsSelected = true;
                        item.Focus();
                        if (item.ContextMenu != null)
                        {
                            item.ContextMenu.IsOpen = true;
                        }
                        break;
                    }
                    else
                    {
                        if (item.Items.Count > 0)
                            item2 = RightMousePointToItem(p1, item);
                        if (item2 != null)
                        {
                            item2.IsSelected = true;
                            item2.Focus();
                            if (item2.ContextMenu != null)
                                item2.ContextMenu.IsOpen = true;
                            break;
                        }
                    }
                }
            }
            // Marked handled even when no item is hit, so the default right-click handling never
            // runs.
            e.Handled = true;
        }

        /// <summary>
        /// Depth-first search of pParent's visible descendants using the same 16-pixel band.
        /// Returns the first match, or null when there is none or pParent is null.
        /// </summary>
        ZwTreeViewItem RightMousePointToItem(Point pt, ZwTreeViewItem pParent)
        {
            ZwTreeViewItem item = null;
            if (pParent == null)
                return item;
            foreach (ZwTreeViewItem item1 in pParent.Items)
            {
                if (item1.IsVisible)
                {
                    Point p2 = item1.PointToScreen(new Point(0, 0));
                    Point p3 = item1.PointToScreen(new Point(0, 16));
                    if (pt.Y > p2.Y && pt.Y < p3.Y)
                    {
                        return item1;
                    }
                    else
                    {
                        if (item1.Items.Count > 0)
                            item = RightMousePointToItem(pt, item1);
                        if (item != null)
                            return item;
                    }
                }
            }
            return item;
        }

        /// <summary>
        /// Stops message delivery to this control and forgets the collected items.
        /// </summary>
        public void UnInit()
        {
            ZwWpfHelp.m_MsgCenter.UnSubscribeMsg(this, MsgType.ADD_TREEITEM);
            ZwWpfHelp.m_MsgCenter.UnSubscribeMsg(this, MsgType.NeedToLocationItem2);
            ZwWpfHelp.m_MsgCenter.UnSubscribeMsg(this, MsgType.SELECTED_TREEITEM);
            ZwWpfHelp.m_MsgCenter.UnSubscribeMsg(this, MsgType.NeedToLocationItem1);
            m_Items.Clear();
        }

        /// <summary>
        /// Forgets the items of the tree shown before (Find searches the items the tree was told of).
        /// </summary>
        public void ClearItems()
        {
            m_Items.Clear();
            m_selected = null;
        }

        void UCTreeView_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
        }

        void UCTreeView_PreviewDragOver(object sender, DragEventArgs e)
        {
            // Dropping is always refused here; the handler only drives auto-scroll.
            e.Effects = DragDropEffects.None;
            Point p = e.GetPosition(this);
            if (m_view != null)
            {
                // Each DragOver event inside a band scrolls one line, so holding the pointer there
                // keeps scrolling.
                if (m_TopRect.Contains(p))
                {
                    m_view.LineUp();
                }
                if (m_BottomRect.Contains(p))
                {
                    m_view.LineDown();
                }
            }

        }
        void UCTreeView_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Takes focus only when the click lands on the control itself rather than on an item
            // inside it.
            if (e.Source.Equals(this))
            {
                Focus();
            }
        }

        void sViewer_Loaded(object sender, RoutedEventArgs e)
        {
            m_view = sender as ScrollViewer;
        }

        /// <summary>
        /// Example: at ActualHeight 300, the bottom band covers Y from 280 to 300.
        /// </summary>
        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);
            m_TopRect.Width = ActualWidth;
            m_TopRect.Height = 20;
            m_TopRect.X = 0;
            m_TopRect.Y = 0;
            m_BottomRect.Width = ActualWidth;
            m_BottomRect.Height = 20;
            m_BottomRect.X = 0;
            m_BottomRect.Y = ActualHeight - 20;
        }
        /// <summary>
        /// Expands from the root downward by recursing to the logical parent before expanding the
        /// item. The image-update message is sent once per level.
        /// </summary>
        void Expend(ZwTreeViewItem item)
        {
            if (item == null)
                return;
            var parent = item.Parent as ZwTreeViewItem;
            if (parent != null)
            {
                Expend(parent);
            }
            item.IsExpanded = true;
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NeedToUpdateCUIControlsTreeViewItemSelectedImage, null, null);
        }

        #region IZwWpfMsg 成员

        void IZwWpfMsg.SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {

        }

        void IZwWpfMsg.PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {

        }
        void IZwWpfMsg.OnMessage(MsgType nId, object wParam, object lParam)
        {
            switch (nId)
            {
                case MsgType.ADD_TREEITEM:
                    // Ignores anything that is not a ZwTreeViewItem.
                    if (wParam == null || !(wParam is ZwTreeViewItem))
                        break;
                    ZwTreeViewItem itemx = wParam as ZwTreeViewItem;
                    m_Items.Add(itemx);
                    break;
                case MsgType.NeedToLocationItem1:
                    if (!(wParam is CUICustomToggleButton) || !(lParam is ZwRibbonPanelSource))
                    {
                        break;
                    }
                    // The button's objData must hold the ribbon element; otherwise nothing is
                    // located.
                    ZwRibbonElement element = (wParam as CUICustomToggleButton).objData as ZwRibbonElement;
                    ZwRibbonPanelSource panelSource = lParam as ZwRibbonPanelSource;
                    if (element == null || panelSource == null)
                        break;
                    // Header is compared by reference with ==, and the first item that also lies
                    // in the given panel wins.
                    ZwTreeViewItem item = m_Items.Find(s => s.Header == element && s.IsInPanel(panelSource));
                    if (item == null)
                        break;
                    Expend(item);
                    item.IsSelected = true;
                    item.BringIntoView();
                    break;
                case MsgType.SELECTED_TREEITEM:
                    // A non-item wParam sets m_selected to null, so the next text search starts
                    // from the first item.
                    m_selected = wParam as ZwTreeViewItem;
                    if (m_selected != null)
                    {
                        SendMessage(null, null, MsgType.RibbonBar_Selected, m_selected.Header, null);
                    }
                    break;
                // Find-next by substring of the header text, using ordinal, case-sensitive
                // Contains. The search runs from the current item to the end, then wraps from 0 up
                // to just before the current item.
                case MsgType.NeedToLocationItem2:
                    if (m_Items.Count == 0)
                        break;
                    // When false, the first match found is skipped as the current position, and
                    // the next match is taken. This flag carries over into the wrapped pass.
                    bool bStart = (bool)lParam;
                    if (wParam == null)
                        break;
                    string name = wParam.ToString();
                    ZwTreeViewItem SelItem = m_selected;
                    if (SelItem == null)
                        SelItem = m_Items[0];
                    int giBegin = m_Items.IndexOf(SelItem);
                    int iBegin = giBegin;
                    bool bFinded = false;
                    for (; iBegin < m_Items.Count; iBegin++)
                    {
                        // Example: headers "Home", "Insert", "Home Tab" with index 0 current and
                        // name "Home". With bStart false, index 0 is skipped and index 2 is
                        // selected; with bStart true, index 0 is selected.
                        if (!string.IsNullOrEmpty(m_Items[iBegin].Header.ToString()) && m_Items[iBegin].Header.ToString().Contains(name))
                        {
                            if (!bStart)
                            {
                                bStart = true;
                                continue;
                            }
                            Expend(m_Items[iBegin]);
                            m_Items[iBegin].IsSelected = true;
                            m_Items[iBegin].BringIntoView();
                            bFinded = true;
                            break;
                        }
                    }
                    iBegin = 0;
                    if (!bFinded)
                    {
                        // The wrapped pass stops before giBegin, so the starting item is not
                        // checked a second time.
                        for (; iBegin < giBegin; iBegin++)
                        {
                            if (!string.IsNullOrEmpty(m_Items[iBegin].Header.ToString()) && m_Items[iBegin].Header.ToString().Contains(name))
                            {
                                if (!bStart)
                                {
                                    bStart = true;
                                    continue;
                                }
                                Expend(m_Items[iBegin]);
                                m_Items[iBegin].IsSelected = true;
                                m_Items[iBegin].BringIntoView();
                                bFinded = true;
                                break;
                            }
                        }
                    }
                    // Sent whether or not a match was found.
                    ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NeedToUpdateCUIControlsTreeViewItemSelectedImage, null, null);
                    break;
                default:
                    break;
            }

        }
        #endregion
    }
}
