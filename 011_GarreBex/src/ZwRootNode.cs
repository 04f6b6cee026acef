/*
 * Builds the top of the CUI tree for one file. The node is labelled from a resource string or the
 * file's menu name, then gets child branches for workspaces, the quick access toolbar and the
 * ribbon, in that order.
 */
namespace GarreBex
{
    public class ZwRootNode:ZwMenuNode
    {
        public ZwNode partNode { get; set; }
        public ZwRootNode(ZwRibbonBase.ICUIFile pFile)
            :base(pFile)
        {
            m_pFile = pFile;
            SetData( ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3004", ZwRibbonBase.EnumResourceType.eString).ToString());          
            GeneratorNodes(0);
        }

        public ZwRootNode(ZwRibbonBase.ICUIFile pFile,int bFlag)
            :base(pFile)
        {
            m_pFile = pFile;
            // bFlag 0 uses the resource label and any other value uses the file's MenuFileName;
            // only the value 1 also drops the workspace branch in GeneratorNodes, so a value of 2
            // keeps it.
            if (bFlag == 0)
            {
                SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3004", ZwRibbonBase.EnumResourceType.eString).ToString());
            }
            else
            {
                SetData((pFile as GarreBex.ZwCUIFile).MenuFileName);
            }
              GeneratorNodes(bFlag);
        }

        private void GeneratorNodes(int bFlag)
        {           
            if (bFlag != 1)
            {
                //工作空间
                GeneratorWSNode();
            }
            //QAT
            GeneratorQATNode();
            //Ribbon
            GeneratorRibbonNode();
        }

        // 经典界面
        private void GeneratorClassicNode()
        {
            ZwClassicMenuNode node = new ZwClassicMenuNode(m_pFile);
            Add(node);
        }
        // QAT节点
        private void GeneratorQATNode()
        {
            ZwQATRootNode node = new ZwQATRootNode(m_pFile);
            Add(node);
        }
        // 工作空间节点
        private void GeneratorWSNode()
        {
            ZwWSRootNode node = new ZwWSRootNode(m_pFile);
            Add(node);
        }
        // Ribbon节点
        private void GeneratorRibbonNode()
        {
            ZwRibbonNode node = new ZwRibbonNode(m_pFile);
            Add(node);
        }

        // 部分转入文件
        private void GeneratorPartCUI()
        {
            ZwNode node = new ZwNode();
            node.SetData(ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3587", ZwRibbonBase.EnumResourceType.eString).ToString());
            Add(node);
            // The plain node added above is also kept in partNode.
            partNode = node;
        }
    }
}
