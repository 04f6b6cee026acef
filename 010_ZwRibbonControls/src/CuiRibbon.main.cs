/*
 * Hosts the application ribbon as a WPF user control. The constructor records the main CUI tree,
 * reads three contextual styles from the first merged resource dictionary, creates one feed object
 * per kind of drawing data and subscribes the control to every message in m_RibbonMessages.
 * InitRibbon rebuilds the ribbon from a workspace. It detaches and empties the custom controls and
 * cached tabs and buttons, lets the workspace's ribbon menu fill _ribbon, adds the app tab,
 * selects the first ordinary tab, attaches context menus and hides the commands the product
 * edition excludes. The static wrapperObj and cuiRibbon are reached by other code through the
 * class.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using EvnoTec.Controls.ZwRibbon;
using CppInteropWrapper;
using ZwRibbonBase;
using GarreBex;
using ZwRibbonEventDispatcher;

namespace ZwRibbonControls
{
    /// <summary>
    /// The application ribbon: built from the current CUI workspace, fed by the drawing through the *Net
    /// classes, driven by the host through IRibbonUI and by the message bus.
    /// </summary>
    public partial class CuiRibbon : UserControl, IRibbonUI, IZwWpfMsg
    {
        #region member

        // the host's bridge, shared by the ribbon and its controls
        public static CMCppWrapper wrapperObj = new CMCppWrapper();
        // the ribbon the host shows
        public static IRibbonUI cuiRibbon;

        /// <summary>
        /// The CUI tree that macros and the main CUI file's images are looked up in; the
        /// constructor also publishes it as ZwUCHelp.G_MainTree.
        /// </summary>
        private ZwCUIMainTree mainTree;
        /// <summary>
        /// Taken from ZwWpfHelp when the instance is created, so every ribbon instance subscribes
        /// to the same center.
        /// </summary>
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

        // the drawing's feeds
        private ZwDocNet DocNet;
        private ZwLayerNet LayerNet;
        private ZwColorNet ColorNet;
        private ZwLineTypeNet LineTypeNet;
        private ZwLineWeightNet LineWeightNet;
        private ZwTextStyleNet TextStyleNet;
        private ZwFontSizeNet FontSizeNet;
        private ZwDimStyleNet DimStyleNet;
        private zwTableStyleNet tblStyleNet;
        private ZwMleaderStyleNet MLStyleNet;
        private ZwVisualStyleNet VisStyleNet;
        private ZwUCSNet UcsNet;
        private ZwViewNet ViewNet;
        private ZwViewportNet ViewportNet;
        private ZwCirclSideNet CircleSideNet;
        private ZwRedoUndoNet RedoUndoNet;

        // tabs, groups and buttons
        private RibbonTab m_TabExreference;
        private RibbonTab m_TabTableCell;
        private RibbonTab m_pCurTab;
        private RibbonToggleButton m_syncBtn;
        private RibbonSplitButton m_qtUndo;
        private RibbonSplitButton m_qtRedo;
        /// <summary>
        /// InitRibbon sets these two lists to null on every rebuild, not to empty lists.
        /// </summary>
        private List<object> m_tilemodeButtons;
        private List<RibbonToggleButton> m_toggleButtons;
        // the split buttons that show a system variable's state, by UID
        private Dictionary<string, RibbonSplitButton> m_sysVarButtons = new Dictionary<string, RibbonSplitButton>(StringComparer.OrdinalIgnoreCase);

        // the custom controls
        private List<ComboBoxBase> m_ComboBoxControls = new List<ComboBoxBase>();
        private List<ListBoxBase> m_ListControls = new List<ListBoxBase>();
        private List<Control> m_OtherCustomControls = new List<Control>();

        // titles and flags
        private string m_sMainTitle = wrapperObj.ReturnProductNameString();
        private string m_sTempTitle = string.Empty;
        private int m_TabCount;
        /// <summary>
        /// Whether the last workspace passed to InitRibbon is a ribbon workspace; true until the
        /// first call.
        /// </summary>
        private bool m_bIsRibbon = true;
        private bool m_bIsCustomControlsEnabled = true;

        private RibbonCommand m_cmdContext = ZwCommandRibbonMenuItem.CreateCommand();
        private LinearGradientBrush m_ItemMouseOverBrush = new LinearGradientBrush();
        private LinearGradientBrush m_ItemMouseOverBorder = new LinearGradientBrush();
        private Style RibbonContextHeaderStyle;
        private Style RibbonContextTabStyle;
        private Style RibbonContextGroupStyle;
        // the elements the edition hides
        private List<FrameworkElement> m_EditionHidden = new List<FrameworkElement>();

        // the messages OnMessage handles
        private static readonly MsgType[] m_RibbonMessages = new MsgType[]
        {
            MsgType.AC_COMMAND_ACTIVATE_END, MsgType.AC_PC_PRODUCT_TYPE_CHANGE, MsgType.AC_PC_MINONLYBUTTON,
            MsgType.AC_PC_RIBBON_ONLY_BUTTON_UP, MsgType.AC_PC_SMALL_ICON_UP, MsgType.AC_PC_HIDEOREXPANDRIBBON,
            MsgType.AC_PC_RIBBON_CAPTION_CLICK, MsgType.RIBBON_CREATE_CUSTOM_CONTROL, MsgType.RIBBON_REDO_ENABLE,
            MsgType.RIBBON_UNDO_ENABLE, MsgType.RIBBON_ADD_TILEMODE_BUTTON, MsgType.RIBBON_UPDATE_TILEMODE_BUTTONS,
            MsgType.RIBBON_ADD_TOGGLE_BUTTON, MsgType.RIBBON_UPDATE_TOGGLE_BUTTONS, MsgType.AC_PC_IS_HAVING_DOCUMENT,
            MsgType.AC_PC_RIBBON_SHOW_MENU, MsgType.AC_PC_ACTIVE_CUISUB, MsgType.RIBBON_CMD_UPDATE,
            MsgType.AC_PC_RIBBON_CONTEXTTYPE_CHANGE, MsgType.AC_COMMAND_SHOW_SETTINGS, MsgType.RIBBON_CTRL_SET_ENABLE,
            MsgType.RIBBON_UPDATE, MsgType.AC_PC_QUICK_CMD, MsgType.AC_PC_COMMAND_RIBBON_UPDATE_SEPARTOR,
            MsgType.AC_PC_COMMAND_RIBBON_IMG, (MsgType)0xF0A2, MsgType.SetAllTheTabItemVisible, MsgType.MSG_SET_SPLITBUTTON_ARROW,
            MsgType.SetChangedSysVarState,
        };
        #endregion

        /// <summary>
        /// Read-only access to _ribbon, the ribbon element that InitRibbon empties and refills.
        /// </summary>
        public Ribbon2 Ribbon
        {
            get { return _ribbon; }
        }

        /// <summary>
        /// InitializeComponent must run first, because the style lookups and m_skinButton come from
        /// the markup's resources and elements. Setting the static cuiRibbon makes the most
        /// recently constructed ribbon the one reached through the class.
        /// </summary>
        public CuiRibbon(ZwCUIMainTree pMainTree)
        {
            InitializeComponent();
            InitBackground();

            mainTree = pMainTree;
            ZwUCHelp.G_MainTree = pMainTree;
            cuiRibbon = this;

            // Index 0 of MergedDictionaries must exist or the indexer throws; a missing key gives
            // null through the as cast instead.
            RibbonContextHeaderStyle = this.Resources.MergedDictionaries[0]["RibbonContextHeaderStyle"] as Style;
            RibbonContextTabStyle = this.Resources.MergedDictionaries[0]["RibbonContextTabStyle"] as Style;
            RibbonContextGroupStyle = this.Resources.MergedDictionaries[0]["RibbonContextGroupStyle"] as Style;
            ZwUCHelp.m_pSkinButton = m_skinButton;

            DocNet = new ZwDocNet();
            LayerNet = new ZwLayerNet();
            ColorNet = new ZwColorNet();
            LineTypeNet = new ZwLineTypeNet();
            LineWeightNet = new ZwLineWeightNet();
            TextStyleNet = new ZwTextStyleNet();
            FontSizeNet = new ZwFontSizeNet();
            DimStyleNet = new ZwDimStyleNet();
            tblStyleNet = new zwTableStyleNet();
            MLStyleNet = new ZwMleaderStyleNet();
            VisStyleNet = new ZwVisualStyleNet();
            UcsNet = new ZwUCSNet();
            ViewNet = new ZwViewNet();
            ViewportNet = new ZwViewportNet();
            CircleSideNet = new ZwCirclSideNet();
            RedoUndoNet = new ZwRedoUndoNet();

            // Each MsgType in the array is subscribed once for this instance, so the center can
            // deliver all of them to this control.
            foreach (MsgType nId in m_RibbonMessages)
            {
                m_MsgCenter.SubscribeMsg(this, nId);
            }
        }

        #region Init Ribbon

        // Builds the ribbon from the workspace: its tabs, contextual tabs, QAT and custom controls, then the
        // App+ tab. The first time, the ribbon also starts listening to the active drawing.
        public void InitRibbon(ICUIWorkSpace pWS, bool bFirst)
        {
            // Only a ZwCUIWorkSpace is handled. Any other workspace, or null, returns before
            // anything is cleared, so the current ribbon stays as it is.
            ZwCUIWorkSpace pCuiWS = pWS as ZwCUIWorkSpace;
            if (pCuiWS == null)
            {
                return;
            }
            m_bIsRibbon = pWS.IsRibbonWorkspace();

            // The custom controls are detached from the drawing first. Then the ribbon, the QAT
            // and the lists holding those controls are emptied, so a rebuild starts from nothing
            // and the old controls get no more drawing messages.
            UnRegMessage();
            RemoveAllItem(_ribbon);
            if (_ribbon.QuickAccessToolBar != null)
            {
                _ribbon.QuickAccessToolBar.Items.Clear();
            }
            foreach (ComboBoxBase comboBox in m_ComboBoxControls)
            {
                comboBox.Items.Clear();
            }
            m_ComboBoxControls.Clear();
            foreach (ListBoxBase list in m_ListControls)
            {
                list.Items.Clear();
            }
            m_ListControls.Clear();
            m_OtherCustomControls.Clear();
            // The cached buttons and tabs belonged to the ribbon items just removed, so they are
            // dropped.
            m_tilemodeButtons = null;
            m_toggleButtons = null;
            m_sysVarButtons.Clear();
            m_syncBtn = null;
            m_qtUndo = null;
            m_qtRedo = null;
            m_TabExreference = null;
            m_TabTableCell = null;
            m_pCurTab = null;
            m_EditionHidden.Clear();

            // A workspace without a ribbon menu returns here, and because everything above has
            // already been cleared, the ribbon is left empty.
            ZwRibbonMenu pMenu = pCuiWS.GetRibbonMenu() as ZwRibbonMenu;
            if (pMenu == null)
            {
                return;
            }
            // The menu is given the target ribbon before Init, so Init builds into this ribbon.
            pMenu._ribbon = _ribbon;
            pMenu.Init();

            // The table and reference groups start collapsed on each rebuild.
            m_TableGroup.Visibility = Visibility.Collapsed;
            m_RefGroup.Visibility = Visibility.Collapsed;

            CZwTabApp pAppTab = new CZwTabApp();
            pAppTab._ribbon = _ribbon;
            pAppTab._Resource = ZwWpfHelp.m_ResCenter;
            pAppTab._GroupDlgStyle = this.Resources.MergedDictionaries[1]["RibbonGroupContextual"] as Style;
            // The data file path is derived from the product name, and the app tab is updated only
            // when LoadDataFile reports success.
            if (pAppTab.LoadDataFile(GetCustomMenuFileString("Software\\" + wrapperObj.ReturnProductNameString())))
            {
                pAppTab.UpdateAppTab();
            }

            // Counts the ordinary tabs, those without a contextual group header, and selects the
            // first of them. Example: tabs Home, a contextual Table tab and Insert give m_TabCount
            // 2, with Home selected.
            m_TabCount = 0;
            foreach (RibbonTab tab in GetTabs(_ribbon))
            {
                if (tab.ContextualTabGroupHeader == null)
                {
                    if (m_TabCount == 0)
                    {
                        tab.IsSelected = true;
                    }
                    m_TabCount++;
                }
            }

            // Only the QAT and the application menu get the context menu here; the ribbon's tabs
            // and groups are not walked by these two calls.
            SetElementContextMenu(Ribbon.QuickAccessToolBar);
            SetElementContextMenu(Ribbon.ApplicationMenu);
            // Edition filtering runs after the menu, the QAT and the app tab are built, so
            // CollectElements finds all of their items.
            SetProductType(ZwUCHelp.m_ProdType);

            // Drawing reactors are registered only on the first build, and only when a document is
            // active.
            if (bFirst && EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument != null)
            {
                RegRibbonDocReactor();
            }
            DocNet.SetNeedActivateAllCC();
        }

        // The custom controls stop listening to the drawing (while the ribbon is hidden).
        public void UnRegMessage()
        {
            foreach (ComboBoxBase comboBox in m_ComboBoxControls)
            {
                comboBox.UnRegMessage();
            }
            foreach (ListBoxBase list in m_ListControls)
            {
                list.UnRegMessage();
            }
        }

        // The custom controls listen to the drawing again.
        public void ReRegMessage()
        {
            foreach (ComboBoxBase comboBox in m_ComboBoxControls)
            {
                comboBox.ReRegistObject();
            }
            foreach (ListBoxBase list in m_ListControls)
            {
                list.ReRegistObject();
            }
        }

        #endregion

        #region Edition

        // Applies the product edition: the ribbon's commands that the edition does not provide are hidden.
        // An edition that is none of the licensed ones provides none of the commands an edition excludes.
        private void SetProductType(ProdType eType)
        {
            List<string> lstExclude = new List<string>();
            switch (eType)
            {
                case ProdType.PT_CAD:
                    lstExclude.AddRange(ZwUCHelp.m_STDExcludeCMD);
                    break;
                case ProdType.PT_Mechanical:
                    lstExclude.AddRange(ZwUCHelp.m_LITExcludeCMD);
                    break;
                default:
                    lstExclude.AddRange(ZwUCHelp.m_STDExcludeCMD);
                    lstExclude.AddRange(ZwUCHelp.m_LITExcludeCMD);
                    break;
            }

            // Elements are gathered from the ribbon tree and the QAT. Elements hidden by an
            // earlier call are shown again first, so after a change of edition only the current
            // edition's exclusions stay hidden.
            List<FrameworkElement> lstElements = new List<FrameworkElement>();
            CollectElements(_ribbon, lstElements);
            if (_ribbon.QuickAccessToolBar != null)
            {
                CollectElements(_ribbon.QuickAccessToolBar, lstElements);
            }
            foreach (FrameworkElement fe in m_EditionHidden)
            {
                fe.Visibility = Visibility.Visible;
            }
            m_EditionHidden.Clear();
            foreach (FrameworkElement fe in lstElements)
            {
                // An element can be matched only if its Tag is a ZwWpfElement with a command; the
                // command ID is then resolved to a macro through the CUI files.
                ZwWpfElement pWpfElement = fe.Tag as ZwWpfElement;
                if (pWpfElement == null || pWpfElement.GetCommand() == null)
                {
                    continue;
                }
                ZwMenuMacro pMacro = GetMacroById(pWpfElement.GetCommand().GetCommandID());
                if (pMacro == null || string.IsNullOrEmpty(pMacro.Macro.Command))
                {
                    continue;
                }
                // Matching is a case-sensitive substring test on the upper-cased, trimmed macro,
                // so exclude entries match only if they are upper case. Example: " ^C^C_plot "
                // becomes "^C^C_PLOT" and is hidden by an entry "PLOT".
                string sCommand = pMacro.Macro.Command.ToUpper().Trim();
                if (lstExclude.Find(s => sCommand.Contains(s)) != null)
                {
                    fe.Visibility = Visibility.Collapsed;
                    m_EditionHidden.Add(fe);
                }
            }
        }

        /// <summary>
        /// Returns the first macro found for the ID, searching the CUI files in the order the Keys
        /// collection gives them. Returns null for an empty ID, when there is no tree, or when no
        /// file has the macro.
        /// </summary>
        private ZwMenuMacro GetMacroById(string sId)
        {
            if (string.IsNullOrEmpty(sId) || mainTree == null)
            {
                return null;
            }
            foreach (ICUIFile pFile in mainTree.CUIFiles.Keys)
            {
                ZwCUIFile pCuiFile = pFile as ZwCUIFile;
                ZwMenuMacro pMacro = (pCuiFile == null) ? null : pCuiFile.GetMacroById(sId);
                if (pMacro != null)
                {
                    return pMacro;
                }
            }
            return null;
        }

        /// <summary>
        /// Depth-first walk that adds the element, then visits its items if it is an ItemsControl
        /// or its children if it is a Panel. Items that are not FrameworkElements are not added,
        /// and the Contains check keeps each element in the list only once.
        /// </summary>
        private void CollectElements(object ui, List<FrameworkElement> lstElements)
        {
            if (ui is FrameworkElement && !lstElements.Contains(ui as FrameworkElement))
            {
                lstElements.Add(ui as FrameworkElement);
            }
            if (ui is ItemsControl)
            {
                foreach (object item in (ui as ItemsControl).Items)
                {
                    CollectElements(item, lstElements);
                }
            }
            else if (ui is Panel)
            {
                foreach (object child in (ui as Panel).Children)
                {
                    CollectElements(child, lstElements);
                }
            }
        }

        #endregion

        #region helper

        // While no document is open (ribbon not visible) the application menu offers only New and Open.
        private void SetApplicationMenuOnRibbonVisibleEvent(bool bVisible)
        {
            if (Ribbon.ApplicationMenu == null)
            {
                return;
            }
            foreach (object item in Ribbon.ApplicationMenu.Items)
            {
                FrameworkElement fe = item as FrameworkElement;
                if (fe == null)
                {
                    continue;
                }
                ZwWpfElement pWpfElement = fe.Tag as ZwWpfElement;
                string sId = string.Empty;
                if (pWpfElement != null && pWpfElement.m_WpfInfo is ZwQuickAccessToolbarStandardItem)
                {
                    sId = (pWpfElement.m_WpfInfo as ZwQuickAccessToolbarStandardItem).Id;
                }
                // Items whose ID is ID_QTNew or ID_QTOpen, compared case-insensitively, stay
                // visible whatever bVisible is. Items without a standard-item ID get an empty sId
                // and follow bVisible.
                if (string.Compare(sId, "ID_QTNew", true) == 0 || string.Compare(sId, "ID_QTOpen", true) == 0)
                {
                    fe.Visibility = Visibility.Visible;
                }
                else
                {
                    fe.Visibility = bVisible ? Visibility.Visible : Visibility.Collapsed;
                }
            }
        }

        /// <summary>
        /// Returns the attribute's string form, or an empty string when the element is null, lacks
        /// the attribute or holds null for it.
        /// </summary>
        private string GetAttrsValue(ZwRibbonElement element, string sAttrName)
        {
            string sValue = string.Empty;
            if (element != null && element.Attrs.ContainsKey(sAttrName) && element.Attrs[sAttrName] != null)
            {
                sValue = element.Attrs[sAttrName].ToString();
            }
            return sValue;
        }

        // Gives the element (and, for the ribbon, its tabs and groups) the ribbon's context menu.
        private void SetElementContextMenu(FrameworkElement fe)
        {
            if (fe == null)
            {
                return;
            }
            // Each call creates a new ContextMenu holding the single item GetContextMenu returns,
            // which replaces any menu the element had.
            fe.ContextMenu = new ContextMenu();
            fe.ContextMenu.Items.Add(GetContextMenu());
            if (fe is Ribbon)
            {
                foreach (RibbonTab tab in GetTabs(fe as Ribbon))
                {
                    SetElementContextMenu(tab);
                    foreach (RibbonGroup group in GetGroups(tab))
                    {
                        SetElementContextMenu(group);
                    }
                }
            }
        }

        /// <summary>
        /// Builds a new list with the combo boxes first, then the list boxes, then the other custom
        /// controls. Changing the returned list leaves the fields as they are.
        /// </summary>
        private List<Control> GetCustomControls()
        {
            List<Control> lstControls = new List<Control>();
            lstControls.AddRange(m_ComboBoxControls);
            lstControls.AddRange(m_ListControls);
            lstControls.AddRange(m_OtherCustomControls);
            return lstControls;
        }

        // A bitmap of the main CUI file's images.
        private ImageSource GetImageFromFile(string sName)
        {
            // Looks for "<name>.bmp" in a folder named after the main CUI file's MenuFileName
            // under the temp directory. Example: name "open" and menu file "main" give
            // <temp>\main\open.bmp. Returns null when there is no tree, no main ZwCUIFile, or no
            // such file.
            BitmapImage result = null;
            string sTempName = sName + ".bmp";
            ZwCUIFile pCuiFile = (mainTree == null) ? null : mainTree.MainCuiFile as ZwCUIFile;
            if (pCuiFile != null)
            {
                string tempPath = Path.GetTempPath() + pCuiFile.MenuFileName + "\\" + sTempName;
                if (File.Exists(tempPath))
                {
                    result = new BitmapImage(new Uri(tempPath, UriKind.Absolute));
                }
            }
            return result;
        }

        // The frame of the given size of an icon of the main CUI file's images.
        private ImageSource GetImageFromFile2(string sName, System.Drawing.Size size)
        {
            // Uses the same folder but looks for "<name>.ico", and returns the first frame whose
            // Width and Height equal the requested size. Example: a 16x16 request skips a 32x32
            // frame. Returns null when no frame matches, and decoding errors are swallowed, which
            // also gives null.
            ImageSource result = null;
            string sTempName = sName + ".ico";
            ZwCUIFile pCuiFile = (mainTree == null) ? null : mainTree.MainCuiFile as ZwCUIFile;
            if (pCuiFile != null)
            {
                try
                {
                    string tempPath = Path.GetTempPath() + pCuiFile.MenuFileName + "\\" + sTempName;
                    if (File.Exists(tempPath))
                    {
                        foreach (BitmapFrame frame in new IconBitmapDecoder(new Uri(tempPath, UriKind.Absolute), BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.Default).Frames)
                        {
                            if (frame.Width == size.Width && frame.Height == size.Height)
                            {
                                result = frame;
                                break;
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
            return result;
        }

        /// <summary>
        /// Attaches the child according to the parent's kind: ItemsControl items, Panel children,
        /// ContentControl content or Decorator child. ContentControl and Decorator replace any
        /// existing child, and any other kind of parent leaves the child unattached.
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
            else if (pParent is ContentControl)
            {
                (pParent as ContentControl).Content = pChild;
            }
            else if (pParent is Decorator)
            {
                (pParent as Decorator).Child = pChild;
            }
        }

        private void SkinItem_Click(object sender, RoutedEventArgs e)
        {
            // The clicked element's Tag holds the skin number, which Convert.ToInt32 accepts as a
            // number or a numeric string. The event is marked handled so it does not route
            // further.
            SETRibbonSkin(Convert.ToInt32((sender as FrameworkElement).Tag));
            e.Handled = true;
        }

        #endregion
    }
}
