/*
 * Two enumerations. EnumMenuControlType lists control kinds from menu and toolbar button to
 * separator, accelerator and help string, and EnumMenuType lists menu kinds.
 */
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;

namespace GarreBex
{
    public enum EnumMenuControlType
    {
        EnumMenu,
        EnumToolBarButton,
        EnumControl,
        EnumSeparator,
        EnumAccelerator,
        EnumHelpString,
    }

    public enum EnumMenuType
    {
        EnumMenu,
        EnumToolBar,
        EnumAccelerator,
        EnumHelpString,
    }
  
}
