/*
 * Provides the generic tree behind the CUI editor. ZwNode keeps a parent link, an ordered child
 * list, a data object and a depth level, and its structural methods update the child's parent link
 * together with the list. Messages are forwarded to the single message center taken from
 * ZwWpfHelp. ZwMenuNode adds the owning CUI file, plus helpers that mirror ZwRibbonElement trees
 * into nodes, delete elements by reference and look up macros by UID.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwNode : INode, IZwWpfMsg, IClone
    {
        public override string ToString()
        {
            // The data's text is the label; a ZwRibbonElement whose text is empty falls back to
            // its CtrName, and a node with no data shows an empty string.
            if (m_data != null)
            {
                if (string.Empty == m_data.ToString() && m_data is ZwRibbonElement)
                {
                    return (m_data as ZwRibbonElement).CtrName;
                }
                return m_data.ToString();
            }
            return string.Empty;
        }

        protected INode m_pParentNode = null;
        protected List<INode> m_SubNodes = new List<INode>();
        protected object m_data = null;
        /// <summary>
        /// Every node holds the same message center from ZwWpfHelp; SendMessage and PostMessage
        /// forward to it with their arguments unchanged.
        /// </summary>
        protected CWpfMessageCenter m_MsgCenter = ZwRibbonBase.ZwWpfHelp.m_MsgCenter;
        protected bool m_bCanbeRemove = true;
        protected int m_nLevel = 0;//当前节点必须在根节点的下一个层级，所以此处设置为0.
        public bool CanBeRemove
        {
            get
            {
                return m_bCanbeRemove;
            }
        }

        public virtual void SetData(object data)
        {
            m_data = null;
            m_data = data;
        }

        public virtual object GetData()
        {
            return m_data;
        }

        public virtual List<INode> GetSubNode()
        {
            return m_SubNodes;
        }

        public virtual INode ParentNode()
        {
            return m_pParentNode;
        }

        public virtual void MoveTo(INode pParent)
        {
            // A node without a parent stays where it is. Otherwise it is detached first and Add
            // then re-links it, so it never sits in two child lists, and its level is recomputed
            // from pParent.
            if (m_pParentNode == null)
                return;
            m_pParentNode.ReMove(this);


            pParent.Add(this);
            
        }

        public virtual void ReMove(INode pChild)
        {
            // An empty list returns early. If pChild is not in the list, Remove changes nothing,
            // but the child's parent link is still cleared.
            if (m_SubNodes.Count == 0)
                return;
            m_SubNodes.Remove(pChild);
            (pChild as ZwNode).m_pParentNode = null;
        }

        public virtual void Add(INode pChild)
        {
            (pChild as ZwNode).m_pParentNode = this;
            // Appends at the end and sets the child's level to this level plus one; for example,
            // children of a level-0 root get 1 and their children get 2.
            m_SubNodes.Add(pChild);
            (pChild as ZwNode).m_nLevel = this.m_nLevel + 1;
        }

        public virtual void Insert(INode pChild, INode pPreChild)
        {
            // Does nothing when pPreChild is not a child here or pChild already is one, which
            // keeps duplicates out. Example: with children [A,B,C], Insert(X,B) gives [A,X,B,C].
            if (!m_SubNodes.Contains(pPreChild)||m_SubNodes.Contains(pChild))
                return;

            // 注意：此时的子节点可能是控件节点或者控件集合节点。
            (pChild as ZwNode).m_pParentNode = this;
            int nIndex = m_SubNodes.IndexOf(pPreChild);
            m_SubNodes.Insert(nIndex, (pChild as ZwNode));// 同时也保持了同步性

        }

        public virtual void InsertAfter(INode pChild, INode pPreChild)
        {
            if (!m_SubNodes.Contains(pPreChild) || m_SubNodes.Contains(pChild))
                return;

            // 注意：此时的子节点可能是控件节点或者控件集合节点。
            (pChild as ZwNode).m_pParentNode = this;
            int nIndex = m_SubNodes.IndexOf(pPreChild);
            // Uses the same guards as Insert but places pChild after the anchor: with [A,B,C],
            // InsertAfter(X,B) gives [A,B,X,C].
            m_SubNodes.Insert(nIndex + 1, (pChild as ZwNode));// 同时也保持了同步性
        }

        public virtual int GetLevel()
        {
            return m_nLevel;
        }

        /// <summary>
        /// Filled by RootNode and returned by GetNodePath, so the path is only up to date after
        /// RootNode has run on this node.
        /// </summary>
        protected List<INode> m_NodePath = new List<INode>();
        public virtual INode RootNode()
        {
            // Walks parent links upward, recording ancestors nearest first, and returns the last
            // one. Example: for C under B under A, the path is [B,A] and the result is A; a node
            // without a parent returns itself and leaves the path empty.
            m_NodePath.Clear();
            INode pRoot = this.ParentNode();
            if (pRoot == null)
            {
                return this;
            }
            m_NodePath.Add(pRoot);
            while (pRoot != null)
            {
                pRoot = pRoot.ParentNode();
                if (pRoot == null)
                {
                    break;
                }
                m_NodePath.Add(pRoot);
            }
            return m_NodePath[m_NodePath.Count -1];
        }

        public virtual List<INode> GetNodePath()
        {
            return m_NodePath;
        }
        #region IEntityNodeExtended 成员
        // 保存ZwRibbonCentral中的节点指针
        public virtual void SetEntityNode(object zwNode)
        {
            m_entityNode = zwNode;           
        }

        public virtual object GetEntityNode()
        {
            return m_entityNode;
        }

        protected object m_entityNode = null;
        #endregion

        public virtual void ReMoveAt(int nIndex)
        {
             // Unlike ReMove, this only drops the list entry at the index; the child's parent link
             // and level stay as they were, and an index outside the list throws from
             // List.RemoveAt.
             m_SubNodes.RemoveAt(nIndex);
        }

        public virtual int IndexOf(INode pNode)
        {
            return m_SubNodes.IndexOf(pNode);
        }

        public virtual void InsertAt(int nIndex,INode pNode)
        {
            // Only 0 to Count-1 is accepted, so an index equal to Count is ignored and nothing can
            // be inserted into an empty list; with 3 children, index 3 is rejected, while index 2
            // puts the node before the last child.
            if(nIndex<0 ||nIndex > (m_SubNodes.Count -1))
                return;
            (pNode as ZwNode).m_pParentNode = this;
            (pNode as ZwNode).m_nLevel = this.m_nLevel + 1;
            m_SubNodes.Insert(nIndex,pNode);
        }

        public virtual void RefreshNode()
        {
            
        }

        #region IClone 成员

        public virtual INode Clone()
        {
            return null;
        }

        #endregion

        #region IZwWpfMsg 成员

        public virtual void SendMessage(object sender, object oTarget, ZwRibbonBase.MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        public virtual void PostMessage(object sender, object oTarget, ZwRibbonBase.MsgType nId, object wParam, object lParam)
        {
             m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        public virtual void OnMessage(ZwRibbonBase.MsgType nId, object wParam, object lParam)
        {
            
        }
        #endregion
    }

    /// <summary>
    /// 注意：1：对于没有子节点的节点，需要将其父节点设置为空
    ///       2: 父节点移除时，其子节点也需要全部移除
    /// </summary>
    public class ZwMenuNode : ZwNode
    {
        /// <summary>
        /// The CUI file this node belongs to; helper methods pass it to every node they build.
        /// </summary>
        protected ZwRibbonBase.ICUIFile m_pFile = null;
        public ZwMenuNode(ZwRibbonBase.ICUIFile pFile)
        {
            m_pFile = pFile;
        }

        public virtual ZwRibbonBase.ICUIFile CUIFile
        {
            get
            {
                return m_pFile;
            }
        }

        /// <summary>
        /// 通过节点数据创建子节点
        /// </summary>
        /// <typeparam name="T">子节点对象的类型</typeparam>
        /// <typeparam name="T1">子节点的类型</typeparam>
        /// <param name="bFlag">子节点对象构造函数的参数类型</param>
        public virtual ZwMenuNode CreateNode<T, T1>(bool bFlag)
            where T1 : ZwMenuNode
        {
            // Both types are created by full name from their own assemblies. T is the data object,
            // built with a single true argument when bFlag is set and with its parameterless
            // constructor otherwise; T1 is the node, built with CUIFile as its only argument,
            // given the data and appended as a child.
            Type type1 = typeof(T1);
            Type type2 = typeof(T);
            object nodedata = null;
            if (bFlag)
            {
                object[] pars = { true };
                nodedata = type2.Assembly.CreateInstance(type2.ToString(), true,
                System.Reflection.BindingFlags.Default, null, pars, null, null);
            }
            else
            {
                nodedata = type2.Assembly.CreateInstance(type2.ToString());
            }

            object[] pars2 = { CUIFile };
            object childnode =  type1.Assembly.CreateInstance(type1.ToString(),true,
                System.Reflection.BindingFlags.Default, null, pars2, null, null);
            (childnode as ZwMenuNode).SetData(nodedata);
            this.Add((childnode as ZwMenuNode));
            return (childnode as ZwMenuNode);
        }

        public override void ReMove(INode pChild)
        {
            base.ReMove(pChild);
        }

        public override INode Clone()
        {
            if (m_data != null)
            {
                ZwMenuNode node = null;
                return node;
            }

            return base.Clone();
        }

        /// <summary>
        /// 添加指定元素的子元素作为节点的子元素
        /// </summary>
        /// <param name="pParent">父节点</param>
        /// <param name="element">节点的源数据</param>
        protected void AddSubNode(INode pParent, ZwRibbonElement element)
        {
            // Depth-first, turns element's SubElements into plain ZwMenuNode children of pParent;
            // the nodes hold the element objects themselves rather than copies.
            if (element.SubElements != null)
            {
                foreach (ZwRibbonElement el in element.SubElements)
                {
                    ZwMenuNode node2 = new ZwMenuNode(m_pFile);
                    node2.SetData(el);
                    pParent.Add(node2);
                    if ((el.SubElements != null) && (el.SubElements.Count() > 0))
                    {
                        AddSubNode(node2, el);
                    }
                }
            }
        }

        /// <summary>
        /// 将传入的元素拷贝到指定的节点中
        /// </summary>
        /// <param name="pParent">父节点</param>
        /// <param name="element">传入的元素</param>
        protected void CloneSubNodeItem(INode pParent, ZwRibbonElement element)
        {
            if (element.SubElements != null)
            {
                // Each sub element is cloned, wrapped in a ZwMenuItemNode and added under pParent,
                // and recursion continues on the original el. The clones are appended to
                // element.SubElements only after the loop, since adding them during it would
                // change the collection being enumerated. Example: [a,b] becomes [a,b,a',b'], with
                // nodes for a' and b'.
                List<ZwRibbonElement> cloneElements = new List<ZwRibbonElement>();
                foreach (ZwRibbonElement el in element.SubElements)
                {
                    ZwMenuItemNode node2 = new ZwMenuItemNode(m_pFile);
                    ZwRibbonElement cloneElement = (el.Clone() as ZwRibbonElement);
                    node2.SetData(cloneElement);
                    cloneElements.Add(cloneElement);

                    pParent.Add(node2);
                    if ((el.SubElements != null) && (el.SubElements.Count() > 0))
                    {
                        CloneSubNodeItem(node2, el);
                    }
                }

                foreach (ZwRibbonElement cloneElement in cloneElements)
                {
                    element.SubElements.Add(cloneElement);
                }
            }
        }

        /// <summary>
        /// 删除行中的指定数据的元素
        /// </summary>
        /// <param name="row">被删除元素的父元素/元素行</param>
        /// <param name="oData">被删除的元素数据</param>
        /// <returns>删除是否成功</returns>
        protected bool DeleteElement(ZwRibbonRow row, object oData)
        {
            object obj2 = null;
            // A row-node wrapper is unwrapped to the element it carries; the match below is by
            // reference, so only that exact object is removed.
            if (oData is ZwRibbonRowNodeData)
            {
                obj2 = (oData as ZwRibbonRowNodeData).data;
            }
            else
            {
                obj2 = oData;
            }

            if (obj2 == null)
            {
                return false;
            }

            // Checks two levels directly and recurses deeper through the element overload; it
            // returns right after the first removal, so the loop never continues over a list it
            // has changed.
            foreach (ZwRibbonElement el in row.SubElements)
            {
                if (el == obj2)
                {
                    row.SubElements.Remove(el);
                    return true ;
                }

                foreach (ZwRibbonElement el2 in el.SubElements)
                {
                    if (el2 == obj2)
                    {
                        el.SubElements.Remove(el2);
                        return true;
                    }

                    if (DeleteElement(el2, obj2))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// 删除元素中的指定数据的元素
        /// </summary>
        /// <param name="element">元素</param>
        /// <param name="oData">被删除的元素数据</param>
        /// <returns>删除是否成功</returns>
        protected bool DeleteElement(ZwRibbonElement element, object oData)
        {
            object obj2 = null;
            if (oData is ZwRibbonRowNodeData)
            {
                obj2 = (oData as ZwRibbonRowNodeData).data;
            }
            else
            {
                obj2 = oData;
            }

            if (obj2 == null)
            {
                return false;
            }

            // Runs the same search as the row overload, starting at an element: the first
            // reference match at any depth is removed and true returned; false means no match, or
            // oData resolved to null.
            foreach (ZwRibbonElement el in element.SubElements)
            {
                if (el == obj2)
                {
                    element.SubElements.Remove(el);
                    return true;
                }

                foreach (ZwRibbonElement el2 in el.SubElements)
                {
                    if (el2 == obj2)
                    {
                        el.SubElements.Remove(el2);
                        return true;
                    }

                    if (DeleteElement(el2, obj2))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// 通过宏索引查找宏数据
        /// </summary>
        /// <param name="sId">宏索引</param>
        /// <returns>索引对应的宏数据</returns>
        protected ZwMenuMacro FindMacroById(string sId)
        {
            // Groups are searched in list order, and the first macro whose UID matches sId,
            // ignoring case, is returned; null when no group holds it.
            List<ZwMacroGroup> listGroup = (m_pFile as ZwCUIFile).m_MenuGroup.MacroGroup;
            foreach (ZwMacroGroup group in listGroup)
            {
                List<ZwMenuMacro> list = group.Macros;
                ZwMenuMacro m = list.Find(s => string.Compare(s.UID, sId, true) == 0);
                if (m != null)
                {
                    return m;
                }
            }

            return null;
        }
    }
}
