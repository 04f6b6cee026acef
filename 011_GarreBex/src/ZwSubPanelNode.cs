/*
 * Sub-panel tree node whose data is a ZwRibbonRowNodeData wrapping a ZwRibbonElement. Cloning
 * copies the wrapper, relabels it and rebuilds menu-item child nodes, and removal drops the
 * matching child element from the wrapped element's list.
 */
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwSubPanelNode : ZwMenuNode
    {
        public ZwSubPanelNode(ICUIFile pFile)
            : base(pFile)
        {
        }
        /// <summary>
        /// The copy's label is a resource prefix, a space and the original label. Sub-elements
        /// whose CtrName equals RibbonRow, ignoring case, are renamed through a resource format
        /// string with a counter starting at 1, so the first and second rows get 1 and 2 while
        /// other elements leave the counter unchanged. When there is no parent, null is returned
        /// and the copy is not attached.
        /// </summary>
        public override INode Clone()
        {
            int index = 1;
            INode next = new ZwSubPanelNode(m_pFile);
            ZwRibbonRowNodeData thisData = (m_data as ZwRibbonRowNodeData).Clone();
            thisData.Label = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3768").ToString() + " " + (m_data as ZwRibbonRowNodeData).Label;
            next.SetData(thisData);
            ZwMenuItemNode item;
            foreach (ZwRibbonElement e in (thisData.data as ZwRibbonElement).SubElements)
            {
                if (string.Compare(e.CtrName, "RibbonRow", true) == 0)
                {
                    e.Name = string.Format(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3527").ToString(), index);
                    index++;
                }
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
        /// Acts only when both nodes hold ZwRibbonRowNodeData; the child's wrapped element is
        /// matched by reference among this element's SubElements and then removed.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);
            object thisData = GetData();
            object childData = pChild.GetData();
            if (thisData is ZwRibbonRowNodeData && childData is ZwRibbonRowNodeData)
            {
                ZwRibbonElement element = null;
                ZwRibbonElement parent = (thisData as ZwRibbonRowNodeData).data as ZwRibbonElement;
                foreach (ZwRibbonElement son in parent.SubElements)
                {
                    if ((childData as ZwRibbonRowNodeData).data == son)
                    {
                        element = son;
                        break;
                    }
                }
                if(element != null)
                {
                    parent.SubElements.Remove(element);
                }
            }     	  
        }
    }
}
