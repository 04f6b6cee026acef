/*
 * Part of the ribbon user control: it reads and writes per-user registry settings, builds and
 * locates ribbon tabs and groups, and keeps the window title in step with the ribbon. Each
 * registry helper first reads the default value of the given key under HKEY_CURRENT_USER as a
 * sub-version name, then works inside "<path>\<sub-version>\CommonSettings" or "\Config". The
 * context-tab helpers find groups by their header text, case-insensitively, so a group with the
 * same header is added once and removed by name. Ribbon buttons made here carry a command string
 * in Tag, which the shared click handler hands to wrapperObj.ExecuteCommand. Title changes go
 * through m_sMainTitle and are reported with a WND_TITLE_UPDATE message.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.IO;
using System.Collections.Generic;
using EvnoTec.Controls.ZwRibbon;
using ZwRibbonBase;
using GarreBex;
using System.Collections;
using System.Windows.Markup;
using System.Windows.Interop;
using Microsoft.Win32;
using ZwRibbonControls;
using CppInteropWrapper;
using System.Drawing;
using System.Linq;

namespace ZwRibbonControls
{
    public partial class CuiRibbon : UserControl, IRibbonUI, IZwWpfMsg
    {
        #region  Read RCFG chage Menu File
        /// <summary>
        /// Returns the CommonSettings value whose name matches sID case-insensitively, or "" when
        /// the key has no values. First throws when no name matches, and a missing key gives a null
        /// key and then an exception; the catch turns all of these into null, so callers must
        /// handle both "" and null.
        /// </summary>
        private String GetConfigStringValue(string sPath, string sID)
        {
            try
            {
                string sAppPlusConfigFile = "";
                RegistryKey rkey = Registry.CurrentUser;
                RegistryKey key1 = rkey.OpenSubKey(sPath);
                string sSubVer = key1.GetValue("") as string;

                string sPath2 = sPath + "\\" + sSubVer + "\\CommonSettings";
                RegistryKey key2 = rkey.OpenSubKey(sPath2);
                string[] sNames = key2.GetValueNames();
                if (sNames.Count() > 0)
                {
                    string sFindName = sNames.First(s => !string.IsNullOrEmpty(s) && string.Compare(s, sID, true) == 0);
                    if (!string.IsNullOrEmpty(sFindName))
                    {
                        sAppPlusConfigFile = key2.GetValue(sFindName) as string;
                    }
                }

                return sAppPlusConfigFile;
            }
            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the AppPlusFile path and creates it on first use. If CommonSettings is missing,
        /// it returns the default of roamable support folder + "ZALDELIX" without writing anything.
        /// If the key exists but has no AppPlusFile value, that default is stored and returned. Any
        /// exception, such as a missing sPath key, gives null.
        /// </summary>
        private String GetCustomMenuFileString(string sPath)
        {
            try
            {
                string sAppPlusConfigFile = "";
                RegistryKey rkey = Registry.CurrentUser;
                RegistryKey key1 = rkey.OpenSubKey(sPath);
                string sSubVer = key1.GetValue("") as string;

                string sPath2 = sPath + "\\" + sSubVer + "\\CommonSettings";
                // Opened writable because the default value may be written back below.
                RegistryKey key2 = rkey.OpenSubKey(sPath2, true);
                if (key2 == null)
                {
                    return wrapperObj.GetRoamableSupportFolder() + "ZALDELIX";
                }
                string[] sNames = key2.GetValueNames();
                bool bExist = false;
                // Value names are compared case-insensitively, so "appplusfile" also counts as the
                // stored value.
                foreach (string sName in sNames)
                {
                    if (!string.IsNullOrEmpty(sName) && string.Compare(sName, "AppPlusFile", true) == 0)
                    {
                        sAppPlusConfigFile = key2.GetValue(sName) as string;
                        bExist = true;
                        break;
                    }
                }
            
                if (!bExist)
                {
                    string sDefaultFile = wrapperObj.GetRoamableSupportFolder() + "ZALDELIX";
                    key2.SetValue("AppPlusFile", sDefaultFile, RegistryValueKind.String);
                    sAppPlusConfigFile = sDefaultFile;
                }

                return sAppPlusConfigFile;
            }

            catch (Exception ex)
            {
                return null;
            }
        }

        /// <summary>
        /// Writes into the "\Config" subkey, not CommonSettings, and does not create it. When the
        /// key or the sub-version is missing, the exception is swallowed and nothing is written.
        /// </summary>
        private void SetConfigStringValue(string sPath, string sID, string sValue)
        {
            try
            {
                RegistryKey rkey = Registry.CurrentUser;
                RegistryKey key1 = rkey.OpenSubKey(sPath, true);

                string sSubVer = key1.GetValue("") as string;
                string sPath2 = sPath + "\\" + sSubVer + "\\Config";
                RegistryKey key2 = rkey.OpenSubKey(sPath2, true);
                key2.SetValue(sID, sValue, RegistryValueKind.String);
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Like SetConfigStringValue but aimed at CommonSettings. It creates the subkey when it is
        /// missing, so the write succeeds as long as the top key and its default value exist. Other
        /// failures are swallowed.
        /// </summary>
        private void SetCommonSettingsStringValue(string sPath, string sID, string sValue)
        {
            try
            {
                RegistryKey rkey = Registry.CurrentUser;
                RegistryKey key1 = rkey.OpenSubKey(sPath, true);

                string sSubVer = key1.GetValue("") as string;

                string sPath2 = sPath + "\\" + sSubVer + "\\CommonSettings";
                RegistryKey key2 = rkey.OpenSubKey(sPath2, true);
                if (key2 == null)
                {
                    key2 = rkey.CreateSubKey(sPath2);
                }
                key2.SetValue(sID, sValue, RegistryValueKind.String);
            }
            catch (Exception ex)
            {
            }
        }
        #endregion

        #region CONTEXT TAB

        /// <summary>
        /// Flattens a tab into its controls: children of StackPanels inside a group are listed one
        /// by one, and other group items are added directly. A null tab gives an empty list.
        /// </summary>
        private List<FrameworkElement> GetContextTabButtons(RibbonTab tab)
        {
            List<FrameworkElement> ls_compn = new List<FrameworkElement>();
            if (tab == null)
            {
                return ls_compn;
            }
            foreach (RibbonGroup group in tab.Items)
            {
                foreach (FrameworkElement ele in group.Items)
                {
                    if (ele is StackPanel)
                    {
                        foreach (FrameworkElement ele1 in (ele as StackPanel).Children)
                        {
                            if (ele1 != null)
                            {
                                ls_compn.Add(ele1);
                            }
                        }
                    }
                    else if (ele != null)
                    {
                        ls_compn.Add(ele as RibbonButton);
                    }
                }
            }
            return ls_compn;
        }

        /// <summary>
        /// True when the ribbon has no tabs or every tab is contextual. The loop stops at the first
        /// tab with no contextual group header, because one such tab is enough to return false.
        /// </summary>
        private bool RibbonTabCountIsZero()
        {
            if (this._ribbon.Items.Count == 0)
            {
                return true;
            }

            int no_context_tabs = 0;
            foreach (RibbonTab tb in this._ribbon.Items)
            {
                if (tb.ContextualTabGroupHeader == null)
                {
                    ++no_context_tabs;
                    break;
                }
            }

            if (no_context_tabs > 0)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Matches the exact RibbonTab type, so items of derived types or other kinds are left out.
        /// </summary>
        public List<RibbonTab> GetTabs(Ribbon ribbon)
        {
            List<RibbonTab> tab_list = new List<RibbonTab>();
            System.Collections.IEnumerator em = ((System.Collections.IEnumerable)ribbon.Items).GetEnumerator();
            while (em.MoveNext())
            {
                System.Type t = em.Current.GetType();
                if (t == typeof(RibbonTab))
                {
                    tab_list.Add(em.Current as RibbonTab);
                }
            }
            return tab_list;
        }

        /// <summary>
        /// Removes only the first group whose header matches, case-insensitively. An empty name or
        /// no match leaves the tab unchanged.
        /// </summary>
        private void RemoveGroupFromTab(string sGroupName, RibbonTab tab)
        {
            if (string.IsNullOrEmpty(sGroupName))
            {
                return;
            }
            List<RibbonGroup> v = GetGroups(tab);

            RibbonGroup Remove = null;

            foreach (RibbonGroup gp in v)
            {
                if (gp.Header != null && string.Compare(gp.Header.ToString(), sGroupName, true) == 0)
                {
                    Remove = gp;
                    break;
                }
            }

            if (Remove != null)
            {
                tab.Items.Remove(Remove);
            }

        }
        // Add reference context button for RibbonTab
        private void AddEditGroupToTab(RibbonTab tab)
        {
            if (tab == null)
            {
                return;
            }

            // The style is taken from the second merged dictionary by position, so reordering the
            // control's MergedDictionaries changes which dictionary is searched.
            Style xstyle = this.Resources.MergedDictionaries[1]["RibbonGroupContextual"] as Style;

            RibbonGroup edit_group = new RibbonGroup();
            edit_group.Style = xstyle;
            edit_group.Header = (ZwWpfHelp.m_ResCenter.GetResource("ID_RB2248", EnumResourceType.StringE) as String);

            // Each call adds one button whose Tag holds the command text run on click. The large
            // and small images use the same resource key.
            AddButtonToGroup("ID_RB2249", "^C^C_refclose _sav", "ZWRC_REFED_SAVE", "ZWRC_REFED_SAVE", "ID_RB2250", ref edit_group);
            AddButtonToGroup("ID_RB2251", "^C^C_refclose _disc", "ZWRC_REFED_DISC", "ZWRC_REFED_DISC", "ID_RB2252", ref edit_group);
            AddButtonToGroup("ID_RB2253", "^C^C_refset _add", "ZWRC_REFED_ADD", "ZWRC_REFED_ADD", "ID_RB2254", ref edit_group);
            AddButtonToGroup("ID_RB2255", "^C^C_refset _rem", "ZWRC_REFED_RMV", "ZWRC_REFED_RMV", "ID_RB2256", ref edit_group);
           
            // The group reuses the save icon as its large image, which is shown when the group
            // collapses.
            edit_group.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource("ZWRC_REFED_SAVE", EnumResourceType.Bitmap, new System.Drawing.Size(32, 32)) as ImageSource;

             // AddGroupToTab skips a tab that already has a group with this header, so calling
             // this repeatedly does not stack duplicate edit groups.
             AddGroupToTab(edit_group, tab);
        }

        // Add group to RibbonTab
        private void AddGroupToTab(RibbonGroup gp, RibbonTab tab)
        {
            // A group without a header cannot be matched by name later, so it is never added.
            if (gp.Header == null)
            {
                return;
            }

            List<RibbonGroup> v = GetGroups(tab);
            foreach (RibbonGroup gp1 in v)
            {
                if (gp1.Header != null && string.Compare(gp1.Header.ToString(), gp.Header.ToString(), true) == 0)
                {
                    return;
                }
            }

            tab.Items.Add(gp);

        }

        /// <summary>
        /// Exact type match as in GetTabs; a null tab yields an empty list.
        /// </summary>
        private List<RibbonGroup> GetGroups(RibbonTab rtab)
        {
            List<RibbonGroup> groups = new List<RibbonGroup>();
            if (rtab == null)
            {
                return groups;
            }
            foreach (Object obj in rtab.Items)
            {
                System.Type t = obj.GetType();
                if (t == typeof(RibbonGroup))
                {
                    groups.Add(obj as RibbonGroup);
                }
            }
            return groups;
        }

        private void AddButtonToGroup(string sName, string sCommand, string sLargeImage, string sSmallImage, string sToolTipDes, ref RibbonGroup gp)
        {
            RibbonButton edit_btn = new RibbonButton();

            // Label and tooltip text come from the resource center by ID. The footer uses one
            // fixed resource for every button.
            edit_btn.Label = ZwWpfHelp.m_ResCenter.GetResource(sName, EnumResourceType.StringE) as string;
            edit_btn.Tag = sCommand;
            edit_btn.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sLargeImage, EnumResourceType.Bitmap, new System.Drawing.Size(32, 32)) as ImageSource;
            edit_btn.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sSmallImage, EnumResourceType.Bitmap, new System.Drawing.Size(16, 16)) as ImageSource;
            edit_btn.ToolTipTitle = edit_btn.Label;
            edit_btn.ToolTipDescription = ZwWpfHelp.m_ResCenter.GetResource(sToolTipDes, EnumResourceType.StringE) as string;
            edit_btn.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.StringE) as string;
            edit_btn.Click += new RoutedEventHandler(Element_Click);
            gp.Items.Add(edit_btn);
        }

        private void Element_Click(object sender, RoutedEventArgs e)
        {
            // Runs the command string stored in Tag, passing -1 as the second argument. Marking
            // the event handled stops it bubbling to parent ribbon elements.
            wrapperObj.ExecuteCommand((sender as RibbonButton).Tag.ToString(), -1);
            e.Handled = true;
        }
        #endregion
        #region coutom context menu for ribbon control

        /// <summary>
        /// Builds a fresh menu item each call but drives it through the shared m_cmdContext
        /// command. The item passes itself as CommandParameter, and its checked state is copied
        /// from the command when it is built.
        /// </summary>
        private RibbonMenuItem GetContextMenu()
        {
            RibbonMenuItem ring_menu_item = new RibbonMenuItem();
            ring_menu_item.CommandParameter = ring_menu_item;
            m_cmdContext.CommandText = "";
            m_cmdContext.CommandID = 0xF0A2;
            ring_menu_item.Command = m_cmdContext;
            ring_menu_item.IsChecked = m_cmdContext.IsChecked;

            // The command name is loaded from resources and also used as the menu header, so both
            // show the same text.
            m_cmdContext.CommandName = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2204", EnumResourceType.StringE).ToString();
            ring_menu_item.Header = m_cmdContext.CommandName;
            return ring_menu_item;
        }
        #endregion

        /// <summary>
        /// Lazily defaults the remembered tab to the first non-contextual tab. Once set, it stays
        /// until SaveCurrentTab replaces it, and it stays null when no such tab exists.
        /// </summary>
        private RibbonTab GetCurrentTabInSaved()
        {
            if (m_pCurTab == null && _ribbon.Items.Count > 0)
            {
                foreach (RibbonTab tab in this._ribbon.Items)
                {
                    if (tab.ContextualTabGroupHeader == null)
                    {
                        m_pCurTab = tab;
                        break;
                    }
                }
            }
            return m_pCurTab;
        }

        private void SaveCurrentTab(RibbonTab pTab)
        {
            m_pCurTab = pTab;
        }
        #region Internal Interface

        public void SetWindowMax()
        {
            ZwWpfHelp.m_ResCenter.GetResource("ZWRIBBON_16_Restore", EnumResourceType.Bitmap);
        }
        public void SetWindowMin()
        {
        }
        public void SetWindowNormal()
        {
        }

        /// <summary>
        /// Picks the skin dictionary by index: 0 is Black, 1 is Silver, and any other value falls
        /// back to Black.
        /// </summary>
        public void SETRibbonSkin(int nIndex)
        {
            Uri uri = null;
            switch (nIndex)
            {
                case 0:
                    {
                        uri = new Uri(@"/ZaldelixRibbonStyle;component/Resources/Skins/Black.xaml", UriKind.Relative);
                        break;
                    }
                case 1:
                    {
                        uri = new Uri(@"/ZaldelixRibbonStyle;component/Resources/Skins/Silver.xaml", UriKind.Relative);
                        break;
                    }
                default:
                    {
                        uri = new Uri(@"/ZaldelixRibbonStyle;component/Resources/Skins/Black.xaml", UriKind.Relative);
                        break;
                    }
            }
            ResourceDictionary resource = new ResourceDictionary();
            resource.Source = uri;
            // The new skin is appended first and the dictionary at index 2 is removed afterwards.
            // This replaces the previous skin only while the skin sits at position 2 of the merged
            // list.
            this.Resources.MergedDictionaries.Add(resource);
            this.Resources.MergedDictionaries.RemoveAt(2);
            if (ZwUCHelp.m_pSkinButton != null)
            {
                // Clears every skin menu check, then checks the entry at nIndex, so the menu marks
                // the selected skin by position.
                foreach (Object obj in ZwUCHelp.m_pSkinButton.Items)
                {
                    (obj as RibbonApplicationMenuItem).IsChecked = false;
                }
                (ZwUCHelp.m_pSkinButton.Items[nIndex] as RibbonApplicationMenuItem).IsChecked = true;
            }
        }

        public void SetHeader(string sHeader)
        {

        }

        public void SetOemAppIcon(string sImagePath)
        {
        }

        public string GetHeader()
        {
            return "";
        }

        public void ShowMDISysBtn(bool bShow)
        {
        }
        /// <summary>
        /// Ignores null or empty heads and unchanged heads. Otherwise it swaps the old main title
        /// text inside the current ribbon title. For example, "OldApp - [a.dwg]" becomes "NewApp -
        /// [a.dwg]". The new head is always stored, but the title is updated and the message sent
        /// only when a title exists.
        /// </summary>
        public void SetCaptionHead(string sHead)
        {
            if (!string.IsNullOrEmpty(sHead))
            {
                string title = "";
                if (m_sMainTitle != sHead)
                {
                    if (Ribbon.Title != null)
                    {
                        title = Ribbon.Title.ToString();
                        title = title.Replace(m_sMainTitle, sHead);
                    }
                    this.m_sMainTitle = sHead;
                    if (Ribbon.Title != null)
                    {
                        Ribbon.Title = title;
                        SendMessage(null, null, MsgType.WND_TITLE_UPDATE, title, null);
                    }
                }
            }
        }

        /// <summary>
        /// Expects a non-null title, because it calls Trim on it. A blank title shows only the main
        /// title; otherwise the result looks like "Main - [child]". m_sTempTitle keeps the raw
        /// child title.
        /// </summary>
        public void SetChildTitle(string sTitle)
        {
            m_sTempTitle = sTitle;
            if (sTitle.Trim().Length == 0)
            {
                Ribbon.Title = m_sMainTitle;
            }
            else
            {
                Ribbon.Title = m_sMainTitle + " - [" + sTitle + "]";

            }
            string strTitle = Ribbon.Title.ToString();
            // Free width is the ribbon width minus a fixed 256 and minus the quick access toolbar
            // width when one exists. The character limit assumes each character is half the font
            // size wide. Example: width 1000, no toolbar, FontSize 12: nW = 744, limit = 744 / 6 +
            // 1 = 125, and nSize = 122.
            double nW;
            if (Ribbon.QuickAccessToolBar == null)
            {
                nW = (this.Ribbon.ActualWidth - 256);
            }
            else
            {
                nW = (this.Ribbon.ActualWidth - 256 - this.Ribbon.QuickAccessToolBar.ActualWidth);
            }

            int nSize = (int)(nW / (this.FontSize / 2.0) + 1 - 3);

            if (Ribbon.Title.ToString().Length > (nW / (this.FontSize / 2.0) + 1))
            {
                int nPos = -1;
                int nPos2 = -1;
                nPos = strTitle.IndexOf('\\');
                nPos2 = strTitle.LastIndexOf('\\');
                // When the title has two different backslashes after position 0, the middle of the
                // path is cut. For example, "App - [C:\a\b\c.dwg]" becomes "App - [C:\...\c.dwg]".
                // Otherwise the title is cut to nSize characters plus "...", which is 125
                // characters in the example, or just "..." when no room remains.
                if (nPos > 0 && nPos2 > 0 && nPos != nPos2)
                {
                    strTitle = strTitle.Substring(0, nPos + 1) + "..." + strTitle.Substring(nPos2);
                }
                else if (nSize > 0)
                {
                    strTitle = Ribbon.Title.ToString().Substring(0, nSize) + "...";
                }
                else
                {
                    strTitle = "...";
                }
                Ribbon.Title = strTitle;
            }
            // The message always carries the displayed text. Without truncation, this is the full
            // title set above.
            SendMessage(null, null, MsgType.WND_TITLE_UPDATE, strTitle, null);
        }

        public  void ZwDataExchange(int nId, string sVal)
        {
        }
        public void ZwDataExchange(int nId, double sVal)
        { 
        }
        
        #endregion
    }
}
