/*
 * Runs workspace commands for the ribbon control. NotifyExeWorkspace takes an integer command code
 * and workspace names by reference, finds workspaces in mainTree by case-insensitive name, and
 * edits the ZwWorkSpaceInfo and ZwWorkSpaceConfig lists of the owning CUI file. When the current
 * workspace changes, it rebuilds the ribbon through InitRibbon. CurrentWSSaveAs copies the current
 * workspace's content fields into a new or existing workspace and makes that workspace current,
 * and RemoveAllItem empties a ribbon tree before a full rebuild. Any command that sets the refresh
 * flag gets one synchronous IDMSG_UIREACTOR message after the switch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CppInteropWrapper;
using System.Runtime.InteropServices;
using EvnoTec.Controls.ZwRibbon;
using System.Windows;
using ZwRibbonBase;
using System.Windows.Controls;
using System.Windows.Threading;
using GarreBex;
using ZwRibbonControls.CUIControls.ZwFrmWorkspace;
using System.Windows.Interop;

namespace ZwRibbonControls
{
    // User control
    public partial class CuiRibbon : System.Windows.Controls.UserControl, IRibbonUI, IZwWpfMsg
    {

        // Workspace notification interface
        public int NotifyExeWorkspace(int iParam, ref string sWsName, ref string sWsNewName)
        {
            // The result is 0 on success and 1 when a named workspace is not found; a code not
            // handled by the switch returns 0 and changes nothing.
            int nRet = 0;
            bool bRefresh = false;
            // C# does not allow ref parameters inside lambdas, so the names are copied to locals
            // for the Find predicates and written back at the end; case 17 replaces sTempWsName,
            // so the caller gets the chosen name.
            string sTempWsName = sWsName;
            string sTempWsNewName = sWsNewName;
            // wParam - Workspace name, content is string
            // lParam - When the workspace name is changed, new workspace name, content is string
            switch (iParam)
            {
                case 0: //WorkspaceSwitchTo
                        {
                            // Workspaces match by ZwCUIWorkSpace.ToString() compared
                            // case-insensitively, and Find returns the first match, so "Drafting"
                            // and "DRAFTING" find the same workspace.
                            ICUIWorkSpace test = mainTree.GetWS().Find(s => string.Compare(((s as ZwCUIWorkSpace)).ToString(), sTempWsName, true) == 0);
                            if (test == null)
                            {
                                nRet = 1;
                                break;
                            }
                            // The workspace is made current before the UI mode is chosen; ribbon
                            // workspaces set m_bIsRibbon and call DocNet.SetNeedActivateAllCC, and
                            // other workspaces only clear m_bIsRibbon.
                            test.SetCurrent();
                            if (test.IsRibbonWorkspace())
                            {
                                // Handle which RibbonUI, set the current to RibbonUI
                                wrapperObj.ExecuteCommand("", -5);
                                m_bIsRibbon = true;
                                DocNet.SetNeedActivateAllCC();
                            }
                            else
                            {
                                // Handle which RibbonUI, set the current to Menubar
                                wrapperObj.ExecuteCommand("", -2);
                                m_bIsRibbon = false;
                            }
                            bRefresh = true;
                            break;
                        }

                case 1: //WorkspaceRename
                        {
                            // Despite the case label, this calls CurrentWSSaveAs: the current
                            // workspace's content is copied into the workspace named by sWsName,
                            // which is created if absent and then becomes current.
                            CurrentWSSaveAs(sTempWsName);
                            bRefresh = true;
                            break;
                        }

                case 2: //WorkspaceSaveAs
                        {
                            // Posts IDMSG_WSSAVEAS asynchronously with "CUI" as wParam; bRefresh
                            // stays false, so no UIREACTOR message follows.
                            m_MsgCenter.PostMessage(null, null, (MsgType)(MSG_ID.IDMSG_WSSAVEAS), "CUI", null);

                            break;
                        }

                case 3: //WorkspaceRenameTo
                        {
                            ICUIWorkSpace test = mainTree.GetWS().Find(s => string.Compare((s as ZwCUIWorkSpace).ToString(), sTempWsName, true) == 0);
                            if (test == null)
                            {
                                nRet = 1;
                                break;
                            }
                            // Checks whether the new name is already taken, which decides between
                            // an in-place rename and a merge into the existing workspace.
                            ICUIWorkSpace newWs = mainTree.GetWS().Find(s => string.Compare((s as ZwCUIWorkSpace).ToString(), sTempWsNewName, true) == 0);
                            if (newWs == null)
                            {
                                ZwCUIFile file = (test as ZwCUIWorkSpace).m_pCuiFile as ZwCUIFile;
                                ZwWorkSpaceInfo wsInfo = (test as ZwCUIWorkSpace).m_WSInfo;
                                List<ZwWorkSpaceConfig> wsConfigList = file.m_WorkSpaceConfig;
                                // The config entry is looked up by the old name before anything is
                                // renamed; both the info object and this config entry then take
                                // the new name, so they stay matched by name.
                                ZwWorkSpaceConfig wsConfig = wsConfigList.Find(s => string.Compare(s.Name.sText, sTempWsName, true) == 0);
                                wsInfo.Name.sText = sTempWsNewName;
                                wsConfig.Name.sText = sTempWsNewName;
                            }
                            else
                            {
                                // If the target name already exists, the old workspace's info and
                                // config entries are removed from the file rather than renamed,
                                // and the existing workspace inherits its default and current
                                // status.
                                ZwCUIFile file = (test as ZwCUIWorkSpace).m_pCuiFile as ZwCUIFile;
                                List<ZwWorkSpaceInfo> wsInfoList = file.m_WorkSpaceInfo;
                                ZwWorkSpaceInfo wsInfo = wsInfoList.Find(s => string.Compare(s.Name.sText, sTempWsName, true) == 0);
                                List<ZwWorkSpaceConfig> wsConfigList = file.m_WorkSpaceConfig;
                                ZwWorkSpaceConfig wsConfig = wsConfigList.Find(s => string.Compare(s.Name.sText, sTempWsName, true) == 0);
                                file.m_WorkSpaceInfo.Remove(wsInfo);
                                file.m_WorkSpaceConfig.Remove(wsConfig);

                                // DefaultWorkspace is stored as the string "true", not as a bool.
                                if ((test as ZwCUIWorkSpace).IsDefault())
                                {
                                    (newWs as ZwCUIWorkSpace).m_WSInfo.DefaultWorkspace = "true";
                                }
                                // The ribbon is rebuilt only if the removed workspace was current;
                                // otherwise the display does not change apart from the refresh
                                // message.
                                if ((test as ZwCUIWorkSpace).IsCurrent())
                                {
                                    newWs.SetCurrent();
                                    InitRibbon(newWs, false);
                                }
                            }
                            bRefresh = true;
                            break;
                        }

                case 4: //WorkspaceDelete
                        {
                            ICUIWorkSpace test = mainTree.GetWS().Find(s => string.Compare((s as ZwCUIWorkSpace).ToString(), sTempWsName, true) == 0);
                            if (test == null)
                            {
                                nRet = 1;
                                break;
                            }
                            // Deleting removes the first info entry and the first config entry
                            // whose names match case-insensitively from the owning CUI file.
                            ZwCUIFile file = (test as ZwCUIWorkSpace).m_pCuiFile as ZwCUIFile;
                            List<ZwWorkSpaceInfo> wsInfoList = file.m_WorkSpaceInfo;
                            ZwWorkSpaceInfo wsInfo = wsInfoList.Find(s => string.Compare(s.Name.sText, sTempWsName, true) == 0);
                            List<ZwWorkSpaceConfig> wsConfigList = file.m_WorkSpaceConfig;
                            ZwWorkSpaceConfig wsConfig = wsConfigList.Find(s => string.Compare(s.Name.sText, sTempWsName, true) == 0);
                            file.m_WorkSpaceInfo.Remove(wsInfo);
                            file.m_WorkSpaceConfig.Remove(wsConfig);
                            // A replacement workspace is needed only when the deleted one was
                            // default, current, or both.
                            if ((test as ZwCUIWorkSpace).IsDefault() || (test as ZwCUIWorkSpace).IsCurrent())
                            {
                                // The first entry of mainTree.GetWS() becomes the replacement; if
                                // the list is null or empty, the break leaves bRefresh false, so
                                // no UIREACTOR message is sent.
                                List<ICUIWorkSpace> WSList = mainTree.GetWS();
                                if (WSList == null || WSList.Count <= 0)
                                {
                                    break;
                                }
                                ZwCUIWorkSpace ws = WSList[0] as ZwCUIWorkSpace;
                                if ((test as ZwCUIWorkSpace).IsDefault())
                                {
                                    ws.m_WSInfo.DefaultWorkspace = "true";
                                }
                                if ((test as ZwCUIWorkSpace).IsCurrent())
                                {
                                    // The replacement is made current before InitRibbon so that
                                    // the rebuild uses it.
                                    ws.SetCurrent();
                                    InitRibbon(ws, false);
                                }
                            }

                            bRefresh = true;
                            break;
                        }

                case 5://WorkspaceManage
                        {
                            // The settings dialog gets the same mainTree; its changes are saved
                            // only when the modal result is OK, which also sends IDMSG_UIEDIT
                            // synchronously before the common refresh.
                            ZwFrmWSSetting zwFormWSSetting = new ZwFrmWSSetting();
                            zwFormWSSetting.InitMainTree(mainTree);
                            System.Windows.Forms.DialogResult dr = ZwNetBase.ShowModalDialog(zwFormWSSetting);
                            if (dr == System.Windows.Forms.DialogResult.OK)
                            {
                                zwFormWSSetting.SaveWSSeting();
                                bRefresh = true;

                                SendMessage(null, null, (MsgType)(MSG_ID.IDMSG_UIEDIT), null, null);
                            }
                            break;
                        }
                        
                case 6: // WorkspaceSaveAs Current workspace
                        {
                            // The dialog result is ignored here, and bRefresh is not set.
                            ZwFrmWSSaveas zfw = new ZwFrmWSSaveas();
                            ZwNetBase.ShowModalDialog(zfw);
                            break;
                        }
                        
                case 17://workSpaceSwitchTo()
                        {
                            // Here the target name comes from wrapperObj rather than from the
                            // caller, and it is written back to sWsName at the end.
                            sTempWsName = wrapperObj.workSpaceSwitchTo();

                            ICUIWorkSpace newWs = mainTree.GetWS().Find(s => string.Compare((s as ZwCUIWorkSpace).ToString(), sTempWsName, true) == 0);
                            if (newWs == null)
                            {
                                nRet = 1;
                                break;
                            }
                            // Switching to the workspace that is already current sends
                            // IDMSG_REPEATWORKSPACE and returns 0 at once, so the teardown, the
                            // UIREACTOR refresh and the write-back to the ref parameters are all
                            // skipped.
                            if (newWs.IsCurrent())
                            {
                                SendMessage(null, null, (MsgType)(MSG_ID.IDMSG_REPEATWORKSPACE), null, null);
                                return 0;
                            }
                            newWs.SetCurrent();

                            // Teardown order before the full rebuild: drop the current tab,
                            // unregister messages, empty the ribbon tree and the quick access
                            // toolbar, clear the cached combo box, list and custom control
                            // collections, then unsubscribe IDMSG_INITAFTERREADCUIFILE.
                            m_pCurTab = null;

                            UnRegMessage();
                            //Clear Ribbon
                            m_bIsRibbon = true;
                            // m_bIsRibbon is set to true here whatever the target workspace type
                            // is, unlike case 0.
                            RemoveAllItem(_ribbon);
                            Ribbon.QuickAccessToolBar.Items.Clear();
                            bRefresh = true;

                            //Clear all combobox's items
                            foreach (ComboBoxBase comboBox in m_ComboBoxControls)
                            {
                                // Items are cleared in each cached combo box and list before the
                                // caches themselves are emptied, so the old controls keep no
                                // items.
                                comboBox.Items.Clear();
                            }
                            m_ComboBoxControls.Clear();
                            //Clear all list's items
                            foreach (ListBoxBase list in m_ListControls)
                            {
                                list.Items.Clear();
                            }
                            m_ListControls.Clear();

                            //clear all custom controls
                            m_OtherCustomControls.Clear();

                            ZwWpfHelp.m_MsgCenter.UnSubscribeMsg((MsgType)(MSG_ID.IDMSG_INITAFTERREADCUIFILE));
                            // A collection is forced after the old controls have been released and
                            // before InitRibbon creates new ones.
                            System.GC.Collect();
                            //Full init Ribbon
                            InitRibbon(newWs, false);
                            break;
                        }
                        
            }//end switch
            // A single refresh message covers whichever command changed the workspace state.
            if (bRefresh == true)
            {
                SendMessage(null, null, (MsgType)MSG_ID.IDMSG_UIREACTOR, null, null);
            }
            // The ref parameters are written back only on paths that reach this point; the early
            // return in case 17 skips it.
            sWsName = sTempWsName;
            sWsNewName = sTempWsNewName;
            return nRet;
        }

        // Remove all item
        private void RemoveAllItem(FrameworkElement ui)
        {
            // The ribbon tree is walked Ribbon, then RibbonTab, then RibbonGroup, then inner
            // items, and each container is cleared after its children, so nested collections empty
            // from the bottom up.
            if (ui is Ribbon)
            {
                foreach (RibbonTab tab in (ui as Ribbon).Items)
                {
                    // The Ribbon, RibbonTab and RibbonGroup checks must come before the general
                    // ItemsControl and Panel checks so that those types take their own branches.
                    RemoveAllItem(tab);
                }
                (ui as Ribbon).Items.Clear();
            }
            else if (ui is RibbonTab)
            {
                foreach (RibbonGroup group in (ui as RibbonTab).Items)
                {
                    RemoveAllItem(group);
                }
                (ui as RibbonTab).Items.Clear();
            }
            else if (ui is RibbonGroup)
            {
                foreach (FrameworkElement innerUI in (ui as RibbonGroup).Items)
                {
                    RemoveAllItem(innerUI);
                }
                (ui as RibbonGroup).Items.Clear();
            }
            else if (ui.GetType().IsSubclassOf(typeof(ComboBoxBase)))
            {
                (ui as ComboBoxBase).RaiseEvent(EnumEvent.DestroyEvent, new ZwWpfEventArgs(null));
                (ui as ComboBoxBase).Items.Clear();
            }
            else if (ui.GetType().IsSubclassOf(typeof(ListBoxBase)))
            {
                (ui as ListBoxBase).Items.Clear();
            }
            else if (ui is ItemsControl)
            {
                // Other item controls and panels are walked recursively in the same way and
                // cleared after their children.
                foreach (FrameworkElement innerUI in (ui as ItemsControl).Items)
                {
                    if (ui is ItemsControl || ui is Panel)
                    {
                        RemoveAllItem(innerUI);
                    }
                }
                (ui as ItemsControl).Items.Clear();
            }
            else if (ui is Panel)
            {
                foreach (FrameworkElement innerUI in (ui as Panel).Children)
                {
                    if (ui is ItemsControl || ui is Panel)
                    {
                        RemoveAllItem(innerUI);
                    }
                }
                (ui as Panel).Children.Clear();
            }


        }



        // "Save as" Current workspace
        public void CurrentWSSaveAs(string sWsName)
        {
            // The new workspace is built from the workspace that mainTree reports as current at
            // call time.
            ICUIWorkSpace pCurWs = mainTree.GetCurrentWS();

            // Use the current workspace information to form a new workspace
            ZwWorkSpaceInfo pCurWsInfo = (pCurWs as ZwCUIWorkSpace).m_WSInfo;
            // Looks for an existing workspace with the requested name, using the same
            // case-insensitive ToString match as NotifyExeWorkspace.
            ICUIWorkSpace newWs = mainTree.GetWS().Find(s => string.Compare((s as ZwCUIWorkSpace).ToString(), sWsName, true) == 0);
            if (newWs == null)
            {
                //Create a new workspace information

                ZwWorkSpaceInfo newWsInfo = new ZwWorkSpaceInfo(true);
                newWsInfo.Name.sText = sWsName;
                newWsInfo.m_pCuiFile = pCurWsInfo.m_pCuiFile;

                // The pop, toolbar, qat, esw and ribbon fields are assigned from the current
                // workspace, and the CUI file reference is copied too, so the new info belongs to
                // the same file.
                newWsInfo.pop = pCurWsInfo.pop;
                newWsInfo.toolbar = pCurWsInfo.toolbar;
                newWsInfo.qat = pCurWsInfo.qat;
                newWsInfo.esw = pCurWsInfo.esw;
                newWsInfo.ribbon = pCurWsInfo.ribbon;

                ZwWorkSpaceConfig newWsConfig = new ZwWorkSpaceConfig();
                // The new config is displayed and is not marked as a user workspace.
                newWsConfig.bDisplay = true;
                newWsConfig.bMyWorkspace = false;
                // Format "N" gives 32 hex digits with no hyphens, used as the config's own UID.
                newWsConfig.sUID = System.Guid.NewGuid().ToString("N");
                // The config's Name.sUID takes the info's UID, which links the config entry to its
                // workspace info.
                newWsConfig.Name.sUID = newWsInfo.UID;
                newWsConfig.Name.sText = newWsInfo.Name.sText;

                //Add to CuiFile
                ZwCUIFile file = pCurWsInfo.m_pCuiFile as ZwCUIFile;
                // Both the info and the config are added to the file before the ZwCUIWorkSpace
                // wrapper is created around the new info.
                file.m_WorkSpaceInfo.Add(newWsInfo);
                file.m_WorkSpaceConfig.Add(newWsConfig);
                newWs = new ZwCUIWorkSpace(newWsInfo);
            }
            else
            {
                // An existing target keeps its name, UID and config entry; only its CUI file
                // reference and content fields are overwritten from the current workspace.
                ZwWorkSpaceInfo newWsInfo = (newWs as ZwCUIWorkSpace).m_WSInfo;
                //copy all information of the old workspace to new workspace
                newWsInfo.m_pCuiFile = pCurWsInfo.m_pCuiFile;

                newWsInfo.pop = pCurWsInfo.pop;
                newWsInfo.toolbar = pCurWsInfo.toolbar;
                newWsInfo.qat = pCurWsInfo.qat;
                newWsInfo.esw = pCurWsInfo.esw;
                newWsInfo.ribbon = pCurWsInfo.ribbon;
            }
            //Set current workspace
            newWs.SetCurrent();
            //Refresh InitRibbon();
            InitRibbon(newWs, false);

        }

        public int GetTabCount()
        {
            return m_TabCount;
        }

        // Send synchronous message  (simple encapsulation message center)
        public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            // NotifyExeWorkspace uses this wrapper for IDMSG_UIEDIT, IDMSG_REPEATWORKSPACE and
            // IDMSG_UIREACTOR, so those messages are handled before the caller continues.
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        // Send asynchronous message  (simple encapsulation message center)
        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

    }
}
