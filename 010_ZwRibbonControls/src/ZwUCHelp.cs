using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using EvnoTec.Controls.ZwRibbon;
using GarreBex;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 功能区与 CUI 编辑器共用的对象和帮助方法
    /// </summary>
    public static class ZwUCHelp
    {
        public class ZwMenuItem : MenuItem
        {
        }

        //复制的节点 (ZwTreeViewItem 或命令列表的 ListBoxItem)
        public static object m_CopyNode;

        //当前产品版本
        public static ProdType m_ProdType;

        //各版本不提供的命令; 产品数据由宿主给出
        public static List<string> m_STDExcludeCMD = new List<string>();
        public static List<string> m_LITExcludeCMD = new List<string>();

        //窗口的最大化/关闭/皮肤/折叠/系统菜单按钮
        public static RibbonButton m_pMaxButton;
        public static RibbonButton m_pCloseButton;
        public static RibbonSplitButton m_pSkinButton;
        public static FrameworkElement m_pCollapsedBtn;
        public static FrameworkElement m_SysMenuBtn;

        //CUI 主树
        public static ZwCUIMainTree G_MainTree;

        /// <summary>
        /// 创建树节点的右键菜单项, 其标题取自资源, 命令为对该节点执行 eMenu
        /// </summary>
        public static MenuItem CreateMenuItem(EnumContextMenu eMenu, ref ContextMenu contextMenu, ZwTreeViewItem item)
        {
            ZwMenuItem menuItem = new ZwMenuItem();
            ZwTreeViewItemContextMenuCommand command = new ZwTreeViewItemContextMenuCommand(item, eMenu);
            object resource = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.G_CmdString_Map[eMenu], EnumResourceType.STRING_TABLE);
            command.CommandText = (resource != null) ? resource.ToString() : ZwWpfHelp.G_CmdString_Map[eMenu];
            menuItem.Header = command.CommandText;
            menuItem.CommandParameter = item;
            menuItem.Command = command;
            contextMenu.Items.Add(menuItem);
            return menuItem;
        }

        /// <summary>
        /// 复制的节点或命令能否粘贴到 pNode (与 ZwTreeViewItemContextMenuCommand 的粘贴规则一致)
        /// </summary>
        public static bool GetMenuItemState(INode pNode)
        {
            if (pNode == null)
            {
                return false;
            }

            if (m_CopyNode is ListBoxItem)
            {
                if (!((m_CopyNode as ListBoxItem).Content is ZwMenuMacro))
                {
                    return false;
                }
                return pNode is ZwQATItemNode || pNode is ZwQATNode || pNode is ZwGroupMainCMDNode || pNode is ZwMenuItemNode
                    || ((pNode is ZwGroupRowNode || pNode is ZwSubRowNode) && pNode.GetData() is ZwRibbonRowNodeData);
            }

            ZwTreeViewItem copyItem = m_CopyNode as ZwTreeViewItem;
            if (copyItem == null)
            {
                return false;
            }
            INode pCopy = copyItem.Tag as INode;
            ZwMenuNode pCopyNode = pCopy as ZwMenuNode;
            ZwMenuNode pMenuNode = pNode as ZwMenuNode;
            if (pCopyNode == null || pMenuNode == null || !(pMenuNode.CUIFile as ZwCUIFile).IsSameFile(pCopyNode.CUIFile))
            {
                return false;
            }

            if (pCopy is ZwWSNode)
            {
                return pNode is ZwWSNode || pNode is ZwWSRootNode;
            }
            if (pCopy is ZwQATNode)
            {
                return pNode is ZwQATNode || pNode is ZwQATRootNode;
            }
            if (pCopy is ZwQATItemNode)
            {
                return pNode is ZwQATItemNode || pNode is ZwQATNode;
            }
            if (pCopy is ZwRibbonTabNode)
            {
                return pNode is ZwRibbonTabNode || pNode is ZwTabRootNode;
            }
            if (pCopy is ZwRibbonGroupNode)
            {
                return pNode is ZwRibbonGroupNode || pNode is ZwGroupRootNode || pNode is ZwRibbonTabNode;
            }
            if (pCopy is ZwSubPanelNode)
            {
                return pNode is ZwGroupRowNode;
            }
            if (pCopy is ZwMenuItemNode && pCopy.GetData() is ZwRibbonElement)
            {
                if (pNode is ZwGroupRowNode || pNode is ZwSubRowNode)
                {
                    return true;
                }
                if (pNode is ZwMenuItemNode)
                {
                    //下拉按钮不能放入下拉按钮
                    return string.Compare((pCopy.GetData() as ZwRibbonElement).CtrName, "RibbonSplitButton", true) != 0
                        || !(pNode.ParentNode() is ZwMenuItemNode);
                }
            }
            return false;
        }

        /// <summary>
        /// 自定义控件(图层下拉框等)的命令: 供提示和 CUI 编辑器使用
        /// </summary>
        public static ZwMenuMacro AddCustomControlCommand(string sId, string sName, string sCommand, string sType, string sHelp, int nWidth)
        {
            ZwMenuMacro pMacro = new ZwMenuMacro();
            ZwCustomMacro pCustom = new ZwCustomMacro();
            pCustom.Id = sId;
            pCustom.MinWidth = nWidth;
            pCustom.type = sType;
            pCustom.Command = sCommand;
            pCustom.Name.sText = sName;
            pCustom.HelpString.sText = sHelp;
            pMacro.UID = sId;
            pMacro.Macro = pCustom;
            return pMacro;
        }
    }
}
