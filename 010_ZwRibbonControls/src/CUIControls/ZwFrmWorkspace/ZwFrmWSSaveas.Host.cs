namespace ZwRibbonControls.CUIControls.ZwFrmWorkspace
{
    public partial class ZwFrmWSSaveas
    {
        // the ribbon the host shows (kept apart so that the dialog's own code loads no WPF type)
        partial void GetHostRibbon(ref ZwRibbonBase.IRibbonUI ribbon)
        {
            ribbon = CuiRibbon.cuiRibbon;
        }
    }
}
