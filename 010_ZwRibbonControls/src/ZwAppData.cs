/*
 * Plain data holders for the app catalog. A group owns its apps in m_GroupItems, each app points
 * back to its group through m_parent, and each app carries a list of label, value and type
 * properties. Every string field starts as an empty string and every list as an empty list, so
 * readers need no null checks unless some code assigns null.
 */
using System.Collections.Generic;

namespace ZwRibbonControls
{
    /// <summary>
    /// App+ 目录中的一个应用组 (CZwTabApp 从目录 XML 读入)
    /// </summary>
    public class ZwAppGroup
    {
        public string Name = string.Empty;
        public string label = string.Empty;
        public string Reversion = string.Empty;
        public string tid = string.Empty;
        //目录文件路径
        public string localPath = string.Empty;
        public List<ZwAppData> m_GroupItems = new List<ZwAppData>();
    }

    /// <summary>
    /// App+ 目录中的一个应用
    /// </summary>
    public class ZwAppData
    {
        public string Name = string.Empty;
        public string Label = string.Empty;
        public string Summary = string.Empty;
        public string Reversion = string.Empty;
        public int ClickNum;
        public string AuthorSite = string.Empty;
        public string Industry = string.Empty;
        public string Update = string.Empty;
        public string Country = string.Empty;
        public string Author = string.Empty;
        public string sid = string.Empty;
        //目录文件路径
        public string localPath = string.Empty;
        public string sImagePath = string.Empty;
        /// <summary>
        /// Back reference to the owning group; stays null until code sets it.
        /// </summary>
        public ZwAppGroup m_parent;
        public List<ZwAppProperty> m_Attrbutes = new List<ZwAppProperty>();
    }

    /// <summary>
    /// 应用的一条属性
    /// </summary>
    public class ZwAppProperty
    {
        public string Label = string.Empty;
        public string Value = string.Empty;
        public string DataType = string.Empty;
    }
}
