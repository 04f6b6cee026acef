/*
 * Wraps one workspace record (ZwWorkSpaceInfo) from a CUI file and reports its display name,
 * whether it is flagged as default or current, whether it has ribbon tabs, and whether two
 * wrappers refer to the same workspace. SetCurrent is the only method that changes state. It
 * reaches into the owning ZwCUIFile's shared workspace config and info lists, clears their current
 * and my-workspace flags, marks this workspace, and broadcasts a toolbar-changed message through
 * the shared message center.
 */
using System;
using System.Collections.Generic;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwCUIWorkSpace : ZwRibbonBase.ICUIWorkSpace
    {
        /// <summary>
        /// The display text is the workspace name, and IsEqual compares these strings, so the name
        /// also serves as the workspace's identity.
        /// </summary>
        public override string ToString()
        {
            return m_WSInfo.Name.sText;
        }

        public ZwRibbonBase.ZwWorkSpaceInfo m_WSInfo = new ZwRibbonBase.ZwWorkSpaceInfo();
        public ZwRibbonBase.ICUIFile m_pCuiFile = null;

        private bool m_bIsDefault = false;
        public ZwCUIWorkSpace(ZwRibbonBase.ZwWorkSpaceInfo pWS)
        {
            m_WSInfo = pWS;
            m_pCuiFile = pWS.m_pCuiFile;
        }

        public bool IsDefault()
        {
            // The comparison ignores case, so "TRUE" or "True" both count as default, and any
            // other value, including empty, gives false; the cached field is recomputed on every
            // call.
            if (string.Compare(m_WSInfo.DefaultWorkspace, "true", true) == 0)
            {
                m_bIsDefault = true;
            }
            else
            {
                m_bIsDefault = false;
            }
            return m_bIsDefault;
        } 
        
        public bool IsCurrent()
        {
            return m_WSInfo.bIsCurrent;
        }

        public void SetCurrent()
        {
            ZwRibbonBase.ZwWorkSpaceInfo info = m_WSInfo;
              if(info == null)
                return;
            List<ZwRibbonBase.ZwWorkSpaceConfig> cfgs = ((m_WSInfo.m_pCuiFile as ZwCUIFile).m_WorkSpaceConfig);
            List<ZwRibbonBase.ZwWorkSpaceInfo> infos = ((m_WSInfo.m_pCuiFile as ZwCUIFile).m_WorkSpaceInfo);
            
            try
            {
                // Config entries are matched to this workspace by name, ignoring case, and the
                // first match wins.
                var k = cfgs.Find(s => string.Compare(s.Name.sText, info.Name.sText, true) == 0);

                // Flags are reset only when a matching config exists, so when nothing matches,
                // other workspaces keep their current flags.
                if (k != null)
                {
                    foreach (ZwRibbonBase.ZwWorkSpaceConfig cfg in cfgs)
                    {
                        cfg.bMyWorkspace = false;
                    }
                    foreach (ZwRibbonBase.ZwWorkSpaceInfo inf in infos)
                    {
                        inf.bIsCurrent = false;
                    }
                    info.bIsCurrent = true;
                    k.bMyWorkspace = true;
                    k.bDisplay = true;

                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, ZwRibbonBase.MsgType.Msg_CUI_ToolBar_Changed, null, null);
                }
            }
            catch (System.Exception)
            {
                
            }

            // This line runs even when no config matched or an exception was caught, so this info
            // always ends up marked current.
            m_WSInfo.bIsCurrent = true;
        }

        public ZwRibbonBase.IRibbonMenu GetRibbonMenu()
        {
            if(m_pCuiFile == null)
                return null;
            return new ZwRibbonMenu(m_WSInfo);
        }

        public bool IsRibbonWorkspace()
        {
            bool flag = true;
            if (m_WSInfo.ribbon.lstTab.Count == 0)
            {
                flag = false;
            }

            return flag;
        }

        public bool IsEqual(ZwRibbonBase.ICUIWorkSpace pTarget)
        {
            ZaldeLixCUIFile cuifile = m_pCuiFile as ZaldeLixCUIFile;
            ZaldeLixCUIFile other = (pTarget as ZwCUIWorkSpace).m_pCuiFile as ZaldeLixCUIFile;
            // Two workspaces are equal only if they come from the same CUI file path and have the
            // same name, both compared without regard to case.
            if (string.Compare(cuifile.FullFileName, other.FullFileName, true) != 0)
            {
                return false;
            }

            if (string.Compare(this.ToString(), (pTarget as ZwCUIWorkSpace).ToString(), true) != 0)
            {
                return false;
            }

            return true;
        }
    }
}
