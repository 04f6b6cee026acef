/*
 * Reads an XML file in which each child of the root is an app group and each of its children is an
 * app entry, and turns them into ZwAppGroup and ZwAppData objects kept in m_TabItems. It then
 * rebuilds one ribbon tab from that list, with one RibbonGroup per group and one RibbonButton per
 * entry. LoadDataFile must run before UpdateAppTab, because the tab is built only from m_TabItems.
 * The data file path that LoadDataFile stores in m_sAppFilePath is copied into every group and
 * entry as localPath. UpdateAppTab later uses localPath to find button images. UpdateAppTab also
 * needs _ribbon and _Resource to be set.
 */
using System;
using System.IO;
using System.Windows;
using System.Xml;
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using EvnoTec.Controls.ZwRibbon;
using ZwRibbonBase;
using GarreBex;



namespace ZwRibbonControls
{
    /// <summary>
    /// 应用程序+标签创建类
    /// </summary>
    public class CZwTabApp
    {
        /// <summary>
        /// The tab is found by this name with a case-insensitive compare, so repeated calls to
        /// UpdateAppTab reuse one tab instead of adding another.
        /// </summary>
        public const string APP_ID = "ID_AppTab";
        public const string APP_Name = "App+";

        /// <summary>
        /// These names match the XML attributes that LoadGroupItems reads. Most of its lookups use
        /// literal strings, so changing a constant here does not change those lookups.
        /// </summary>
        public const string APP_String_Name = "Name";
        public const string APP_String_Reversion = "Reversion";
        public const string APP_String_Summary = "Summary";
        public const string APP_String_ClickNum = "ClickNum";
        public const string APP_String_AuthorSit = "AuthorSit";
        public const string APP_String_Author = "Author";

        public const string APP_String_Industry = "Industry";
        public const string APP_String_Update = "UpdateDate";
        public const string APP_String_Country = "Country";

        public const string APP_String_sid = "sid";
        public const string APP_String_tid = "tid";

        public const string APP_String_AppProperty = "AppProperty";
        public const string APP_String_AppImageProperty = "AppImageProperty";
        public const string APP_String_Label = "Label";
        public const string APP_String_Value = "Value";
        public const string APP_String_DataType = "DataType";

        /// <summary>
        /// The group's Name, with its spaces removed, is appended to this prefix to name each
        /// RibbonGroup, e.g. "My Tools" gives "ID_APP_MyTools".
        /// </summary>
        public const string APP_ID_Pre = "ID_APP_";
        /// <summary>
        /// 标签控件
        /// </summary>
        public Ribbon _ribbon { get; set; }
        /// <summary>
        /// 服务器站点
        /// </summary>
        public string _ServerSite { get; set; }
        /// <summary>
        /// 资源中心
        /// </summary>
        public ZwResourceCenter _Resource { get; set; }

        /// <summary>
        /// 配置文档
        /// </summary>
        XmlDocument m_Doc = new XmlDocument();
        /// <summary>
        /// 应用数据
        /// </summary>
        public List<ZwAppGroup> m_TabItems = new List<ZwAppGroup>();
        /// <summary>
        /// 应用数据资源文件
        /// </summary>
        string m_sAppFilePath;
        /// <summary>
        /// 组数据像单样式
        /// </summary>
        public Style _GroupDlgStyle { get; set; }

        /// <summary>
        /// Returns false without touching m_TabItems when the file is missing. Returns false on any
        /// exception during loading or parsing; groups parsed before the failure stay in
        /// m_TabItems, because the list was cleared first.
        /// </summary>
        public bool LoadDataFile(string sFilePath)
        {
            if (!File.Exists(sFilePath))
                return false;

            // The path is stored before parsing so that LoadGroupItems can stamp it on every
            // entry.
            m_sAppFilePath = sFilePath;
            ZwAppGroup pGroup = null;
            bool bResult;
            try
            {
                // Clearing first makes a reload replace the old groups instead of appending to
                // them.
                m_TabItems.Clear();
                // With no resolver, the loader does not fetch external resources, such as a DTD,
                // referenced by the file.
                m_Doc.XmlResolver = null;
                m_Doc.Load(sFilePath);
                // Nodes are not filtered by type; a non-element child, such as an XML comment, has
                // no Attributes collection, so reading it throws and the whole load reports false.
                foreach (XmlNode pNode in m_Doc.DocumentElement.ChildNodes)
                {
                    pGroup = new ZwAppGroup();
                    pGroup.localPath = m_sAppFilePath;
                    pGroup.Name = pNode.Attributes["Name"] == null ? string.Empty : pNode.Attributes["Name"].Value.ToString();
                    // When there is no Label attribute, the group's caption falls back to its
                    // Name.
                    pGroup.label = pNode.Attributes["Label"] == null ? pGroup.Name : pNode.Attributes["Label"].Value.ToString();
                    pGroup.Reversion = pNode.Attributes["Reversion"] == null ? string.Empty : pNode.Attributes["Reversion"].Value.ToString();
                    pGroup.tid = pNode.Attributes["tid"] == null ? string.Empty : pNode.Attributes["tid"].Value.ToString();

                    LoadGroupItems(pNode, pGroup);
                    m_TabItems.Add(pGroup);
                }

                bResult = true;
            }
            catch (Exception)
            {
                bResult = false;
            }
            return bResult;
        }

        public CZwTabApp()
        {
        }

        /// <summary>
        /// Returns at once if there is no ribbon. Otherwise it finds or creates the App+ tab,
        /// empties it, and adds one group per item of m_TabItems.
        /// </summary>
        public void UpdateAppTab()
        {
            if (_ribbon == null)
                return;

            RibbonTab pTab = null;
            foreach (RibbonTab pItem in _ribbon.Items)
            {
                if (string.Compare(pItem.Name, APP_ID, true) != 0)
                    continue;

                pTab = pItem;
                break;
            }

            if (pTab == null)
            {
                pTab = new RibbonTab();
                pTab.Name = APP_ID;
                pTab.Header = APP_Name;
                _ribbon.Items.Add(pTab);
            }

            // Existing groups are removed so that the tab mirrors the current m_TabItems exactly.
            pTab.Items.Clear();

            RibbonGroup pRG;
            for (int i = 0; i < m_TabItems.Count; ++i)
            {
                // Each group is built inside its own try. An exception while building its buttons
                // drops that group before it is added to the tab, and the loop moves on to the
                // next group.
                try
                {
                    int iPos;
                    pRG = new RibbonGroup();

                    pRG.Name = APP_ID_Pre + m_TabItems[i].Name.Replace(" ", "");
                    pRG.Header = m_TabItems[i].label;
                    foreach (ZwAppData pItem in m_TabItems[i].m_GroupItems)
                    {
                        // The image is looked up under AppPath next to the data file. For example,
                        // localPath "C:\Apps\apps.xml", group Name "Draw" and image "icon.png"
                        // give "C:\Apps\AppPath\Draw\icon.png". A localPath with no backslash
                        // gives iPos -1, Substring throws, and the group is dropped.
                        iPos = pItem.localPath.LastIndexOf("\\");
                        string sImagePath = pItem.localPath.Substring(0, iPos) + "\\AppPath\\" + m_TabItems[i].Name + "\\" + pItem.sImagePath;

                        RibbonButton pBtn = new RibbonButton();
                        // If the file is missing or fails to load, only the large image falls back
                        // to the 32x32 ZWRC_SCRIPT bitmap resource.
                        if (File.Exists(sImagePath))
                        {
                            try
                            {
                                pBtn.LargeImageSource = new BitmapImage(new Uri(sImagePath, UriKind.Absolute));
                                pBtn.SmallImageSource = new BitmapImage(new Uri(sImagePath, UriKind.Absolute));
                                // The group takes the first image that loads successfully as its
                                // own large image.
                                if (pRG.LargeImageSource == null)
                                    pRG.LargeImageSource = pBtn.LargeImageSource;
                            }
                            catch (Exception)
                            {
                                pBtn.LargeImageSource = _Resource.GetResource("ZWRC_SCRIPT", EnumResourceType.Bmp, new System.Drawing.Size(32, 32)) as ImageSource;
                            }
                        }
                        else
                            pBtn.LargeImageSource = _Resource.GetResource("ZWRC_SCRIPT", EnumResourceType.Bmp, new System.Drawing.Size(32, 32)) as ImageSource; 
                        // The button shows the entry's Label, or its Name when the Label is empty.
                        pBtn.Label = string.IsNullOrEmpty(pItem.Label) ? pItem.Name : pItem.Label;
                        pBtn.ToolTipTitle = pItem.Name;
                        pBtn.ToolTipDescription = pItem.Summary;
                        // The footer text comes from the ID_RB1043 string resource, the same for
                        // every button.
                        pBtn.ToolTipFooterTitle = _Resource.GetResource("ID_RB1043", EnumResourceType.String) as string;

                        // Clicking the button runs ZwAppTabButtonCommand with this entry.
                        pBtn.Command = new ZwAppTabButtonCommand() { _Data = pItem };
                        

                        pRG.Items.Add(pBtn);
                    }
                    
                    pTab.Items.Add(pRG);
                    // Tag keeps the source ZwAppGroup on the ribbon group; Tag and Style are set
                    // only after the group has been added to the tab.
                    pRG.Tag = m_TabItems[i];
                    pRG.Style = _GroupDlgStyle;
                }
                catch (Exception)
                { }
            }
        }

        /// <summary>
        /// Creates one ZwAppData for each child node of the group node and fills it from that
        /// node's attributes. It then adds the node's AppProperty children as properties and its
        /// AppImageProperty text as the image path. Exceptions are not caught here and reach the
        /// catch in LoadDataFile.
        /// </summary>
        void LoadGroupItems(XmlNode pParent, ZwAppGroup pGroup)
        {
            XmlNodeList Nodes;

            //Tab标签的页签
            foreach (XmlNode pNode in pParent)
            {
                ZwAppData pAppData = new ZwAppData();
                pAppData.localPath = m_sAppFilePath;
                pAppData.m_parent = pGroup;
                pAppData.Name = pNode.Attributes["Name"] == null ? string.Empty : pNode.Attributes["Name"].Value.ToString();
                pAppData.Summary = pNode.Attributes["Summary"] == null ? string.Empty : pNode.Attributes["Summary"].Value.ToString();
                pAppData.Reversion = pNode.Attributes["Reversion"] == null ? string.Empty : pNode.Attributes["Reversion"].Value.ToString();
                // A non-numeric ClickNum makes int.Parse throw, which fails the whole LoadDataFile
                // call.
                pAppData.ClickNum = pNode.Attributes["ClickNum"] == null ? 0 : int.Parse(pNode.Attributes["ClickNum"].Value.ToString());
                pAppData.AuthorSite = pNode.Attributes["AuthorSit"] == null ? string.Empty : pNode.Attributes["AuthorSit"].Value.ToString();
                pAppData.Industry = pNode.Attributes["Industry"] == null ? string.Empty : pNode.Attributes["Industry"].Value.ToString();
                pAppData.Update = pNode.Attributes["UpdateDate"] == null ? string.Empty : pNode.Attributes["UpdateDate"].Value.ToString();
                pAppData.Country = pNode.Attributes["Country"] == null ? string.Empty : pNode.Attributes["Country"].Value.ToString();
                pAppData.Author = pNode.Attributes["Author"] == null ? string.Empty : pNode.Attributes["Author"].Value.ToString();
                pAppData.sid = pNode.Attributes["sid"] == null ? string.Empty : pNode.Attributes["sid"].Value.ToString();

                // 标签
                pAppData.Label = pNode.Attributes["Label"] == null ? string.Empty : pNode.Attributes["Label"].Value.ToString();

                //Page的属性及其值
                Nodes = pNode.SelectNodes(APP_String_AppProperty);
                if (Nodes != null)
                {
                    foreach (XmlNode pVal in Nodes)
                    {
                        string sLabel = pVal.Attributes[APP_String_Label] == null ? string.Empty : pVal.Attributes[APP_String_Label].Value;
                        string sVal = pVal.Attributes[APP_String_Value] == null ? string.Empty : pVal.Attributes[APP_String_Value].Value;
                        string sDataType = pVal.Attributes[APP_String_DataType] == null ? string.Empty : pVal.Attributes[APP_String_DataType].Value;

                        // A property without a Label is dropped; a missing Value or DataType is
                        // kept as an empty string.
                        if (sLabel == string.Empty)
                            continue;

                        ZwAppProperty pAppProperty = new ZwAppProperty();
                        pAppProperty.Label = sLabel;
                        pAppProperty.Value = sVal;
                        pAppProperty.DataType = sDataType;
                        pAppData.m_Attrbutes.Add(pAppProperty);
                    }
                }

                //图片
                XmlNode pImgNode = pNode.SelectSingleNode(APP_String_AppImageProperty);
                // An entry whose image element is missing or empty keeps whatever sImagePath
                // ZwAppData starts with.
                if (pImgNode != null && pImgNode.InnerText != string.Empty)
                    pAppData.sImagePath = pImgNode.InnerText;

                // Entries are added in document order, which becomes the button order in
                // UpdateAppTab.
                pGroup.m_GroupItems.Add(pAppData);
            }
        }
    }
}
