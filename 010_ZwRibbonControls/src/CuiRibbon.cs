/*
 * Updates the ribbon user interface in response to numeric messages, and answers queries about
 * workspaces and keyboard focus. ZwDataExchange turns an integer id into a MsgType. Depending on
 * the message, it swaps icons and tooltips on the window buttons, checks a skin menu item, shows
 * or hides contextual tab groups and enables their buttons from a bit mask, or minimizes the
 * ribbon. The workspace methods read workspace objects and configurations from mainTree and do not
 * change them. Reactor registration wraps DocNet calls for the active MDI document, and
 * CheckCanLostFocus uses the keyboard focus to decide whether the ribbon may give focus up.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Win32;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Windows;
using EvnoTec.ZaldeLix.Internal;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.Controls.ZwRibbon;
using CppInteropWrapper;
using ZwRibbonBase;
using GarreBex;
using ZwRibbonControls;

using DrawingColor = System.Drawing.Color;
using DrawingPoint = System.Drawing.Point;

namespace ZwRibbonControls
{
    public partial class CuiRibbon : UserControl, ZwRibbonBase.IRibbonUI
    {
        #region public method

        /// <summary>
        /// Dispatches one message by its integer id. iVal carries the payload for that message: a
        /// menu index, a bit mask of button states, a power-of-two menu choice or a 0/1 flag. Ids
        /// that match no listed case return without changing anything, and several listed cases
        /// deliberately do nothing.
        /// </summary>
        public void ZwDataExchange(int nId, int iVal)
        {
            ZwRibbonBase.MsgType nMsgId = ((MsgType)nId);
            switch (nMsgId)
            {
                // The window was maximized, so the maximize button now offers restore. It gets the
                // 16x16 restore image and a localized tooltip, or the literal "Restore" when the
                // string resource lookup returns null. Nothing happens when ZwUCHelp holds no
                // maximize button.
                case MsgType.ET_MAXIMIZE:
                    {
                        if (null != ZwUCHelp.m_pMaxButton)
                        {
                            ImageSource source = ZwWpfHelp.m_ResCenter.GetResource("ZWRC_RESTORE", EnumResourceType.BITMAP, new System.Drawing.Size(16, 16)) as ImageSource;
                            ZwUCHelp.m_pMaxButton.SmallImageSource = source;

                            Object objTip = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2220", EnumResourceType.STRING);
                            if (null != objTip)
                            {
                                ZwUCHelp.m_pMaxButton.ToolTip = objTip.ToString();
                            }
                            else
                            {
                                ZwUCHelp.m_pMaxButton.ToolTip = "Restore";
                            }
                        }
                    }
                    break;
                // Reverses the maximize case: the same button goes back to the maximize image and
                // tooltip, with "Maximize" as its fallback text.
                case MsgType.ET_RESTORE:
                    {
                        if (null != ZwUCHelp.m_pMaxButton)
                        {
                            ImageSource source = ZwWpfHelp.m_ResCenter.GetResource("ZWRC_MaxSize", EnumResourceType.BITMAP, new System.Drawing.Size(16, 16)) as ImageSource;
                            ZwUCHelp.m_pMaxButton.SmallImageSource = source;

                            Object objTip = ZwWpfHelp.m_ResCenter.GetResource("ID_RB1964", EnumResourceType.STRING);
                            if (null != objTip)
                            {
                                ZwUCHelp.m_pMaxButton.ToolTip = objTip.ToString();
                            }
                            else
                            {
                                ZwUCHelp.m_pMaxButton.ToolTip = "Maximize";
                            }
                        }
                    }
                    break;
                case MsgType.ET_CHANGESKINTYPE:
                    {
                        RibbonSplitButton RibbonSkin = ZwUCHelp.m_pSkinButton;
                        if (null == RibbonSkin)
                        {
                            return;
                        }

                        // Every skin menu item is unchecked before the item at index iVal is
                        // checked, so exactly one skin shows as selected. For example, iVal 2
                        // leaves only the third item checked.
                        foreach (RibbonApplicationMenuItem child in RibbonSkin.Items)
                        {
                            child.IsChecked = false;
                        }
                        RibbonApplicationMenuItem item = (RibbonApplicationMenuItem)(RibbonSkin.Items[iVal]);
                        item.IsChecked = true;
                    }
                    break;
                case MsgType.ET_UPDATETITLE:
                    break;
                case MsgType.ET_CHANGECONTEXTTAB_REFERENCE:
                    // If the reference tab was never created, the message is ignored and the
                    // reference group keeps its current visibility.
                    if (m_TabExreference == null)
                        break;
                    m_RefGroup.Visibility = Visibility.Visible;
                    m_TabExreference.IsSelected = true;
                    // Shows the reference contextual group, selects its tab and sets its five
                    // buttons from bits of iVal. A set bit enables a button and a clear bit
                    // disables it. Buttons are found by case-insensitive name, and any name that
                    // is not present is skipped. For example, iVal 5 (1 + 4) enables edit-in-place
                    // and clip-new and disables open, remove and options.
                    List<FrameworkElement> listChildren = GetContextTabButtons(m_TabExreference);
                    if (null != listChildren)
                    {
                        FrameworkElement temp = listChildren.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_ExtRefEditInPlace", true) == 0));
                        });
                        if (null != temp)
                        {
                            // Convert.ToBoolean is true for any nonzero masked result, so each
                            // button tests only its own bit.
                            temp.IsEnabled = Convert.ToBoolean(1 & iVal);
                        }
                        temp = listChildren.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_ExtRefOpen", true) == 0));
                        });
                        if (null != temp)
                        {
                            temp.IsEnabled = Convert.ToBoolean(2 & iVal);
                        }
                        temp = listChildren.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_ExtRefClipNew", true) == 0));
                        });
                        if (null != temp)
                        {
                            temp.IsEnabled = Convert.ToBoolean(4 & iVal);
                        }
                        temp = listChildren.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_ExtRefRemove", true) == 0));
                        });
                        if (null != temp)
                        {
                            temp.IsEnabled = Convert.ToBoolean(8 & iVal);
                        }
                        temp = listChildren.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_ExtRefOptions", true) == 0));
                        });
                        if (null != temp)
                        {
                            temp.IsEnabled = Convert.ToBoolean(16 & iVal);
                        }
                    }
                    break;
                // Leaving reference editing hides the reference group. If no ordinary
                // (non-contextual) tab is selected, for example because the reference tab was the
                // selected one, the first tab is selected instead. An empty tab list leaves the
                // selection alone.
                case MsgType.ET_REFERENCE_QUIT:
                    RibbonTab TabGroup_ref = null;
                    List<RibbonTab> ListTabs = GetTabs(_ribbon);
                    foreach (RibbonTab tab in ListTabs)
                    {
                        if (tab.IsSelected && tab.ContextualTabGroupHeader == null)
                        {
                            TabGroup_ref = tab;
                            break;
                        }
                    }
                    if (null != m_RefGroup)
                    {
                        m_RefGroup.Visibility = Visibility.Collapsed;
                    }
                    if (null == TabGroup_ref)
                    {
                        if (0 < ListTabs.Count)
                        {
                            ListTabs[0].IsSelected = true;
                        }
                    }
                    break;
                case MsgType.ET_ADDEDITGROUP:
                    // Adds the edit group to every tab of the ribbon through AddEditGroupToTab.
                    List<RibbonTab> listTabs = GetTabs((Ribbon2)Ribbon);
                    foreach (RibbonTab tab in listTabs)
                    {
                        AddEditGroupToTab(tab);
                    }
                    break;
                case MsgType.ET_REMOVEEDITGROUP:
                    // The text of string resource ID_RB2248 is passed to RemoveGroupFromTab for
                    // every tab, so groups are matched by that localized text.
                    string sOrigin = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2248", EnumResourceType.STRING) as string;
                    List<RibbonTab> listDelTabs = GetTabs((Ribbon2)Ribbon);
                    foreach (RibbonTab tab in listDelTabs)
                    {
                        RemoveGroupFromTab(sOrigin, tab);
                    }
                    break;
                // Both table messages share this handling. Unlike the reference tab, the mask is
                // inverted: a set bit disables its button and a clear bit enables it, across
                // eleven buttons from bit 1 to bit 1024. For example, iVal 3 disables insert-above
                // and insert-below and enables the other nine, while iVal 0 enables all of them.
                case MsgType.ET_CHANGECONTEXTTAB_TABLE:
                case MsgType.ET_UPDATECONTEXTTAB_TABLE:
                    // If the table cell tab was never created, the message is ignored.
                    if (m_TabTableCell == null)
                        break;
                    m_TableGroup.Visibility = Visibility.Visible;
                    m_TabTableCell.IsSelected = true;
                    List<FrameworkElement> listButtons = GetContextTabButtons(m_TabTableCell);
                    if (null != listButtons)
                    {
                        FrameworkElement fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDInsertAbove", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(1 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDInsertBelow", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(2 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDDeleteRows", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(4 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDInsertLeft", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(8 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDInsertRight", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(16 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDDeleteDeleteColumns", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(32 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDMergCell", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(64 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDUnMergCell", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(128 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDMatchCell", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(256 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDAlignment", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(512 & iVal);
                        }
                        fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDCellBorders", true) == 0));
                        });
                        if (null != fElement)
                        {
                            fElement.IsEnabled = !Convert.ToBoolean(1024 & iVal);
                        }
                    }
                    break;
                case MsgType.ET_CHANGECONTEXTTAB_TEXT:
                    // Switching back to text editing hides the table group. As in the
                    // reference-quit case, the first tab is selected when no ordinary tab remains
                    // selected.
                    RibbonTab TabGroup_Text = null;
                    List<RibbonTab> listTabs_text = GetTabs((Ribbon2)Ribbon);
                    foreach (RibbonTab tab in listTabs_text)
                    {
                        if (tab.IsSelected && tab.ContextualTabGroupHeader == null)
                        {
                            TabGroup_Text = tab;
                            break;
                        }
                    }
                    m_TableGroup.Visibility = Visibility.Collapsed;
                    if (null == TabGroup_Text && 0 < listTabs_text.Count)
                    {
                        listTabs_text[0].IsSelected = true;
                    }
                    break;
                // Shows the table group and updates only the alignment split button, so that its
                // face matches the current cell alignment.
                case MsgType.ET_CHANGECONTEXTTAB_CELLALIGN:
                    if (m_TabTableCell == null)
                        break;
                    m_TableGroup.Visibility = Visibility.Visible;
                    m_TabTableCell.IsSelected = true;
                    // listButtons was declared in the table case above. A switch block is a single
                    // scope, so the variable is only assigned here.
                    listButtons = GetContextTabButtons(m_TabTableCell);
                    if (null != listButtons)
                    {
                        FrameworkElement fElement = listButtons.Find(s =>
                        {
                            return ((!String.IsNullOrEmpty(s.Name)) && (String.Compare(s.Name, "ID_TBEDAlignment", true) == 0));
                        });
                        if (null != fElement)
                        {
                            // Zero means no single alignment. The button gets the generic
                            // cell-align image and an empty Tag, its label and footer come from
                            // string resources, and the label also becomes the tooltip title and
                            // description.
                            if (0 == iVal)
                            {
                                (fElement as RibbonSplitButton).LargeImageSource = ZwWpfHelp.m_ResCenter.GetResource("ZWRC_CELLALIGN",
                                    EnumResourceType.BITMAP, new System.Drawing.Size(32, 32)) as ImageSource;
                                (fElement as RibbonSplitButton).Tag = String.Empty;
                                (fElement as RibbonSplitButton).Label = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB2417", EnumResourceType.STRING).ToString();
                                (fElement as RibbonSplitButton).ToolTipTitle = (fElement as RibbonSplitButton).Label;
                                (fElement as RibbonSplitButton).ToolTipDescription = (fElement as RibbonSplitButton).Label;
                                (fElement as RibbonSplitButton).ToolTipFooterDescription = ZwRibbonBase.ZwWpfHelp.m_ResCenter.GetResource("ID_RB1043",
                                    EnumResourceType.STRING).ToString();

                            }   
                            else
                            {
                                // A nonzero iVal is read as a power of two, and its base-2
                                // logarithm, truncated to int, is the menu item index. iVal 1
                                // gives 0, iVal 8 gives 3, and a mixed value such as 12 truncates
                                // 3.58 to 3. An index at or past the item count leaves the button
                                // unchanged.
                                int iPow = (int)Math.Log((double)iVal, 2d);
                                if (iPow >= 0 && iPow < (fElement as RibbonSplitButton).Items.Count)
                                {
                                    // The chosen item's image, Tag, header and tooltips are copied
                                    // onto the split button, so the button itself presents that
                                    // alignment.
                                    RibbonApplicationMenuItem item = (fElement as RibbonSplitButton).Items[iPow] as RibbonApplicationMenuItem;
                                    (fElement as RibbonSplitButton).LargeImageSource = item.ImageSource;
                                    (fElement as RibbonSplitButton).Tag = item.Tag;
                                    (fElement as RibbonSplitButton).Label = item.Header.ToString();
                                    (fElement as RibbonSplitButton).ToolTipTitle = item.ToolTipTitle;
                                    (fElement as RibbonSplitButton).ToolTipDescription = item.ToolTipDescription;
                                    (fElement as RibbonSplitButton).ToolTipFooterDescription = item.ToolTipFooterDescription;
                                }
                            }
                        }
                    }
                    break;
                case MsgType.ET_REBARMINIMIZESTATUSCHANGE:
                    // Acts only when the ribbon mode equals "ribbon" (case-insensitive). iVal 1
                    // minimizes the ribbon and any other value restores it. In each case the local
                    // IsMinimized change is followed by passing the wrapper a separate code for
                    // that state.
                    if (String.Compare(Ribbon.ZwIsClassic, "ribbon", true) == 0)
                    {
                        if (1 == iVal)
                        {
                            Ribbon.IsMinimized = true;
                            wrapperObj.SetRibbonMinimize(65282);
                        }
                        else
                        {
                            Ribbon.IsMinimized = false;
                            wrapperObj.SetRibbonMinimize(65281);
                        }
                    }
                    break;
                case MsgType.ET_REFRESHGROUPS:
                    // A group refresh is forwarded as a refresh of action-bound names with the
                    // "CUI" argument, rather than handled here.
                    SendMessage(null, null, MsgType.ET_REFRESHACTIONBINDEDNAMES, "CUI", null);
                    break;
                case MsgType.ET_UPDATESYNC:
                    if (null != m_syncBtn)
                    {
                        // Any nonzero iVal checks the sync button, and zero unchecks it.
                        m_syncBtn.IsChecked = Convert.ToBoolean(iVal);
                    }
                    break;
                case MsgType.ET_MODIFYCLOSEFLAG:
                    {
                        // Only iVal 1 enables. Every other value disables the close button, the
                        // application menu and the New and Open quick access items together.
                        Boolean bEnable = (iVal == 1);
                        if (null != ZwUCHelp.m_pCloseButton)
                        {
                            ZwUCHelp.m_pCloseButton.IsEnabled = bEnable;
                        }
                        CuiRibbon cuiRibbon = CuiRibbon.cuiRibbon as CuiRibbon;
                        if (null != Ribbon)
                        {
                            if(null != Ribbon.ApplicationMenu)
                            {
                                cuiRibbon.Ribbon.ApplicationMenu.IsEnabled = bEnable;
                            }
                            // Quick access items are identified through the ZwWpfElement stored in
                            // their Tag. Items without one, or whose info is not a standard item,
                            // are left untouched. The New and Open ids are matched
                            // case-insensitively.
                            foreach (FrameworkElement fElement in Ribbon.QuickAccessToolBar.Items)
                            {
                                ZwWpfElement zwElement = fElement.Tag as ZwWpfElement;
                                if (null != zwElement && zwElement.m_WpfInfo is ZwQuickAccessToolbarStandardItem)
                                {
                                    string sId = (zwElement.m_WpfInfo as ZwQuickAccessToolbarStandardItem).Id;
                                    if (String.Compare(sId, "ID_QTNew", true) == 0 || String.Compare(sId, "ID_QTOpen", true) == 0)
                                    {
                                        fElement.IsEnabled = bEnable;
                                    }
                                }
                            }
                        }
                    }
                    break;
                // These messages are accepted but need no ribbon change here.
                case MsgType.ET_ACTIVEDOCCHANGED:
                    break;
                case MsgType.ET_ACTIVEVIEWBGCOLORCHANGED:
                    break;
                case MsgType.ET_ACTIVEVIEWTEXTCOLORCHANGED:
                    break;
                case MsgType.ET_UPDTAEACTIONMGR:
                    break;
                case MsgType.ET_UPDATEACTIVECLR:
                    break;
                // Unknown ids return, which has the same effect as break because nothing follows
                // the switch.
                default:
                    return;
            }
        }

        public string GetCaptionHead()
        {
            return m_sMainTitle;
        }

        public void UnInitialize()
        {

        }

        //add the doc&ctx reactors of ribbon
        public void RegRibbonDocReactor()
        {
            // Both registrations are removed before they are added again, so each call starts from
            // an unregistered state. The context reactor is registered before the document
            // reactor. Both calls use whichever document is active in the MDI manager at the
            // moment of the call.
            DocNet.unRegDocReactor(EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument);
            DocNet.unRegCtxReactor();
            DocNet.regCtxReactor();
            DocNet.regDocReactor(EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument);
        }

        //remove the doc&ctx reactors of ribbon
        public void UnRegRibbonDocReactor()
        {
            // Mirrors RegRibbonDocReactor: it removes the document reactor from the document
            // active at the time of this call, then removes the context reactor.
            DocNet.unRegDocReactor(EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument);
            DocNet.unRegCtxReactor();
        }

        //载入卸载界面
        public void CuiLoadUnLoad()
        {
            ZwFrmCuiLoad frmLoad = new ZwFrmCuiLoad();
            // ShowDialog is modal, so this method returns only after the load/unload dialog
            // closes. Its result is not used.
            frmLoad.ShowDialog();
        }

        public string GetCurrentWorkspaceName()
        {
            ZwCUIWorkSpace pWs = null;
            // The first workspace that reports itself current decides the answer. It returns that
            // workspace's name, or an empty string if it is not a ZwCUIWorkSpace or has no info.
            // Any later current workspaces are never examined.
            foreach (ICUIWorkSpace child in mainTree.GetWS())
            {
                if (child.IsCurrent())
                {
                    if (child is ZwCUIWorkSpace && (child as ZwCUIWorkSpace).m_WSInfo != null)
                    {
                        return (child as ZwCUIWorkSpace).m_WSInfo.Name.sText;
                    }
                    return string.Empty;
                }
            }

            // When no workspace is current, the first workspace of the kind matching m_bIsRibbon
            // stands in: a ribbon workspace in ribbon mode, otherwise the first non-ribbon one.
            if (m_bIsRibbon)
            {
                foreach (ICUIWorkSpace child in mainTree.GetWS())
                {
                    if (child.IsRibbonWorkspace())
                    {
                        pWs = child as ZwCUIWorkSpace;
                        break;
                    }
                }
            }
            else
            {
                foreach (ICUIWorkSpace child in mainTree.GetWS())
                {
                    if (!child.IsRibbonWorkspace())
                    {
                        pWs = child as ZwCUIWorkSpace;
                        break;
                    }
                }
            }
            // Finding no matching workspace, or one without info, gives an empty string rather
            // than null.
            if (pWs == null || pWs.m_WSInfo == null)
            {
                return string.Empty;
            }
            return pWs.m_WSInfo.Name.sText;
        }

        public List<String> GetAllWorkspaceNames()
        {
            // Names come from each configuration's ToString, plus the default classic workspace
            // name when it is set. Duplicates are kept, and the list is sorted by the default
            // culture-sensitive string order.
            List<string> vWSNames = new List<string>();
            foreach (ZwWorkSpaceConfig wsconfig in mainTree.GetWSConfig())
            {
                vWSNames.Add(((object)wsconfig).ToString());
            }
            if (!string.IsNullOrEmpty(ZwWpfHelp.m_sDefaultClassicWS))
            {
                vWSNames.Add(ZwWpfHelp.m_sDefaultClassicWS);
            }
            vWSNames.Sort();
            return vWSNames;
        }

        public List<String> GetDisplayWorkspaceNames()
        {
            // Uses the same sources as GetAllWorkspaceNames, but keeps only configurations with
            // bDisplay set and does not sort. Configuration order comes first, with the default
            // classic name appended last.
            List<string> vWSNames = new List<string>();
            foreach (ZwWorkSpaceConfig wsconfig in mainTree.GetWSConfig())
            {
                if (wsconfig.bDisplay)
                {
                    vWSNames.Add(((object)wsconfig).ToString());
                }
            }
            if (!string.IsNullOrEmpty(ZwWpfHelp.m_sDefaultClassicWS))
            {
                vWSNames.Add(ZwWpfHelp.m_sDefaultClassicWS);
            }
            return vWSNames;
        }

        public Boolean IsWSNameExist(String sWSName)
        {
            Boolean bExist = false;
            // Null or empty input gives false without searching.
            if (string.IsNullOrEmpty(sWSName))
            {
                return false;
            }
            // Matches configuration names case-insensitively. The default classic workspace name
            // is not checked, so it gives false unless a configuration has the same name.
            foreach (ZwWorkSpaceConfig wsconfig in mainTree.GetWSConfig())
            {
                string wscString = ((object)wsconfig).ToString();
                if (!string.IsNullOrEmpty(wscString) && String.Compare(wscString, sWSName, true) == 0)
                {
                    bExist = true;
                    break;
                }
            }

            return bExist;
        }

        public bool CheckCanLostFocus()
        {
            // The lost-focus message is sent first, so it goes out whatever the answer turns out
            // to be.
            SendMessage(null, null, MsgType.ET_RIBBONLOSTFOCUS, null, null);
            if (null != Keyboard.FocusedElement)
            {
                Type type = Keyboard.FocusedElement.GetType();

                // Compares exact runtime types, so a subclass counts only if it appears in the
                // list. When nothing has keyboard focus, the ribbon may lose focus. Any other
                // focused element, such as a button or text box inside a group, gives false.
                if (type == typeof(Ribbon) || type == typeof(RibbonTab) ||
                    type == typeof(RibbonGroup) || type == typeof(Ribbon2) ||
                    type == typeof(CuiRibbon))
                {
                    return true;
                }
            }
            else
            {
                return true;
            }

            return false;
        }
        #endregion public method
    }
}
