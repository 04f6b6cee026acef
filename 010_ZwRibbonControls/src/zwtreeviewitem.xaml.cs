/*
 * Tree-view item that mirrors one INode of a ribbon customization model: Init stores the node in
 * Tag and its data in Header, registers the item as the node's entity, subscribes to
 * message-center topics chosen by the header, and builds a context menu that depends on the data
 * type. Loaded creates child items for the node's sub-nodes, or, for the ID_RB3064 and ID_RB3016
 * header nodes, appends items for panels or tabs in the file that the tree does not show yet.
 * Mouse and keyboard handlers drive in-place renaming through IsRename and start drags carrying
 * the Tag node. OnDragOver decides between a sibling insertion and a drop into the item, and
 * OnDrop edits the node model and Items to match. In workspace-custom mode, check boxes edit the
 * tab and toolbar lists of the shared m_tmpWS workspace, and UnInit must be called to drop
 * subscriptions and handlers, recursing into children.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

using System.Windows.Media.TextFormatting;

using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwTreeViewItem.xaml 的交互逻辑
    /// </summary>
    public partial class ZwTreeViewItem : TreeViewItemBase, IZwWpfMsg
    {
        #region dependency property
        /// <summary>
        /// Switched on by F2, by a second click on an already selected item, or by a
        /// SubNodeItemRename message. It is switched off when the text box commits, on Escape, or
        /// by a click on the item. While it is true, OnKeyDown swallows Add and Subtract,
        /// ZwTreeViewItem_KeyDown lets keys bubble, and PreviewMouseMove starts no drag.
        /// </summary>
        private static DependencyProperty IsRenameProperty =
            DependencyProperty.Register("IsRename", typeof(bool), typeof(ZwTreeViewItem), new FrameworkPropertyMetadata(false));
        public bool IsRename
        {
            get
            {
                return (bool)GetValue(IsRenameProperty);
            }
            set
            {
                SetValue(IsRenameProperty, value);
            }
        }

        /// <summary>
        /// Marks the item as a drop-into target: OnDragOver sets it when the payload would become a
        /// child (bIsOk), and clears it when a sibling line is shown instead. OnDrop proceeds only
        /// when this flag or one of the sibling flags is set. OnDragLeave and the end of OnDrop
        /// reset it.
        /// </summary>
        private static DependencyProperty IsDragInProperty =
            DependencyProperty.Register("IsDragIn", typeof(bool), typeof(ZwTreeViewItem), new FrameworkPropertyMetadata(false));
        public bool IsDragIn
        {
            get
            {
                return (bool)GetValue(IsDragInProperty);
            }
            set
            {
                SetValue(IsDragInProperty, value);
            }
        }

        private static DependencyProperty NewNameProperty =
        DependencyProperty.Register("NewName", typeof(string), typeof(ZwTreeViewItem), new FrameworkPropertyMetadata(null));
        public string NewName
        {
            get
            {
                return (string)GetValue(NewNameProperty);
            }
            set
            {
                SetValue(NewNameProperty, value);
            }
        }
        #endregion

        #region public field
        public UCMenuTree Root { get; set; }

        /// <summary>
        /// When true, the context-menu builders add no entries, the Delete and F2 keys do nothing,
        /// PreviewMouseMove starts no drag, and OnDragOver and OnDrop return at once. Children
        /// created in Loaded and AddNode copy the value from their parent.
        /// </summary>
        public bool IsReadOnly { get; set; }
        #endregion
        #region private field
        /// <summary>
        /// Rename text box, captured each time its template part loads. TxtBox_Loaded attaches the
        /// focus and key handlers to that instance.
        /// </summary>
        private TextBox m_txtBox;

        /// <summary>
        /// Label captured in TxtItem_Loaded. UpdateLabel and the MacroNameChanged and
        /// MacroImageChanged cases write its Text, and they return without effect while it is null.
        /// </summary>
        private TextBlock m_block;
        /// <summary>
        /// Public text block captured by InsertTag_Loaded, so other code can reach it.
        /// </summary>
        public TextBlock m_txtTag;
        /// <summary>
        /// Name taken from GetItemText when renaming began. Escape and an illegal name restore it,
        /// and a commit compares against it ignoring case, so a name that changes only in letter
        /// case is not written back.
        /// </summary>
        private string m_text = String.Empty;

        private DataTemplate m_txtTemplate;
        private DataTemplate m_labelTemplate;

        /// <summary>
        /// While true, OnRender paints a one-pixel blue strip along the top edge, marking that a
        /// drop will insert before this item. OnMouseLeave, OnDragLeave and OnDrop clear it.
        /// </summary>
        private bool bDrawLine;

        /// <summary>
        /// Recomputed by GetItemText as whether the parent item's Tag is a ZwRibbonTabNode, meaning
        /// this panel is shown as a reference inside a tab. UpdateNameField uses it to pick the
        /// Text or Name field, and the macro messages use it to decide whether the label changes.
        /// </summary>
        private bool bIsPanelRef;
        /// <summary>
        /// Set in each OnDragOver pass when the payload would be placed before this item as a
        /// sibling. OnDrop reads it to choose between insertion and reordering, and clears it at
        /// the end.
        /// </summary>
        private bool m_bIsBrother;
        private bool m_bIsCousin;
        /// <summary>
        /// Set by the context-menu builders for node kinds that can be deleted or renamed. It gates
        /// the Delete key, and m_bCanRename gates F2 and the click-to-rename gesture.
        /// </summary>
        private bool m_bCanDelete;
        private bool m_bCanRename;
        /// <summary>
        /// Armed on mouse down when the item was already selected, so that the following mouse up
        /// enters rename mode. A click on an unselected item, a double-click, or a click that ends
        /// a rename disarms it.
        /// </summary>
        private bool m_bLButtonUpRename;

        /// <summary>
        /// True while WorkSpaceCustom mode is active, until WorkSpaceNonCustom. In this mode drags
        /// are not started, drops are refused unless this is a workspace item, and
        /// ActiveItemChanged and SelectTreeViewItem are not sent.
        /// </summary>
        private bool m_bBeinCustom;
        /// <summary>
        /// Check box from the template, captured in chkCustom_Loaded. It is made visible only in
        /// custom mode, and only for QAT, tab-root and ribbon-tab nodes.
        /// </summary>
        public CheckBox m_check;

        /// <summary>
        /// Cleared on the ID_RB3016 header item while its click handler updates the child boxes,
        /// and restored afterwards. The tab and toolbar branches of m_check_Click send their
        /// messages only while it is true.
        /// </summary>
        private bool m_bSendMsg = true;

        /// <summary>
        /// Set by Init_WS. Such items accept drops even in custom mode, use the WS selection and
        /// mouse-down handlers, and skip UpdatePanelsNode and UpdateTabNode.
        /// </summary>
        private bool m_bIsWSTreeViewItem;

        /// <summary>
        /// Workspace info shown by this item when it was bound through Init_WS with a
        /// ZwWorkSpaceInfo header.
        /// </summary>
        private ZwWorkSpaceInfo m_curWS;
        /// <summary>
        /// Workspace being edited in custom mode, received with MsgNewExChangeParent or
        /// WorkSpaceCustom. The check-box handlers, RefreshEditTabNode and DeleteFromWorkSpaceItem
        /// change its m_WSInfo lists, and they leave it alone while it is null.
        /// </summary>
        private ZwCUIWorkSpace m_tmpWS;

        /// <summary>
        /// Delete entry of the dialog-launcher menu. GeneratorTreeViewItemContextMenu disables it
        /// when the launcher has no CommandID.
        /// </summary>
        public MenuItem m_dlgDelMenuItem;
        public MenuItem m_DelMenuItem;
        public MenuItem m_NewTabMenuItem;
        public MenuItem m_NewWSMenuItem;
        public MenuItem m_NewRowMenuItem;
        /// <summary>
        /// Paste entry of the last menu built with a stored paste item. It is re-enabled from
        /// ZwUCHelp.GetMenuItemState after each build, and Ctrl+V runs its command with the shared
        /// copy node.
        /// </summary>
        public MenuItem m_PasteMenuItem;

        /// <summary>
        /// Shared message center from ZwWpfHelp. Init, Init_WS and ItemTabContextMenu subscribe
        /// this item to topics, OnMessage receives them, and UnInit unsubscribes.
        /// </summary>
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        #endregion
        /// <summary>
        /// Only the keyboard, right-click and Loaded handlers are attached here. The left-button,
        /// mouse-move and selection handlers are added by Init or Init_WS, so until one of them
        /// runs, the item does not react to clicks or start drags.
        /// </summary>
        public ZwTreeViewItem()
        {
            this.InitializeComponent();

            // Required for WPF to route OnDragOver and OnDrop to this item.
            this.AllowDrop = true;

            this.MouseRightButtonUp += new MouseButtonEventHandler(ZwTreeViewItem_MouseRightButtonUp);
            this.KeyDown += new KeyEventHandler(ZwTreeViewItem_KeyDown);

            this.IsReadOnly = false;
            this.Loaded += new RoutedEventHandler(ZwTreeViewItem_Loaded);
        }

        ~ZwTreeViewItem()
        {
        }

        /// <summary>
        /// Counts the item itself plus each ZwTreeViewItem ancestor reached through Parent. For an
        /// item nested under two tree items it returns 3, and a null argument gives 0.
        /// </summary>
        private int GetItemLevel(ZwTreeViewItem item)
        {
            int nLevel = 0;
            while (item != null)
            {
                nLevel += 1;
                item = item.Parent as ZwTreeViewItem;
            }
            return nLevel;
        }

        /// <summary>
        /// An item that already has children only refreshes the ID_RB3064 or ID_RB3016 header nodes
        /// from the file. A childless item builds one child per sub-node, reusing the entity item a
        /// node already has, so re-raising Loaded does not duplicate existing items.
        /// </summary>
        void ZwTreeViewItem_Loaded(object sender, RoutedEventArgs e)
        {
            if (this.HasItems)
            {
                // Tag is expected to be an INode here, and string data marks a fixed header node
                // whose text comes from the resource center.
                ZwRibbonBase.INode node = this.Tag as ZwRibbonBase.INode;
                if (node.GetData() is string)
                {
                    if (String.Compare(node.GetData().ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064").ToString(), true) == 0)//Panels
                        UpdatePanelsNode();
                    if (node.GetData() is string && String.Compare(node.GetData().ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016").ToString(), true) == 0)//Tab
                        UpdateTabNode();
                }
                return;
            }

            ZwRibbonBase.INode nd = this.Tag as ZwRibbonBase.INode;
            // GetSubNode may return null, in which case no children are built.
            List<ZwRibbonBase.INode> subs = nd.GetSubNode();

            if (subs != null)
            {
                foreach (ZwRibbonBase.INode subNode in nd.GetSubNode())
                {
                    ZwTreeViewItem item = null;
                    if (subNode.GetEntityNode() != null)
                    {
                        item = subNode.GetEntityNode() as ZwTreeViewItem;
                    }
                    else
                    {
                        item = new ZwTreeViewItem();
                    }
                    item.IsReadOnly = this.IsReadOnly;

                    // A reused entity item that already has a logical parent is not added again,
                    // because WPF allows only one parent. Only parentless items are attached.
                    if (item.Parent == null)
                        this.Items.Add(item);

                    // Init runs after the item is added, because GetItemText and
                    // GeneratorTreeViewItemContextMenu inspect Parent to recognize panel
                    // references.
                    item.Init(subNode);
                }
            }
        }

        /// <summary>
        /// Keys raised from descendants, such as the rename text box, are ignored. During a rename,
        /// Subtract and Add are swallowed, so typing them in the box does not collapse or expand
        /// the item through the base TreeViewItem handling.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (!e.Source.Equals(this))
                return;
            if (IsRename)
            {
                if (e.Key == Key.Subtract || e.Key == Key.Add)  //TreeViewItem's virtual function,need remove here.
                    return;
            }
            base.OnKeyDown(e);
        }

        /// <summary>
        /// Acts on Delete, F2, Ctrl+C and Ctrl+V only when the key was raised by this item itself.
        /// At the end, any unhandled key is marked handled unless a rename is in progress, so it
        /// does not bubble to ancestor items.
        /// </summary>
        void ZwTreeViewItem_KeyDown(object sender, KeyEventArgs e)
        {
            if (!e.Source.Equals(this))
                return;
            if (m_bCanDelete && e.Key == Key.Delete && IsSelected && !IsReadOnly)
            {
                // Delete runs the same context-menu command object the menu uses, with its text
                // taken from ID_RB3404, so keyboard and menu deletion share one code path.
                ZwTreeViewItemContextMenuCommand commad = new ZwTreeViewItemContextMenuCommand(this, EnumContextMenu.MenuDelete);
                commad.CommandText = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3404").ToString();//删除(&D)
                commad.Execute(this);
                e.Handled = true;
            }

            if (m_bCanRename && e.Key == Key.F2 && IsSelected && !IsReadOnly)
            {
                IsRename = true;
            }
            //copy
            if (((Keyboard.GetKeyStates(Key.LeftCtrl) & KeyStates.Down) > 0) && e.Key == Key.C ||
                ((Keyboard.GetKeyStates(Key.RightCtrl) & KeyStates.Down) > 0) && e.Key == Key.C)
            {
                // Ctrl+C stores this item in the shared ZwUCHelp.m_CopyNode slot and broadcasts
                // MsgNewUI_KeyDown_Copy. A later Ctrl+V on any item passes that slot to its own
                // paste command.
                ZwUCHelp.m_CopyNode = this;
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MsgNewUI_KeyDown_Copy, this, null);
            }
            //paste
            if (((Keyboard.GetKeyStates(Key.LeftCtrl) & KeyStates.Down) > 0) && e.Key == Key.V ||
                ((Keyboard.GetKeyStates(Key.RightCtrl) & KeyStates.Down) > 0) && e.Key == Key.V)
            {
                // Paste works only after a menu builder has stored a paste entry for this node,
                // and only while GetMenuItemState left that entry enabled.
                if (m_PasteMenuItem != null && m_PasteMenuItem.IsEnabled == true)
                {
                    m_PasteMenuItem.Command.Execute(ZwUCHelp.m_CopyNode);
                }
            }
            // During a rename, keys are left unhandled so they reach the text box.
            if (IsRename == false && !e.Handled)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// 对原生的TreeViewItem的LButtonDown消息做阻挡处理,不允许原生特性[选中时就产生重命名]的出现
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            //必须为空实现，只要e.handle=true,ui命令无法传递TreeViewItem头数据
        }
        /// <summary>
        /// A click that arrives while renaming ends the rename and is consumed. Otherwise a click
        /// on an unselected item focuses it, which selects it in WPF. A click on the selected item
        /// arms rename-on-release and resends the selection messages. Clicks raised by child
        /// elements just end any rename.
        /// </summary>
        void ZwTreeViewItem_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (e.Source.Equals(this))
            {
                m_bLButtonUpRename = false;
                if (this.IsRename)
                {
                    this.IsRename = false;
                    e.Handled = true;
                    return;
                }
                if (!IsSelected)
                {
                    Focus();
                    m_bLButtonUpRename = false;
                }
                else
                {
                    m_bLButtonUpRename = true;
                    NotifyItemSelected();
                }

                // Even click counts toggle expansion and disarm rename, so a double-click never
                // starts renaming. For example ClickCount 2 toggles expansion, while ClickCount 3
                // acts like a single click.
                if (e.ClickCount % 2 == 0)//双击(展开、关闭节点)
                {
                    IsExpanded = !IsExpanded;
                    m_bLButtonUpRename = false;
                }
            }
            else
            {
                IsRename = false;
                return;
            }

            e.Handled = true;
        }

        /// <summary>
        /// Handler attached by Init_WS for workspace-editing items. It selects the item and toggles
        /// expansion like the main handler, but it never touches the rename state.
        /// </summary>
        void ZwTreeViewItem_MouseLeftButtonDown2(object sender, MouseButtonEventArgs e)//创建工作空间生成的treeviewitem
        {
            if (e.Source.Equals(this))
            {
                if (!IsSelected)
                {
                    Focus();
                }
                if (e.ClickCount % 2 == 0)//双击(展开、关闭节点)
                {
                    IsExpanded = !IsExpanded;
                }

                e.Handled = true;
            }
        }

        /// <summary>
        /// Completes the click-to-rename gesture armed on mouse down. It applies only to node kinds
        /// whose menu builder enabled m_bCanRename, and only while the item is still selected.
        /// </summary>
        void ZwTreeViewItem_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (!e.Source.Equals(this))
                return;
            if (m_bCanRename && IsSelected && m_bLButtonUpRename && !IsRename)
            {
                IsRename = true;
            }
        }

        /// <summary>
        /// Starts a copy drag while the left button is held on the selected item. The payload is
        /// the Tag node, which drop targets look up by its runtime type.
        /// </summary>
        void ZwTreeViewItem_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            if (this.m_bBeinCustom)
                return;

            if (IsRename || IsReadOnly)
                return;
            if (e.LeftButton == MouseButtonState.Pressed && IsSelected)
            {
                ZwRibbonBase.INode nd = this.Tag as ZwRibbonBase.INode;
                // Root, header, break, row, context-state and custom-mode node kinds stay where
                // they are and never start a drag.
                if (nd is GarreBex.ZwRootNode ||
                    nd is GarreBex.ZwWSRootNode ||
                    nd is GarreBex.ZwQATRootNode ||
                    nd is GarreBex.ZwTabRootNode ||
                    nd is GarreBex.ZwRibbonNode ||
                    nd is GarreBex.ZwGroupRootNode ||
                    nd is GarreBex.ZwPanelBreakNode ||
                    nd is GarreBex.ZwGroupMainCMDNode ||
                    nd is GarreBex.ZwContextStateRootNode ||
                    nd is GarreBex.ZwContextStateNode || nd is GarreBex.ZwContextStateTabNode || nd is GarreBex.ZwSubRowNode ||
                    nd is GarreBex.ZwWSRootNodeInCustom || nd is GarreBex.ZwTabRootNodeInCustom || nd is GarreBex.ZwQATRootNodeInCustom ||
                    nd is GarreBex.ZwQATItemNodeInCustom || nd is GarreBex.ZwQATNodeInCustom || nd is GarreBex.ZwTabGroupNodeInCustom || nd is GarreBex.ZwGroupRowNode)//不能拖
                {
                    return;
                }
                // DoDragDrop returns only when the drag ends, so the drop target's OnDrop runs
                // inside this call.
                DragDrop.DoDragDrop(sender as ZwTreeViewItem, Tag, DragDropEffects.Copy);
            }
        }

        /// <summary>
        /// Focusing on right-button release lets a right-click move the selection to this item.
        /// During a rename the click is consumed and selection is unchanged.
        /// </summary>
        void ZwTreeViewItem_MouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (e.Source.Equals(this))
            {
                if (IsRename)
                {
                    e.Handled = true;
                    return;
                }

                Focus();
            }
        }

        /// <summary>
        /// Returns the text shown for renaming and name lists. Panels under a tab give their Text,
        /// workspace info gives Name.sText, and anything else gives Header.ToString(). As a side
        /// effect it refreshes bIsPanelRef, which UpdateNameField relies on later.
        /// </summary>
        private string GetItemText()
        {
            string text = String.Empty;

            ZwTreeViewItem item = Parent as ZwTreeViewItem;
            if (item != null)
            {
                // When the parent is not a ZwTreeViewItem, bIsPanelRef keeps its previous value.
                bIsPanelRef = item.Tag is ZwRibbonTabNode;
            }

            if (bIsPanelRef)
            {
                text = (Header as ZwRibbonPanelSource).Text;
            }
            else
            {
                text = Header.ToString();
            }

            if (this.Header is ZwWorkSpaceInfo)
                text = (this.Header as ZwWorkSpaceInfo).Name.sText;

            return text;
        }
        /// <summary>
        /// Collects GetItemText for each direct child, in display order. The loop assumes that
        /// every child in Items is a ZwTreeViewItem.
        /// </summary>
        public List<string> GetSubItemsNameList()
        {
            List<string> list = new List<string>();

            if (Items == null || Items.Count <= 0)
                return list;

            foreach (ZwTreeViewItem item in Items)
            {
                list.Add(item.GetItemText());
            }
            return list;
        }
        /// <summary>
        /// Tries strFormat with nIndex, starting at index, until no child name matches ignoring
        /// case. Example: "Tab{0}" with index 1 and children "tab1" and "Tab2" returns "Tab3". The
        /// caller's index variable is left unchanged.
        /// </summary>
        public string GenerateNewSubItemNameBySequence(string strFormat, ref int index)
        {
            int nIndex = index;
            List<string> list = GetSubItemsNameList();
            while (list.Find(s => { return String.Compare(s, String.Format(strFormat, nIndex), true) == 0; }) != null)
            {
                nIndex++;
            }

            return String.Format(strFormat, nIndex);
        }

        /// <summary>
        /// Seeds the rename box with the current text, selects all of it and takes focus, so typing
        /// replaces the old name. m_text keeps that starting value for Escape and for the change
        /// check.
        /// </summary>
        private void TxtBox_Loaded(object sender, RoutedEventArgs e)
        {
            m_txtBox = sender as TextBox;

            m_text = this.GetItemText();
            m_txtBox.Text = m_text;
            m_txtBox.SelectAll();
            m_txtBox.Focus();

            // Handlers are attached to the box instance that just loaded. Losing keyboard focus is
            // the single commit point for a rename.
            m_txtBox.LostKeyboardFocus += new KeyboardFocusChangedEventHandler(m_txtBox_LostKeyboardFocus);
            m_txtBox.KeyDown += new KeyEventHandler(m_txtBox_KeyDown);
        }
        /// <summary>
        /// Captures the label element and fills it from Header immediately, because messages that
        /// arrive before the template loads cannot reach m_block.
        /// </summary>
        private void TxtItem_Loaded(object sender, RoutedEventArgs e)
        {

            m_block = sender as TextBlock;
            UpdateLabel();

        }

        /// <summary>
        /// Only null or empty names are rejected. Whitespace-only names and names that duplicate a
        /// sibling pass.
        /// </summary>
        private bool IsLegalName(string name)
        {
            if (String.IsNullOrEmpty(name))
                return false;

            return true;
        }

        /// <summary>
        /// A legal name ends the rename and keeps the item selected. The model is written only when
        /// the text differs from m_text ignoring case. An illegal name shows the ID_RB3773 message
        /// with the ID_RB3772 caption, restores the old text and refocuses the box, so the rename
        /// continues.
        /// </summary>
        private void m_txtBox_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            if (IsLegalName(m_txtBox.Text))
            {
                IsRename = false;
                IsSelected = true;
                if (String.Compare(m_text, m_txtBox.Text, true) != 0)
                {
                    UpdateNameField(m_txtBox.Text);
                }
            }
            else
            {
                string msg = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3773").ToString();
                string caption = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3772").ToString();

                MessageBox.Show(msg, caption);
                m_txtBox.Text = m_text;
                m_txtBox.Focus();
                m_txtBox.SelectAll();
            }
        }
        /// <summary>
        /// Enter moves focus to the item itself, which raises LostKeyboardFocus on the box and
        /// commits through that path.
        /// </summary>
        private void m_txtBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return || e.Key == Key.Return)
            {

                this.Focus();
            }
            // Escape restores the old text before leaving rename mode, so any focus loss that
            // follows compares equal to m_text and writes nothing.
            if (e.Key == Key.Escape)
            {
                m_txtBox.Text = m_text;
                IsRename = false;
                IsSelected = true;
            }
        }
        /// <summary>
        /// Writes the new name through UpdateField into the field each data type displays. Name is
        /// used for tabs, panel definitions, QAT items, toolbars and workspaces, and Text for
        /// elements and for panels shown under a tab. Tags that are not ZwMenuNode are ignored and
        /// send no message.
        /// </summary>
        private void UpdateNameField(string sNewName)
        {
            GarreBex.ZwMenuNode node = this.Tag as GarreBex.ZwMenuNode;
            if (node == null)
                return;

            object data = node.GetData();

            if (data is ZwRibbonTabSource)
            {
                (data as ZwRibbonTabSource).UpdateField("Name", sNewName);
            }
            else if (data is ZwRibbonPanelSource)
            {
                // bIsPanelRef comes from the GetItemText call that TxtBox_Loaded made when the
                // rename started.
                if (bIsPanelRef)
                {
                    (data as ZwRibbonPanelSource).UpdateField("Text", sNewName);
                }
                else
                {
                    (data as ZwRibbonPanelSource).UpdateField("Name", sNewName);
                }
            }
            else if (data is ZwRibbonElement)
            {
                (data as ZwRibbonElement).UpdateField("Text", sNewName);
            }
            else if (data is ZwWorkSpaceInfo)
            {
                // The old name is read before the update, because the workspace config is found by
                // that name, ignoring case. Its name is then changed too, so the info and config
                // lists still match by name.
                string sOldName = (data as ZwWorkSpaceInfo).Name.sText;
                (data as ZwWorkSpaceInfo).UpdateField("Name", sNewName);
                ZwWorkSpaceConfig workSpaceConfig = (node.CUIFile as ZwCUIFile).m_WorkSpaceConfig.Find(s =>
                {
                    return String.Compare(s.Name.sText, sOldName, true) == 0;
                });

                if (workSpaceConfig != null)
                    workSpaceConfig.Name.sText = sNewName;
            }
            else if (data is ZwQuickAccessToolbarStandardItem2)
            {
                (data as ZwQuickAccessToolbarStandardItem2).UpdateField("Name", sNewName);
            }
            else if (data is ZwQuickAccessToolbar)
            {
                (data as ZwQuickAccessToolbar).UpdateField("Name", sNewName);
            }
            // Broadcasts the new name and whether a panel reference was renamed, so other views
            // can refresh.
            m_MsgCenter.SendMessage(null, null, MsgType.MsgNewUI_PanelsRename, sNewName, bIsPanelRef);//为界面工作空间节点名称的刷新而发送
        }
        /// <summary>
        /// Clears any insertion line left by a drag when the pointer leaves.
        /// </summary>
        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);

            bDrawLine = false;
            this.InvalidateVisual();
        }

        /// <summary>
        /// The payload counts as a sibling when it carries this node's exact runtime type and has
        /// the same parent node. For example, one tab node dragged onto another tab under the same
        /// root returns true.
        /// </summary>
        private bool bIsBrother(DragEventArgs e)
        {
            ZwRibbonBase.INode nd = this.Tag as ZwRibbonBase.INode;
            if (e.Data.GetDataPresent(nd.GetType()))
            {
                ZwRibbonBase.INode tmp = e.Data.GetData(nd.GetType()) as ZwRibbonBase.INode;
                // Parents are compared by reference.
                if (nd.ParentNode() != tmp.ParentNode())//不兄弟
                    return false;
                else
                    return true;//兄弟
            }
            return false;
        }
        /// <summary>
        /// True only when this item is an element or a standard QAT item directly under a toolbar
        /// item, and the payload carries a ZwMenuMacro. Without a tree-item parent it returns
        /// false.
        /// </summary>
        private bool bIsCousin(DragEventArgs e)
        {
            bool bRet = false;

            ZwTreeViewItem parent = this.Parent as ZwTreeViewItem;
            if (parent == null)
            {
                return bRet;
            }
            if (parent.Header is ZwRibbonBase.ZwQuickAccessToolbar)
            {
                if (this.Header is ZwRibbonBase.ZwRibbonElement || this.Header is ZwRibbonBase.ZwQuickAccessToolbarStandardItem)
                {
                    bRet = e.Data.GetDataPresent(typeof(ZwRibbonBase.ZwMenuMacro));
                }
            }

            return bRet;
        }

        /// <summary>
        /// Checks whether pNode appears on this node's GetNodePath. OnDragOver uses this to refuse
        /// dropping a node onto something beneath it. When RootNode is null, it returns false
        /// without walking the path.
        /// </summary>
        private bool IsSubNode(ZwRibbonBase.INode pNode)
        {
            bool bRet = false;

            ZwRibbonBase.INode me = this.Tag as ZwRibbonBase.INode;
            if (me.RootNode() != null)
            {
                foreach (ZwRibbonBase.INode node in me.GetNodePath())
                {
                    if (node == pNode)
                    {
                        bRet = true;
                        break;
                    }
                }
            }

            return bRet;
        }

        /// <summary>
        /// Runs on each drag movement and decides what a drop would do. m_bIsBrother means insert
        /// before this item and shows the blue line. bIsOk means add into this item and raises
        /// IsDragIn. The choice depends on this node's kind and on the payload type, and OnDrop
        /// later reuses both flags.
        /// </summary>
        protected override void OnDragOver(DragEventArgs e)
        {
            if (IsReadOnly)
                return;
            if (this.m_bBeinCustom && !m_bIsWSTreeViewItem)
                return;

            bool bIsOk = false;
            // Reset on every pass, so a sibling state from an earlier position is not carried into
            // this one.
            m_bIsBrother = false;
            // When the source item's node lies on this node's path, the handler returns without
            // marking the event handled and without changing the flags.
            if (e.Source is ZwTreeViewItem && this.IsSubNode((e.Source as ZwTreeViewItem).Tag as ZwRibbonBase.INode))//拖动节点的子节点不接收
                return;
            if (bIsBrother(e))
            {
                m_bIsBrother = true;
            }
            ZwRibbonBase.INode node = this.Tag as ZwRibbonBase.INode;
            // Command macros dragged in can be added inside QAT, main-command, group-row and
            // sub-row nodes, and inside split buttons. On other elements they become siblings.
            if (e.Data.GetDataPresent(typeof(ZwRibbonBase.ZwMenuMacro)))
            {
                ZwMenuMacro menuMacro = e.Data.GetData(typeof(ZwMenuMacro)) as ZwMenuMacro;
                if (node is GarreBex.ZwQATNode ||
                    node is GarreBex.ZwGroupMainCMDNode ||
                    node is GarreBex.ZwGroupRowNode ||
                    node is GarreBex.ZwSubRowNode)//快速访问工具栏根节点，group主命令节点,添加工具
                {
                    bIsOk = true;
                }
                else if (node is GarreBex.ZwQATItemNode)
                {
                    // A QAT item accepts the macro as a child only when its element is a split
                    // button. An item whose data is not ZwQuickAccessToolbarStandardItem2 gets the
                    // sibling line instead.
                    ZwQuickAccessToolbarStandardItem2 item = node.GetData() as ZwQuickAccessToolbarStandardItem2;
                    if (item != null)
                    {
                        if (String.Compare(item.element.CtrName, "RibbonSplitButton", true) == 0)
                        {
                            m_bIsBrother = false;
                            bIsOk = true;
                        }
                    }
                    else
                    {
                        m_bIsBrother = true;//反应到显示上就是，下面那条线
                    }
                }
                else if (node is GarreBex.ZwMenuItemNode)
                {
                    ZwRibbonElement element = node.GetData() as ZwRibbonElement;
                    if (element != null)
                    {
                        // A split-button menu item accepts the macro inside it, unless the macro
                        // type is CustomControl.
                        if (String.Compare(element.CtrName, "RibbonSplitButton", true) == 0)
                        {
                            // A CustomControl macro is not accepted inside a split button, and it
                            // cannot become a sibling of an item nested in a menu item either. It
                            // still becomes a sibling at other levels.
                            if (String.Compare(menuMacro.Macro.type, "CustomControl", true) != 0)
                                bIsOk = true;
                        }
                        else if (node.ParentNode() is ZwMenuItemNode)
                        {
                            if (String.Compare(menuMacro.Macro.type, "CustomControl", true) != 0)
                                m_bIsBrother = true;
                        }
                        else
                        {
                            m_bIsBrother = true;
                        }
                    }
                }
                
            }
            else if (e.Data.GetDataPresent(typeof(GarreBex.ZwRibbonGroupNode)))
            {
                // A dragged panel group becomes a sibling of a tab-group node, or a child of a
                // ribbon tab node.
                if (node is GarreBex.ZwTabGroupNode)
                    m_bIsBrother = true;
                else if (node is GarreBex.ZwRibbonTabNode)
                    bIsOk = true;
            }
            else if (e.Data.GetDataPresent(typeof(GarreBex.ZwSubPanelNode)))
            {
                // A sub-panel and a menu item may swap places only when both share the same parent
                // node.
                if (node is GarreBex.ZwMenuItemNode)
                {
                    ZwRibbonBase.INode tmp = e.Data.GetData(typeof(GarreBex.ZwSubPanelNode)) as ZwRibbonBase.INode;
                    if (tmp != null)
                    {
                        if (tmp.ParentNode() == node.ParentNode())
                            m_bIsBrother = true;
                    }

                }
            }
            else if (e.Data.GetDataPresent(typeof(GarreBex.ZwMenuItemNode)))
            {
                if (node is GarreBex.ZwSubPanelNode)
                {
                    ZwRibbonBase.INode tmp = e.Data.GetData(typeof(GarreBex.ZwMenuItemNode)) as ZwRibbonBase.INode;
                    if (tmp != null)
                    {
                        if (tmp.ParentNode() == node.ParentNode())
                            m_bIsBrother = true;
                    }

                }
            }

            // The sibling line is shown with a copy effect, and drop-into highlighting is removed
            // from this item.
            if (m_bIsBrother)
            {
                bDrawLine = true;
                this.InvalidateVisual();
                ZwTreeViewItem tvi = ZwWpfHelp.FindVisualParent<ZwTreeViewItem>(this);
                // The parent's IsDragIn is cleared when a visual ZwTreeViewItem ancestor exists,
                // so the parent stops looking like the target once the pointer moves onto its
                // child.
                if (tvi != null && (bool)this.Parent.GetValue(IsDragInProperty))
                {
                    this.Parent.SetValue(IsDragInProperty, false);
                }
                this.IsDragIn = false;
                e.Effects = DragDropEffects.Copy;
            }
            else if (bIsOk)
            {
                e.Effects = DragDropEffects.Copy;
                this.IsDragIn = true;
            }
            // The event is marked handled in every case that reaches here, so ancestor items do
            // not reevaluate the same drag.
            e.Handled = true;
            base.OnPreviewDragOver(e);
        }
        /// <summary>
        /// Removes both drag indicators when the pointer leaves without dropping.
        /// </summary>
        protected override void OnDragLeave(DragEventArgs e)
        {
            this.IsDragIn = false;
            base.OnDragLeave(e);
            bDrawLine = false;
            this.InvalidateVisual();
        }

        private void InsertTag_Loaded(object sender, RoutedEventArgs e)
        {
            m_txtTag = sender as TextBlock;
        }
        /// <summary>
        /// Builds a large command button whose UID and MenuMacroID both carry the macro UID, and
        /// whose Text is the macro name.
        /// </summary>
        private ZwRibbonBase.ZwRibbonElement CreateButton(ZwRibbonBase.ZwMenuMacro macro)
        {
            ZwRibbonBase.ZwRibbonElement newElement = new ZwRibbonBase.ZwRibbonElement();
            newElement.Attrs.Add("UID", macro.UID);
            newElement.Attrs.Add("Id", "RibbonCommandButton");
            newElement.Attrs.Add("Text", macro.Macro.Name.sText);
            newElement.Attrs.Add("ButtonStyle", "LargeWithText");
            newElement.Attrs.Add("MenuMacroID", macro.UID);

            return newElement;
        }
        /// <summary>
        /// Fills a new element from a macro. Custom macros become RibbonControl elements with
        /// DisplayMode, MinWidth and Id taken from the macro. Others become large
        /// RibbonCommandButton elements. Objects that are not elements are ignored, and the
        /// attributes are added, so the element is expected not to have them yet.
        /// </summary>
        private void InitNewCommand(object obj, ZwRibbonBase.ZwMenuMacro macro)
        {
            if (!(obj is ZwRibbonBase.ZwRibbonElement))
                return;
            ZwRibbonBase.ZwRibbonElement element = obj as ZwRibbonBase.ZwRibbonElement;
            element.Attrs.Add("UID", macro.UID);

            element.Attrs.Add("Text", macro.Macro.Name.sText);

            element.Attrs.Add("MenuMacroID", macro.UID);
            if (macro.Macro is ZwRibbonBase.ZwCustomMacro)
            {
                element.CtrName = "RibbonControl";
                element.Attrs.Add("DisplayMode", (macro.Macro as ZwCustomMacro).DisplayMode);
                element.Attrs.Add("MinWidth", (macro.Macro as ZwCustomMacro).MinWidth.ToString());
                element.Attrs.Add("Id", (macro.Macro as ZwCustomMacro).Id);
            }
            else
            {
                element.CtrName = "RibbonCommandButton";
                element.Attrs.Add("ButtonStyle", "LargeWithText");
                element.Attrs.Add("Id", "RibbonCommandButton");
            }
            element.Attrs.Add("KeyTip", "");
        }
        /// <summary>
        /// Applies the drop that OnDragOver prepared. Macro payloads create new model nodes and
        /// elements plus a matching child or sibling item. A payload of this node's own type
        /// reorders siblings. Panel-group payloads create tab-group nodes. Mixed sub-panel and
        /// menu-item payloads swap places. Branches that change something send EntityItemState and
        /// PreviewUpdate to redraw connector lines and the preview.
        /// </summary>
        protected override void OnDrop(DragEventArgs e)
        {
            if (IsReadOnly)
                return;
            if (this.m_bBeinCustom && !m_bIsWSTreeViewItem)
                return;

            // Nothing is changed unless OnDragOver marked this item as an into-target or sibling
            // target.
            if (!this.IsDragIn && !m_bIsBrother && !m_bIsCousin)
            {
                return;
            }

            ZwRibbonBase.INode node = this.Tag as ZwRibbonBase.INode;
            if (node == null)
                return;
            ZwRibbonBase.INode nd = null;
            // The new tree item is created up front. Branches that add no node leave it
            // unattached.
            ZwTreeViewItem treeviewItem = new ZwTreeViewItem();

            if (e.Data.GetDataPresent(typeof(ZwRibbonBase.ZwMenuMacro)))
            {
                ZwMenuMacro menuMacro = e.Data.GetData(typeof(ZwMenuMacro)) as ZwMenuMacro;

                if (menuMacro == null)
                    return;
                // Not a sibling drop, so the macro is added inside this node according to its
                // kind.
                if (!this.m_bIsBrother)
                {
                    if (node is GarreBex.ZwQATNode)
                    {
                        // CreateNode makes the QAT item node. Its
                        // ZwQuickAccessToolbarStandardItem2 data is also appended to the toolbar's
                        // Items, so the file model lists the new item.
                        nd = (node as GarreBex.ZwMenuNode).CreateNode<ZwQuickAccessToolbarStandardItem2, ZwQATItemNode>(false);

                        ZwQuickAccessToolbarStandardItem2 item = nd.GetData() as ZwQuickAccessToolbarStandardItem2;

                        ZwRibbonElement element = new ZwRibbonElement();
                        this.InitNewCommand(element, menuMacro);
                        item.element = element;

                        ((node.GetData()) as ZwQuickAccessToolbar).Items.Add(item);
                    }
                    else if (node is GarreBex.ZwGroupMainCMDNode)
                    {
                        // A main-command node only records the macro UID as the launcher's
                        // CommandID. No node or tree item is created, which the check after this
                        // chain relies on.
                        RenviVelLauncher dlglancher = node.GetData() as RenviVelLauncher;
                        dlglancher.CommandID = menuMacro.UID;
                    }
                    else if (node is GarreBex.ZwGroupRowNode)
                    {
                        // The new menu-item node is added to this row node before its element data
                        // is set.
                        nd = new ZwMenuItemNode((node as GarreBex.ZwMenuNode).CUIFile);
                        node.Add(nd);
                        ZwRibbonElement element = new ZwRibbonElement();
                        this.InitNewCommand(element, menuMacro);
                        nd.SetData(element);

                        // Row-node data wraps either a ZwRibbonRow, whose first sub-element
                        // receives the new element, or an element that receives it directly.
                        object data = ((node.GetData()) as ZwRibbonRowNodeData).data;
                        if (data is ZwRibbonRow)
                            (data as ZwRibbonRow).SubElements[0].SubElements.Add(element);
                        else
                            (data as ZwRibbonElement).SubElements.Add(element);
                    }
                    else if (node is GarreBex.ZwSubRowNode)
                    {
                        nd = new ZwMenuItemNode((node as GarreBex.ZwMenuNode).CUIFile);
                        node.Add(nd);
                        ZwRibbonElement element = new ZwRibbonElement();
                        this.InitNewCommand(element, menuMacro);
                        nd.SetData(element);

                        object data = ((node.GetData()) as ZwRibbonRowNodeData).data;
                        (data as ZwRibbonElement).SubElements.Add(element); 
                    }
                    else if (node is GarreBex.ZwMenuItemNode)
                    {
                        // CustomControl macros are never nested into a menu item, and nd stays
                        // null in that case.
                        if (String.Compare(menuMacro.Macro.type, "CustomControl", true) != 0)
                        {
                            nd = new ZwMenuItemNode((node as GarreBex.ZwMenuNode).CUIFile);
                            node.Add(nd);

                            ZwRibbonElement element = new ZwRibbonElement();
                            this.InitNewCommand(element, menuMacro);
                            nd.SetData(element);
                            (node.GetData() as ZwRibbonElement).SubElements.Add(element);

                            // When the new element is the first sub-element and the parent has
                            // image attributes, the parent takes the macro's images. For example,
                            // the first command dropped into an empty split button supplies the
                            // button's icons.
                            int index = (node.GetData() as ZwRibbonElement).SubElements.IndexOf(element);
                            
                            if ((node.GetData() as ZwRibbonElement).Attrs.Keys.Contains("LargeImage") && index == 0)
                            {
                                (node.GetData() as ZwRibbonElement).Attrs["LargeImage"] = menuMacro.Macro.sLargeImage;
                            }
                            if ((node.GetData() as ZwRibbonElement).Attrs.Keys.Contains("SmallImage") && index == 0)
                            {
                                (node.GetData() as ZwRibbonElement).Attrs["SmallImage"] = menuMacro.Macro.sSmallImage;
                            }
                        }
                    }
                    else if (node is GarreBex.ZwQATItemNode)
                    {
                        // Nesting into a QAT item appends the element to the item's own element.
                        // An empty SmallImage is filled first, then, when the new element is the
                        // first one, both images are overwritten from the macro.
                        ZwQuickAccessToolbarStandardItem item = (node.GetData()) as ZwQuickAccessToolbarStandardItem;
                        nd = new ZwMenuItemNode((node as GarreBex.ZwMenuNode).CUIFile);
                        node.Add(nd);

                        ZwRibbonElement element = new ZwRibbonElement();
                        this.InitNewCommand(element, menuMacro);
                        nd.SetData(element);

                        (item as ZwQuickAccessToolbarStandardItem2).element.SubElements.Add(element);

                        ZwQuickAccessToolbarStandardItem2 temp = item as ZwQuickAccessToolbarStandardItem2;
                        if (temp != null)
                        {
                            if (temp.element.Attrs.Keys.Contains("SmallImage"))
                            {
                                if (temp.element.Attrs["SmallImage"] == null || String.IsNullOrEmpty(temp.element.Attrs["SmallImage"].ToString()))
                                {
                                    temp.element.Attrs["SmallImage"] = menuMacro.Macro.sSmallImage;
                                }
                            }
                        }

                        int index = temp.element.SubElements.IndexOf(element);
                        if (temp.element.Attrs.Keys.Contains("LargeImage") && index == 0)
                        {
                            temp.element.Attrs["LargeImage"] = menuMacro.Macro.sLargeImage;
                        }
                        if (temp.element.Attrs.Keys.Contains("SmallImage") && index == 0)
                        {
                            temp.element.Attrs["SmallImage"] = menuMacro.Macro.sSmallImage;
                        }
                    }
                    // Every branch except the main-command one is expected to have produced nd.
                    // The new item is added as a child before Init, so Init can see its parent.
                    if (!(node is GarreBex.ZwGroupMainCMDNode))
                    {
                        this.Items.Add(treeviewItem);
                        treeviewItem.Init(nd);
                    }
                }
                else
                {
                    // Sibling drop: a new QAT-item or menu-item node is inserted before this node
                    // in its parent node, and later the new tree item is inserted at this item's
                    // index, so tree order and model order agree.
                    if (node is GarreBex.ZwQATItemNode)
                    {
                        nd = new ZwQATItemNode((node as GarreBex.ZwMenuNode).CUIFile);
                        ZwQuickAccessToolbarStandardItem2 item = new ZwQuickAccessToolbarStandardItem2();
                        nd.SetData(item);
                        ZwRibbonElement element = new ZwRibbonElement();
                        this.InitNewCommand(element, menuMacro);
                        item.element = element;

                        // Insert(nd, node) places the new node in front of this node.
                        node.ParentNode().Insert(nd, node);
                    }
                    else if (node is GarreBex.ZwMenuItemNode)
                    {
                        nd = new ZwMenuItemNode((node as GarreBex.ZwMenuNode).CUIFile);
                        ZwRibbonElement element = new ZwRibbonElement();
                        this.InitNewCommand(element, menuMacro);
                        nd.SetData(element);

                        node.ParentNode().Insert(nd, node);
                        int index = node.ParentNode().IndexOf(nd);
                        // When the new node becomes the first child of a menu item, that parent
                        // element takes the macro's small and large images wherever it already has
                        // those attributes.
                        if (index == 0 && node.ParentNode() is ZwMenuItemNode)
                        {
                            var macroData = node.ParentNode().GetData() as ZwRibbonElement;
                            if (macroData.Attrs.Keys.Contains("SmallImage"))
                            {
                                (macroData as ZwRibbonElement).Attrs["SmallImage"] = menuMacro.Macro.sSmallImage;
                            }
                            if (macroData.Attrs.Keys.Contains("LargeImage"))
                            {
                                (macroData as ZwRibbonElement).Attrs["LargeImage"] = menuMacro.Macro.sLargeImage;
                            }
                        }

                    }
                    // Assumes a ZwTreeViewItem parent. Inserting at this item's index pushes this
                    // item down one place, below the new item.
                    int nIndex = (this.Parent as ZwTreeViewItem).Items.IndexOf(this);
                    (this.Parent as ZwTreeViewItem).Items.Insert(nIndex, treeviewItem);
                    treeviewItem.Init(nd);
                }

                //刷新
                SendMessage(this, null, MsgType.EntityItemState, null, null);
                SendMessage(null, null, MsgType.PreviewUpdate, null, null);
            }
            else if (e.Data.GetDataPresent(this.Tag.GetType()))
            {
                // The payload has this node's own runtime type. Dropping a node onto itself only
                // clears the indicators and returns. Any other node is reordered only when it was
                // judged a sibling.
                ZwRibbonBase.INode drag = e.Data.GetData(this.Tag.GetType()) as ZwRibbonBase.INode;
                if (drag == node)
                {
                    if (m_bIsBrother)
                    {
                        this.bDrawLine = false;
                        this.InvalidateVisual();
                        m_bIsBrother = false;
                    }
                    this.IsDragIn = false;
                    e.Handled = true;
                    base.OnDrop(e);
                    return;
                }
                else
                {
                    // Parent node of the drop target. As siblings, it is also the dragged node's
                    // parent.
                    ZwRibbonBase.INode parent = node.ParentNode();
                    if (m_bIsBrother)
                    {
                        ZwTreeViewItem tvi = this.Parent as ZwTreeViewItem;
                        ZwTreeViewItem tvis = FindChildItem(this.Parent as ZwTreeViewItem, drag);
                        if (tvis == null || drag == null)
                            return;

                        // For these kinds the dragged node and its tree item are removed, then
                        // reinserted before this node and item. The item index is read after the
                        // removal, so it points at this item's current position.
                        if (node is ZwWSNode || node is ZwQATNode || node is ZwQATItemNode || node is ZwTabGroupNode || node is ZwTabNodeInCustom || node is GarreBex.ZwMenuItemNode)
                        {
                            parent.ReMove(drag);
                            tvi.Items.Remove(tvis);
                            int nIndex = tvi.Items.IndexOf(this);
                            parent.Insert(drag, node);
                            tvi.Items.Insert(nIndex, tvis);

                            //拖拽后进行Macro图文监视（兄弟）
                            if (node is GarreBex.ZwMenuItemNode)
                            {
                                // After the move, if the dragged element is now first under a menu
                                // item, its macro is looked up by the element's UID in the file,
                                // and the parent element takes that macro's images. Elements
                                // without a UID end the drop here, before the refresh messages.
                                int index = node.ParentNode().IndexOf(drag);
                                if (index == 0 && node.ParentNode() is ZwMenuItemNode)
                                {
                                    ZwRibbonElement itemEle = (drag.GetData()) as ZwRibbonElement;
                                    if (!itemEle.Attrs.Keys.Contains("UID"))
                                    {
                                        return;
                                    }
                                    ZwMenuMacro MenuMacro = ((node as ZwMenuNode).CUIFile as ZwCUIFile).GetMacroById(itemEle.Attrs["UID"].ToString());

                                    if (MenuMacro != null)
                                    {
                                        ZwRibbonElement element = (node.ParentNode().GetData()) as ZwRibbonElement;
                                        if (element.Attrs.Keys.Contains("SmallImage"))//赋予小图
                                        {
                                            (element as ZwRibbonElement).Attrs["SmallImage"] = MenuMacro.Macro.sSmallImage;
                                        }
                                        if (element.Attrs.Keys.Contains("LargeImage"))//赋予大图
                                        {
                                            (element as ZwRibbonElement).Attrs["LargeImage"] = MenuMacro.Macro.sLargeImage;
                                        }
                                    }
                                }
                            }

                        }
                        else if (node is ZwRibbonTabNode)
                        {
                            (parent as ZwTabRootNode).ExChangeNode(drag, node);
                            // Tabs, panels and row children are swapped in the model by the
                            // parent's ExChangeNode, and only the tree item is moved in front of
                            // this item.
                            tvi.Items.Remove(tvis);
                            int nIndex = tvi.Items.IndexOf(this);
                            tvi.Items.Insert(nIndex, tvis);
                        }
                        else if (node is ZwRibbonGroupNode)
                        {
                            (parent as ZwGroupRootNode).ExChangeNode(drag, node);
                            tvi.Items.Remove(tvis);
                            int nIndex = tvi.Items.IndexOf(this);
                            tvi.Items.Insert(nIndex, tvis);
                        }
                        else if (node is ZwSubPanelNode || node is ZwMenuItemNode)
                        {
                            (parent as ZwGroupRowNode).ExChangeNode(drag, node);
                            tvi.Items.Remove(tvis);
                            int nIndex = tvi.Items.IndexOf(this);
                            tvi.Items.Insert(nIndex, tvis);
                        }



                        // The moved item is selected so it stays in view as the current item.
                        if (tvis != null)
                        {
                            tvis.IsSelected = true;
                        }
                    }

                    SendMessage(this, null, MsgType.EntityItemState, null, null);
                    SendMessage(null, null, MsgType.PreviewUpdate, null, null);
                }
            }
            else if (node is ZwRibbonTabNode && e.Data.GetDataPresent(typeof(ZwRibbonGroupNode)))//工作空间制作拖拽Panels进入Tab
            {
                // A panel dropped onto a tab: a ZwTabGroupNode takes the panel source as data, a
                // panel reference with the panel UID is appended to the tab's pPanels, and a child
                // item is added.
                ZwRibbonBase.INode drag = e.Data.GetData(typeof(ZwRibbonGroupNode)) as ZwRibbonBase.INode;
                nd = new ZwTabGroupNode((this.Tag as ZwMenuNode).CUIFile);
                ZwRibbonPanelSourceReference spanelRef = new ZwRibbonPanelSourceReference();//创造一个panelRef加入到Tab的Source下的pPanels
                ZwRibbonPanelSource tPanel = drag.GetData() as ZwRibbonPanelSource;
                spanelRef.PanelId = tPanel.UID;
                nd.SetData(tPanel);//创造一个tab下面的节点TabGroup

                ZwRibbonTabSource tabSource = (node.GetData() as ZwRibbonTabSource);
                tabSource.pPanels.Add(spanelRef);
                this.Items.Add(treeviewItem);
                treeviewItem.Init(nd);

                SendMessage(this, null, MsgType.EntityItemState, null, null);
                SendMessage(null, null, MsgType.PreviewUpdate, null, null);
            }
            else if (node is ZwTabGroupNode && e.Data.GetDataPresent(typeof(ZwRibbonGroupNode)))//工作空间制作兄弟panel
            {
                // A panel dropped onto a tab group: a new tab-group node is inserted before this
                // node in its parent, and its item is inserted before this item.
                ZwRibbonBase.INode drag = e.Data.GetData(typeof(ZwRibbonGroupNode)) as ZwRibbonBase.INode;
                nd = new ZwTabGroupNode((this.Tag as ZwMenuNode).CUIFile);
                ZwRibbonPanelSourceReference spanelRef = new ZwRibbonPanelSourceReference();
                ZwRibbonPanelSource tPanel = drag.GetData() as ZwRibbonPanelSource;
                spanelRef.PanelId = tPanel.UID;
                nd.SetData(tPanel);//创造一个tab下面的节点TabGroup

                node.ParentNode().Insert(nd, node);

                ZwTreeViewItem tvi = this.Parent as ZwTreeViewItem;
                int nIndex = tvi.Items.IndexOf(this);
                tvi.Items.Insert(nIndex, treeviewItem);
                treeviewItem.Init(nd);//创建panelNode

                SendMessage(this, null, MsgType.EntityItemState, null, null);
                SendMessage(null, null, MsgType.PreviewUpdate, null, null);
            }
            else if (m_bIsBrother)//拖拽排序
            {
                // Remaining sibling case: a menu item and a sub-panel within the same row swap
                // places. The payload is read as whichever of the two types it carries.
                ZwRibbonBase.INode parent = node.ParentNode();
                ZwRibbonBase.INode drag = null;
                if (e.Data.GetDataPresent(typeof(GarreBex.ZwMenuItemNode)))
                    drag = e.Data.GetData(typeof(GarreBex.ZwMenuItemNode)) as ZwRibbonBase.INode;
                else if (e.Data.GetDataPresent(typeof(GarreBex.ZwSubPanelNode)))
                    drag = e.Data.GetData(typeof(GarreBex.ZwSubPanelNode)) as ZwRibbonBase.INode;
                ZwTreeViewItem tvi = this.Parent as ZwTreeViewItem;
                ZwTreeViewItem tvis = FindChildItem(this.Parent as ZwTreeViewItem, drag);
                if (tvis == null || drag == null)
                    return;

                // Only a mixed pair swaps. Same-type pairs were already handled by the own-type
                // branch.
                if (node is ZwSubPanelNode && drag is ZwMenuItemNode ||
                    node is ZwMenuItemNode && drag is ZwSubPanelNode)
                {
                    (parent as ZwGroupRowNode).ExChangeNode(drag, node);
                    tvi.Items.Remove(tvis);
                    int nIndex = tvi.Items.IndexOf(this);
                    tvi.Items.Insert(nIndex, tvis);
                }

                if (tvis != null)
                {
                    tvis.IsSelected = true;
                }


                SendMessage(this, null, MsgType.EntityItemState, null, null);
                SendMessage(null, null, MsgType.PreviewUpdate, null, null);
            }
            // Cleanup on every path that reaches the end, so the line and highlight never outlive
            // the drop.
            if (m_bIsBrother)
            {
                this.bDrawLine = false;
                this.InvalidateVisual();
                m_bIsBrother = false;
            }
            this.IsDragIn = false;
            e.Handled = true;
            base.OnDrop(e);
        }

        /// <summary>
        /// Finds the direct child whose Tag is pNode, comparing references. It returns null when no
        /// child matches or when either argument is null.
        /// </summary>
        private ZwTreeViewItem FindChildItem(ZwTreeViewItem pParent, ZwRibbonBase.INode pNode)
        {
            ZwTreeViewItem itemChild = null;

            if (pParent == null || pNode == null)
                return itemChild;

            foreach (ZwTreeViewItem item in pParent.Items)
            {
                if (item.Tag == pNode)
                {
                    itemChild = item;
                    break;
                }
            }

            return itemChild;
        }
        /// <summary>
        /// Returns true when both nodes belong to the same CUI file. Otherwise it first copies the
        /// other file's macros into this node's file and returns false.
        /// </summary>
        private bool NodeBeInSameFile(GarreBex.ZwMenuNode pNode)
        {
            bool bRet = true;

            GarreBex.ZwMenuNode node = this.Tag as GarreBex.ZwMenuNode;
            if (node.CUIFile == pNode.CUIFile)
            {
                bRet = true;
            }
            else
            {
                this.CopyCommandFromFile(pNode.CUIFile, node.CUIFile);

                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// Merges every macro of the source file into the destination's first macro group, creating
        /// that group when the destination has none.
        /// </summary>
        private void CopyCommandFromFile(ZwRibbonBase.ICUIFile pSourceFile, ZwRibbonBase.ICUIFile pTargetFile)
        {
            GarreBex.ZaldeLixCUIFile source = pSourceFile as GarreBex.ZaldeLixCUIFile;
            GarreBex.ZaldeLixCUIFile dest = pTargetFile as GarreBex.ZaldeLixCUIFile;

            ZwRibbonBase.ZwMacroGroup macro = null;
            if (dest.m_MenuGroup.MacroGroup.Count == 0)
            {
                macro = new ZwRibbonBase.ZwMacroGroup();
                dest.m_MenuGroup.MacroGroup.Add(macro);
            }
            macro = dest.m_MenuGroup.MacroGroup[0];
            foreach (ZwMacroGroup mg in source.m_MenuGroup.MacroGroup)
            {
                foreach (ZwMenuMacro menumacro in mg.Macros)
                {
                    // A macro is skipped when the group already holds one with the same UID,
                    // ignoring case. A macro with an empty UID never matches, so it is added each
                    // time.
                    ZwRibbonBase.ZwMenuMacro tmpMacro = macro.Macros.Find(s => {
                        return !string.IsNullOrEmpty(menumacro.UID) && String.Compare(s.UID, menumacro.UID, true) == 0;
                    });
                    if (tmpMacro == null)
                    {
                        macro.Macros.Add(menumacro);
                    }
                }
            }
        }
        /// <summary>
        /// Rebuilds the menu from the node type and data type, choosing one builder per kind.
        /// Builders also set m_bCanDelete and m_bCanRename and may store entries for later. String
        /// data marks fixed header nodes, recognized by resource text ignoring case. Afterwards
        /// paste is enabled from GetMenuItemState, and a menu with no entries is dropped so no
        /// empty popup appears.
        /// </summary>
        public void GeneratorTreeViewItemContextMenu()
        {
            this.ContextMenu = null;
            if (Tag == null && !(Tag is ZwRibbonBase.INode))
                return;
            object data = (Tag as ZwRibbonBase.INode).GetData();
            object dataParent = null;
            // The parent's data is needed to tell a panel shown under a tab (a reference) from a
            // panel definition.
            if (Parent != null && Parent is ZwTreeViewItem && ((ZwTreeViewItem)Parent).Tag != null)
            {
                dataParent = (((ZwTreeViewItem)Parent).Tag as ZwRibbonBase.INode).GetData();
            }

            // Ribbon and context-state nodes get only the FIND entry, and they are matched before
            // any data check.
            if (Tag is GarreBex.ZwRibbonNode || Tag is GarreBex.ZwContextStateRootNode || Tag is GarreBex.ZwContextStateNode)
            {
                this.ItemRootContextMenu();
            }
            else if (data is String)
            {
                // A header that is not inside another tree item is a tree root and gets the root
                // menu.
                if (this.Parent == null || !(this.Parent is ZwTreeViewItem))
                {
                    this.ItemRootContextMenu();
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3005").ToString(), true) == 0)
                {
                    this.ItemWorkSpaceContextMenu();
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3015").ToString(), true) == 0)
                {
                    //no action
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016").ToString(), true) == 0)
                {
                    this.ItemTabContextMenu();
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064").ToString(), true) == 0)
                {
                    this.ItemPanelContextMenu();
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3107").ToString(), true) == 0)
                {
                    this.ItemPanelSourceContextMenu();
                    // The ID_RB3107 header reuses the panel-source menu but disables its delete
                    // entry.
                    if (this.m_DelMenuItem != null)
                        this.m_DelMenuItem.IsEnabled = false;
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006").ToString(), true) == 0)
                {
                    this.ItemQatRootMenu();
                }
                else if (String.Compare(data.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3587").ToString(), true) == 0)
                {
                    this.ItemCustomCuiFile();
                }
            }
            else if (data is ZwRibbonBase.ZwWorkSpaceInfo)
            {
                this.ItemWorkSpaceSourceContextMenu();
                //workspace source contextmenu
            }
            else if (data is ZwRibbonBase.ZwRibbonTabSource)
            {
                this.ItemTabSourceContextMenu();
                //tabsource source contextmenu
            }
            else if (data is ZwRibbonBase.ZwRibbonPanelSource)
            {
                // A panel under a tab source is a reference and gets the reference menu. Anywhere
                // else it is the panel definition.
                if (dataParent != null && dataParent is ZwRibbonTabSource)
                {
                    this.ItemPanelRefContextMenu();
                }
                else
                {
                    this.ItemPanelSourceContextMenu();
                }
            }
            else if (data is ZwRibbonBase.RenviVelLauncher)
            {
                this.ItemDlgLaunchContextMenu();
                // A launcher with no CommandID has nothing to remove, so its delete entry is
                // disabled.
                if (String.IsNullOrEmpty((data as RenviVelLauncher).CommandID))
                {
                    if (m_dlgDelMenuItem != null)
                        m_dlgDelMenuItem.IsEnabled = false;
                }
            }
            else if (data is ZwRibbonBase.ZwRibbonRowNodeData)
            {
                // Sub-row data gets the row menu, and other row data gets the row-panel menu.
                if ((data as ZwRibbonBase.ZwRibbonRowNodeData).EType == ZwRibbonBase.EnumTreeViewNodeType.subRow)
                    this.ItemRowContextMenu();
                else
                    this.ItemRowPanelContextMenu();
            }
            else if (data is ZwRibbonBase.ZwRibbonRow)
            {
                this.ItemRowContextMenu();//三个命令一样，但节点不一样。
            }
            else if (data is ZwRibbonBase.ZwRibbonElement)
            {
                // Split buttons can hold commands and get the multi menu. Other elements get the
                // single-command menu.
                if (String.Compare((data as ZwRibbonElement).CtrName, "RibbonSplitButton", true) == 0)
                {
                    this.ItemMultiContextMenu();
                }
                else
                {
                    this.ItemSingleContextMenu();
                }
            }
            else if (data is ZwRibbonBase.ZwQuickAccessToolbar)
            {
                this.ItemQatMenu();
            }
            else if (data is ZwRibbonBase.ZwQuickAccessToolbarStandardItem)
            {
                this.ItemQatItemMenu(data);
            }

            // m_PasteMenuItem can still hold the entry from an earlier build, because builders
            // that store no paste item do not reset it.
            if (m_PasteMenuItem != null)
            {
                m_PasteMenuItem.IsEnabled = ZwUCHelp.GetMenuItemState(this.Tag as INode);
            }

            // An empty menu is set to null so right-clicking shows nothing.
            if (ContextMenu != null && ContextMenu.Items.Count == 0)
            {
                ContextMenu = null;
            }
        }
        /// <summary>
        /// Workspace menu with install, new, uninstall, make-current, cut, delete, copy and paste
        /// entries. Delete and rename are enabled even when read-only, while the Delete key and F2
        /// handlers still check IsReadOnly.
        /// </summary>
        private ContextMenu ItemWorkSpaceSourceContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuInstallWorkSpace, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewWorkSpace, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuUnInstallWorkSpace, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuMakeWorkSpaceCurrent, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            this.m_bCanRename = true;
            return contextMenu;
        }
        /// <summary>
        /// Root menu with a single FIND entry, built whether or not the tree is read-only.
        /// </summary>
        private ContextMenu ItemRootContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            ZwUCHelp.CreateMenuItem(EnumContextMenu.FIND, ref contextMenu, this);
            this.ContextMenu = contextMenu;
            return contextMenu;
        }
        /// <summary>
        /// Workspace header menu. New workspace is stored for the NewWorkSapceCustom message, cut
        /// and delete are present but disabled, and paste is kept for the state update.
        /// </summary>
        private ContextMenu ItemWorkSpaceContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                m_NewWSMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewWorkSpace, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this).IsEnabled = false;
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this).IsEnabled = false;
                contextMenu.Items.Add(new Separator());
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;
            return contextMenu;
        }
        /// <summary>
        /// Row-panel menu. The add-row entry is stored in m_NewRowMenuItem, and deletion is
        /// enabled.
        /// </summary>
        private ContextMenu ItemRowPanelContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCustomGroup, ref contextMenu, this);
                m_NewRowMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddRow, ref contextMenu, this);
                // This new-row entry targets the parent item rather than this one.
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewRow, ref contextMenu, this.Parent as ZwTreeViewItem);//原contextmenu中添加
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            return contextMenu;
        }
        /// <summary>
        /// Sub-row nodes can add a row, but their new-row entry is disabled; they can be deleted,
        /// but their copy entry is disabled. Group-row nodes have add-row disabled, new-row
        /// enabled, no delete entry, and copy enabled. Both kinds get the separator and break
        /// entries.
        /// </summary>
        private ContextMenu ItemRowContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            MenuItem newRow = null;
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCustomGroup, ref contextMenu, this);
                if (this.Tag is ZwSubRowNode)
                {
                    m_NewRowMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddRow, ref contextMenu, this);
                    newRow = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewRow, ref contextMenu, this);
                    newRow.IsEnabled = false;
                }
                else if (this.Tag is ZwGroupRowNode)
                {
                    m_NewRowMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddRow, ref contextMenu, this);
                    m_NewRowMenuItem.IsEnabled = false;
                    newRow = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewRow, ref contextMenu, this);
                }
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddSeparator, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddBreak, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                if (this.Tag is ZwSubRowNode)
                {
                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                    contextMenu.Items.Add(new Separator());
                }
                MenuItem copytmp = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                if (this.Tag is ZwSubRowNode)
                    copytmp.IsEnabled = false;
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            return contextMenu;
        }
        /// <summary>
        /// Menu for a plain command element: delete, copy, paste-clip and paste. Delete is enabled,
        /// rename is not.
        /// </summary>
        private ContextMenu ItemSingleContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            return contextMenu;
        }
        /// <summary>
        /// Split-button menu: add command, cut, delete, copy and paste. Both delete and rename are
        /// enabled.
        /// </summary>
        private ContextMenu ItemMultiContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddCommand, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());


                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            this.m_bCanRename = true;
            return contextMenu;
        }

        private ContextMenu ItemGroupContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCustomGroup, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddRow, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;
            return contextMenu;
        }

        /// <summary>
        /// Panel-definition menu. Start-new-row is present but disabled, and the delete entry is
        /// stored so a header can disable it.
        /// </summary>
        private ContextMenu ItemPanelSourceContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCustomGroup, ref contextMenu, this);
                MenuItem menuStartNewRow = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddRow, ref contextMenu, this);
                menuStartNewRow.IsEnabled = false;
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);
                m_DelMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
  
            }
            this.ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            this.m_bCanRename = true;

            return contextMenu;
        }
        /// <summary>
        /// Menu for the ID_RB3064 header: custom group and an unstored paste entry. The Delete key
        /// stays inactive.
        /// </summary>
        private ContextMenu ItemPanelContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCustomGroup, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            return contextMenu;
        }
        /// <summary>
        /// Dialog-launcher menu. The delete entry is stored so it can be disabled when no command
        /// is set.
        /// </summary>
        private ContextMenu ItemDlgLaunchContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                m_dlgDelMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDeleteDlgLaunch, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            return contextMenu;
        }
        /// <summary>
        /// Menu for the ID_RB3016 header. The new-sheet entry is stored and delete is disabled. The
        /// subscription lets a NewTabSheetCustom message run that entry as if clicked.
        /// </summary>
        private ContextMenu ItemTabContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                m_NewTabMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewSheet, ref contextMenu, this);
                MenuItem newStartTab = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                newStartTab.IsEnabled = false;
            }
            this.ContextMenu = contextMenu;

            m_MsgCenter.SubscribeMsg(this, MsgType.NewTabSheetCustom);
            return contextMenu;
        }
        /// <summary>
        /// Panel-reference menu with new-sheet and delete entries, and deletion enabled for the key
        /// handler.
        /// </summary>
        private ContextMenu ItemPanelRefContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewSheet, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            m_bCanDelete = true;
            return contextMenu;
        }
        /// <summary>
        /// Context-state tabs get only a disabled cut entry and a delete entry. Other tabs add new
        /// sheet, cut, copy and paste. Delete and rename are enabled either way.
        /// </summary>
        private ContextMenu ItemTabSourceContextMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                if (this.Tag != null && this.Tag is GarreBex.ZwContextStateTabNode)
                {
                    MenuItem cut = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);
                    cut.IsEnabled = false;

                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                }
                else
                {
                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuNewSheet, ref contextMenu, this);
                    contextMenu.Items.Add(new Separator());

                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);
                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                    contextMenu.Items.Add(new Separator());

                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                    m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
                }
            }
            this.ContextMenu = contextMenu;

            m_bCanDelete = true;
            m_bCanRename = true;

            return contextMenu;
        }
        /// <summary>
        /// Used by Init_WS for custom tab and tab-group nodes, offering the workspace add-custom
        /// entry.
        /// </summary>
        private ContextMenu ItemWorkSpaceMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuWorkSpaceAddCustom, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;
            return contextMenu;
        }
        /// <summary>
        /// QAT header menu with add-shortcut and an unstored paste entry.
        /// </summary>
        private ContextMenu ItemQatRootMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddShortCut, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;
            return contextMenu;
        }
        /// <summary>
        /// Toolbar menu with add command, shortcut, workspace add, cut, delete, copy and paste.
        /// Delete and rename are enabled.
        /// </summary>
        private ContextMenu ItemQatMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddCommand, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddShortCut, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuQatWorkSpaceAdd, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCopy, ref contextMenu, this);
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;


            this.m_bCanDelete = true;
            this.m_bCanRename = true;

            return contextMenu;
        }
        /// <summary>
        /// QAT item menu. Cut appears only for ZwQuickAccessToolbarStandardItem2 data, and deletion
        /// is enabled but rename is not.
        /// </summary>
        private ContextMenu ItemQatItemMenu(object obj)
        {
            ContextMenu contextMenu = new ContextMenu();
            if (!IsReadOnly)
            {
                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuAddCommand, ref contextMenu, this);

                if (obj is ZwRibbonBase.ZwQuickAccessToolbarStandardItem2)
                    ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuCut, ref contextMenu, this);

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuDelete, ref contextMenu, this);
                contextMenu.Items.Add(new Separator());

                ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPasteClip, ref contextMenu, this);
                m_PasteMenuItem = ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuPaste, ref contextMenu, this);
            }
            this.ContextMenu = contextMenu;

            this.m_bCanDelete = true;
            return contextMenu;
        }
        /// <summary>
        /// Remove-only menu installed on every item when WorkSpaceCustom mode starts.
        /// </summary>
        private ContextMenu ItemCustomMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuWorkSpaceSourceRemove, ref contextMenu, this);
            this.ContextMenu = contextMenu;
            return contextMenu;
        }
        /// <summary>
        /// Menu for the ID_RB3587 header with a single import-file entry.
        /// </summary>
        private ContextMenu ItemCustomCuiFile()
        {
            ContextMenu contextMenu = new ContextMenu();
            ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuImportCustomFile, ref contextMenu, this);
            this.ContextMenu = contextMenu;
            return contextMenu;
        }

        private ContextMenu ItemTestMenu()
        {
            ContextMenu contextMenu = new ContextMenu();
            ZwUCHelp.CreateMenuItem(EnumContextMenu.MenuTest, ref contextMenu, this);
            this.ContextMenu = contextMenu;
            return contextMenu;
        }
        #region old initialization
        /// <summary>
        /// Binds the item to a node. It subscribes to the common topics, sets Tag and Header,
        /// registers itself as the node's entity, adds subscriptions chosen by header text or type,
        /// builds the menu, attaches the mouse and selection handlers, and announces itself with
        /// TreeViewItemInit. Non-INode data stops after the first subscriptions.
        /// </summary>
        public void Init(object data)
        {
            m_MsgCenter.SubscribeMsg(this, MsgType.EntityItemState);
            m_MsgCenter.SubscribeMsg(this, MsgType.SubNodeItemRename);
            m_MsgCenter.SubscribeMsg(this, MsgType.MacroImageChanged);
            m_MsgCenter.SubscribeMsg(this, MsgType.MacroNameChanged);
            m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceCustom);
            m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceNonCustom);
            m_MsgCenter.SubscribeMsg(this, MsgType.MsgNewExChangeParent);

            if (!(data is ZwRibbonBase.INode))
                return;
            // Header holds the node's data object itself, and UpdateLabel shows its ToString.
            Tag = data;
            Header = (data as ZwRibbonBase.INode).GetData();
            (data as ZwRibbonBase.INode).SetEntityNode(this);

            // The ID_RB3016 header item receives panel removals, expansion requests, tab check
            // updates and source removals.
            if (Header is String && String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016").ToString(), true) == 0)
            {
                m_MsgCenter.SubscribeMsg(this, MsgType.RemoveChildElement);
                m_MsgCenter.SubscribeMsg(this, MsgType.MsgNewWorkSpaceIsomExpanded);
                m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceQATAdd);
                m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceSourceRemove);
            }
            if (Header is String && String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064").ToString(), true) == 0)
            {
                m_MsgCenter.SubscribeMsg(this, MsgType.PanelsGroupCustom);
            }
            // Workspace items follow install and uninstall to refresh their labels.
            if (Header is ZwRibbonBase.ZwWorkSpaceInfo)
            {
                m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceInstall);              //安装工作空间，用来设置粗体
                m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceUnInstall);            //卸载工作空间，用来设置非粗体
            }
            if (Header is String)
            {
                if (String.Compare(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006").ToString(), Header.ToString(), true) == 0 ||
                    String.Compare(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3015").ToString(), Header.ToString(), true) == 0)
                {
                    m_MsgCenter.SubscribeMsg(this, MsgType.MsgNewWorkSpaceIsomExpanded);
                    m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceTabPanelsInit);
                }
            }
            if (Header is ZwRibbonBase.ZwQuickAccessToolbar || Header is ZwRibbonBase.ZwRibbonTabSource)
            {
                m_MsgCenter.SubscribeMsg(this, MsgType.DelNodeFromWorkSpace);
            }
            if (Header is String)
            {
                if (String.Compare(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3005").ToString(), Header.ToString(), true) == 0)
                {
                    m_MsgCenter.SubscribeMsg(this, MsgType.NewWorkSapceCustom);//将自定义的工作空间命令放入右键命令
                }
            }


            // The menu is built after Tag and Header are set, because the builders read both.
            GeneratorTreeViewItemContextMenu();

            // Each call attaches these handlers again. UnInit detaches one attachment of each.
            this.Selected += new RoutedEventHandler(ZwTreeViewItem_Selected);

            this.PreviewMouseMove += new MouseEventHandler(ZwTreeViewItem_PreviewMouseMove);
            this.MouseLeftButtonDown += new MouseButtonEventHandler(ZwTreeViewItem_MouseLeftButtonDown);
            this.MouseLeftButtonUp += new MouseButtonEventHandler(ZwTreeViewItem_MouseLeftButtonUp);

            // Sent last, so receivers see a fully bound item.
            m_MsgCenter.SendMessage(null, null, MsgType.TreeViewItemInit, this, null);
        }
        /// <summary>
        /// Lighter binding for items in the workspace-editing tree. The item is marked as a
        /// workspace item before the INode check, subscribes only to EntityItemState and, for
        /// workspace headers, to install and uninstall. It remembers its workspace and uses the WS
        /// selection and mouse-down handlers.
        /// </summary>
        public void Init_WS(object data)
        {
            m_bIsWSTreeViewItem = true;
            if (!(data is ZwRibbonBase.INode))
                return;
            Tag = data;
            Header = (data as ZwRibbonBase.INode).GetData();
            (data as ZwRibbonBase.INode).SetEntityNode(this);
            if (Header is ZwRibbonBase.ZwWorkSpaceInfo)
            {
                m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceInstall);                          //工作空间进行安装消息
                m_MsgCenter.SubscribeMsg(this, MsgType.WorkSpaceUnInstall);                        //工作空间进行卸载消息
                m_curWS = Header as ZwRibbonBase.ZwWorkSpaceInfo;
            }
            m_MsgCenter.SubscribeMsg(this, MsgType.EntityItemState);
            this.ContextMenu = null;
            // Only custom tab and tab-group nodes get a menu here, and every other workspace item
            // has none.
            if (this.Tag is GarreBex.ZwTabGroupNodeInCustom || this.Tag is GarreBex.ZwTabNodeInCustom)
            {
                ItemWorkSpaceMenu();
            }

            this.Selected += new RoutedEventHandler(ZwTreeViewItem_WS_Selected);

            this.PreviewMouseMove += new MouseEventHandler(ZwTreeViewItem_PreviewMouseMove);
            this.MouseLeftButtonDown += new MouseButtonEventHandler(ZwTreeViewItem_MouseLeftButtonDown2);
        }
        /// <summary>
        /// Reverses both Init variants. It drops every topic either may have subscribed, detaches
        /// all handlers including the constructor's, clears the node's entity link, and recurses
        /// into children. Removing an event handler that was never attached has no effect in C#.
        /// </summary>
        public void UnInit()
        {
            m_MsgCenter.UnSubscribeMsg(this, MsgType.EntityItemState);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.SubNodeItemRename);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.MacroImageChanged);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.MacroNameChanged);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceCustom);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceNonCustom);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.MsgNewExChangeParent);

            m_MsgCenter.UnSubscribeMsg(this, MsgType.RemoveChildElement);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.MsgNewWorkSpaceIsomExpanded);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceQATAdd);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceSourceRemove);

            m_MsgCenter.UnSubscribeMsg(this, MsgType.PanelsGroupCustom);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceInstall);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceUnInstall);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.MsgNewWorkSpaceIsomExpanded);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceTabPanelsInit);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.DelNodeFromWorkSpace);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.NewWorkSapceCustom);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.NewTabSheetCustom);

            this.Selected -= new RoutedEventHandler(ZwTreeViewItem_Selected);

            this.PreviewMouseMove -= new MouseEventHandler(ZwTreeViewItem_PreviewMouseMove);
            this.MouseLeftButtonDown -= new MouseButtonEventHandler(ZwTreeViewItem_MouseLeftButtonDown);
            this.MouseLeftButtonUp -= new MouseButtonEventHandler(ZwTreeViewItem_MouseLeftButtonUp);
            //请不要更改下面命令的顺序
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceInstall);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.WorkSpaceUnInstall);

            this.Selected -= new RoutedEventHandler(ZwTreeViewItem_WS_Selected);

            this.PreviewMouseMove -= new MouseEventHandler(ZwTreeViewItem_PreviewMouseMove);

            // Constructor-attached handlers are removed too, so the item stops reacting even if it
            // stays in the tree.
            this.MouseRightButtonUp -= new MouseButtonEventHandler(ZwTreeViewItem_MouseRightButtonUp);
            this.KeyDown -= new KeyEventHandler(ZwTreeViewItem_KeyDown);
            this.Loaded -= new RoutedEventHandler(ZwTreeViewItem_Loaded);

            // Clearing the entity link makes Loaded and AddNode create a fresh item for this node
            // instead of reusing this one.
            if (Tag != null && Tag is INode)
            {
                (Tag as INode).SetEntityNode(null);
            }

            // Recursion assumes each child in Items is a ZwTreeViewItem.
            if (this.Items.Count > 0)
            {
                foreach (ZwTreeViewItem item in this.Items)
                {
                    item.UnInit();
                }
            }
        }
        #endregion
        /// <summary>
        /// Shows Header.ToString() in the label, and does nothing until both the header and the
        /// label element exist.
        /// </summary>
        public void UpdateLabel()
        {
            if (Header == null || m_block == null)
                return;

            m_block.Text = Header.ToString();

        }

        /// <summary>
        /// Marking Selected handled stops the routed event from bubbling to ancestor items, which
        /// would otherwise send their own selection messages.
        /// </summary>
        void ZwTreeViewItem_Selected(object sender, RoutedEventArgs e)
        {
            NotifyItemSelected();
            e.Handled = true;
        }

        /// <summary>
        /// Outside custom mode it broadcasts ActiveItemChanged and, for RibbonCommandButton
        /// elements, SelectTreeViewItem with the element.
        /// </summary>
        private void NotifyItemSelected()
        {
            if (!m_bBeinCustom)
            {
                m_MsgCenter.SendMessage(this, null, MsgType.ActiveItemChanged, this, null);
            }
            // Only elements whose Id attribute equals RibbonCommandButton, ignoring case, are
            // reported.
            if (!m_bBeinCustom && this.Header is ZwRibbonElement)
            {
                ZwRibbonElement ele = this.Header as ZwRibbonElement;
                if (ele.Attrs.Keys.Contains("Id") && String.Compare(ele.Attrs["Id"].ToString(), "RibbonCommandButton", true) == 0)
                {
                    m_MsgCenter.SendMessage(null, null, MsgType.SelectTreeViewItem, ele, null);
                }
            }
            // Selecting a workspace sends MsgNewWorkSpaceIsomExpanded, which the ID_RB3016,
            // ID_RB3006 and ID_RB3015 headers subscribe to, and then refreshes connector lines.
            if (Header is ZwWorkSpaceInfo)
            {
                m_MsgCenter.SendMessage(this, null, MsgType.MsgNewWorkSpaceIsomExpanded, this, null);
                m_MsgCenter.SendMessage(this, null, MsgType.EntityItemState, this, null);
            }
        }
        /// <summary>
        /// Workspace-tree selection passes the header to PanelsGroupCustom2 receivers and stops
        /// bubbling.
        /// </summary>
        void ZwTreeViewItem_WS_Selected(object sender, RoutedEventArgs e)
        {
            m_MsgCenter.SendMessage(this, null, MsgType.PanelsGroupCustom2, Header, null);

            e.Handled = true;
        }

        /// <summary>
        /// Draws a one-pixel strip at the top on every render. It is blue when bDrawLine is set and
        /// transparent otherwise, so toggling the flag followed by InvalidateVisual shows or hides
        /// the insertion mark.
        /// </summary>
        protected override void OnRender(DrawingContext drawingContext)
        {
            base.OnRender(drawingContext);

            Rect rect = new Rect(0, 0, this.ActualWidth, 1);

            if (bDrawLine)
            {
                drawingContext.DrawRectangle(Brushes.Blue, null, rect);
            }
            else
            {
                drawingContext.DrawRectangle(Brushes.Transparent, null, rect);
            }
        }

        #region 抢时间，未重写消息函数

        /// <summary>
        /// Forwards to the shared message center.
        /// </summary>
        public void SendMessage(object sender, object oTarget,MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }
        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }
        /// <summary>
        /// Message-center callback. Many topics are broadcast, so every subscribed item runs the
        /// case, and each case filters by header, UID or state before acting.
        /// </summary>
        public void OnMessage(MsgType nId, object wParam, object lParam)
        {
            switch (nId)
            {
                case MsgType.EntityItemState:
                    //处理Treeviewitem的插入消息
                    {
                        // Adjusts the VerLn template part that forms the vertical connector. Items
                        // without an applied template, or not inside an ItemsControl, are skipped.
                        Rectangle gridBack = this.GetTemplateChild("VerLn") as Rectangle;
                        if (gridBack == null)
                            return;
                        ItemsControl itemsControl = ItemsControlFromItemContainer(this);
                        if (itemsControl == null)
                            return;

                        // The last sibling gets a short, top-aligned segment so the line ends at
                        // its row; the others stretch. With three siblings, index 2 equals Count -
                        // 1 and is shortened, while indexes 0 and 1 stretch.
                        if (itemsControl.ItemContainerGenerator.IndexFromContainer(this) == itemsControl.Items.Count - 1)
                        {
                            //根节点底部，7个像素，与正常节点厚度保持一致
                            gridBack.Height = 6;
                            gridBack.VerticalAlignment = VerticalAlignment.Top;
                        }
                        else
                        {
                            gridBack.Height = double.NaN;
                            gridBack.VerticalAlignment = VerticalAlignment.Stretch;
                        }
                    }
                    break;
                case MsgType.RemoveChildElement:
                    {
                        // wParam is a panel UID. Null, non-string or empty values are ignored.
                        if (wParam == null || !(wParam is String) || String.IsNullOrEmpty(wParam.ToString()))
                            return;
                        string id = wParam.ToString();
                        ZwRibbonBase.INode item = this.Tag as ZwRibbonBase.INode;
                        // For each tab sub-node, the first panel child whose UID matches ignoring
                        // case is removed from the model and from that tab's item.
                        foreach (ZwRibbonBase.INode nd in item.GetSubNode())
                        {
                            foreach (ZwRibbonBase.INode ndx in nd.GetSubNode())
                            {
                                object data = ndx.GetData();
                                if (data is ZwRibbonBase.ZwRibbonPanelSource)
                                {
                                    ZwRibbonBase.ZwRibbonPanelSource panel = data as ZwRibbonBase.ZwRibbonPanelSource;
                                    ZwTreeViewItem nd2 = nd.GetEntityNode() as ZwTreeViewItem;
                                    if (nd2 != null && String.Compare(panel.UID, id, true) == 0)
                                    {
                                        nd.ReMove(ndx);
                                        ZwTreeViewItem ndxs = ndx.GetEntityNode() as ZwTreeViewItem;
                                        if (ndxs == null)
                                            break;
                                        nd2.Items.Remove(ndxs);
                                        break;
                                    }
                                }
                            }
                        }
                        // Workspace references are cleaned only when the node's file is a
                        // ZwCUIFile.
                        if (((item as ZwMenuNode).CUIFile as ZwCUIFile) == null)
                            return;
                        // In each workspace, the panel reference is removed from the first tab
                        // reference that holds it, and the search moves on to the next workspace.
                        foreach (ZwRibbonBase.ZwWorkSpaceInfo ws in ((item as ZwMenuNode).CUIFile as ZwCUIFile).m_WorkSpaceInfo)
                        {
                            foreach (ZwWSRibbonTabSourceReference tabref in ws.ribbon.lstTab)
                            {
                                List<ZwWSRibbonPanelSourceReference> listPanel = tabref.lstPanel;
                                ZwRibbonBase.ZwWSRibbonPanelSourceReference panelRef = listPanel.Find(s =>
                                {
                                    return String.Compare(s.PanelId, wParam.ToString(), true) == 0;
                                });
                                if (panelRef != null)
                                {
                                    tabref.lstPanel.Remove(panelRef);
                                    break;
                                }
                            }
                        }
                    }
                    break;
                case MsgType.SubNodeItemRename:
                    {
                        // The item passed in wParam enters rename mode, whichever subscriber
                        // handles the message.
                        if (!(wParam is ZwTreeViewItem))
                            return;
                        (wParam as ZwTreeViewItem).IsRename = true;
                    }
                    break;
                case MsgType.MacroNameChanged:
                    {
                        // lParam carries a panel UID and wParam the new text. Only the item
                        // showing that panel updates its label, and only when it is the panel
                        // definition rather than a reference.
                        if (!(this.Header is ZwRibbonBase.ZwRibbonPanelSource))
                            return;
                        ZwRibbonBase.ZwRibbonPanelSource panel = this.Header as ZwRibbonBase.ZwRibbonPanelSource;
                        if (String.Compare(lParam.ToString(), panel.UID, true) != 0)
                            return;

                        if (lParam == null || String.IsNullOrEmpty(lParam.ToString()))
                            return;
                        if (m_block == null)
                            return;
                        if (!bIsPanelRef)
                        {
                            m_block.Text = wParam.ToString();
                        }
                    }
                    break;
                case MsgType.MacroImageChanged:
                    {
                        // Same filtering as MacroNameChanged, but only panel references update
                        // their label.
                        if (!(this.Header is ZwRibbonBase.ZwRibbonPanelSource))
                            return;
                        ZwRibbonBase.ZwRibbonPanelSource panel = this.Header as ZwRibbonBase.ZwRibbonPanelSource;
                        if (String.Compare(lParam.ToString(), panel.UID, true) != 0)
                            return;

                        if (lParam == null || String.IsNullOrEmpty(lParam.ToString()))
                            return;
                        if (m_block == null)
                            return;
                        if (bIsPanelRef)
                        {
                            m_block.Text = wParam.ToString();
                        }
                    }
                    break;
                case MsgType.WorkSpaceInstall:
                    {
                        // Every workspace item clears DefaultWorkspace and redraws its label.
                        if (Header is ZwRibbonBase.ZwWorkSpaceInfo)
                        {
                            (Header as ZwRibbonBase.ZwWorkSpaceInfo).DefaultWorkspace = "";
                            UpdateLabel();
                        }

                    }
                    break;
                case MsgType.WorkSpaceUnInstall:
                    {
                        // Every workspace item is marked not current and redrawn.
                        if (Header is ZwRibbonBase.ZwWorkSpaceInfo)
                        {
                            (Header as ZwRibbonBase.ZwWorkSpaceInfo).bIsCurrent = false;
                            UpdateLabel();
                        }
                    }
                    break;
                case MsgType.MsgNewExChangeParent:
                    {
                        m_tmpWS = wParam as GarreBex.ZwCUIWorkSpace;
                    }
                    break;
                case MsgType.WorkSpaceCustom:
                    {
                        // Enters custom mode. The normal menu is removed, and the ID_RB3064 header
                        // is hidden and returns before the mode flag is set.
                        m_tmpWS = wParam as GarreBex.ZwCUIWorkSpace;
                        this.ContextMenu = null;
                        if (Header is String && String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064").ToString(), true) == 0)
                        {
                            this.Visibility = Visibility.Collapsed;
                            return;
                        }

                        // QAT, tab-root and ribbon-tab items show their check box, initialized
                        // from the edited workspace.
                        if (Tag is ZwQATNode || Tag is ZwTabRootNode || Tag is ZwRibbonTabNode)
                        {
                            if (m_check != null)
                            {
                                m_check.Visibility = Visibility.Visible;
                                GetCheckBoxState(m_tmpWS);
                            }

                        }

                        ItemCustomMenu();

                        // Set last, after the remove-only menu is installed.
                        m_bBeinCustom = true;
                    }
                    break;
                case MsgType.WorkSpaceNonCustom:
                    {
                        // Leaves custom mode. The ID_RB3064 header becomes visible again, check
                        // boxes are hidden, and the normal menu is rebuilt before the flag clears.
                        this.ContextMenu = null;
                        if (Header is String && String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064").ToString(), true) == 0)
                        {
                            this.Visibility = Visibility.Visible;
                            return;
                        }
                        if (m_check != null)
                            m_check.Visibility = Visibility.Collapsed;

                        GeneratorTreeViewItemContextMenu();

                        m_bBeinCustom = false;
                    }
                    break;
                case MsgType.MsgNewWorkSpaceIsomExpanded:
                    {
                        this.IsExpanded = true;
                    }
                    break;
                case MsgType.DelNodeFromWorkSpace:
                    {
                        // Subscribers are toolbar and tab-source items. Each one checks whether
                        // the removed item refers to it.
                        if (!(wParam is ZwTreeViewItem))
                            return;
                        ZwTreeViewItem tmp = wParam as ZwTreeViewItem;
                        this.DeleteFromWorkSpaceItem(tmp);
                    }
                    break;
                case MsgType.WorkSpaceQATAdd:
                    {
                        // Handled by the ID_RB3016 header when a tab check box is clicked. It sets
                        // the header box from how many child boxes are checked, rebuilds the
                        // workspace tab list and requests a tri-state refresh.
                        if (m_tmpWS == null || m_check == null)
                            return;
                        if (!(Header is String) || String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016").ToString(), true) != 0 || !(wParam is ZwRibbonBase.ZwRibbonTabSource))
                            break;

                        int num = 0;
                        foreach (ZwTreeViewItem item in Items)
                        {
                            // Assumes every child has a check box with a definite state.
                            bool? checkState = item.m_check.IsChecked;
                            if (checkState.Value)
                            {
                                num += 1;
                            }
                        }
                        // Example: with 5 tabs, 0 checked unchecks the header, 5 checks it, and 2
                        // leaves it indeterminate (null).
                        if (num == 0)
                        {
                            m_check.IsChecked = false;
                        }
                        else if (num == Items.Count)
                        {
                            m_check.IsChecked = true;
                        }
                        else
                        {
                            m_check.IsChecked = null;
                        }

                        RefreshEditTabNode();
                        SendMessage(null, null, MsgType.TabSheetNewCustom, null, null);
                    }
                    break;
                case MsgType.WorkSpaceTabPanelsInit:
                    {
                        // Handled by the ID_RB3006 header when a toolbar box is clicked. Only the
                        // clicked toolbar keeps the state from lParam and every other box is
                        // cleared, so at most one toolbar stays chosen.
                        if (m_tmpWS == null)
                            return;
                        if (!(Header is String) || String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006").ToString(), true) != 0 || !(wParam is ZwRibbonBase.ZwQuickAccessToolbar))
                            break;
                        String UID = (wParam as ZwRibbonBase.ZwQuickAccessToolbar).UID;
                        foreach (ZwTreeViewItem item in Items)
                        {
                            if (item.m_check != null)
                            {
                                item.m_check.IsChecked = false;
                                if (item.Header == wParam)
                                {
                                    item.m_check.IsChecked = (bool)lParam;
                                }
                            }
                        }
                        // A workspace holds one qat reference. It is created or retargeted to the
                        // chosen UID, and the list is emptied when the toolbar is unchecked.
                        if ((bool)lParam)
                        {
                            if (m_tmpWS.m_WSInfo.qat.Count == 0)
                            {
                                ZwRibbonBase.ZwWSQuickAccessToolbarReference wsQAT = new ZwRibbonBase.ZwWSQuickAccessToolbarReference();
                                wsQAT.ToolbarId = UID;
                                m_tmpWS.m_WSInfo.qat.Add(wsQAT);
                            }
                            else
                            {
                                m_tmpWS.m_WSInfo.qat[0].ToolbarId = UID;
                            }
                        }
                        else
                        {
                            m_tmpWS.m_WSInfo.qat.Clear();
                        }
                        SendMessage(null, null, MsgType.TabSheetNewCustom, null, null);
                    }
                    break;
                case MsgType.NewTabSheetCustom:
                    {
                        // Runs the stored new-sheet entry as if clicked, passing this item.
                        if (m_NewTabMenuItem != null)
                            m_NewTabMenuItem.Command.Execute(this);
                    }
                    break;
                case MsgType.NewWorkSapceCustom:
                    {
                        // Runs the stored new-workspace entry, passing this item.
                        if (m_NewWSMenuItem != null)
                            m_NewWSMenuItem.Command.Execute(this);
                    }
                    break;
                case MsgType.PanelsGroupCustom:
                    {
                        // Both panel customization and source removal rebuild the children from
                        // the model.
                        UpdateNode();
                    }
                    break;
                case MsgType.WorkSpaceSourceRemove://删除节点
                    {
                        UpdateNode();
                    }
                    break;
                default:
                    break;
            }

        }
        #endregion
        /// <summary>
        /// Appends a group node and item for each panel in the file's m_Panels whose UID matches no
        /// existing sub-node, ignoring case. Existing items are kept, so this only adds. Workspace
        /// items skip it.
        /// </summary>
        private void UpdatePanelsNode()
        {
            if (m_bIsWSTreeViewItem)
                return;
            ZwRibbonBase.INode thisNode = this.Tag as ZwRibbonBase.INode;

            ZaldeLixCUIFile file = (thisNode as GarreBex.ZwMenuNode).CUIFile as ZaldeLixCUIFile;
            List<ZwRibbonBase.INode> subNodes = thisNode.GetSubNode();
            foreach (ZwRibbonPanelSource source in file.m_Panels)
            {
                // The lookup treats every sub-node as a ZwRibbonGroupNode holding panel data.
                ZwRibbonBase.INode node = subNodes.Find(s =>
                {
                    ZwRibbonGroupNode rbn = s as ZwRibbonGroupNode;
                    ZwRibbonPanelSource tmp = rbn.GetData() as ZwRibbonPanelSource;
                    return String.Compare(tmp.UID, source.UID, true) == 0;
                });
                // The new node joins the model before its item is initialized, and it announces
                // itself for connector and preview refresh.
                if (node == null)
                {
                    ZwRibbonGroupNode newPanelNode = new ZwRibbonGroupNode((thisNode as GarreBex.ZwMenuNode).CUIFile);
                    thisNode.Add(newPanelNode);

                    (newPanelNode as INode).SetData(source);
                    ZwTreeViewItem item = new ZwTreeViewItem();
                    this.Items.Add(item);
                    item.Init(newPanelNode);
                    item.SendMessage(this, null, MsgType.EntityItemState, null, null);
                    item.SendMessage(null, null, MsgType.PreviewUpdate, null, null);
                }
            }
        }
        /// <summary>
        /// Clears Items and re-adds one item per sub-node, reusing entity items, then redraws
        /// connectors. Removed items are not passed to UnInit here.
        /// </summary>
        private void UpdateNode()
        {
            Items.Clear();

            ZwRibbonBase.INode nd = this.Tag as ZwRibbonBase.INode;
            List<ZwRibbonBase.INode> subs = nd.GetSubNode();

            if (subs != null)
            {
                foreach (ZwRibbonBase.INode subNode in nd.GetSubNode())
                {
                    this.AddNode(this, subNode);
                }
            }
            SendMessage(this, null, MsgType.EntityItemState, null, null);
        }
        /// <summary>
        /// Same as UpdatePanelsNode, for the file's m_Tabs and ZwRibbonTabNode sub-nodes.
        /// </summary>
        private void UpdateTabNode()
        {
            if (m_bIsWSTreeViewItem)
                return;
            ZwRibbonBase.INode thisNode = this.Tag as ZwRibbonBase.INode;
            ZaldeLixCUIFile file = (thisNode as GarreBex.ZwMenuNode).CUIFile as ZaldeLixCUIFile;
            List<ZwRibbonBase.INode> subNodes = thisNode.GetSubNode();
            foreach (ZwRibbonTabSource source in file.m_Tabs)
            {
                ZwRibbonBase.INode node = subNodes.Find(s =>
                {
                    ZwRibbonTabNode rbn = s as ZwRibbonTabNode;
                    ZwRibbonTabSource tmp = rbn.GetData() as ZwRibbonTabSource;
                    return String.Compare(tmp.UID, source.UID, true) == 0;
                });
                if (node == null)
                {
                    ZwRibbonTabNode newPanelNode = new ZwRibbonTabNode((thisNode as GarreBex.ZwMenuNode).CUIFile);
                    thisNode.Add(newPanelNode);

                    (newPanelNode as INode).SetData(source);
                    ZwTreeViewItem item = new ZwTreeViewItem();
                    this.Items.Add(item);
                    item.Init(newPanelNode);
                    item.SendMessage(this, null, MsgType.EntityItemState, null, null);
                    item.SendMessage(null, null, MsgType.PreviewUpdate, null, null);
                }
            }
        }

        /// <summary>
        /// Existing entity items are re-added as they are, keeping their own read-only flag. New
        /// items inherit pParent's flag and are initialized after being attached.
        /// </summary>
        private void AddNode(ZwTreeViewItem pParent, ZwRibbonBase.INode pNode)
        {

            if (pNode.GetEntityNode() != null)
            {
                pParent.Items.Add(pNode.GetEntityNode() as ZwTreeViewItem);
            }
            else
            {
                ZwTreeViewItem item = new ZwTreeViewItem();
                item.IsReadOnly = pParent.IsReadOnly;
                pParent.Items.Add(item);

                item.Init(pNode);
            }

        }

        /// <summary>
        /// Called on each DelNodeFromWorkSpace subscriber with the removed item. A toolbar or tab
        /// reference unchecks this item when its header UID matches, and the reference is removed
        /// from m_tmpWS. A workspace info is removed from the file together with its config.
        /// </summary>
        private void DeleteFromWorkSpaceItem(ZwTreeViewItem item)
        {
            object data = (item.Tag as ZwRibbonBase.INode).GetData();
            if (data is ZwRibbonBase.ZwWSQuickAccessToolbarReference && item.Header is ZwRibbonBase.ZwQuickAccessToolbar)
            {
                // this.Header is read as a toolbar here, because only toolbar and tab-source items
                // subscribe to the message.
                string QAid = (this.Header as ZwRibbonBase.ZwQuickAccessToolbar).UID;
                string id = (data as ZwRibbonBase.ZwWSQuickAccessToolbarReference).ToolbarId;
                if (String.Compare(QAid, id, true) == 0)
                {
                    this.m_check.IsChecked = false;
                }
                if (m_tmpWS != null)
                {
                    m_tmpWS.m_WSInfo.qat.Remove(data as ZwRibbonBase.ZwWSQuickAccessToolbarReference);
                }
            }
            else if (data is ZwRibbonBase.ZwWSRibbonTabSourceReference && item.Header is ZwRibbonBase.ZwRibbonTabSource)
            {
                string QAid = (this.Header as ZwRibbonBase.ZwRibbonTabSource).UID;
                string id = (data as ZwRibbonBase.ZwWSRibbonTabSourceReference).TabId;
                if (String.Compare(QAid, id, true) == 0)
                {
                    this.m_check.IsChecked = false;
                }
                if (m_tmpWS != null)
                {
                    m_tmpWS.m_WSInfo.ribbon.lstTab.Remove(data as ZwRibbonBase.ZwWSRibbonTabSourceReference);
                }
            }
            else if (data is ZwRibbonBase.ZwWorkSpaceInfo)
            {
                ZwCUIFile file = (item.Tag as GarreBex.ZwMenuNode).CUIFile as ZwCUIFile;
                ZwRibbonBase.ZwWorkSpaceInfo info = data as ZwRibbonBase.ZwWorkSpaceInfo;
                ZwRibbonBase.ZwWorkSpaceConfig configItem = file.m_WorkSpaceConfig.Find(s =>
                {
                    // The config is matched by its ToString text against the workspace name,
                    // ignoring case.
                    return String.Compare(s.ToString(), info.Name.sText, true) == 0;
                });

                file.m_WorkSpaceInfo.Remove(info);
                file.m_WorkSpaceConfig.Remove(configItem);
            }
        }
        /// <summary>
        /// ws为源工作空间信息
        /// </summary>
        private void GetCheckBoxState(GarreBex.ZwCUIWorkSpace ws)
        {
            // Sets this item's box from workspace ws. A toolbar is checked when its UID is the
            // first qat reference's ToolbarId, and a tab when some tab reference has its UID. The
            // ID_RB3016 header is tri-state by how many file tabs are referenced: 0 of 4 gives
            // false, 4 of 4 gives true, and 1 of 4 gives null.
            if (ws == null)
                return;
            if (m_check != null)
            {
                m_check.IsChecked = false;
            }

            string workspaceTool = null;
            // A missing or empty first qat reference leaves workspaceTool null, so no toolbar
            // matches.
            if (ws.m_WSInfo.qat.Count > 0 && ws.m_WSInfo.qat[0] != null && !string.IsNullOrEmpty(ws.m_WSInfo.qat[0].ToolbarId))
            {
                workspaceTool = ws.m_WSInfo.qat[0].ToolbarId;
            }
            List<ZwWSRibbonTabSourceReference> listRibbonTabs = ws.m_WSInfo.ribbon.lstTab;

            GarreBex.ZwCUIFile file = (this.Tag as GarreBex.ZwMenuNode).CUIFile as GarreBex.ZwCUIFile;

            if (Header is ZwRibbonBase.ZwQuickAccessToolbar && String.Compare((Header as ZwRibbonBase.ZwQuickAccessToolbar).UID, workspaceTool, true) == 0)
            {
                m_check.IsChecked = true;
            }

            if (this.Header is ZwRibbonBase.ZwRibbonTabSource)
            {
                string sTabID = (this.Header as ZwRibbonBase.ZwRibbonTabSource).UID;
                ZwRibbonBase.ZwWSRibbonTabSourceReference tabRef = listRibbonTabs.Find(s =>
                {
                    return String.Compare(s.TabId, sTabID, true) == 0;
                });

                if (tabRef != null)
                {
                    m_check.IsChecked = true;
                }
            }

            // This header comparison is case-sensitive, unlike the other header checks in the
            // class.
            if (Header is String && String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016").ToString()) == 0)
            {
                int num = 0;
                foreach (ZwRibbonBase.ZwRibbonTabSource tab in file.m_Tabs)
                {
                    ZwRibbonBase.ZwWSRibbonTabSourceReference refs = listRibbonTabs.Find(s =>
                    {
                        return String.Compare(tab.UID, s.TabId, true) == 0;
                    });
                    if (refs != null)
                        num += 1;
                }
                if (num == 0)
                {
                    m_check.IsChecked = false;
                }
                else if (num == file.m_Tabs.Count)
                {
                    m_check.IsChecked = true;
                }
                else
                {
                    m_check.IsChecked = null;
                }
            }
        }
        /// <summary>
        /// Captures the template check box and hooks its events. Click drives the workspace edits,
        /// while the Checked and Unchecked handlers are empty.
        /// </summary>
        private void chkCustom_Loaded(object sender, RoutedEventArgs e)
        {
            m_check = sender as CheckBox;
            m_check.Checked += new RoutedEventHandler(m_check_Checked);
            m_check.Unchecked += new RoutedEventHandler(m_check_Unchecked);
            m_check.Click += new RoutedEventHandler(m_check_Click);
        }

        //修改确定空间选项过程、右侧树形结构更新过程
        void m_check_Click(object sender, RoutedEventArgs e)
        {
            // Acts only while a workspace is being edited. The ID_RB3016 header applies its state
            // to every child box and rebuilds the tab list. A tab item notifies the header through
            // WorkSpaceQATAdd, and a toolbar notifies the ID_RB3006 header through
            // WorkSpaceTabPanelsInit. The two refresh messages follow in each case.
            if (m_tmpWS == null)
                return;

            // Read after WPF has already toggled IsChecked for this click.
            bool state = m_check.IsChecked.Value;
            if (Header is String && String.Compare(Header.ToString(), ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016").ToString(), true) == 0)
            {
                m_bSendMsg = false;

                // The list is cleared before the children are updated, and RefreshEditTabNode then
                // refills it from their new states.
                m_tmpWS.m_WSInfo.ribbon.lstTab.Clear();
                foreach (ZwTreeViewItem item in Items)
                {
                    if (item.m_check != null)
                        item.m_check.IsChecked = state;
                }
                RefreshEditTabNode();
                m_bSendMsg = true;
            }
            else if ((Header is ZwRibbonTabSource))
            {
                // Passes the tab and its new state, so the header can recount its children.
                if (m_bSendMsg)
                    SendMessage(null, null, MsgType.WorkSpaceQATAdd, Header, state);
            }
            else if (Header is ZwQuickAccessToolbar)
            {
                if (m_bSendMsg)
                    SendMessage(null, null, MsgType.WorkSpaceTabPanelsInit, Header, state);
            }
            // Requests the tri-state refresh of the check boxes, then the preview update.
            SendMessage(null, null, MsgType.TabSheetNewCustom, null, null);//实现checkbox呈三态
            SendMessage(null, null, MsgType.PreviewUpdate, null, null);//预览界面刷新消息
        }

        void m_check_Unchecked(object sender, RoutedEventArgs e)
        {
        }

        void m_check_Checked(object sender, RoutedEventArgs e)
        {
        }
        /// <summary>
        /// Rebuilds the workspace tab list from this item's children. Each checked child adds a tab
        /// reference with its UID and name, holding one panel reference per entry in the tab's
        /// pPanels.
        /// </summary>
        private void RefreshEditTabNode()
        {
            //重新定义qat的Tab与面板，由右侧的树部件来定夺
            if (m_tmpWS == null)
                return;

            GarreBex.ZwCUIFile file = (this.Tag as GarreBex.ZwMenuNode).CUIFile as GarreBex.ZwCUIFile;
            //文档设置部分工作空间编辑状态
            //重新定义qat的Tab与面板清空列表，用右侧的树部件来定夺
            m_tmpWS.m_WSInfo.ribbon.lstTab.Clear();
            foreach (ZwTreeViewItem tabItem in Items)
            {
                // A child without a check box counts as checked when this item's own box is true.
                if (tabItem.m_check != null ? (bool)tabItem.m_check.IsChecked : m_check.IsChecked == true)
                {
                    ZwRibbonTabSource tab = tabItem.Header as ZwRibbonTabSource;

                    ZwRibbonBase.ZwWSRibbonTabSourceReference tabRef = new ZwRibbonBase.ZwWSRibbonTabSourceReference();
                    foreach (ZwRibbonBase.ZwRibbonPanelSourceReference panelSourceRef in tab.pPanels)
                    {
                        ZwRibbonBase.ZwWSRibbonPanelSourceReference pName = new ZwRibbonBase.ZwWSRibbonPanelSourceReference();
                        pName.PanelId = panelSourceRef.PanelId;
                        // Each panel reference gets a new GUID formatted "N", which is 32 hex
                        // digits with no hyphens.
                        pName.UID = Guid.NewGuid().ToString("N");

                        // The panel name is looked up in the file by PanelId, ignoring case, and
                        // the lookup expects the panel to exist.
                        ZwRibbonPanelSource panel = file.m_Panels.Find(s =>
                        {
                            return String.Compare(panelSourceRef.PanelId, s.UID, true) == 0;
                        });
                        pName.showName = panel.Name.sText;
                        tabRef.lstPanel.Add(pName);
                    }
                    tabRef.TabId = tab.UID;
                    tabRef.showName = tab.Name.sText;
                    m_tmpWS.m_WSInfo.ribbon.lstTab.Add(tabRef);
                }
            }
        }
        /// <summary>
        /// Chooses what to select after this item goes away. It returns the next sibling, or the
        /// previous one when this is last, or the parent when this is the only child or the
        /// neighbor's container is not generated. With three children, index 0 yields index 1 and
        /// index 2 yields index 1.
        /// </summary>
        public ZwTreeViewItem GetNextSelectedItem()
        {
            if (this.Parent == null)
                return null;
            ZwTreeViewItem parent = this.Parent as ZwTreeViewItem;

            ZwTreeViewItem next = null;
            if (parent == null)
                return null;

            int nCount = parent.Items.Count;
            // An only child hands selection back to the parent.
            if (nCount == 1)
            {
                return parent;
            }
            int nIndex = parent.ItemContainerGenerator.IndexFromContainer(this);

            // Returns null when this item is not a generated container of its parent.
            if (nIndex < 0 || nIndex >= parent.Items.Count)
                return null;
            if (nIndex < parent.Items.Count - 1)
            {
                next = parent.ItemContainerGenerator.ContainerFromIndex(nIndex + 1) as ZwTreeViewItem;
            }
            else
            {
                next = parent.ItemContainerGenerator.ContainerFromIndex(nIndex - 1) as ZwTreeViewItem;
            }

            if (next == null)
                next = parent;
            return next;
        }

        /// <summary>
        /// Walks up the ZwTreeViewItem parents and returns true when one has this exact panel
        /// object as Header, compared by reference. It returns false at the first ancestor that is
        /// not a tree item or has no header.
        /// </summary>
        public bool IsInPanel(ZwRibbonPanelSource panel)
        {
            ZwTreeViewItem parent = this.Parent as ZwTreeViewItem;

            if (parent == null || parent.Header == null)
                return false;

            if (parent.Header is ZwRibbonPanelSource && parent.Header == panel)
                return true;

            return parent.IsInPanel(panel);
        }
    }
}
