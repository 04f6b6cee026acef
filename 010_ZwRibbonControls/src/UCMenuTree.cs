namespace ZwRibbonControls
{
    /// <summary>
    /// The CUI editor's menu tree: the tree UCTreeView already is (ZwTreeViewItem.Root names it so).
    /// </summary>
    public class UCMenuTree : UCTreeView
    {
    }
}
