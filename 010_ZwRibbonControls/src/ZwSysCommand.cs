using ZwRibbonBase;

namespace ZwRibbonControls
{
    //App+ 标签按钮命令的基类
    public abstract class ZwSysCommand : RibbonCommand
    {
    }
}
