/*
 * A ZwMenuNode subclass for panel breaks that adds no behaviour beyond its constructor.
 */
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
namespace GarreBex
{
    public class ZwPanelBreakNode : ZwMenuNode
    {
        public ZwPanelBreakNode(ICUIFile pFile)
            : base(pFile)
        {
        }
    }
}
