/*
 * A ZwMenuNode subclass that adds only a constructor passing the file to the base class, with no
 * overridden behaviour.
 */
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwRibbonSPButtonMainCMDNode : ZwMenuNode
    {
        public ZwRibbonSPButtonMainCMDNode(ICUIFile pFile)
            : base(pFile)
        { 
        }
    }
}
