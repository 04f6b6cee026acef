/*
 * Reads a set of XML part files (workspaces, macro groups, quick access toolbars, ribbon panels
 * and tabs, accelerators, pop menus and toolbars) into in-memory object lists, and writes those
 * lists back out as XML. Each reader first calls IsValid to load its own part file into the one
 * shared XmlDocument and root element, then walks that root's children into model objects. Each
 * file writer reloads the same file, empties its root, rebuilds it from the lists and saves it.
 * Because m_doc and m_pRoot are shared, each read or write must finish before the next one starts.
 * The macro group should be read before ribbon or quick access toolbar parts, because ribbon
 * element parsing looks up command names in m_MenuGroup. The instance also registers with a shared
 * message center, which adds and removes macros and answers image and macro lookups.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.IO;
using System.Windows.Controls;
using ZwRibbonBase;

namespace GarreBex
{
    /// <summary>
    /// The part-file path fields start empty, and IsValid rejects an empty name, so every reader
    /// and file writer here returns false until a derived class assigns the matching path. Load and
    /// Save are virtual, so a derived class can extend them.
    /// </summary>
    public abstract class ZwCUIFile : ICUIFile, IZwWpfMsg, IZip, ICUIMenuFile
    {
        /// <summary>
        /// These names are matched two ways. String.Compare with ignoreCase true is used when
        /// walking ChildNodes, so case is not significant there. SelectSingleNode, SelectNodes and
        /// the Attributes indexer match exactly, so changing the case of a constant changes what
        /// those lookups find.
        /// </summary>
        public const string ACAD_WorkspaceRoot="WorkspaceRoot";
        public const string ACAD_WorkspaceConfigRoot="WorkspaceConfigRoot";
        public const string ACAD_WorkspaceConfig="WorkspaceConfig";
        public const string ACAD_Workspace="Workspace";
        public const string ACAD_Display="Display";
        public const string ACAD_myWorkspace="myWorkspace";
        public const string ACAD_UID="UID";
        public const string ACAD_ModifiedRev="ModifiedRev";
        public const string ACAD_Revision="Revision";
        public const string ACAD_Name="Name";
        public const string ACAD_MajorVersion="MajorVersion";
        public const string ACAD_MinorVersion="MinorVersion";
        public const string ACAD_UserVersion="UserVersion";
        public const string ACAD_StartOn="StartOn";
        public const string ACAD_ScrollBars="ScrollBars";
        public const string ACAD_ScreenMenus="ScreenMenus";
        public const string ACAD_StatusBar="StatusBar";
        public const string ACAD_NavigationBar="NavigationBar";
        public const string ACAD_MenuBar = "MenuBar";
        public const string ACAD_LayoutModelTabs="LayoutModelTabs";
        public const string ACAD_DefaultWorkspace="DefaultWorkspace";
        public const string ACAD_WSPopRoot="WSPopRoot";
        public const string ACAD_WSPop="WSPop";
        public const string ACAD_WSToolbarRoot="WSToolbarRoot";
        public const string ACAD_WSToolbar="WSToolbar";
        public const string ACAD_WSQuickAccessToolbarRoot="WSQuickAccessToolbarRoot";
        public const string ACAD_WSQuickAccessToolbarReference="WSQuickAccessToolbarReference";
        public const string ACAD_WSESWRoot="WSESWRoot";
        public const string ACAD_WSESW="WSESW";
        public const string ACAD_WSRibbonRoot="WSRibbonRoot";
        public const string ACAD_WSRibbonTabSourceReference="WSRibbonTabSourceReference";
        public const string ACAD_AutoHideMode="AutoHideMode";
        public const string ACAD_LockMode="LockMode";
        public const string ACAD_ShowPanelTitleInHorizontalOrientation="ShowPanelTitleInHorizontalOrientation";
        public const string ACAD_ShowPanelTitleInVerticalOrientation = "ShowPanelTitleInVerticalOrientation";
        public const string ACAD_xlate="xlate";
        public const string ACAD_MenuGroup="MenuGroup";
        public const string ACAD_pUID="pUID";
        public const string ACAD_ToolbarOrient="ToolbarOrient";
        public const string ACAD_xval="xval";
        public const string ACAD_yval="yval";
        public const string ACAD_rows="rows";
        public const string ACAD_dockrow="dockrow";
        public const string ACAD_dockcolumn="dockcolumn";
        public const string ACAD_ToolbarId="ToolbarId";
        public const string ACAD_Orientation="Orientation";
        public const string ACAD_DockFloat="DockFloat";
        public const string ACAD_AllowDock="AllowDock";
        public const string ACAD_AutoHide="AutoHide";
        public const string ACAD_UseTransparency="UseTransparency";
        public const string ACAD_Height="Height";
        public const string ACAD_Width="Width";
        public const string ACAD_dockxval="dockxval";
        public const string ACAD_dockyval="dockyval";
        public const string ACAD_dockwidth="dockwidth";
        public const string ACAD_dockheight = "dockheight";
        public const string ACAD_DefaultGroup="DefaultGroup";
        public const string ACAD_ClassName="ClassName";
        public const string ACAD_CommandName="CommandName";
        public const string ACAD_Command="Command";
        public const string ACAD_CommandPosition="CommandPosition";
        public const string ACAD_TabId="TabId";
        public const string ACAD_Show="Show";
        public const string ACAD_IsActive="IsActive";
        public const string ACAD_WSRibbonPanelSourceReference="WSRibbonPanelSourceReference";
        public const string ACAD_PanelId="PanelId";
        public const string ACAD_FloatingGroup="FloatingGroup";
        public const string ACAD_FloatingOrder="FloatingOrder";
        public const string ACAD_FloatingOrientation = "FloatingOrientation";
        public const string ACAD_PanelResizeOrder = "PanelResizeOrder";
        /// <summary>
        /// These two include the xmlns: prefix, so they serve directly as full attribute names when
        /// namespace declarations are read from or written onto a root element.
        /// </summary>
        public const string ACAD_xsi="xmlns:xsi";
        public const string ACAD_xsd="xmlns:xsd";
        public const string ACAD_DisplayName="DisplayName";
        public const string ACAD_Citizen = "Citizen";
        public const string ACAD_type="type";
        public const string ACAD_Rule="Rule";
        public const string ACAD_Tabs="Tabs";
        public const string ACAD_HelpString="HelpString";
        public const string ACAD_CLICommand="CLICommand";
        public const string ACAD_ToolTip="ToolTip";
        public const string ACAD_HelpTopic="HelpTopic";
        public const string ACAD_QuickAccessToolbar="QuickAccessToolbar";
        public const string ACAD_Alias="Alias";
        public const string ACAD_QuickAccessToolbarStandardItem="QuickAccessToolbarStandardItem";
        public const string ACAD_Id="Id";
        public const string ACAD_RibbonPanelSourceCollection="RibbonPanelSourceCollection";
        public const string ACAD_RibbonPanelSource="RibbonPanelSource";
        public const string ACAD_RibbonPanelSourceReference="RibbonPanelSourceReference";
        public const string ACAD_RibbonTabSourceCollection="RibbonTabSourceCollection";
        public const string ACAD_RibbonTabSource="RibbonTabSource";
        public const string ACAD_RibbonTabSelectors="RibbonTabSelectors";
        public const string ACAD_RibbonTabSelector="RibbonTabSelector";
        public const string ACAD_AttrText="Text";
        public const string ACAD_KeyTip="KeyTip";
        public const string ACAD_HiddenInEditor="HiddenInEditor";
        public const string ACAD_SmallImage="SmallImage";
        public const string ACAD_LargeImage="LargeImage";
        public const string ACAD_Behavior="Behavior";
        public const string ACAD_ListStyle="ListStyle";
        public const string ACAD_ButtonStyle="ButtonStyle";
        public const string ACAD_Grouping="Grouping";
        public const string ACAD_ResizeStyle="ResizeStyle";
        public const string ACAD_ResizePriority="ResizePriority";
        public const string ACAD_TopJustify="TopJustify";
        public const string ACAD_DisplayMode="DisplayMode";
        public const string ACAD_MenuMacroID="MenuMacroID";
        public const string ACAD_SeparatorStyle="SeparatorStyle";
        public const string ACAD_MinWidth="MinWidth";
        public const string ACAD_MaxWidth="MaxWidth";
        public const string ACAD_CommandID = "CommandID";
        public const string ACAD_CommandType = "CommandType";
        public const string ACAD_DisplayType = "DisplayType";
        public const string ACAD_DialogBoxLauncher="DialogBoxLauncher";
        public const string ACAD_RibbonPanelBreak="RibbonPanelBreak";
        /// <summary>
        /// "#text" is the Name that System.Xml reports for a text node. It is not an element name.
        /// </summary>
        public const string ACAD_text="#text";
        public const string ACAD_TooltipTitle="TooltipTitle";
        public const string ACAD_Description="Description";
        public const string ACAD_GroupName="GroupName";
        public const string ACAD_RibbonRow="RibbonRow";
        public const string ACAD_RibbonSplitButton="RibbonSplitButton";
        public const string ACAD_RibbonCommandButton="RibbonCommandButton";
        public const string ACAD_RibbonRowPanel="RibbonRowPanel";
        public const string ACAD_RibbonGalleryControl="RibbonGalleryControl";
        public const string ACAD_RibbonControl="RibbonControl";
        public const string ACAD_RibbonSeparator="RibbonSeparator";
        public const string ACAD_RibbonToggleButton="RibbonToggleButton";
        public const string ACAD_RibbonButton="RibbonButton";
        public const string ACAD_RibbonDataBoundDropDown="RibbonDataBoundDropDown";
        /// <summary>
        /// GetSubElemetn assigns this string as the Name of every RibbonSeparator element it
        /// parses.
        /// </summary>
        public const string ACAD_RibbonSeparatorChar="---";
        public const string ACAD_SeparatorLine="Line";
        public const string ACAD_SeparatorSpace="Spacer";
        public const string ACAD_SmallWithoutText="SmallWithoutText";
        public const string ACAD_SmallWithText="SmallWithText";
        public const string ACAD_LargeWithoutText="LargeWithoutText";
        public const string ACAD_LargeWithText="LargeWithText";
        public const string ACAD_MacroGroup="MacroGroup";
        public const string ACAD_MenuMacro="MenuMacro";
        public const string ACAD_Macro="Macro";
        public const string ACAD_LayerControl="LayerControl";
        public const string ACAD_AcObjectColorCombo="AcObjectColorCombo";
        public const string ACAD_AcLineWeightCombo="AcLineWeightCombo";
        public const string ACAD_AcLinetypeCombo="AcLinetypeCombo";
        public const string ACAD_AcTextStyleCombo="AcTextStyleCombo";
        public const string ACAD_AcRibbonFindTextControl = "AcRibbonFindTextControl";
        public const string ACAD_AcTFontSizeCombo = "AcTFontSizeCombo";
        public const string ACAD_AcDimensionStyleCombo = "AcDimensionStyleCombo";
        public const string ACAD_AcMultiLeaderStyleCombo = "AcMultiLeaderStyleCombo";
        public const string ACAD_AcTableStyleCombo = "AcTableStyleCombo";
        public const string ACAD_AcNamedViewControl = "AcNamedViewControl";
        public const string ACAD_AcNamedUcsCombo = "AcNamedUcsCombo";
        public const string ACAD_AcVisualStyleGalleryControl = "AcVisualStyleGalleryControl";
        public const string ACAD_AcViewPortList = "AcViewPortList";
        public const string ACAD_NumericSpinnerControl = "NumericSpinnerControl";
        public const string ACAD_AcNumericSpinnerControl = "AcNumericSpinnerControl";
        public const string ACAD_AcQATWorkspace="AcQATWorkspace";
        public const string ACAD_AcceleratorRoot="AcceleratorRoot";
        public const string ACAD_MenuAccelerator="MenuAccelerator";
        public const string ACAD_Accelerator="Accelerator";
        public const string ACAD_KeyCombo="KeyCombo";
        public const string ACAD_MenuItem="MenuItem";
        public const string ACAD_accKeys="accKeys";
        public const string ACAD_AccelChar="AccelChar";
        public const string ACAD_bUseVirtual="bUseVirtual";
        public const string ACAD_MacroRef="MacroRef";
        public const string ACAD_PopMenuRoot="PopMenuRoot";
        public const string ACAD_PopMenu="PopMenu";
        public const string ACAD_hasDiesel="hasDiesel";
        public const string ACAD_PopMenuItem="PopMenuItem";
        public const string ACAD_NameRef="NameRef";
        public const string ACAD_IsSeparator="IsSeparator";
        public const string ACAD_PopMenuRef="PopMenuRef";
        public const string ACAD_ToolbarRoot="ToolbarRoot";
        public const string ACAD_Toolbar="Toolbar";
        public const string ACAD_ToolbarVisible="ToolbarVisible";
        public const string ACAD_ToolbarFlyout = "ToolbarFlyout";
        public const string ACAD_UseOwnIcon="UseOwnIcon";
        public const string ACAD_pTargetAlias="pTargetAlias";
        public const string ACAD_FlyoutName = "FlyoutName";
        public const string ACAD_ToolBarButton="ToolbarButton";
        public const string ContextRibbonRuleName_Table="AcTableCellSelected";
        public const string ContextRibbonRuleName_Reference="AcRefEditInProgress";
        /// <summary>
        /// These are the ten control element names that WriteElement has a branch for. This is an
        /// instance field rather than a constant, so each file object holds its own array.
        /// </summary>
        public string[] strControlNames = new string[] { ACAD_RibbonRow, ACAD_RibbonSplitButton, ACAD_RibbonCommandButton, ACAD_RibbonRowPanel, 
                                                        ACAD_RibbonGalleryControl, ACAD_RibbonControl, ACAD_RibbonSeparator, ACAD_RibbonToggleButton, ACAD_RibbonButton, ACAD_RibbonDataBoundDropDown };
        public const string ContextRibbonID_Table = "RibbonConTab_TableCell";
        public const string ContextRibbonID_Reference = "RibbonConTab_ExternRef";
        /// <summary>
        /// These static names are fetched from the resource center once, when the class is first
        /// used, rather than each time they are read.
        /// </summary>
        public static string ContextRibbonNodeName_Table = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3814", EnumResourceType.Ribbon).ToString();
        public static string ContextRibbonNodeName_Reference = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3815", EnumResourceType.Ribbon).ToString();
        public const string ACAD_AcRibbonSeparator="AcRibbonSeparator";

        /// <summary>
        /// Each path names one part file. Each reader and each file writer works on exactly one of
        /// them, through IsValid.
        /// </summary>
        protected string m_strWSRootFile = string.Empty;
        protected string m_strMenuGroupFile = string.Empty;
        protected string m_strQATFile = string.Empty;
        protected string m_strRibbonRootFile = string.Empty;
        protected string m_strAcceleratorFile = string.Empty;
        protected string m_strPopMenuFile = string.Empty;
        protected string m_strToolBarFile = string.Empty;
        /// <summary>
        /// A single document is reused for every part file. Each IsValid call replaces its content,
        /// so elements the writers create through CreateElement belong to this document and can be
        /// appended to its current root.
        /// </summary>
        protected XmlDocument m_doc = new XmlDocument();
        /// <summary>
        /// This is the document element of the most recently loaded part file. IsValid sets it to
        /// null when a load throws.
        /// </summary>
        protected XmlElement m_pRoot;
        /// <summary>
        /// OnMessage adds incoming macros only while this flag is true. It is false after
        /// construction and is set false again on ID_MSG_RESET_CUISUCCESS.
        /// </summary>
        public bool IsCurrentFile{get;set;}
        public bool IsEnterprise { get; set; }

        /// <summary>
        /// The model lists below are filled by the protected readers and consumed by the matching
        /// writers. Load clears only some of them.
        /// </summary>
        public List<ZwWorkSpaceConfig> m_WorkSpaceConfig = new List<ZwWorkSpaceConfig>();
        public List<ZwWorkSpaceInfo> m_WorkSpaceInfo = new List<ZwWorkSpaceInfo>();
        /// <summary>
        /// GetSubElemetn, GetMacroById and OnMessage all dereference this group, so it must be
        /// non-null before any of them runs. Load guarantees that.
        /// </summary>
        public ZwMenuGroup m_MenuGroup;
        public ZwQuickAccessToolbarRoot m_QAT;
        /// <summary>
        /// Ribbon tabs, context tab selectors and panels are appended by RibbonRoot, and only Load
        /// clears them.
        /// </summary>
        public List<ZwRibbonTabSource> m_Tabs = new List<ZwRibbonTabSource>();
        public List<ZwRibbonTabSelector> m_ContTabs = new List<ZwRibbonTabSelector>();
        public List<ZwRibbonPanelSource> m_Panels = new List<ZwRibbonPanelSource>();
        public ZwAcceleratorRoot m_Accelerators;
        public ZwPopMenuRoot m_PopMenuRoot;
        public ZwToolbarRoot m_ToolbarRoot;

        /// <summary>
        /// The m_strFileName field backs FullFileName and MenuFileName. MenuGroup also uses it as
        /// the source name stamped on each macro.
        /// </summary>
        protected string m_sPath = string.Empty;
        protected string m_strFileName = string.Empty;
        /// <summary>
        /// This is the shared message center. The constructor subscribes to it, and SendMessage and
        /// PostMessage forward to it.
        /// </summary>
        protected CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        /// <summary>
        /// CreateNewCUIFile sets this to true on the object it builds from a freshly generated
        /// skeleton.
        /// </summary>
        public bool m_bIsTempFile = false;
        /// <summary>
        /// Subscribes this instance to seven message types, which OnMessage handles. The
        /// registration stays in place until UnInit removes it.
        /// </summary>
        public ZwCUIFile()
        {
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_ChangeCurWorkSpace);
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_ChangeDefaultWorkSpace);
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_ChangeItem);
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_SetItemSmallImage);
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_ChangeNode);
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_DELETEITEM);
            m_MsgCenter.SubscribeMsg(this, MsgType.ID_MSG_RESET_CUISUCCESS);
            IsCurrentFile = false;
            IsEnterprise = false;
        }

        /// <summary>
        /// Removes the same seven subscriptions the constructor added. If a message type is added
        /// to or removed from one list, the other list needs the same change, or the object stays
        /// registered or leaves a stale entry.
        /// </summary>
        public virtual void UnInit()
        {
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_ChangeCurWorkSpace);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_ChangeDefaultWorkSpace);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_ChangeItem);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_SetItemSmallImage);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_ChangeNode);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_DELETEITEM);
            m_MsgCenter.UnSubscribeMsg(this, MsgType.ID_MSG_RESET_CUISUCCESS);
        }
        /// <summary>
        /// The base version only records the target name, so FullFileName and MenuFileName follow
        /// the last successful Save. A null or empty name keeps the previous one. The result is
        /// always true.
        /// </summary>
        public virtual bool Save(string sFileName)
        {
            if (!string.IsNullOrEmpty(sFileName))
            {
                m_strFileName = sFileName;
            }
            return true;
        }

        /// <summary>
        /// Records the file name and resets the workspace and ribbon lists. It also resets the
        /// macro group and the quick access toolbar to fresh empty objects, so that later readers
        /// and message handlers can dereference them. The accelerator, pop menu and toolbar roots
        /// are not touched here; their readers replace those roots on each call.
        /// </summary>
        public virtual bool Load(string sFileName)
        {
            m_strFileName = sFileName;
            m_WorkSpaceConfig.Clear();
            m_WorkSpaceInfo.Clear();
            m_Tabs.Clear();
            m_ContTabs.Clear();
            m_ContTabs.Clear();
            m_Panels.Clear();
            m_MenuGroup = new ZwMenuGroup();
            m_QAT = new ZwQuickAccessToolbarRoot();
            return true;
        }

        public virtual bool SaveElement(object obj)
        {
            return true;
        }

        public virtual bool DeleteElemetn(object obj)
        {
            return true;
        }

        /// <summary>
        /// Picks the current workspace in two passes. The first pass takes the first config flagged
        /// as my workspace whose name matches a workspace by case-insensitive text. The second
        /// pass, used only if the first finds nothing, takes the first workspace whose
        /// DefaultWorkspace attribute is "true" in any case. Example: with configs A (not mine) and
        /// B (mine) and workspaces A (default) and B, the result is B; if no workspace named B
        /// exists, the result is A. If neither pass matches, the result is null.
        /// </summary>
        public ZwWorkSpaceInfo GetCurrentWS()
        {
            ZwWorkSpaceInfo pWSinfo = null;
            ZwCUIWorkSpace ws = null;
            // Configs are tried in list order, so when several configs carry the my-workspace
            // flag, the earliest one with a matching workspace wins.
            foreach (ZwWorkSpaceConfig config in m_WorkSpaceConfig)
            {
                if (config.bMyWorkspace)
                {
                    ZwCUIWorkSpace temp = null;
                    // Any exception from the name lookup, from the wrapper constructor or from
                    // SetCurrent is swallowed, and the loop moves on to the next config.
                    try
                    {
                        ZwWorkSpaceInfo work = m_WorkSpaceInfo.Find(s => string.Compare(s.Name.sText, config.Name.sText, true) == 0);
                        if (work != null)
                        {
                            temp = new ZwCUIWorkSpace(work);
                            // SetCurrent runs on the wrapper before the loop stops, so looking up
                            // the current workspace also has whatever effect SetCurrent has.
                            temp.SetCurrent();
                            ws = temp;
                            break;
                        }
                    }
                    catch (Exception )
                    {
                    }
                }
            }
            // The ws == null test sits inside the loop, so this second pass changes nothing once
            // the first pass has found a workspace.
            foreach (ZwWorkSpaceInfo info in m_WorkSpaceInfo)
            {
                if (ws == null && string.Compare(info.DefaultWorkspace, "true", true) == 0)
                {
                    ZwCUIWorkSpace ZwWs = new ZwCUIWorkSpace(info);
                    ZwWs.SetCurrent();
                    ws = ZwWs;
                    break;
                }
            }
            if (ws != null)
            {
                // The caller receives the wrapped info object, not the ZwCUIWorkSpace wrapper.
                pWSinfo = ws.m_WSInfo;
            }
            return pWSinfo;
        }
        /// <summary>
        /// Searches the macro groups in list order and compares UIDs case-insensitively, so "abc"
        /// finds "ABC". The first match is returned, and null is returned when no group holds the
        /// id.
        /// </summary>
        public ZwMenuMacro GetMacroById(string sId)
        {
            foreach (ZwMacroGroup group in m_MenuGroup.MacroGroup)
            {
                // Macros is searched with List.Find, so duplicate UIDs within one group resolve to
                // the earliest entry.
                ZwMenuMacro pMacro = group.Macros.Find(s => { return string.Compare(sId, s.UID, true) == 0; });
                if (pMacro != null)
                {
                    return pMacro;
                }

            }
            return null;
        }

        /// <summary>
        /// The object's display text is its menu file name without folder or extension.
        /// </summary>
        public override string ToString()
        {
            return MenuFileName;
        }

        /// <summary>
        /// Returns the stored file name stripped of its folder and extension, so a path ending in
        /// "Main.cuix" yields "Main". It returns an empty string when no file name has been set.
        /// ImportImage and DeleteImageFile build per-file temp folder paths from this value.
        /// </summary>
        public string MenuFileName
        {
            get
            {
                if (string.IsNullOrEmpty(m_strFileName))
                {
                    return string.Empty;
                }
                return Path.GetFileNameWithoutExtension(m_strFileName);
            }
        }

        /// <summary>
        /// This is the raw stored name, exactly as it was passed to Load, Save or the constructor
        /// defaults. IsSameFile compares it and DeleteImageFile tests whether it exists.
        /// </summary>
        public string FullFileName
        {
            get
            {
                return m_strFileName;
            }
        }
        /// <summary>
        /// Of these levels, GetEditNodeLevelType returns only eRibbonPanel and eRibbonElement.
        /// </summary>
        private enum EnumNodeLevelType
        {
            eRibbonElement,
            eRibbonRow,
            eRibbonSubPanel,
            eRibbonRow2,
            eRibbonRow2SubPanel,
            eRibbonPanel,
            eRibbonGroup,
            eRibbonTab
        }
        /// <summary>
        /// A path of exactly four nodes whose first node carries a ZwRibbonPanelSource counts as a
        /// panel. Any other length or first-node type falls back to a plain element.
        /// </summary>
        private EnumNodeLevelType GetEditNodeLevelType(List<INode> pNodePath)
        {
            if (pNodePath.Count == 4 && pNodePath[0].GetData() is ZwRibbonPanelSource)
            {
                return EnumNodeLevelType.eRibbonPanel;
            }
            return EnumNodeLevelType.eRibbonElement;
        }
        /// <summary>
        /// Builds an element with one empty attribute per given name. The writers depend on this:
        /// they later assign values through the Attributes indexer, which returns null for a name
        /// that was not created here. Null and empty names are skipped.
        /// </summary>
        private XmlElement CreateElement(string sElementName, params string[] sAttNames)
        {
            if (m_doc == null)
            {
                return null;
            }
            XmlElement elmt = m_doc.CreateElement(sElementName);
            foreach (string sName in sAttNames)
            {
                // WriteDataBoundDropDown passes arbitrary dictionary keys, so a null or empty key
                // must not reach CreateAttribute.
                if (sName!= string.Empty && sName!= null)
                {
                    XmlAttribute attr = m_doc.CreateAttribute(sName);
                    elmt.Attributes.Append(attr);
                }
            }
            return elmt;
        }
        /// <summary>
        /// Ensures the three version attributes exist on the node, then writes the integers as
        /// text. Readers store -1 for a missing attribute, so a round trip turns an absent
        /// MinorVersion into MinorVersion="-1". The node must belong to m_doc, because the
        /// attributes are created from it.
        /// </summary>
        private void  WriteMDVersion(XmlNode pMD,MDVersion pVersion)
        {
            // Writers usually pre-create these attributes through CreateElement. The existence
            // checks let this method also work on a node that lacks them.
            if (pMD.Attributes[ACAD_MajorVersion]==null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_MajorVersion);
                pMD.Attributes.Append(attr);
            }
            if (pMD.Attributes[ACAD_MinorVersion]==null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_MinorVersion);
                pMD.Attributes.Append(attr);
            }
            if (pMD.Attributes[ACAD_UserVersion] == null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_UserVersion);
                pMD.Attributes.Append(attr);
            }
            // ToString uses the current culture, which for plain integers such as 3 or -1 gives
            // "3" and "-1".
            pMD.Attributes[ACAD_MajorVersion].Value=pVersion.iMajorVersion.ToString();
            pMD.Attributes[ACAD_MinorVersion].Value=pVersion.iMinorVersion.ToString();
            pMD.Attributes[ACAD_UserVersion].Value=pVersion.iUserVersion.ToString();
        }
        /// <summary>
        /// Writes a NameInfo as an xlate flag ("true" or "false"), a UID attribute and the node's
        /// text. Setting InnerText replaces any child content the node already had.
        /// </summary>
        private void WriteNameNode(XmlNode pName, NameInfo info)
        {
            if (pName.Attributes[ACAD_xlate]==null)
	        {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_xlate);
                pName.Attributes.Append(attr);
	        }
            if (pName.Attributes[ACAD_UID] == null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_UID);
                pName.Attributes.Append(attr);
            }
            pName.Attributes[ACAD_xlate].Value = info.bxLate ? "true" : "false";
            pName.Attributes[ACAD_UID].Value = info.sUID;
            // GetName reads this value back through InnerText, so the text round-trips unchanged.
            pName.InnerText = info.sText;
        }
        /// <summary>
        /// This has the same shape as WriteNameNode, but takes the help string's xlate and UID
        /// fields.
        /// </summary>
        private void WriteHelpString(XmlNode pName, ZwHelpString info)
        {
            if (pName.Attributes[ACAD_xlate] == null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_xlate);
                pName.Attributes.Append(attr);
            }
            if (pName.Attributes[ACAD_UID] == null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_UID);
                pName.Attributes.Append(attr);
            }
            pName.Attributes[ACAD_xlate].Value = info.xlate ? "true" : "false";
            pName.Attributes[ACAD_UID].Value = info.UID;
            pName.InnerText = info.sText;
        }
        /// <summary>
        /// This has the same shape as WriteNameNode, but takes the command line entry's xlate and
        /// UID fields.
        /// </summary>
        private void WriteCliCommand(XmlNode pName, ZwCLICommand info)
        {
            if (pName.Attributes[ACAD_xlate] == null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_xlate);
                pName.Attributes.Append(attr);
            }
            if (pName.Attributes[ACAD_UID] == null)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_UID);
                pName.Attributes.Append(attr);
            }
            pName.Attributes[ACAD_xlate].Value = info.xlate ? "true" : "false";
            pName.Attributes[ACAD_UID].Value = info.UID;
            pName.InnerText = info.sText;
        }
        /// <summary>
        /// Unlike the other write helpers, this one creates no attributes. The caller must pass an
        /// element built with UID, CommandID, CommandType and KeyTip, as WritePanleSourceCollection
        /// does.
        /// </summary>
        private void WriteDlgLaunch(XmlNode pDlg, RenviVelLauncher launch)
        {
            pDlg.Attributes[ACAD_UID].Value = launch.UID;
            pDlg.Attributes[ACAD_CommandID].Value = launch.CommandID;
            pDlg.Attributes[ACAD_CommandType].Value = launch.CommandType;
            pDlg.Attributes[ACAD_KeyTip].Value = launch.KeyTip;
        }
        /// <summary>
        /// Loads a part file into the shared document and publishes its root element. A null or
        /// empty name returns false before any load and leaves m_doc and m_pRoot as they were. A
        /// missing, unreadable or malformed file returns false with m_pRoot set to null.
        /// </summary>
        protected bool IsValid(string sFileName)
        {
            if (string.IsNullOrEmpty(sFileName))
            {
                return false;
            }
            try
            {
                // Clearing the resolver stops the load from fetching external DTDs or entities
                // that the file refers to.
                m_doc.XmlResolver = null;
                m_doc.Load(sFileName);
                // A document with no root element is treated the same as a failed load.
                m_pRoot = m_doc.DocumentElement;
                if (m_pRoot == null)
                {
                    return false;
                }
            }
            catch (Exception )
            {
                // The root is cleared here so that no caller keeps walking the previous file's
                // root after this load failed.
                m_pRoot = null;
                return false;
            }
            return true;
        }
        /// <summary>
        /// Reads the workspace part. WorkspaceConfigRoot children become configs, Workspace
        /// children become workspace infos, and any other child is ignored. The lists are cleared
        /// before validation, so a failed load leaves them empty rather than stale.
        /// </summary>
        protected bool WorkSpaceRoot()
        {
            m_WorkSpaceConfig.Clear();
            m_WorkSpaceInfo.Clear();
            if (!IsValid(m_strWSRootFile))
            {
                return false;
            }
            bool bResult = true;
            // Children are dispatched by name, so configs and workspaces may appear in any order
            // in the file.
            foreach (XmlNode pItem in m_pRoot.ChildNodes)
            {
                if (string.Compare(pItem.Name, ACAD_WorkspaceConfigRoot, true) == 0)
                {
                    WorkspaceConfigRoot(pItem);
                }
                else if (string.Compare(pItem.Name, ACAD_Workspace, true) == 0)
                {
                    Workspace(pItem);
                }
            }
            return bResult;
        }
        /// <summary>
        /// Builds one config per WorkspaceConfig child and ignores other children. Display and
        /// myWorkspace are set only when present; the value "TRUE" counts as true, and any other
        /// text counts as false.
        /// </summary>
        protected bool WorkspaceConfigRoot(XmlNode pParent)
        {
            foreach (XmlNode pItem in pParent.ChildNodes)
            {
                if (string.Compare(pItem.Name, ACAD_WorkspaceConfig, true) == 0)
                {
                    ZwWorkSpaceConfig config = new ZwWorkSpaceConfig();
                    // When the attribute is absent, the flag keeps the default given by
                    // ZwWorkSpaceConfig.
                    if (pItem.Attributes[ACAD_Display] != null)
                    {
                        config.bDisplay = string.Compare(pItem.Attributes[ACAD_Display].Value.ToString(), "true", true) == 0 ? true : false;
                    }
                    if (pItem.Attributes[ACAD_myWorkspace] != null)
                    {
                        config.bMyWorkspace = string.Compare(pItem.Attributes[ACAD_myWorkspace].Value.ToString(), "true", true) == 0 ? true : false;
                    }
                    // A missing UID becomes an empty string rather than null, so the writer can
                    // assign it directly.
                    config.sUID = pItem.Attributes[ACAD_UID] == null ? string.Empty : pItem.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pItem, ref config.mdVer);
                    GetName(pItem, ref config.Name);
                    m_WorkSpaceConfig.Add(config);
                }
            }
            return true;
        }
        /// <summary>
        /// Reads one workspace. Its layout attributes are kept as raw strings, with an empty string
        /// when absent. Its five sub-sections are then read in the same order WriteWorkSpaceRoot
        /// emits them.
        /// </summary>
        protected bool Workspace(XmlNode pParent)
        {
            // This repeats the caller's name check, so the method also rejects a wrongly named
            // node when called directly.
            if (string.Compare(ACAD_Workspace,pParent.Name,true)!=0)
            {
                return false;
            }
            ZwWorkSpaceInfo Cspace = new ZwWorkSpaceInfo();
            Cspace.StartOn = pParent.Attributes[ACAD_StartOn] == null ? string.Empty : pParent.Attributes[ACAD_StartOn].Value.ToString();
            Cspace.ScrollBars = pParent.Attributes[ACAD_ScrollBars] == null ? string.Empty : pParent.Attributes[ACAD_ScrollBars].Value.ToString();
            Cspace.ScreenMenus = pParent.Attributes[ACAD_ScreenMenus] == null ? string.Empty : pParent.Attributes[ACAD_ScreenMenus].Value.ToString();
            Cspace.StatusBar = pParent.Attributes[ACAD_StatusBar] == null ? string.Empty : pParent.Attributes[ACAD_StatusBar].Value.ToString();
            Cspace.NavigationBar = pParent.Attributes[ACAD_NavigationBar] == null ? string.Empty : pParent.Attributes[ACAD_NavigationBar].Value.ToString();
            Cspace.MenuBar = pParent.Attributes[ACAD_MenuBar] == null ? string.Empty : pParent.Attributes[ACAD_MenuBar].Value.ToString();
            Cspace.LayoutModelTabs = pParent.Attributes[ACAD_LayoutModelTabs] == null ? string.Empty : pParent.Attributes[ACAD_LayoutModelTabs].Value.ToString();
            Cspace.DefaultWorkspace = pParent.Attributes[ACAD_DefaultWorkspace] == null ? string.Empty : pParent.Attributes[ACAD_DefaultWorkspace].Value.ToString();
            Cspace.UID = pParent.Attributes[ACAD_UID] == null ? string.Empty : pParent.Attributes[ACAD_UID].Value.ToString();
            // The back reference lets the workspace info reach the file object that loaded it.
            Cspace.m_pCuiFile = this;
            GetMDRev(pParent, ref Cspace.ModifiedRev);
            GetName(pParent, ref Cspace.Name);
            // Each section reader uses SelectSingleNode on its root name, so only the first
            // matching section is read, and a missing section leaves that list empty.
            WSPop(pParent, Cspace);
            WSToolbar(pParent, Cspace);
            WSQuickAccessToolbarRoot(pParent, Cspace);
            WSESWRoot(pParent, Cspace);
            WSRibbonRoot(pParent, Cspace);
            m_WorkSpaceInfo.Add(Cspace);
            return true;
        }
        /// <summary>
        /// Each child of WSPopRoot becomes one ZwWSPop, whatever its element name. Integer
        /// attributes go through int.Parse, so a non-numeric value throws a FormatException that
        /// nothing in this reader chain catches.
        /// </summary>
        protected bool WSPop(XmlNode pParent,ZwWorkSpaceInfo space)
        {
            XmlNode pPop = pParent.SelectSingleNode(ACAD_WSPopRoot);
            if (pPop != null)
            {
                foreach (XmlNode pNode in pPop.ChildNodes)
                {
                    ZwWSPop pusWs = new ZwWSPop();
                    pusWs.MenuGroup = pNode.Attributes[ACAD_MenuGroup] == null ? string.Empty : pNode.Attributes[ACAD_MenuGroup].Value.ToString();
                    pusWs.pUID = pNode.Attributes[ACAD_pUID] == null ? string.Empty : pNode.Attributes[ACAD_pUID].Value.ToString();
                    // An absent Display attribute becomes -1, and the writer later emits "-1" for
                    // it.
                    pusWs.Display = pNode.Attributes[ACAD_Display] == null ? -1 : int.Parse(pNode.Attributes[ACAD_Display].Value.ToString());
                    pusWs.UID = pNode.Attributes[ACAD_UID] == null ? string.Empty : pNode.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pNode, ref pusWs.mdVer);
                    space.pop.Add(pusWs);
                }
            }
            return true;
        }
        /// <summary>
        /// This follows the same per-child pattern as WSPop. The position and docking numbers are
        /// parsed as integers, and each one becomes -1 when its attribute is missing.
        /// </summary>
        protected bool WSToolbar(XmlNode pParent, ZwWorkSpaceInfo space)
        {
            XmlNode pToolbar = pParent.SelectSingleNode(ACAD_WSToolbarRoot);
            if (pToolbar != null)
            {
                foreach (XmlNode pNode in pToolbar.ChildNodes)
                {
                    ZwWSToolbar tool = new ZwWSToolbar();
                    tool.MenuGroup = pNode.Attributes[ACAD_MenuGroup] == null ? string.Empty : pNode.Attributes[ACAD_MenuGroup].Value.ToString();
                    tool.pUID = pNode.Attributes[ACAD_pUID] == null ? string.Empty : pNode.Attributes[ACAD_pUID].Value.ToString();
                    tool.Display = pNode.Attributes[ACAD_Display] == null ? -1 : int.Parse(pNode.Attributes[ACAD_Display].Value.ToString());
                    tool.ToolbarOrient = pNode.Attributes[ACAD_ToolbarOrient] == null ? string.Empty : pNode.Attributes[ACAD_ToolbarOrient].Value.ToString();
                    tool.xval = pNode.Attributes[ACAD_xval] == null ? -1 : int.Parse(pNode.Attributes[ACAD_xval].Value.ToString());
                    tool.yval = pNode.Attributes[ACAD_yval] == null ? -1 : int.Parse(pNode.Attributes[ACAD_yval].Value.ToString());
                    tool.rows = pNode.Attributes[ACAD_rows] == null ? -1 : int.Parse(pNode.Attributes[ACAD_rows].Value.ToString());
                    tool.dockrow = pNode.Attributes[ACAD_dockrow] == null ? -1 : int.Parse(pNode.Attributes[ACAD_dockrow].Value.ToString());
                    tool.dockcolumn = pNode.Attributes[ACAD_dockcolumn] == null ? -1 : int.Parse(pNode.Attributes[ACAD_dockcolumn].Value.ToString());
                    tool.UID = pNode.Attributes[ACAD_UID] == null ? string.Empty : pNode.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pNode, ref tool.mdVer);
                    space.toolbar.Add(tool);
                }
            }
            return true;
        }
        /// <summary>
        /// Reads the workspace's toolbar references. All four fields are strings, so no parsing can
        /// fail here.
        /// </summary>
        protected bool WSQuickAccessToolbarRoot(XmlNode pParent, ZwWorkSpaceInfo space)
        {
            XmlNode pQAT = pParent.SelectSingleNode(ACAD_WSQuickAccessToolbarRoot);
            if (pQAT!=null)
            {
                foreach (XmlNode pNode in pQAT.ChildNodes)
                {
                    ZwWSQuickAccessToolbarReference pRef = new ZwWSQuickAccessToolbarReference();
                    pRef.MenuGroup = pNode.Attributes[ACAD_MenuGroup] == null ? string.Empty : pNode.Attributes[ACAD_MenuGroup].Value.ToString();
                    pRef.ToolbarId = pNode.Attributes[ACAD_ToolbarId] == null ? string.Empty : pNode.Attributes[ACAD_ToolbarId].Value.ToString();
                    pRef.Orientation = pNode.Attributes[ACAD_Orientation] == null ? string.Empty : pNode.Attributes[ACAD_Orientation].Value.ToString();
                    pRef.UID = pNode.Attributes[ACAD_UID] == null ? string.Empty : pNode.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pNode, ref pRef.mdVer);
                    space.qat.Add(pRef);
                }
            }
            return true;
        }
        /// <summary>
        /// Reads each WSESW child. Display, DockFloat, Orientation, AllowDock, AutoHide and
        /// UseTransparency stay raw strings, and only the geometry and CommandPosition values are
        /// parsed as integers, with -1 when absent.
        /// </summary>
        protected bool WSESWRoot(XmlNode pParent, ZwWorkSpaceInfo space)
        {
            XmlNode pESW = pParent.SelectSingleNode(ACAD_WSESWRoot);
            if (pESW!=null)
            {
                foreach (XmlNode pNode in pESW.ChildNodes)
                {
                    ZwWSESW pRef = new ZwWSESW();
                    // Display here is a string, while the Display of WSPop and WSToolbar is an
                    // int.
                    pRef.Display = pNode.Attributes[ACAD_Display] == null ? string.Empty : pNode.Attributes[ACAD_Display].Value.ToString();
                    pRef.DockFloat = pNode.Attributes[ACAD_DockFloat] == null ? string.Empty : pNode.Attributes[ACAD_DockFloat].Value.ToString();
                    pRef.Orientation = pNode.Attributes[ACAD_Orientation] == null ? string.Empty : pNode.Attributes[ACAD_Orientation].Value.ToString();
                    pRef.AllowDock = pNode.Attributes[ACAD_AllowDock] == null ? string.Empty : pNode.Attributes[ACAD_AllowDock].Value.ToString();
                    pRef.AutoHide = pNode.Attributes[ACAD_AutoHide] == null ? string.Empty : pNode.Attributes[ACAD_AutoHide].Value.ToString();
                    pRef.UseTransparency = pNode.Attributes[ACAD_UseTransparency] == null ? string.Empty : pNode.Attributes[ACAD_UseTransparency].Value.ToString();
                    pRef.xval = pNode.Attributes[ACAD_xval] == null ? -1 : int.Parse(pNode.Attributes[ACAD_xval].Value.ToString());
                    pRef.yval = pNode.Attributes[ACAD_yval] == null ? -1 : int.Parse(pNode.Attributes[ACAD_yval].Value.ToString());
                    pRef.Height = pNode.Attributes[ACAD_Height] == null ? -1 : int.Parse(pNode.Attributes[ACAD_Height].Value.ToString());
                    pRef.Width = pNode.Attributes[ACAD_Width] == null ? -1 : int.Parse(pNode.Attributes[ACAD_Width].Value.ToString());
                    pRef.dockxval = pNode.Attributes[ACAD_dockxval] == null ? -1 : int.Parse(pNode.Attributes[ACAD_dockxval].Value.ToString());
                    pRef.dockyval = pNode.Attributes[ACAD_dockyval] == null ? -1 : int.Parse(pNode.Attributes[ACAD_dockyval].Value.ToString());
                    pRef.dockwidth = pNode.Attributes[ACAD_dockwidth] == null ? -1 : int.Parse(pNode.Attributes[ACAD_dockwidth].Value.ToString());
                    pRef.dockheight = pNode.Attributes[ACAD_dockheight] == null ? -1 : int.Parse(pNode.Attributes[ACAD_dockheight].Value.ToString());
                    pRef.DefaultGroup = pNode.Attributes[ACAD_DefaultGroup] == null ? string.Empty : pNode.Attributes[ACAD_DefaultGroup].Value.ToString();
                    pRef.ClassName = pNode.Attributes[ACAD_ClassName] == null ? string.Empty : pNode.Attributes[ACAD_ClassName].Value.ToString();
                    pRef.CommandName = pNode.Attributes[ACAD_CommandName] == null ? string.Empty : pNode.Attributes[ACAD_CommandName].Value.ToString();
                    pRef.CommandPosition = pNode.Attributes[ACAD_CommandPosition] == null ? -1 : int.Parse(pNode.Attributes[ACAD_CommandPosition].Value.ToString());
                    pRef.UID = pNode.Attributes[ACAD_UID] == null ? string.Empty : pNode.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pNode, ref pRef.mdVer);
                    GetName(pNode, ref pRef.Name);
                    space.esw.Add(pRef);
                }
            }
            return true;
        }
        /// <summary>
        /// Fills the ribbon object that already belongs to the workspace instead of creating a new
        /// one, so a workspace without a WSRibbonRoot keeps that object's defaults.
        /// </summary>
        protected bool WSRibbonRoot(XmlNode pParent, ZwWorkSpaceInfo space)
        {
            XmlNode pRibbon = pParent.SelectSingleNode(ACAD_WSRibbonRoot);
            if (pRibbon!=null)
            {
                ZwWSRibbon rub = space.ribbon;
                rub.AutoHideMode = pRibbon.Attributes[ACAD_AutoHideMode] == null ? string.Empty : pRibbon.Attributes[ACAD_AutoHideMode].Value.ToString();
                rub.LockMode = pRibbon.Attributes[ACAD_LockMode] == null ? string.Empty : pRibbon.Attributes[ACAD_LockMode].Value.ToString();
                // Each boolean is true only when its attribute exists and reads "true" in any
                // case. A missing attribute or any other text gives false.
                if (pRibbon.Attributes[ACAD_ShowPanelTitleInHorizontalOrientation]!=null && string.Compare(pRibbon.Attributes[ACAD_ShowPanelTitleInHorizontalOrientation].Value.ToString(),"true",true)==0)
                {
                    rub.ShowPanelTitleInHorizontalOrientation=true;
                }
                else
                {
                    rub.ShowPanelTitleInHorizontalOrientation = false;
                }
                if (pRibbon.Attributes[ACAD_ShowPanelTitleInVerticalOrientation] != null && string.Compare(pRibbon.Attributes[ACAD_ShowPanelTitleInVerticalOrientation].Value.ToString(),"true",true)==0)
                {
                    rub.ShowPanelTitleInVerticalOrientation=true;
                }
                else
                {
                    rub.ShowPanelTitleInVerticalOrientation = false;
                }
                GetMDRev(pRibbon, ref rub.ModifiedRev);

                // SelectNodes with a bare name matches only direct children with exactly this
                // name, so tab references nested deeper are not read.
                foreach (XmlNode pTab in pRibbon.SelectNodes(ACAD_WSRibbonTabSourceReference))
                {
                    ZwWSRibbonTabSourceReference pTabRef = new ZwWSRibbonTabSourceReference();
                    pTabRef.MenuGroup = pTab.Attributes[ACAD_MenuGroup] == null ? string.Empty : pTab.Attributes[ACAD_MenuGroup].Value.ToString();
                    pTabRef.TabId = pTab.Attributes[ACAD_TabId] == null ? string.Empty : pTab.Attributes[ACAD_TabId].Value.ToString();
                    if (pTab.Attributes[ACAD_Show] != null && string.Compare(pTab.Attributes[ACAD_Show].Value.ToString(),"true",true)==0)
                    {
                        pTabRef.Show = true;
                    }
                    else
                    {
                        pTabRef.Show = false;
                    }
                    if (pTab.Attributes[ACAD_IsActive] != null && string.Compare(pTab.Attributes[ACAD_IsActive].Value.ToString(), "true", true) == 0)
                    {
                        pTabRef.IsActive = true;
                    }
                    else
                    {
                        pTabRef.IsActive = false;
                    }
                    pTabRef.UID = pTab.Attributes[ACAD_UID] == null ? string.Empty : pTab.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pTab, ref pTabRef.ModifiedRev);
                    // Panel references are collected per tab, keeping document order, because the
                    // writer emits them in list order.
                    foreach (XmlNode pPanel in pTab.SelectNodes(ACAD_WSRibbonPanelSourceReference))
                    {
                        ZwWSRibbonPanelSourceReference pRef = new ZwWSRibbonPanelSourceReference();
                        pRef.PanelId = pPanel.Attributes[ACAD_PanelId] == null ? string.Empty : pPanel.Attributes[ACAD_PanelId].Value.ToString();
                        pRef.Orientation = pPanel.Attributes[ACAD_Orientation] == null ? string.Empty : pPanel.Attributes[ACAD_Orientation].Value.ToString();
                        if (pPanel.Attributes[ACAD_Show] != null && string.Compare(pPanel.Attributes[ACAD_Show].Value.ToString(),"true",true)==0)
                        {
                            pRef.Show = true;
                        }
                        else
                        {
                            pRef.Show = false;
                        }
                        // Floating group, order and resize order are parsed as integers with -1
                        // when absent, while FloatingOrientation stays a string.
                        pRef.xval = pPanel.Attributes[ACAD_xval] == null ? -1 : int.Parse(pPanel.Attributes[ACAD_xval].Value.ToString());
                        pRef.yval = pPanel.Attributes[ACAD_yval] == null ? -1 : int.Parse(pPanel.Attributes[ACAD_yval].Value.ToString());
                        pRef.FloatingGroup = pPanel.Attributes[ACAD_FloatingGroup] == null ? -1 : int.Parse(pPanel.Attributes[ACAD_FloatingGroup].Value.ToString());
                        pRef.FloatingOrder = pPanel.Attributes[ACAD_FloatingOrder] == null ? -1 : int.Parse(pPanel.Attributes[ACAD_FloatingOrder].Value.ToString());
                        pRef.FloatingOrientation = pPanel.Attributes[ACAD_FloatingOrientation] == null ? string.Empty : pPanel.Attributes[ACAD_FloatingOrientation].Value.ToString();
                        pRef.PanelResizeOrder = pPanel.Attributes[ACAD_PanelResizeOrder] == null ? -1 : int.Parse(pPanel.Attributes[ACAD_PanelResizeOrder].Value.ToString());
                        pRef.UID = pPanel.Attributes[ACAD_UID] == null ? string.Empty : pPanel.Attributes[ACAD_UID].Value.ToString();
                        GetMDRev(pPanel, ref pRef.ModifiedRev);
                        pTabRef.lstPanel.Add(pRef);
                    }
                    rub.lstTab.Add(pTabRef);
                }
            }
            return true;
        }
        /// <summary>
        /// Copies the three integers from the first ModifiedRev child into mdRev. When that child
        /// is missing, mdRev is left untouched. When only an attribute is missing, that value
        /// becomes -1. Example: a child with only MajorVersion="3" yields 3, -1, -1.
        /// </summary>
        protected void  GetMDRev(XmlNode pParent, ref MDVersion mdRev)
        {
            // This relative XPath looks only at direct children of pParent, so a ModifiedRev
            // nested deeper is not picked up.
            XmlNode pMD = pParent.SelectSingleNode(ACAD_ModifiedRev);
            if (pMD != null)
            {
                // int.Parse throws on non-numeric text, and that exception propagates out of every
                // reader that calls this helper.
                mdRev.iMajorVersion = pMD.Attributes[ACAD_MajorVersion] == null ? -1 : int.Parse(pMD.Attributes[ACAD_MajorVersion].Value.ToString());
                mdRev.iMinorVersion = pMD.Attributes[ACAD_MinorVersion] == null ? -1 : int.Parse(pMD.Attributes[ACAD_MinorVersion].Value.ToString());
                mdRev.iUserVersion = pMD.Attributes[ACAD_UserVersion] == null ? -1 : int.Parse(pMD.Attributes[ACAD_UserVersion].Value.ToString());
            }
        }
        /// <summary>
        /// This works like GetMDRev but reads the Revision child. Only MenuGroup uses it, for
        /// macros.
        /// </summary>
        protected void  GetRev(XmlNode pParent, ref MDVersion mdRev)
        {
            XmlNode pMD = pParent.SelectSingleNode(ACAD_Revision);
            if (pMD != null)
            {
                mdRev.iMajorVersion = pMD.Attributes[ACAD_MajorVersion] == null ? -1 : int.Parse(pMD.Attributes[ACAD_MajorVersion].Value.ToString());
                mdRev.iMinorVersion = pMD.Attributes[ACAD_MinorVersion] == null ? -1 : int.Parse(pMD.Attributes[ACAD_MinorVersion].Value.ToString());
                mdRev.iUserVersion = pMD.Attributes[ACAD_UserVersion] == null ? -1 : int.Parse(pMD.Attributes[ACAD_UserVersion].Value.ToString());
            }
        }
        /// <summary>
        /// Reads the first TooltipTitle child. Here xlate is kept as raw text, unlike NameInfo
        /// where it becomes a bool. A missing child leaves title unchanged.
        /// </summary>
        protected void GetToolTipTitle(XmlNode pParent,ref ZwToolTipTitle title)
        {
            XmlNode ptttle = pParent.SelectSingleNode(ACAD_TooltipTitle);
            if (ptttle!=null)
            {
                // The writers in this class do not emit TooltipTitle; this value is only held on
                // the element after parsing.
                title.xlate = ptttle.Attributes[ACAD_xlate] == null ? string.Empty : ptttle.Attributes[ACAD_xlate].Value.ToString();
                title.UID = ptttle.Attributes[ACAD_UID] == null ? string.Empty : ptttle.Attributes[ACAD_UID].Value.ToString();
                title.Text = ptttle.InnerText;
            }
        }
        /// <summary>
        /// Reads the first Name child into a NameInfo: the xlate flag, the UID (empty when absent)
        /// and the text. A missing Name child leaves the NameInfo unchanged.
        /// </summary>
        protected void GetName(XmlNode pParent, ref NameInfo name)
        {
            XmlNode pName = pParent.SelectSingleNode(ACAD_Name);
            if (pName != null)
            {
                // Without an xlate attribute, bxLate keeps its previous value instead of being
                // reset to false.
                if (pName.Attributes[ACAD_xlate] != null)
                {
                    name.bxLate = string.Compare(pName.Attributes[ACAD_xlate].Value.ToString(), "true", true) == 0 ? true : false;
                }
                name.sUID = pName.Attributes[ACAD_UID] == null ? string.Empty : pName.Attributes[ACAD_UID].Value.ToString();
                // InnerText joins the text of all descendants, so markup inside Name is flattened
                // to plain text.
                name.sText = pName.InnerText;
            }
        }
        /// <summary>
        /// Reads the macro part. Each child of the root becomes a macro group, whatever its name,
        /// and each attributed grandchild becomes a macro, kept only when it has a command.
        /// Existing groups are cleared before validation, so a failed load leaves the macro group
        /// empty.
        /// </summary>
        protected bool MenuGroup()
        {
            if (m_MenuGroup==null)
            {
                m_MenuGroup = new ZwMenuGroup();
            }
            // The clear runs before the file check on purpose: a missing file must not leave
            // macros from an earlier load.
            m_MenuGroup.MacroGroup.Clear();
            if (!IsValid(m_strMenuGroupFile)||m_pRoot==null)
            {
                return false;
            }
            // These root attributes are read into fields here, but WriteMenuGroup writes only Name
            // and DisplayName back.
            m_MenuGroup.xsi = m_pRoot.Attributes[ACAD_xsi] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsi].Value.ToString();
            m_MenuGroup.xsd = m_pRoot.Attributes[ACAD_xsd] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsd].Value.ToString();
            m_MenuGroup.Name = m_pRoot.Attributes[ACAD_Name] == null ? string.Empty : m_pRoot.Attributes[ACAD_Name].Value.ToString();
            m_MenuGroup.DisplayName = m_pRoot.Attributes[ACAD_DisplayName] == null ? string.Empty : m_pRoot.Attributes[ACAD_DisplayName].Value.ToString();
            // Every macro is tagged with the container file's name without its extension, not with
            // the part file's name.
            string sFileName = Path.GetFileNameWithoutExtension(m_strFileName);
            // Every root child is treated as a group. Even a group that ends up with no macros is
            // added, at the end of the loop.
            foreach (XmlNode pItem in m_pRoot.ChildNodes)
            {
                ZwMacroGroup pGroup = new ZwMacroGroup();
                pGroup.Name = pItem.Attributes[ACAD_Name] == null ? string.Empty : pItem.Attributes[ACAD_Name].Value.ToString();
                pGroup.Citizen = pItem.Attributes[ACAD_Citizen] == null ? string.Empty : pItem.Attributes[ACAD_Citizen].Value.ToString();
                // Text and comment children have a null Attributes collection, so this test skips
                // them and handles only element children.
                foreach (XmlNode pChild in pItem.ChildNodes)
                {
                    // Only element nodes expose an attribute collection, so this check is what
                    // limits parsing to elements.
                    if (pChild.Attributes!=null)
                    {
                        ZwMenuMacro pMacro = new ZwMenuMacro();
                        pMacro.UID =pChild.Attributes[ACAD_UID] == null ? string.Empty : pChild.Attributes[ACAD_UID].Value.ToString();
                        // All sub-children of one MenuMacro write into the same pMacro.Macro
                        // object, so when there are several, later ones overwrite the earlier
                        // ones' fields.
                        foreach (XmlNode pSubChild in pChild.ChildNodes)
                        {
                            ZwMacro macro = pMacro.Macro;
                            macro.type = pSubChild.Attributes[ACAD_type] == null ? string.Empty : pSubChild.Attributes[ACAD_type].Value.ToString();
                            macro.sSource = sFileName;
                            GetRev(pSubChild, ref macro.Revision);
                            GetMDRev(pSubChild, ref macro.ModifiedRev);
                            GetName(pSubChild, ref macro.Name);
                            XmlNode pCommand = pSubChild.SelectSingleNode(ACAD_Command);
                            macro.Command = pCommand == null ? string.Empty : pCommand.InnerText;
                            if (string.IsNullOrEmpty(macro.Command))
                            {
                                break;
                            }
                            pCommand = pSubChild.SelectSingleNode(ACAD_HelpString);
                            if (pCommand != null)
                            {
                                // The xlate flag is true only for "true" in any case. Without the
                                // attribute it is set to false, not left at its default.
                                if (pCommand.Attributes[ACAD_xlate] != null && string.Compare(pCommand.Attributes[ACAD_xlate].Value.ToString(), "true", true) == 0)
                                {
                                    macro.HelpString.xlate = true;
                                }
                                else
                                {
                                    macro.HelpString.xlate = false;
                                }
                                macro.HelpString.UID = pCommand.Attributes[ACAD_UID] == null ? string.Empty : pCommand.Attributes[ACAD_UID].Value.ToString();
                                macro.HelpString.sText = pCommand.InnerText;
                            }
                            pCommand = pSubChild.SelectSingleNode(ACAD_CLICommand);
                            if (pCommand != null)
                            {
                                if (pCommand.Attributes[ACAD_xlate] != null && string.Compare(pCommand.Attributes[ACAD_xlate].Value.ToString(), "true", true) == 0)
                                {
                                    macro.CLICommand.xlate = true;
                                }
                                else
                                {
                                    macro.CLICommand.xlate = false;
                                }
                                macro.CLICommand.UID = pCommand.Attributes[ACAD_UID] == null ? string.Empty : pCommand.Attributes[ACAD_UID].Value.ToString();
                                macro.CLICommand.sText = pCommand.InnerText;
                            }
                            pCommand = pSubChild.SelectSingleNode(ACAD_ToolTip);
                            // HelpTopic is reset to empty when the ToolTip element or its
                            // HelpTopic attribute is missing, so no stale value survives.
                            if (pCommand != null && pCommand.Attributes[ACAD_HelpTopic] != null)
                            {
                                macro.ToolTip.HelpTopic = pCommand.Attributes[ACAD_HelpTopic].Value.ToString();
                            }
                            else
                                macro.ToolTip.HelpTopic = string.Empty;
                            // The image names are assigned only when their elements exist;
                            // otherwise the macro keeps the default values of ZwMacro.
                            pCommand = pSubChild.SelectSingleNode(ACAD_SmallImage);
                            if (pCommand!=null)
                            {
                                macro.sSmallImage = pCommand.InnerText;
                            }
                            pCommand = pSubChild.SelectSingleNode(ACAD_LargeImage);
                            if (pCommand != null)
                            {
                                macro.sLargeImage = pCommand.InnerText;
                            }
                        }
                        // This is the only filter on macros: one whose Command is empty after
                        // parsing is not added to the group.
                        if (!string.IsNullOrEmpty(pMacro.Macro.Command))
                        {
                            pGroup.Macros.Add(pMacro);
                        }
                    }
                }
                // The group is added even when it has no macros left after filtering.
                m_MenuGroup.MacroGroup.Add(pGroup);
            }
            return true;
        }
        /// <summary>
        /// Reads the quick access toolbar part. Each QuickAccessToolbar child becomes a toolbar,
        /// and its items are recognised by four element names. m_QAT is created if null and its
        /// list is cleared before validation, so a failed load leaves it empty.
        /// </summary>
        protected bool QAT()
        {
            if (m_QAT==null)
            {
                m_QAT = new ZwQuickAccessToolbarRoot();
            }
            // Only the toolbar list is cleared; xsi and xsd keep their previous values until the
            // root is read below.
            m_QAT.qat.Clear();
            if (!IsValid(m_strQATFile) || m_pRoot == null)
            {
                return false;
            }
            m_QAT.xsi = m_pRoot.Attributes[ACAD_xsi] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsi].Value.ToString();
            m_QAT.xsd = m_pRoot.Attributes[ACAD_xsd] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsd].Value.ToString();
            // Only direct children named exactly QuickAccessToolbar are read; any other root child
            // is ignored.
            foreach (XmlNode qatNode in m_pRoot.SelectNodes(ACAD_QuickAccessToolbar))
            {
                ZwQuickAccessToolbar cqat = new ZwQuickAccessToolbar();
                cqat.UID = qatNode.Attributes[ACAD_UID] == null ? string.Empty : qatNode.Attributes[ACAD_UID].Value.ToString();
                GetMDRev(qatNode, ref cqat.ModifiedRev);
                XmlNode pAlias = qatNode.SelectSingleNode(ACAD_Alias);
                if (pAlias!=null)
                {
                    cqat.Alias = pAlias.InnerText;
                }
                GetName(qatNode, ref cqat.Name);
                // ModifiedRev, Name and Alias children fall through every branch below and are
                // skipped, because they were already read above.
                foreach (XmlNode pItem in qatNode.ChildNodes)
                {
                    // Standard items and separators become plain items. Split and command buttons
                    // become ZwQuickAccessToolbarStandardItem2 holding a fully parsed element, and
                    // WriteQAT tells the two apart by their runtime type.
                    if (string.Compare(pItem.Name,ACAD_QuickAccessToolbarStandardItem,true)==0)
                    {
                        ZwQuickAccessToolbarStandardItem item = new ZwQuickAccessToolbarStandardItem();
                        item.UID = pItem.Attributes[ACAD_UID] == null ? string.Empty : pItem.Attributes[ACAD_UID].Value.ToString();
                        item.Id = pItem.Attributes[ACAD_Id] == null ? string.Empty : pItem.Attributes[ACAD_Id].Value.ToString();
                        GetMDRev(pItem, ref item.ModifiedRev);

                        cqat.Items.Add(item);
                    }
                    else if (string.Compare(pItem.Name, ACAD_RibbonSplitButton, true) == 0)
                    {
                        // Parsing through GetSubElemetn resolves the button's MenuMacroID to a
                        // command name, so the macro group should already be loaded.
                        ZwQuickAccessToolbarStandardItem2 item = new ZwQuickAccessToolbarStandardItem2();
                        ZwRibbonElement pEle = GetSubElemetn(pItem);
                        item.element = pEle;
                        cqat.Items.Add(item);
                    }
                    else if (string.Compare(pItem.Name, ACAD_AcRibbonSeparator, true) == 0)
                    {
                        // A separator is stored as a plain item too, and only SeparatorStyle marks
                        // it apart from a standard item. WriteQAT picks the output element name
                        // from Id.
                        ZwQuickAccessToolbarStandardItem item = new ZwQuickAccessToolbarStandardItem();
                        item.UID = pItem.Attributes[ACAD_UID] == null ? string.Empty : pItem.Attributes[ACAD_UID].Value.ToString();
                        item.Id = pItem.Attributes[ACAD_Id] == null ? string.Empty : pItem.Attributes[ACAD_Id].Value.ToString();
                        item.SeparatorStyle = pItem.Attributes[ACAD_SeparatorStyle] == null ? string.Empty : pItem.Attributes[ACAD_SeparatorStyle].Value.ToString();
                        GetMDRev(pItem, ref item.ModifiedRev);

                        cqat.Items.Add(item);
                    } 
                    else if (string.Compare(pItem.Name, ACAD_RibbonCommandButton, true) == 0)
                    {
                        ZwQuickAccessToolbarStandardItem2 item = new ZwQuickAccessToolbarStandardItem2();
                        ZwRibbonElement pEle = GetSubElemetn(pItem);
                        item.element = pEle;
                        cqat.Items.Add(item);
                    }
                }
                m_QAT.qat.Add(cqat);
            }
            return true;
        }
        /// <summary>
        /// Reads the ribbon part and dispatches panel, tab and selector collections by name. The
        /// three lists are appended to and are cleared only by Load, so a second call without Load
        /// adds a second copy of every entry.
        /// </summary>
        protected bool RibbonRoot()
        {
            if (!IsValid(m_strRibbonRootFile) || m_pRoot == null)
            {
                return false;
            }
            // Collections are handled in document order, but each goes to its own list, so their
            // relative order in the file does not matter.
            foreach (XmlNode pChild in m_pRoot.ChildNodes)
            {
                if (string.Compare(pChild.Name, ACAD_RibbonPanelSourceCollection, true) == 0)
                {
                    GetPanel(pChild);
                }
                else if (string.Compare(pChild.Name, ACAD_RibbonTabSourceCollection, true) == 0)
                {
                    GetTab(pChild);
                }
                else if (string.Compare(pChild.Name, ACAD_RibbonTabSelectors, true) == 0)
                {
                    GetContextTab(pChild);
                }
            }
            return true;
        }
        /// <summary>
        /// Reads each panel source. Its rows are split around the first RibbonPanelBreak: each
        /// RibbonRow before the break becomes one sub-element of Row1, and each one after it
        /// becomes its own ZwRibbonRow in Row2. Example: Row, Row, Break, Row gives Row1 with two
        /// elements and Row2 with one single-element row.
        /// </summary>
        protected void GetPanel(XmlNode pPanelRoot)
        {
            foreach (XmlNode pPanel in pPanelRoot.ChildNodes)
            {
                ZwRibbonPanelSource pPanelSource = new ZwRibbonPanelSource();
                pPanelSource.UID = pPanel.Attributes[ACAD_UID] == null ? string.Empty : pPanel.Attributes[ACAD_UID].Value.ToString();
                pPanelSource.Text = pPanel.Attributes[ACAD_AttrText] == null ? string.Empty : pPanel.Attributes[ACAD_AttrText].Value.ToString();
                if (pPanel.Attributes[ACAD_HiddenInEditor] != null && string.Compare(pPanel.Attributes[ACAD_HiddenInEditor].Value.ToString(), "true", true) == 0)
                {
                    pPanelSource.HiddenInEditor = true;
                }
                else
                {
                    pPanelSource.HiddenInEditor = false;
                }
                // The flag flips only on a RibbonPanelBreak, so a panel without one puts every row
                // into Row1.
                bool bRow1 = true;
                foreach (XmlNode item in pPanel.ChildNodes)
                {
                    // Children are matched in document order, so a second DialogBoxLauncher or
                    // Alias overwrites the first.
                    if (string.Compare(item.Name, ACAD_ModifiedRev, true) == 0)
                    {
                        // This passes the panel node rather than the matched child. GetMDRev looks
                        // up the panel's first ModifiedRev child, which is the same element.
                        GetMDRev(pPanel, ref pPanelSource.ModifiedRev);
                    }
                    else if (string.Compare(item.Name, ACAD_Name, true) == 0)
                    {
                        GetName(pPanel, ref pPanelSource.Name);
                    }
                    else if (string.Compare(item.Name, ACAD_DialogBoxLauncher, true) == 0)
                    {
                        GetDlgLauncher(item, ref pPanelSource.DialogBoxLauncher);
                    }
                    else if (string.Compare(item.Name, ACAD_Alias, true) == 0)
                    {
                        pPanelSource.Alias = item.InnerText;
                    }
                    else if (string.Compare(item.Name, ACAD_RibbonRow, true) == 0)
                    {
                        // Row1 is one shared row holding every pre-break element, while Row2 gets
                        // a new wrapper per row. WritePanleSourceCollection depends on this split.
                        if (bRow1)
                        {
                            pPanelSource.Row1.SubElements.Add(GetSubElemetn(item));
                        }
                        else
                        {
                            // Each Row2 wrapper holds exactly one element, which is why
                            // WriteRibbonRow(ZwRibbonRow) writes only SubElements[0].
                            ZwRibbonRow  pZwRow = new ZwRibbonRow();
                            pZwRow.SubElements.Add(GetSubElemetn(item));
                            pPanelSource.Row2.Add(pZwRow);
                        }
                    }
                    else if (string.Compare(item.Name, ACAD_RibbonPanelBreak, true) == 0)
                    {
                        // The break's fields are stored on the panel itself. If a panel has
                        // several breaks, the last one's UID and Id are kept.
                        pPanelSource.panelBreak.UID = item.Attributes[ACAD_UID] == null ? string.Empty : item.Attributes[ACAD_UID].Value.ToString();
                        pPanelSource.panelBreak.Id = item.Attributes[ACAD_Id] == null ? string.Empty : item.Attributes[ACAD_Id].Value.ToString();
                        GetMDRev(item, ref pPanelSource.panelBreak.ModifiedRev);
                        // All RibbonRow children after this point go to Row2.
                        bRow1 = false;
                    }
                }
                // Every child of the collection becomes a panel, whatever its element name.
                m_Panels.Add(pPanelSource);
            }
        }
        /// <summary>
        /// Reads each tab source: its attributes, revision, name, alias and panel references. Every
        /// child of the collection is treated as a tab.
        /// </summary>
        protected void GetTab(XmlNode pTabRoot)
        {
            foreach (XmlNode pTabNode in pTabRoot.ChildNodes)
            {
                ZwRibbonTabSource cTabSource = new ZwRibbonTabSource();
                cTabSource.Text = pTabNode.Attributes[ACAD_AttrText] == null ? string.Empty : pTabNode.Attributes[ACAD_AttrText].Value.ToString();
                cTabSource.UID = pTabNode.Attributes[ACAD_UID] == null ? string.Empty : pTabNode.Attributes[ACAD_UID].Value.ToString();
                cTabSource.KeyTip = pTabNode.Attributes[ACAD_KeyTip] == null ? string.Empty : pTabNode.Attributes[ACAD_KeyTip].Value.ToString();
                cTabSource.DisplayType = pTabNode.Attributes[ACAD_DisplayType] == null ? string.Empty : pTabNode.Attributes[ACAD_DisplayType].Value.ToString();
                GetMDRev(pTabNode, ref cTabSource.ModifiedRev);
                GetName(pTabNode, ref cTabSource.Name);
                XmlNode pAlias = pTabNode.SelectSingleNode(ACAD_Alias);
                if (pAlias != null)
                {
                    cTabSource.Alias = pAlias.InnerText;
                }
                // Panel references keep document order, which the writer preserves and which sets
                // their order on the tab.
                foreach (XmlNode pPanel in pTabNode.SelectNodes(ACAD_RibbonPanelSourceReference))
                {
                    ZwRibbonPanelSourceReference pPanelRef = new ZwRibbonPanelSourceReference();
                    pPanelRef.UID = pPanel.Attributes[ACAD_UID] == null ? string.Empty : pPanel.Attributes[ACAD_UID].Value.ToString();
                    pPanelRef.PanelId = pPanel.Attributes[ACAD_PanelId] == null ? string.Empty : pPanel.Attributes[ACAD_PanelId].Value.ToString();
                    pPanelRef.ResizeStyle = pPanel.Attributes[ACAD_ResizeStyle] == null ? string.Empty : pPanel.Attributes[ACAD_ResizeStyle].Value.ToString();
                    GetMDRev(pPanel, ref pPanelRef.ModifiedRev);
                    cTabSource.pPanels.Add(pPanelRef);
                }
                m_Tabs.Add(cTabSource);
            }
        }
        /// <summary>
        /// Each child becomes a selector. Its Rule, UID and Tabs attributes are kept as raw
        /// strings, so a Tabs list is not split apart here.
        /// </summary>
        protected void GetContextTab(XmlNode pContTab)
        {
            foreach (XmlNode pCTab in pContTab.ChildNodes)
            {
                ZwRibbonTabSelector pSelector = new ZwRibbonTabSelector();
                pSelector.Rule = pCTab.Attributes[ACAD_Rule] == null ? string.Empty : pCTab.Attributes[ACAD_Rule].Value.ToString();
                pSelector.UID = pCTab.Attributes[ACAD_UID] == null ? string.Empty : pCTab.Attributes[ACAD_UID].Value.ToString();
                pSelector.Tabs = pCTab.Attributes[ACAD_Tabs] == null ? string.Empty : pCTab.Attributes[ACAD_Tabs].Value.ToString();
                GetMDRev(pCTab, ref pSelector.ModifiedRev);
                m_ContTabs.Add(pSelector);
            }
        }
        /// <summary>
        /// Copies the launcher's attributes and revision into the panel's launcher. A null node
        /// returns without changing it, although GetPanel calls this only when the element exists.
        /// </summary>
        protected void GetDlgLauncher(XmlNode pLauncher,ref RenviVelLauncher launcher)
        {
            if (pLauncher==null)
            {
                return;
            }
            launcher.UID = pLauncher.Attributes[ACAD_UID] == null ? string.Empty : pLauncher.Attributes[ACAD_UID].Value.ToString();
            launcher.CommandID = pLauncher.Attributes[ACAD_CommandID] == null ? string.Empty : pLauncher.Attributes[ACAD_CommandID].Value.ToString();
            launcher.CommandType = pLauncher.Attributes[ACAD_CommandType] == null ? string.Empty : pLauncher.Attributes[ACAD_CommandType].Value.ToString();
            launcher.KeyTip = pLauncher.Attributes[ACAD_KeyTip] == null ? string.Empty : pLauncher.Attributes[ACAD_KeyTip].Value.ToString();
            GetMDRev(pLauncher, ref launcher.ModifiedRev);
        }
        /// <summary>
        /// Recursively turns an XML node into a ZwRibbonElement. Every attribute goes into Attrs
        /// keyed by name. A MenuMacroID attribute also sets CmdName from the first macro with that
        /// UID, matched case-insensitively. ModifiedRev and TooltipTitle children fill fields, and
        /// every other child becomes a nested sub-element.
        /// </summary>
        protected ZwRibbonElement GetSubElemetn(XmlNode pNode)
        {
            if (pNode == null)
            {
                return null;
            }
            ZwRibbonElement ele = new ZwRibbonElement();
            // Text and comment nodes have a null Attributes collection; this check lets them
            // through with no attributes.
            if (pNode.Attributes != null)
            {
                foreach (XmlAttribute attr in pNode.Attributes)
                {
                    // Attribute names are unique within one XML element, so adding them to Attrs
                    // cannot collide.
                    ele.Attrs.Add(attr.Name, attr.Value);
                    // When no macro matches, CmdName keeps its default. This lookup needs
                    // m_MenuGroup to be non-null.
                    if (string.Compare(attr.Name, ACAD_MenuMacroID, true) == 0)
                    {
                        // Groups are searched in list order, and the break stops at the first
                        // group holding a match.
                        foreach (ZwMacroGroup group in m_MenuGroup.MacroGroup)
                        {
                            ZwMenuMacro pMacro = group.Macros.Find(s => { return string.Compare(s.UID, attr.Value, true) == 0; });
                            if (pMacro != null)
                            {
                                ele.CmdName = pMacro.Macro.Name.sText;
                                break;
                            }
                            
                        }
                        
                    }
                }
            }
            // This enumerates every child node, including text nodes. A text child becomes a
            // sub-element whose CtrName is "#text"; WriteElement has no branch for that name and
            // returns null for it, and callers skip null.
            foreach (XmlNode pChild in pNode)
            {
                if (string.Compare(pChild.Name, ACAD_ModifiedRev, true) == 0)
                {
                    // This reads the first ModifiedRev of pNode itself, which is the same element
                    // as the child being visited.
                    GetMDRev(pNode, ref ele.ModifiedRev);
                }
                else if (string.Compare(pChild.Name, ACAD_TooltipTitle, true) == 0)
                {
                    GetToolTipTitle(pNode, ref ele.ToolTipTitle);
                }
                else
                {
                    // The recursion has no depth limit, so the depth of the XML alone bounds it.
                    ele.SubElements.Add(GetSubElemetn(pChild));
                }
            }
            // The element name becomes CtrName, which WriteElement uses to choose its writer.
            ele.CtrName=pNode.Name;
            if (string.Compare(ele.CtrName, ACAD_RibbonSeparator, true) == 0)
            {
                ele.Name = ACAD_RibbonSeparatorChar;
            }
            return ele;
        }
        /// <summary>
        /// Reads the accelerator part. Each root child becomes a menu accelerator, with its key
        /// combination and macro reference read from direct children. The root is replaced on every
        /// call, so after a failed load m_Accelerators is empty but not null.
        /// </summary>
        protected bool GetAcceleratorRoot()
        {
            m_Accelerators = new ZwAcceleratorRoot();
            if (!IsValid(m_strAcceleratorFile) || m_pRoot == null)
            {
                return false;
            }
            m_Accelerators.xsi = m_pRoot.Attributes[ACAD_xsi] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsi].Value.ToString();
            m_Accelerators.xsd = m_pRoot.Attributes[ACAD_xsd] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsd].Value.ToString();
            // Every root child is treated as an accelerator, whatever its element name.
            foreach (XmlNode item in m_pRoot.ChildNodes)
            {
                ZwMenuAccelerator pTem = new ZwMenuAccelerator();
                pTem.UID = item.Attributes[ACAD_UID] == null ? string.Empty : item.Attributes[ACAD_UID].Value.ToString();
                GetMDRev(item, ref pTem.ModifiedRev);
                // KeyCombo and MenuItem are looked up as direct children of the accelerator node.
                // When one is missing, its fields keep their defaults.
                XmlNode pNode = item.SelectSingleNode(ACAD_KeyCombo);
                if (pNode!=null)
                {
                    pTem.Accelerator.KeyCombo.AccelChar = pNode.Attributes[ACAD_AccelChar] == null ? string.Empty : pNode.Attributes[ACAD_AccelChar].Value.ToString();
                    pTem.Accelerator.KeyCombo.accKeys = pNode.Attributes[ACAD_accKeys] == null ? string.Empty : pNode.Attributes[ACAD_accKeys].Value.ToString();
                    pTem.Accelerator.KeyCombo.bUseVirtual = pNode.Attributes[ACAD_bUseVirtual] == null ? string.Empty : pNode.Attributes[ACAD_bUseVirtual].Value.ToString();
                }
                XmlNode pMenuItem = item.SelectSingleNode(ACAD_MenuItem);
                if (pMenuItem != null)
                {
                    XmlNode pRef = pMenuItem.SelectSingleNode(ACAD_MacroRef);
                    if (pRef != null)
                    {
                        pTem.Accelerator.MenuItem.MacroRef.MenuMacroID = pRef.Attributes[ACAD_MenuMacroID] == null ? string.Empty : pRef.Attributes[ACAD_MenuMacroID].Value.ToString();
                    }
                }
                m_Accelerators.Accelerators.Add(pTem);
            }
            return true;
        }
        /// <summary>
        /// Reads the pop menu part. Each root child becomes a pop menu with up to two aliases, a
        /// name, and items that are either menu items or references to other pop menus. The root
        /// object is replaced on every call, so it is never null afterwards.
        /// </summary>
        protected bool GetPopMenuRoot()
        {
            // After this, WritePopMenuRoot's null check fails only if the root was set to null
            // elsewhere.
            m_PopMenuRoot = new ZwPopMenuRoot();
            if (!IsValid(m_strPopMenuFile)||m_pRoot==null)
            {
                return false;
            }
            m_PopMenuRoot.xsi = m_pRoot.Attributes[ACAD_xsi] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsi].Value.ToString();
            m_PopMenuRoot.xsd = m_pRoot.Attributes[ACAD_xsd] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsd].Value.ToString();
            foreach (XmlNode pPop in m_pRoot.ChildNodes)
            {
                ZwPopMenu pMenu = new ZwPopMenu();
                pMenu.hasDiesel = pPop.Attributes[ACAD_hasDiesel] == null ? string.Empty : pPop.Attributes[ACAD_hasDiesel].Value.ToString();
                pMenu.UID = pPop.Attributes[ACAD_UID] == null ? string.Empty : pPop.Attributes[ACAD_UID].Value.ToString();
                GetMDRev(pPop, ref pMenu.ModifiedRev);
                // SelectNodes returns a list, possibly empty; the null test below is defensive.
                XmlNodeList pList = pPop.SelectNodes(ACAD_Alias);
                if (pList!=null)
                {
                    // The counter keeps the first Alias in Alias1 and the second in Alias2. With
                    // three Alias children, the third is dropped by the break below.
                    int iAlias = 1;
                    foreach (XmlNode pNode in pList)
                    {
                        if (iAlias>2)
                        {
                            break;
                        }
                        if (iAlias==1)
                        {
                            pMenu.Alias1 = pNode.InnerText;
                        }
                        else
                        {
                            pMenu.Alias2 = pNode.InnerText;
                        }
                        iAlias++;
                    }
                }
                GetName(pPop, ref pMenu.Name);
                // Only PopMenuItem and PopMenuRef children become items; ModifiedRev, Alias and
                // Name children fall through both branches.
                foreach (XmlNode pItem in pPop.ChildNodes)
                {
                    if (string.Compare(pItem.Name,ACAD_PopMenuItem,true)==0)
                    {
                        ZwPopMenuItem pMenuItem = new ZwPopMenuItem();
                        pMenuItem.IsSeparator = pItem.Attributes[ACAD_IsSeparator] == null ? string.Empty : pItem.Attributes[ACAD_IsSeparator].Value.ToString();
                        pMenuItem.hasDiesel = pItem.Attributes[ACAD_hasDiesel] == null ? string.Empty : pItem.Attributes[ACAD_hasDiesel].Value.ToString();
                        pMenuItem.UID = pItem.Attributes[ACAD_UID] == null ? string.Empty : pItem.Attributes[ACAD_UID].Value.ToString();
                        GetMDRev(pItem,ref pMenuItem.ModifiedRev);
                        // A separator gets no name or macro reference, which matches
                        // WritePopMenuRoot, where separators get neither.
                        if (string.Compare(pMenuItem.IsSeparator, "true", true) == 0)
                        {
                            pMenu.MenuItems.Add(pMenuItem);
                        }
                        else
                        {
                            // For a non-separator, the name and the MacroRef id nested under
                            // MenuItem are read; when either element is missing, its field keeps
                            // its default.
                            GetName(pItem, ref pMenuItem.NameRef);
                            XmlNode pMitem = pItem.SelectSingleNode(ACAD_MenuItem);
                            if (pMitem != null)
                            {
                                XmlNode pMref = pMitem.SelectSingleNode(ACAD_MacroRef);
                                if (pMref != null)
                                {
                                    pMenuItem.MenuItem.MacroRef.MenuMacroID = pMref.Attributes[ACAD_MenuMacroID] == null ? string.Empty : pMref.Attributes[ACAD_MenuMacroID].Value.ToString();
                                }
                            }
                            pMenu.MenuItems.Add(pMenuItem);
                        }
                    }
                    else if (string.Compare(pItem.Name,ACAD_PopMenuRef,true)==0)
                    {
                        // A reference to another pop menu stores that menu's id in pUID, next to
                        // the reference's own UID.
                        ZwPopMenuRef pMenuRef = new ZwPopMenuRef();
                        pMenuRef.pUID = pItem.Attributes[ACAD_pUID] == null ? string.Empty : pItem.Attributes[ACAD_pUID].Value.ToString();
                        pMenuRef.UID = pItem.Attributes[ACAD_UID] == null ? string.Empty : pItem.Attributes[ACAD_UID].Value.ToString();
                        GetMDRev(pItem, ref pMenuRef.ModifiedRev);
                        pMenu.MenuItems.Add(pMenuRef);
                    }
                }
                m_PopMenuRoot.PopMenus.Add(pMenu);
            }
            return true;
        }
        /// <summary>
        /// Reads the toolbar part. Each root child becomes a toolbar with raw-string geometry, an
        /// optional flyout and a list of buttons. The root object is replaced on every call, so
        /// WriteToolBar always has one to read.
        /// </summary>
        protected bool GetToolBarRoot()
        {
            // A new root is created before validation, so after a failed load the toolbar list is
            // empty rather than holding the previous file's toolbars.
            m_ToolbarRoot = new ZwToolbarRoot();
            if (!IsValid(m_strToolBarFile) || m_pRoot == null)
            {
                return false;
            }
            m_ToolbarRoot.xsi = m_pRoot.Attributes[ACAD_xsi] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsi].Value.ToString();
            m_ToolbarRoot.xsd = m_pRoot.Attributes[ACAD_xsd] == null ? string.Empty : m_pRoot.Attributes[ACAD_xsd].Value.ToString();
            foreach (XmlNode pNode in m_pRoot.ChildNodes)
            {
                ZwToolbar pBar = new ZwToolbar();
                // Unlike the workspace toolbar reader, xval, yval and rows are kept as strings
                // here, so no parsing can fail.
                pBar.ToolbarOrient = pNode.Attributes[ACAD_ToolbarOrient] == null ? string.Empty : pNode.Attributes[ACAD_ToolbarOrient].Value.ToString();
                pBar.ToolbarVisible = pNode.Attributes[ACAD_ToolbarVisible] == null ? string.Empty : pNode.Attributes[ACAD_ToolbarVisible].Value.ToString();
                pBar.xval = pNode.Attributes[ACAD_xval] == null ? string.Empty : pNode.Attributes[ACAD_xval].Value.ToString();
                pBar.yval = pNode.Attributes[ACAD_yval] == null ? string.Empty : pNode.Attributes[ACAD_yval].Value.ToString();
                pBar.rows = pNode.Attributes[ACAD_rows] == null ? string.Empty : pNode.Attributes[ACAD_rows].Value.ToString();
                pBar.UID = pNode.Attributes[ACAD_UID] == null ? string.Empty : pNode.Attributes[ACAD_UID].Value.ToString();
                GetMDRev(pNode, ref pBar.ModifiedRev);
                XmlNode pAlias = pNode.SelectSingleNode(ACAD_Alias);
                if (pAlias!=null)
                {
                    pBar.Alias = pAlias.InnerText;
                }
                GetName(pNode, ref pBar.Name);
                // The flyout object is created only when the element exists. Otherwise
                // ToolbarFlyout stays as constructed, and WriteToolBar skips it when it is null.
                XmlNode pFlyout = pNode.SelectSingleNode(ACAD_ToolbarFlyout);
                if (pFlyout!=null)
                {
                    // A fresh flyout per toolbar keeps the flyouts of different toolbars from
                    // sharing state.
                    pBar.ToolbarFlyout = new ZwToolbarFlyout();
                    pBar.ToolbarFlyout.UseOwnIcon = pFlyout.Attributes[ACAD_UseOwnIcon] == null ? string.Empty : pFlyout.Attributes[ACAD_UseOwnIcon].Value.ToString();
                    pBar.ToolbarFlyout.pTargetAlias = pFlyout.Attributes[ACAD_pTargetAlias] == null ? string.Empty : pFlyout.Attributes[ACAD_pTargetAlias].Value.ToString();
                    pBar.ToolbarFlyout.UID = pFlyout.Attributes[ACAD_UID] == null ? string.Empty : pFlyout.Attributes[ACAD_UID].Value.ToString();
                    GetMDRev(pFlyout, ref pBar.ToolbarFlyout.ModifiedRev);
                    GetName(pFlyout, ref pBar.ToolbarFlyout.FlyoutName);
                    XmlNode pimg = pFlyout.SelectSingleNode(ACAD_SmallImage);
                    if (pimg!=null)
                    {
                        // The image references are read from each image element's Name attribute,
                        // not from its text, which is the reverse of how macros store images.
                        pBar.ToolbarFlyout.SmallImage = pimg.Attributes[ACAD_Name] == null ? string.Empty : pimg.Attributes[ACAD_Name].Value.ToString();
                    }
                    XmlNode plargeimg = pFlyout.SelectSingleNode(ACAD_LargeImage);
                    if (plargeimg!=null)
                    {
                        pBar.ToolbarFlyout.LargeImage = plargeimg.Attributes[ACAD_Name] == null ? string.Empty : plargeimg.Attributes[ACAD_Name].Value.ToString();
                    }
                }
                // Only direct ToolbarButton children are read, in document order.
                XmlNodeList pBarList = pNode.SelectNodes(ACAD_ToolBarButton);
                if (pBarList!=null)
                {
                    foreach (XmlNode pItem in pBarList)
                    {
                        ZwToolbarButton pbut = new ZwToolbarButton();
                        pbut.IsSeparator = pItem.Attributes[ACAD_IsSeparator] == null ? string.Empty : pItem.Attributes[ACAD_IsSeparator].Value.ToString();
                        pbut.UID = pItem.Attributes[ACAD_UID] == null ? string.Empty : pItem.Attributes[ACAD_UID].Value.ToString();
                        GetMDRev(pItem, ref pbut.ModifiedRev);
                        // A separator button keeps only its flags, UID and revision. Other buttons
                        // also read a name and a MacroRef id.
                        if (string.Compare(pbut.IsSeparator, "true", true) == 0)
                        {
                            pBar.ToolbarButtons.Add(pbut);
                        }
                        else
                        {

                            GetName(pItem, ref pbut.Name);
                            XmlNode pIt = pItem.SelectSingleNode(ACAD_MenuItem);
                            if (pIt != null)
                            {
                                XmlNode pRef = pIt.SelectSingleNode(ACAD_MacroRef);
                                if (pRef != null)
                                {
                                    pbut.MenuItem.MacroRef.MenuMacroID = pRef.Attributes[ACAD_MenuMacroID] == null ? string.Empty : pRef.Attributes[ACAD_MenuMacroID].Value.ToString();
                                }
                            }
                            pBar.ToolbarButtons.Add(pbut);
                        }
                    }
                }
                m_ToolbarRoot.ToolBars.Add(pBar);
            }
            return true;
        }

        /// <summary>
        /// Rewrites the workspace part from the config and workspace lists. The file is reloaded
        /// first, so it must already exist and parse; otherwise the method returns false without
        /// writing. Any exception while saving also returns false.
        /// </summary>
        protected bool WriteWorkSpaceRoot()
        {
            // Reloading replaces m_doc with this part's content, so elements created from m_doc
            // below belong to the document that is saved.
            if (!IsValid(m_strWSRootFile))
            {
                return false;
            }
            bool bResult = true;
            // When the loaded root already has the expected name, this branch is skipped and the
            // existing root element is reused.
            if (m_pRoot==null || string.Compare(m_pRoot.Name,ACAD_WorkspaceRoot,true)!=0)
            {
                m_doc.AppendChild(CreateElement(ACAD_WorkspaceRoot));
                m_pRoot = m_doc.DocumentElement;
            }
            // RemoveAll drops both the children and the attributes of the root, so nothing from
            // the old file survives into the output.
            m_pRoot.RemoveAll();
            XmlElement pConfigRoot = m_doc.CreateElement(ACAD_WorkspaceConfigRoot);
            foreach (ZwWorkSpaceConfig config in m_WorkSpaceConfig)
            {
                XmlElement pConfig = CreateElement(ACAD_WorkspaceConfig, ACAD_Display, ACAD_myWorkspace, ACAD_UID);
                XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                pConfig.AppendChild(pMDRev);
                pConfig.AppendChild(pName);
                pConfigRoot.AppendChild(pConfig);

                pConfig.Attributes[ACAD_Display].Value = config.bDisplay ? "true" : "false";
                pConfig.Attributes[ACAD_myWorkspace].Value = config.bMyWorkspace ? "true" : "false";
                pConfig.Attributes[ACAD_UID].Value = config.sUID;
                WriteMDVersion(pMDRev, config.mdVer);
                WriteNameNode(pName, config.Name);
            }
            // Each workspace is rebuilt with its own ModifiedRev and Name first, followed by the
            // five sections in the order the reader handles them.
            foreach (ZwWorkSpaceInfo work in m_WorkSpaceInfo)
            {
                XmlElement pConfig = CreateElement(ACAD_Workspace, ACAD_StartOn, ACAD_ScrollBars,ACAD_ScreenMenus,ACAD_StatusBar,ACAD_NavigationBar,
                    ACAD_MenuBar, ACAD_LayoutModelTabs,ACAD_DefaultWorkspace, ACAD_UID);
                XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                pConfig.AppendChild(pMDRev);
                pConfig.AppendChild(pName);
                m_pRoot.AppendChild(pConfig);

                pConfig.Attributes[ACAD_StartOn].Value = work.StartOn;
                pConfig.Attributes[ACAD_ScrollBars].Value = work.ScrollBars;
                pConfig.Attributes[ACAD_ScreenMenus].Value = work.ScreenMenus;
                pConfig.Attributes[ACAD_StatusBar].Value = work.StatusBar;
                pConfig.Attributes[ACAD_NavigationBar].Value = work.NavigationBar;
                pConfig.Attributes[ACAD_MenuBar].Value =work.MenuBar;
                pConfig.Attributes[ACAD_LayoutModelTabs].Value = work.LayoutModelTabs;
                pConfig.Attributes[ACAD_DefaultWorkspace].Value = work.DefaultWorkspace;
                pConfig.Attributes[ACAD_UID].Value = work.UID;
                WriteMDVersion(pMDRev, work.ModifiedRev);
                WriteNameNode(pName, work.Name);
                WriteWSPopRoot(pConfig, work);
                WriteWSToolbarRoot(pConfig, work);
                WriteWSQuickAccessToolbarRoot(pConfig, work);
                WriteWSESWRoot(pConfig, work);
                WriteWSRibbonRoot(pConfig, work);
            }
            // The config root is always written, even when m_WorkSpaceConfig is empty.
            m_pRoot.AppendChild(pConfigRoot);
            // XmlDocument.Save can throw on an unwritable path; that is reported as false.
            try
            {
                m_doc.Save(m_strWSRootFile);
            }
            catch (Exception )
            {
                return false;
            }
            return bResult;
        }
        /// <summary>
        /// Writes the pop section of one workspace. The root element is always emitted, even with
        /// no entries, so an empty list saves as an empty WSPopRoot.
        /// </summary>
        protected void WriteWSPopRoot(XmlElement pWorkspace,ZwWorkSpaceInfo info)
        {
            // CreateElement with no attribute names gives a bare element, which is correct because
            // the section root carries no attributes.
            XmlElement pWSPopRoot = CreateElement(ACAD_WSPopRoot);

            foreach (ZwWSPop pPop in info.pop)
            {
                XmlElement pWSPop = CreateElement(ACAD_WSPop, ACAD_MenuGroup, ACAD_pUID, ACAD_Display, ACAD_UID);
                XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pWSPop.AppendChild(pMDRev);
                pWSPopRoot.AppendChild(pWSPop);

                pWSPop.Attributes[ACAD_MenuGroup].Value = pPop.MenuGroup;
                pWSPop.Attributes[ACAD_pUID].Value = pPop.pUID;
                // A Display value that was missing on read is -1 here and is written as "-1".
                pWSPop.Attributes[ACAD_Display].Value = pPop.Display.ToString();
                pWSPop.Attributes[ACAD_UID].Value = pPop.UID;
                WriteMDVersion(pMDRev, pPop.mdVer);
            }
            pWorkspace.AppendChild(pWSPopRoot);
        }
        /// <summary>
        /// Writes the toolbar section. Every integer, including the -1 used for attributes that
        /// were missing on read, is written as its decimal text.
        /// </summary>
        protected void WriteWSToolbarRoot(XmlElement pWorkspace, ZwWorkSpaceInfo info)
        {
            XmlElement pWSBarRoot = CreateElement(ACAD_WSToolbarRoot);

            foreach (ZwWSToolbar pTool in info.toolbar)
            {
                XmlElement pWSBar = CreateElement(ACAD_WSToolbar, ACAD_MenuGroup, ACAD_pUID, ACAD_Display, ACAD_ToolbarOrient, ACAD_xval, ACAD_yval, ACAD_rows, ACAD_dockrow, ACAD_dockcolumn, ACAD_UID);
                XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pWSBar.AppendChild(pMDRev);
                pWSBarRoot.AppendChild(pWSBar);

                pWSBar.Attributes[ACAD_MenuGroup].Value = pTool.MenuGroup;
                pWSBar.Attributes[ACAD_pUID].Value = pTool.pUID;
                pWSBar.Attributes[ACAD_Display].Value = pTool.Display.ToString();
                pWSBar.Attributes[ACAD_ToolbarOrient].Value = pTool.ToolbarOrient;
                // Position and docking values go out as text, even though the reader parsed them
                // as integers.
                pWSBar.Attributes[ACAD_xval].Value = pTool.xval.ToString();
                pWSBar.Attributes[ACAD_yval].Value = pTool.yval.ToString();
                pWSBar.Attributes[ACAD_rows].Value = pTool.rows.ToString();
                pWSBar.Attributes[ACAD_dockrow].Value = pTool.dockrow.ToString();
                pWSBar.Attributes[ACAD_dockcolumn].Value = pTool.dockcolumn.ToString();
                pWSBar.Attributes[ACAD_UID].Value = pTool.UID;
                WriteMDVersion(pMDRev, pTool.mdVer);
            }
            pWorkspace.AppendChild(pWSBarRoot);
        }
        /// <summary>
        /// Writes the toolbar reference section, emitting all four string attributes even when they
        /// are empty.
        /// </summary>
        protected void WriteWSQuickAccessToolbarRoot(XmlElement pWorkspace, ZwWorkSpaceInfo info)
        {
            XmlElement pWSQATR = CreateElement(ACAD_WSQuickAccessToolbarRoot);

            foreach (ZwWSQuickAccessToolbarReference pTool in info.qat)
            {
                XmlElement pWSQAT = CreateElement(ACAD_WSQuickAccessToolbarReference, ACAD_MenuGroup, ACAD_ToolbarId, ACAD_Orientation, ACAD_UID);
                XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pWSQAT.AppendChild(pMDRev);
                pWSQATR.AppendChild(pWSQAT);

                pWSQAT.Attributes[ACAD_MenuGroup].Value = pTool.MenuGroup;
                pWSQAT.Attributes[ACAD_ToolbarId].Value = pTool.ToolbarId;
                pWSQAT.Attributes[ACAD_Orientation].Value = pTool.Orientation;
                pWSQAT.Attributes[ACAD_UID].Value = pTool.UID;
                WriteMDVersion(pMDRev, pTool.mdVer);
            }
            pWorkspace.AppendChild(pWSQATR);
        }
        /// <summary>
        /// Writes the WSESW section. All nineteen attributes are emitted on every entry, so an
        /// attribute that was absent on read comes back as an empty string or "-1".
        /// </summary>
        protected void WriteWSESWRoot(XmlElement pWorkspace, ZwWorkSpaceInfo info)
        {
            XmlElement pWSESWR = CreateElement(ACAD_WSESWRoot);

            foreach (ZwWSESW sw in info.esw)
            {
                XmlElement pWSESW = CreateElement(ACAD_WSESW, ACAD_Display, ACAD_DockFloat, ACAD_Orientation, ACAD_AllowDock, ACAD_AutoHide, ACAD_UseTransparency, 
                    ACAD_xval, ACAD_yval, ACAD_Height, ACAD_Width, ACAD_dockxval, ACAD_dockyval, ACAD_dockwidth, ACAD_dockheight, ACAD_DefaultGroup, 
                    ACAD_ClassName, ACAD_CommandName, ACAD_CommandPosition,  ACAD_UID);
                XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pWSESW.AppendChild(pMDRev);
                pWSESWR.AppendChild(pWSESW);

                // String fields are written as they are, while the numeric fields below go through
                // ToString.
                pWSESW.Attributes[ACAD_Display].Value = sw.Display;
                pWSESW.Attributes[ACAD_DockFloat].Value = sw.DockFloat;
                pWSESW.Attributes[ACAD_Orientation].Value = sw.Orientation;
                pWSESW.Attributes[ACAD_AllowDock].Value = sw.AllowDock;
                pWSESW.Attributes[ACAD_AutoHide].Value = sw.AutoHide;
                pWSESW.Attributes[ACAD_UseTransparency].Value = sw.UseTransparency;
                // Each geometry value is written as integer text, so -1 for a missing value is
                // kept.
                pWSESW.Attributes[ACAD_xval].Value = sw.xval.ToString();
                pWSESW.Attributes[ACAD_yval].Value = sw.yval.ToString();
                pWSESW.Attributes[ACAD_Height].Value = sw.Height.ToString();
                pWSESW.Attributes[ACAD_Width].Value = sw.Width.ToString();
                pWSESW.Attributes[ACAD_dockxval].Value = sw.dockxval.ToString();
                pWSESW.Attributes[ACAD_dockyval].Value = sw.dockyval.ToString();
                pWSESW.Attributes[ACAD_dockwidth].Value = sw.dockwidth.ToString();
                pWSESW.Attributes[ACAD_dockheight].Value = sw.dockheight.ToString();
                pWSESW.Attributes[ACAD_DefaultGroup].Value = sw.DefaultGroup;
                pWSESW.Attributes[ACAD_ClassName].Value = sw.ClassName;
                pWSESW.Attributes[ACAD_CommandName].Value = sw.CommandName;
                pWSESW.Attributes[ACAD_CommandPosition].Value = sw.CommandPosition.ToString();
                pWSESW.Attributes[ACAD_UID].Value = sw.UID;
                WriteMDVersion(pMDRev, sw.mdVer);
            }
            pWorkspace.AppendChild(pWSESWR);
        }
        /// <summary>
        /// Writes the ribbon settings, tab references and their panel references. It always emits a
        /// WSRibbonRoot, even for a workspace whose source had none; the defaults of the ribbon
        /// object are then written.
        /// </summary>
        protected void WriteWSRibbonRoot(XmlElement pWorkspace, ZwWorkSpaceInfo info)
        {
            // The two panel-title flags are written as "true" or "false", which the reader parses
            // back into the same bools.
            XmlElement pWSRibbon = CreateElement(ACAD_WSRibbonRoot, ACAD_AutoHideMode, ACAD_LockMode, ACAD_ShowPanelTitleInHorizontalOrientation, ACAD_ShowPanelTitleInVerticalOrientation);
            XmlElement pMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            pWSRibbon.AppendChild(pMDRev);
            pWSRibbon.Attributes[ACAD_AutoHideMode].Value=info.ribbon.AutoHideMode;
            pWSRibbon.Attributes[ACAD_LockMode].Value= info.ribbon.LockMode;
            pWSRibbon.Attributes[ACAD_ShowPanelTitleInHorizontalOrientation].Value= info.ribbon.ShowPanelTitleInHorizontalOrientation ? "true" : "false";
            pWSRibbon.Attributes[ACAD_ShowPanelTitleInVerticalOrientation].Value= info.ribbon.ShowPanelTitleInVerticalOrientation ? "true" : "false";
            WriteMDVersion(pMDRev, info.ribbon.ModifiedRev);

            // Tab references are written in list order, and each one is followed by its own panel
            // references.
            foreach (ZwWSRibbonTabSourceReference pRef in info.ribbon.lstTab)
            {
                XmlElement pRefTab = CreateElement(ACAD_WSRibbonTabSourceReference, ACAD_MenuGroup, ACAD_TabId, ACAD_Show, ACAD_IsActive, ACAD_UID);
                XmlElement pRMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pRefTab.AppendChild(pRMDRev);
                pWSRibbon.AppendChild(pRefTab);

                pRefTab.Attributes[ACAD_MenuGroup].Value = pRef.MenuGroup;
                pRefTab.Attributes[ACAD_TabId].Value = pRef.TabId;
                pRefTab.Attributes[ACAD_Show].Value = pRef.Show ? "true" : "false";
                pRefTab.Attributes[ACAD_IsActive].Value = pRef.IsActive ? "true" : "false";
                pRefTab.Attributes[ACAD_UID].Value = pRef.UID;
                WriteMDVersion(pRMDRev, pRef.ModifiedRev);
                // Panels are appended inside their tab element, matching the nested SelectNodes in
                // WSRibbonRoot.
                WriteWSPanel(pRefTab, pRef);
            }
            pWorkspace.AppendChild(pWSRibbon);
        }
        /// <summary>
        /// Appends one WSRibbonPanelSourceReference per panel, in list order, with all ten
        /// attributes always present.
        /// </summary>
        protected void WriteWSPanel(XmlElement pTab,ZwWSRibbonTabSourceReference tabRef)
        {
            foreach (ZwWSRibbonPanelSourceReference pPanel in tabRef.lstPanel)
            {
                XmlElement pPanelSource = CreateElement(ACAD_WSRibbonPanelSourceReference, ACAD_PanelId, ACAD_Orientation, ACAD_Show, ACAD_xval, ACAD_yval, ACAD_FloatingGroup,
                    ACAD_FloatingOrder, ACAD_FloatingOrientation, ACAD_PanelResizeOrder, ACAD_UID);
                XmlElement pPMDRev = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pPanelSource.AppendChild(pPMDRev);
                pTab.AppendChild(pPanelSource);

                pPanelSource.Attributes[ACAD_PanelId].Value = pPanel.PanelId;
                pPanelSource.Attributes[ACAD_Orientation].Value = pPanel.Orientation;
                pPanelSource.Attributes[ACAD_Show].Value = pPanel.Show ? "true" : "false";
                pPanelSource.Attributes[ACAD_xval].Value = pPanel.xval.ToString();
                pPanelSource.Attributes[ACAD_yval].Value = pPanel.yval.ToString();
                pPanelSource.Attributes[ACAD_FloatingGroup].Value = pPanel.FloatingGroup.ToString();
                pPanelSource.Attributes[ACAD_FloatingOrder].Value = pPanel.FloatingOrder.ToString();
                pPanelSource.Attributes[ACAD_FloatingOrientation].Value = pPanel.FloatingOrientation;
                pPanelSource.Attributes[ACAD_PanelResizeOrder].Value = pPanel.PanelResizeOrder.ToString();
                pPanelSource.Attributes[ACAD_UID].Value = pPanel.UID;
                WriteMDVersion(pPMDRev, pPanel.ModifiedRev);
            }
        }
        /// <summary>
        /// Rewrites the macro part. The root is emptied, Name and DisplayName are set, then one
        /// MacroGroup per group is written, and the result is saved. It returns false when the file
        /// cannot be reloaded or saved.
        /// </summary>
        protected bool WriteMenuGroup()
        {
            if (!IsValid(m_strMenuGroupFile))
            {
                return false;
            }
            // RemoveAll also strips every root attribute, including any namespace declarations.
            m_pRoot.RemoveAll();
            // After RemoveAll the attribute count is zero, so this branch always runs and writes
            // exactly Name and DisplayName.
            if (m_pRoot.Attributes.Count==0)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_Name);
                XmlAttribute attr1 = m_doc.CreateAttribute(ACAD_DisplayName);
                m_pRoot.Attributes.Append(attr);
                m_pRoot.Attributes.Append(attr1);

                m_pRoot.Attributes[ACAD_Name].Value = m_MenuGroup.Name;
                m_pRoot.Attributes[ACAD_DisplayName].Value = m_MenuGroup.DisplayName;
            }
            // Every group is written, including those with no macros, so an empty group saves as
            // an empty MacroGroup.
            foreach (ZwMacroGroup group in m_MenuGroup.MacroGroup)
            {
                XmlElement pMacroGroup = CreateElement(ACAD_MacroGroup, ACAD_Name, ACAD_Citizen );
                pMacroGroup.Attributes[ACAD_Name].Value = group.Name;
                pMacroGroup.Attributes[ACAD_Citizen].Value = group.Citizen;
                WriteMenuMacro(pMacroGroup, group);
                m_pRoot.AppendChild(pMacroGroup);
            }
            try
            {
                m_doc.Save(m_strMenuGroupFile);
            }
            catch (Exception )
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Writes each macro as a MenuMacro wrapping one Macro. The Macro's children are always
        /// Revision, ModifiedRev, Name, Command, HelpString, CLICommand, SmallImage and LargeImage,
        /// written even when their values are empty.
        /// </summary>
        protected void WriteMenuMacro(XmlElement pGroup,ZwMacroGroup macrogroup)
        {
            foreach (ZwMenuMacro macro in macrogroup.Macros)
            {
                XmlElement pMacroNode = CreateElement(ACAD_MenuMacro, ACAD_UID);
                pMacroNode.Attributes[ACAD_UID].Value = macro.UID;
                // The type attribute comes from the macro; OnMessage sets it for macros that
                // arrive through ID_MSG_ChangeItem.
                XmlElement pMacro = CreateElement(ACAD_Macro, ACAD_type); 
                pMacro.Attributes[ACAD_type].Value = macro.Macro.type;
                XmlElement pRev = CreateElement(ACAD_Revision, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pRMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                XmlElement pCommand = CreateElement(ACAD_Command);
                XmlElement pHelpString = CreateElement(ACAD_HelpString, ACAD_xlate, ACAD_UID);
                XmlElement pCLICommand = CreateElement(ACAD_CLICommand, ACAD_xlate, ACAD_UID);
                XmlElement sSmallImage = CreateElement(ACAD_SmallImage);
                XmlElement sLargeImage = CreateElement(ACAD_LargeImage);

                WriteMDVersion(pRev, macro.Macro.Revision);
                WriteMDVersion(pRMD, macro.Macro.ModifiedRev);
                WriteNameNode(pName, macro.Macro.Name);
                pCommand.InnerText = macro.Macro.Command;
                WriteHelpString(pHelpString, macro.Macro.HelpString);
                WriteCliCommand(pCLICommand, macro.Macro.CLICommand);
                sSmallImage.InnerText = macro.Macro.sSmallImage;
                sLargeImage.InnerText = macro.Macro.sLargeImage;

                // The append order here fixes the child order in the saved file; MenuGroup reads
                // each child by name, so it does not depend on this order.
                pMacro.AppendChild(pRev);
                pMacro.AppendChild(pRMD);
                pMacro.AppendChild(pName);
                pMacro.AppendChild(pCommand);
                pMacro.AppendChild(pHelpString);
                pMacro.AppendChild(pCLICommand);
                pMacro.AppendChild(sSmallImage);
                pMacro.AppendChild(sLargeImage);
                pMacroNode.AppendChild(pMacro);
                pGroup.AppendChild(pMacroNode);
            }
        }
        /// <summary>
        /// Rewrites the quick access toolbar part from m_QAT. m_QAT must be non-null, as Load and
        /// QAT ensure. It returns false when the file cannot be reloaded or saved.
        /// </summary>
        protected bool WriteQAT()
        {
            if (!IsValid(m_strQATFile))
            {
                return false;
            }
            // After RemoveAll the root has no attributes, so only the xsi and xsd check decides
            // whether namespace declarations are written.
            m_pRoot.RemoveAll();
            // Both namespace values must be non-empty; if either is missing, neither declaration
            // is written.
            if (!string.IsNullOrEmpty(m_QAT.xsi) && !string.IsNullOrEmpty(m_QAT.xsd)&&m_pRoot.Attributes.Count==0)
            {
                XmlAttribute attr = m_doc.CreateAttribute(ACAD_xsi);
                XmlAttribute attr1 = m_doc.CreateAttribute(ACAD_xsd);
                m_pRoot.Attributes.Append(attr);
                m_pRoot.Attributes.Append(attr1);

                m_pRoot.Attributes[ACAD_xsi].Value = m_QAT.xsi;
                m_pRoot.Attributes[ACAD_xsd].Value = m_QAT.xsd;
            }
            foreach (ZwQuickAccessToolbar qat in m_QAT.qat)
            {
                XmlElement pQAT = CreateElement(ACAD_QuickAccessToolbar,ACAD_UID);
                pQAT.Attributes[ACAD_UID].Value = qat.UID;
                XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                WriteMDVersion(pMD, qat.ModifiedRev);
                WriteNameNode(pName, qat.Name);
               
                pQAT.AppendChild(pMD);
                pQAT.AppendChild(pName);
              
                // Each toolbar gets a ModifiedRev and Name, followed by its items in list order.
                foreach (ZwQuickAccessToolbarStandardItem item in qat.Items)
                {
                    // Item2 entries come only from RibbonSplitButton and RibbonCommandButton
                    // nodes. Both names have a branch in WriteElement, so those are written back
                    // as full ribbon elements.
                    if (item is ZwQuickAccessToolbarStandardItem2)
                    {
                        ZwRibbonElement ele = (item as ZwQuickAccessToolbarStandardItem2).element;
                        XmlElement pNewItem = WriteElement(ele);
                        pQAT.AppendChild(pNewItem);
                    }
                    else
                    {
                        XmlElement pItem=null;
                        // The output element is chosen by comparing Id with "AcRibbonSeparator",
                        // ignoring case. Only a separator element gets the SeparatorStyle
                        // attribute.
                        if (string.Compare(item.Id,ACAD_AcRibbonSeparator,true)==0)
                        {
                            pItem=CreateElement(ACAD_AcRibbonSeparator,ACAD_UID, ACAD_Id, ACAD_SeparatorStyle);
                            pItem.Attributes[ACAD_SeparatorStyle].Value = item.SeparatorStyle;
                        }
                        else
                        {
                            pItem = CreateElement(ACAD_QuickAccessToolbarStandardItem, ACAD_UID, ACAD_Id);
                        }
                        // UID, Id and a ModifiedRev child are written for both plain kinds.
                        pItem.Attributes[ACAD_UID].Value = item.UID;
                        pItem.Attributes[ACAD_Id].Value = item.Id;
                        XmlElement pItemMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                        WriteMDVersion(pItemMD, item.ModifiedRev);
                        pItem.AppendChild(pItemMD);
                        pQAT.AppendChild(pItem);
                    }
                }
                m_pRoot.AppendChild(pQAT);
            }
            try
            {
                m_doc.Save(m_strQATFile);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Rewrites the ribbon part as three collections (panels, tabs, selectors) in that order,
        /// then saves. It returns false when the file cannot be reloaded or saved.
        /// </summary>
        protected bool WriteRibbonRoot()
        {
            if (!IsValid(m_strRibbonRootFile))
            {
                return false;
            }
            // Clearing the root first means only the in-memory panels, tabs and selectors end up
            // in the file.
            m_pRoot.RemoveAll();
            // Each collection is built from its list before any is appended, so an empty list
            // still saves as an empty collection element.
            XmlElement pPanel = WritePanleSourceCollection();
            XmlElement pTab = WriteRibbonTabSourceCollection();
            XmlElement pSelector = WriteRibbonTabSelectors();
            m_pRoot.AppendChild(pPanel);
            m_pRoot.AppendChild(pTab);
            m_pRoot.AppendChild(pSelector);
            try
            {
                m_doc.Save(m_strRibbonRootFile);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Builds a RibbonPanelSourceCollection from m_Panels. Each panel's children are written as
        /// ModifiedRev, Name, DialogBoxLauncher, Alias, the Row1 rows, a RibbonPanelBreak, and then
        /// the Row2 rows. The launcher and the break are always written, even when their fields are
        /// empty.
        /// </summary>
        protected XmlElement WritePanleSourceCollection()
        {
            XmlElement pPanelCollections = CreateElement(ACAD_RibbonPanelSourceCollection);
            foreach (ZwRibbonPanelSource panel in m_Panels)
            {
                XmlElement pPanelSource = CreateElement(ACAD_RibbonPanelSource, ACAD_UID, ACAD_AttrText, ACAD_HiddenInEditor, ACAD_KeyTip);
                XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                // The launcher element is created with all four attributes, because WriteDlgLaunch
                // assigns them without creating them.
                XmlElement pDlgLau = CreateElement(ACAD_DialogBoxLauncher, ACAD_UID, ACAD_CommandID, ACAD_CommandType, ACAD_KeyTip);
                XmlElement pLauMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pDlgLau.AppendChild(pLauMD);
                WriteDlgLaunch(pDlgLau, panel.DialogBoxLauncher);
                WriteMDVersion(pLauMD, panel.DialogBoxLauncher.ModifiedRev);

                XmlElement pAlias = CreateElement(ACAD_Alias);
                pAlias.InnerText = panel.Alias;
                // Row1 holds all pre-break elements in a single row, so each element becomes its
                // own RibbonRow here. Example: two Row1 elements give two RibbonRow children.
                List<XmlElement> lstRow1 = new List<XmlElement>();
                if (panel.Row1 != null)
                {
                    foreach (ZwRibbonElement row in panel.Row1.SubElements)
                    {
                        // Because row is a ZwRibbonElement, this call resolves to the element
                        // overload, which always returns a RibbonRow element and never null.
                        lstRow1.Add(WriteRibbonRow(row));
                    }
                }
                // The break is written between the two row groups, which is where GetPanel
                // switches from Row1 to Row2 on reading.
                XmlElement pBreak = CreateElement(ACAD_RibbonPanelBreak, ACAD_UID, ACAD_Id);
                XmlElement pBreakMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                pBreak.AppendChild(pBreakMD);
                pBreak.Attributes[ACAD_UID].Value = panel.panelBreak.UID;
                pBreak.Attributes[ACAD_Id].Value = panel.panelBreak.Id;
                WriteMDVersion(pBreakMD, panel.panelBreak.ModifiedRev);
                // Row2 goes through the list overload, which writes each row's first element and
                // drops rows that are empty.
                List<XmlElement> lstRow2 = WriteRibbonRow(panel.Row2);
                pPanelSource.Attributes[ACAD_UID].Value = panel.UID;
                pPanelSource.Attributes[ACAD_AttrText].Value = panel.Text;
                pPanelSource.Attributes[ACAD_HiddenInEditor].Value =panel.HiddenInEditor?"true":"false";
                pPanelSource.Attributes[ACAD_KeyTip].Value= panel.KeyTip;
                WriteMDVersion(pMD, panel.ModifiedRev);
                WriteNameNode(pName, panel.Name);

                // This append order fixes the child order of the panel; GetPanel reads the
                // children by name but uses the position of the break.
                pPanelSource.AppendChild(pMD);
                pPanelSource.AppendChild(pName);
                pPanelSource.AppendChild(pDlgLau);
                pPanelSource.AppendChild(pAlias);
                foreach (XmlElement pItem in lstRow1)
                {
                    pPanelSource.AppendChild(pItem);
                }
                pPanelSource.AppendChild(pBreak);
                foreach (XmlElement pItem in lstRow2)
			    {
                    pPanelSource.AppendChild(pItem);
			    }
                pPanelCollections.AppendChild(pPanelSource);
            }
            return pPanelCollections;
 
        }
        /// <summary>
        /// Writes a Row2 wrapper as its first element only. Null or empty rows give null, which the
        /// list overload filters out. GetPanel puts exactly one element into each wrapper, so
        /// nothing is lost on a read-then-write cycle.
        /// </summary>
        protected XmlElement WriteRibbonRow(ZwRibbonRow row)
        {
            if (row==null || row.SubElements.Count==0)
            {
                return null;
            }
            // SubElements[0] is a ZwRibbonElement, so this resolves to the element overload rather
            // than recursing into this method.
            XmlElement pRow = WriteRibbonRow(row.SubElements[0]);
            return pRow;
        }
        /// <summary>
        /// Chooses a writer by CtrName, ignoring case. Each of the ten control names in
        /// strControlNames has a branch, and any other name, such as "#text", returns null.
        /// </summary>
        protected XmlElement WriteElement(ZwRibbonElement element)
        {
            XmlElement pItem = null;
            if (string.Compare(element.CtrName,ACAD_RibbonSplitButton,true)==0)
            {
                pItem = WriteRibbonSplitButton(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonButton,true)==0)
            {
                pItem = WriteRibbonButton(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonRow,true)==0)
            {
                pItem = WriteRibbonRow(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonRowPanel,true)==0)
            {
                pItem = WriteRibbonRowPanel(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonCommandButton,true)==0)
            {
                pItem = WriteRibbonCommandButton(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonToggleButton,true)==0)
            {
                pItem = WriteRibbonToggleButton(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonGalleryControl,true)==0)
            {
                pItem = WriteGalleryControl(element);
            }
            else if (string.Compare(element.CtrName,ACAD_RibbonControl,true)==0)
            {
                pItem = WriteRibbonControl(element);
            }
            else if (string.Compare(element.CtrName, ACAD_RibbonSeparator, true) == 0)
            {
                pItem = WriteSeparator(element);
            }
            else if (string.Compare(element.CtrName, ACAD_RibbonDataBoundDropDown, true) == 0)
            {
                pItem = WriteDataBoundDropDown(element);
            }
            // Callers that append children test for null first, so elements of unknown type are
            // left out of the output.
            return pItem;
        }
        /// <summary>
        /// Converts each Row2 wrapper and keeps only the non-null results, in order.
        /// </summary>
        protected List<XmlElement> WriteRibbonRow(List<ZwRibbonRow> rows)
        {
            List<XmlElement> listItems = new List<XmlElement>();
            foreach (ZwRibbonRow row in rows)
            {
                XmlElement pNode = WriteRibbonRow(row);
                if (pNode!=null)
                {
                    listItems.Add(pNode);
                }
            }
            return listItems;
        }
        /// <summary>
        /// Writes a split button with a fixed set of pre-created attributes, then copies values
        /// from Attrs. A key not in that set makes the Attributes indexer return null; the
        /// resulting exception is swallowed, so that attribute is not written. Nested elements are
        /// written recursively.
        /// </summary>
        protected XmlElement WriteRibbonSplitButton(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonSplitButton, ACAD_UID, ACAD_Id, ACAD_AttrText, ACAD_KeyTip, ACAD_SmallImage, ACAD_LargeImage, ACAD_Behavior,
                 ACAD_ListStyle, ACAD_ButtonStyle, ACAD_Grouping);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            // Attrs holds every attribute seen on read, but only the names pre-created above
            // survive the write.
            foreach (var item in element.Attrs)
            {
                try
                {
                    // A null value is skipped, so that attribute stays as the empty string set by
                    // CreateElement.
                    if (item.Value==null)
                    {
                        continue;
                    }
                    // A pre-created attribute that Attrs does not mention keeps the empty value it
                    // was created with, so it still appears in the output.
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception )
                {
                }
            }
            // Nested buttons and rows go through WriteElement, so element types without a branch
            // are dropped here.
            foreach (ZwRibbonElement temp in element.SubElements)
            {
                XmlElement ele = WriteElement(temp);
                if (ele!=null)
                {
                    pItem.AppendChild(ele);
                }
            }
            return pItem;
        }
        /// <summary>
        /// Writes a plain button. Only its listed attributes are written, and nested elements are
        /// not written at all.
        /// </summary>
        protected XmlElement WriteRibbonButton(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonButton, ACAD_UID, ACAD_Id, ACAD_AttrText, ACAD_ButtonStyle, ACAD_KeyTip, ACAD_MenuMacroID);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception )
                {
                }
            }
            return pItem;
        }
        /// <summary>
        /// This matches WriteRibbonButton except for the element name; it also writes no nested
        /// elements.
        /// </summary>
        protected XmlElement WriteRibbonCommandButton(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonCommandButton, ACAD_UID, ACAD_Id, ACAD_AttrText, ACAD_ButtonStyle, ACAD_KeyTip, ACAD_MenuMacroID);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            return pItem;
        }
        /// <summary>
        /// This matches WriteRibbonButton except for the element name; it also writes no nested
        /// elements.
        /// </summary>
        protected XmlElement WriteRibbonToggleButton(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonToggleButton, ACAD_UID, ACAD_Id, ACAD_AttrText, ACAD_ButtonStyle, ACAD_KeyTip, ACAD_MenuMacroID);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            return pItem;
        }
        /// <summary>
        /// Writes a row element. Only UID is pre-created, so every other attribute read into Attrs
        /// is dropped. Nested elements are written through WriteElement.
        /// </summary>
        protected XmlElement WriteRibbonRow(ZwRibbonElement element)
        {
            // Because only UID exists on the new element, the copy loop below swallows a failure
            // for every other key.
            XmlElement pItem = CreateElement(ACAD_RibbonRow, ACAD_UID);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            // This recursion is how a row's buttons, split buttons and sub-panels are written.
            foreach (ZwRibbonElement temp in element.SubElements)
            {
                XmlElement ele = WriteElement(temp);
                if (ele != null)
                {
                    pItem.AppendChild(ele);
                }
            }
            return pItem;
        }
        /// <summary>
        /// Works like WriteRibbonRow, but emits a RibbonRowPanel element with only UID pre-created
        /// and nested elements written recursively.
        /// </summary>
        protected XmlElement WriteRibbonRowPanel(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonRowPanel, ACAD_UID);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            foreach (ZwRibbonElement temp in element.SubElements)
            {
                XmlElement ele = WriteElement(temp);
                if (ele != null)
                {
                    pItem.AppendChild(ele);
                }
            }
            return pItem;
        }
        /// <summary>
        /// Writes a gallery control with five listed attributes. Nested elements are not written.
        /// </summary>
        protected XmlElement WriteGalleryControl(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonGalleryControl, ACAD_UID, ACAD_Id, ACAD_AttrText, ACAD_KeyTip, ACAD_DisplayMode);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            return pItem;
        }
        /// <summary>
        /// Writes a generic ribbon control. MinWidth is kept, but other unlisted attributes such as
        /// MaxWidth are dropped.
        /// </summary>
        protected XmlElement WriteRibbonControl(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonControl, ACAD_UID, ACAD_Id, ACAD_AttrText, ACAD_KeyTip, ACAD_DisplayMode, ACAD_MinWidth);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            return pItem;
        }
        /// <summary>
        /// Unlike the other element writers, this pre-creates an attribute for every key in Attrs,
        /// so every attribute read from the file is written back. It needs no exception guard,
        /// because every key exists. Nested elements are not written.
        /// </summary>
        protected XmlElement WriteDataBoundDropDown(ZwRibbonElement element)
        {
            // Null or empty keys are skipped by CreateElement, so only such keys would lack an
            // attribute when the loop below assigns values.
            XmlElement pItem = CreateElement(ACAD_RibbonDataBoundDropDown, element.Attrs.Keys.ToArray());
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            // Null values are skipped and stay as empty attributes.
            foreach (var item in element.Attrs)
            {
                if (item.Value != null)
                {
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
            }
            return pItem;
        }
        /// <summary>
        /// Writes a separator with UID, Id and SeparatorStyle. The "---" Name set on read is not an
        /// XML attribute and is not written.
        /// </summary>
        protected XmlElement WriteSeparator(ZwRibbonElement element)
        {
            XmlElement pItem = CreateElement(ACAD_RibbonSeparator, ACAD_UID, ACAD_Id, ACAD_SeparatorStyle);
            XmlElement pIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
            WriteMDVersion(pIMD, element.ModifiedRev);
            pItem.AppendChild(pIMD);
            foreach (var item in element.Attrs)
            {
                try
                {
                    if (item.Value == null)
                    {
                        continue;
                    }
                    pItem.Attributes[item.Key].Value = item.Value.ToString();
                }
                catch (Exception)
                {
                }
            }
            return pItem;
        }
        /// <summary>
        /// Builds the tab collection from m_Tabs. Each tab gets its attributes, then ModifiedRev,
        /// Name, Alias and its panel references, in that child order.
        /// </summary>
        protected XmlElement WriteRibbonTabSourceCollection()
        {
            XmlElement pTabSourceCollection = CreateElement(ACAD_RibbonTabSourceCollection);
            foreach (ZwRibbonTabSource tab in m_Tabs)
            {
                // All four attributes are always written, so a tab read without a KeyTip or
                // DisplayType saves them as empty strings.
                XmlElement pTabSource = CreateElement(ACAD_RibbonTabSource, ACAD_AttrText, ACAD_UID, ACAD_KeyTip, ACAD_DisplayType);
                XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                XmlElement pAlias = CreateElement(ACAD_Alias);
                pTabSource.Attributes[ACAD_AttrText].Value = tab.Text;
                pTabSource.Attributes[ACAD_UID].Value = tab.UID;
                pTabSource.Attributes[ACAD_KeyTip].Value = tab.KeyTip;
                pTabSource.Attributes[ACAD_DisplayType].Value= tab.DisplayType;
                WriteMDVersion(pMD, tab.ModifiedRev);
                WriteNameNode(pName, tab.Name);
                pAlias.InnerText = tab.Alias;

                pTabSource.AppendChild(pMD);
                pTabSource.AppendChild(pName);
                pTabSource.AppendChild(pAlias);

                // Each panel reference carries UID, PanelId and ResizeStyle, plus a ModifiedRev
                // child.
                foreach (ZwRibbonPanelSourceReference pNode in tab.pPanels)
                {
                    XmlElement pPanelRef = CreateElement(ACAD_RibbonPanelSourceReference, ACAD_UID, ACAD_PanelId, ACAD_ResizeStyle);
                    XmlElement pPMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                    WriteMDVersion(pPMD, pNode.ModifiedRev);
                  
                    pPanelRef.Attributes[ACAD_UID].Value = pNode.UID;
                    pPanelRef.Attributes[ACAD_PanelId].Value= pNode.PanelId;
                    pPanelRef.Attributes[ACAD_ResizeStyle].Value = pNode.ResizeStyle;
                    pPanelRef.AppendChild(pPMD);
                    pTabSource.AppendChild(pPanelRef);
                }
                pTabSourceCollection.AppendChild(pTabSource);
            }
            return pTabSourceCollection;
        }
        /// <summary>
        /// Builds the selector collection from m_ContTabs. Rule, UID and Tabs are written back as
        /// the raw strings that were read.
        /// </summary>
        protected XmlElement WriteRibbonTabSelectors()
        {
            XmlElement pSelectors = CreateElement(ACAD_RibbonTabSelectors);
            foreach (ZwRibbonTabSelector selector in m_ContTabs)
            {
                XmlElement pSelector = CreateElement(ACAD_RibbonTabSelector, ACAD_Rule, ACAD_UID, ACAD_Tabs);
                XmlElement pSMd = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                WriteMDVersion(pSMd, selector.ModifiedRev);
                pSelector.Attributes[ACAD_Rule].Value = selector.Rule;
                pSelector.Attributes[ACAD_UID].Value = selector.UID;
                pSelector.Attributes[ACAD_Tabs].Value = selector.Tabs;
                pSelector.AppendChild(pSMd);

                pSelectors.AppendChild(pSelector);
            }
            return pSelectors;
        }
        /// <summary>
        /// Builds a detached AcceleratorRoot element from m_Accelerators and returns it without
        /// saving; null is returned when the accelerators were never read. Each MenuAccelerator
        /// holds a ModifiedRev, and an Accelerator containing MenuItem with MacroRef followed by
        /// KeyCombo.
        /// </summary>
        protected XmlElement WriteRibbonAcceleratorRoot()
        {
            if (m_Accelerators == null)
            {
                return null;
            }
            // The namespace values come from the root read earlier; when they were absent on read,
            // they are written as empty attributes.
            XmlElement pRoot = CreateElement(ACAD_AcceleratorRoot, ACAD_xsi, ACAD_xsd);
            pRoot.Attributes[ACAD_xsi].Value = m_Accelerators.xsi;
            pRoot.Attributes[ACAD_xsd].Value = m_Accelerators.xsd;
            foreach (ZwMenuAccelerator pAcc in m_Accelerators.Accelerators)
            {
                XmlElement pMenuAcc = CreateElement(ACAD_MenuAccelerator, ACAD_UID);
                XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                WriteMDVersion(pMD, pAcc.ModifiedRev);
                pMenuAcc.AppendChild(pMD);
                pMenuAcc.Attributes[ACAD_UID].Value = pAcc.UID;

                // Here KeyCombo and MenuItem are nested inside an Accelerator element, while
                // GetAcceleratorRoot looks them up directly under MenuAccelerator.
                XmlElement pAccel = CreateElement(ACAD_Accelerator);
                XmlElement pKeyCombo = CreateElement(ACAD_KeyCombo, ACAD_accKeys, ACAD_AccelChar, ACAD_bUseVirtual);
                pKeyCombo.Attributes[ACAD_accKeys].Value = pAcc.Accelerator.KeyCombo.accKeys;
                pKeyCombo.Attributes[ACAD_AccelChar].Value = pAcc.Accelerator.KeyCombo.AccelChar;
                pKeyCombo.Attributes[ACAD_bUseVirtual].Value = pAcc.Accelerator.KeyCombo.bUseVirtual;
                XmlElement pMenuItem = CreateElement(ACAD_MenuItem);
                XmlElement pRef = CreateElement(ACAD_MacroRef, ACAD_MenuMacroID);
                pRef.Attributes[ACAD_MenuMacroID].Value = pAcc.Accelerator.MenuItem.MacroRef.MenuMacroID;
                pMenuItem.AppendChild(pRef);
                pAccel.AppendChild(pMenuItem);
                pAccel.AppendChild(pKeyCombo);
                pMenuAcc.AppendChild(pAccel);
                pRoot.AppendChild(pMenuAcc);
            }
            return pRoot;
        }
        /// <summary>
        /// Rewrites the pop menu part from m_PopMenuRoot. The root is emptied and given fixed
        /// namespace declarations, then each menu is written with its revision, up to two aliases,
        /// its name and its items. It returns false if the file cannot be reloaded or saved, or if
        /// there is no root object.
        /// </summary>
        protected bool WritePopMenuRoot()
        {
            if (!IsValid(m_strPopMenuFile))
            {
                return false;
            }
            // This check runs after the reload but before the root is emptied, so on this path the
            // file on disk is unchanged.
            if (m_PopMenuRoot==null)
                return false;
            // RemoveAll leaves the root with no attributes, so the branch below always runs.
            m_pRoot.RemoveAll();
            // The namespace values written here are fixed strings rather than the xsi and xsd that
            // were read into m_PopMenuRoot.
            if (m_pRoot.Attributes.Count==0)
            {
                XmlAttribute attr= m_doc.CreateAttribute(ACAD_xsi);
                XmlAttribute attr1 = m_doc.CreateAttribute(ACAD_xsd);
                m_pRoot.Attributes.Append(attr);
                m_pRoot.Attributes.Append(attr1);

                m_pRoot.Attributes[ACAD_xsi].Value = "http://www.w3.org/2001/XMLSchema-instance";
                m_pRoot.Attributes[ACAD_xsd].Value = "http://www.w3.org/2001/XMLSchema";
            }
            foreach (ZwPopMenu pPop in m_PopMenuRoot.PopMenus)
            {
                XmlElement pPopmenu = CreateElement(ACAD_PopMenu, ACAD_hasDiesel, ACAD_UID);
                pPopmenu.Attributes[ACAD_hasDiesel].Value = pPop.hasDiesel;
                pPopmenu.Attributes[ACAD_UID].Value = pPop.UID;
                XmlElement pPMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                WriteMDVersion(pPMD, pPop.ModifiedRev);
                pPopmenu.AppendChild(pPMD);
                // An alias is written only when it is non-empty, matching the two-slot limit on
                // read. Example: Alias1 set and Alias2 empty gives one Alias element.
                if (!string.IsNullOrEmpty(pPop.Alias1))
                {
                    XmlElement pAlias1 = CreateElement(ACAD_Alias);
                    pAlias1.InnerText = pPop.Alias1;
                    pPopmenu.AppendChild(pAlias1);
                }
                if (!string.IsNullOrEmpty(pPop.Alias2))
                {
                    XmlElement pAlias2 = CreateElement(ACAD_Alias);
                    pAlias2.InnerText = pPop.Alias2;
                    pPopmenu.AppendChild(pAlias2);
                }
                XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                WriteNameNode(pName, pPop.Name);
                pPopmenu.AppendChild(pName);
                // Items are written by runtime type. Only ZwPopMenuItem and ZwPopMenuRef have
                // branches, so any other ZwPopMenuItemBase subclass is skipped.
                foreach (ZwPopMenuItemBase pitem in pPop.MenuItems)
                {
                    XmlElement pTem=null;
                    if (pitem is ZwPopMenuItem)
                    {
                        pTem = CreateElement(ACAD_PopMenuItem, ACAD_IsSeparator, ACAD_hasDiesel, ACAD_UID);
                        pTem.Attributes[ACAD_IsSeparator].Value = (pitem as ZwPopMenuItem).IsSeparator;
                        pTem.Attributes[ACAD_hasDiesel].Value = (pitem as ZwPopMenuItem).hasDiesel;
                        pTem.Attributes[ACAD_UID].Value = (pitem as ZwPopMenuItem).UID;
                        XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                        WriteMDVersion(pMD, (pitem as ZwPopMenuItem).ModifiedRev);
                        pTem.AppendChild(pMD);
                        // A separator is written with only its attributes and ModifiedRev. Other
                        // items also get a NameRef and a MenuItem with a MacroRef.
                        if (string.Compare((pitem as ZwPopMenuItem).IsSeparator,"true",true)==0)
                        {
                            pPopmenu.AppendChild(pTem);
                        }
                        else
                        {
                            XmlElement pNameRef = CreateElement(ACAD_NameRef, ACAD_xlate, ACAD_UID);
                            WriteNameNode(pNameRef, (pitem as ZwPopMenuItem).NameRef);
                            pTem.AppendChild(pNameRef);
                            XmlElement pMenuItem = CreateElement(ACAD_MenuItem);
                            XmlElement pMacroRef = CreateElement(ACAD_MacroRef, ACAD_MenuMacroID);
                            pMacroRef.Attributes[ACAD_MenuMacroID].Value = (pitem as ZwPopMenuItem).MenuItem.MacroRef.MenuMacroID;
                            pMenuItem.AppendChild(pMacroRef);
                            pTem.AppendChild(pMenuItem);
                            pPopmenu.AppendChild(pTem);
                        }
                    }
                    else if (pitem is ZwPopMenuRef)
                    {
                        // A reference to another pop menu keeps pUID so that the target menu can
                        // be found by its UID.
                        pTem=CreateElement(ACAD_PopMenuRef, ACAD_pUID, ACAD_UID);
                        pTem.Attributes[ACAD_pUID].Value = (pitem as ZwPopMenuRef).pUID;
                        pTem.Attributes[ACAD_UID].Value = (pitem as ZwPopMenuRef).UID;
                        XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                        WriteMDVersion(pMD, (pitem as ZwPopMenuRef).ModifiedRev);
                        pTem.AppendChild(pMD);
                        pPopmenu.AppendChild(pTem);
                    }
                }
                m_pRoot.AppendChild(pPopmenu);
            }
            try
            {
                m_doc.Save(m_strPopMenuFile);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Builds a detached ToolbarRoot element from m_ToolbarRoot and returns it without saving.
        /// GetToolBarRoot must have run at least once, so that m_ToolbarRoot is not null.
        /// </summary>
        protected XmlElement WriteToolBar()
        {
            // The toolbar geometry is held as strings, so it is written back exactly as read, with
            // no number formatting.
            XmlElement pRoot = CreateElement(ACAD_ToolbarRoot,ACAD_xsi,ACAD_xsd);
            pRoot.Attributes[ACAD_xsi].Value=m_ToolbarRoot.xsi;
            pRoot.Attributes[ACAD_xsd].Value=m_ToolbarRoot.xsd;
            foreach (ZwToolbar bar in m_ToolbarRoot.ToolBars)
            {
                XmlElement pBar = CreateElement(ACAD_Toolbar, ACAD_ToolbarOrient, ACAD_ToolbarVisible, ACAD_xval, ACAD_yval, ACAD_rows, ACAD_UID);
                pBar.Attributes[ACAD_ToolbarOrient].Value=bar.ToolbarOrient;
                pBar.Attributes[ACAD_ToolbarVisible].Value=bar.ToolbarVisible;
                pBar.Attributes[ACAD_xval].Value=bar.xval;
                pBar.Attributes[ACAD_yval].Value=bar.yval;
                pBar.Attributes[ACAD_rows].Value=bar.rows;
                pBar.Attributes[ACAD_UID].Value=bar.UID;
                
                XmlElement pMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                WriteMDVersion(pMD, bar.ModifiedRev);
                pBar.AppendChild(pMD);

                // Only toolbars whose flyout was present on read have one here. For those, the
                // name and both image elements are always written, even when empty.
                if (bar.ToolbarFlyout!=null)
                {
                    XmlElement pFlyout = CreateElement(ACAD_ToolbarFlyout, ACAD_UseOwnIcon, ACAD_pTargetAlias, ACAD_UID);
                    pFlyout.Attributes[ACAD_UseOwnIcon].Value=bar.ToolbarFlyout.UseOwnIcon;
                    pFlyout.Attributes[ACAD_pTargetAlias].Value = bar.ToolbarFlyout.pTargetAlias;
                    pFlyout.Attributes[ACAD_UID].Value=bar.ToolbarFlyout.UID;
                    XmlElement pFlyoutMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                    WriteMDVersion(pFlyoutMD, bar.ToolbarFlyout.ModifiedRev);
                    pFlyout.AppendChild(pFlyoutMD);
                    XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                    WriteNameNode(pName, bar.ToolbarFlyout.FlyoutName);
                    pFlyout.AppendChild(pName);
                    // Image names go into a Name attribute, matching how GetToolBarRoot reads
                    // them.
                    XmlElement pSmall = CreateElement(ACAD_SmallImage, ACAD_Name);
                    XmlElement pLarge = CreateElement(ACAD_LargeImage, ACAD_Name);
                    pSmall.Attributes[ACAD_Name].Value=bar.ToolbarFlyout.SmallImage;
                    pLarge.Attributes[ACAD_Name].Value=bar.ToolbarFlyout.LargeImage;
                    pFlyout.AppendChild(pSmall);
                    pFlyout.AppendChild(pLarge);
                    pBar.AppendChild(pFlyout);
                }
                foreach (ZwToolbarButton item in bar.ToolbarButtons)
                {
                    XmlElement pItem = CreateElement(ACAD_ToolBarButton, ACAD_IsSeparator, ACAD_UID);
                    pItem.Attributes[ACAD_IsSeparator].Value = item.IsSeparator;
                    pItem.Attributes[ACAD_UID].Value = item.UID;
                    XmlElement pMDIMD = CreateElement(ACAD_ModifiedRev, ACAD_MajorVersion, ACAD_MinorVersion, ACAD_UserVersion);
                    WriteMDVersion(pMDIMD,item.ModifiedRev);
                    pItem.AppendChild(pMDIMD);
                    // The separator test ignores case, as on read. A separator gets only its
                    // attributes and ModifiedRev; other buttons also get a Name and a MenuItem
                    // with a MacroRef.
                    if (string.Compare(item.IsSeparator,"true",true)==0)
                    {
                        pBar.AppendChild(pItem);
                    }
                    else
                    {
                        XmlElement pName = CreateElement(ACAD_Name, ACAD_xlate, ACAD_UID);
                        WriteNameNode(pName, item.Name);
                        pItem.AppendChild(pName);
                        XmlElement pMenuItem = CreateElement(ACAD_MenuItem);
                        XmlElement pRef = CreateElement(ACAD_MacroRef, ACAD_MenuMacroID);
                        pRef.Attributes[ACAD_MenuMacroID].Value=item.MenuItem.MacroRef.MenuMacroID;
                        pMenuItem.AppendChild(pRef);
                        pItem.AppendChild(pMenuItem);
                        pBar.AppendChild(pItem);
                    }
                }
                pRoot.AppendChild(pBar);
            }
            return pRoot;
        }
        /// <summary>
        /// Forwards synchronously to the shared message center.
        /// </summary>
        public virtual void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        /// <summary>
        /// Forwards to the shared message center's post path with the same arguments.
        /// </summary>
        public virtual void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        /// <summary>
        /// Handles the messages subscribed in the constructor. A macro UID passed as a string
        /// triggers a lookup and a reply message. Macro objects passed as wParam are added to or
        /// removed from the first macro group. A reset clears IsCurrentFile.
        /// </summary>
        public virtual void OnMessage(MsgType nId, object wParam, object lParam)
        {
            switch (nId)
            {
                // wParam must be a non-empty string holding a macro UID. The first macro matching
                // it, case-insensitively, has its large image name sent as ID_MSG_GetCtrlImage.
                case MsgType.ID_MSG_ChangeCurWorkSpace:
                    if (wParam is string && !string.IsNullOrEmpty(wParam.ToString()))
                    {
                        foreach (ZwMacroGroup group in m_MenuGroup.MacroGroup)
                        {
                            // Groups are searched in order, and the break after a match means at
                            // most one image request is sent.
                            ZwMenuMacro pMacro = group.Macros.Find(s => { return string.Compare(s.UID, wParam.ToString(), true) == 0; });
                            if (pMacro != null)
                            {
                                m_MsgCenter.SendMessage(null, null, MsgType.ID_MSG_GetCtrlImage, pMacro.Macro.sLargeImage, null);
                                break;
                            }
                        }
                    }
                    // Returning here has the same effect as the break used by the other cases.
                    return;
                // This does the same lookup as the case above, but sends the whole macro object as
                // ID_MSG_GetCtrlMacro.
                case MsgType.ID_MSG_ChangeDefaultWorkSpace:
                    if (wParam is string && !string.IsNullOrEmpty(wParam.ToString()))
                    {
                        foreach (ZwMacroGroup group in m_MenuGroup.MacroGroup)
                        {
                            ZwMenuMacro pMacro = group.Macros.Find(s => { return string.Compare(s.UID, wParam.ToString(), true) == 0; });
                            if (pMacro != null)
                            {
                                m_MsgCenter.SendMessage(null, null, MsgType.ID_MSG_GetCtrlMacro, pMacro, null);
                                break;
                            }
                        }
                    }
                    break;
                // Only the file flagged as current adds the macro, so when several file objects
                // are subscribed, just one of them takes it.
                case MsgType.ID_MSG_ChangeItem:
                    // The checks below require a non-null ZwMenuMacro and at least one macro group
                    // with a macro list, because the macro always goes into group 0.
                    if (IsCurrentFile)
                    {
                        if (wParam!=null && wParam is ZwMenuMacro && m_MenuGroup!=null && m_MenuGroup.MacroGroup!=null 
                            && m_MenuGroup.MacroGroup.Count>0 && m_MenuGroup.MacroGroup[0].Macros!=null)
                        {
                            ZwMenuMacro macro = wParam as ZwMenuMacro;
                            // The macro's type is overwritten with a resource string before it is
                            // stored, so WriteMenuMacro later saves that type.
                            macro.Macro.type =ZwWpfHelp.m_ResCenter.GetResource("ID_RB3448", EnumResourceType.Ribbon).ToString();
                            // List.Add does not check for duplicates, so the same macro sent twice
                            // is stored twice.
                            m_MenuGroup.MacroGroup[0].Macros.Add(macro);
                        }
                    }
                    break;
                // Unlike ChangeItem, deletion is not limited to the current file, so every
                // subscribed file removes the macro from its first group.
                case MsgType.ID_MSG_DELETEITEM:
                    if (wParam != null && wParam is ZwMenuMacro && m_MenuGroup != null && m_MenuGroup.MacroGroup != null
                        && m_MenuGroup.MacroGroup.Count > 0 && m_MenuGroup.MacroGroup[0].Macros != null)
                    {
                        ZwMenuMacro macro = wParam as ZwMenuMacro;
                        // List.Remove matches by Equals and removes only the first occurrence, and
                        // only from group 0.
                        m_MenuGroup.MacroGroup[0].Macros.Remove(macro);
                    }
                    break;
                case MsgType.ID_MSG_ChangeNode:
                    if (wParam != null && wParam is ZwRibbonTabNode)
                    {

                    }
                    break;
                // After a reset, no file adds macros on ID_MSG_ChangeItem until IsCurrentFile is
                // set again.
                case MsgType.ID_MSG_RESET_CUISUCCESS:
                    IsCurrentFile = false;
                    break;
            }
        }

        public virtual bool Compress(string sTartgetPath, string sCompressName)
        {
            return false;
        }

        public virtual bool UnCompress(string sSource, string sTartgetPath)
        {
            return false;
        }

        public IMnuFile ChangeToMnuFile()
        {
            return null;
        }
        /// <summary>
        /// Creates a new container file from three skeleton parts (macro group, ribbon root and
        /// workspace root), compresses them and loads the result as a temporary file. It returns
        /// null when sPath is empty, when the folder is missing, or when any step throws.
        /// </summary>
        public static ICUIFile CreateNewCUIFile(string sPath)
        {
            // An empty path is rejected before any file system call.
            if (string.IsNullOrEmpty(sPath))
            {
                return null;
            }
            try
            {
                // Only an existing folder is accepted; the Temp sibling below is created on
                // demand.
                if (System.IO.Directory.Exists(sPath)==false)
                {
                    return null;
                }
                // The paths are joined by plain concatenation, so sPath is expected to end with a
                // separator. Example: "D:\work\" gives the temp folder "D:\work\Temp" and the
                // container "D:\work\ZaldeLixTempCUI.CUIX".
                string sTempPath = sPath + "Temp";
                if (System.IO.Directory.Exists(sTempPath) == false)
                {
                    System.IO.Directory.CreateDirectory(sTempPath);
                }
                // These three part names are the files placed in the temp folder and compressed
                // into the container.
                string strMenuGroupFile = sTempPath + @"\ZwMenuGroup.cui";
                string strRibbonRootFile = sTempPath + @"\ZwRibbonRoot.cui";
                string strWSRootFile = sTempPath + @"\ZwWorkspaceRoot.cui";
                // The container file lives beside the Temp folder, not inside it.
                string sFile = sPath + "ZaldeLixTempCUI.CUIX";
                // The old parts are deleted because FileMode.OpenOrCreate does not truncate, and a
                // shorter new skeleton written over a longer old file would leave trailing bytes.
                if (System.IO.File.Exists(strMenuGroupFile))
                {
                    System.IO.File.Delete(strMenuGroupFile);
                }
                if (System.IO.File.Exists(strRibbonRootFile))
                {
                    System.IO.File.Delete(strRibbonRootFile);
                }
                if (System.IO.File.Exists(strWSRootFile))
                {
                    System.IO.File.Delete(strWSRootFile);
                }

                // Each skeleton is written with WriteLine, then flushed and closed before the next
                // one starts, so the compressor sees complete files.
                FileStream fs = System.IO.File.Open(strMenuGroupFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
                StreamWriter sw = new StreamWriter(fs);
                sw.WriteLine("<MenuGroup Name=\"ZALDELIX\" DisplayName=\"ZALDELIX\">");
                sw.WriteLine("<MacroGroup Name=\"ACADMacros\" Citizen=\"A\">");
                sw.WriteLine("</MacroGroup>");
                sw.WriteLine("</MenuGroup>");
                // Closing the writer also closes the stream under it, so closing fs afterwards has
                // no further effect.
                sw.Flush();
                sw.Close();
                sw = null;
                fs.Close();
                fs = null;


                fs = System.IO.File.Open(strRibbonRootFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
                sw = new StreamWriter(fs);
                sw.WriteLine("<RibbonRoot>");
                sw.WriteLine("<RibbonPanelSourceCollection>");
                sw.WriteLine("</RibbonPanelSourceCollection>");
                sw.WriteLine("<RibbonTabSourceCollection>");
                sw.WriteLine("</RibbonTabSourceCollection>");
                sw.WriteLine("<RibbonTabSelectors>");
                sw.WriteLine("</RibbonTabSelectors>");
                sw.WriteLine("</RibbonRoot>");
                sw.Flush();
                sw.Close();
                sw = null;
                fs.Close();
                fs = null;

                fs = System.IO.File.Open(strWSRootFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite);
                sw = new StreamWriter(fs);
                sw.WriteLine("<WorkspaceRoot>");
                sw.WriteLine("<WorkspaceConfigRoot>");
                sw.WriteLine("</WorkspaceConfigRoot>");
                sw.WriteLine("</WorkspaceRoot>");
                sw.Flush();
                sw.Close();
                sw = null;
                fs.Close();
                fs = null;
                // The whole temp folder is compressed, so any other files left in it also end up
                // in the container.
                ZwZip zip = new ZwZip();
                zip.Compress(sTempPath, sFile);
                // The new object is a ZaldeLixCUIFile, so its constructor subscribes it to the
                // message center like any other file object.
                ZaldeLixCUIFile pITemCui = new ZaldeLixCUIFile();
                pITemCui.Load(sFile);
                // The flag is set after Load, so Load cannot reset it.
                pITemCui.m_bIsTempFile = true;
                return pITemCui;
            }
            catch (Exception)
            {
                // Any I/O or compression error yields null, with no partial object returned.
                return null;
            }

        }

        /// <summary>
        /// Copies an image into a per-file folder under the system temp path, overwriting any file
        /// of the same name. It returns false for an empty or missing source, or when the copy
        /// throws.
        /// </summary>
        public bool ImportImage(string sFilePath)
        {
            if (string.IsNullOrEmpty(sFilePath) || File.Exists(sFilePath) == false)
            {
                return false;
            }
            try
            {
                // Path.GetTempPath ends with a separator, so a file named Main and the source
                // "icon.bmp" give "<temp>\Main\icon.bmp".
                string sImportName = Path.GetTempPath() + MenuFileName + @"\" + Path.GetFileName(sFilePath);
                // File.Copy does not create the Main folder, so the call returns false unless that
                // folder already exists.
                File.Copy(sFilePath, sImportName, true);
                return true;
            }
            catch (Exception )
            {
                
                return false;
            }
        }

        /// <summary>
        /// Finds an image file under sPath, searching all subfolders. A name already ending in .bmp
        /// or .ico (any case) is searched as given; otherwise name.ico is tried before name.bmp. It
        /// returns the first hit, or an empty string when nothing matches or a search throws.
        /// </summary>
        public string SearchImageFileInPath(string sImageName, string sPath)
        {
            if (string.IsNullOrEmpty(sImageName))
            {
                return string.Empty;
            }

            if (string.IsNullOrEmpty(sPath) || Directory.Exists(sPath) == false)
            {
                return string.Empty;
            }
            try
            {
                bool bImage = false;

                string sNameIco = string.Empty;
                string sNameBmp = string.Empty;

                // ToUpper makes the extension check case-insensitive, so "Line.Bmp" counts as
                // already having an extension.
                if (sImageName.ToUpper().EndsWith(".BMP") || sImageName.ToUpper().EndsWith(".ICO"))
                {
                    bImage = true;
                }
                else
                {
                    sNameBmp = sImageName + ".bmp";
                    sNameIco = sImageName + ".ico";
                }
                if (bImage)
                {
                    // The name is used as a search pattern, so wildcard characters in it widen the
                    // match. The first entry returned is taken.
                    string[] arrayFiles = Directory.GetFiles(sPath, sImageName, SearchOption.AllDirectories);
                    if (arrayFiles != null && arrayFiles.Count() > 0)
                    {
                        return arrayFiles[0];
                    }
                    return string.Empty;
                }
                // Without an extension, "LINE" is first searched as "LINE.ico" and then as
                // "LINE.bmp", so an icon wins when both exist.
                string[] arrayITemFiles = Directory.GetFiles(sPath, sNameIco, SearchOption.AllDirectories);
                if (arrayITemFiles != null && arrayITemFiles.Count() > 0)
                {
                    return arrayITemFiles[0];
                }
                // The .bmp search runs only when no .ico file was found.
                arrayITemFiles = Directory.GetFiles(sPath, sNameBmp, SearchOption.AllDirectories);
                if (arrayITemFiles != null && arrayITemFiles.Count() > 0)
                {
                    return arrayITemFiles[0];
                }

                return string.Empty;
            }
            catch (Exception )
            {
                
                return string.Empty;
            }
        }
        /// <summary>
        /// Deletes an imported image from the per-file temp folder that ImportImage copies into.
        /// Errors while deleting are swallowed.
        /// </summary>
        public void DeleteImageFile(string sFileName)
        {
            // This builds the same path as ImportImage: the temp root, then the menu file name,
            // then the image name.
            string sFile = Path.GetTempPath() + MenuFileName + @"\" + sFileName;
            // The delete is attempted only while the menu file itself exists on disk. File.Delete
            // does not throw when the image is already gone.
            if (File.Exists(FullFileName))
            {
                try
                {
                    File.Delete(sFile);
                }
                catch (Exception )
                {
                }
            }
        }
        /// <summary>
        /// Two files count as the same when their stored full names match, ignoring case. pFile
        /// must be a ZwCUIFile: for any other ICUIFile, or for null, the as cast gives null and
        /// reading FullFileName throws.
        /// </summary>
        public bool IsSameFile(ICUIFile pFile)
        {
            bool bRes = false;
            // The comparison is on raw text, so a relative and an absolute path to the same file
            // do not match.
            string str = (pFile as ZwCUIFile).FullFileName;
            bRes = string.Compare(FullFileName, str, true) == 0;
            return bRes;
        }
    }
}
