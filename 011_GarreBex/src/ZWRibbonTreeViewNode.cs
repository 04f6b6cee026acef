/*
 * Tree nodes for a ribbon customisation editor: each class wraps one kind of ribbon data (tabs,
 * panels, workspaces, quick access toolbars) and keeps its tree operations in step with the lists
 * behind them. Most overrides run the base tree operation first and then make the same change in a
 * list held by the shared ZwCUIFile (m_Tabs, m_Panels, m_WorkSpaceInfo, m_QAT.qat) or in the
 * parent source's own reference list. SetData and some constructors build child nodes from the
 * data. The index-based methods assume the order of tree children matches the order of the list
 * they mirror.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZwRibbonBase;
using System.Windows;

namespace GarreBex
{
    /// <summary>
    /// 功能区标签节点
    /// </summary>
    public class ZwRibbonTabNode : ZwMenuNode
    {
        /// <summary>
        /// The node starts empty. Its panel children are created only when SetData receives a
        /// ZwRibbonTabSource.
        /// </summary>
        public ZwRibbonTabNode(ICUIFile pFile)
            : base(pFile)
        {
        }
        /// <summary>
        /// Builds one ZwTabGroupNode per panel reference, in the order of pPanels. If the data is
        /// not a tab source, or there is no file, only the base data is stored.
        /// </summary>
        public override void SetData(object data)
        {
            base.SetData(data);
            if (m_pFile == null || m_data == null || !(m_data is ZwRibbonTabSource))
            {
                return;
            }
            ZwRibbonTabSource pData = m_data as ZwRibbonTabSource;

            foreach (ZwRibbonPanelSourceReference panelRef in pData.pPanels)
            {
                ZwTabGroupNode pNode = new ZwTabGroupNode(m_pFile);
                // Panels are resolved against the file's global panel list, so a tab holds only
                // references by id, not its own panel copies.
                List<ZwRibbonPanelSource> lstPanel = (m_pFile as ZwCUIFile).m_Panels;
                // The UID match ignores case. If no panel has the referenced id, Find returns null
                // and that null becomes the child's data.
                ZwRibbonPanelSource pPanel = lstPanel.Find(s => string.Compare(panelRef.PanelId,s.UID,true) == 0);

                pNode.SetData(pPanel);
                Add(pNode);
            }
        }
        /// <summary>
        /// Removes the child from the tree, then drops the tab's reference to that panel. The panel
        /// itself stays in m_Panels.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);

            ZwRibbonPanelSource pPanel = pChild.GetData() as ZwRibbonPanelSource;
            if (pPanel == null)
            {
                return;
            }

            ZwRibbonTabSource pTabSource = this.GetData() as ZwRibbonTabSource;
            if (pTabSource == null)
            {
                return;
            }

            // Only the first reference with a matching PanelId is removed, so a panel referenced
            // twice in one tab keeps its second reference.
            ZwRibbonPanelSourceReference panelRef = pTabSource.pPanels.Find(s => string.Compare(s.PanelId,pPanel.UID,true) == 0);
            if (panelRef != null)
            {
                pTabSource.pPanels.Remove(panelRef);
            }
        }
        /// <summary>
        /// Clones the tab source and wraps it in a new node. SetData on that node rebuilds its
        /// panel children from the cloned reference list.
        /// </summary>
        public override INode Clone()
        {
            ZwRibbonTabNode newNode = new ZwRibbonTabNode(m_pFile);

            ZwRibbonTabSource pSource = (m_data as ZwRibbonTabSource).Clone() as ZwRibbonTabSource;

            newNode.SetData(pSource);

            INode node = newNode as INode;
            INode pParent = this.ParentNode();
            // When this tab has no parent, the new node is built but not attached, and null is
            // returned.
            if (pParent == null)
            {
                return null;
            }
            pParent.Add(node);
            return node;
        }
        /// <summary>
        /// The base tree insert runs first. A new panel reference is then created in the tab's data
        /// and placed at the index the predecessor's reference had, which puts it ahead of that
        /// reference.
        /// </summary>
        public override void Insert(INode pChild, INode pPreChild)
        {
            if(pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild, pPreChild);

            ZwRibbonPanelSource preNode = pPreChild.GetData() as ZwRibbonPanelSource;
            ZwRibbonPanelSource currentNode = pChild.GetData() as ZwRibbonPanelSource;

            ZwRibbonTabSource pTabSource = GetData() as ZwRibbonTabSource;

            // Any of these being null means the children are not panel nodes or this node is not a
            // tab, so only the tree is changed.
            if(preNode == null || currentNode == null || pTabSource == null)
            {
                return;
            }

            ZwRibbonPanelSourceReference preRef = pTabSource.pPanels.Find(s => string.Compare(s.PanelId,preNode.UID,true) == 0);

            if(preRef == null)
            {
                return;
            }

            int nINdex = pTabSource.pPanels.IndexOf(preRef);
            ZwRibbonPanelSourceReference newRef = new ZwRibbonPanelSourceReference();
            // Every inserted reference gets its own fresh id in "N" format (32 hex digits, no
            // hyphens), even when the same panel is already referenced.
            newRef.UID = Guid.NewGuid().ToString("N");
            newRef.PanelId = currentNode.UID;

            pTabSource.pPanels.Insert(nINdex,newRef);
        }
        /// <summary>
        /// Accepts only 0 through Count-1, the positions of existing children. For example, with 3
        /// children, index 3 is rejected, so this method cannot append at the end.
        /// </summary>
        public override void InsertAt(int nIndex, INode pNode)
        {
            if(pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }
            base.InsertAt(nIndex,pNode);

            ZwRibbonPanelSource currentNode = pNode.GetData() as ZwRibbonPanelSource;

            ZwRibbonTabSource pTabSource = GetData() as ZwRibbonTabSource;            

            if (currentNode == null || pTabSource == null)
            {
                return;
            }

            ZwRibbonPanelSourceReference newRef = new ZwRibbonPanelSourceReference();
            newRef.UID = Guid.NewGuid().ToString("N");
            newRef.PanelId = currentNode.UID;

            // Uses the same index in pPanels as in the tree, which relies on the two being in the
            // same order.
            pTabSource.pPanels.Insert(nIndex, newRef);
        }
    }
    /// <summary>
    /// 功能区组节点
    /// </summary>
    public class ZwRibbonGroupNode : ZwMenuNode
    {
        /// <summary>
        /// Panel node. SetData lays out its children as: main command node, first-row controls,
        /// optional panel break, then later-row controls.
        /// </summary>
        public ZwRibbonGroupNode(ICUIFile pFile)
            : base(pFile)
        {
        }

        private int GetLineLast(int nLevel)
        {
            return 1;
        }

        private int GetLineLast(INode pNode)
        {
            int s = -1;

            if (pNode == null)
            {
                return s;
            }

            return s;
        }

        /// <summary>
        /// Creates a tree node for one ribbon element and recurses into its sub-elements. Row
        /// panels become ZwSubPanelNode, rows become a sub-row or group-row node depending on the
        /// parent, and anything else becomes a menu item holding the element itself.
        /// </summary>
        private void AddSubElement(INode pParent, ZwRibbonElement element, ref int nIndex)
        {
            ZwMenuNode pNode = null;
            if (string.Compare(element.CtrName, "RibbonRowPanel", true) == 0)
            {
                pNode = new ZwSubPanelNode(m_pFile); //子面板节点
                // The label comes from a format resource filled with the running counter. The
                // counter is advanced by ref only for rows and row panels, so buttons do not use
                // up numbers. Example: [Row, Button, RowPanel] starting at 1 labels the Row 1 and
                // the RowPanel 2, and the caller's counter ends at 3.
                string sLabel = string.Format(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3528", EnumResourceType.String).ToString(), nIndex);
                ZwRibbonRowNodeData pData = new ZwRibbonRowNodeData(EnumTreeViewNodeType.RibbonRowPanel);
                pData.Label = sLabel;
                pData.LineNum = nIndex;
                pData.data = element;
                pNode.SetData(pData);
                nIndex = nIndex + 1;
            }
            else if (string.Compare(element.CtrName, "RibbonRow", true) == 0)
            {
                // A row nested under a row panel gets a separate node type from a row that sits
                // directly in the panel.
                if(pParent is ZwSubPanelNode)
                {
                    pNode = new ZwSubRowNode(m_pFile);
                }
                else
                {
                    pNode = new ZwGroupRowNode(m_pFile); //行节点
                }
                string sLabel = string.Format(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3527", EnumResourceType.String).ToString(), nIndex);
                ZwRibbonRowNodeData pData = new ZwRibbonRowNodeData(EnumTreeViewNodeType.RibbonRow);
                pData.Label = sLabel;
                pData.LineNum = nIndex;
                pData.data = element;
                pNode.SetData(pData);
                nIndex = nIndex + 1;
            }
            else
            {
                pNode = new ZwMenuItemNode(m_pFile);
                pNode.SetData(element);
            }

            pParent.Add(pNode);

            // Each nesting level starts its own count at 1, independent of the caller's counter.
            int subIndex = 1;
            foreach (ZwRibbonElement sub in element.SubElements)
            {
                AddSubElement(pNode, sub,ref subIndex);
            }

        }

        /// <summary>
        /// Expands a ZwRibbonPanelSource into child nodes. Non-panel data is only stored.
        /// </summary>
        public override void SetData(object data)
        {
            base.SetData(data);
            if (m_data == null || m_pFile == null || !(m_data is ZwRibbonPanelSource))
            {
                return;
            }

            ZwRibbonPanelSource pData = m_data as ZwRibbonPanelSource;

            //主控制块
            ZwGroupMainCMDNode pCMDNode = new ZwGroupMainCMDNode(m_pFile);
            // The main command node always comes first and holds the panel's DialogBoxLauncher,
            // even if that is null.
            pCMDNode.SetData(pData.DialogBoxLauncher);
            Add(pCMDNode);
            //第一行数据，单独作为特殊处理
            if(pData.Row1.SubElements.Count > 0)
            {
                ///第一行下方的所有控件加入到当前这个节点上
                int rowIndex = 1;
                foreach (ZwRibbonElement element in pData.Row1.SubElements)
                {
                    AddSubElement(this, element, ref rowIndex);
                }
            }
            else
            {
                // An empty first row gets a placeholder RibbonRow element. It is written into the
                // data itself, so the panel source changes just by being displayed.
                ZwRibbonElement element = new ZwRibbonElement();
                element.CtrName = "RibbonRow";
                pData.Row1.SubElements.Add(element);

                ZwGroupRowNode pRowNode = new ZwGroupRowNode(m_pFile);
                string sLabel = string.Format(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3527", EnumResourceType.String).ToString(), 1);
                ZwRibbonRowNodeData pNodeData = new ZwRibbonRowNodeData(EnumTreeViewNodeType.RibbonRow);
                pNodeData.Label = sLabel;
                pNodeData.LineNum = 1;
                // The row node's data is Row1 itself, not the placeholder element added just
                // above.
                pNodeData.data = pData.Row1;
                pRowNode.SetData(pNodeData);

                Add(pRowNode);
            }

            //面板中断按钮
            if(pData.panelBreak != null)
            {
                // The break node holds only its label text, not the panelBreak object.
                ZwPanelBreakNode pNode = new ZwPanelBreakNode(m_pFile);
                string sLabel = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3107", EnumResourceType.String).ToString();
                pNode.SetData(sLabel);
                Add(pNode);
            }            

            //后续控件
            int rowIndex1 = 2;
            foreach (ZwRibbonRow lastRow in pData.Row2)
            {
                foreach (ZwRibbonElement element in lastRow.SubElements)
                {
                    AddSubElement(this, element, ref rowIndex1);
                }
            }
        }
        /// <summary>
        /// The main command node and the panel break are fixed parts of the panel, so requests to
        /// remove them are ignored. Other non-row children leave the tree, but their data is not
        /// changed.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            if(pChild is ZwGroupMainCMDNode || pChild is ZwPanelBreakNode)
            {
                return;
            }
            base.ReMove(pChild);
            if(pChild is ZwGroupRowNode)
            {
                //已经确认是行类型了
                object value = (pChild.GetData() as ZwRibbonRowNodeData).data;

                ZwRibbonPanelSource pSource = this.GetData() as ZwRibbonPanelSource;
                // The row's element is searched for first in Row1. A successful Remove ends the
                // search.
                if(pSource.Row1.SubElements.Remove(value as ZwRibbonElement))
                {
                    return;
                }

                foreach(ZwRibbonRow row in pSource.Row2)
                {
                    // In Row2, a match on a row's first sub-element removes the whole row.
                    // Otherwise the inherited DeleteElement searches under that first sub-element.
                    if(row.SubElements[0] == value)
                    {
                        pSource.Row2.Remove(row);
                        return;
                    }

                    //递归删除
                    if(DeleteElement(row.SubElements[0],value))
                    {
                        return;
                    }
                }
            }
        }
        /// <summary>
        /// Clones the panel source and prefixes its name with a localised copy word and a space, so
        /// the clone's name differs from the original's.
        /// </summary>
        public override INode Clone()
        {
            ZwRibbonGroupNode newNode = new ZwRibbonGroupNode(m_pFile);

            ZwRibbonPanelSource pSource = (m_data as ZwRibbonPanelSource).Clone() as ZwRibbonPanelSource;
            string sCopy = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3768", EnumResourceType.String).ToString();
            pSource.Name.sText = sCopy + " " + pSource.Name.sText;
            newNode.SetData(pSource);

            INode node = newNode as INode;
            INode pParent = this.ParentNode();
            // Without a parent, the clone is not attached and null is returned.
            if (pParent == null)
            {
                return null;
            }
            pParent.Add(node);
            return node;
        }
    }

    /// <summary>
    /// 操作空间根节点
    /// </summary>
    public class ZwWSRootNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwWSRootNode(ICUIFile pFile)
            : base(pFile)
        {
            // The root holds its own label string as data and builds one ZwWSNode per workspace in
            // file order.
            string sLabel = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3005",EnumResourceType.String).ToString();
            SetData(sLabel);

            foreach(ZwWorkSpaceInfo info in (m_pFile as ZwCUIFile).m_WorkSpaceInfo)
            {
                ZwWSNode pNode = new ZwWSNode(m_pFile);
                Add(pNode);
                pNode.SetData(info);
            }
        }
        /// <summary>
        /// Removes the node and, when its data is a workspace, removes that workspace from the
        /// file's list as well.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            if(pChild == null)
            {
                return;
            }
            base.ReMove(pChild);
            ZwWorkSpaceInfo pWS = pChild.GetData() as ZwWorkSpaceInfo;
            if(pWS == null)
            {
                return;
            }

            (m_pFile as ZwCUIFile).m_WorkSpaceInfo.Remove(pWS);
        }
        /// <summary>
        /// Removes by position in both the tree and m_WorkSpaceInfo. This is correct only while the
        /// two share the same order.
        /// </summary>
        public override void ReMoveAt(int nIndex)
        {
            if(nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }

            base.ReMoveAt(nIndex);
            (m_pFile as ZwCUIFile).m_WorkSpaceInfo.RemoveAt(nIndex);
        }
        public override void Insert(INode pChild, INode pPreChild)
        {
            if(pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild, pPreChild);

            ZwWorkSpaceInfo pPre = pPreChild.GetData() as ZwWorkSpaceInfo; 
            ZwWorkSpaceInfo pChildWS = pChild.GetData() as ZwWorkSpaceInfo;
            if(pPre == null || pChildWS == null)
            {
                return;
            }

            // The workspace is placed at the predecessor's current index in m_WorkSpaceInfo, which
            // puts it just ahead of the predecessor.
            int nIndex = (m_pFile as ZwCUIFile).m_WorkSpaceInfo.IndexOf(pPre);
            (m_pFile as ZwCUIFile).m_WorkSpaceInfo.Insert(nIndex,pChildWS);
        }
        /// <summary>
        /// Unlike the other roots' InsertAt, there is no range check here. The index goes unchanged
        /// to both the tree and the list.
        /// </summary>
        public override void InsertAt(int nIndex, INode pNode)
        {
            if (pNode == null)
            {
                return;
            }
            base.InsertAt(nIndex, pNode);

            ZwWorkSpaceInfo pChildWS = pNode.GetData() as ZwWorkSpaceInfo;
            if (pChildWS == null)
            {
                return;
            }

            (m_pFile as ZwCUIFile).m_WorkSpaceInfo.Insert(nIndex, pChildWS);
        }
    }
    /// <summary>
    /// 快速访问工具栏根节点
    /// </summary>
    public class ZwQATRootNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwQATRootNode(ICUIFile pFile)
            : base(pFile)
        {
            // Builds toolbar nodes and their item nodes from the file's QAT list, working out each
            // item's display name along the way.
            string sLabel = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006", EnumResourceType.String).ToString();
            SetData(sLabel);

            foreach (ZwQuickAccessToolbar pQAT in (m_pFile as ZwCUIFile).m_QAT.qat)
            {
                ZwQATNode pNode = new ZwQATNode(pFile);
                pNode.SetData(pQAT);

                foreach (ZwQuickAccessToolbarStandardItem item in pQAT.Items)
                {
                    ZwQATItemNode pItemNode = new ZwQATItemNode(pFile);
                    pItemNode.SetData(item);

                    // Items that carry a ribbon element are named from that element, and its
                    // sub-elements become child menu item nodes.
                    if (item is ZwQuickAccessToolbarStandardItem2)
                    {
                        ZwRibbonElement element = (item as ZwQuickAccessToolbarStandardItem2).element;
                        item.showName = element.ToString();

                        if (element.SubElements.Count > 0)
                        {
                            foreach (ZwRibbonElement e in element.SubElements)
                            {
                                ZwMenuItemNode itemNode = new ZwMenuItemNode(pFile);
                                itemNode.SetData(e);

                                pItemNode.Add(itemNode);
                            }
                        }
                    }
                    else
                    {
                        // Other items are named after their macro if one is found by id. Two fixed
                        // ids get built-in names. Any other item keeps the showName it already
                        // has.
                        ZwMenuMacro pMacro = FindMacroById(item.Id);
                        if (pMacro != null)
                        {
                            item.showName = pMacro.Macro.Name.sText.ToString();
                        }
                        else if (string.Compare(item.Id, "AcQATWorkspace", true) == 0)
                        {
                            item.showName = "Ribbon Combo Box - Workspace";
                        }
                        else if (string.Compare(item.Id, "AcRibbonSeparator", true) == 0)
                        {
                            item.showName = "---";
                        }
                    }

                    pNode.Add(pItemNode);
                }

                Add(pNode);
            }
        }

        //删除子节点
        public override void ReMove(INode pChild)
        {
            // The toolbar is removed from the file's list, and then every workspace drops its
            // reference to it.
            base.ReMove(pChild);
            (m_pFile as ZwCUIFile).m_QAT.qat.Remove(pChild.GetData() as ZwQuickAccessToolbar);

            //删除工作空间依赖的快速访问工具栏
            foreach (ZwWorkSpaceInfo info in (m_pFile as ZwCUIFile).m_WorkSpaceInfo)
            {
                foreach (ZwWSQuickAccessToolbarReference qat in info.qat)
                {
                    // Ids are compared without regard to case.
                    if (string.Compare(qat.ToolbarId, (pChild.GetData() as ZwQuickAccessToolbar).UID, true) == 0)
                    {
                        info.qat.Remove(qat);
                        // The break is required: it stops the loop over info.qat right after
                        // Remove has changed that list. It also means only the first matching
                        // reference per workspace is removed.
                        break;
                    }
                }
            }

        }

        public override void Insert(INode pChild, INode pPreChild)
        {
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild, pPreChild);

            ZwQuickAccessToolbar pPre = pPreChild.GetData() as ZwQuickAccessToolbar; 
            ZwQuickAccessToolbar pChildWS = pChild.GetData() as ZwQuickAccessToolbar;
            if(pPre == null || pChildWS == null)
            {
                return;
            }

            // Placement in the list happens only when the predecessor is found. Otherwise the tree
            // changes but the list does not.
            int nIndex = (m_pFile as ZwCUIFile).m_QAT.qat.IndexOf(pPre);
            if (nIndex > -1)
            {
                (m_pFile as ZwCUIFile).m_QAT.qat.Insert(nIndex, pChildWS);
            }
        }

        public override void InsertAt(int nIndex, INode pNode)
        {
            // Only the positions of existing children are valid. Count is rejected, so this method
            // cannot append at the end.
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count() - 1)
            {
                return;
            }

            base.InsertAt(nIndex, pNode);

            ZwQuickAccessToolbar pChildWS = pNode.GetData() as ZwQuickAccessToolbar;
            if (pChildWS == null)
            {
                return;
            }

            (m_pFile as ZwCUIFile).m_QAT.qat.Insert(nIndex, pChildWS);
        }
    }
    /// <summary>
    /// 功能区标签根节点
    /// </summary>
    public class ZwTabRootNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwTabRootNode(ICUIFile pFile)
            : base(pFile)
        {

        }

        //删除子节点
        public override void ReMove(INode pChild)
        {
            // Only tab nodes can be removed through this root. Other children are left in place.
            if (!(pChild is ZwRibbonTabNode))
            {
                return;
            }

            base.ReMove(pChild);
            (m_pFile as ZwCUIFile).m_Tabs.Remove(pChild.GetData() as ZwRibbonTabSource);

            // The tab's UID is read after the tab has left m_Tabs, and it is used to remove every
            // workspace reference to the tab.
            string sTabId = (pChild.GetData() as ZwRibbonTabSource).UID;

            //删除工作空间下的标签
            foreach (ZwWorkSpaceInfo info in (m_pFile as ZwCUIFile).m_WorkSpaceInfo)
            {
                // FindAll gathers the matches into a separate list first, so removing them from
                // lstTab does not change the list that is being iterated.
                List<ZwWSRibbonTabSourceReference> lstWSTab = info.ribbon.lstTab.FindAll(s => string.Compare(s.TabId,sTabId,true) == 0);
                if (lstWSTab != null)
                {
                    foreach (ZwWSRibbonTabSourceReference wsTabRef in lstWSTab)
                    {
                        info.ribbon.lstTab.Remove(wsTabRef);
                    }
                }
            }
        }

        public override void Insert(INode pChild, INode pPreChild)
        {
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild, pPreChild);

            ZwRibbonTabSource pPre = pPreChild.GetData() as ZwRibbonTabSource;
            ZwRibbonTabSource pChildWS = pChild.GetData() as ZwRibbonTabSource;
            if (pPre == null || pChildWS == null)
            {
                return;
            }

            int nIndex = (m_pFile as ZwCUIFile).m_Tabs.IndexOf(pPre);
            if (nIndex > -1)
            {
                (m_pFile as ZwCUIFile).m_Tabs.Insert(nIndex, pChildWS);
            }
        }

        public override void InsertAt(int nIndex, INode pNode)
        {
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }
            base.InsertAt(nIndex, pNode);

            ZwRibbonTabSource pChildWS = pNode.GetData() as ZwRibbonTabSource;
            if (pChildWS == null)
            {
                return;
            }

            (m_pFile as ZwCUIFile).m_Tabs.Insert(nIndex, pChildWS);
        }

        /// <summary>
        /// Moves a tab so it sits before pPreChild. base.ReMove is called directly instead of this
        /// class's ReMove, which would also strip the tab from every workspace.
        /// </summary>
        public void ExChangeNode(INode pChild, INode pPreChild)
        {
            if (!(pChild is ZwRibbonTabNode))
            {
                return;
            }
             
            //这部分删除的过程不会对工作空间空间中的东西作修改
            base.ReMove(pChild);
            (m_pFile as ZwCUIFile).m_Tabs.Remove(pChild.GetData() as ZwRibbonTabSource);
            // Puts the tab back into both the tree and m_Tabs at the predecessor's position. If
            // pPreChild is null, Insert returns at once and the tab stays out of both.
            this.Insert(pChild,pPreChild);
        }
    }
    /// <summary>
    /// 功能区标签下的组节点
    /// </summary>
    public class ZwTabGroupNode : ZwMenuNode
    {
        public ZwTabGroupNode(ICUIFile pFile)
            : base(pFile)
        {
        }

        /// <summary>
        /// Adds a second reference to the same panel in the parent tab's pPanels, with a fresh UID.
        /// The new node shares the same panel data object. It is returned without being added to
        /// any parent node.
        /// </summary>
        public override INode Clone()
        {
            ZwRibbonTabSource pTabSource = this.ParentNode().GetData() as ZwRibbonTabSource;
            // Copies the first reference whose PanelId matches this panel's UID, ignoring case, so
            // settings on that reference carry over to the copy.
            ZwRibbonPanelSourceReference pRef = pTabSource.pPanels.Find(s => string.Compare(s.PanelId, (m_data as ZwRibbonPanelSource).UID, true) == 0).Clone();
            pRef.UID = System.Guid.NewGuid().ToString("N");

            ZwTabGroupNode newNode = new ZwTabGroupNode(m_pFile);
            newNode.SetData(m_data);

            pTabSource.pPanels.Add(pRef);
            return newNode;
        }
    }
    /// <summary>
    /// 组根节点
    /// </summary>
    public class ZwGroupRootNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwGroupRootNode(ICUIFile pFile)
            : base(pFile)
        {
        }

        //删除子节点
        public override void ReMove(INode pChild)
        {
            // Only panel nodes can be removed through this root. The panel is deleted from
            // m_Panels, and tab references to it are not touched here.
            if (!(pChild is ZwRibbonGroupNode))
            {
                return;
            }

            base.ReMove(pChild);

            ZwRibbonPanelSource pPanel = (pChild as ZwRibbonGroupNode).GetData() as ZwRibbonPanelSource;
            (m_pFile as ZwCUIFile).m_Panels.Remove(pPanel);

            //删除面板后发送通知
            m_MsgCenter.SendMessage(null, null, MsgType.OneGroupIsDeleted, pPanel.UID, null);
        }

        public override void Insert(INode pChild, INode pPreChild)
        {
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild, pPreChild);

            ZwRibbonPanelSource pPre = pPreChild.GetData() as ZwRibbonPanelSource;
            ZwRibbonPanelSource pChildWS = pChild.GetData() as ZwRibbonPanelSource;
            if (pPre == null || pChildWS == null)
            {
                return;
            }

            // The panel is placed ahead of its predecessor in m_Panels only when the predecessor
            // is found.
            int nIndex = (m_pFile as ZwCUIFile).m_Panels.IndexOf(pPre);
            if (nIndex > -1)
            {
                (m_pFile as ZwCUIFile).m_Panels.Insert(nIndex, pChildWS);
            }
        }

        public override void InsertAt(int nIndex, INode pNode)
        {
            // Valid indices are the positions of existing children. Count is rejected.
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }

            base.InsertAt(nIndex, pNode);

            ZwRibbonPanelSource pChildWS = pNode.GetData() as ZwRibbonPanelSource;
            if (pChildWS == null)
            {
                return;
            }

            (m_pFile as ZwCUIFile).m_Panels.Insert(nIndex, pChildWS);
        }

        /// <summary>
        /// Reorders a panel: it is removed from the tree and from m_Panels without sending the
        /// deletion message, then put back before pPreChild through Insert.
        /// </summary>
        public void ExChangeNode(INode pChild, INode pPreChild)
        {
            if (!(pChild is ZwRibbonGroupNode))
            {
                return;
            }

            //这部分删除的过程不会对工作空间空间中的东西作修改
            base.ReMove(pChild);

            ZwRibbonPanelSource pPanel = (pChild as ZwRibbonGroupNode).GetData() as ZwRibbonPanelSource;
            (m_pFile as ZwCUIFile).m_Panels.Remove(pPanel);
            this.Insert(pChild, pPreChild);
        }
    }
    /// <summary>
    /// 情景根节点
    /// </summary>
    public class ZwContextStateRootNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwContextStateRootNode(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
    /// <summary>
    /// 情景标签节点
    /// </summary>
    public class ZwContextStateNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwContextStateNode(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
    /// <summary>
    /// 情景标签节点
    /// </summary>
    public class ZwContextStateTabNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwContextStateTabNode(ICUIFile pFile)
            : base(pFile)
        {
        }

        /// <summary>
        /// Wraps a tab source in a context copy before storing it. Data that is not a
        /// ZwRibbonTabSource is ignored, and the node keeps its earlier data.
        /// </summary>
        public override void SetData(object data)
        {
            if (!(data is ZwRibbonTabSource))
            {
                return;
            }

            ZwRibbonTabSourceInContext c = new ZwRibbonTabSourceInContext();
            c.Text = (data as ZwRibbonTabSource).Text;
            c.UID = (data as ZwRibbonTabSource).UID;
            c.KeyTip = (data as ZwRibbonTabSource).KeyTip;
            c.DisplayType = (data as ZwRibbonTabSource).DisplayType;
            c.ModifiedRev = (data as ZwRibbonTabSource).ModifiedRev;
            c.Name = (data as ZwRibbonTabSource).Name;
            c.Alias = (data as ZwRibbonTabSource).Alias;
            // pPanels, Name and Alias are assigned directly instead of being cloned, so the
            // wrapper holds the same objects as the source tab.
            c.pPanels = (data as ZwRibbonTabSource).pPanels;

            base.SetData(c);
        }
    }
    /// <summary>
    /// 文件节点
    /// </summary>
    public class ZwPartFileNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwPartFileNode(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
    /// <summary>
    ///  快速访问工具栏------ 下一级的节点数据简单化
    /// </summary>
    public class ZwQATItemNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwQATItemNode(ICUIFile pFile)
            : base(pFile)
        {
        }
        /// <summary>
        /// Clones the item data and attaches the copy under the same parent. It returns null when
        /// there is no data or no parent.
        /// </summary>
        public override INode Clone()
        {
            if (m_data == null)
            {
                return null;
            }

            INode newNode = new ZwQATItemNode(m_pFile);

            ZwQuickAccessToolbarStandardItem pItem = null;

            // The ZwQuickAccessToolbarStandardItem2 test must come first. Items of that type also
            // pass the ZwQuickAccessToolbarStandardItem test, and only this branch rebuilds child
            // nodes from the cloned element.
            if (m_data is ZwQuickAccessToolbarStandardItem2)
            {
                pItem = (m_data as ZwQuickAccessToolbarStandardItem2).Clone() as ZwQuickAccessToolbarStandardItem2;
                if ((pItem as ZwQuickAccessToolbarStandardItem2).element != null)
                {
                    CloneSubNodeItem(newNode, (pItem as ZwQuickAccessToolbarStandardItem2).element);
                }
            }
            else if (m_data is ZwQuickAccessToolbarStandardItem)
            {
                pItem = (m_data as ZwQuickAccessToolbarStandardItem).Clone() as ZwQuickAccessToolbarStandardItem;
            }

            newNode.SetData(pItem);

            INode pParent = this.ParentNode();
            if (pParent == null)
            {
                return null;
            }
            pParent.Add(newNode);
            return newNode;
        }
        /// <summary>
        /// Removes the child from the tree, and for element-backed items also removes the matching
        /// sub-element from the item's element.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);

            ZwQuickAccessToolbarStandardItem2 pData = (GetData() as ZwQuickAccessToolbarStandardItem2);

            if (pData == null)
            {
                return;
            }

            ZwRibbonElement element = pData.element;

            object userData = pChild.GetData();

            // The object cast makes this a reference comparison, so only the exact element object
            // held by the child node matches, not an equal-looking one.
            ZwRibbonElement e = element.SubElements.Find(s => (object)s == userData);
            if (e != null)
            {
                element.SubElements.Remove(e);
            }
        }
        /// <summary>
        /// Insertion is accepted only under an element-backed item whose element is a
        /// RibbonSplitButton, and only after a menu item predecessor.
        /// </summary>
        public override void Insert(INode pChild, INode pPreChild)
        {
            ZwQuickAccessToolbarStandardItem2 pData = (GetData() as ZwQuickAccessToolbarStandardItem2);

            if (pData == null)
            {
                return;
            }

            if (string.Compare(pData.element.CtrName, "RibbonSplitButton", true) != 0)
            {
                return;
            }

            int index = -1;

            if (pPreChild == null)
            {
                index = 0;
            }

            ZwMenuItemNode pPre = pPreChild as ZwMenuItemNode;
            if (pPre == null)
            {
                return;
            }

            ZwRibbonElement pPreE = pPre.GetData() as ZwRibbonElement;
            ZwRibbonElement pChildE = pChild.GetData() as ZwRibbonElement;
            if (pPreE == null || pChildE == null)
            {
                return;
            }
            // The tree insert happens only once the predecessor's element is found, so the tree
            // and SubElements stay in step. The new element takes the predecessor's index, which
            // puts it ahead of it.
            index = pData.element.SubElements.IndexOf(pPreE);
            if (index >= 0)
            {
                base.Insert(pChild, pPreChild);
                pData.element.SubElements.Insert(index,pChildE);
            }
        }
    }

    /// <summary>
    /// Holds a panel's DialogBoxLauncher. ZwRibbonGroupNode.SetData creates it as the panel's first
    /// child, and that node's ReMove refuses to remove it.
    /// </summary>
    public class ZwGroupMainCMDNode : ZwMenuNode
    {
        //初始化自建根节点样式
        public ZwGroupMainCMDNode(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
}//namespace GarreBex
