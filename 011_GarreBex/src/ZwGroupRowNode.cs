/*
 * Keeps a group row's ribbon data in step with its tree node as children are removed, inserted
 * before a sibling, inserted at a position or swapped. Each edit calls the base node operation and
 * then changes an element list reached through this node's ZwRibbonRowNodeData. For a ZwRibbonRow
 * that list is the SubElements of the row's first sub-element, and for a plain ZwRibbonElement it
 * is its own SubElements. Removal instead works on the parent node's ZwRibbonPanelSource.
 */
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwGroupRowNode : ZwMenuNode
    {
        public ZwGroupRowNode(ICUIFile pFile)
            : base(pFile)
        {
        }

        /// <summary>
        /// The child's data is tried in Row1 first, and only when DeleteElement returns false are
        /// the Row2 rows tried in order, stopping at the first one that deletes it. Without a
        /// parent node only the base removal happens.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);
            INode parentNode = ParentNode();
            if(parentNode == null)
            {
                return;
            }
            ZwRibbonPanelSource panelSource = parentNode.GetData() as ZwRibbonPanelSource;
            if (DeleteElement(panelSource.Row1,pChild.GetData()) == false)
            {
                foreach(ZwRibbonRow var in panelSource.Row2)
                {
                    if(DeleteElement(var,pChild.GetData()))
                    {
                        break;
                    }
                }
            }
        }
        /// <summary>
        /// cur's element goes immediately before pre's, so pre must already be in the list; when
        /// IndexOf gives -1 the tree still changes but the data does not.
        /// </summary>
        public override void Insert(INode pChild,INode pPreChild)
        {
            if(pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild,pPreChild);
            ZwRibbonRowNodeData thisData = this.GetData() as ZwRibbonRowNodeData;
            ZwRibbonElement pre  = pPreChild.GetData() as ZwRibbonElement;
            ZwRibbonElement cur  = pChild.GetData() as ZwRibbonElement;
            if(thisData == null || pre == null || cur == null)
            {
                return;
            }
            int index = -1;
            if (thisData.data is ZwRibbonRow)
            {
                index = (thisData.data as ZwRibbonRow).SubElements[0].SubElements.IndexOf(pre);
                if(index >= 0)
                {
                    (thisData.data as ZwRibbonRow).SubElements[0].SubElements.Insert(index,cur);
                }   
            }
            else if (thisData.data is ZwRibbonElement)
            {
                index = (thisData.data as ZwRibbonElement).SubElements.IndexOf(pre);
                if(index >= 0)
                {
                    (thisData.data as ZwRibbonElement).SubElements.Insert(index,cur);
                }
            }

        }

        /// <summary>
        /// nIndex must lie in 0..Count-1 of the current sub nodes, so with 3 children index 3 is
        /// refused; the same index is then used in the data list.
        /// </summary>
        public override void InsertAt(int nIndex,INode pNode)
        {
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }

            base.InsertAt(nIndex,pNode);
            ZwRibbonRowNodeData rowData = GetData() as ZwRibbonRowNodeData;
            ZwRibbonElement cur = pNode.GetData() as ZwRibbonElement;
            if (rowData == null || cur == null)
            {
                return;
            }

            if (rowData.data is ZwRibbonRow)
            {
                (rowData.data as ZwRibbonRow).SubElements[0].SubElements.Insert(nIndex,cur);
            }
            else if (rowData.data is ZwRibbonElement)
            {
                (rowData.data as ZwRibbonElement).SubElements.Insert(nIndex,cur);
            }
           
        }

        /// <summary>
        /// Both nodes must be sub-panel or menu-item nodes. A sub-panel's element is unwrapped from
        /// its ZwRibbonRowNodeData, while a menu item's data is used as is, and the Insert call at
        /// the end performs the tree move.
        /// </summary>
        public void ExChangeNode(INode pChild, INode pPreChild)
        {
            if (!(pChild is ZwSubPanelNode) && !(pChild is ZwMenuItemNode))
            {
                return;
            }
            if (!(pPreChild is ZwSubPanelNode) && !(pPreChild is ZwMenuItemNode))
            {
                return;
            }
            ZwRibbonElement rowData = null;
            object pre = null;
            object cur = null;
            if (GetData() is ZwRibbonRowNodeData)
            {
                rowData = (GetData() as ZwRibbonRowNodeData).data as ZwRibbonElement;
            }
            else if (GetData() is ZwRibbonRow)
            {
                rowData = (GetData() as ZwRibbonRow).SubElements[0];
            }

            if (rowData == null)
            {
                return;
            }

            if (pChild is ZwSubPanelNode)
            {
                cur = (pChild.GetData() as ZwRibbonRowNodeData).data;
            }
            else if (pChild is ZwMenuItemNode)
            {
                cur = pChild.GetData();
            }
            if (pPreChild is ZwSubPanelNode)
            {
                pre = (pPreChild.GetData() as ZwRibbonRowNodeData).data;
            }
            else if (pPreChild is ZwMenuItemNode)
            {
                pre = pPreChild.GetData();
            }
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.ReMove(pChild);
            // cur is taken out before pre is looked up, so the index counts the list without it:
            // moving C before A in [A,B,C] gives index 0 and then [C,A,B].
            rowData.SubElements.Remove(cur as ZwRibbonElement);

            int index = rowData.SubElements.IndexOf(pre as ZwRibbonElement);
            // When this node holds ZwRibbonRowNodeData and both children carry element data, this
            // reinsert is skipped and the Insert call below puts cur back.
            if (index >= 0 && !(GetData() is ZwRibbonRowNodeData && pChild.GetData() is ZwRibbonElement && pPreChild.GetData() is ZwRibbonElement))
            {
                rowData.SubElements.Insert(index, cur as ZwRibbonElement);
            }

            Insert(pChild,pPreChild);
        }
    }
}
