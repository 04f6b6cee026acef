/*
 * Three tree node types for ribbon tabs in a workspace. The tab root keeps the workspace's lstTab,
 * reached through the ZwCUIWorkSpace held by the tree's root node, in step with its child nodes.
 * Each tab node keeps its own lstPanel of panel references in step with its children. Every edit
 * runs the base node operation first and then changes the list; a data object of another type ends
 * the method after the tree change, and the tab group node has only a constructor.
 */
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwTabRootNodeInCustom : ZwMenuNode
    {
        public ZwTabRootNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }

        /// <summary>
        /// The tab reference is removed from the workspace held by the tree's root node, not from
        /// this node's own data.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            if(pChild == null)
            {
                return;
            }
            base.ReMove(pChild);
            ZwWSRibbonTabSourceReference data = pChild.GetData() as ZwWSRibbonTabSourceReference;
            if(data == null)
            {
                return;
            }
            ZwCUIWorkSpace wsThisData = RootNode().GetData() as ZwCUIWorkSpace;
            if(wsThisData == null)
            {
                return;
            }
            wsThisData.m_WSInfo.ribbon.lstTab.Remove(data);


        }
        /// <summary>
        /// cur is placed immediately before pre in lstTab; if pre is not in the list, only the tree
        /// changes.
        /// </summary>
        public override void Insert(INode pChild,INode pPreChild)
        {
            if (pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild,pPreChild);
            ZwCUIWorkSpace wsThisData = RootNode().GetData() as ZwCUIWorkSpace;
            if (wsThisData == null)
            {
                return;
            }


            ZwWSRibbonTabSourceReference pre  = pPreChild.GetData() as ZwWSRibbonTabSourceReference;
            ZwWSRibbonTabSourceReference cur  = pChild.GetData() as ZwWSRibbonTabSourceReference;
            if (cur == null || pre == null)
            {
                return;
            }
            int index = wsThisData.m_WSInfo.ribbon.lstTab.IndexOf(pre);
            if(index >= 0)
            {
                wsThisData.m_WSInfo.ribbon.lstTab.Insert(index,cur);
            }
        }
        /// <summary>
        /// nIndex must be in 0..Count-1 of the current children. The same index is used in lstTab,
        /// so the list and the child nodes stay aligned only while their orders match.
        /// </summary>
        public override void InsertAt(int nIndex,INode pNode)
        {
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }
            base.InsertAt(nIndex,pNode);
            ZwCUIWorkSpace wsThisData = RootNode().GetData() as ZwCUIWorkSpace;
            if (wsThisData == null)
            {
                return;
            }
            ZwWSRibbonTabSourceReference cur = pNode.GetData() as ZwWSRibbonTabSourceReference;
            if (cur == null)
            {
                return;
            }
            wsThisData.m_WSInfo.ribbon.lstTab.Insert(nIndex,cur);
        }
    }
    public class ZwTabNodeInCustom : ZwMenuNode
    {
        public ZwTabNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }
        /// <summary>
        /// Removes the panel reference from this tab's lstPanel, and returns after the tree removal
        /// when either side holds another data type.
        /// </summary>
        public override void ReMove(INode pChild)
        {
            if (pChild == null)
            {
                return;
            }
            base.ReMove(pChild);

            ZwWSRibbonTabSourceReference thisData = GetData() as ZwWSRibbonTabSourceReference;
            ZwWSRibbonPanelSourceReference ChildData = pChild.GetData() as ZwWSRibbonPanelSourceReference; ;
            if(ChildData == null  || thisData == null)
            {
                return;
            }
            thisData.lstPanel.Remove(ChildData);
        }
        /// <summary>
        /// The panel reference goes immediately before pre in lstPanel, so inserting P3 before P2
        /// in [P1,P2] gives [P1,P3,P2]; an unknown pre leaves the list unchanged.
        /// </summary>
        public override void Insert(INode pChild,INode pPreChild)
        {
            if(pChild == null || pPreChild == null)
            {
                return;
            }
            base.Insert(pChild,pPreChild);
            ZwWSRibbonTabSourceReference thisData = GetData() as ZwWSRibbonTabSourceReference;


            ZwWSRibbonPanelSourceReference pre  = pPreChild.GetData() as ZwWSRibbonPanelSourceReference;
            ZwWSRibbonPanelSourceReference cur  = pChild.GetData() as ZwWSRibbonPanelSourceReference;
            if(pre == null|| thisData == null || cur == null)
            {
                return;
            }
            int index = thisData.lstPanel.IndexOf(pre);
            if(index >= 0)
            {
                thisData.lstPanel.Insert(index,cur);
            }
        }
        /// <summary>
        /// Uses the same bounds as the tab root, so with 2 children only indexes 0 and 1 are
        /// accepted.
        /// </summary>
        public override void InsertAt(int nIndex,INode pNode)
        {
            if (pNode == null || nIndex < 0 || nIndex > GetSubNode().Count - 1)
            {
                return;
            }
            base.InsertAt(nIndex,pNode);
            ZwWSRibbonTabSourceReference thisData = GetData() as ZwWSRibbonTabSourceReference;


            ZwWSRibbonPanelSourceReference cur = pNode.GetData() as ZwWSRibbonPanelSourceReference;
            if(thisData == null|| cur == null)
            {
                return;
            }
            thisData.lstPanel.Insert(nIndex,cur);
        }
    }


    public class ZwTabGroupNodeInCustom : ZwMenuNode
    {
        public ZwTabGroupNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
}
