/*
 * Declares three ZwMenuNode subclasses: a QAT root, a QAT node and a QAT item node. Each adds only
 * a constructor that hands the file to the base class.
 */
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwQATRootNodeInCustom : ZwMenuNode
    {
        public ZwQATRootNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }
   
    }

    public class ZwQATNodeInCustom : ZwMenuNode
    {
        public ZwQATNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }

    }

    public class ZwQATItemNodeInCustom : ZwMenuNode
    {
        public ZwQATItemNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
}
