/*
 * Builds the classic-menu branch of the CUI tree: a node labelled from a resource string whose
 * children are the pop menus aliased pop1 through pop12, added in that order.
 */
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwClassicMenuNode : ZwMenuNode
    {
        public ZwClassicMenuNode(ZwRibbonBase.ICUIFile pFile)
            : base(pFile)
        {
            SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3540", ZwRibbonBase.EnumResourceType.eString).ToString());
            if (m_pFile == null ||(m_pFile as ZwCUIFile).m_PopMenuRoot ==null)
                return; // 不再往下执行了

            ZwPopMenuRoot root = (m_pFile as ZwCUIFile).m_PopMenuRoot;

            // i runs from 1 to 12, so only the aliases pop1 to pop12 are looked up; matching
            // ignores case, and a missing alias is skipped.
            for (int i = 1; i < 13; i++)
            {
                string sPopName = "pop" + i.ToString();

                var pop = root.PopMenus.Find(s => 
                {
                    return !string.IsNullOrEmpty(s.Alias1) &&string.Compare(s.Alias1, sPopName, true) == 0;
                    });

                if (pop != null)
                {
                    ZwMenuNode node = new ZwMenuNode(m_pFile);
                    node.SetData(pop);
                    Add(node);
                }
            }
        }
    }
}
