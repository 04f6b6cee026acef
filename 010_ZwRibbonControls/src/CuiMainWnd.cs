using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// The CUI editor's pane: the file of the tree, the CUI tree, the command list, the property grid,
    /// the information and the button image controls.
    /// </summary>
    public class CuiMainWnd : UserControl, IZwWpfMsg
    {
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        private ZwCUIMainTree m_MainTree;
        private ComboBox m_cmbFile = new ComboBox();
        private UCMenuTree m_Tree = new UCMenuTree();
        private ListBox m_lstCommand = new ListBox();
        private UCProperty m_Property = new UCProperty();
        private UCInfomation m_Information = new UCInfomation();
        private UCButtonImage m_ButtonImage = new UCButtonImage();
        // the property grid's note on the shown command (a command the edition does not provide)
        private TextBlock m_Extends = new TextBlock() { Foreground = System.Windows.Media.Brushes.Red, TextWrapping = TextWrapping.Wrap };
        private ZwTreeViewItem m_RootItem;
        // the contents of the workspace being customised (ZwCUIMainTree.GetWSTreeNode, ZwTreeViewItem.Init_WS)
        private TreeView m_WSTree = new TreeView() { Visibility = Visibility.Collapsed };
        private Point m_DragStart;
        private DataTemplate m_CommandTemplate = new DataTemplate();
        // a tree item or a command was copied (menu, Ctrl+C, command list)
        private static readonly MsgType[] m_CopyMessages = new MsgType[] { MsgType.COPYWORKSPACE, MsgType.MsgNewUI_KeyDown_Copy, MsgType.Msg_ReleaseLibraryCopy };

        /// <summary>
        /// the CUI file the tree shows
        /// </summary>
        public ICUIFile CurrentFile { get; private set; }

        public CuiMainWnd()
        {
            Grid grid = new Grid();
            grid.ColumnDefinitions.Add(new ColumnDefinition());
            grid.ColumnDefinitions.Add(new ColumnDefinition());
            grid.RowDefinitions.Add(new RowDefinition() { Height = GridLength.Auto });
            grid.RowDefinitions.Add(new RowDefinition());
            grid.RowDefinitions.Add(new RowDefinition());

            AddTo(grid, m_cmbFile, 0, 0);
            AddTo(grid, m_Tree, 1, 0);
            AddTo(grid, m_lstCommand, 2, 0);
            DockPanel right = new DockPanel();
            DockPanel.SetDock(m_Information, Dock.Top);
            DockPanel.SetDock(m_ButtonImage, Dock.Bottom);
            right.Children.Add(m_Information);
            DockPanel.SetDock(m_WSTree, Dock.Top);
            right.Children.Add(m_WSTree);
            DockPanel.SetDock(m_Extends, Dock.Bottom);
            right.Children.Add(m_Extends);
            right.Children.Add(m_ButtonImage);
            right.Children.Add(m_Property);
            AddTo(grid, right, 0, 1);
            Grid.SetRowSpan(right, 3);
            Content = grid;

            // a command of the list: its icon and its name
            FrameworkElementFactory panel = new FrameworkElementFactory(typeof(StackPanel));
            panel.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
            FrameworkElementFactory image = new FrameworkElementFactory(typeof(Image));
            image.SetBinding(Image.SourceProperty, new Binding() { Converter = new CommandIconConverter() });
            panel.AppendChild(image);
            FrameworkElementFactory text = new FrameworkElementFactory(typeof(TextBlock));
            text.SetBinding(TextBlock.TextProperty, new Binding() { Converter = new CommandTextConverter() });
            panel.AppendChild(text);
            m_CommandTemplate.VisualTree = panel;

            m_cmbFile.SelectionChanged += new SelectionChangedEventHandler(cmbFile_SelectionChanged);
            m_lstCommand.SelectionChanged += new SelectionChangedEventHandler(lstCommand_SelectionChanged);
            m_lstCommand.PreviewMouseLeftButtonDown += new MouseButtonEventHandler(lstCommand_PreviewMouseLeftButtonDown);
            m_lstCommand.PreviewMouseMove += new MouseEventHandler(lstCommand_PreviewMouseMove);
            m_Property.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(Property_TextChanged));
            m_MsgCenter.SubscribeMsg(this, MsgType.ActiveItemChanged);
            m_MsgCenter.SubscribeMsg(this, MsgType.Msg_RunMenuMacro);
            m_MsgCenter.SubscribeMsg(this, MsgType.Msg_TabPanelOperatorSetup);
            m_MsgCenter.SubscribeMsg(this, MsgType.Msg_LibraryRemoveMacro);
            m_MsgCenter.SubscribeMsg(this, MsgType.Msg_Reset_CUS_Extends);
            m_MsgCenter.SubscribeMsg(this, MsgType.Msg_CUIList_RefreshButtonPic);
            m_MsgCenter.SubscribeMsg(this, MsgType.CUSTOMERWORKSPACESQUIENCE);
            m_MsgCenter.SubscribeMsg(this, MsgType.QUITWORKSPACESQUIENCE);
            foreach (MsgType nId in m_CopyMessages)
            {
                m_MsgCenter.SubscribeMsg(this, nId);
            }
        }

        private static void AddTo(Grid grid, UIElement element, int row, int column)
        {
            Grid.SetRow(element, row);
            Grid.SetColumn(element, column);
            grid.Children.Add(element);
        }

        /// <summary>
        /// Shows the files of the main tree, the main file first.
        /// </summary>
        public void Init(ZwCUIMainTree mainTree)
        {
            m_MainTree = mainTree;
            m_cmbFile.Items.Clear();
            if (mainTree.MainCuiFile != null)
            {
                m_cmbFile.Items.Add(mainTree.MainCuiFile);
            }
            foreach (KeyValuePair<ICUIFile, string> file in mainTree.CUIFiles)
            {
                if (file.Key != mainTree.MainCuiFile)
                {
                    m_cmbFile.Items.Add(file.Key);
                }
            }
            if (m_cmbFile.Items.Count > 0)
            {
                m_cmbFile.SelectedIndex = 0;
            }
        }

        public void UnInit()
        {
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ActiveItemChanged);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.Msg_RunMenuMacro);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.Msg_TabPanelOperatorSetup);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.Msg_LibraryRemoveMacro);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.Msg_Reset_CUS_Extends);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.Msg_CUIList_RefreshButtonPic);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.CUSTOMERWORKSPACESQUIENCE);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.QUITWORKSPACESQUIENCE);
            foreach (MsgType nId in m_CopyMessages)
            {
                m_MsgCenter.UnSubscribeMsg(this, nId);
            }
            ClearTree();
            m_Tree.UnInit();
            m_Property.UnInit();
            m_Information.UnInit();
            m_ButtonImage.UnInit();
            if (CurrentFile != null)
            {
                (CurrentFile as ZwCUIFile).IsCurrentFile = false;
            }
        }

        private void ClearTree()
        {
            ClearWSTree();
            if (m_RootItem != null)
            {
                UnInitItem(m_RootItem);
                m_Tree.Items.Clear();
                m_Tree.ClearItems();
                m_RootItem = null;
            }
        }

        private void ClearWSTree()
        {
            foreach (ZwTreeViewItem item in m_WSTree.Items)
            {
                UnInitItem(item);
            }
            m_WSTree.Items.Clear();
            m_WSTree.Visibility = Visibility.Collapsed;
        }

        // an item of the workspace's contents, with its sub-items
        private static ZwTreeViewItem NewWSItem(INode node)
        {
            ZwTreeViewItem item = new ZwTreeViewItem();
            item.Init_WS(node);
            foreach (INode sub in node.GetSubNode())
            {
                item.Items.Add(NewWSItem(sub));
            }
            item.IsExpanded = true;
            return item;
        }

        private static void UnInitItem(ZwTreeViewItem item)
        {
            foreach (object sub in item.Items)
            {
                if (sub is ZwTreeViewItem)
                {
                    UnInitItem(sub as ZwTreeViewItem);
                }
            }
            item.UnInit();
        }

        // each item's Paste follows what was copied (ZwUCHelp's paste rules)
        private static void UpdatePasteState(ZwTreeViewItem item)
        {
            if (item.m_PasteMenuItem != null)
            {
                item.m_PasteMenuItem.IsEnabled = ZwUCHelp.GetMenuItemState(item.Tag as INode);
            }
            foreach (object sub in item.Items)
            {
                if (sub is ZwTreeViewItem)
                {
                    UpdatePasteState(sub as ZwTreeViewItem);
                }
            }
        }

        private void cmbFile_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            ICUIFile file = m_cmbFile.SelectedItem as ICUIFile;
            if (file == null || file == CurrentFile)
            {
                return;
            }
            if (CurrentFile != null)
            {
                (CurrentFile as ZwCUIFile).IsCurrentFile = false;
            }
            CurrentFile = file;
            (file as ZwCUIFile).IsCurrentFile = true;

            ClearTree();
            INode root;
            if (file == m_MainTree.MainCuiFile)
            {
                root = m_MainTree.GetTreeNode(m_MainTree.GetCurrentWS()) ?? new ZwRootNode(file);
            }
            else
            {
                // the enterprise file in full, read only; a partial file in 011's partial form
                root = new ZwRootNode(file, (file as ZwCUIFile).IsEnterprise ? 0 : 1);
            }
            m_RootItem = new ZwTreeViewItem();
            m_RootItem.Root = m_Tree;
            m_RootItem.IsReadOnly = (file as ZwCUIFile).IsEnterprise;
            m_Tree.Items.Add(m_RootItem);
            m_RootItem.Init(root);
            m_RootItem.IsExpanded = true;

            m_lstCommand.Items.Clear();
            foreach (ZwMacroGroup group in (file as ZwCUIFile).m_MenuGroup.MacroGroup)
            {
                foreach (ZwMenuMacro macro in group.Macros)
                {
                    AddCommand(macro);
                }
            }

            m_ButtonImage.CUIFile = file;
            m_ButtonImage.Init();
        }

        private void AddCommand(ZwMenuMacro macro)
        {
            ListBoxItem item = new ListBoxItem();
            item.Content = macro;
            item.ContentTemplate = m_CommandTemplate;
            item.ContextMenu = new ContextMenu();
            EnumContextMenu[] menus = { EnumContextMenu.Cmd_ModifyMacro, EnumContextMenu.Cmd_CopyNode, EnumContextMenu.Cmd_DelCommand, EnumContextMenu.Cmd_RemoveFromList };
            foreach (EnumContextMenu eMenu in menus)
            {
                ZwListCommandContextMenuCommand command = new ZwListCommandContextMenuCommand(eMenu, item);
                object resource = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.G_CmdString_Map[eMenu], EnumResourceType.STRING_TABLE);
                command.CommandText = (resource != null) ? resource.ToString() : ZwWpfHelp.G_CmdString_Map[eMenu];
                MenuItem menuItem = new MenuItem();
                menuItem.Header = command.CommandText;
                menuItem.Command = command;
                item.ContextMenu.Items.Add(menuItem);
            }
            m_lstCommand.Items.Add(item);
        }

        private ListBoxItem FindCommand(object macro)
        {
            foreach (ListBoxItem item in m_lstCommand.Items)
            {
                if (item.Content == macro)
                {
                    return item;
                }
            }
            return null;
        }

        private void lstCommand_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            ListBoxItem item = m_lstCommand.SelectedItem as ListBoxItem;
            if (item != null)
            {
                m_Property.SetData(item.Content);
                m_MsgCenter.SendMessage(this, null, MsgType.REFLASH_CURRENTFILE_IMAGE, (item.Content as ZwMenuMacro).Macro.sSmallImage, null);
            }
        }

        // a value typed into the property grid is an edit of the file (ZwTextBox updates the field)
        private void Property_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (e.OriginalSource is ZwTextBox)
            {
                SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            }
        }

        private void lstCommand_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            m_DragStart = e.GetPosition(m_lstCommand);
        }

        // a command dragged onto the tree (ZwTreeViewItem takes a dropped ZwMenuMacro)
        private void lstCommand_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            ListBoxItem item = m_lstCommand.SelectedItem as ListBoxItem;
            Vector move = e.GetPosition(m_lstCommand) - m_DragStart;
            if (e.LeftButton == MouseButtonState.Pressed && item != null
                && (System.Math.Abs(move.X) > SystemParameters.MinimumHorizontalDragDistance || System.Math.Abs(move.Y) > SystemParameters.MinimumVerticalDragDistance))
            {
                DragDrop.DoDragDrop(item, item.Content, DragDropEffects.Copy);
            }
        }

        public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        public void OnMessage(MsgType nId, object wParam, object lParam)
        {
            switch (nId)
            {
                case MsgType.ActiveItemChanged:
                    {
                        ZwTreeViewItem item = wParam as ZwTreeViewItem;
                        INode node = (item != null) ? item.Tag as INode : null;
                        if (node == null)
                        {
                            break;
                        }
                        object data = node.GetData();
                        if (node is ZwRootNode)
                        {
                            m_Property.SetData(node);
                        }
                        else
                        {
                            m_Property.SetData(data);
                        }
                        if (data is string)
                        {
                            SendMessage(this, null, MsgType.ID_RGN_1020, data, null);
                        }
                        break;
                    }
                case MsgType.Msg_RunMenuMacro:
                    // a new command goes into the file being edited (its first macro group)
                    if (wParam is ZwMenuMacro && CurrentFile != null)
                    {
                        ZwMenuMacro macro = wParam as ZwMenuMacro;
                        SendMessage(this, null, MsgType.ID_MSG_ChangeItem, macro, null);
                        if ((CurrentFile as ZwCUIFile).m_MenuGroup.MacroGroup.Exists(g => g.Macros.Contains(macro)))
                        {
                            AddCommand(macro);
                            // selected, it goes to the property pane, which puts the cursor in its Name
                            m_lstCommand.SelectedIndex = m_lstCommand.Items.Count - 1;
                            m_lstCommand.ScrollIntoView(m_lstCommand.SelectedItem);
                            SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
                        }
                    }
                    break;
                case MsgType.Msg_TabPanelOperatorSetup:
                    // delete a command from the file
                    if (wParam is ListBoxItem && (wParam as ListBoxItem).Content is ZwMenuMacro)
                    {
                        SendMessage(this, null, MsgType.ID_MSG_DELETEITEM, (wParam as ListBoxItem).Content, null);
                        m_lstCommand.Items.Remove(wParam);
                        SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
                    }
                    break;
                case MsgType.Msg_LibraryRemoveMacro:
                    {
                        ListBoxItem item = FindCommand(wParam);
                        if (item != null)
                        {
                            m_lstCommand.Items.Remove(item);
                        }
                        break;
                    }
                case MsgType.COPYWORKSPACE:
                case MsgType.MsgNewUI_KeyDown_Copy:
                case MsgType.Msg_ReleaseLibraryCopy:
                    if (m_RootItem != null)
                    {
                        UpdatePasteState(m_RootItem);
                    }
                    break;
                case MsgType.Msg_Reset_CUS_Extends:
                    m_Extends.Text = wParam as string;
                    break;
                case MsgType.CUSTOMERWORKSPACESQUIENCE:
                    // a workspace is customised: its contents are shown until Finish Customizing
                    ClearWSTree();
                    m_WSTree.Items.Add(NewWSItem(m_MainTree.GetWSTreeNode(wParam as ZwCUIWorkSpace)));
                    m_WSTree.Visibility = Visibility.Visible;
                    break;
                case MsgType.QUITWORKSPACESQUIENCE:
                    ClearWSTree();
                    break;
                case MsgType.Msg_CUIList_RefreshButtonPic:
                    {
                        // the command's image was picked: its row draws its icon again
                        ListBoxItem item = FindCommand(wParam);
                        if (item != null)
                        {
                            item.Content = null;
                            item.Content = wParam;
                        }
                        break;
                    }
                default:
                    break;
            }
        }
    }
}
