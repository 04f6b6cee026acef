/*
 * Receives the host's messages for the ribbon user control and builds the custom controls that
 * ribbon and quick-access elements ask for by id. OnMessage switches on the message type. It
 * minimizes or restores the ribbon and reports the matching state code to wrapperObj, shows or
 * hides tabs and toolbar items, keeps collected tile-mode, toggle and split buttons in step with
 * drawing state, opens the CUI and workspace dialogs, and forwards commands. On
 * RIBBON_CREATE_CUSTOM_CONTROL, CreateCustomRibbonControl or CreateCustomQuickAccessItem creates,
 * registers, sizes and wires each control.
 */
#pragma warning disable 1591 

namespace ZwRibbonControls {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Markup;
    using System.Windows.Media;
    
    
    /// <summary>
    /// CuiRibbon
    /// </summary>
    public partial class CuiRibbon : System.Windows.Controls.UserControl, ZwRibbonBase.IRibbonUI, ZwRibbonBase.IZwWpfMsg {
        
        /// <summary>
        /// Each case reads wParam and lParam in its own way. The casts assume the sender passes the
        /// expected types, for example a boxed bool for the enable messages and a boxed int
        /// wherever a parameter is cast to int.
        /// </summary>
        public void OnMessage(ZwRibbonBase.MsgType nId, object wParam, object lParam) {
            switch (nId) {
                // Once a command is activated, keyboard focus goes back to the main frame.
                case ZwRibbonBase.MsgType.AC_COMMAND_ACTIVATE_END:
                    wrapperObj.ReturnFocusToMainframe();
                    break;
                case ZwRibbonBase.MsgType.AC_PC_PRODUCT_TYPE_CHANGE: {
                    // The product type is taken from the host's auth value only when the top bit
                    // is set, and the mask then keeps the low 28 bits. For example, 0x80000003
                    // passes the test and becomes product type 3, while 0x00000003 is ignored.
                    int nAuthType = wrapperObj.GetCurrentAuthType();
                    uint lResult = (uint)(nAuthType & unchecked((int)0x80000000));
                    if (Convert.ToBoolean(lResult)) {
                        nAuthType &= (int)0xfffffff;
                        SetProductType((ZwRibbonBase.ProdType)nAuthType);
                        ZwUCHelp.m_ProdType = (ZwRibbonBase.ProdType)nAuthType;
                    }
                    break;
                }
                // Restores the full ribbon. It un-minimizes the ribbon and reports the restored
                // code for the "ribbon" or "both" layout; any other ZwIsClassic value sends no
                // code. The product type is refreshed only if it differs from the stored one. This
                // case undoes what AC_PC_RIBBON_ONLY_BUTTON_UP does.
                case ZwRibbonBase.MsgType.AC_PC_MINONLYBUTTON:
                    if (this.Ribbon.IsMinimized) {
                        this.Ribbon.IsMinimized = false;
                    }
                    if (string.Compare(this.Ribbon.ZwIsClassic, "ribbon", true) == 0) {
                        wrapperObj.SetRibbonMinimize(0xff01);
                    } else if (string.Compare(this.Ribbon.ZwIsClassic, "both", true) == 0) {
                        wrapperObj.SetRibbonMinimize(0xff04);
                    }
                    int authtype = wrapperObj.GetCurrentAuthType();
                    uint lResult1 = (uint)(authtype & unchecked((int)0x80000000));
                    if (Convert.ToBoolean(lResult1)) {
                        authtype &= (int)0xfffffff;
                        if (authtype != (int)ZwUCHelp.m_ProdType) {
                            SetProductType((ZwRibbonBase.ProdType)authtype);
                            ZwUCHelp.m_ProdType = (ZwRibbonBase.ProdType)authtype;
                        }
                    }
                    // A ribbon with no tabs is built from the current workspace before the tabs
                    // are made visible.
                    if (this.RibbonTabCountIsZero()) {
                        this.InitRibbon(this.mainTree.GetCurrentWS(), false);
                    }
                    if (this.DocNet != null) {
                        this.DocNet.SetNeedActivateAllCC();
                    }
                    foreach (EvnoTec.Controls.ZwRibbon.RibbonTab tl in this.GetTabs(this._ribbon)) {
                        tl.Visibility = Visibility.Visible;
                    }
                    // The tab saved by SaveCurrentTab when the tabs were hidden is selected again.
                    EvnoTec.Controls.ZwRibbon.RibbonTab pCurTab = this.GetCurrentTabInSaved();
                    if (pCurTab != null) {
                        pCurTab.IsSelected = true;
                    }
                    if (ZwUCHelp.m_pCollapsedBtn != null) {
                        ZwUCHelp.m_pCollapsedBtn.Visibility = Visibility.Visible;
                    }
                    if (ZwUCHelp.m_SysMenuBtn != null) {
                        ZwUCHelp.m_SysMenuBtn.Visibility = Visibility.Visible;
                    }
                    if (ZwUCHelp.m_pSkinButton != null) {
                        ZwUCHelp.m_pSkinButton.Visibility = Visibility.Visible;
                    }
                    // Every quick-access item becomes visible again, including those collapsed in
                    // the ribbon-only case.
                    if(this._ribbon.QuickAccessToolBar != null) {
                        foreach (FrameworkElement fe in this._ribbon.QuickAccessToolBar.Items) {
                            if (fe.Visibility != Visibility.Visible) {
                                fe.Visibility = Visibility.Visible;
                            }
                        }
                    }
                    this.SetApplicationMenuOnRibbonVisibleEvent(true);
                    // Re-registering restores the message registrations that UnRegMessage removed
                    // in the ribbon-only case, and m_RibbonHasDoc is set back to true.
                    this.ReRegMessage();
                    ZwRibbonBase.ZwWpfHelp.m_RibbonHasDoc = true;
                    break;
                // Reduces the ribbon to its bar. It minimizes the ribbon, reports the minimized
                // code for the "ribbon" or "both" layout, hides every tab after saving the
                // selected one, and hides the collapsed, system-menu and skin buttons.
                case ZwRibbonBase.MsgType.AC_PC_RIBBON_ONLY_BUTTON_UP:
                    if (!this.Ribbon.IsMinimized) {
                        this.Ribbon.IsMinimized = true;
                    }
                    if (string.Compare(this.Ribbon.ZwIsClassic, "ribbon", true) == 0) {
                        if (this.Ribbon.IsMinimized) {
                            wrapperObj.SetRibbonMinimize(0xff02);
                        }
                    } else if (string.Compare(this.Ribbon.ZwIsClassic, "both", true) == 0) {
                        if (this.Ribbon.IsMinimized) {
                            wrapperObj.SetRibbonMinimize(0xff05);
                        }
                    }
                    foreach (EvnoTec.Controls.ZwRibbon.RibbonTab tabItem in this.GetTabs(this._ribbon)) {
                        if (tabItem.IsSelected) {
                            this.SaveCurrentTab(tabItem);
                        }
                        tabItem.Visibility = Visibility.Hidden;
                    }
                    if (ZwUCHelp.m_pCollapsedBtn != null) {
                        ZwUCHelp.m_pCollapsedBtn.Visibility = Visibility.Hidden;
                    }
                    if (ZwUCHelp.m_SysMenuBtn != null) {
                        ZwUCHelp.m_SysMenuBtn.Visibility = Visibility.Hidden;
                    }
                    if (ZwUCHelp.m_pSkinButton != null) {
                        ZwUCHelp.m_pSkinButton.Visibility = Visibility.Hidden;
                    }
                    // Each quick-access item is collapsed first. Standard items whose id is
                    // ID_QTNew or ID_QTOpen (any case) are then shown again, so those two are the
                    // only items left visible. Items whose Tag is not a ZwWpfElement stay
                    // collapsed.
                    foreach (FrameworkElement fe in this._ribbon.QuickAccessToolBar.Items) {
                        GarreBex.ZwWpfElement pWpfElement = fe.Tag as GarreBex.ZwWpfElement;
                        if (fe != null) {
                            fe.Visibility = Visibility.Collapsed;
                        }
                        if (pWpfElement != null && pWpfElement.m_WpfInfo is ZwRibbonBase.ZwQuickAccessToolbarStandardItem) {
                            string strItemId = (pWpfElement.m_WpfInfo as ZwRibbonBase.ZwQuickAccessToolbarStandardItem).Id;
                            if (string.Compare(strItemId, "ID_QTNew", true) == 0 || string.Compare(strItemId, "ID_QTOpen", true) == 0) {
                                fe.Visibility = Visibility.Visible;
                            } else {
                                fe.Visibility = Visibility.Collapsed;
                            }
                        }
                    }
                    // Message registrations are dropped and m_RibbonHasDoc is cleared;
                    // AC_PC_MINONLYBUTTON restores both.
                    this.SetApplicationMenuOnRibbonVisibleEvent(false);
                    this.UnRegMessage();
                    ZwRibbonBase.ZwWpfHelp.m_RibbonHasDoc = false;
                    // Outside a ribbon app, the saved current tab is dropped, the table and
                    // reference contextual groups are collapsed, and their tabs are deselected.
                    if (!wrapperObj.isRibbonApp()) {
                        this.m_pCurTab = null;
                        if (this.m_TableGroup!=null) {
                            this.m_TableGroup.Visibility = Visibility.Collapsed;
                        }
                        if (this.m_RefGroup != null) {
                            this.m_RefGroup.Visibility = Visibility.Collapsed;
                        }
                        if (this.m_TabExreference != null) {
                            this.m_TabExreference.IsSelected = false;
                        }
                        if (this.m_TabTableCell != null) {
                            this.m_TabTableCell.IsSelected = false;
                        }
                    }
                    break;
                // A wParam of 1 forwards a caption click with 1 through ZwDataExchange, and any
                // other int forwards 0; wParam must be a boxed int.
                case ZwRibbonBase.MsgType.AC_PC_SMALL_ICON_UP:
                    if ((int)wParam == 1) {
                        this.ZwDataExchange((int)ZwRibbonBase.MsgType.AC_PC_RIBBON_CAPTION_CLICK, 1);
                    } else {
                        this.ZwDataExchange((int)ZwRibbonBase.MsgType.AC_PC_RIBBON_CAPTION_CLICK, 0);
                    }
                    break;
                // Collapses the first tab whose upper-cased header starts with APP+ when wParam is
                // 1, and shows it for any other int. If no tab matches, First throws and the empty
                // catch swallows the exception, so the message has no effect. A wParam that is not
                // an int is ignored.
                case ZwRibbonBase.MsgType.AC_PC_HIDEOREXPANDRIBBON:
                    if (wParam is int) {
                        int value = (int)wParam;
                        try {
                            EvnoTec.Controls.ZwRibbon.RibbonTab pCustomTab = this.GetTabs(this._ribbon).First(s =>
                            {
                                return s.Header != null && s.Header.ToString().ToUpper().StartsWith("APP+");
                            });
                            if (pCustomTab == null) {
                                return;
                            }
                            if (value == 1) {
                                pCustomTab.Visibility = Visibility.Collapsed;
                            } else {
                                pCustomTab.Visibility = Visibility.Visible;
                            }
                        }catch (Exception) {
                        }
                    }
                    break;
                // Flips the minimized state. For the "ribbon" and "both" layouts only, it reports
                // that layout's minimized or restored code to the host and stores 1 or 0 in the
                // ZWRIBBONTABHIDE system variable; other layouts only flip IsMinimized.
                case ZwRibbonBase.MsgType.AC_PC_RIBBON_CAPTION_CLICK:
                    this.Ribbon.IsMinimized = !this.Ribbon.IsMinimized;
                    if (string.Compare(this.Ribbon.ZwIsClassic, "ribbon", true) == 0) {
                        if (this.Ribbon.IsMinimized) {
                            wrapperObj.SetRibbonMinimize(0xff02);
                            GarreBex.ZwNetBase.SetSysVarValue("ZWRIBBONTABHIDE", 1);
                        } else {
                            wrapperObj.SetRibbonMinimize(0xff01);
                            GarreBex.ZwNetBase.SetSysVarValue("ZWRIBBONTABHIDE", 0);
                        }
                    } else if (string.Compare(this.Ribbon.ZwIsClassic, "both", true) == 0) {
                        if (this.Ribbon.IsMinimized) {
                            wrapperObj.SetRibbonMinimize(0xff05);
                            GarreBex.ZwNetBase.SetSysVarValue("ZWRIBBONTABHIDE", 1);
                        } else {
                            wrapperObj.SetRibbonMinimize(0xff04);
                            GarreBex.ZwNetBase.SetSysVarValue("ZWRIBBONTABHIDE", 0);
                        }
                    }
                    break;
                // The type of wParam chooses the builder. A ZwRibbonElement gets a control inside
                // lParam as parent, a ZwWpfElement goes to CreateCustomQuickAccessItem, and any
                // other type is ignored.
                case ZwRibbonBase.MsgType.RIBBON_CREATE_CUSTOM_CONTROL:
                    if (wParam is ZwRibbonBase.ZwRibbonElement) {
                        this.CreateCustomRibbonControl(wParam as ZwRibbonBase.ZwRibbonElement, lParam as FrameworkElement);
                    } else if (wParam is GarreBex.ZwWpfElement) {
                        this.CreateCustomQuickAccessItem(wParam as GarreBex.ZwWpfElement, lParam);
                    }
                    break;
                // The button is changed only when its state differs. The assignment raises
                // m_qtRedo_IsEnabledChanged, which passes the state on to RedoUndoNet.
                case ZwRibbonBase.MsgType.RIBBON_REDO_ENABLE: {
                    bool bRedoEnable = (bool)wParam;
                    if (this.m_qtRedo != null && bRedoEnable != this.m_qtRedo.IsEnabled) {
                        this.m_qtRedo.IsEnabled = bRedoEnable;
                    }
                    break;
                }
                // Same rule for the undo button, whose IsEnabledChanged handler reports to
                // RedoUndoNet.SetUndoEnabled.
                case ZwRibbonBase.MsgType.RIBBON_UNDO_ENABLE: {
                    bool bUndoEnable = (bool)wParam;
                    if (this.m_qtUndo != null && bUndoEnable != this.m_qtUndo.IsEnabled) {
                        this.m_qtUndo.IsEnabled = bUndoEnable;
                    }
                    break;
                }
                // Buttons are only collected here, with the list created on first use;
                // RIBBON_UPDATE_TILEMODE_BUTTONS sets their state later.
                case ZwRibbonBase.MsgType.RIBBON_ADD_TILEMODE_BUTTON:
                    if (this.m_tilemodeButtons == null) {
                        this.m_tilemodeButtons = new List<object>();
                    }
                    this.m_tilemodeButtons.Add(wParam);
                    break;
                // Enables the collected buttons from the tile mode. A split button counts only
                // when its first item's UID is ID_Vports, and it is enabled outside tile mode. A
                // plain button with UID ID_VportClip is enabled outside tile mode, one with
                // ID_VportsJoi only in tile mode, and any other plain button is disabled. So in
                // tile mode ID_Vports and ID_VportClip turn off and ID_VportsJoi turns on.
                case ZwRibbonBase.MsgType.RIBBON_UPDATE_TILEMODE_BUTTONS: {
                    if (this.m_tilemodeButtons == null || this.m_tilemodeButtons.Count <= 0) {
                        break;
                    }
                    bool bTileMode = GarreBex.ZwDocNet.GetTileMode();
                    foreach (object pTileBtn in this.m_tilemodeButtons) {
                        if (pTileBtn is EvnoTec.Controls.ZwRibbon.RibbonSplitButton) {
                            EvnoTec.Controls.ZwRibbon.RibbonSplitButton pSplitBtn = pTileBtn as EvnoTec.Controls.ZwRibbon.RibbonSplitButton;
                            if (pSplitBtn.Items.Count != 0) {
                                EvnoTec.Controls.ZwRibbon.RibbonApplicationMenuItem pFirstItem = pSplitBtn.Items[0] as EvnoTec.Controls.ZwRibbon.RibbonApplicationMenuItem;
                                // The first item's Tag has to be a ZwWpfElement whose m_WpfInfo is
                                // a ZwRibbonElement for the UID lookup.
                                string strSplitUid = GetAttrsValue((pFirstItem.Tag as GarreBex.ZwWpfElement).m_WpfInfo as ZwRibbonBase.ZwRibbonElement, "UID");
                                if (string.Compare(strSplitUid, "ID_Vports", true) == 0) {
                                    bool bSplitEnable = !bTileMode;
                                    if (pSplitBtn.IsEnabled != bSplitEnable) {
                                        pSplitBtn.IsEnabled = bSplitEnable;
                                    }
                                }
                            }
                        } else if (pTileBtn is EvnoTec.Controls.ZwRibbon.RibbonButton) {
                            EvnoTec.Controls.ZwRibbon.RibbonButton pButton = pTileBtn as EvnoTec.Controls.ZwRibbon.RibbonButton;
                            string strButtonUid = GetAttrsValue((pButton.Tag as GarreBex.ZwWpfElement).m_WpfInfo as ZwRibbonBase.ZwRibbonElement, "UID");
                            bool bButtonEnable = false;
                            if (string.Compare(strButtonUid, "ID_VportClip", true) == 0) {
                                bButtonEnable = !bTileMode;
                            } else if (string.Compare(strButtonUid, "ID_VportsJoi", true) == 0) {
                                bButtonEnable = bTileMode;
                            }
                            if (pButton.IsEnabled != bButtonEnable) {
                                pButton.IsEnabled = bButtonEnable;
                            }
                        }
                    }
                    break;
                }
                // Collects toggle buttons for RIBBON_UPDATE_TOGGLE_BUTTONS. The one with UID
                // ID_OnlineSync is kept apart in m_syncBtn, so that message never updates it. A
                // wParam that is not a toggle button is ignored, though the list is still created.
                case ZwRibbonBase.MsgType.RIBBON_ADD_TOGGLE_BUTTON: {
                    if (this.m_toggleButtons == null) {
                        this.m_toggleButtons = new List<EvnoTec.Controls.ZwRibbon.RibbonToggleButton>();
                    }
                    EvnoTec.Controls.ZwRibbon.RibbonToggleButton pToggleBtn = wParam as EvnoTec.Controls.ZwRibbon.RibbonToggleButton;
                    if (pToggleBtn == null) {
                        break;
                    }
                    string strToggleUid = GetAttrsValue((pToggleBtn.Tag as GarreBex.ZwWpfElement).m_WpfInfo as ZwRibbonBase.ZwRibbonElement, "UID");
                    if (string.Compare(strToggleUid, "ID_OnlineSync", true) == 0) {
                        this.m_syncBtn = pToggleBtn;
                    } else {
                        this.m_toggleButtons.Add(pToggleBtn);
                    }
                    break;
                }
                // Sets each collected toggle from the system variable tied to its UID; it is
                // checked when the variable converts to a nonzero integer, so OPMSTATE 1 checks
                // ID_Properties. A toggle whose UID is not listed here ends up unchecked. Only
                // states that differ are written.
                case ZwRibbonBase.MsgType.RIBBON_UPDATE_TOGGLE_BUTTONS:
                    if (this.m_toggleButtons == null || this.m_toggleButtons.Count <= 0) {
                        break;
                    }
                    foreach (EvnoTec.Controls.ZwRibbon.RibbonToggleButton pToggle in this.m_toggleButtons) {
                        string strUid = GetAttrsValue((pToggle.Tag as GarreBex.ZwWpfElement).m_WpfInfo as ZwRibbonBase.ZwRibbonElement, "UID");
                        bool bChecked = false;
                        if (string.Compare(strUid, "ID_Properties", true) == 0) {
                            bChecked = Convert.ToInt32(GarreBex.ZwDocNet.GetSysVar("OPMSTATE")) != 0;
                        } else if (string.Compare(strUid, "ID_Adcenter", true) == 0) {
                            bChecked = Convert.ToInt32(GarreBex.ZwDocNet.GetSysVar("ADCSTATE")) != 0;
                        } else if (string.Compare(strUid, "ID_Toolpalettes", true) == 0) {
                            bChecked = Convert.ToInt32(GarreBex.ZwDocNet.GetSysVar("TPSTATE")) != 0;
                        } else if (string.Compare(strUid, "ID_Commandline", true) == 0) {
                            bChecked = Convert.ToInt32(GarreBex.ZwDocNet.GetSysVar("CLISTATE")) != 0;
                        } else if (string.Compare(strUid, "ID_fieldDisplay", true) == 0) {
                            bChecked = Convert.ToInt32(GarreBex.ZwDocNet.GetSysVar("FIELDDISPLAY")) != 0;
                        } else if (string.Compare(strUid, "ID_MOUSEGESTURE", true) == 0) {
                            bChecked = Convert.ToInt32(GarreBex.ZwDocNet.GetSysVar("SMARTMOUSESTATUS")) != 0;
                        }
                        if (pToggle.IsChecked != bChecked) {
                            pToggle.IsChecked = bChecked;
                        }
                    }
                    break;
                // A string wParam is a command: "CUI" (any case) opens the CUI dialog, and
                // anything else goes to ExecuteCommand with lParam converted to int. A non-string
                // wParam is also run as a command unless lParam is -1; on that path lParam must be
                // a boxed int.
                case ZwRibbonBase.MsgType.AC_PC_IS_HAVING_DOCUMENT:
                    if (wParam is string && !string.IsNullOrEmpty(wParam.ToString())) {
                        if (string.Compare(wParam.ToString(), "CUI", true) == 0) {
                            // Without a main CUI file the dialog is not opened. A message box
                            // instead shows resource ID_RB3798, formatted with an empty argument,
                            // as text and ID_RB3800 as title.
                            if (this.mainTree.MainCuiFile == null) {
                                object pCaption = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3798", ZwRibbonBase.EnumResourceType.STRING);
                                object pTitle = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3800", ZwRibbonBase.EnumResourceType.STRING);
                                System.Windows.MessageBox.Show(string.Format(pCaption.ToString(), ""), pTitle.ToString());
                                return;
                            }
                            System.Windows.Forms.Form pDlg = new ZwFrmCUI();
                            try {
                                (pDlg as ZwFrmCUI).Init(this.mainTree);
                                // After OK, a dialog that changed the customization rebuilds the
                                // ribbon from the current workspace. After any other result with
                                // changes, the files are reloaded, the context menus are reset and
                                // the controls are marked for reactivation. UnInit runs on both
                                // the normal and the exception path, and the form is disposed in
                                // finally.
                                if (GarreBex.ZwNetBase.ShowModalDialog(pDlg) == System.Windows.Forms.DialogResult.OK) {
                                    if ((pDlg as ZwFrmCUI).bModiFied) {
                                        this.InitRibbon(this.mainTree.GetCurrentWS(), false);
                                    }
                                } else {
                                    if ((pDlg as ZwFrmCUI).bModiFied) {
                                        mainTree.ReLoadAllFile();
                                        // 重新设置上下文菜单的内容。
                                        this.SetElementContextMenu(Ribbon);
                                        this.SetElementContextMenu(Ribbon.QuickAccessToolBar);
                                        foreach (System.Windows.FrameworkElement fe in this.Ribbon.QuickAccessToolBar.Items) {
                                            this.SetElementContextMenu(fe);
                                        }
                                        this.SetElementContextMenu(Ribbon.ApplicationMenu);
                                        this.DocNet.SetNeedActivateAllCC();
                                    }
                                }
                                (pDlg as ZwFrmCUI).UnInit();
                            } catch (Exception exp) {
                                // An exception inside the dialog only writes its stack trace to
                                // the log file and does not propagate.
                                string strTrace = exp.StackTrace;
                                if (strTrace != null) {
                                    ZwRibbonBase.Win32.WriteLogFile(strTrace, strTrace.Length);
                                }
                                (pDlg as ZwFrmCUI).UnInit();
                            } finally {
                                if (pDlg != null) {
                                    pDlg.Dispose();
                                }
                            }

                        } else {
                            wrapperObj.ExecuteCommand(wParam.ToString(), Convert.ToInt32(lParam));
                        }
                    } else {
                        if ((int)lParam == -1) {
                            return;
                        }
                        wrapperObj.ExecuteCommand(wParam.ToString(), Convert.ToInt32(lParam));
                    }
                    break;
                // For WINSWITCH or SHOWMAINMENU commands, lParam must be the RibbonButton that was
                // clicked. Its bottom-left corner in screen coordinates is packed with Y in the
                // high 16 bits and X in the low 16, so (120, 80) gives 80 << 16 | 120 = 5243000,
                // and passed to ExecuteCommand. Other strings and non-string wParam values fall
                // through without effect.
                case ZwRibbonBase.MsgType.AC_PC_RIBBON_SHOW_MENU:
                    if (wParam is string) {
                        if (wParam.ToString().ToUpper().Contains("WINSWITCH")) {
                            System.Windows.Point pt = (System.Windows.Point)((lParam as EvnoTec.Controls.ZwRibbon.RibbonButton).PointToScreen(new System.Windows.Point(0, (lParam as EvnoTec.Controls.ZwRibbon.RibbonButton).ActualHeight)));
                            int ptInfo = (int)(pt.Y);
                            ptInfo <<= 16;
                            ptInfo |= ((int)(pt.X));
                            wrapperObj.ExecuteCommand(wParam.ToString(), 0xF0A1, 0, ptInfo);
                            return;
                        } else if (wParam.ToString().ToUpper().Contains("SHOWMAINMENU")) {
                            System.Windows.Point pt = (System.Windows.Point)((lParam as EvnoTec.Controls.ZwRibbon.RibbonButton).PointToScreen(new System.Windows.Point(0, (lParam as EvnoTec.Controls.ZwRibbon.RibbonButton).ActualHeight)));
                            int ptInfo = (int)(pt.Y);
                            ptInfo <<= 16;
                            ptInfo |= ((int)(pt.X));
                            wrapperObj.ExecuteCommand(wParam.ToString(), 0xE140, 0, ptInfo);
                            return;
                        }
                    }
                    break;
                // Maps the layout name "ribbon", "classic" or "both" (any case) to the state code
                // reported to the host; a null wParam returns and any other name does nothing.
                case ZwRibbonBase.MsgType.AC_PC_ACTIVE_CUISUB:
                    if (wParam == null) {
                        return;
                    }
                    string strId = wParam.ToString();
                    if (string.Compare(strId, "ribbon", true) == 0) {
                        wrapperObj.SetRibbonMinimize(0xff01);
                    } else if (string.Compare(strId, "classic", true) == 0) {
                        wrapperObj.SetRibbonMinimize(0xff03);
                    } else if (string.Compare(strId, "both", true) == 0) {
                        wrapperObj.SetRibbonMinimize(0xff04);
                    }
                    break;
                // Gives the help-search list in wParam the menu group of the CUI file behind the
                // current workspace; a null wParam or no current workspace skips this.
                case ZwRibbonBase.MsgType.RIBBON_CMD_UPDATE:
                    if (wParam == null) {
                        break;
                    }
                    ZwRibbonBase.ICUIWorkSpace pCurWS = this.mainTree.GetCurrentWS();
                    if (pCurWS == null) {
                        break;
                    }
                    ZwRibbonBase.ZwNodeBase pCurNode = this.mainTree.GetTreeNode(pCurWS);
                    GarreBex.ZwMenuNode pMenuNode = pCurNode as GarreBex.ZwMenuNode;
                    GarreBex.ZwCUIFile pCuiFile = pMenuNode.CUIFile as GarreBex.ZwCUIFile;
                    (wParam as ZwUCListMenuHelpSearch).SetData(pCuiFile.m_MenuGroup);
                    break;
                // Restyles a contextual tab with the contextual header, tab and group styles. For
                // the AcTableCellSelected and AcRefEditInProgress contexts, the tab also takes the
                // header of m_TableGroup or m_RefGroup and becomes m_TabTableCell or
                // m_TabExreference, replacing any tab kept before. An empty lParam or a null
                // wParam leaves everything unchanged.
                case ZwRibbonBase.MsgType.AC_PC_RIBBON_CONTEXTTYPE_CHANGE:
                    if (lParam == null || string.IsNullOrEmpty(lParam.ToString())) {
                        break;
                    }
                    if (wParam == null) {
                        return;
                    }
                    EvnoTec.Controls.ZwRibbon.RibbonTab pRibTab = wParam as EvnoTec.Controls.ZwRibbon.RibbonTab;
                    pRibTab.HeaderStyle = this.RibbonContextHeaderStyle;
                    pRibTab.Style = this.RibbonContextTabStyle;
                    foreach (EvnoTec.Controls.ZwRibbon.RibbonGroup ribGroup in pRibTab.Items) {
                        ribGroup.Style = this.RibbonContextGroupStyle;
                    }
                    if (string.Compare(lParam.ToString(), "AcTableCellSelected", true) == 0) {
                        if (this.m_TabTableCell != null) {
                            pRibTab.ContextualTabGroupHeader = this.m_TableGroup.Header;
                            this.m_TabTableCell = pRibTab;
                        } else {
                            pRibTab.ContextualTabGroupHeader = this.m_TableGroup.Header;
                            this.m_TabTableCell = pRibTab;
                        }
                    } else if (string.Compare(lParam.ToString(), "AcRefEditInProgress", true) == 0) {
                        if (this.m_TabExreference != null) {
                            pRibTab.ContextualTabGroupHeader = this.m_RefGroup.Header;
                            this.m_TabExreference = pRibTab;
                        } else {
                            pRibTab.ContextualTabGroupHeader = this.m_RefGroup.Header;
                            this.m_TabExreference = pRibTab;
                        }
                    }
                    break;
                // Opens the workspace settings dialog modally. Only on OK are the settings saved
                // and AC_PC_RIBBON_WS_SET, then AC_PC_RIBBON_UPDATE_TREE, sent through
                // m_MsgCenter, in that order.
                case ZwRibbonBase.MsgType.AC_COMMAND_SHOW_SETTINGS:
                    CUIControls.ZwFrmWorkspace.ZwFrmWSSetting pSettingsDlg = new CUIControls.ZwFrmWorkspace.ZwFrmWSSetting();
                    pSettingsDlg.InitMainTree(this.mainTree);
                    if (GarreBex.ZwNetBase.ShowModalDialog(pSettingsDlg) != System.Windows.Forms.DialogResult.OK) {
                        break;
                    }
                    pSettingsDlg.SaveWSSeting();
                    this.m_MsgCenter.SendMessage(null, null, ZwRibbonBase.MsgType.AC_PC_RIBBON_WS_SET, null, null);
                    this.m_MsgCenter.SendMessage(null, null, ZwRibbonBase.MsgType.AC_PC_RIBBON_UPDATE_TREE, null, null);
                    break;
                // Enables or disables the custom controls, and returns at once when the requested
                // state equals the recorded one. The viewport list follows the request only in
                // tile mode and otherwise keeps its state. The new state is recorded even when
                // GetCustomControls returns null.
                case ZwRibbonBase.MsgType.RIBBON_CTRL_SET_ENABLE:
                    bool bEnable = (bool)wParam;
                    if (this.m_bIsCustomControlsEnabled == bEnable) {
                        return;
                    }
                    List<System.Windows.Controls.Control> pCustomCtrl = GetCustomControls();
                    if (pCustomCtrl != null) {
                        foreach (System.Windows.Controls.Control cont in pCustomCtrl) {
                            if (cont is ZwRibbonControls.ZwViewportList) {
                                if (GarreBex.ZwDocNet.GetTileMode()) {
                                    cont.IsEnabled = bEnable;
                                }
                            } else {
                                cont.IsEnabled = bEnable;
                            }
                        }
                    }
                    this.m_bIsCustomControlsEnabled = bEnable;
                    break;
                // Messages are registered again only while m_bIsRibbon is set.
                case ZwRibbonBase.MsgType.RIBBON_UPDATE:
                    if (!this.m_bIsRibbon) {
                        break;
                    }
                    this.ReRegMessage();
                    break;
                // Picks the second ExecuteCommand argument from the first marker found in the
                // upper-cased command, checked in the order listed. So "^c^c_open" contains
                // ^C^C_OPEN and gets 0xE101, while a command matching none keeps -1. A null or
                // non-string wParam is ignored.
                case ZwRibbonBase.MsgType.AC_PC_QUICK_CMD:
                    if (wParam == null || !(wParam is string)) {
                        break;
                    }
                    string strCommand = wParam as string;
                    int param2 = -1;
                    if (strCommand.ToUpper().Contains("^C^C_NEW")) {
                        param2 = 0xE100;
                    } else if (strCommand.ToUpper().Contains("^C^C_OPEN")) {
                        param2 = 0xE101;
                    } else if (strCommand.ToUpper().Contains("^C^C_QUIT")) {
                        param2 = 0xE141;
                    } else if (strCommand.ToUpper().Contains("^C^C_SYSWINDOWS _CASCADE")) {
                        param2 = 0xE132;
                    } else if (strCommand.ToUpper().Contains("^C^C_SYSWINDOWS _HOR")) {
                        param2 = 0xE133;
                    } else if (strCommand.ToUpper().Contains("^C^C_SYSWINDOWS _VERT")) {
                        param2 = 0xE134;
                    } else if (strCommand.ToUpper().Contains("^C^C_RECOVER")) {
                        param2 = -4;
                    }
                    wrapperObj.ExecuteCommand(strCommand, param2);
                    break;
                // Adds a separator to the container in wParam. An ItemsControl gets a plain
                // Rectangle with default size, a Panel gets a 1 by 60 vertical line with margin 2
                // in the quick-access separator colour, and any other element gets nothing.
                case ZwRibbonBase.MsgType.AC_PC_COMMAND_RIBBON_UPDATE_SEPARTOR:
                    if (wParam == null) {
                        break;
                    }
                    if (!(wParam is FrameworkElement)) {
                        break;
                    }
                    System.Windows.Shapes.Rectangle pSeparator = new System.Windows.Shapes.Rectangle();
                    FrameworkElement pContain = wParam as FrameworkElement;
                    if (pContain is ItemsControl) {
                        (pContain as ItemsControl).Items.Add(pSeparator);
                    } else if (pContain is Panel) {
                        pSeparator.Width = 1;
                        pSeparator.Height = 60;
                        pSeparator.Fill = new SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 185, 201, 218));
                        pSeparator.Margin = new Thickness(2);
                        pSeparator.VerticalAlignment = VerticalAlignment.Center;
                        (pContain as Panel).Children.Add(pSeparator as UIElement);
                    }
                    break;
                // Loads a square image, wParam pixels on each side, from the path in lParam into
                // the shared G_TempImage. GetImageFromFile2 with that size is tried first, then
                // GetImageFromFile without a size if the first returns null. G_TempImage is
                // cleared first, so a failed load leaves null rather than the previous image.
                case ZwRibbonBase.MsgType.AC_PC_COMMAND_RIBBON_IMG:
                    if(wParam == null || lParam == null) {
                        break;
                    }
                    if (!(lParam is string)) {
                        break;
                    }
                    int nImage = Convert.ToInt32(wParam);
                    ZwRibbonBase.ZwWpfHelp.G_TempImage = null;
                    ZwRibbonBase.ZwWpfHelp.G_TempImage = this.GetImageFromFile2(lParam.ToString(), new System.Drawing.Size(nImage, nImage));
                    if (ZwRibbonBase.ZwWpfHelp.G_TempImage == null) {
                        ZwRibbonBase.ZwWpfHelp.G_TempImage = this.GetImageFromFile(lParam.ToString());
                    }
                    break;
                case (ZwRibbonBase.MsgType)0xF0A2: // the context menu's "Minimize the Ribbon": checked, the ribbon is minimized
                    // wParam must be a boxed bool; layouts other than "ribbon" and "both" only set
                    // IsMinimized.
                    this.Ribbon.IsMinimized = (bool)wParam;
                    if (string.Compare(this.Ribbon.ZwIsClassic, "ribbon", true) == 0) {
                        wrapperObj.SetRibbonMinimize(this.Ribbon.IsMinimized ? 0xff02 : 0xff01);
                    } else if (string.Compare(this.Ribbon.ZwIsClassic, "both", true) == 0) {
                        wrapperObj.SetRibbonMinimize(this.Ribbon.IsMinimized ? 0xff05 : 0xff04);
                    }
                    break;
                case ZwRibbonBase.MsgType.SetAllTheTabItemVisible: {
                    // tabs collapsed for another reason (the App+ tab, contextual tabs) stay as they are
                    bool bHide = (int)wParam == 1;
                    foreach (EvnoTec.Controls.ZwRibbon.RibbonTab pTab in this.GetTabs(this._ribbon)) {
                        // With wParam 1, a Visible tab becomes Hidden; with any other value, a
                        // Hidden tab becomes Visible.
                        if (pTab.Visibility == (bHide ? Visibility.Visible : Visibility.Hidden)) {
                            pTab.Visibility = bHide ? Visibility.Hidden : Visibility.Visible;
                        }
                    }
                    break;
                }
                // Stores the split button in wParam under lParam's text, replacing any button
                // already kept under that key; SetChangedSysVarState looks it up by the same key.
                case ZwRibbonBase.MsgType.MSG_SET_SPLITBUTTON_ARROW:
                    this.m_sysVarButtons[lParam.ToString()] = wParam as EvnoTec.Controls.ZwRibbon.RibbonSplitButton;
                    break;
                // Checks the stored split button when wParam converts to a nonzero integer and
                // unchecks it otherwise; a key with no stored button is ignored.
                case ZwRibbonBase.MsgType.SetChangedSysVarState:
                    if (lParam != null && this.m_sysVarButtons.ContainsKey(lParam.ToString())) {
                        this.m_sysVarButtons[lParam.ToString()].IsChecked = Convert.ToInt32(wParam) != 0;
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Builds the control named by the element's Id attribute, compared ignoring case, and adds
        /// it to pParent. Each branch sets the width from the MinWidth attribute or a per-control
        /// default. It attaches a tooltip whose DataContext is the macro from
        /// AddCustomControlCommand, registers the control with m_MsgCenter for a message id range
        /// mirrored by SetRegMessage, and attaches the matching handlers. An Id that matches no
        /// branch adds nothing.
        /// </summary>
        private void CreateCustomRibbonControl(ZwRibbonBase.ZwRibbonElement pElement, FrameworkElement pParent) {
            string strCtrlId = GetAttrsValue(pElement, "Id");
            string strMinWidth = GetAttrsValue(pElement, "MinWidth");
            // The tooltip is made before the Id is checked; when the second merged dictionary has
            // no RibbonToolTipCustom, it keeps the default look.
            object pToolTipStyle = this.Resources.MergedDictionaries[1]["RibbonToolTipCustom"];
            ToolTip pToolTip = new ToolTip();
            if (pToolTipStyle != null) {
                pToolTip.OverridesDefaultStyle = true;
                pToolTip.Style = pToolTipStyle as Style;
            }
            // The layer combo subscribes to the document activated, changed and destroyed messages
            // both in m_MsgCenter and on the control itself. It is added to the parent directly,
            // without an icon grid.
            if (string.Compare(strCtrlId, "LayerControl", true) == 0) {
                ZwComboBox4Layer pLayerCombo = new ZwComboBox4Layer();
                this.m_ComboBoxControls.Add(pLayerCombo);
                this.m_MsgCenter.SubscribeMsg(pLayerCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.SubscribeMsg(pLayerCombo, ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                this.m_MsgCenter.SubscribeMsg(pLayerCombo, ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                this.m_MsgCenter.RegistObject(pLayerCombo, 2002000, 2002108);
                pLayerCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pLayerCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                pLayerCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                pLayerCombo.SetRegMessage(2002000, 2002108);
                // Convert.ToInt32 throws on a MinWidth that is not an integer; an absent or empty
                // one gives 150.
                pLayerCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pLayerCombo.Height = 22;
                pLayerCombo.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("LayerControl", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3680", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3679", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pLayerCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pLayerCombo);
                pLayerCombo.MessageProcudureEvent += layer_MessageProcudureEvent;
                pLayerCombo.SelectionChanged += layer_SelectionChanged;
                pLayerCombo.PreLayerStateChangeEvent += layer_PreLayerStateChangeEvent;
                pLayerCombo.LayerStateChangeEvent += layer_LayerStateChangeEvent;
                pLayerCombo.DropDownOpened += layer_DropDownOpened;
                pLayerCombo.DropDownClosed += layer_DropDownClosed;
                return;
            }
            // The color, lineweight and linetype combos sit in a two-column Grid with a 16 by 16
            // resource icon in column 0 and the combo in column 1. The grid, not the combo, is
            // what gets added to pParent.
            if (string.Compare(strCtrlId, "AcObjectColorCombo", true) == 0) {
                Grid pColorGrid = new Grid();
                pColorGrid.Margin = new Thickness(1);
                pColorGrid.ColumnDefinitions.Add(new ColumnDefinition());
                pColorGrid.ColumnDefinitions.Add(new ColumnDefinition());
                Image pColorImage = new Image();
                pColorImage.Margin = new Thickness(2, 0, 2, 0);
                pColorImage.SetValue(Grid.ColumnProperty, 0);
                pColorImage.Source = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ZWRC_COLORS", ZwRibbonBase.EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
                // Of the icons built here, only the color icon carries its resource key in Tag.
                pColorImage.Tag = "ZWRC_COLORS";
                pColorImage.Height = 16;
                pColorImage.Width = 16;
                AddSubElement(pColorGrid, pColorImage);
                ZwComboBox4Color pColorCombo = new ZwComboBox4Color();
                this.m_ComboBoxControls.Add(pColorCombo);
                this.m_MsgCenter.SubscribeMsg(pColorCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.SubscribeMsg(pColorCombo, ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                this.m_MsgCenter.SubscribeMsg(pColorCombo, ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                this.m_MsgCenter.RegistObject(pColorCombo, 2013000, 2013005);
                pColorCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pColorCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                pColorCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                pColorCombo.SetRegMessage(2013000, 2013005);
                pColorCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pColorCombo.Height = 22;
                pColorCombo.SetValue(Grid.ColumnProperty, 1);
                // BtnName is filled from a resource string, as it is for the lineweight, linetype
                // and text style combos.
                pColorCombo.BtnName = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2105", ZwRibbonBase.EnumResourceType.STRING).ToString();
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcObjectColorCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2165", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3682", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pColorCombo.ToolTip = pToolTip;
                AddSubElement(pColorGrid, pColorCombo);
                AddSubElement(pParent, pColorGrid);
                pColorCombo.MessageProcudureEvent += color_MessageProcudureEvent;
                pColorCombo.SelectionChanged += color_SelectionChanged;
                pColorCombo.DropDownOpened += color_DropDownOpened;
                pColorCombo.DropDownClosed += color_DropDownClosed;
                pColorCombo.DataUpdateEvent += color_DataUpdateEvent;
                return;
            }
            // Built like the color combo, with its own icon and range; it also attaches a
            // DestroyEvent handler.
            if (string.Compare(strCtrlId, "AcLineWeightCombo", true) == 0) {
                Grid pWeightGrid = new Grid();
                pWeightGrid.Margin = new Thickness(1);
                pWeightGrid.ColumnDefinitions.Add(new ColumnDefinition());
                pWeightGrid.ColumnDefinitions.Add(new ColumnDefinition());
                Image pWeightImage = new Image();
                pWeightImage.Margin = new Thickness(2, 0, 2, 0);
                pWeightImage.SetValue(Grid.ColumnProperty, 0);
                pWeightImage.Source = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ZWRC_LINEWEIGHT", ZwRibbonBase.EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
                pWeightImage.Height = 16;
                pWeightImage.Width = 16;
                AddSubElement(pWeightGrid, pWeightImage);
                ZwComboBox4LineWeight pWeightCombo = new ZwComboBox4LineWeight();
                this.m_ComboBoxControls.Add(pWeightCombo);
                this.m_MsgCenter.SubscribeMsg(pWeightCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.SubscribeMsg(pWeightCombo, ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                this.m_MsgCenter.SubscribeMsg(pWeightCombo, ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                this.m_MsgCenter.RegistObject(pWeightCombo, 2015000, 2015006);
                pWeightCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pWeightCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                pWeightCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                pWeightCombo.SetRegMessage(2015000, 2015006);
                pWeightCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pWeightCombo.Height = 22;
                pWeightCombo.SetValue(Grid.ColumnProperty, 1);
                pWeightCombo.BtnName = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2103", ZwRibbonBase.EnumResourceType.STRING).ToString();
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcLineWeightCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3683", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3684", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pWeightCombo.ToolTip = pToolTip;
                AddSubElement(pWeightGrid, pWeightCombo);
                AddSubElement(pParent, pWeightGrid);
                pWeightCombo.MessageProcudureEvent += lineweight_MessageProcudureEvent;
                pWeightCombo.SelectionChanged += lineweight_SelectionChanged;
                pWeightCombo.DropDownOpened += lineweight_DropDownOpened;
                pWeightCombo.DropDownClosed += lineweight_DropDownClosed;
                pWeightCombo.DataUpdateEvent += lineweight_DataUpdateEvent;
                pWeightCombo.DestroyEvent += lineweight_DestroyEvent;
                return;
            }
            // Built like the lineweight combo, with the linetype icon and handlers.
            if (string.Compare(strCtrlId, "AcLinetypeCombo", true) == 0) {
                Grid pTypeGrid = new Grid();
                pTypeGrid.Margin = new Thickness(1);
                pTypeGrid.ColumnDefinitions.Add(new ColumnDefinition());
                pTypeGrid.ColumnDefinitions.Add(new ColumnDefinition());
                Image pTypeImage = new Image();
                pTypeImage.Margin = new Thickness(2, 0, 2, 0);
                pTypeImage.SetValue(Grid.ColumnProperty, 0);
                pTypeImage.Source = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ZWRC_LINESTYLE", ZwRibbonBase.EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
                pTypeImage.Height = 16;
                pTypeImage.Width = 16;
                AddSubElement(pTypeGrid, pTypeImage);
                ZwComboBox4LineType pTypeCombo = new ZwComboBox4LineType();
                this.m_ComboBoxControls.Add(pTypeCombo);
                this.m_MsgCenter.SubscribeMsg(pTypeCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.SubscribeMsg(pTypeCombo, ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                this.m_MsgCenter.SubscribeMsg(pTypeCombo, ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                this.m_MsgCenter.RegistObject(pTypeCombo, 2014000, 2014003);
                pTypeCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pTypeCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                pTypeCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_DESTROYED);
                pTypeCombo.SetRegMessage(2014000, 2014003);
                pTypeCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pTypeCombo.Height = 22;
                pTypeCombo.SetValue(Grid.ColumnProperty, 1);
                pTypeCombo.BtnName = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2104", ZwRibbonBase.EnumResourceType.STRING).ToString();
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcLinetypeCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3685", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2182", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pTypeCombo.ToolTip = pToolTip;
                AddSubElement(pTypeGrid, pTypeCombo);
                AddSubElement(pParent, pTypeGrid);
                pTypeCombo.MessageProcudureEvent += linetype_MessageProcudureEvent;
                pTypeCombo.SelectionChanged += linetype_SelectionChanged;
                pTypeCombo.DropDownOpened += linetype_DropDownOpened;
                pTypeCombo.DropDownClosed += linetype_DropDownClosed;
                pTypeCombo.DataUpdateEvent += linetype_DataUpdateEvent;
                pTypeCombo.DestroyEvent += cbLineType_DestroyEvent;
                return;
            }
            // The text style combo subscribes only to document activated and changed, and defaults
            // to width 100 and height 23 instead of 22.
            if (string.Compare(strCtrlId, "AcTextStyleCombo", true) == 0) {
                ZwComboBox4Font pFontCombo = new ZwComboBox4Font();
                this.m_ComboBoxControls.Add(pFontCombo);
                this.m_MsgCenter.SubscribeMsg(pFontCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.SubscribeMsg(pFontCombo, ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                this.m_MsgCenter.RegistObject(pFontCombo, 2010000, 2010006);
                pFontCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pFontCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                pFontCombo.SetRegMessage(2010000, 2010006);
                pFontCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 100 : Convert.ToInt32(strMinWidth);
                pFontCombo.Height = 23;
                pFontCombo.Margin = new Thickness(1);
                pFontCombo.BtnName = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2106", ZwRibbonBase.EnumResourceType.STRING).ToString();
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcTextStyleCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3687", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3688", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pFontCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pFontCombo);
                pFontCombo.MessageProcudureEvent += textstyle_MessageProcudureEvent;
                pFontCombo.DropDownOpened += textstyle_DropDownOpened;
                pFontCombo.DropDownClosed += textstyle_DropDownClosed;
                pFontCombo.SelectionChanged += textstyle_SelectionChanged;
                pFontCombo.DataUpdateEvent += cbTextStyle_DataUpdateEvent;
                pFontCombo.DestroyEvent += cbTextStyle_DestroyEvent;
                return;
            }
            // The find-text box is not registered with m_MsgCenter or kept in any control list; it
            // reacts only through FindTextClickEvent.
            if (string.Compare(strCtrlId, "AcRibbonFindTextControl", true) == 0) {
                ZwUCFindText pFindText = new ZwUCFindText();
                pFindText.Width = string.IsNullOrEmpty(strMinWidth) ? 100 : Convert.ToInt32(strMinWidth);
                pFindText.Height = 22;
                pFindText.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcRibbonFindTextControl", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3701", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3801", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pFindText.ToolTip = pToolTip;
                AddSubElement(pParent, pFindText);
                pFindText.FindTextClickEvent += combo_FindTextClickEvent;
                return;
            }
            // The font-size combo keeps its Id in Tag and subscribes only to document activated;
            // it gets drop-down handlers here but no SelectionChanged handler.
            if (string.Compare(strCtrlId, "AcTFontSizeCombo", true) == 0) {
                ZwComboBox pSizeCombo = new ZwComboBox();
                pSizeCombo.Tag = strCtrlId;
                this.m_ComboBoxControls.Add(pSizeCombo);
                this.m_MsgCenter.SubscribeMsg(pSizeCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.RegistObject(pSizeCombo, 2012000, 2012002);
                pSizeCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pSizeCombo.SetRegMessage(2012000, 2012002);
                pSizeCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 100 : Convert.ToInt32(strMinWidth);
                pSizeCombo.Height = 22;
                pSizeCombo.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcTFontSizeCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3689", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3690", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pSizeCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pSizeCombo);
                pSizeCombo.MessageProcudureEvent += fontsize_MessageProcudureEvent;
                pSizeCombo.DropDownOpened += fontsize_DropDownOpened;
                pSizeCombo.DropDownClosed += fontsize_DropDownClosed;
                return;
            }
            // The dimension style combo keeps its Id in Tag, subscribes to document activated and
            // changed, and gets a SelectionChanged handler in addition to the drop-down handlers.
            if (string.Compare(strCtrlId, "AcDimensionStyleCombo", true) == 0) {
                ZwComboBox pDimCombo = new ZwComboBox();
                pDimCombo.Tag = strCtrlId;
                this.m_ComboBoxControls.Add(pDimCombo);
                this.m_MsgCenter.SubscribeMsg(pDimCombo, ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                this.m_MsgCenter.SubscribeMsg(pDimCombo, ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                this.m_MsgCenter.RegistObject(pDimCombo, 2011000, 2011006);
                pDimCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_ACTIVATED);
                pDimCombo.AddSubMessage(ZwRibbonBase.MsgType.AC_DOC_CHANGED);
                pDimCombo.SetRegMessage(2011000, 2011006);
                pDimCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pDimCombo.Height = 22;
                pDimCombo.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcDimensionStyleCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3691", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3692", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pDimCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pDimCombo);
                pDimCombo.MessageProcudureEvent += dimstyle_MessageProcudureEvent;
                pDimCombo.DropDownOpened += dimstyle_DropDownOpened;
                pDimCombo.DropDownClosed += dimstyle_DropDownClosed;
                pDimCombo.SelectionChanged += dimstyle_SelectionChanged;
                return;
            }
            // The multileader and table style combos subscribe to no document messages here. They
            // rely on their registered ranges and on the handlers that reduce the list to the
            // current style, such as mlStyleCom_MessageProcudureEvent.
            if (string.Compare(strCtrlId, "AcMultiLeaderStyleCombo", true) == 0) {
                ZwComboBox pLeaderCombo = new ZwComboBox();
                pLeaderCombo.strTag = strCtrlId;
                pLeaderCombo.Tag = strCtrlId;
                pLeaderCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 120 : Convert.ToInt32(strMinWidth);
                pLeaderCombo.Height = 22;
                pLeaderCombo.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcMultiLeaderStyleCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3695", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3696", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pLeaderCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pLeaderCombo);
                this.m_ComboBoxControls.Add(pLeaderCombo);
                this.m_MsgCenter.RegistObject(pLeaderCombo, 2004000, 2004006);
                pLeaderCombo.SetRegMessage(2004000, 2004006);
                pLeaderCombo.MessageProcudureEvent += mlStyleCom_MessageProcudureEvent;
                pLeaderCombo.SelectionChanged += mlStyleCom_SelectionChanged;
                pLeaderCombo.DropDownClosed += mlStyleCom_DropDownClosed;
                pLeaderCombo.DropDownOpened += mlStyleCom_DropDownOpened;
                return;
            }
            if (string.Compare(strCtrlId, "AcTableStyleCombo", true) == 0) {
                ZwComboBox pTableCombo = new ZwComboBox();
                pTableCombo.Tag = strCtrlId;
                this.m_ComboBoxControls.Add(pTableCombo);
                this.m_MsgCenter.RegistObject(pTableCombo, 2003000, 2003006);
                pTableCombo.SetRegMessage(2003000, 2003006);
                pTableCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 120 : Convert.ToInt32(strMinWidth);
                pTableCombo.Height = 22;
                pTableCombo.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcTableStyleCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3693", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3694", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pTableCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pTableCombo);
                pTableCombo.MessageProcudureEvent += tableStyle_MessageProcudureEvent;
                pTableCombo.SelectionChanged += tableStyle_SelectionChanged;
                pTableCombo.DropDownClosed += tableStyle_DropDownClosed;
                pTableCombo.DropDownOpened += tableStyle_DropDownOpened;
                return;
            }
            // The named-view list goes into m_ListControls rather than m_ComboBoxControls, is 65
            // units tall and reports clicks through ItemClickEvent; viewList_SelectionChanged is
            // not attached here.
            if (string.Compare(strCtrlId, "AcNamedViewControl", true) == 0) {
                ZwListBox4Visual pViewList = new ZwListBox4Visual();
                pViewList.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pViewList.Height = 65;
                pViewList.Margin = new Thickness(4);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcNamedViewControl", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3702", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "Window", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3703", ZwRibbonBase.EnumResourceType.STRING).ToString(), 100);
                pToolTip.DataContext = pMacro;
                pViewList.ToolTip = pToolTip;
                AddSubElement(pParent, pViewList);
                this.m_ListControls.Add(pViewList);
                this.m_MsgCenter.RegistObject(pViewList, 2007000, 2007005);
                pViewList.SetRegMessage(2007000, 2007005);
                pViewList.MessageProcudureEvent += viewList_MessageProcudureEvent;
                pViewList.ItemClickEvent += combo_ItemClickEvent;
                return;
            }
            // The UCS combo registers the range 2006000 to 2006009 and attaches
            // UCScombo_MessageProcudureEvent and the three UCS drop-down and selection handlers.
            if (string.Compare(strCtrlId, "AcNamedUcsCombo", true) == 0) {
                ZwComboBoxIcon pUcsCombo = new ZwComboBoxIcon();
                pUcsCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 100 : Convert.ToInt32(strMinWidth);
                pUcsCombo.Height = 22;
                pUcsCombo.Margin = new Thickness(4);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcNamedUcsCombo", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB1860", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB1859", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pUcsCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pUcsCombo);
                this.m_ComboBoxControls.Add(pUcsCombo);
                this.m_MsgCenter.RegistObject(pUcsCombo, 2006000, 2006009);
                pUcsCombo.SetRegMessage(2006000, 2006009);
                pUcsCombo.MessageProcudureEvent += UCScombo_MessageProcudureEvent;
                pUcsCombo.DropDownClosed += UCScombo_DropDownClosed;
                pUcsCombo.DropDownOpened += UCScombo_DropDownOpened;
                pUcsCombo.SelectionChanged += UCScombo_SelectionChanged;
                return;
            }
            // Like the named-view list, the viewport list goes into m_ListControls;
            // RIBBON_CTRL_SET_ENABLE changes its enabled state only in tile mode.
            if (string.Compare(strCtrlId, "AcViewPortList", true) == 0) {
                ZwViewportList pViewportList = new ZwViewportList();
                pViewportList.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pViewportList.Height = 70;
                pViewportList.Margin = new Thickness(1);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcViewPortList", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3705", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3706", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pViewportList.ToolTip = pToolTip;
                AddSubElement(pParent, pViewportList);
                this.m_ListControls.Add(pViewportList);
                this.m_MsgCenter.RegistObject(pViewportList, 2008000, 2008004);
                pViewportList.SetRegMessage(2008000, 2008004);
                pViewportList.MessageProcudureEvent += viewport_MessageProcudureEvent;
                pViewportList.ItemClickEvent += viewport_ItemClickEvent;
                return;
            }
            // The visual style combo gets strTag set to its Id and attaches the visualStyle
            // handlers; only its DropDownClosed returns focus to the drawing view.
            if (string.Compare(strCtrlId, "AcVisualStyleGalleryControl", true) == 0) {
                ZwCmb4VisualStyle pVisualCombo = new ZwCmb4VisualStyle();
                pVisualCombo.strTag = "AcVisualStyleGalleryControl";
                this.m_ComboBoxControls.Add(pVisualCombo);
                this.m_MsgCenter.RegistObject(pVisualCombo, 2005000, 2005003);
                pVisualCombo.SetRegMessage(2005000, 2005003);
                pVisualCombo.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth);
                pVisualCombo.Height = 22;
                pVisualCombo.Margin = new Thickness(4);
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcVisualStyleGalleryControl", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2174", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2188", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pVisualCombo.ToolTip = pToolTip;
                AddSubElement(pParent, pVisualCombo);
                pVisualCombo.MessageProcudureEvent += visualStyle_MessageProcudureEvent;
                pVisualCombo.SelectionChanged += visualStyle_SelectionChanged;
                pVisualCombo.DropDownClosed += visualStyle_DropDownClosed;
                return;
            }
            // Either spinner id creates the circle-side spinner: a 16 by 16 icon loaded from a
            // relative file path beside the spinner in a two-column grid. The spinner is kept in
            // m_OtherCustomControls, limited to 0 through 20000 with no decimals, and starts at
            // 1000 until combo_MessageProcudureEvent loads the host's value.
            if (string.Compare(strCtrlId, "NumericSpinnerControl", true) == 0 || string.Compare(strCtrlId, "AcNumericSpinnerControl", true) == 0) {
                Grid pSpinnerGrid = new Grid();
                pSpinnerGrid.Margin = new Thickness(1);
                pSpinnerGrid.ColumnDefinitions.Add(new ColumnDefinition());
                pSpinnerGrid.ColumnDefinitions.Add(new ColumnDefinition());
                Image pSpinnerImage = new Image();
                pSpinnerImage.Margin = new Thickness(2, 0, 2, 0);
                pSpinnerImage.SetValue(Grid.ColumnProperty, 0);
                pSpinnerImage.Height = 16;
                pSpinnerImage.Width = 16;
                System.Windows.Media.Imaging.BitmapImage pSmoothImage = new System.Windows.Media.Imaging.BitmapImage(new Uri("..\\Image\\ZWRIBBON_16_SMOOTH.ico", UriKind.Relative));
                pSpinnerImage.Source = pSmoothImage;
                AddSubElement(pSpinnerGrid, pSpinnerImage);
                NumericSpinnerControl pSpinner = new NumericSpinnerControl();
                this.m_OtherCustomControls.Add(pSpinner);
                pSpinner.SetValue(Grid.ColumnProperty, 1);
                // A given MinWidth is reduced by 20 for the icon column, so "200" gives 180; with
                // no MinWidth the width is 150.
                pSpinner.Width = string.IsNullOrEmpty(strMinWidth) ? 150 : Convert.ToInt32(strMinWidth) - 20;
                pSpinner.Margin = new Thickness(4);
                pSpinner.Maximum = 20000;
                pSpinner.Minimum = 0;
                pSpinner.Value = 1000;
                pSpinner.Precision = 0;
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcNumericSpinnerControl", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2206", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2207", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pSpinner.ToolTip = pToolTip;
                AddSubElement(pSpinnerGrid, pSpinner);
                AddSubElement(pParent, pSpinnerGrid);
                this.m_MsgCenter.RegistObject(pSpinner, 1002300, 1002307);
                pSpinner.SetRegMessage(1002300, 1002307);
                pSpinner.UpArrowClickEvent += combo_UpArrowClickEvent;
                pSpinner.DownArrowClickEvent += combo_DownArrowClickEvent;
                pSpinner.ValueChanged += combo_ValueChanged;
                pSpinner.MessageProcudureEvent += combo_MessageProcudureEvent;
                pSpinner.KeyEnterEvent += combo_KeyEnterEvent;
            }
        }

        /// <summary>
        /// Builds the quick-access items that need code: the workspace combo, the undo and redo
        /// split buttons, and separators. Each branch requires lParam to be a
        /// RibbonQuickAccessToolBar and adds its item to this._ribbon.QuickAccessToolBar. Ids are
        /// compared ignoring case, and other ids add nothing. pWpfElement.m_WpfInfo is expected to
        /// be a ZwQuickAccessToolbarStandardItem.
        /// </summary>
        private void CreateCustomQuickAccessItem(GarreBex.ZwWpfElement pWpfElement, object lParam) {
            ZwRibbonBase.ZwQuickAccessToolbarStandardItem pItem = pWpfElement.m_WpfInfo as ZwRibbonBase.ZwQuickAccessToolbarStandardItem;
            string strItemId = pItem.Id;
            if (string.Compare(strItemId, "AcQATWorkspace", true) == 0) {
                if (!(lParam is EvnoTec.Controls.ZwRibbon.RibbonQuickAccessToolBar)) {
                    return;
                }
                ZwComboBoxWorkSpace pWsCombo = new ZwComboBoxWorkSpace();
                this.m_ComboBoxControls.Add(pWsCombo);
                this.m_MsgCenter.RegistObject(pWsCombo, 2001900, 2001901);
                pWsCombo.SetRegMessage(2001900, 2001901);
                // The combo's three extra buttons take their captions from resource strings.
                pWsCombo.BtnWSset = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3423", ZwRibbonBase.EnumResourceType.STRING).ToString();
                pWsCombo.BtnSaveAs = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3422", ZwRibbonBase.EnumResourceType.STRING).ToString();
                pWsCombo.BtnCUI = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3424", ZwRibbonBase.EnumResourceType.STRING).ToString();
                object pToolTipStyle = this.Resources.MergedDictionaries[1]["RibbonToolTipCustom"];
                ToolTip pToolTip = new ToolTip();
                if (pToolTipStyle != null) {
                    pToolTip.OverridesDefaultStyle = true;
                    pToolTip.Style = pToolTipStyle as Style;
                }
                ZwRibbonBase.ZwMenuMacro pMacro = ZwUCHelp.AddCustomControlCommand("AcQATWorkspace", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3699", ZwRibbonBase.EnumResourceType.STRING).ToString(), "", "ComboBox", ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB3700", ZwRibbonBase.EnumResourceType.STRING).ToString(), 150);
                pToolTip.DataContext = pMacro;
                pWsCombo.ToolTip = pToolTip;
                pWsCombo.Width = 150;
                pWsCombo.Tag = pWpfElement;
                // Only displayed configurations are listed, and nIndex restarts at 0 for each one.
                // The selection is therefore the list position of the current workspace when it is
                // displayed, and the first entry otherwise. For example, configs A (displayed) and
                // B (current, hidden) select A at 0.
                int nSelected = 0;
                List<ZwRibbonBase.ZwWorkSpaceConfig> pConfigs = this.mainTree.GetWSConfig();
                // The current workspace is identified by its ToString text, compared ignoring case
                // against each configuration's text.
                string strCurWS = (this.mainTree.GetCurrentWS() as GarreBex.ZwCUIWorkSpace).ToString();
                foreach (ZwRibbonBase.ZwWorkSpaceConfig pConfig in pConfigs) {
                    int nIndex = 0;
                    if (pConfig.bDisplay) {
                        nIndex = pWsCombo.Items.Add(pConfig);
                    }
                    if (string.Compare(pConfig.ToString(), strCurWS, true) == 0) {
                        nSelected = nIndex;
                    }
                }
                pWsCombo.SelectedIndex = nSelected;
                pWsCombo.MessageProcudureEvent += Cmbws_MessageProcudureEvent;
                pWsCombo.SelectionChanged += Cmbws_SelectionChanged;
                this._ribbon.QuickAccessToolBar.Items.Add(pWsCombo);
                return;
            }
            if (string.Compare(pItem.Id, "ID_QTUndo", true) == 0) {
                if (!(lParam is EvnoTec.Controls.ZwRibbon.RibbonQuickAccessToolBar)) {
                    return;
                }
                // The small image is looked up as a 16 by 16 resource first, then loaded from file
                // at that size, then loaded from file without a size.
                string strUndoImage = pWpfElement.GetCommand().GetCommandImage(ZwRibbonBase.EnumImageSize.SMALL);
                this.m_qtUndo = new EvnoTec.Controls.ZwRibbon.RibbonSplitButton();
                this.m_qtUndo.SmallImageSource = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource(strUndoImage, ZwRibbonBase.EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
                if (this.m_qtUndo.SmallImageSource == null) {
                    this.m_qtUndo.SmallImageSource = this.GetImageFromFile2(strUndoImage, new System.Drawing.Size(16, 16));
                    if (this.m_qtUndo.SmallImageSource == null) {
                        this.m_qtUndo.SmallImageSource = this.GetImageFromFile(strUndoImage);
                    }
                }
                // The button starts disabled until RIBBON_UNDO_ENABLE enables it. IsEnabledChanged
                // is attached only at the end, so the initial false reaches RedoUndoNet through
                // the explicit SetUndoEnabled call instead.
                this._ribbon.QuickAccessToolBar.Items.Add(this.m_qtUndo);
                this.m_qtUndo.IsEnabled = false;
                this.m_qtUndo.Tag = pWpfElement;
                ZwRibbonBase.ICommand pUndoCommand = pWpfElement.GetCommand();
                this.m_qtUndo.ToolTipTitle = pUndoCommand.GetCommandName();
                this.m_qtUndo.ToolTipDescription = pUndoCommand.GetHelpString();
                this.m_qtUndo.ToolTipFooterTitle = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", ZwRibbonBase.EnumResourceType.STRING).ToString();
                if (this.RedoUndoNet != null) {
                    this.RedoUndoNet.SetUndoEnabled(false);
                }
                this.m_qtUndo.Loaded += RedoUndo_Loaded;
                this.m_qtUndo.DropDownOpened += ID_QTUndo_DropDownOpened;
                this.m_qtUndo.DropDownClosed += ID_QTUndo_DropDownClosed;
                this.m_qtUndo.Click += Undo_Click;
                this.m_qtUndo.IsEnabledChanged += m_qtUndo_IsEnabledChanged;
                return;
            }
            // Same construction as the undo button, with the redo image, handlers and
            // RedoUndoNet.SetRedoEnabled.
            if (string.Compare(pItem.Id, "ID_QTRedo", true) == 0) {
                if (!(lParam is EvnoTec.Controls.ZwRibbon.RibbonQuickAccessToolBar)) {
                    return;
                }
                string strRedoImage = pWpfElement.GetCommand().GetCommandImage(ZwRibbonBase.EnumImageSize.SMALL);
                this.m_qtRedo = new EvnoTec.Controls.ZwRibbon.RibbonSplitButton();
                this.m_qtRedo.SmallImageSource = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource(strRedoImage, ZwRibbonBase.EnumResourceType.IMAGE, new System.Drawing.Size(16, 16)) as ImageSource;
                if (this.m_qtRedo.SmallImageSource == null) {
                    this.m_qtRedo.SmallImageSource = this.GetImageFromFile2(strRedoImage, new System.Drawing.Size(16, 16));
                    if (this.m_qtRedo.SmallImageSource == null) {
                        this.m_qtRedo.SmallImageSource = this.GetImageFromFile(strRedoImage);
                    }
                }
                this._ribbon.QuickAccessToolBar.Items.Add(this.m_qtRedo);
                this.m_qtRedo.IsEnabled = false;
                this.m_qtRedo.Tag = pWpfElement;
                ZwRibbonBase.ICommand pRedoCommand = pWpfElement.GetCommand();
                this.m_qtRedo.ToolTipTitle = pRedoCommand.GetCommandName();
                this.m_qtRedo.ToolTipDescription = pRedoCommand.GetHelpString();
                this.m_qtRedo.ToolTipFooterTitle = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043", ZwRibbonBase.EnumResourceType.STRING).ToString();
                if (this.RedoUndoNet != null) {
                    this.RedoUndoNet.SetRedoEnabled(false);
                }
                this.m_qtRedo.Loaded += RedoUndo_Loaded;
                this.m_qtRedo.DropDownOpened += ID_QTRedo_DropDownOpened;
                this.m_qtRedo.DropDownClosed += ID_QTRedo_DropDownClosed;
                this.m_qtRedo.Click += Redo_Click;
                this.m_qtRedo.IsEnabledChanged += m_qtRedo_IsEnabledChanged;
                return;
            }
            // A quick-access separator is a 1-unit-wide rectangle as tall as the toolbar, in the
            // same colour as panel separators.
            if (string.Compare(pItem.Id, "AcRibbonSeparator", true) == 0) {
                if (!(lParam is EvnoTec.Controls.ZwRibbon.RibbonQuickAccessToolBar)) {
                    return;
                }
                System.Windows.Shapes.Rectangle pQatSeparator = new System.Windows.Shapes.Rectangle();
                pQatSeparator.Fill = new SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 185, 201, 218));
                pQatSeparator.Width = 1;
                pQatSeparator.Height = this._ribbon.QuickAccessToolBar.Height;
                pQatSeparator.VerticalAlignment = VerticalAlignment.Center;
                pQatSeparator.Margin = new Thickness(2);
                this._ribbon.QuickAccessToolBar.Items.Add(pQatSeparator);
            }
        }
    }
}
