using System.Windows.Controls;

namespace ZwRibbonControls
{
    //CUI 编辑器各面板(属性、图像、说明)的基类
    public class ZwUCBase : UserControl
    {
    }
}
