/*
 * Builds the ribbon branch of the CUI tree from the owning ZwCUIFile. Three labelled root nodes
 * are added in order: one with a ZwRibbonTabNode per tab, one with a ZwRibbonGroupNode per panel,
 * and one for contextual states. Without a file, only the branch label is set.
 */
using System.Collections.Generic;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwRibbonNode : ZwMenuNode
    {
        public ZwRibbonNode(ZwRibbonBase.ICUIFile pFile)
            : base(pFile)
        {
            SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3015", ZwRibbonBase.EnumResourceType.eString).ToString());

            if (m_pFile == null)
                return; // 不再往下执行了
            // TAbs
            ZwTabRootNode node = new ZwTabRootNode(m_pFile);
            node.SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016", ZwRibbonBase.EnumResourceType.eString).ToString());
            Add(node);
            // Tab nodes wrap the file's tab source objects directly, in the file's order.
            foreach (ZwRibbonTabSource source in (m_pFile as ZwCUIFile).m_Tabs)
            {
                var tabNode = new ZwRibbonTabNode(m_pFile);
                tabNode.SetData(source);
                node.Add(tabNode);
            }
            // 标准panels
            ZwGroupRootNode groupnode = new ZwGroupRootNode(m_pFile);
            groupnode.SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064", ZwRibbonBase.EnumResourceType.eString).ToString());
            Add(groupnode);

            foreach (ZwRibbonPanelSource source in (m_pFile as ZwCUIFile).m_Panels)
            {
                var panelNode = new ZwRibbonGroupNode(m_pFile);
                panelNode.SetData(source);
                groupnode.Add(panelNode);
            }


            // 条件性panels
            ZwContextStateRootNode contextnode = new ZwContextStateRootNode(m_pFile);
            contextnode.SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3677", ZwRibbonBase.EnumResourceType.eString).ToString());
            Add(contextnode);

            foreach (ZwRibbonTabSelector tab in (m_pFile as ZwCUIFile).m_ContTabs)
            {
                // Selectors without a rule are skipped, and only the two rules tested below
                // produce a state node; any other rule is ignored.
                if (tab.Rule == null || tab.Rule == string.Empty)
                    continue;
                // Each matching selector adds its own state node, so two selectors with the same
                // rule give two state nodes with the same label.
                if (string.Compare(tab.Rule, "AcTableCellSelected", true) == 0)
                {
                    // 表格
                    var stateNode = new ZwContextStateNode(m_pFile);
                    stateNode.SetData(ZwCUIFile.ContextRibbonNodeName_Table);
                    contextnode.Add(stateNode);

                    List<ZwRibbonTabSource> listTab = (m_pFile as ZwCUIFile).m_Tabs;
                    foreach (string sId in tab.GetTabNames())
                    {
                        // Each tab name is resolved to a tab source by UID, ignoring case; the
                        // first match is used, and names with no matching tab are skipped.
                        ZwRibbonTabSource findtab = listTab.Find(s => string.Compare(s.UID, sId, true) == 0);
                        if (findtab != null)
                        {
                            ZwContextStateTabNode statenode = new ZwContextStateTabNode(m_pFile);
                            statenode.SetData(findtab);
                            stateNode.Add(statenode);
                        }
                    }

                }
                else if (string.Compare(tab.Rule, "AcRefEditInProgress", true) == 0)
                {
                    // 编辑参照
                    var stateNode = new ZwContextStateNode(m_pFile);
                    // Resolves tabs the same way as the table case, under a state node labelled
                    // for reference editing.
                    stateNode.SetData(ZwCUIFile.ContextRibbonNodeName_Reference);
                    contextnode.Add(stateNode);
                    List<ZwRibbonTabSource> listTab = (m_pFile as ZwCUIFile).m_Tabs;
                    foreach (string sId in tab.GetTabNames())
                    {
                        ZwRibbonTabSource findtab = listTab.Find(s => string.Compare(s.UID, sId, true) == 0);
                        if (findtab != null)
                        {
                            ZwContextStateTabNode statenode = new ZwContextStateTabNode(m_pFile);
                            statenode.SetData(findtab);
                            stateNode.Add(statenode);
                        }
                    }
                }
            }
        }
    }
}
