/*
 * Tree node for one workspace; Clone copies its ZwWorkSpaceInfo into a new node appended under the
 * same parent, returning null when there is no parent.
 */
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwWSNode:ZwMenuNode
    {
        public ZwWSNode(ZwRibbonBase.ICUIFile pFile)
            : base(pFile)
        {
        }

        public override INode Clone()
        {
            INode pNode = new ZwWSNode(m_pFile);
            ZwWorkSpaceInfo data =(m_data as ZwWorkSpaceInfo).Clone() as  ZwWorkSpaceInfo;
            pNode.SetData(data);
            INode parentNode = this.ParentNode();
            if (parentNode == null)
                return null;
            parentNode.Add(pNode);
            return pNode;
        }
    }
}
