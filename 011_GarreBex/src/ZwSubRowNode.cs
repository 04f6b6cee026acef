/*
 * Sub-row tree node whose data is a ZwRibbonRowNodeData wrapping a ZwRibbonElement. Each clone,
 * removal and insertion is reflected in that element's SubElements list after the base node
 * operation runs.
 */
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwSubRowNode : ZwMenuNode
    {
        public ZwSubRowNode(ICUIFile pFile)
            : base(pFile)
        {
        }
        /// <summary>
        /// Every sub-element of the copied wrapper becomes a new menu-item node filled out by
        /// CloneSubNodeItem. The copy is attached to this node's parent, or null is returned when
        /// there is none.
        /// </summary>
        public override INode Clone()
        {
            //当前节点克隆的是一个ZwRibbonRowNodeData对象
            ZwRibbonRowNodeData clone = (GetData() as ZwRibbonRowNodeData).Clone();
            INode next = new ZwSubRowNode(this.m_pFile);
            next.SetData(clone);
            ZwMenuItemNode item;
            foreach (ZwRibbonElement e in (clone.data as ZwRibbonElement).SubElements)
            {
                item = new ZwMenuItemNode(this.m_pFile);
                item.SetData(e);
                CloneSubNodeItem(item,e);
                next.Add(item);
            }

            INode parent = this.ParentNode();
            if (parent == null)
            {
                return null;
            }
            parent.Add(next);
            return next;
        }
        /// <summary>
        /// After the base removal, the child's element is taken out of the list of the element
        /// wrapped by this node's ZwRibbonRowNodeData.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);
            ZwRibbonElement thisData = (GetData() as ZwRibbonRowNodeData).data as ZwRibbonElement;
            thisData.SubElements.Remove(pChild.GetData() as ZwRibbonElement);
        }
        /// <summary>
        /// cur goes immediately before pre, whose position is looked up in the row's or the
        /// element's SubElements. When that position is -1, the data list is left unchanged even
        /// though the tree insert has already happened.
        /// </summary>
        public override void Insert(INode pChild,INode pPreChild)
        {
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild,pPreChild);

            ZwRibbonRowNodeData thisData = this.GetData() as ZwRibbonRowNodeData;
            ZwRibbonElement pre = pPreChild.GetData() as ZwRibbonElement;
            ZwRibbonElement cur = pChild.GetData() as ZwRibbonElement;
            if (thisData == null || pre == null || cur == null)
            {
                return;
            }
            int index = -1;
            if (thisData.data is ZwRibbonRow)
            {
                index = (thisData.data as ZwRibbonRow).SubElements.IndexOf(pre);
            }
            else if (thisData.data is ZwRibbonElement)
            {
                index = (thisData.data as ZwRibbonElement).SubElements.IndexOf(pre);
            }
            if (index >= 0)
            {
                (thisData.data as ZwRibbonElement).SubElements.Insert(index, cur);
            }

        }

        /// <summary>
        /// nIndex is limited to 0..Count-1 of the existing sub nodes before anything changes. The
        /// same index is then used in the wrapped element's list, so for example index 0 puts the
        /// new element first.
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

            (rowData.data as ZwRibbonElement).SubElements.Insert(nIndex,cur);

        }
    }
}
