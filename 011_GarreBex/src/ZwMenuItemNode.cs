/*
 * Mirrors edits on a menu-item tree node into the SubElements list of the ZwRibbonElement it
 * holds, and builds a copy of the item together with its child items. Each insert or removal calls
 * the base node operation and then changes the element list at the matching place.
 */
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwMenuItemNode : ZwMenuNode
    {
        public ZwMenuItemNode(ICUIFile pFile)
            : base(pFile)
        {
        }

        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);
            object thisData = GetData() as ZwRibbonElement;
            if (thisData != null)
            {
                (thisData as ZwRibbonElement).SubElements.Remove(pChild.GetData() as ZwRibbonElement);
            }
        }
        /// <summary>
        /// The element is cloned once, and a new menu-item node is built for each sub-element of
        /// the copy, with CloneSubNodeItem filling the deeper levels. The copy is added under this
        /// node's parent; when there is no parent, null is returned and the copy is not attached.
        /// </summary>
        public override INode Clone()
        {
            INode next = new ZwMenuItemNode(this.m_pFile);
            ZwRibbonElement clone = ((ZwCUIObjectBase)(m_data as ZwRibbonElement)).Clone() as ZwRibbonElement;
            next.SetData(clone);
            ZwMenuItemNode item;
            foreach (ZwRibbonElement e in clone.SubElements)
            {
                item = new ZwMenuItemNode(this.m_pFile);
                item.SetData(e);
                CloneSubNodeItem(item, e);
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
        /// Returns without touching the tree when this item has no element data or no sub-elements
        /// yet. Otherwise cur's element goes immediately before pre's in the list, but only if pre
        /// is found there.
        /// </summary>
        public override void Insert(INode pChild, INode pPreChild)
        {
            ZwRibbonElement thisData = this.GetData() as ZwRibbonElement;
            if (thisData == null || thisData.SubElements.Count == 0)
            {
                return;
            }
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild, pPreChild);
            ZwRibbonElement pre = pPreChild.GetData() as ZwRibbonElement;
            ZwRibbonElement cur = pChild.GetData() as ZwRibbonElement;
            if (thisData == null || pre == null || cur == null)
            {
                return;
            }
            int index = thisData.SubElements.IndexOf(pre);
            if (index >= 0)
            {
                thisData.SubElements.Insert(index, cur);
            }
        }

        /// <summary>
        /// Uses the same empty-list guard as Insert, and nIndex must be within 0..Count-1 of the
        /// current sub nodes before the base insert runs.
        /// </summary>
        public override void InsertAt(int nIndex, INode pNode)
        {
            ZwRibbonElement thisData = this.GetData() as ZwRibbonElement;
            if (thisData == null || thisData.SubElements.Count == 0)
            {
                return;
            }
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }

            base.InsertAt(nIndex, pNode);
            ZwRibbonElement cur = pNode.GetData() as ZwRibbonElement;
            if (thisData == null || cur == null)
            {
                return;
            }

            thisData.SubElements.Insert(nIndex, cur);
        }

        public override void SetData(object data)
        {
            base.SetData(data);
        }

    }
}
