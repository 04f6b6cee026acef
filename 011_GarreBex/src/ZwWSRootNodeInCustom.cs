/*
 * A ZwMenuNode subclass adding only a constructor that passes the file to the base class.
 */
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwWSRootNodeInCustom : ZwMenuNode
    {
        public ZwWSRootNodeInCustom(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
}
