/*
 * Implements the actions of the ribbon customization tree's context menu. Each instance is bound
 * to one ZwTreeViewItem and one EnumContextMenu value, and Execute dispatches on that value to a
 * private handler. The handlers edit two structures in step: the INode model reached through the
 * item's Tag (with the CUI file lists behind it) and the WPF tree of ZwTreeViewItem children. A
 * typical handler creates a node with CreateNode, registers its data in the owning file or parent
 * element, then adds and initializes a new tree item. Copy, Duplicate and Paste share the static
 * ZwUCHelp.m_CopyNode, and most edits end by broadcasting SETFILEMODIFIED and NEWWORKSPACEADDED
 * through the message center.
 */
using System;
using System.Collections.Generic;
using System.Windows;

using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwTreeViewItem上下文菜单命令类
    /// </summary>
    public class ZwTreeViewItemContextMenuCommand : RibbonCommand
    {
        /// <summary>
        /// 树节点.
        /// </summary>
        private ZwTreeViewItem m_TreeViewItem;

        /// <summary>
        /// 当前命令.
        /// </summary>
        private EnumContextMenu m_MenuCommand;

        /// <summary>
        /// 消息中心.
        /// </summary>
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

        /// <summary>
        /// 构造函数.
        /// </summary>
        /// <param name="item">The ZwTreeViewItem.</param>
        /// <param name="eCmd">The EnumContextMenu.</param>
        public ZwTreeViewItemContextMenuCommand(ZwTreeViewItem item, EnumContextMenu eCmd)
        {
            // Both values are fixed for the life of the command: Execute reads m_MenuCommand to
            // pick a handler, and every handler acts on m_TreeViewItem.
            m_TreeViewItem = item;
            m_MenuCommand = eCmd;
        }


        /// <summary>
        /// 新建工作空间.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewWS(object parameter)
        {
            // The tree item is made first but attached only once its model node exists; on the
            // delegation path just below it is simply discarded.
            ZwTreeViewItem newItem = new ZwTreeViewItem();
            // A workspace cannot hold another workspace, so on a workspace node the request is
            // re-run through the parent item's m_NewWSMenuItem command instead of being handled
            // here.
            if (m_TreeViewItem.Tag is ZwWSNode)
            {
                ZwTreeViewItem m_ParentItem = m_TreeViewItem.Parent as ZwTreeViewItem;
                if (m_ParentItem != null)
                {
                    m_ParentItem.m_NewWSMenuItem.Command.Execute(m_ParentItem);
                }
                return;
            }

            INode node = m_TreeViewItem.Tag as INode;
            // Past the check above, the current node must be a ZwMenuNode; the new node's data is
            // the ZwWorkSpaceInfo that is named and registered below.
            ZwWSNode pWSNode = (node as ZwMenuNode).CreateNode<ZwWorkSpaceInfo, ZwWSNode>(true) as ZwWSNode;
            ZwWorkSpaceInfo pInfo = pWSNode.GetData() as ZwWorkSpaceInfo;

            // nIndex starts at 1 and is passed by ref, so GenerateNewSubItemNameBySequence can
            // move it past numbers already used by sibling names; the resulting text becomes the
            // workspace's Name field.
            int nIndex = 1;
            string sName = m_TreeViewItem.GenerateNewSubItemNameBySequence(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3725").ToString(), ref nIndex);

            pInfo.UpdateField("Name", sName);
            // The info keeps a reference to its CUI file, which is how
            // executeContextMenuSetCurrent later reaches the file's workspace lists from the info
            // alone.
            pInfo.m_pCuiFile = pWSNode.CUIFile;
            // Each workspace gets a matching config entry: displayed, not marked as the user's
            // workspace, with its own GUID in "N" format (32 hex digits, no hyphens), and pointing
            // back to the info by UID and name text.
            ZwWorkSpaceConfig pConfig = new ZwWorkSpaceConfig();
            pConfig.bDisplay = true;
            pConfig.bMyWorkspace = false;
            pConfig.sUID = System.Guid.NewGuid().ToString("N");
            pConfig.Name.sUID = pInfo.UID;
            pConfig.Name.sText = pInfo.Name.sText;

            ZwCUIFile file = pWSNode.CUIFile as ZwCUIFile;
            // Info and config are appended to the file's two lists together;
            // executeContextMenuSetCurrent later pairs them by case-insensitive name.
            file.m_WorkSpaceInfo.Add(pInfo);
            file.m_WorkSpaceConfig.Add(pConfig);
            m_TreeViewItem.Items.Add(newItem);
            // Init runs after the item is in its parent's Items; the item is then focused and put
            // into rename mode so the new name can be typed at once.
            newItem.Init(pWSNode);
            m_TreeViewItem.IsExpanded = true;
            newItem.Focus();
            newItem.IsRename = true;
            // The new item's context menu is built only after Init has bound it to its node; the
            // two broadcasts that follow mark the file modified and announce the structural
            // change.
            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            m_TreeViewItem.IsExpanded = true;
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
        }

        /// <summary>
        /// 新建行.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewRow(object parameter)
        {
            // parentItem stays the current item; it is used only at the end to keep that item
            // expanded.
            ZwTreeViewItem newItem = new ZwTreeViewItem();

            INode node = m_TreeViewItem.Tag as INode;
            ZwTreeViewItem parentItem = m_TreeViewItem;

            // Group and group-row nodes take no row from this handler; it returns with nothing
            // changed.
            if (node is ZwRibbonGroupNode || node is ZwGroupRowNode)
            {
                return;
            }
            else if (node is ZwSubRowNode)
            {
                // On a sub-row the request is forwarded to the parent item's m_NewRowMenuItem
                // command, with that parent as parameter, so the row is created from the sub-panel
                // level.
                ZwTreeViewItem m_ParentItem = m_TreeViewItem.Parent as ZwTreeViewItem;
                if (m_ParentItem != null)
                {
                    m_ParentItem.m_NewRowMenuItem.Command.Execute(m_ParentItem);
                }
                return;
            }
            else if (node is ZwSubPanelNode)//子面板
            {
                // Inside a sub-panel a ZwSubRowNode is created; AddElementAttributes gives its
                // element a fresh UID and the RibbonRow control name and nothing more, since that
                // type has no extra attribute set.
                ZwSubRowNode tmpNode = (node as ZwMenuNode).CreateNode<ZwRibbonElement, ZwSubRowNode>(false) as ZwSubRowNode;
                ZwRibbonElement element = tmpNode.GetData() as ZwRibbonElement;
                AddElementAttributes(element, "RibbonRow");

                // The sub-panel's header is a ZwRibbonRowNodeData whose data is the ribbon object
                // the new row element is attached to further down.
                ZwRibbonRowNodeData data1 = m_TreeViewItem.Header as ZwRibbonRowNodeData;                               
                object data = data1.data;
               

                // Labels of the existing rows under this sub-panel are gathered so the first
                // unused row number can be chosen.
                int nIndex = 1;
                List<INode> pList = node.GetSubNode();
                List<string> srName = new List<string>();
                foreach (INode n in pList)
                {
                    if (n.GetData() is ZwRibbonRowNodeData)
                    {
                        ZwRibbonRowNodeData d = n.GetData() as ZwRibbonRowNodeData;
                        srName.Add(d.Label);
                    }
                }

                // The resource text is a format string filled with nIndex; the loop raises nIndex
                // until the formatted label matches no gathered label exactly (case-sensitive).
                // Example: labels formatted with 1 and 2 already exist, so both are found and the
                // loop stops at 3.
                while (srName.Find(s=>{return (string.Compare(s, string.Format(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3527").ToString(), nIndex)) == 0); }) != null)
                {
                    nIndex++;
                }

                string strHeader = string.Format(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3527").ToString(), nIndex);
                // The node's data is replaced by a ProcessRow header wrapping the element, so the
                // tree shows the label while the element stays reachable through data; LineNum
                // records the number that was chosen.
                ZwRibbonRowNodeData headerData = new ZwRibbonRowNodeData(EnumTreeViewNodeType.ProcessRow);
                headerData.Label = strHeader;
                headerData.LineNum = nIndex;
                headerData.data = element;

                tmpNode.SetData(headerData);

                m_TreeViewItem.Items.Add(newItem);
                newItem.Init(tmpNode);
                m_TreeViewItem.IsExpanded = true;

                // The row element joins the model either through a ZwRibbonRow's SubElements or
                // directly in a ZwRibbonElement's SubElements, depending on what the sub-panel
                // header wraps.
                if (data is ZwRibbonRow)
                {
                    (data as ZwRibbonRow).SubElements.Add(element);
                }
                else if (data is ZwRibbonElement)
                {
                    (data as ZwRibbonElement).SubElements.Add(element);
                }
            }

            // Shared tail: build the new item's menu, mark the file modified, keep the parent
            // expanded, announce the change and focus the new row.
            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            parentItem.IsExpanded = true;
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);            
            newItem.Focus();
        }

        /// <summary>
        /// 新建组.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewGroup(object parameter)
        {
            // New groups (panels) are created under the group root, whichever node the menu was
            // opened on.
            ZwTreeViewItem newItem = new ZwTreeViewItem();
            INode node = m_TreeViewItem.Tag as INode;
            if (node == null)
            {
                return;
            }

            // Walk up the model from the current node to the nearest ZwGroupRootNode; when none
            // exists the loop ends with node null and the method returns without creating
            // anything.
            while (node != null)
            {
                //查询出pGroup的父一级GroupRoot
                if (node is ZwGroupRootNode)
                {
                    break;
                }

                node = node.ParentNode();
            }

            if (node == null)
            {
                return;
            }

            // The panel source is created under the group root and registered in the file's
            // m_Panels list before the matching tree item is looked up.
            ZwMenuNode pNode = (node as ZwMenuNode).CreateNode<ZwRibbonPanelSource, ZwRibbonGroupNode>(true);
            ZwRibbonPanelSource pPanel = pNode.GetData() as ZwRibbonPanelSource;
            (((node as ZwMenuNode).CUIFile as ZwCUIFile).m_Panels).Add(pPanel);
            // Walk up the visual tree to the item whose Tag is that group root; it receives the
            // new item and supplies the sibling names used for numbering.
            ZwTreeViewItem grpItem = m_TreeViewItem;

            while (grpItem != null)
            {
                if (grpItem.Tag as INode == node)
                {
                    break;
                }

                grpItem = grpItem.Parent as ZwTreeViewItem;
            }

            if (grpItem == null)
            {
                return;
            }

            int nIndex = 1;
            // Same by-ref numbering as for workspaces; the name is written to both Text and
            // Name.sText, and bNewlyCreated flags the panel.
            string sName = grpItem.GenerateNewSubItemNameBySequence(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3727").ToString(), ref nIndex);

            pPanel.Text = sName;
            pPanel.Name.sText = sName;
            pPanel.bNewlyCreated = true;

            if (grpItem != null)
            {
                // Each child node that CreateNode gave the new panel gets its own tree item under
                // newItem before newItem itself is initialized.
                foreach (ZwMenuNode mNode1 in pNode.GetSubNode())
                {
                    ZwTreeViewItem item = new ZwTreeViewItem();
                    newItem.Items.Add(item);
                    item.Init(mNode1);
                }

                // The header is set to the panel source before Init; the item is added under the
                // root item, focused and put into rename mode.
                newItem.Header = pPanel;
                grpItem.Items.Add(newItem);
                newItem.Init(pNode);
                newItem.Focus();
                newItem.IsRename = true;
                grpItem.IsExpanded = true;
                ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
                ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            }
        }

        /// <summary>
        /// 删除节点.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuDelete(object parameter)
        {
            // Delete and Delete From Workspace share one implementation.
            executeContextMenuDeleteFromWorkSpace(parameter);
        }

        /// <summary>
        /// 从工作空间删除.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuDeleteFromWorkSpace(object parameter)
        {
            // The user must confirm with Yes; answering No leaves model and tree unchanged.
            if (MessageBoxResult.Yes != MessageBox.Show(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3549").ToString(),
                ZwWpfHelp.m_ResCenter.GetResource("ID_RB3004").ToString(),
                MessageBoxButton.YesNo))
            {
                return;
            }

            // The model changes first: the node is removed from its parent node. If the tree item
            // has no parent item the method stops there, without touching the tree or sending any
            // message.
            INode pParentNode = (m_TreeViewItem.Tag as INode).ParentNode();

            pParentNode.ReMove(m_TreeViewItem.Tag as INode);
            ZwTreeViewItem pItem = m_TreeViewItem.Parent as ZwTreeViewItem;
            if (pItem == null)
            {
                return;
            }

            // The item to select next is found before the removal below, while the item still sits
            // among its siblings.
            ZwTreeViewItem nextItem = m_TreeViewItem.GetNextSelectedItem();

            m_MsgCenter.SendMessage(null, null, MsgType.SETFILEMODIFIED, null, null);
            // After the item leaves its parent's Items, focus and selection move to the
            // precomputed item when there is one.
            pItem.Items.Remove(m_TreeViewItem); //从树上删除

            if (nextItem != null)
            {
                nextItem.Focus();
                nextItem.IsSelected = true;
            }

            // This notice carries the former parent item as its data.
            m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, pItem, null);

            // The removed item's Header still holds its data, so a deleted workspace is announced
            // separately with the removed item as data.
            if (m_TreeViewItem.Header is ZwWorkSpaceInfo)
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.WORKSPACEDELTED, m_TreeViewItem, null);
            }
        }

        /// <summary>
        /// 新建选项卡.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewTab(object parameter)
        {
            // treeViewItem stays null when the menu was opened on the tab root itself; otherwise
            // it ends as the tab root item found by walking up parents.
            ZwTreeViewItem newItem = new ZwTreeViewItem();
            ZwTreeViewItem treeViewItem = null;

            ZwTreeViewItem tmpItem = m_TreeViewItem;
            // The loop relies on an ancestor tagged ZwTabRootNode; it climbs Parent links until it
            // reaches one.
            while (!(tmpItem.Tag is ZwTabRootNode))
            {
                treeViewItem = tmpItem.Parent as ZwTreeViewItem;
                tmpItem = treeViewItem;
            }

            // From any item below the root, the root item's m_NewTabMenuItem command is run with
            // the root as parameter and this handler stops.
            if (treeViewItem != null)
            {
                treeViewItem.m_NewTabMenuItem.Command.Execute(treeViewItem);
                return;
            }

            INode node = m_TreeViewItem.Tag as INode;
            // The tab node is created and its ZwRibbonTabSource registered in the file's m_Tabs
            // list.
            ZwMenuNode tabNode = (node as ZwMenuNode).CreateNode<ZwRibbonTabSource, ZwRibbonTabNode>(true);

            ((((node as ZwMenuNode).CUIFile as ZwCUIFile).m_Tabs)).Add(tabNode.GetData() as ZwRibbonTabSource);

            if (m_TreeViewItem.Tag is ZwTabRootNode)
            {
                treeViewItem = m_TreeViewItem;
            }
            else
            {
                treeViewItem = ZwWpfHelp.FindVisualParent<ZwTreeViewItem>(m_TreeViewItem);
            }

            ZwRibbonTabSource pTabSource = tabNode.GetData() as ZwRibbonTabSource;
            // Every new tab gets the same resource text as name; unlike workspaces and panels it
            // is not numbered, and rename mode below lets the user change it.
            string sName = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3413").ToString();
            if (pTabSource != null)
            {
                pTabSource.Name.sText = sName;
                pTabSource.Text = sName;
            }

            treeViewItem.Items.Add(newItem);
            newItem.Init(tabNode);
            treeViewItem.IsExpanded = true;
            newItem.Focus();
            newItem.IsRename = true;

            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
            // Besides the generic notice, NEWTABADDED carries the new tab node itself as data.
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWTABADDED, tabNode, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
        }

        /// <summary>
        /// 重命名.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuReName(object parameter)
        {
            // Renaming is not done here: the request is broadcast with the tree item both as the
            // second argument and as the data, for a listener to act on.
            m_MsgCenter.SendMessage(null, m_TreeViewItem, MsgType.RENAMECOMMAND, m_TreeViewItem, null);

        }

        /// <summary>
        /// 新建选项菜单.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewDropdownMenu(object parameter)
        {
            ZwTreeViewItem newItem = new ZwTreeViewItem();

            INode node = m_TreeViewItem.Tag as INode;
            // A ZwMenuItemNode is created under the current node and its element becomes a split
            // button with the full default set from AddElementAttributes.
            ZwMenuNode pNode = (node as ZwMenuNode).CreateNode<ZwRibbonElement, ZwMenuItemNode>(true);
            ZwRibbonElement element = pNode.GetData() as ZwRibbonElement;

            AddElementAttributes(element, "RibbonSplitButton");
            m_TreeViewItem.Items.Add(newItem);
            newItem.Init(pNode);

            m_TreeViewItem.IsExpanded = true;
            newItem.Focus();
            newItem.IsRename = true;

            // The current item's header must be a ZwRibbonRowNodeData; its data is the ribbon
            // object that receives the split button.
            ZwRibbonRowNodeData data1 = m_TreeViewItem.Header as ZwRibbonRowNodeData;           
            object p = data1.data;

            // For a ZwRibbonRow the split button goes into the row's first sub-element, and only
            // when the row has at least one; a ZwRibbonElement takes it directly.
            if (p is ZwRibbonRow)
            {
                if ((p as ZwRibbonRow).SubElements.Count != 0)
                {
                    (p as ZwRibbonRow).SubElements[0].SubElements.Add(element);
                }
            }
            else if (p is ZwRibbonElement)
            {
                (p as ZwRibbonElement).SubElements.Add(element);
            }

            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
        }

        /// <summary>
        /// 新建子面板.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewSubPanel(object parameter)
        {
            ZwTreeViewItem tempNewItem = new ZwTreeViewItem();
            INode node = m_TreeViewItem.Tag as INode;
            // A sub-panel is a ZwSubPanelNode whose element is a RibbonRowPanel; its node data is
            // then replaced by a SubPanel header wrapping that element.
            ZwMenuNode pNode = (node as ZwMenuNode).CreateNode<ZwRibbonElement, ZwSubPanelNode>(false) as ZwMenuNode;
            ZwRibbonElement element = pNode.GetData() as ZwRibbonElement;
            AddElementAttributes(element, "RibbonRowPanel");

            ZwRibbonRowNodeData data = m_TreeViewItem.Header as ZwRibbonRowNodeData;
            object p = data.data;

            // The name is numbered against sibling names, and the number chosen is also stored as
            // LineNum.
            int nIndex = 1;
            string sName = m_TreeViewItem.GenerateNewSubItemNameBySequence(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3528").ToString(), ref nIndex);

            ZwRibbonRowNodeData data1 = new ZwRibbonRowNodeData(EnumTreeViewNodeType.SubPanel);
            data1.Label = sName;
            data1.LineNum = nIndex;
            data1.data = element;

            pNode.SetData(data1);

            m_TreeViewItem.Items.Add(tempNewItem);
            // Init must come before the NEWROW command below, because executeContextMenuNewRow
            // reads the new item's Tag and Header to give the sub-panel its first row; the
            // temporary command has its CommandText cleared.
            tempNewItem.Init(pNode);

            //没有内容的控件，不能进行粘贴操作
            new ZwTreeViewItemContextMenuCommand(tempNewItem, EnumContextMenu.NEWROW) { CommandText = null }.Execute(tempNewItem);

            m_TreeViewItem.IsExpanded = true;
            tempNewItem.Focus();

            // For a ZwRibbonRow the sub-panel is placed in the row's sub-element only when the row
            // holds exactly one non-null sub-element; a ZwRibbonElement takes it directly.
            if (p is ZwRibbonRow)
            {
                if (((p as ZwRibbonRow)).SubElements.Count == 1 && ((p as ZwRibbonRow).SubElements[0]) != null)
                {
                    (( p as ZwRibbonRow).SubElements[0].SubElements).Add(element);
                }
            }
            else if (p is ZwRibbonElement)
            {
                (( p as ZwRibbonElement).SubElements).Add(element);
            }

            tempNewItem.GeneratorTreeViewItemContextMenu();
         
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);     
        }

        /// <summary>
        /// 删除命令.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuDeleteCommand(object parameter)
        {
            // Only a launcher header is handled: clearing its UID and CommandID unbinds the
            // command while the entry stays, and the item's delete menu entry is disabled because
            // the entry now holds no command.
            object p = m_TreeViewItem.Tag;

            if (m_TreeViewItem.Header is RenviVelLauncher)
            {
                (m_TreeViewItem.Header as RenviVelLauncher).UID = string.Empty;
                (m_TreeViewItem.Header as RenviVelLauncher).CommandID = string.Empty;
                if (m_TreeViewItem.m_dlgDelMenuItem != null)
                {
                    m_TreeViewItem.m_dlgDelMenuItem.IsEnabled = false;
                }

                ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.REFRESHPROPERTY, null, null);
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SETFILEMODIFIED, null, null);
            }
        }

        /// <summary>
        /// 设为默认工作空间.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuSetDefault(object parameter)
        {
            // Only workspace nodes are handled; other node data makes the method return with
            // nothing changed.
            INode node = m_TreeViewItem.Tag as INode;
            ZwWorkSpaceInfo pInfo = node.GetData() as ZwWorkSpaceInfo;

            if (pInfo == null)
                return;

            // SETDEFAULTWORKSPACE goes out before this workspace's DefaultWorkspace is set to the
            // string "true"; the label is refreshed afterwards so the tree shows the new state.
            m_MsgCenter.SendMessage(null, null, MsgType.SETDEFAULTWORKSPACE, null, null);

            pInfo.DefaultWorkspace = "true";


            m_TreeViewItem.UpdateLabel();

            m_MsgCenter.SendMessage(null, null, MsgType.SETFILEMODIFIED, null, null);
            m_MsgCenter.SendMessage(null, null, MsgType.REFRESHPROPERTY, null, null);
        }

        /// <summary>
        /// 设为当前工作空间.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuSetCurrent(object parameter)
        {
            // Only workspace nodes are handled; the file lists are reached through the info's
            // m_pCuiFile, which executeContextMenuNewWS sets on creation.
            INode node = m_TreeViewItem.Tag as INode;
            ZwWorkSpaceInfo pInfo = node.GetData() as ZwWorkSpaceInfo;

            if (pInfo == null)
            {
                return;
            }

            List<ZwWorkSpaceConfig> pConfigList = (pInfo.m_pCuiFile as ZwCUIFile).m_WorkSpaceConfig;
            List<ZwWorkSpaceInfo> pInfoList = (pInfo.m_pCuiFile as ZwCUIFile).m_WorkSpaceInfo;

            try
            {
                // The config is matched by name, ignoring case. Only when one matches are
                // bMyWorkspace cleared on every config and bIsCurrent on every info, then set on
                // this pair, leaving one current workspace.
                ZwWorkSpaceConfig pWorkSpace = pConfigList.Find(s =>
                {
                    return (string.Compare(s.Name.sText, pInfo.Name.sText, true) == 0);
                });

                if (pWorkSpace != null)
                {
                    foreach (ZwWorkSpaceConfig espConfig in pConfigList)
                    {
                        espConfig.bMyWorkspace = false;
                    }

                    foreach (ZwWorkSpaceInfo espInfo in pInfoList)
                    {
                        espInfo.bIsCurrent = false;
                    }

                    pInfo.bIsCurrent = true;
                    pWorkSpace.bMyWorkspace = true;
                }
            }

            catch (Exception)
            {

            }

            // Exceptions in the lookup are swallowed; after the broadcast, bIsCurrent is set on
            // this info whether or not a config matched, and the label is refreshed.
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SETCURRENTWORKSPACE, null, null);

            pInfo.bIsCurrent = true;
            m_TreeViewItem.UpdateLabel();
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SETFILEMODIFIED, null, null);
        }

        /// <summary>
        /// Adds the new qat.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewQAT(object parameter)
        {
            ZwTreeViewItem newItem = new ZwTreeViewItem();

            INode node = m_TreeViewItem.Tag as INode;
            ZwTreeViewItem parentItem = m_TreeViewItem;
            // On a toolbar node the new toolbar becomes its sibling, so the model parent and the
            // visual parent item are used instead.
            if (m_TreeViewItem.Tag is ZwQATNode)
            {
                node = (m_TreeViewItem.Tag as INode).ParentNode();
                parentItem = ZwWpfHelp.FindVisualParent<ZwTreeViewItem>(m_TreeViewItem);
            }

            // The file's toolbar list is read from the node chosen above.
            List<ZwQuickAccessToolbar> lstQAT = (((node as ZwMenuNode).CUIFile as ZwCUIFile).m_QAT.qat);

            // strName stays null when no parent item was found; otherwise numbering starts at 1
            // against the parent's existing children.
            int index = 1;
            string strName = null;
            if (parentItem != null)
            {
                strName = parentItem.GenerateNewSubItemNameBySequence(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3726").ToString(), ref index);
            }

            INode qatNode = (node as ZwMenuNode).CreateNode<ZwQuickAccessToolbar, ZwQATNode>(false);

            ZwQuickAccessToolbar qat = qatNode.GetData() as ZwQuickAccessToolbar;
            qat.Name.sText = strName;
            // Each toolbar gets a fresh UID in "N" GUID format.
            qat.UID = System.Guid.NewGuid().ToString("N");

            lstQAT.Add(qat);
            // The seven default entries from AddDefaultQATItem are added to the model and under
            // newItem before newItem joins the tree; each of those calls also sends its own two
            // broadcasts.
            AddDefaultQATItem(qatNode, newItem);

            parentItem.Items.Add(newItem);
            newItem.Init(qatNode);
            parentItem.IsExpanded = true;

            newItem.Focus();
            newItem.IsRename = true;
            newItem.GeneratorTreeViewItemContextMenu();

            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
        }

        /// <summary>
        /// 退出工作空间编辑.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuQuitCustomWorkSpace(object parameter)
        {
            // Only a broadcast is sent; no local state changes here.
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.QUITWORKSPACESQUIENCE, null, null);
        }

        /// <summary>
        /// 自定义工作空间.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuCustomWS(object parameter)
        {
            // Non-workspace nodes are ignored; a workspace's info is wrapped in a ZwCUIWorkSpace
            // and sent as the data of CUSTOMERWORKSPACESQUIENCE.
            if (m_TreeViewItem == null)
                return;

            INode node = m_TreeViewItem.Tag as INode;

            if (!(node.GetData() is ZwWorkSpaceInfo))
            {
                return;
            }

            ZwCUIWorkSpace Ws = new ZwCUIWorkSpace(node.GetData() as ZwWorkSpaceInfo);
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.CUSTOMERWORKSPACESQUIENCE, Ws, null);
        }

        /// <summary>
        /// 复制节点.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuCopy(object parameter)
        {
            // m_CopyNode is static and shared by all commands; it holds the tree item reference,
            // so a later paste reads that item's Tag as it is at paste time.
            ZwUCHelp.m_CopyNode = m_TreeViewItem;
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.COPYWORKSPACE, m_TreeViewItem, null);
        }

        /// <summary>
        /// 是否能够粘贴.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private bool CanBePaste(object parameter)
        {
            // The clipboard may hold a tree item (a model node) or a ListBoxItem whose content is
            // a ZwMenuMacro; each kind goes to its own CanBePaste overload, which performs the
            // paste itself, and only when IsSameFile agrees.
            bool bCanBePaste = false;
            if (ZwUCHelp.m_CopyNode is ZwTreeViewItem)
            {
                if (IsSameFile())
                {
                    CanBePaste((ZwUCHelp.m_CopyNode as ZwTreeViewItem).Tag as INode);
                }
            }
            else if (ZwUCHelp.m_CopyNode is System.Windows.Controls.ListBoxItem)
            {
                ZwMenuMacro macro = (ZwUCHelp.m_CopyNode as System.Windows.Controls.ListBoxItem).Content as ZwMenuMacro;
                if (IsSameFile())
                {
                    CanBePaste(macro);

                }
            }

            return bCanBePaste;
        }

        /// <summary>
        /// 是否能粘贴到相同的目标.
        /// </summary>
        /// <returns></returns>
        private bool IsSameFile()
        {
            // The target's file comes from this item's node; a clipboard entry that is not a tree
            // item, such as a macro list entry, is accepted without a file check.
            ICUIFile pFile1 = (m_TreeViewItem.Tag as ZwMenuNode).CUIFile as ZwCUIFile;
            ICUIFile pFile2 = null;
            if (ZwUCHelp.m_CopyNode is ZwTreeViewItem)
            {
                pFile2 = ((ZwUCHelp.m_CopyNode as ZwTreeViewItem).Tag as ZwMenuNode).CUIFile as ZwCUIFile;
            }
            else
            {
                return true;
            }

            // The actual comparison is left to ZwCUIFile.IsSameFile.
            return (pFile1 as ZwCUIFile).IsSameFile(pFile2);
        }

        /// <summary>
        /// Determines whether this instance [can be paste] the specified macro.
        /// </summary>
        /// <param name="macro">The macro.</param>
        /// <returns>
        ///   <c>true</c> if this instance [can be paste] the specified macro; otherwise, <c>false</c>.
        /// </returns>
        private bool CanBePaste(ZwMenuMacro macro)
        {
            // This overload both checks and pastes a macro: it returns false for a null macro, an
            // item without a node, or an unsupported target, and on success adds the new node and
            // its tree item.
            if (macro == null)
            {
                return false;
            }

            bool bResult = false;
            INode node = m_TreeViewItem.Tag as INode;

            if (node == null)
            {
                return bResult;
            }

            ZwTreeViewItem newItem = new ZwTreeViewItem();
            INode tmpNode = null;
            INode node1 = null;
            ZwTreeViewItem item1 = null;

            // On a toolbar or toolbar item the entry goes into the toolbar, which is the item's
            // parent when pasted on an item; tree item and model parent are chosen to match.
            if (node is ZwQATItemNode || node is ZwQATNode)
            {
                node1 = node is ZwQATItemNode ? node.ParentNode() : node;
                item1 = node is ZwQATItemNode ? m_TreeViewItem.Parent as ZwTreeViewItem : m_TreeViewItem;

                tmpNode = (node1 as ZwMenuNode).CreateNode<ZwQuickAccessToolbarStandardItem, ZwQATItemNode>(false);
                ZwQuickAccessToolbarStandardItem newElement = tmpNode.GetData() as ZwQuickAccessToolbarStandardItem;

                // Custom macros are referenced by their own Id; any other macro by the macro's
                // UID.
                if (macro.Macro is ZwCustomMacro)
                {
                    newElement.Id = (macro.Macro as ZwCustomMacro).Id;
                }
                else
                {
                    newElement.Id = macro.UID;
                }

                newElement.showName = macro.Macro.Name.sText;

                ZwQuickAccessToolbar pPar = node1.GetData() as ZwQuickAccessToolbar;
                pPar.Items.Add(newElement);

                bResult = true;
            }
            else if (node is ZwGroupMainCMDNode)// 下部命令栏
            {
                (node.GetData() as RenviVelLauncher).CommandID = macro.UID;
                (node.GetData() as RenviVelLauncher).UID = System.Guid.NewGuid().ToString("N");

                // For the command slot the launcher already in the node is rebound in place:
                // CommandID takes the macro UID and the launcher gets a new UID; no node or tree
                // item is created, so it returns before the shared tail.
                return true;
            }
            else if (node is ZwGroupRowNode || node is ZwSubRowNode)//工作面板上
            {
                // On a row or sub-row, a command element from InitNewCommand is appended to the
                // wrapped element, or to the first sub-element of a ZwRibbonRow; a row whose data
                // is not ZwRibbonRowNodeData is refused.
                node1 = node;
                item1 = m_TreeViewItem;

                tmpNode = (node1 as ZwMenuNode).CreateNode<ZwRibbonElement, ZwMenuItemNode>(false);
                ZwRibbonElement element = tmpNode.GetData() as ZwRibbonElement;
                InitNewCommand(element, macro);

                if (node.GetData() is ZwRibbonRowNodeData)
                {
                    if ((node.GetData() as ZwRibbonRowNodeData).data is ZwRibbonElement)
                    {
                        ((node.GetData() as ZwRibbonRowNodeData).data as ZwRibbonElement).SubElements.Add(tmpNode.GetData() as ZwRibbonElement);
                    }
                    else if ((node.GetData() as ZwRibbonRowNodeData).data is ZwRibbonRow)
                    {
                        ((node.GetData() as ZwRibbonRowNodeData).data as ZwRibbonRow).SubElements[0].SubElements.Add(tmpNode.GetData() as ZwRibbonElement);
                    }
                }
                else
                {
                    return false;
                }
                bResult = true;
            }
            else if (node is ZwMenuItemNode)
            {

                // On a menu item the target depends on CtrName, compared ignoring case: a split
                // button takes the command inside itself, a command button passes it to its
                // parent; any other name leaves node1 null and is refused.
                object bTag = node.GetData();
                if (bTag is ZwRibbonElement && !string.IsNullOrEmpty((bTag as ZwRibbonElement).CtrName))
                {

                    if (string.Compare((bTag as ZwRibbonElement).CtrName, "RibbonSplitButton", true) == 0)
                    {
                        node1 = node;
                        item1 = m_TreeViewItem;
                    }
                    else if (string.Compare((bTag as ZwRibbonElement).CtrName, "RibbonCommandButton", true) == 0)
                    {
                        node1 = node.ParentNode();
                        item1 = m_TreeViewItem.Parent as ZwTreeViewItem;
                    }

                    if (item1 == null || node1 == null)
                    {
                        return false;
                    }

                    // The chosen target must carry a ZwRibbonElement or a ZwRibbonRowNodeData,
                    // otherwise there is no list to add the element to.
                    object data = node1.GetData();
                    if (data == null || (!(data is ZwRibbonElement) && !(data is ZwRibbonRowNodeData)))
                    {
                        return false;
                    }

                    tmpNode = (node1 as ZwMenuNode).CreateNode<ZwRibbonElement, ZwMenuItemNode>(false);
                    ZwRibbonElement element = tmpNode.GetData() as ZwRibbonElement;
                    InitNewCommand(element, macro);

                    if (data is ZwRibbonElement)
                    {
                        (data as ZwRibbonElement).SubElements.Add(tmpNode.GetData() as ZwRibbonElement);
                    }
                    else if (data is ZwRibbonRowNodeData)
                    {
                        object pElementData = (data as ZwRibbonRowNodeData).data;

                        if (pElementData is ZwRibbonElement)
                        {
                            (pElementData as ZwRibbonElement).SubElements.Add(tmpNode.GetData() as ZwRibbonElement);
                        }
                        else if (pElementData is ZwRibbonRow)
                        {
                            (pElementData as ZwRibbonRow).SubElements[0].SubElements.Add(tmpNode.GetData() as ZwRibbonElement);
                        }
                    }


                    bResult = true;
                }
            }

            // Shared tail: the new node is attached to node1 only when it has no parent yet, so it
            // is never added twice, then its tree item goes under item1 and the change is
            // broadcast.
            if (bResult)
            {
                if (tmpNode.ParentNode() == null)
                {
                    node1.Add(tmpNode);
                }
                item1.Items.Add(newItem);
                newItem.Init(tmpNode);

                ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
                ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
            }

            return bResult;
        }

        /// <summary>
        /// Determines whether this instance [can be paste] the specified p node.
        /// </summary>
        /// <param name="pNode">The p node.</param>
        /// <returns>
        ///   <c>true</c> if this instance [can be paste] the specified p node; otherwise, <c>false</c>.
        /// </returns>
        private bool CanBePaste(INode pNode)
        {
            // Checks and pastes a copied model node onto this item. Each branch pairs a target
            // kind with a source kind, sets destNode (model parent), cloneNode and item1 (tree
            // parent), and registers the clone's data where that kind is kept.
            bool bResult = false;
            INode node = m_TreeViewItem.Tag as INode;
            if (node == null || pNode == null)
            {
                return bResult;
            }

            ZwTreeViewItem item1 = null;
            ZwTreeViewItem item2 = new ZwTreeViewItem();
            INode cloneNode = null;
            INode destNode = null;

            // Workspaces: pasting on a workspace makes a sibling, on the root a child; the clone's
            // info is added to the file's info list.
            if ((node is ZwWSNode || node is ZwWSRootNode) && pNode is ZwWSNode)//工作空间
            {
                destNode = node is ZwWSNode ? node.ParentNode() : node;
                cloneNode = (pNode as ZwWSNode).Clone();
                item1 = node is ZwWSNode ? m_TreeViewItem.Parent as ZwTreeViewItem : m_TreeViewItem;
                ICUIFile pFile = (node as ZwMenuNode).CUIFile;
                // The copied workspace's config is found by case-insensitive name match and cloned
                // as well, so the pasted info gets its own config entry; with no match only the
                // info is added.
                ZwWorkSpaceConfig pConfig = ((pFile as ZaldeLixCUIFile).m_WorkSpaceConfig as List<ZwWorkSpaceConfig>).Find(s =>
                    {
                        return (0 == string.Compare((pNode.GetData() as ZwWorkSpaceInfo).Name.sText, s.Name.sText, true));
                    });

                if (pConfig != null)
                {
                    ZwWorkSpaceConfig newConfig = pConfig.Clone();
                    (pFile as ZaldeLixCUIFile).m_WorkSpaceConfig.Add(newConfig);
                }

                (pFile as ZaldeLixCUIFile).m_WorkSpaceInfo.Add(cloneNode.GetData() as ZwWorkSpaceInfo);
                bResult = true;
            }
            else if ((node is ZwQATNode || node is ZwQATRootNode) && pNode is ZwQATNode)//快速访问工具栏
            {
                // Toolbars follow the same sibling-or-child rule and go into the file's QAT list.
                destNode = node is ZwQATNode ? node.ParentNode() : node;
                cloneNode = ((pNode as ZwQATNode) as ZwNode).Clone();
                item1 = node is ZwQATNode ? m_TreeViewItem.Parent as ZwTreeViewItem : m_TreeViewItem;
                ICUIFile pFile = (node as ZwMenuNode).CUIFile;

                (pFile as ZaldeLixCUIFile).m_QAT.qat.Add(cloneNode.GetData() as ZwQuickAccessToolbar);

                bResult = true;
            }
            else if ((node is ZwQATItemNode || node is ZwQATNode) && pNode is ZwQATItemNode)//快速访问工具栏
            {
                // Toolbar items go into the Items of the target toolbar, which is the item's
                // parent when pasted on an item.
                destNode = node is ZwQATItemNode ? node.ParentNode() : node;
                cloneNode = ((pNode as ZwQATItemNode) as ZwNode).Clone();
                item1 = node is ZwQATItemNode ? m_TreeViewItem.Parent as ZwTreeViewItem : m_TreeViewItem;
                (destNode.GetData() as ZwQuickAccessToolbar).Items.Add(cloneNode.GetData() as ZwQuickAccessToolbarStandardItem);

                bResult = true;
            }
            else if ((node is ZwRibbonTabNode || node is ZwTabRootNode) && pNode is ZwRibbonTabNode)//功能区下部
            {
                // Tabs follow the sibling-or-child rule and go into the file's m_Tabs list.
                destNode = node is ZwRibbonTabNode ? node.ParentNode() : node;
                cloneNode = ((pNode as ZwRibbonTabNode) as ZwNode).Clone();
                item1 = node is ZwRibbonTabNode ? m_TreeViewItem.Parent as ZwTreeViewItem : m_TreeViewItem;
                ICUIFile pFile = (node as ZwMenuNode).CUIFile;

                (pFile as ZaldeLixCUIFile).m_Tabs.Add(cloneNode.GetData() as ZwRibbonTabSource);

                bResult = true;
            }
            else if ((node is ZwRibbonGroupNode || node is ZwGroupRootNode) && pNode is ZwRibbonGroupNode)
            {
                // Panels follow the sibling-or-child rule and go into the file's m_Panels list.
                destNode = node is ZwRibbonGroupNode ? node.ParentNode() : node;
                cloneNode = ((pNode as ZwRibbonGroupNode) as ZwNode).Clone();
                item1 = node is ZwRibbonGroupNode ? m_TreeViewItem.Parent as ZwTreeViewItem : m_TreeViewItem;
                ICUIFile pFile = (node as ZwMenuNode).CUIFile;

                (pFile as ZaldeLixCUIFile).m_Panels.Add(cloneNode.GetData() as ZwRibbonPanelSource);

                bResult = true;
            }
            else if (node is ZwRibbonTabNode && pNode is ZwRibbonGroupNode)//在选项卡上粘贴面板
            {
                // A panel pasted on a tab is not cloned: the tab gains a
                // ZwRibbonPanelSourceReference naming the panel's UID, with a new UID of its own,
                // and a ZwTabGroupNode given the source panel's data is added under the tab.
                destNode = node;

                ZwRibbonPanelSourceReference pRef = new ZwRibbonPanelSourceReference();
                pRef.PanelId = (pNode.GetData() as ZwRibbonPanelSource).UID;
                pRef.UID = System.Guid.NewGuid().ToString("N");

                cloneNode = new ZwTabGroupNode((pNode as ZwRibbonGroupNode as ZwMenuNode).CUIFile);
                cloneNode.SetData(pNode.GetData());
                ((node as ZwRibbonTabNode).GetData() as ZwRibbonTabSource).pPanels.Add(pRef);
                item1 = m_TreeViewItem;
                destNode.Add(cloneNode);
                bResult = true;
            }
            else if (pNode is ZwMenuItemNode)
            {
                // Only ribbon elements can be pasted as menu items. A split button is accepted on
                // a row or beside another menu item, but refused when that item's parent is itself
                // a menu item or the target is of any other kind.
                object pNodeData = pNode.GetData();

                if (!(pNodeData is ZwRibbonElement))
                {
                    return false;
                }
                if (string.Compare((pNodeData as ZwRibbonElement).CtrName, "RibbonSplitButton", true) == 0)
                {
                    if (node is ZwGroupRowNode || node is ZwSubRowNode)
                    {
                        destNode = node;
                        item1 = m_TreeViewItem;
                    }
                    else if (node is ZwMenuItemNode)
                    {
                        destNode = node.ParentNode();

                        item1 = m_TreeViewItem.Parent as ZwTreeViewItem;

                        if (destNode is ZwMenuItemNode)
                        {
                            return bResult;
                        }
                    }
                    else
                    {
                        return bResult;
                    }


                    cloneNode = ((pNode as ZwMenuItemNode) as ZwNode).Clone();
                    bResult = true;
                }
                else if (node is ZwMenuItemNode)
                {
                    // Other elements pasted on a split button go inside it; on any other menu item
                    // they become its sibling.
                    object bTag = node.GetData();
                    if (string.Compare((bTag as ZwRibbonElement).CtrName, "RibbonSplitButton", true) == 0)
                    {
                        destNode = node;
                        cloneNode = (pNode as ZwMenuItemNode as ZwNode).Clone();
                        item1 = m_TreeViewItem;
                        bResult = true;
                    }
                    else
                    {
                        destNode = node.ParentNode();
                        cloneNode = (pNode as ZwMenuItemNode as ZwNode).Clone();
                        item1 = m_TreeViewItem.Parent as ZwTreeViewItem;
                        bResult = true;
                    }

                }
                else if (node is ZwGroupRowNode || node is ZwSubRowNode)
                {
                    // On a row or sub-row, a copied menu item is cloned straight into it.
                    destNode = node;
                    cloneNode = (pNode as ZwMenuItemNode as ZwNode).Clone();
                    item1 = m_TreeViewItem;
                    bResult = true;
                }

                if (bResult)
                {
                    // The clone's element is attached according to the target's data: a row
                    // directly, row node data through its wrapped object (first sub-element for a
                    // ZwRibbonRow), or an element directly.
                    object data1 = destNode.GetData();
                    if (data1 is ZwRibbonRow)
                    {
                        (data1 as ZwRibbonRow).SubElements.Add(cloneNode.GetData() as ZwRibbonElement);
                    }
                    else if (data1 is ZwRibbonRowNodeData)
                    {
                        object data2 = (data1 as ZwRibbonRowNodeData).data;
                        if (data2 is ZwRibbonElement)
                        {
                            (data2 as ZwRibbonElement).SubElements.Add(cloneNode.GetData() as ZwRibbonElement);
                        }
                        else if (data2 is ZwRibbonRow)
                        {
                            (data2 as ZwRibbonRow).SubElements[0].SubElements.Add(cloneNode.GetData() as ZwRibbonElement);
                        }
                    }
                    else if (data1 is ZwRibbonElement)
                    {
                        (data1 as ZwRibbonElement).SubElements.Add(cloneNode.GetData() as ZwRibbonElement);
                    }
                }
            }
            else if ((node is ZwGroupRowNode) && pNode is ZwSubPanelNode)
            {
                // A sub-panel pasted on a group row adds the element wrapped in the clone's row
                // node data to the row's element list.
                destNode = node;
                cloneNode = (pNode as ZwSubPanelNode as ZwNode).Clone();
                item1 = m_TreeViewItem;

                object data1 = destNode.GetData();
                if (data1 is ZwRibbonRow)
                {
                    (data1 as ZwRibbonRow).SubElements.Add(((cloneNode.GetData() as ZwRibbonRowNodeData).data as ZwRibbonElement));
                }
                else if (data1 is ZwRibbonRowNodeData)
                {
                    ((data1 as ZwRibbonRowNodeData).data as ZwRibbonElement).SubElements.Add((cloneNode.GetData() as ZwRibbonRowNodeData).data as ZwRibbonElement);
                }

                bResult = true;
            }

            if (bResult)
            {
                // A clone whose parent is not destNode is removed from its current parent's
                // sub-node list and added to destNode, so the model parent matches the tree parent
                // item1.
                if (cloneNode.ParentNode() != destNode)
                {
                    cloneNode.ParentNode().GetSubNode().Remove(cloneNode);
                    destNode.Add(cloneNode);
                }
                // The new tree item is selected after Init, then the change is broadcast.
                item1.Items.Add(item2);
                item2.Init(cloneNode);
                item2.IsSelected = true;
                ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SETFILEMODIFIED, null, null);
            }

            return bResult;
        }

        /// <summary>
        /// 粘贴.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuPaste(object parameter)
        {
            // With nothing copied, paste does nothing; the overloads read the clipboard from
            // ZwUCHelp.m_CopyNode, not from the parameter.
            if (ZwUCHelp.m_CopyNode == null)
            {
                return;
            }

            CanBePaste(parameter);
        }

        /// <summary>
        /// 复制.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuDuplicate(object parameter)
        {
            // Duplicate is copy followed by paste on the same item: the clipboard is set to this
            // item and the item's own m_PasteMenuItem command runs when that entry exists.
            ZwUCHelp.m_CopyNode = m_TreeViewItem;
            if (m_TreeViewItem.m_PasteMenuItem != null)
            {
                m_TreeViewItem.m_PasteMenuItem.Command.Execute(parameter);
            }
        }

        /// <summary>
        /// 查找.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuFind(object parameter)
        {
            // Opens the search window modally, with source 0 set before showing it.
            ZwFrmSearch pFind = new ZwFrmSearch();
            pFind.SetSource(0);
            pFind.ShowDialog();
        }

        /// <summary>
        /// 创建快速访问工具栏下拉菜单.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewDropdownMenuInQAT(object parameter)
        {
            ZwTreeViewItem newItem = new ZwTreeViewItem();
            INode node = m_TreeViewItem.Tag as INode;

            // The toolbar entry is a ZwQuickAccessToolbarStandardItem2 whose element is a
            // split-button ZwRibbonElement built here rather than by CreateNode.
            ZwMenuNode pNode = (node as ZwMenuNode).CreateNode<ZwQuickAccessToolbarStandardItem2, ZwQATItemNode>(true);
            ZwQuickAccessToolbarStandardItem2 newButton = pNode.GetData() as ZwQuickAccessToolbarStandardItem2;
            ZwRibbonElement element = new ZwRibbonElement();

            AddElementAttributes(element, "RibbonSplitButton");
            newButton.element = element;

            m_TreeViewItem.Items.Add(newItem);
            newItem.Init(pNode);

            m_TreeViewItem.IsExpanded = true;
            newItem.IsRename = true;

            // The current item's header must be the ZwQuickAccessToolbar that receives the new
            // entry.
            ZwQuickAccessToolbar pPar = m_TreeViewItem.Header as ZwQuickAccessToolbar;
            pPar.Items.Add(newButton);
            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
        }

        /// <summary>
        /// 新建分割线.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuInsertSeperator(object parameter)
        {
            ZwTreeViewItem newItem = new ZwTreeViewItem();
            INode node = m_TreeViewItem.Tag as INode;

            ZwMenuNode pNode = null;
            ZwQuickAccessToolbarStandardItem newButton = null;                             
            ZwRibbonElement newButton1 = null;
            INode pMenuNode = null;
            ZwTreeViewItem parentItem = null;

            if (node is ZwQATNode)
            {
                // On a toolbar node the separator entry is appended at the end, both in the model
                // and in the tree.
                pMenuNode = node;
                pNode = (pMenuNode as ZwMenuNode).CreateNode<ZwQuickAccessToolbarStandardItem, ZwQATItemNode>(true);
                newButton = pNode.GetData() as ZwQuickAccessToolbarStandardItem;

                parentItem = m_TreeViewItem;
                parentItem.Items.Add(newItem);
                newItem.Init(pNode);

                ZwQuickAccessToolbar pPar = (pMenuNode as ZwQATNode).GetData() as ZwQuickAccessToolbar;
                pPar.Items.Add(newButton);
            }
            else if (node is ZwQATItemNode)
            {
                // On a toolbar item the separator goes right after it, in the model with
                // InsertAfter and in the tree at the next index. Example: the current item at
                // index 2 of its parent puts the separator at index 3.
                pMenuNode = node.ParentNode() as ZwQATNode;
                if (pMenuNode == null)
                {
                    return;
                }

                // The entry is built directly with ZwQuickAccessToolbarStandardItem(true) instead
                // of through CreateNode.
                pNode = new ZwQATItemNode((node as ZwMenuNode).CUIFile);
                pNode.SetData(new ZwQuickAccessToolbarStandardItem(true));

                (pMenuNode as ZwQATNode).InsertAfter(pNode, node);

                newButton = pNode.GetData() as ZwQuickAccessToolbarStandardItem;

                parentItem = m_TreeViewItem.Parent as ZwTreeViewItem;

                int index = parentItem.Items.IndexOf(m_TreeViewItem);
                parentItem.Items.Insert(index + 1, newItem);
                newItem.Init(pNode);
            }
            else if (node is ZwMenuItemNode && (node.GetData() is ZwRibbonElement)
                && string.Compare((node.GetData() as ZwRibbonElement).CtrName, "RibbonSplitButton", true) == 0)
            {
                // On a split button the separator becomes its last child element.
                pMenuNode = node;

                pNode = (pMenuNode as ZwMenuNode).CreateNode<ZwRibbonElement, ZwMenuItemNode>(true);
                newButton1 = pNode.GetData() as ZwRibbonElement;

                m_TreeViewItem.Items.Add(newItem);
                newItem.Init(pNode);


                ZwRibbonElement pPar = node.GetData() as ZwRibbonElement;
                pPar.SubElements.Add(newButton1);
            }

            // Any other node kind produced no separator, so nothing further is changed.
            if (newButton == null && newButton1 == null)
            {
                return;
            }

            // Toolbar separators are marked by Id, a dashed display name and Line style; ribbon
            // separators get the RibbonSeparator attributes with the same name and style.
            if (newButton != null)
            {
                newButton.Id = "AcRibbonSeparator";
                newButton.showName = "---";
                newButton.SeparatorStyle = "Line";
            }
            if (newButton1 != null)
            {
                AddElementAttributes(newButton1, "RibbonSeparator");
                newButton1.Name = "---";
                ((newButton1) as ZwRibbonElement).SeparatorStyle = "Line";
            }

            m_TreeViewItem.IsExpanded = true;

            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
        }

        /// <summary>
        /// 创建新的分割线.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        private void executeContextMenuNewSeperator(object parameter)
        {
            ZwTreeViewItem newItem = new ZwTreeViewItem();
            INode node = m_TreeViewItem.Tag as INode;
            // Unlike executeContextMenuInsertSeperator, the separator is attached through the
            // current item's row node data and always appended at the end.
            ZwMenuNode pNode = (node as ZwMenuNode).CreateNode<ZwRibbonElement, ZwMenuItemNode>(false);
            ZwRibbonElement element = pNode.GetData() as ZwRibbonElement;

            AddElementAttributes(element, "RibbonSeparator");

            element.Name = "---";
            (element as ZwRibbonElement).SeparatorStyle = "Line";

            // The configured element is set back as the node's data.
            pNode.SetData(element);

            ZwRibbonRowNodeData data1 = m_TreeViewItem.Header as ZwRibbonRowNodeData;          
            object p = data1.data;

            if (p is ZwRibbonRow)
            {
                // For a ZwRibbonRow the separator is added only when the row holds exactly one
                // non-null sub-element; a ZwRibbonElement takes it directly.
                if (((p as ZwRibbonRow)).SubElements.Count == 1 && ((p as ZwRibbonRow).SubElements[0]) != null)
                {
                    (((p as ZwRibbonRow)).SubElements[0].SubElements).Add(element);
                }
            }
            else if (p is ZwRibbonElement)
            {
                ((p as ZwRibbonElement)).SubElements.Add(element);
            }

            m_TreeViewItem.Items.Add(newItem);
            newItem.Init(pNode);

            m_TreeViewItem.IsExpanded = true;
            newItem.Focus();

            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
        }

        /// <summary>
        /// Executes the specified parameter.
        /// </summary>
        /// <param name="parameter">The parameter.</param>
        public override void Execute(object parameter)
        {
            // A command built without a tree item does nothing; values with no case fall to
            // default and also do nothing.
            if (m_TreeViewItem == null)
                return;

            switch (m_MenuCommand)
            {
                case EnumContextMenu.NEWWORKSPACE:
                    executeContextMenuNewWS(parameter);
                    break;
                case EnumContextMenu.NEWROW:
                    executeContextMenuNewRow(parameter);
                    break;
                case EnumContextMenu.NEWGROUP:
                    executeContextMenuNewGroup(parameter);
                    break;
                case EnumContextMenu.DELETE:
                    executeContextMenuDelete(parameter);
                    break;
                case EnumContextMenu.DELETEFROMWORKSPACE:
                    executeContextMenuDeleteFromWorkSpace(parameter);
                    break;
                case EnumContextMenu.NEWTAB:
                    executeContextMenuNewTab(parameter);
                    break;
                case EnumContextMenu.RENAME:
                    executeContextMenuReName(parameter);
                    break;
                case EnumContextMenu.NEWDROPDOWNMENU:
                    executeContextMenuNewDropdownMenu(parameter);
                    break;
                case EnumContextMenu.NEWSUBPANEL:
                    executeContextMenuNewSubPanel(parameter);
                    break;
                case EnumContextMenu.DELETECOMMAND:
                    executeContextMenuDeleteCommand(parameter);
                    break;
                case EnumContextMenu.SETASDEFAULT:
                    executeContextMenuSetDefault(parameter);
                    break;
                case EnumContextMenu.SETASCURRENT:
                    executeContextMenuSetCurrent(parameter);
                    break;
                case EnumContextMenu.NEWQAT:
                    executeContextMenuNewQAT(parameter);
                    break;
                case EnumContextMenu.QUITCUSTOMWORKSPACE:
                    executeContextMenuQuitCustomWorkSpace(parameter);
                    break;
                case EnumContextMenu.CUSTOMIZEWORKSPACE:
                    executeContextMenuCustomWS(parameter);
                    break;
                case EnumContextMenu.COPY:
                    executeContextMenuCopy(parameter);
                    break;
                case EnumContextMenu.PASTE:
                    executeContextMenuPaste(parameter);
                    break;
                case EnumContextMenu.DUPLICATE:
                    executeContextMenuDuplicate(parameter);
                    break;
                case EnumContextMenu.FIND:
                    executeContextMenuFind(parameter);
                    break;
                case EnumContextMenu.NEWDROPDOWMENUINQAT:
                    executeContextMenuNewDropdownMenuInQAT(parameter);
                    break;
                case EnumContextMenu.INSERTSEPERATOR:
                    executeContextMenuInsertSeperator(parameter);
                    break;
                case EnumContextMenu.NEWSEPERATOR:
                    executeContextMenuNewSeperator(parameter);
                    break;
                default:
                    break;
            }
        }

        private void AddDefaultQATItem(INode pParent, ZwTreeViewItem pZwParent)
        {
            // The seven entries are added in this order, which is the order they appear under the
            // new toolbar in model and tree.
            AddDefaultQATItem("ID_QTNew", pParent, pZwParent);
            AddDefaultQATItem("ID_QTOpen", pParent, pZwParent);
            AddDefaultQATItem("ID_QTSave", pParent, pZwParent);
            AddDefaultQATItem("ID_QTSaveAs", pParent, pZwParent);
            AddDefaultQATItem("ID_QTPrint", pParent, pZwParent);
            AddDefaultQATItem("ID_QTUndo", pParent, pZwParent);
            AddDefaultQATItem("ID_QTRedo", pParent, pZwParent);
        }

        private void InitNewCommand(object obj, ZwMenuMacro macro)
        {
            // Non-element input is ignored. UID and MenuMacroID both take the macro's UID and Text
            // its name; a ZwCustomMacro becomes a RibbonControl with its display mode, minimum
            // width and Id, any other macro a large command button with text.
            if (!(obj is ZwRibbonElement))
            {
                return;
            }

            ZwRibbonElement element = obj as ZwRibbonElement;
            element.Attrs.Add("UID", macro.UID);
            element.Attrs.Add("Text", macro.Macro.Name.sText);
            element.Attrs.Add("MenuMacroID", macro.UID);

            if (macro.Macro is ZwCustomMacro)
            {
                element.CtrName = "RibbonControl";
                element.Attrs.Add("DisplayMode", (macro.Macro as ZwCustomMacro).DisplayMode);
                // MinWidth is converted to text, as every attribute value here is a string.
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

        private void AddDefaultQATItem(string sId, INode pParent, ZwTreeViewItem pZwParent)
        {
            // Creates one toolbar entry for the macro id sId under pParent, with its tree item
            // under pZwParent.
            INode node = (pParent as ZwMenuNode).CreateNode<ZwQuickAccessToolbarStandardItem, ZwQATItemNode>(false);
            ZwQuickAccessToolbarStandardItem item1 = node.GetData() as ZwQuickAccessToolbarStandardItem;
            item1.Id = sId;

            // Macro groups are searched in order, and the first macro whose UID equals sId
            // ignoring case supplies the display name; with no match showName is left as created.
            foreach (ZwMacroGroup pGroup in ((node as ZwMenuNode).CUIFile as ZwCUIFile).m_MenuGroup.MacroGroup)
            {
                ZwMenuMacro pMenuMacro = pGroup.Macros.Find(s =>
                    {
                        return (string.Compare(s.UID, sId, true) == 0);
                    });

                if (pMenuMacro != null)
                {
                    item1.showName = pMenuMacro.Macro.Name.sText;
                    break;
                }
            }

            // The entry joins the toolbar model before its tree item is created, and each call
            // broadcasts its own two messages.
            ZwQuickAccessToolbar pPar = pParent.GetData() as ZwQuickAccessToolbar;
            pPar.Items.Add(item1);

            ZwTreeViewItem newItem = new ZwTreeViewItem();
            pZwParent.Items.Add(newItem);
            newItem.Init(node);

            newItem.GeneratorTreeViewItemContextMenu();
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.SETFILEMODIFIED, null, null);
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.NEWWORKSPACEADDED, null, null);
        }


        private void AddElementAttributes(ZwRibbonElement element, string sType)
        {
            // Every element gets a new UID and its control name. The type is compared ignoring
            // case; a split button receives the full default set, a separator its Id and style,
            // and any other type, such as RibbonRow or RibbonRowPanel, nothing more.
            element.Attrs.Add("UID", System.Guid.NewGuid().ToString("N"));

            element.CtrName = sType;
            if (string.Compare(sType, "RibbonSplitButton", true) == 0)
            {
                element.Attrs.Add("Id", sType);
                element.Attrs.Add("Text", ZwWpfHelp.m_ResCenter.GetResource("ID_RB3418").ToString());
                element.Attrs.Add("KeyTip", "");
                element.Attrs.Add("SmallImage", "");
                element.Attrs.Add("LargeImage", "");
                element.Attrs.Add("Behavior", "SplitFollow");
                element.Attrs.Add("ListStyle", "IconText");
                element.Attrs.Add("ButtonStyle", "LargeWithText");
                element.Attrs.Add("Grouping", "false");
                return;
            }
            else if (string.Compare(sType, "RibbonSeparator", true) == 0)
            {
                // Separators get a fixed Id and an empty SeparatorStyle attribute; callers set the
                // SeparatorStyle property to Line separately.
                element.Attrs.Add("Id", "AcRibbonSeparator");
                element.Attrs.Add("SeparatorStyle", "");
            }
        }

        /// <summary>
        /// Gets the panel node.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns></returns>
        private ZwTreeViewItem GetPanelNode(ZwTreeViewItem item)
        {
            // Returns the parent item only when its header is a string equal, ignoring case, to
            // the resource text; no parent, or any other header, gives null.
            ZwTreeViewItem pParentItem = item.Parent as ZwTreeViewItem;
            if (pParentItem == null)
            {
                return null;
            }

            if (pParentItem.Header is string && string.Compare(pParentItem.Header.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064").ToString(), true) == 0)
            {
                // 容器面板
                return pParentItem;
            }

            return null;
        }

    }
}
