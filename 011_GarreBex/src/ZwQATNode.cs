/*
 * Keeps a quick access toolbar node and its ZwQuickAccessToolbar data in step. The node's children
 * are item nodes whose data are the toolbar's standard items, and the overrides first change the
 * child list through the ZwNode versions and then apply the same change to qat.Items. Clone builds
 * a copy of the whole toolbar with new item nodes and attaches it beside the original.
 */
using System;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwQATNode : ZwMenuNode
    {
        public ZwQATNode(ZwRibbonBase.ICUIFile pFile)
            : base(pFile)
        {
        }

        public override void ReMove(INode pChild)
        {
            // The node is removed first; the child's data item is then dropped from qat.Items so
            // the two lists hold the same entries.
            base.ReMove(pChild);
            ZwQuickAccessToolbar qat = GetData() as ZwQuickAccessToolbar;
            if (qat == null)
                return;

            // 同时删除对应的数据
            qat.Items.Remove(pChild.GetData()  as ZwQuickAccessToolbarStandardItem);
        }

        public override INode Clone()
        {
            if (m_data == null)
                return null;

            INode pNode = new ZwQATNode(m_pFile);
            ZwQuickAccessToolbar qat = (m_data as ZwQuickAccessToolbar).Clone() as ZwQuickAccessToolbar;
            pNode.SetData(qat);
            ZwQATItemNode pMenu = null;
            // Item nodes wrap the items of the cloned toolbar rather than the original's; items of
            // the second kind also get their element's sub elements as child nodes.
            foreach (ZwQuickAccessToolbarStandardItem stdItem in qat.Items)
            {
                pMenu = new ZwQATItemNode(m_pFile);
                pMenu.SetData(stdItem);

                pNode.Add(pMenu);
                if (stdItem is ZwQuickAccessToolbarStandardItem2)
                {
                    CloneSubNodeItem(pMenu, (stdItem as ZwQuickAccessToolbarStandardItem2).element);
                }
            }

            INode parentNode = this.ParentNode();
            // With no parent, null is returned and the copy is not attached anywhere; otherwise it
            // becomes the last sibling.
            if (parentNode == null)
                return null;
            parentNode.Add(pNode);
            return pNode;
        }

        public override void Insert(INode pChild, INode pPreChild)
        {
            // 若数据格式不对，返回
            if ((pChild == null) || (pPreChild == null))
                return;
            base.Insert(pChild, pPreChild);
            ZwQuickAccessToolbarStandardItem preData = pPreChild.GetData() as ZwQuickAccessToolbarStandardItem;
            ZwQuickAccessToolbarStandardItem data = pChild.GetData() as ZwQuickAccessToolbarStandardItem;
            // 同时插入数据
            ZwQuickAccessToolbar qat = GetData() as ZwQuickAccessToolbar;
            if (data == null || preData ==null|| qat ==null)
                return;
            // 找到当前节点的位置
            int nIndex = qat.Items.IndexOf(preData);
            if (nIndex >= 0)
            {
                qat.Items.Insert(nIndex, data);
            }
            else
            {
                qat.Items.Add(data);
            }
        }

        public void InsertAfter(INode pChild,INode pPreChild)
        {
            // 若数据格式不对，返回
            if ((pChild == null) || (pPreChild == null))
                return;
            base.InsertAfter(pChild, pPreChild);
            ZwQuickAccessToolbarStandardItem preData = pPreChild.GetData() as ZwQuickAccessToolbarStandardItem;
            ZwQuickAccessToolbarStandardItem data = pChild.GetData() as ZwQuickAccessToolbarStandardItem;
            // 同时插入数据
            ZwQuickAccessToolbar qat = GetData() as ZwQuickAccessToolbar;
            if (data == null || preData == null || qat == null)
                return;
            // 找到当前节点的位置
            int nIndex = qat.Items.IndexOf(preData);
            // Works like Insert but one slot later: with Items [p,q] and anchor p, the result is
            // [p,d,q]; an unknown anchor appends.
            if (nIndex >= 0)
            {
                qat.Items.Insert(nIndex+1, data);
            }
            else
            {
                qat.Items.Add(data);
            }
        }

        public override void InsertAt(int nIndex, INode pNode)
        {
            // Checks the same 0 to Count-1 range as the base before either list is touched; the
            // item then goes into qat.Items at the same index, which relies on Items and the child
            // nodes being in the same order.
            if (pNode == null || nIndex < 0 || nIndex > (this.GetSubNode().Count - 1))
                return;
             base.InsertAt(nIndex,pNode );

             ZwQuickAccessToolbarStandardItem data = pNode.GetData() as ZwQuickAccessToolbarStandardItem;
             ZwQuickAccessToolbar qat = GetData() as ZwQuickAccessToolbar;
             if (data == null || qat == null)
                 return;

             qat.Items.Insert(nIndex, data);

        }
    }
}
