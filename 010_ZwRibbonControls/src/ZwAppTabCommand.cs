/*
 * Two ribbon commands: when executed, each opens a ZwAppPlusWnd holding a whole ZwAppGroup or a
 * single ZwAppData and calls NavigateByIE on it. A null _Data makes Execute do nothing.
 */
using GarreBex;

namespace ZwRibbonControls
{
    public class ZwAppTabDlgCommand : ZwSysCommand
    {
        public ZwAppGroup _Data { get; set; }

        public override void Execute(object parameter)
        {
            if (_Data == null)
                return;

            new ZwAppPlusWnd() { data = _Data }.NavigateByIE();
        }
    }

    public class ZwAppTabButtonCommand : ZwSysCommand
    {
        public ZwAppData _Data { get; set; }

        public override void Execute(object parameter)
        {
            if (_Data == null)
                return;

            new ZwAppPlusWnd() { data = _Data }.NavigateByIE();
        }
    }
}
