/*
 * Builds a WPF Ribbon, its contextual tabs and its quick access toolbar from a CUI file and a
 * workspace description. Init clears earlier state and calls LoadTab for each tab reference in the
 * workspace. LoadTab calls LoadGroup for each panel, and LoadGroup feeds every row element into
 * the recursive AddSubElement dispatcher. That dispatcher builds StackPanels and split buttons
 * itself, passes command and toggle buttons to the Load*Element overloads, and hands separators
 * and custom controls to the shared message center. Each command control gets a ZwWpfElement Tag
 * carrying an ICommand built by GetElementCommand from the file's menu macros, and the click
 * handlers run that command. The m_group field lets m_cmdList map every control to the group being
 * built, and one static command backs the single-item context menu that every element gets and
 * that the right-click handler keeps current.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using EvnoTec.Controls.ZwRibbon;
using ZwRibbonBase;
using System.Windows.Controls;
using System.Windows;
using ZwRibbonControlsLibrary;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using ZwRibbonEventDispatcher;
namespace GarreBex
{   
    /// <summary>
    /// Nothing is built until Init runs. The tab lookup members and the data accessors throw
    /// NotSupportedException, so callers reach the built tabs through _ribbon or m_Elements.
    /// </summary>
    public class ZwRibbonMenu : IRibbonMenu
    {
        #region 成员变量
        /// <summary>
        /// Obtained with an as-cast from the workspace's CUI file, so it is null when that object
        /// is not a ZwCUIFile. Init then returns false and both temp-folder image loaders return
        /// null. Its MenuFileName also names the temp subfolder where those loaders look for .ico
        /// and .bmp files.
        /// </summary>
        public          ZwCUIFile                                       m_pFile;
        /// <summary>
        /// Host Ribbon that receives the tabs. Init creates one when none was assigned through
        /// _ribbon, and it clears the items on every run, so a second Init rebuilds the tabs rather
        /// than appending to them.
        /// </summary>
        private         Ribbon                                          m_ribbon;
        /// <summary>
        /// Supplies the ordered tab references (ribbon.lstTab) and the quick access toolbar list
        /// that Init reads. It is set once by the constructor.
        /// </summary>
        public          ZwWorkSpaceInfo                                 m_wsInfo;
        /// <summary>
        /// Holds the wrappers of every tab and every resolved panel, in load order. A tab's panels
        /// come before the tab itself, because LoadTab registers the tab after its LoadGroup loop.
        /// Init clears it.
        /// </summary>
        public          List<IWPFElement>                               m_Elements          =   new List<IWPFElement>();
        /// <summary>
        /// Maps each control built by the split-button and Load*Element paths to the group being
        /// filled at that moment (m_group). Dictionary.Add throws on a repeated key, but every key
        /// here is a newly created control. Controls built while no group is open, such as the
        /// items of a quick access split button, are stored with a null value.
        /// </summary>
        public Dictionary<System.Windows.FrameworkElement, RibbonGroup> m_cmdList           =   new Dictionary<System.Windows.FrameworkElement, RibbonGroup>();
        /// <summary>
        /// Group currently being filled by LoadGroup. It is set before its rows are walked and set
        /// back to null at the end of LoadGroup's normal path.
        /// </summary>
        private RibbonGroup m_group;
        /// <summary>
        /// Registered once, when the class is first used, under the name Behavior with
        /// RibbonSplitButton as owner; registering the same name for that owner twice would throw.
        /// SetSplitButtonData stores the split element's Behavior attribute in it. rBtn_Click2
        /// reads it back to decide whether the face label follows the chosen item.
        /// </summary>
        public static DependencyProperty BehaviorProperty = DependencyProperty.Register("Behavior", typeof(string), typeof(RibbonSplitButton), new FrameworkPropertyMetadata(null));
        /// <summary>
        /// One command object shared by every context menu item this class creates, across all
        /// instances because it is static. Each item creation rewrites its text, ID and name. Items
        /// copy its IsChecked value when made and again when the right-click handler refreshes
        /// them.
        /// </summary>
        private static ZwCommandRibbonMenuItem m_cmdContext = ZwCommandRibbonMenuItem.CreateCommand();
        #endregion

        #region 构造/析构/初始化

        /// <summary>
        /// Only records the file and the workspace; ws must not be null because its members are
        /// read here. A caller that wants its own Ribbon should assign _ribbon before Init, since
        /// Init creates one only when the field is still null.
        /// </summary>
        public ZwRibbonMenu(ZwWorkSpaceInfo ws)
        {
            m_pFile = ws.m_pCuiFile as ZwCUIFile;
            m_wsInfo = ws;
        }

        #endregion

        #region 私有方法(加载Tab、RibbonGroup、广义元素、命令元素等)

        /// <summary>
        /// Wraps the same field as m_ribbon. Init reads the quick access toolbar and application
        /// menu through this property and the tabs through the field, so both refer to one Ribbon.
        /// </summary>
        public Ribbon _ribbon
        {
            get
            {
                return m_ribbon;
            }
            set
            {
                m_ribbon = value;
            }
        }
        /// <summary>
        /// Turns one tab wrapper into a RibbonTab, adds one RibbonGroup per panel reference through
        /// LoadGroup, appends the tab to m_ribbon and returns it. A null argument, or a
        /// ZwWpfElement whose info is not a ZwRibbonTabSource, gives null and adds nothing.
        /// m_ribbon must already exist, which Init ensures before any call.
        /// </summary>
        private RibbonTab LoadTab(IWPFElement wpf)
        {
            if (wpf == null && !(wpf is ZwWpfElement))
            {
                return null;
            }

            ZwWpfElement pElement = wpf as ZwWpfElement;

            ZwRibbonTabSource pElementSrc = pElement.m_WpfInfo as ZwRibbonTabSource;

            if (pElementSrc == null)
            {
                return null;
            }
            
            RibbonTab tab = new RibbonTab();

            // Links wrapper and control both ways. The wrapper holds the tab as its data and the
            // tab's Tag holds the wrapper, which is how handlers get from a control back to its
            // source.
            pElement.FrameworkElementData = tab;

            tab.Tag = pElement;

            tab.Header = pElementSrc.Text;

            
            //添加Panel
            foreach (ZwRibbonPanelSourceReference pPanelsrcRef in pElementSrc.pPanels)
            {
                ZwWpfElement pPanelsrc = new ZwWpfElement(pPanelsrcRef);

                LoadGroup(tab, pPanelsrc);
            }

            // Registered after its groups, so m_Elements lists a tab's panels ahead of the tab.
            m_Elements.Add(pElement);
            
            // The tab is appended even when none of its panels resolved, which gives an empty tab.
            m_ribbon.Items.Add(tab);


            // Every tab gets the one-item context menu from GetContextMenu, plus the shared
            // right-click handler that rebuilds or hides that menu.
            tab.ContextMenu = new ContextMenu();

            tab.ContextMenu.Items.Add(GetContextMenu());

            tab.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
            

            return tab;
        }
        /// <summary>
        /// Builds one RibbonGroup for a panel reference. It looks up the panel source by UID, adds
        /// the group to the tab, and walks Row1's elements and then every row of Row2 through
        /// AddSubElement. Finally it picks the group's large icon from the first item that has one.
        /// It returns without touching the tab when the argument is null, when its info is not a
        /// panel reference, or when no panel matches.
        /// </summary>
        private void LoadGroup(RibbonTab tab, IWPFElement wpf)
        {
            if (wpf == null && !(wpf is ZwWpfElement))
            {
                return;
            }

            ZwWpfElement pElement = wpf as ZwWpfElement;

            ZwRibbonPanelSourceReference groupSrc = pElement.m_WpfInfo as ZwRibbonPanelSourceReference;

            if (groupSrc == null)
            {
                return;
            }

            RibbonGroup group = new RibbonGroup();

            pElement.FrameworkElementData = group;

            group.Tag = pElement;

            // Must be set before any row element is loaded, because the split-button and
            // Load*Element paths record this value in m_cmdList for every control they make.
            m_group = group;

           
            // List.Find returns the first panel whose UID equals PanelId ignoring case, or null.
            // For example, PanelId "id_draw" matches a panel with UID "ID_Draw".
            ZwRibbonPanelSource pSrc = m_pFile.m_Panels.Find(new Predicate<ZwRibbonPanelSource>((s) => 
                {
                    return string.Compare(s.UID,groupSrc.PanelId,true) == 0;
                }
                ));

            // When the panel is missing, the group is never added to the tab or to m_Elements,
            // although its wrapper already points at it.
            if (pSrc == null)
            {
                return ;
            }

            group.Header = pSrc.Text;

            // Registered only once its panel source is known to exist.
            m_Elements.Add(pElement);

            tab.Items.Add(group);

            //通过广义元素加载tab需要显示的元素
            //RibbonRow
            if (pSrc.Row1 != null)
            {
                // Row1's elements attach straight to the group, so a command button here becomes a
                // RibbonButton in the group. A toggle button at this level is not created, because
                // toggles are built only when the parent is a StackPanel.
                foreach (ZwRibbonElement e in pSrc.Row1.SubElements)
                {
                    AddSubElement(group, e);
                }
            }
            //RibbonRowPanel
            if (pSrc.Row2 != null)
            {
                // Every row in Row2 feeds the same group. The rows themselves get no container
                // here; their sub-elements do, when they are RibbonRow or RibbonRowPanel elements
                // that AddSubElement turns into StackPanels.
                foreach (ZwRibbonRow ro in pSrc.Row2)
                {
                    foreach (ZwRibbonElement e in ro.SubElements)
                    {
                        AddSubElement(group, e);
                    }
                }
            }



            // Groups get the same one-item context menu and right-click handler as tabs and items.
            group.ContextMenu = new ContextMenu();

            group.ContextMenu.Items.Add(GetContextMenu());

            group.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);

            // Runs after all rows are loaded, because it searches the group's children depth
            // first. A group whose items carry no image gets a null large image.
            group.LargeImageSource = this.GetIconFromFirstItem(group);

            // Clearing it keeps controls created later, outside any group, from being mapped to
            // this one.
            m_group = null;
        }
        /// <summary>
        /// Depth-first search for a representative image. Containers are searched child by child
        /// and the first non-null result wins: RibbonGroup items, StackPanel and Grid children, and
        /// a split button that has no large image of its own. Leaf controls return their own image,
        /// and unlisted types return null, so a group whose first child is an unrecognised control
        /// moves on to the next child.
        /// </summary>
        private ImageSource GetIconFromFirstItem(FrameworkElement element)
        {
            ImageSource image = null;
            if (element is RibbonGroup)
            {
                foreach (FrameworkElement temp in ((element as RibbonGroup) as ItemsControl).Items)
                {
                    image = GetIconFromFirstItem(temp);
                    if (image != null)
                        break;
                }
            }
            else if (element is StackPanel)
            {
                foreach (FrameworkElement temp in ((element as StackPanel)).Children)
                {
                    image = GetIconFromFirstItem(temp);
                    if (image != null)
                        break;
                }
            }
            else if (element is RibbonSplitButton)
            {
                // A split button's own large image takes priority. Only without one are its menu
                // items searched, so a small-style split button yields the image of its first item
                // that has one.
                if ((element as RibbonSplitButton).LargeImageSource != null)
                    image = (element as RibbonSplitButton).LargeImageSource;
                else
                {
                    foreach (FrameworkElement temp in ((element as RibbonSplitButton) as ItemsControl).Items)
                    {
                        image = GetIconFromFirstItem(temp);
                        if (image != null)
                            break;
                    }
                }
            }
            else if (element is RibbonApplicationMenuItem)
            {
                // Menu items inside a split button expose ImageSource rather than a large image.
                image = (element as RibbonApplicationMenuItem).ImageSource;
            }
            else if (element is RibbonButton)
            {
                // A RibbonButton with no large image, such as a small-style button, falls back to
                // a 32 by 32 icon resource named by its command's small image. This way a group
                // made only of small buttons still gets a large icon.
                image = (element as RibbonButton).LargeImageSource;
                if (image == null)
                {
                    if ((element as RibbonButton).Tag is ZwWpfElement)
                    {
                        ZwWpfElement tag = (element as RibbonButton).Tag as ZwWpfElement;
                        if (tag != null && tag.GetCommand() != null)
                        {
                            ICommand pCmd = tag.GetCommand();
                            string sImgName = pCmd.GetCommandImage(EnumImageSize.small);
                            object pImagTemp = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource(sImgName, EnumResourceType.icon, new System.Drawing.Size(32, 32));

                            if (pImagTemp != null)
                            {
                                image = pImagTemp as System.Windows.Media.ImageSource;
                            }
                        }
                    }
                }
            }
            else if (element is Grid)
            {
                foreach (FrameworkElement temp in ((element as Grid)).Children)
                {
                    image = GetIconFromFirstItem(temp);
                    if (image != null)
                        break;
                }
            }
            else if (element is Image)
            {
                ImageSource pImageSource = (element as Image).Source;
                
                // Images whose source, as a string, contains the ZWRIBBON_16_ marker are returned
                // unchanged. Any other Image yields a result only when its source is 16 units high
                // and its Tag holds a resource name, which is reloaded as a 32 by 32 icon;
                // otherwise the result is null and the search continues.
                if (pImageSource == null || !pImageSource.ToString().Contains("ZWRIBBON_16_"))
                {
                    # region 解决图片多次加载报错问题 清除 图片 InVisual 体系关系？？？
                    if (pImageSource != null && pImageSource.Height == 16)
                    {
                        if ((element).Tag is string)
                        {
                            object pImagTemp = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource(((element).Tag as string), EnumResourceType.icon, new System.Drawing.Size(32, 32));
                            if (pImagTemp != null)
                            {
                                image = pImagTemp as System.Windows.Media.ImageSource;
                            }
                        }
                    }
                    # endregion
                }
                else
                {
                    image = (element as Image).Source;
                }
            }
            else if (element is RibbonToggleButton)
            {
                // Gives the toggle's large image, which stays null for small-style toggles.
                image = (element as RibbonToggleButton).LargeImageSource;
            }
            return image;
        }
         private void LoadContextTab(IWPFElement wpf)
        {
        }
        private void LoadFrameElement(RibbonGroup group, IWPFElement wpf)
        {
        }
        /// <summary>
        /// Converts one CUI element into WPF content under pParent, choosing by CtrName compared
        /// without case. Rows and row panels become StackPanels, and split buttons are built here.
        /// Command and toggle buttons go to the Load*Element overload for the parent's type,
        /// separators and custom controls are delegated to the message center, and any other
        /// CtrName is ignored.
        /// </summary>
        private void AddSubElement(FrameworkElement pParent, ZwRibbonElement element)
        {
            
            if (string.Compare(element.CtrName, "RibbonRow", true) == 0 || string.Compare(element.CtrName, "RibbonRowPanel", true) == 0)
            {
                // A row with a single child adds no panel: the child goes straight to the parent,
                // so a one-button row behaves exactly like the button alone.
                if (element.SubElements.Count == 1)
                {
                    AddSubElement(pParent, element.SubElements[0]);
                    return;
                }
                // With zero sub-elements this still creates an empty, centred panel.
                StackPanel panel = new StackPanel();
                panel.VerticalAlignment = System.Windows.VerticalAlignment.Center;
                // RibbonRowPanel stacks its children vertically, while RibbonRow lays them out
                // side by side.
                if (string.Compare(element.CtrName, "RibbonRowPanel", true) == 0)
                {
                    panel.Orientation = System.Windows.Controls.Orientation.Vertical;
                }
                else
                {
                    panel.Orientation = System.Windows.Controls.Orientation.Horizontal;
                }



                // Children are loaded into the panel before the panel is attached, and the child
                // count checked below reflects what was actually added.
                foreach (ZwRibbonElement e in element.SubElements)
                {
                    AddSubElement(panel, e);
                }
                // Attaching through the FrameworkElement overload also gives the panel its context
                // menu and right-click handler.
                AddSubElement(pParent, panel);
                // Centring is kept only when the panel ended up with at most one child. For
                // example, a vertical panel holding three small buttons is aligned to the top of
                // the group.
                if (panel.Children.Count > 1)
                {
                    panel.VerticalAlignment = System.Windows.VerticalAlignment.Top;
                }
                
            }
            else if (string.Compare(element.CtrName, "RibbonSplitButton", true) == 0)
            {
                
                // The UIDs ID_FieldUpdate, ID_Attdisp and ID_UCSIcon get the ZwRibbonSplitButton
                // subclass, which later receives the ButtonStyle string and an arrow-setup
                // message. Every other split button is a plain RibbonSplitButton.
                RibbonSplitButton splitButton1 = null;
                string attrValue = GetAttrsValue(element, "UID");
                if (string.Compare(attrValue, "ID_FieldUpdate", true) == 0 || 
                    string.Compare(attrValue, "ID_Attdisp", true) == 0 || 
                    string.Compare(attrValue, "ID_UCSIcon", true) == 0)
                {
                    splitButton1 = new ZwRibbonSplitButton();
                }
                else
                {
                    splitButton1 = new RibbonSplitButton();
                }
                splitButton1.VerticalAlignment = System.Windows.VerticalAlignment.Center;
                // Items are created before SetSplitButtonData runs, because that method takes the
                // face command, label and images from the first item.
                foreach (ZwRibbonElement e in element.SubElements)
                {
                    AddSubElement(splitButton1, e);
                }
                AddSubElement(pParent, splitButton1);

                // SetSplitButtonData reads this Tag for the split element's own Behavior, UID and
                // Text, and then replaces it with the first item's wrapper.
                ZwWpfElement wpfEle = new ZwWpfElement(element);

                splitButton1.Tag = wpfEle;

                string sButtonStyle = GetAttrsValue(element, "ButtonStyle");

                // The name is attempted only for UIDs starting with "ID". The catch swallows the
                // exception WPF raises when the UID is not a valid element name, which leaves the
                // button unnamed.
                if (!String.IsNullOrEmpty(attrValue) && attrValue.Substring(0, 2) == "ID")
                {
                    try
                    {
                        splitButton1.Name = attrValue;
                    }
                    catch { };
                }

                // An empty or unknown ButtonStyle maps to LargeWithText.
                EnumCmdButtonStyle eSplutBnType = GetBtnStyleByString(sButtonStyle);

                // Index 0 makes the first item the face of the split button.
                SetSplitButtonData(splitButton1, 0, eSplutBnType);

                //设置展开键样式

                if (string.Compare(GetAttrsValue((splitButton1.Tag as ZwWpfElement).m_WpfInfo as ZwRibbonElement, "UID"), "ID_Vports", true) == 0)
                {
                    // By now SetSplitButtonData may have swapped the Tag for the first item's
                    // wrapper. The ID_Vports test above therefore reads the UID of whichever
                    // element the Tag currently holds.
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_SET_MENUITEM, splitButton1, null);
                }

                // Only the subclass created above receives the style string and the arrow message,
                // which also passes the UID.
                if (splitButton1 is ZwRibbonSplitButton)
                {
                    (splitButton1 as ZwRibbonSplitButton).ButtonStyle = sButtonStyle;

                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_SET_SPLITBUTTON_ARROW, splitButton1, attrValue);
                }
                // Recorded against the group being built, or against null outside LoadGroup.
                m_cmdList.Add(splitButton1, m_group);
            }
            # region RibbonCommandButton
            else if (string.Compare(element.CtrName, "RibbonCommandButton", true) == 0)
            {
                // Command buttons whose parent is a Grid or any other type are not created.
                if (pParent is RibbonGroup)
                {
                    LoadCommandButtonElement(pParent as RibbonGroup, element);
                }
                else if (pParent is RibbonSplitButton)
                {
                    LoadCommandButtonElement(pParent as RibbonSplitButton, element);
                }
                else if (pParent is StackPanel)
                {
                    LoadCommandButtonElement(pParent as StackPanel, element);
                }
                
            }
            #endregion
            #region RibbonToggleButton
            else if (string.Compare(element.CtrName, "RibbonToggleButton", true) == 0)
            {
                // A toggle is created only when its parent is a StackPanel. A toggle that is alone
                // in a row directly under a group is flattened onto the group and so is dropped.
                if (pParent is StackPanel)
                {
                    LoadToggleButtonElement(pParent as StackPanel, element);
                }
            }
            #endregion
            #region RibbonSeparator
            else if (string.Compare(element.CtrName, "RibbonSeparator", true) == 0)
            {
                // Inside a split button a real RibbonSeparator is added as a menu item. Elsewhere
                // the parent is passed to the message center and nothing is added here.
                if (pParent is RibbonSplitButton)
                {
                    RibbonSeparator sep = new RibbonSeparator();

                    AddSubElement(pParent, sep);
                }
                else
                {
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_SET_RIBBONSEPARATOR, pParent, null);
                }
            }

            #endregion
            #region Controls
            else if (string.Compare(element.CtrName, "RibbonControl", true) == 0 || string.Compare(element.CtrName, "RibbonGalleryControl", true) == 0)
            {
               
                // Both the element and its intended parent are passed to the message center; this
                // method adds nothing for custom controls.
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_LOAD_RIBBON_RIBBONCONTOLERS,
                element, pParent);
            }
            # endregion
        }

        /// <summary>
        /// Attaches an already built control. ItemsControl parents receive it in Items, Panel
        /// parents in Children, and any other parent leaves it unattached. In every case the child
        /// gets a fresh one-item context menu and the right-click handler.
        /// </summary>
        private void AddSubElement(FrameworkElement pParent, FrameworkElement pChild)
        {
            if (pParent is ItemsControl)
            {
                (pParent as ItemsControl).Items.Add(pChild);
            }
            else if (pParent is Panel)
            {
                (pParent as Panel).Children.Add(pChild);
            }

            pChild.ContextMenu = new ContextMenu();
            pChild.ContextMenu.Items.Add(GetContextMenu());

            pChild.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
        }

        /// <summary>
        /// 命令元素
        /// </summary>
        /// <param name="sMenuMacroID"></param>
        /// <returns></returns>
        public ICommand GetElementCommand(string sMenuMacroID)
        {
            // Searches the macro groups in file order for the first macro whose UID equals the
            // argument, ignoring case, and wraps it in a new ZwCommand. It returns null when the
            // file or its menu group is missing or nothing matches. Each call builds a fresh
            // command object.
            ICommand pCommand = null;

            //获取Uid

            if (m_pFile == null || m_pFile.m_MenuGroup == null)
            {
                return pCommand;
            }

            //根据UID获取相关信息

            foreach (ZwMacroGroup MacroGroup in m_pFile.m_MenuGroup.MacroGroup)
            {
                List<ZwMenuMacro> lst = MacroGroup.Macros;
                // Find stops at the first match within a group, and the break below stops at the
                // first group that has one.
                ZwMenuMacro macro = lst.Find(new Predicate<ZwMenuMacro>((s) => { return string.Compare(sMenuMacroID, s.UID, true) == 0; }));
                if (macro != null)
                {
                    pCommand = new ZwCommand();
                    pCommand.SetCommandName(macro.Macro.Name.sText);
                    pCommand.SetCommandText(macro.Macro.Command);
                    pCommand.SetCommandImage(macro.Macro.sLargeImage, EnumImageSize.large);
                    pCommand.SetCommandImage(macro.Macro.sSmallImage, EnumImageSize.small);
                    pCommand.SetHelpString(macro.Macro.HelpString.sText);
                    // The ID is the string passed in, not the macro's UID. For example, "id_line"
                    // matching UID "ID_Line" keeps "id_line"; the extended tooltip lookup later
                    // upper-cases it.
                    pCommand.SetCommandID(sMenuMacroID);
                    break;
                }
            }

            return pCommand;
        }
        /// <summary>
        /// Maps a ButtonStyle attribute to the enum, ignoring case. Null, empty or unknown text
        /// gives LargeWithText: "smallwithtext" gives SmallWithText and "Medium" gives
        /// LargeWithText.
        /// </summary>
        private EnumCmdButtonStyle GetBtnStyleByString(string sType)
        {
            EnumCmdButtonStyle eStyle = EnumCmdButtonStyle.LargeWithText;
            if (string.Compare(sType, "SmallWithoutText", true) == 0)
            {
                eStyle = EnumCmdButtonStyle.SmallWithoutText;
            }
            else if (string.Compare(sType, "SmallWithText", true) == 0)
            {
                eStyle = EnumCmdButtonStyle.SmallWithText;
            }
            else if (string.Compare(sType, "LargeWithoutText", true) == 0)
            {
                eStyle = EnumCmdButtonStyle.LargeWithoutText;
            }
            else if (string.Compare(sType, "LargeWithText", true) == 0)
            {
                eStyle = EnumCmdButtonStyle.LargeWithText;
            }

            return eStyle;
        }
        /// <summary>
        /// Reads one attribute from the element's attribute dictionary as text. A missing key gives
        /// an empty string rather than null, and a present value is converted with ToString.
        /// </summary>
        private string GetAttrsValue(ZwRibbonElement element, string sAttrName)
        {
            string sButtonStyle = string.Empty;
            if (((Dictionary<string, object>)element.Attrs).Keys.Contains(sAttrName))
            {
                sButtonStyle = ((Dictionary<string, object>)element.Attrs)[sAttrName].ToString();
            }
            return sButtonStyle;
        }
        /// <summary>
        /// Looks for "&lt;temp folder&gt;&lt;MenuFileName&gt;\&lt;name&gt;.ico"; Path.GetTempPath
        /// already ends with a separator. It returns the first icon frame whose width and height
        /// equal the requested size, compared in WPF units, which equal pixels for 96-dpi frames. A
        /// missing file, no matching frame or any decoding error gives null. For example, a 32 by
        /// 32 request against an icon with only 16 and 48 frames returns null, and the caller then
        /// tries the .bmp.
        /// </summary>
        private ImageSource GetImageFromFile2(string sName, System.Drawing.Size size)
        {

            ImageSource pImage = null;
            //中间变量 

            string sTempName = sName + ".ico";

            if (m_pFile == null)
            {
                return pImage;
            }

            string tempPath = Path.GetTempPath() + m_pFile.MenuFileName + @"\" + sTempName;

            if (File.Exists(tempPath))
            {
                try
                {
                    System.Windows.Media.Imaging.IconBitmapDecoder aa = new IconBitmapDecoder(new Uri(tempPath, UriKind.Absolute), System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.Default);
                    if (aa.Frames != null && aa.Frames.Count > 0)
                    {
                        foreach (var frameTemp in aa.Frames)
                        {
                            if (frameTemp.Width == size.Width && frameTemp.Height == size.Height)
                            {
                                pImage = frameTemp;
                                break;
                            }
                        }
                    }
                }
                catch (System.Exception)
                {
                }
            }

            return pImage;
        }
        /// <summary>
        /// Last fallback after the resource centre and the .ico lookup. It loads "&lt;name&gt;.bmp"
        /// from the same temp folder at whatever size the file has. It has no exception handling,
        /// and it returns null when the file or the CUI file is absent.
        /// </summary>
        private ImageSource GetImageFromFile(string sName)
        {
            BitmapImage pImage = null;
            
            //中间变量 

            string sTempName = sName + ".bmp";

            if (m_pFile == null)
            {
                return pImage;
            }

            string tempPath = Path.GetTempPath() + m_pFile.MenuFileName + @"\" + sTempName;

            if (File.Exists(tempPath))
            {
                pImage = new BitmapImage(new Uri(tempPath, UriKind.Absolute));

            }
            

            return pImage;
        }

        /// <summary>
        /// Loads a tooltip footer image from the ExtendToolTips\Images folder next to the running
        /// assembly. The name is used as given, extension included, and a missing file gives null.
        /// </summary>
        private ImageSource GetImageFromFile2(string sName)
        {
            BitmapImage pImage = null;

            //中间变量 

            string sTempName = sName;

            string sPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
            // Keeps everything before the last backslash, which is the assembly's directory.
            sPath = sPath.Substring(0, sPath.LastIndexOf(@"\"));
            string tempPath = sPath + "\\ExtendToolTips\\Images\\" + sTempName;

            if (File.Exists(tempPath))
            {
                pImage = new BitmapImage(new Uri(tempPath, UriKind.Absolute));
            }


            return pImage;
        }
        /// <summary>
        /// Builds a RibbonButton for a command element inside a RibbonGroup. The button is added to
        /// the group, to m_cmdList and to its context menu before the macro ID is checked. An
        /// element without a MenuMacroID, or with an unknown macro, therefore still leaves a bare
        /// button with no click or right-click handler. Otherwise the command goes into the Tag
        /// wrapper, label and image follow ButtonStyle, and tooltips come from the Text attribute,
        /// the command's help and the extended tooltip table.
        /// </summary>
        private void LoadCommandButtonElement(RibbonGroup group, ZwRibbonElement element)
        {

            ZwWpfElement wpfEle = new ZwWpfElement(element);

            RibbonButton button = new RibbonButton();
            
            group.Items.Add(button);

            m_cmdList.Add(button, m_group);

            button.ContextMenu = new System.Windows.Controls.ContextMenu();

            button.ContextMenu.Items.Add(GetContextMenu());

            button.Tag = wpfEle;

            string sImgType = GetAttrsValue(element, "ButtonStyle");

            string sMacroid = GetAttrsValue(element, "MenuMacroID");

            if (sMacroid==null ||string.Empty == sMacroid)
            {
                return;
            }

            // Only IDs beginning with the exact capitals "ID" become the element name; this
            // comparison is case-sensitive, unlike most comparisons in this class.
            if (sMacroid.Substring(0, 2) == "ID")
            {
                button.Name = sMacroid;
            }

            // A macro ID unknown to the file leaves the button with no command, tooltip or click
            // handler.
            ICommand pCmd = GetElementCommand(sMacroid);
            if (pCmd == null)
            {
                return;
            }
            // Window-switch and main-menu commands, matched as upper-cased substrings of the ID,
            // receive the button itself as their parameter.
            if (sMacroid.ToUpper().Contains("WINSWITCH") || sMacroid.ToUpper().Contains("SHOWMAINMENU"))
            {
                pCmd.SetCommandParameter(button);
            }

            // Stored in the wrapper that serves as the button's Tag, which is what rBtn_Click
            // reads.
            wpfEle.SetCommand(pCmd);

            string sIconName = "";
            // Without a ButtonStyle this overload sets no label or image. The StackPanel and
            // toggle overloads default to a large labelled button instead.
            if (sImgType != null && string.Empty != sImgType)
            {
                //根据配置文件进行设置ButtonStyle类型
                EnumCmdButtonStyle eStyle = GetBtnStyleByString(sImgType);

                switch (eStyle)
                {
                    //Large
                    case EnumCmdButtonStyle.LargeWithText:
                        button.Label = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        // Every style looks up its image in the same order. First the resource
                        // centre at the style's size (32 for large, 16 for small), then a matching
                        // frame from a temp .ico, then a temp .bmp of any size. The WithoutText
                        // styles skip the label.
                        button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;

                        if (button.LargeImageSource == null)
                        {
                            button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (button.LargeImageSource == null)
                                button.LargeImageSource = GetImageFromFile(sIconName);
                        }
                        break;
                    case EnumCmdButtonStyle.LargeWithoutText:
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;
                        if (button.LargeImageSource == null)
                        {
                            button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (button.LargeImageSource == null)
                                button.LargeImageSource = GetImageFromFile(sIconName);
                        }
                        break;

                    //Small
                    case EnumCmdButtonStyle.SmallWithText:
                        button.Label = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                        button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;
                        if (button.SmallImageSource == null)
                        {
                            button.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                            if (button.SmallImageSource == null)
                                button.SmallImageSource = GetImageFromFile(sIconName);

                        }
                        break;
                    case EnumCmdButtonStyle.SmallWithoutText:
                        sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                        button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;
                        if (button.SmallImageSource == null)
                        {
                            button.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                            if (button.SmallImageSource == null)
                                button.SmallImageSource = GetImageFromFile(sIconName);
                        }
                        break;


                }
            }

            // The tooltip title uses the Text attribute even for styles that show no label.
            button.ToolTipTitle = GetAttrsValue(element, "Text");
            button.ToolTipDescription = pCmd.GetHelpString();
            button.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2).ToString();

            // A left click runs the command; the right-click handler keeps the context menu
            // current.
            button.Click += new System.Windows.RoutedEventHandler(rBtn_Click);

            button.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);


            //加载扩展帮助文档
            if (!string.IsNullOrEmpty(sMacroid))
            {

                // Extended tooltips are keyed by the upper-cased macro ID, so "id_Line" looks up
                // "ID_LINE". On a hit the footer description is always set. The footer image is
                // set only when the condition holds, which reduces to not started through OLE or
                // running on Windows 8.
                if (ZwWpfHelp.m_ExtendTooltips != null)
                {
                    if (ZwWpfHelp.m_ExtendTooltips.Keys.Contains(sMacroid.ToUpper()))
                    {
                        button.ToolTipFooterDescription = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sText, EnumResourceType.string2).ToString();

                        if (!ZwNetBase.IsStartedByOLE() || (ZwNetBase.IsStartedByOLE() && ZwNetBase.IsWindows8))
                        {
                            if (!string.IsNullOrEmpty(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource))
                            {
                                button.ToolTipFooterImageSource = GetImageFromFile2(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Builds a menu item for a command element inside a split button. Unlike the group
        /// version, every non-empty ButtonStyle gives the item a header and a 32 by 32 image, and
        /// its single context menu item is collapsed. Its click goes to rBtn_Click2, which makes
        /// the item the split button's face before running its command.
        /// </summary>
        private void LoadCommandButtonElement(RibbonSplitButton group, ZwRibbonElement element)
        {
            ZwWpfElement wpfEle = new ZwWpfElement(element);

            RibbonApplicationMenuItem btnMenu = new RibbonApplicationMenuItem();

            group.Items.Add(btnMenu);

            // Under a quick access split button m_group is null, so the entry maps to null.
            m_cmdList.Add(btnMenu, m_group);

            btnMenu.ContextMenu = new System.Windows.Controls.ContextMenu();

            btnMenu.ContextMenu.Items.Add(GetContextMenu());

            (btnMenu.ContextMenu.Items[0] as RibbonMenuItem).Visibility = System.Windows.Visibility.Collapsed;

            btnMenu.Tag = wpfEle;

            string sImgType = GetAttrsValue(element, "ButtonStyle");

            string sMacroid = GetAttrsValue(element, "MenuMacroID");

            if (sMacroid == null || string.Empty == sMacroid)
            {
                return;
            }

            if (sMacroid.Substring(0, 2) == "ID")
            {
                btnMenu.Name = sMacroid;
            }
            ICommand pCmd = GetElementCommand(sMacroid);
            if (pCmd == null)
            {
                return;
            }
            if (sMacroid.ToUpper().Contains("WINSWITCH")||sMacroid.ToUpper().Contains("SHOWMAINMENU"))
            {
                pCmd.SetCommandParameter(btnMenu);
            }
            wpfEle.SetCommand(pCmd);
            string sIconName = "";
            // Any non-empty style, recognised or not, gets the same header and image here, because
            // GetBtnStyleByString returns only the four listed values. An empty style leaves both
            // unset.
            if (sImgType != null && string.Empty != sImgType)
            {
                //根据配置获取ImageType
                EnumCmdButtonStyle eStyle = GetBtnStyleByString(sImgType);

                switch (eStyle)
                {
                    case EnumCmdButtonStyle.SmallWithText:
                    case EnumCmdButtonStyle.SmallWithoutText:
                    case EnumCmdButtonStyle.LargeWithText:
                    case EnumCmdButtonStyle.LargeWithoutText:
                        btnMenu.Header = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        btnMenu.ImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;
                        if (btnMenu.ImageSource == null)
                        {
                            btnMenu.ImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (btnMenu.ImageSource == null)
                                btnMenu.ImageSource = GetImageFromFile(sIconName);
                        }
                        break;
                }
            }

            btnMenu.ToolTipTitle = GetAttrsValue(element, "Text");
            btnMenu.ToolTipDescription = pCmd.GetHelpString();
            btnMenu.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2).ToString();
            // The first item also sets the initial face through SetSplitButtonData; clicks on any
            // item later replace that face.
            btnMenu.Click += new System.Windows.RoutedEventHandler(rBtn_Click2);

            btnMenu.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);


            //加载扩展帮助文档
            if (!string.IsNullOrEmpty(sMacroid))
            {

                if (ZwWpfHelp.m_ExtendTooltips != null)
                {
                    if (ZwWpfHelp.m_ExtendTooltips.Keys.Contains(sMacroid.ToUpper()))
                    {
                        btnMenu.ToolTipFooterDescription = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sText, EnumResourceType.string2).ToString();

                        if (!ZwNetBase.IsStartedByOLE() || (ZwNetBase.IsStartedByOLE() && ZwNetBase.IsWindows8))
                        {
                            if (!string.IsNullOrEmpty(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource))
                            {
                                btnMenu.ToolTipFooterImageSource = GetImageFromFile2(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource);
                            }
                        }
                    }
                }
            }

        }
        /// <summary>
        /// StackPanel version of the command button loader, used for buttons inside rows. It
        /// matches the group version with two differences. An empty ButtonStyle defaults to a
        /// labelled button with a large resource image and no file fallbacks. UIDs ID_VportClip and
        /// ID_VportsJoi get an extra MSG_SET_MENUITEM message once the handlers are attached.
        /// </summary>
        private void LoadCommandButtonElement(StackPanel group, ZwRibbonElement element)
        {
            ZwWpfElement wpfEle = new ZwWpfElement(element);

            RibbonButton button = new RibbonButton();

            group.Children.Add(button);

            m_cmdList.Add(button, m_group);

            button.ContextMenu = new System.Windows.Controls.ContextMenu();

            button.ContextMenu.Items.Add(GetContextMenu());

            button.Tag = wpfEle;

            string sImgType = GetAttrsValue(element, "ButtonStyle");

            string sMacroid = GetAttrsValue(element, "MenuMacroID");

            if (sMacroid == null || string.Empty == sMacroid)
            {
                return;
            }

            if (sMacroid.Substring(0, 2) == "ID")
            {
                button.Name = sMacroid;
            }

            ICommand pCmd = GetElementCommand(sMacroid);
            if (pCmd == null)
            {
                return;
            }
            if (sMacroid.ToUpper().Contains("WINSWITCH") || sMacroid.ToUpper().Contains("SHOWMAINMENU"))
            {
                pCmd.SetCommandParameter(button);
            }
            wpfEle.SetCommand(pCmd);

            button.Tag = wpfEle;
            string sIconName = "";
            if (sImgType != null && string.Empty != sImgType)
            {
                //根据配置文件进行设置ButtonStyle类型
                EnumCmdButtonStyle eStyle = GetBtnStyleByString(sImgType);

                switch (eStyle)
                {
                    //Large
                    case EnumCmdButtonStyle.LargeWithText:
                        button.Label = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;

                        if (button.LargeImageSource == null)
                        {
                            button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (button.LargeImageSource == null)
                                button.LargeImageSource = GetImageFromFile(sIconName);
                        }
                        break;
                    case EnumCmdButtonStyle.LargeWithoutText:
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;
                        if (button.LargeImageSource == null)
                        {
                            button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (button.LargeImageSource == null)
                                button.LargeImageSource = GetImageFromFile(sIconName);
                        }
                        break;

                    //Small
                    case EnumCmdButtonStyle.SmallWithText:
                        button.Label = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                        button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;
                        if (button.SmallImageSource == null)
                        {
                            button.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                            if (button.SmallImageSource == null)
                                button.SmallImageSource = GetImageFromFile(sIconName);
                        }
                        break;
                    case EnumCmdButtonStyle.SmallWithoutText:
                        sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                        button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;
                        if (button.SmallImageSource == null)
                        {
                            button.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                            if (button.SmallImageSource == null)
                                button.SmallImageSource = GetImageFromFile(sIconName);
                        }
                        break;


                }
            }
            else
            {
                //默认设置按钮为Large
                button.Label = GetAttrsValue(element, "Text");
                // The default path looks only in the resource centre, so a missing resource leaves
                // the button without an image.
                sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;
            }

            button.ToolTipTitle = GetAttrsValue(element, "Text");
            button.ToolTipDescription = pCmd.GetHelpString();
            button.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2).ToString();

            button.Click += new System.Windows.RoutedEventHandler(rBtn_Click);
            button.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);

            //替换临时解决方案
            string sUID = GetAttrsValue(element, "UID");
            // The UID is read separately from MenuMacroID, and the message receives the finished
            // button.
            if (string.Compare(sUID, "ID_VportClip", true) == 0 || string.Compare(sUID, "ID_VportsJoi", true) == 0)
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_SET_MENUITEM, button, null);
            }
            //加载扩展帮助文档
            if (!string.IsNullOrEmpty(sMacroid))
            {

                if (ZwWpfHelp.m_ExtendTooltips != null)
                {
                    if (ZwWpfHelp.m_ExtendTooltips.Keys.Contains(sMacroid.ToUpper()))
                    {
                        button.ToolTipFooterDescription = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sText, EnumResourceType.string2).ToString();

                        if (!ZwNetBase.IsStartedByOLE() || (ZwNetBase.IsStartedByOLE() && ZwNetBase.IsWindows8))
                        {
                            if (!string.IsNullOrEmpty(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource))
                            {
                                button.ToolTipFooterImageSource = GetImageFromFile2(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Builds a RibbonToggleButton inside a row panel, following the same steps as the
        /// StackPanel command loader. Its default style path does use the .ico and .bmp fallbacks.
        /// Every toggle that received a command is then sent MSG_SET_TOGGLEBUTTON, after its click
        /// and right-click handlers are attached.
        /// </summary>
        private void LoadToggleButtonElement(StackPanel group, ZwRibbonElement element)
        {
            ZwWpfElement wpfEle = new ZwWpfElement(element);

            RibbonToggleButton button = new RibbonToggleButton();

            group.Children.Add(button);

            m_cmdList.Add(button, m_group);

            button.ContextMenu = new System.Windows.Controls.ContextMenu();

            button.ContextMenu.Items.Add(GetContextMenu());

            button.Tag = wpfEle;

            string sImgType = GetAttrsValue(element, "ButtonStyle");

            string sMacroid = GetAttrsValue(element, "MenuMacroID");

            if (sMacroid == null || string.Empty == sMacroid)
            {
                return;
            }

            if (sMacroid.Substring(0, 2) == "ID")
            {
                button.Name = sMacroid;
            }

            ICommand pCmd = GetElementCommand(sMacroid);
            if (pCmd == null)
            {
                return;
            }
            if (sMacroid.ToUpper().Contains("WINSWITCH") || sMacroid.ToUpper().Contains("SHOWMAINMENU"))
            {
                pCmd.SetCommandParameter(button);
            }
            wpfEle.SetCommand(pCmd);

            button.Tag = wpfEle;
            string sIconName = "";
            if (sImgType != null && string.Empty != sImgType)
            {
                //根据配置文件进行设置ButtonStyle类型
                EnumCmdButtonStyle eStyle = GetBtnStyleByString(sImgType);

                switch (eStyle)
                {
                    //Large
                    case EnumCmdButtonStyle.LargeWithText:
                        button.Label = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;

                        if (button.LargeImageSource == null)
                        {
                            button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (button.LargeImageSource == null)
                                button.LargeImageSource = GetImageFromFile(sIconName);
                        }
                        break;
                    case EnumCmdButtonStyle.LargeWithoutText:
                        sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                        button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;
                        if (button.LargeImageSource == null)
                        {
                            button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                            if (button.LargeImageSource == null)
                                button.LargeImageSource = GetImageFromFile(sIconName);
                        }
                        break;

                    //Small
                    case EnumCmdButtonStyle.SmallWithText:
                        button.Label = GetAttrsValue(element, "Text");
                        sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                        button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;
                        if (button.SmallImageSource == null)
                        {
                            button.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                            if (button.SmallImageSource == null)
                                button.SmallImageSource = GetImageFromFile(sIconName);

                        }
                        break;
                    case EnumCmdButtonStyle.SmallWithoutText:
                        sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                        button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;
                        if (button.SmallImageSource == null)
                        {
                            button.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                            if (button.SmallImageSource == null)
                                button.SmallImageSource = GetImageFromFile(sIconName);
                        }
                        break;


                }
            }
            else
            {
                //默认设置按钮为Large
                button.Label = GetAttrsValue(element, "Text");
                sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                button.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(32, 32)) as ImageSource;
                if (button.LargeImageSource == null)
                {
                    button.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                    if (button.LargeImageSource == null)
                        button.LargeImageSource = GetImageFromFile(sIconName);
                }
            }

            button.ToolTipTitle = GetAttrsValue(element, "Text");
            button.ToolTipDescription = pCmd.GetHelpString();
            button.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2).ToString();

            // A click runs the command the same way as for a plain button; the toggle state is not
            // set by this class.
            button.Click += new System.Windows.RoutedEventHandler(rBtn_Click);

            button.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
            //替换临时解决方案
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_SET_TOGGLEBUTTON, button, null);

            //加载扩展帮助文档
            if (!string.IsNullOrEmpty(sMacroid))
            {

                if (ZwWpfHelp.m_ExtendTooltips != null)
                {
                    if (ZwWpfHelp.m_ExtendTooltips.Keys.Contains(sMacroid.ToUpper()))
                    {
                        button.ToolTipFooterDescription = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sText, EnumResourceType.string2).ToString();

                        if (!ZwNetBase.IsStartedByOLE() || (ZwNetBase.IsStartedByOLE() && ZwNetBase.IsWindows8))
                        {
                            if (!string.IsNullOrEmpty(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource))
                            {
                                button.ToolTipFooterImageSource = GetImageFromFile2(ZwWpfHelp.m_ExtendTooltips[(sMacroid.ToUpper())].sImageSource);
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Makes the split button's face act as its first item: it stores Behavior, chooses the
        /// label, loads that item's command image at the size of eType, swaps the Tag to the item's
        /// wrapper and fills the tooltips. nIndex appears only in the guard, and the one caller
        /// passes 0. It returns with nothing set when there are no items, the index is out of
        /// range, the item has no Tag, or the item has no command. For example, a split whose first
        /// element is a RibbonSeparator, which has no Tag, keeps a bare face.
        /// </summary>
        private void SetSplitButtonData(RibbonSplitButton spBtn, int nIndex, EnumCmdButtonStyle eType)
        {
            if (spBtn == null || spBtn.Items.Count == 0 || nIndex < 0 || nIndex > (spBtn.Items.Count - 1)
                || (spBtn.Items[nIndex] as FrameworkElement).Tag == null)
            {
                return;
            }

            ZwWpfElement wpfEle = (spBtn.Items[0] as FrameworkElement).Tag as ZwWpfElement;

            ICommand pCmd = wpfEle.GetCommand();

            if (pCmd == null)
            {
                return;
            }
            // Behavior and UID must be read from the split's own element before the Tag swap
            // below, because after it the Tag no longer points at that element.
            string sBehavior = GetAttrsValue((spBtn.Tag as ZwWpfElement).m_WpfInfo as ZwRibbonElement, "Behavior");
            spBtn.SetValue(BehaviorProperty, sBehavior);
            string sMacroid = GetAttrsValue((spBtn.Tag as ZwWpfElement).m_WpfInfo as ZwRibbonElement, "UID");

            //设置Label
            string sLabel = "";
            // The split's own Text is kept as the label when Behavior is SplitFollowStaticText or
            // the UID is Id_PlineArray or Id_EditAttr, ignoring case. Otherwise the first item's
            // Text is used, so a split with items Line and Polyline and no special behaviour shows
            // "Line".
            if (string.Compare(sBehavior, "SplitFollowStaticText", true) == 0 || (!string.IsNullOrEmpty(sMacroid) && string.Compare(sMacroid, "Id_PlineArray", true) == 0 || !string.IsNullOrEmpty(sMacroid) && string.Compare(sMacroid, "Id_EditAttr", true) == 0))
            {
                sLabel = GetAttrsValue((spBtn.Tag as ZwWpfElement).m_WpfInfo as ZwRibbonElement, "Text");
            }
            else
            {
                sLabel = GetAttrsValue(wpfEle.m_WpfInfo as ZwRibbonElement, "Text");
            }


            // From here on the split button's Tag is the first item's wrapper, so clicking the
            // face runs the same command as that item.
            spBtn.Tag = wpfEle;
            string sIconName = "";
            switch (eType)
            {
                //Large
                case EnumCmdButtonStyle.LargeWithText:
                    sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                    // The face looks up its resource as an icon, whereas the other loaders ask for
                    // an image; the .ico then .bmp fallbacks are the same. Only the WithText
                    // styles receive a label.
                    spBtn.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.icon, new System.Drawing.Size(32, 32)) as ImageSource;

                    if (spBtn.LargeImageSource == null)
                    {
                        spBtn.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                        if (spBtn.LargeImageSource == null)
                            spBtn.LargeImageSource = GetImageFromFile(sIconName);
                    }

                    spBtn.Label = sLabel;
                    break;
                case EnumCmdButtonStyle.LargeWithoutText:
                    sIconName = pCmd.GetCommandImage(EnumImageSize.large);
                    spBtn.LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.icon, new System.Drawing.Size(32, 32)) as ImageSource;
                    if (spBtn.LargeImageSource == null)
                    {
                        spBtn.LargeImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(32, 32));
                        if (spBtn.LargeImageSource == null)
                            spBtn.LargeImageSource = GetImageFromFile(sIconName);
                    }
                    break;
                //Small
                case EnumCmdButtonStyle.SmallWithText:
                    sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                    spBtn.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.icon, new System.Drawing.Size(16, 16)) as ImageSource;
                    if (spBtn.SmallImageSource == null)
                    {
                        spBtn.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                        if (spBtn.SmallImageSource == null)
                            spBtn.SmallImageSource = GetImageFromFile(sIconName);

                    }
                    spBtn.Label = sLabel;
                    break;
                case EnumCmdButtonStyle.SmallWithoutText:
                    sIconName = pCmd.GetCommandImage(EnumImageSize.small);
                    spBtn.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.icon, new System.Drawing.Size(16, 16)) as ImageSource;
                    if (spBtn.SmallImageSource == null)
                    {
                        spBtn.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                        if (spBtn.SmallImageSource == null)
                            spBtn.SmallImageSource = GetImageFromFile(sIconName);
                    }
                    break;

            }

            //设置提示信息
            spBtn.ToolTipTitle = GetAttrsValue(wpfEle.m_WpfInfo as ZwRibbonElement, "Text");
            spBtn.ToolTipDescription = pCmd.GetHelpString();
            spBtn.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2).ToString();

            // Clicks on the face go through rBtn_Click, while clicks on an item go through
            // rBtn_Click2.
            spBtn.Click += new System.Windows.RoutedEventHandler(rBtn_Click);


            //加载扩展帮助文档

            string sCmdId= pCmd.GetCommandID();
            // Extended tooltips for the face are keyed by the first item's command ID,
            // upper-cased, not by the split button's own UID.
            if (!string.IsNullOrEmpty(sCmdId))
            {

                if (ZwWpfHelp.m_ExtendTooltips != null)
                {
                    if (ZwWpfHelp.m_ExtendTooltips.Keys.Contains((sCmdId.ToUpper())))
                    {
                        spBtn.ToolTipFooterDescription = ZwWpfHelp.m_ResCenter.GetResource(ZwWpfHelp.m_ExtendTooltips[(sCmdId.ToUpper())].sText, EnumResourceType.string2).ToString();
                        
                        if (!ZwNetBase.IsStartedByOLE() || (ZwNetBase.IsStartedByOLE() && ZwNetBase.IsWindows8))
                        {
                            if (!string.IsNullOrEmpty(ZwWpfHelp.m_ExtendTooltips[(sCmdId.ToUpper())].sImageSource))
                            {
                                spBtn.ToolTipFooterImageSource = GetImageFromFile2(ZwWpfHelp.m_ExtendTooltips[(sCmdId.ToUpper())].sImageSource);
                            }
                        }
                    }
                }
            }


        }


        private void SetExtendToolTip(FrameworkElement element, string sUID)
        {
        }

        /// <summary>
        /// Creates the single context menu item that every element gets: a RibbonMenuItem whose
        /// command is the shared m_cmdContext and whose parameter is the item itself, so the
        /// command receives the item it was invoked from. Each call resets the shared command's
        /// text, its fixed ID 61602 and its name from resource ID_RB2204.
        /// </summary>
        private RibbonMenuItem GetContextMenu()
        {
            RibbonMenuItem Item = new RibbonMenuItem();
            Item.CommandParameter = Item;
            m_cmdContext.CommandText = "";
            m_cmdContext.CommandID = 61602;
            Item.Command = m_cmdContext;
            // The check mark is a snapshot taken now; Element_MouseRightButtonDown refreshes it
            // from the shared command on later right-clicks.
            Item.IsChecked = m_cmdContext.IsChecked;
            m_cmdContext.CommandName = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2204", EnumResourceType.string2).ToString();
            //设置上下文菜单
            Item.Header = m_cmdContext.CommandName;
            return Item;
        }
        /// <summary>
        /// Keeps every element's context menu at one item bound to the shared command before WPF
        /// opens it. A missing menu, or one with more than one item, is replaced by a fresh
        /// one-item menu. An empty menu is replaced and the method returns at once, and a one-item
        /// menu only has its check mark refreshed. The menu is then shown only while
        /// ZwWpfHelp.m_RibbonHasDoc is true.
        /// </summary>
        public void Element_MouseRightButtonDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // When an inner element has already handled this right-click, its ancestors, which
            // carry the same handler, leave their own menus alone.
            if (e.Handled)
            {
                return;
            }
            if ((sender as FrameworkElement).ContextMenu != null)
            {
                // For example, a menu that has gained a second item is dropped and rebuilt with
                // just the shared item.
                if ((sender as FrameworkElement).ContextMenu.Items.Count > 1)
                {
                    (sender as FrameworkElement).ContextMenu = null;
                    (sender as FrameworkElement).ContextMenu = new ContextMenu();
                    RibbonMenuItem menuItem =new RibbonMenuItem();
                           menuItem.CommandParameter = menuItem;
                    m_cmdContext.CommandText = "";
                    m_cmdContext.CommandID = 61602;
                    menuItem.Command = m_cmdContext;
                    menuItem.IsChecked = m_cmdContext.IsChecked;
                    m_cmdContext.CommandName = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2204", EnumResourceType.string2).ToString();
                    //设置上下文菜单
                    menuItem.Header = m_cmdContext.CommandName;
                    (sender as FrameworkElement).ContextMenu.Items.Add(menuItem);
                }
                else
                {
                    if ((sender as FrameworkElement).ContextMenu.Items.Count == 0)
                    {
                        (sender as FrameworkElement).ContextMenu = new ContextMenu();
                        var menuItem = new RibbonMenuItem();
                        menuItem.CommandParameter = menuItem;
                        m_cmdContext.CommandText = "";
                        m_cmdContext.CommandID = 61602;
                        menuItem.Command = m_cmdContext;
                        menuItem.IsChecked = m_cmdContext.IsChecked;
                        m_cmdContext.CommandName = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2204", EnumResourceType.string2).ToString();
                        //设置上下文菜单
                        menuItem.Header = m_cmdContext.CommandName;
                        (sender as FrameworkElement).ContextMenu.Items.Add(menuItem);
                        // This path returns before the visibility step below, so a menu rebuilt
                        // from an empty one keeps its default visibility.
                        e.Handled = true;
                        return;
                       
                    }
                    else
                    {
                        // The first item is refreshed only when it is a RibbonMenuItem; other item
                        // types are left as they are.
                        RibbonMenuItem menuItem = (sender as FrameworkElement).ContextMenu.Items[0] as RibbonMenuItem;

                        if (menuItem != null)
                        {
                            menuItem.IsChecked = m_cmdContext.IsChecked;
                        }
                    }
                }
            }
            else
            {
                (sender as FrameworkElement).ContextMenu = new ContextMenu();
                // Elements created without a menu get one here on first right-click, such as quick
                // access toolbar buttons, the toolbar itself and the application menu.
                RibbonMenuItem  menuItem2 = new RibbonMenuItem();
                menuItem2.CommandParameter = menuItem2;
                m_cmdContext.CommandText = "";
                m_cmdContext.CommandID = 61602;
                menuItem2.Command = m_cmdContext;
                menuItem2.IsChecked = m_cmdContext.IsChecked;
                m_cmdContext.CommandName = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2204", EnumResourceType.string2).ToString();
                //设置上下文菜单
                menuItem2.Header = m_cmdContext.CommandName;
                (sender as FrameworkElement).ContextMenu.Items.Add(menuItem2);
            }

            // Without an open document the menu is collapsed rather than removed, so it is reused
            // on the next right-click.
            if (ZwWpfHelp.m_RibbonHasDoc)
            {
                (sender as FrameworkElement).ContextMenu.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                (sender as FrameworkElement).ContextMenu.Visibility = System.Windows.Visibility.Collapsed;
            }
            
           
            // Marked handled so that ancestors' handlers that ignore handled events do not process
            // the same click.
            e.Handled = true;
        }
       

        #endregion

        #region 加载UI

        

        /// <summary>
        /// Rebuilds the ribbon from the CUI file. Without a file it returns false. Otherwise it
        /// clears m_cmdList, m_Elements and the ribbon's items, loads the workspace's tabs and then
        /// the contextual tabs, prepares the quick access toolbar and returns true. Calling it
        /// again rebuilds the tabs rather than duplicating them, because all three collections are
        /// cleared first.
        /// </summary>
        public bool Init()
        {
            if (m_pFile == null)
            {
                return false;
            }
            m_cmdList.Clear();
            m_Elements.Clear();
            if (m_ribbon == null)
            {
                m_ribbon = new Ribbon();
            }

            m_ribbon.Items.Clear();

            // Tabs are created in the workspace's order. Find returns null for a TabId with no
            // matching tab source, and that null is wrapped and passed to LoadTab as it is.
            foreach (ZwWSRibbonTabSourceReference TabRef in m_wsInfo.ribbon.lstTab)
            {
                ZwRibbonTabSource tab = m_pFile.m_Tabs.Find(new Predicate<ZwRibbonTabSource>(s =>
                    {
                        return string.Compare(s.UID, TabRef.TabId, true) == 0;
                    }));

                ZwWpfElement tabSrc = new ZwWpfElement(tab);

                LoadTab(tabSrc);
            }

            //增加上下文Tab
            foreach (ZwRibbonTabSelector ctrTab in m_pFile.m_ContTabs)
            {
                // Contextual tabs are loaded only for the rules AcTableCellSelected and
                // AcRefEditInProgress, ignoring case. Tabs under any other rule, or with no rule,
                // are skipped.
                foreach (string sTabID in ctrTab.GetTabNames())
                {
                    ZwRibbonTabSource tab = m_pFile.m_Tabs.Find(new Predicate<ZwRibbonTabSource>((s) =>
                    {
                        return string.Compare(s.UID, sTabID, true) == 0;
                    }));

                    if (tab != null && !string.IsNullOrEmpty(ctrTab.Rule))
                    {
                        if (string.Compare(ctrTab.Rule, "AcTableCellSelected", true) == 0 || string.Compare(ctrTab.Rule, "AcRefEditInProgress", true) == 0)          
                        {
                            ZwWpfElement ele = new ZwWpfElement(tab);

                            // Contextual tabs go through LoadTab like normal tabs, so they too are
                            // appended to m_ribbon.Items. The message below then passes the new
                            // tab and its rule to the handler.
                            RibbonTab ctrTabTemp = LoadTab(ele);

                            if (!string.IsNullOrEmpty(ctrTab.Rule))
                            {
                                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_SET_CONTEXTTAB, ctrTabTemp, ctrTab.Rule);
                            }
                        }
                    }

                }
            }
            //QAT
            if (_ribbon.QuickAccessToolBar == null)
            {
                // Created only when the host ribbon has none, so the handler is attached once even
                // across repeated Init calls. A toolbar supplied by the host is not hooked here.
                _ribbon.QuickAccessToolBar = new RibbonQuickAccessToolBar();
                _ribbon.QuickAccessToolBar.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
            }

            //app
            if (_ribbon.ApplicationMenu != null)
            {
                // When an application menu exists, every tab is hooked to the right-click handler
                // here in addition to the hook added in LoadTab.
                foreach (FrameworkElement tabEle in m_ribbon.Items)
                {
                    tabEle.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
                }
                _ribbon.ApplicationMenu.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
            }

            // The toolbar is built only when the workspace lists exactly one; with none or
            // several, the existing toolbar items stay unchanged.
            if (m_wsInfo.qat.Count == 1)
            {
                if (m_pFile == null)
                {
                    return true;
                }

                (_ribbon.QuickAccessToolBar as ItemsControl).Items.Clear();
                // The toolbar is chosen by UID, ignoring case. When none matches, Init still
                // returns true with an empty toolbar, because the items were cleared just before.
                ZwQuickAccessToolbar qat = m_pFile.m_QAT.qat.Find(new Predicate<ZwQuickAccessToolbar>(s => { return string.Compare(s.UID, m_wsInfo.qat[0].ToolbarId, true) == 0; }));

                if (qat == null)
                {
                    return true;
                }

                foreach (ZwQuickAccessToolbarStandardItem subItem in qat.Items)
                {
                    // Items of the derived type carry a full ribbon element and become split or
                    // command buttons. Plain items are looked up directly as macros by their Id.
                    if (subItem is ZwQuickAccessToolbarStandardItem2)
                    {
                       
                        ZwRibbonElement ribEle = (subItem as ZwQuickAccessToolbarStandardItem2).element;
                        if (!string.IsNullOrEmpty(ribEle.CtrName))
                        {
                            if (string.Compare(ribEle.CtrName, "RibbonSplitButton", true) == 0 || string.Compare(ribEle.CtrName, "RibbonCommandButton", true) == 0)
                            {
                                if (string.Compare(ribEle.CtrName, "RibbonSplitButton", true) == 0)
                                {
                                    //创建splitBtn
                                    RibbonSplitButton splitButton = new RibbonSplitButton();

                                    //遍历子元素
                                    foreach (ZwRibbonElement e in ribEle.SubElements)
                                    {
                                        // m_group is null here, so these items are stored in
                                        // m_cmdList against null. SetSplitButtonData is not
                                        // called, so this split button gets no Behavior, label or
                                        // tooltip.
                                        AddSubElement(splitButton, e);
                                    }

                                    ZwWpfElement wpfEle = new ZwWpfElement(ribEle);

                                    splitButton.Tag = wpfEle;

                                    //设置冲命令
                                    string sImageName = string.Empty;
                                    // The split's command comes from the first sub-element's
                                    // macro. An empty MenuMacroID or an unknown macro skips the
                                    // whole toolbar item, so the split button just built is never
                                    // added.
                                    if (ribEle.SubElements.Count > 0)
                                    {
                                        ZwRibbonElement cmdBtnElement = ribEle.SubElements[0];
                                        string sMenuMacroID = ((Dictionary<string, object>)cmdBtnElement.Attrs)["MenuMacroID"] == null ? string.Empty : ((Dictionary<string, object>)cmdBtnElement.Attrs)["MenuMacroID"].ToString(); ;
                                        if (string.IsNullOrEmpty(sMenuMacroID))
                                        {
                                            continue;
                                        }

                                        //获取command的ID

                                        ZwMenuMacro macroInfo = m_pFile.GetMacroById(sMenuMacroID);
                                        if (macroInfo == null)
                                        {
                                            continue;
                                        }
                                        ZwWpfElement subCmdBtn = new ZwWpfElement(subItem);
                                        // The macro's own UID is passed, so the command ID takes
                                        // the file's casing.
                                        ICommand pCommand = GetElementCommand(macroInfo.UID);

                                        wpfEle.SetCommand(pCommand);

                                        // The small image is the macro's small image, or the split
                                        // element's own SmallImage attribute when that is empty.
                                        sImageName = macroInfo.Macro.sSmallImage;
                                    }

                                    if (string.IsNullOrEmpty(sImageName))
                                    {
                                        sImageName = ((Dictionary<string, object>)ribEle.Attrs)["SmallImage"] == null ? string.Empty : ((Dictionary<string, object>)ribEle.Attrs)["SmallImage"].ToString();
                                    }

                                    string sLargeImage = ((Dictionary<string, object>)ribEle.Attrs)["LargeImage"] == null ? string.Empty : ((Dictionary<string, object>)ribEle.Attrs)["LargeImage"].ToString();


                                    splitButton.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sImageName, EnumResourceType.icon, new System.Drawing.Size(16, 16)) as ImageSource;


                                    // When the resource centre has no 16 by 16 icon,
                                    // SHOW_TEMPIMAGE is sent with the size and name. The image is
                                    // then read from ZwWpfHelp.G_TempImage, so it depends on that
                                    // message's handler having set it.
                                    if (splitButton.SmallImageSource == null)
                                    {
                                        ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SHOW_TEMPIMAGE, 16, sImageName);

                                        splitButton.SmallImageSource = ZwWpfHelp.G_TempImage as ImageSource;
                                    }

                                    // Clicking the face runs the first sub-element's command,
                                    // which was stored in the wrapper above.
                                    splitButton.Click += new System.Windows.RoutedEventHandler(rBtn_Click);

                                    (m_ribbon.QuickAccessToolBar as ItemsControl).Items.Add(splitButton);
                                }
                               
                                else if (string.Compare(ribEle.CtrName, "RibbonCommandButton", true) == 0)
                                {
                                    // A command button item needs a MenuMacroID, a known macro and
                                    // a resolved command; if any of these is missing, nothing is
                                    // added.
                                    string sMenuMacroID = ((Dictionary<string, object>)ribEle.Attrs)["MenuMacroID"] == null ? string.Empty : ((Dictionary<string, object>)ribEle.Attrs)["MenuMacroID"].ToString();
                                    if (!string.IsNullOrEmpty(sMenuMacroID))
                                    {
                                        //获取command的ID
                                        ZwMenuMacro macroInfo = m_pFile.GetMacroById(sMenuMacroID);
                                        if (macroInfo != null)
                                        {
                                            ZwWpfElement wpfEle = new ZwWpfElement(subItem);
                                            ICommand pCommand = GetElementCommand(macroInfo.UID);
                                            if (pCommand != null)
                                            {
                                                wpfEle.SetCommand(pCommand);



                                                RibbonButton button = new RibbonButton();





                                                // Uses the same icon, then temp-image-message,
                                                // sequence as the split button above. No context
                                                // menu is set at creation; the right-click handler
                                                // creates one on first use.
                                                button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(pCommand.GetCommandImage(EnumImageSize.small), EnumResourceType.icon, new System.Drawing.Size(16, 16)) as ImageSource;

                                                if (button.SmallImageSource == null)
                                                {
                                                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SHOW_TEMPIMAGE, 16, pCommand.GetCommandImage(EnumImageSize.small));

                                                    button.SmallImageSource = ZwWpfHelp.G_TempImage as ImageSource;
                                                }

                                                //设置提示信息
                                                button.ToolTipTitle = macroInfo.Macro.Name.sText;
                                                button.ToolTipDescription = macroInfo.Macro.HelpString.sText;
                                                // The as-cast leaves the footer title null when the
                                                // resource is not a string, whereas the ribbon
                                                // loaders call ToString.
                                                button.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2) as string;

                                                (m_ribbon.QuickAccessToolBar as ItemsControl).Items.Add(button);


                                                button.Tag = wpfEle;
                                                button.Click += new System.Windows.RoutedEventHandler(rBtn_Click);
                                                button.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // Plain items are looked up by their Id. Undo and redo are handed to the
                        // message center, and other macros become small icon buttons with tooltips
                        // from the macro's name and help text.
                        ZwMenuMacro macro = m_pFile.GetMacroById(subItem.Id);

                        if (macro != null)
                        {
                            ZwWpfElement wpfEle = new ZwWpfElement(subItem);

                            ICommand pCommand = GetElementCommand(macro.UID);

                            if (pCommand != null)
                            {
                                wpfEle.SetCommand(pCommand);

                                if (string.Compare(subItem.Id, "ID_QTRedo", true) == 0 || string.Compare(subItem.Id, "ID_QTUndo", true) == 0)
                                {
                                    // Only the wrapper carrying the command and the toolbar are
                                    // passed; nothing is added here.
                                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_LOAD_RIBBON_RIBBONCONTOLERS, wpfEle, _ribbon.QuickAccessToolBar);
                                }
                                else
                                {

                                    RibbonButton button = new RibbonButton();


                                    // Unlike the derived-item path, there is no temp-image
                                    // fallback, so a missing icon leaves the button blank.
                                    button.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(pCommand.GetCommandImage(EnumImageSize.small), EnumResourceType.icon, new System.Drawing.Size(16, 16)) as ImageSource;

                                    //设置提示信息
                                    button.ToolTipTitle = macro.Macro.Name.sText;
                                    button.ToolTipDescription = macro.Macro.HelpString.sText;
                                    button.ToolTipFooterTitle = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", EnumResourceType.string2) as string;

                                    (m_ribbon.QuickAccessToolBar as ItemsControl).Items.Add(button);


                                    button.Tag = wpfEle;
                                    button.Click += new System.Windows.RoutedEventHandler(rBtn_Click);
                                    button.MouseRightButtonDown += new System.Windows.Input.MouseButtonEventHandler(Element_MouseRightButtonDown);
                                }
                            }
                        }
                        else if (string.Compare(subItem.Id, "AcQATWorkspace", true) == 0 || string.Compare(subItem.Id, "AcRibbonSeparator", true) == 0)
                        {
                            // Non-macro Ids are handled only for the workspace switcher and the
                            // separator, which go to the message center together with the toolbar;
                            // any other Id is skipped.
                            ZwWpfElement wpfEle = new ZwWpfElement(subItem);

                            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MSG_LOAD_RIBBON_RIBBONCONTOLERS, wpfEle, _ribbon.QuickAccessToolBar);
                        }
                    }
                    

                }
            }
            return true;
        }

        #endregion

        /// <summary>
        /// Shared click handler that runs the command held in the sender's Tag wrapper. A sender
        /// without a wrapper returns early and leaves the event unhandled; a wrapper without a
        /// command still marks it handled.
        /// </summary>
        private void rBtn_Click(object sender, RoutedEventArgs e)
        {
            ZwWpfElement wpfEle = (sender as FrameworkElement).Tag as ZwWpfElement;
            if (wpfEle == null)
                return;

            ICommand cmd = wpfEle.GetCommand();
            if (cmd != null)
                cmd.Execute();

            e.Handled = true;
        }
        /// <summary>
        /// Makes the clicked split-button item the face of its parent split button, then runs its
        /// command. Tooltips and the Tag are copied, so later clicks on the face run this item
        /// through rBtn_Click. For example, picking "Arc" in a split that shows "Circle" relabels
        /// it "Arc", swaps its image and runs Arc.
        /// </summary>
        private void rBtn_Click2(object sender, RoutedEventArgs e)
        {
            RibbonApplicationMenuItem menuBtn = sender as RibbonApplicationMenuItem;

            // Relies on the item's logical parent being the RibbonSplitButton whose Items it was
            // added to.
            RibbonSplitButton btn = ((FrameworkElement)menuBtn).Parent as RibbonSplitButton;

            btn.ToolTipTitle = menuBtn.ToolTipTitle;
            btn.ToolTipDescription = menuBtn.ToolTipDescription;
            btn.ToolTipFooterTitle = menuBtn.ToolTipFooterTitle;
            btn.ToolTipFooterDescription = menuBtn.ToolTipFooterDescription;
            btn.ToolTipFooterImageSource = menuBtn.ToolTipFooterImageSource;

            btn.Tag = ((FrameworkElement)menuBtn).Tag;
            // The label follows the item unless Behavior is SplitFollowStaticText, and only when a
            // label is already shown, so small faces without text stay unlabelled. A quick access
            // split button has neither a Behavior value nor a label, so its label stays empty.
            if (string.Compare((string)btn.GetValue(BehaviorProperty), "SplitFollowStaticText", true) != 0)
            {
                if (!string.IsNullOrEmpty(btn.Label))
                {
                    btn.Label = menuBtn.Header as string;
                }
            }
            ZwWpfElement wpfEle = (sender as FrameworkElement).Tag as ZwWpfElement;
            if (wpfEle == null)
                return;
            
            ICommand cmd = wpfEle.GetCommand();

            // A large face takes the item's ImageSource directly. A small face reloads the
            // command's small image at 16 by 16 through the resource, .ico and .bmp chain.
            if (btn.LargeImageSource != null)
            {
                btn.LargeImageSource = menuBtn.ImageSource;
            }
            else
            {
                string sIconName = cmd.GetCommandImage(EnumImageSize.small);
                btn.SmallImageSource = ZwWpfHelp.m_ResCenter.GetResource(sIconName, EnumResourceType.image, new System.Drawing.Size(16, 16)) as ImageSource;

                if (btn.SmallImageSource == null)
                {
                    btn.SmallImageSource = GetImageFromFile2(sIconName, new System.Drawing.Size(16, 16));
                    if (btn.SmallImageSource == null)
                        btn.SmallImageSource = GetImageFromFile(sIconName);
                }
            }
            if (cmd != null)
                cmd.Execute();


            // Marked handled so that handlers on ancestor elements that ignore handled events do
            // not see the click.
            e.Handled = true;
        }

        #region 给外部提供方法

        /// <summary>
        /// The tab lookups by index or ID and the tab counts throw NotSupportedException; the built
        /// tabs are reachable through _ribbon.Items or m_Elements.
        /// </summary>
        public IWPFElement GetTabByIndex(int nIndex)
        {
            throw new NotSupportedException();
        }

        public IWPFElement GetTabByID(string sID)
        {
            throw new NotSupportedException();
        }

        public int TabCounts()
        {
            throw new NotSupportedException();
        }

        public IWPFElement GetContextTabByIndex(int nIndex)
        {
            throw new NotSupportedException();
        }

        public IWPFElement GetContextTabByID(string sID)
        {
            throw new NotSupportedException();
        }

        public int ContextTabCounts()
        {
            throw new NotSupportedException();
        }

        #endregion

        #region 父类IWPFElement 需要实现的方法

        /// <summary>
        /// GetParant, SetData and GetData throw NotSupportedException; the other members below
        /// return fixed values or do nothing.
        /// </summary>
        public object GetParant()
        {
            throw new NotSupportedException();
        }

        public EnumControlType GetControlType()
        {
            // Always reports MenuGroup, whatever has been loaded.
            return EnumControlType.MenuGroup;
        }

        public void SetControlType(EnumControlType eType)
        {
        }

        public ICommand GetCommand()
        {
            // The menu as a whole carries no command; commands live in the wrappers held by each
            // control's Tag.
            return null;
        }

        public void SetCommand(ICommand cmd)
        {
        }

        public void SetUPDelegate(DGUpdateData funData)
        {
        }

        public void RefreshData()
        {
        }

        public void SetData(object pData)
        {
            throw new NotSupportedException();
        }

        public object GetData()
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
