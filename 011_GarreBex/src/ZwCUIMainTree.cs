/*
 * Keeps the set of loaded CUI packages, each mapped to the path it came from, and marks one as the
 * main file and one as the enterprise file. The Add methods look a path up first, so a registered
 * path is never loaded twice; otherwise they load a new ZaldeLixCUIFile and register it only if
 * loading succeeds. Workspace queries wrap the main file's workspace records in new ZwCUIWorkSpace
 * objects on each call, so workspaces are matched by UID rather than by object. Tree root nodes
 * are cached per workspace in m_Nodes until ReLoadAllFile clears them, while GetWSTreeNode
 * rebuilds its subtree on every call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using ZwRibbonBase;
using GarreBex;

namespace GarreBex
{
    public partial class ZwCUIMainTree : ICUIMainTree
    {
        /// <summary>
        /// The Add methods consult FindFile before adding, so each path, trimmed and compared
        /// ignoring case, appears at most once through them.
        /// </summary>
        private Dictionary<ICUIFile, string> m_CuiFiles = new Dictionary<ICUIFile, string>();
        //当前WS
        private string m_sCurWSID = string.Empty;
        private ICUIWorkSpace m_pCurWS;
        private ICUIFile m_strMainCuiFile;
        private ICUIFile m_strEnerpriseCuiFile;
        /// <summary>
        /// Root tree nodes cached per workspace wrapper. Lookups compare the wrapper's UID rather
        /// than the key object, because GetWS creates new wrappers each time.
        /// </summary>
        private Dictionary<ICUIWorkSpace, INode> m_Nodes = new Dictionary<ICUIWorkSpace, INode>();
        /// <summary>
        /// Cleared together with m_Nodes by ReLoadAllFile.
        /// </summary>
        private Dictionary<ICUIWorkSpace, INode> m_WSNodes = new Dictionary<ICUIWorkSpace, INode>();

        public Dictionary<ICUIFile, string> CUIFiles
        { 
            get
            {
                return m_CuiFiles;
            }
        }

        /// <summary>
        /// 除内置皮肤和当前皮肤外的文件
        /// </summary>
        public IEnumerable<KeyValuePair<ICUIFile, string>> PartCUIFiles
        {
            get
            {
                // With no main file set, every registered file is returned, enterprise file
                // included. Otherwise the query is deferred, so it reflects m_CuiFiles as it is
                // when enumerated, and every key must be a ZwCUIFile for the cast.
                if (null == m_strMainCuiFile)
                {
                    return m_CuiFiles;
                }
                var result = from r in m_CuiFiles
                             where !((ZwCUIFile)(r.Key)).IsEnterprise 
                             && m_strMainCuiFile != r.Key
                             select r;
                return result;
            }
        }
        public ICUIFile MainCuiFile 
        {
            get
            {
                return m_strMainCuiFile;
            }
            set
            {
                m_strMainCuiFile = value;
            }
        }
        public ICUIFile EnterpriseCuiFile
        {
            get
            {
                return m_strEnerpriseCuiFile;
            }
            set
            {
                m_strEnerpriseCuiFile = value;
            }
        }
        /// <summary>
        /// Each call wraps the main file's workspace records in new ZwCUIWorkSpace objects, so the
        /// result never holds the objects returned by an earlier call.
        /// </summary>
        public List<ICUIWorkSpace> GetWS()
        {
            List<ICUIWorkSpace> lstRes = new List<ICUIWorkSpace>();
            if (null == m_strMainCuiFile)
            {
                return lstRes;
            }
            foreach (ZwWorkSpaceInfo item in ((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceInfo)
            {
                ZwCUIWorkSpace pWS = new ZwCUIWorkSpace(item);
                lstRes.Add(pWS);
            }
            
            return lstRes;
        }
        public List<ICUIWorkSpace> GetWS(ICUIFile pFile)
        {
            List<ICUIWorkSpace> lstRes = new List<ICUIWorkSpace>();
            // An empty registry gives an empty list even when pFile itself is a loaded file, such
            // as one returned by CreateFile, which does not register it.
            if (null == pFile || m_CuiFiles.Count == 0)
            {
                return lstRes;
            }
            foreach (ZwWorkSpaceInfo item in ((ZwCUIFile)pFile).m_WorkSpaceInfo)
            {
                ZwCUIWorkSpace pWS = new ZwCUIWorkSpace(item);
                lstRes.Add(pWS);
            }
            return lstRes;
        }
        public List<ZwWorkSpaceConfig> GetWSConfig()
        {
            // Copies the main file's configurations into a new list, so adding or removing entries
            // in the result leaves the file's own list untouched.
            List<ZwWorkSpaceConfig> lstRes = new List<ZwWorkSpaceConfig>();
            if (null == m_strMainCuiFile)
            {
                return lstRes;
            }
            foreach (ZwWorkSpaceConfig item in ((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceConfig)
            {
                lstRes.Add(item);
            }
            return lstRes;
        }

        public List<ZwWorkSpaceConfig> GetWSConfig(ICUIFile pFile)
        {
            List<ZwWorkSpaceConfig> lstRes = new List<ZwWorkSpaceConfig>();
            if (null == pFile || m_CuiFiles.Count == 0)
            {
                return lstRes;
            }
            foreach (ZwWorkSpaceConfig item in ((ZwCUIFile)pFile).m_WorkSpaceConfig)
            {
                lstRes.Add(item);
            }
            return lstRes;
        }
        public bool AddCUIFile(string sFilePath)
        {
            // Null and empty paths are rejected; a whitespace-only path goes on to FindFile and
            // the existence check.
            if (string.Empty == sFilePath || null == sFilePath)
            {
                return false;
            }
            //在已加载的文件中查找
            ZwCUIFile pFile = FindFile(sFilePath) as ZwCUIFile;
            // A path that is already registered just becomes the main file again, without
            // reloading.
            if (pFile != null)
            {
                MainCuiFile = pFile;
                return true;
            }


            //检查文件存不存在
            if (!File.Exists(sFilePath))
            {
                return false;
            }
            pFile = new ZaldeLixCUIFile();
            // If Load fails, the file is not registered and the current main file stays as it was.
            if (pFile.Load(sFilePath) == true)
            {
                m_CuiFiles.Add(pFile, sFilePath);
            }
            else
            {
                return false;
            }
            MainCuiFile = pFile;
            return true;
        }
        public void SetCurrentWS(string sID)
        {
            // Only the empty string returns early. The ID is stored even when no matching
            // workspace is found.
            if (string.Empty == sID)
            {
                return;
            }
            m_sCurWSID = sID;
            // Only workspaces that already have a cached node, that is ones passed to GetTreeNode,
            // can be found here; the UID match ignores case.
            m_pCurWS = m_Nodes.Keys.FirstOrDefault(s => string.Compare(((ZwCUIWorkSpace)s).m_WSInfo.UID, sID, true) == 0);
            if (null != m_pCurWS)
            {
                m_pCurWS.SetCurrent();
                // Broadcasting QATCuiFileEdit makes every subscribed file, including each
                // ZaldeLixCUIFile, write its sections and repack its package.
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.QATCuiFileEdit, null, null);
            }
        }
        public ICUIWorkSpace GetCurrentWS()
        {
            // The choice runs in this order: a workspace already flagged current, then the one
            // named by the first configuration with bMyWorkspace set, then the last workspace
            // whose DefaultWorkspace reads true ignoring case, and last the first workspace. For
            // example, configs A (not mine) and B (mine) with workspaces X (default) and B give
            // pInfo B and pDef X, so B is made current.
            foreach (ZwCUIWorkSpace ws in GetWS())
            {
                if (ws.IsCurrent())
                {
                    return ws;
                }
            }
            if (null == m_strMainCuiFile)
            {
                return null;
            }
            ZwWorkSpaceInfo pInfo = null;
            ZwWorkSpaceInfo pDef = null;
            foreach (ZwWorkSpaceConfig config in ((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceConfig)
            {
                if (config.bMyWorkspace == true)
                {
                    try
                    {
                        ZwWorkSpaceInfo tmpInfo = ((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceInfo.Find(s => string.Compare(s.Name.sText, config.Name.sText, true) == 0);
                        if (null != tmpInfo)
                        {
                            pInfo = tmpInfo;
                        }
                        // The loop stops at the first configuration marked as mine, whether or not
                        // a workspace with that name exists, so later marked configurations are
                        // never tried.
                        break;
                    }
                    catch (System.Exception)
                    {
                        break;
                    }
                }
            }
            // There is no break, so when several workspaces are marked default the last one wins.
            foreach (ZwWorkSpaceInfo info in ((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceInfo)
            {
                if (string.Compare(info.DefaultWorkspace, "true", true) == 0)
                {
                    pDef = info;
                }
            }
            if (null != pInfo || null != pDef)
            {
                ZwWorkSpaceInfo tmpInfo = null == pInfo ? pDef : pInfo;
                ZwCUIWorkSpace pWs = new ZwCUIWorkSpace(tmpInfo);
                pWs.SetCurrent();
                m_pCurWS = pWs;
            }
            // This fallback runs only while m_pCurWS is still null, so a workspace stored by an
            // earlier call or by SetCurrentWS is returned instead of the first one.
            if (null == m_pCurWS && ((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceInfo.Count > 0)
            {
                ZwCUIWorkSpace pWs = new ZwCUIWorkSpace(((ZwCUIFile)m_strMainCuiFile).m_WorkSpaceInfo[0]);
                pWs.SetCurrent();
                m_pCurWS = pWs;
            }
            return m_pCurWS;
        }

        private INode GetTreeNodeFromWS(ICUIWorkSpace pWS)
        {
            if (null == pWS)
            {
                return null;
            }
            INode pNodeRes = null;
            foreach (ICUIWorkSpace pWSKey in m_Nodes.Keys)
            {
                // A cached node matches when its workspace UID equals pWS's, ignoring case, and
                // IsSameFile accepts its file as the main file. The main file must be a
                // ZaldeLixCUIFile for the cast, and must be set once a UID matches.
                if (string.Compare(((ZwCUIWorkSpace)pWSKey).m_WSInfo.UID, ((ZwCUIWorkSpace)pWS).m_WSInfo.UID, true) == 0)
                {
                    ZwCUIFile pFile = ((ZwMenuNode)m_Nodes[pWSKey]).CUIFile as ZwCUIFile;
                    if (((ZaldeLixCUIFile)m_strMainCuiFile).IsSameFile(pFile))
                    {
                        pNodeRes = m_Nodes[pWSKey];
                        break;
                    }
                }
                
            }
            return pNodeRes;            
        }

        public INode GetTreeNode(ICUIWorkSpace pWS)
        {
            if (null == pWS)
            {
                return null;
            }
            INode pNodeRes = GetTreeNodeFromWS(pWS);
            if (pNodeRes != null)
            {
                return pNodeRes;
            }
            ZwCUIWorkSpace pTmpWS = ((ZwCUIWorkSpace)pWS);
            // A new root node is built for the workspace's own file and cached, so a later wrapper
            // with the same UID gets this node back.
            ZwRootNode pRoorNode = new ZwRootNode(pTmpWS.m_pCuiFile);//根节点
            m_Nodes.Add(pWS, pRoorNode);
            return pRoorNode;
        }

        public INode GetWSTreeNode(ICUIWorkSpace pWS)
        {
            // Builds a fresh subtree on every call without caching: the workspace node gets a QAT
            // root and then a tab root, each titled from an interface resource string. The lookups
            // below also write display names back into the workspace's own reference objects.
            ZwCUIWorkSpace pCurWS = ((ZwCUIWorkSpace)pWS);
            ZwWSRootNodeInCustom pWSRootNode = new ZwWSRootNodeInCustom(pCurWS.m_pCuiFile);
            pWSRootNode.SetData(pCurWS);
            //快速访问工具条工具
            ZwQATRootNodeInCustom pQATRootNode = new ZwQATRootNodeInCustom(pCurWS.m_pCuiFile);
            pQATRootNode.SetData(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006", EnumResourceType.InterfaceResource).ToString());
            foreach (ZwWSQuickAccessToolbarReference qatRef in pCurWS.m_WSInfo.qat)
            {
                ZwQATNodeInCustom pQATNode = new ZwQATNodeInCustom(pWSRootNode.CUIFile);
                pQATNode.SetData(qatRef);
                //找显示名、替换名
                List<ZwQuickAccessToolbar> qats = ((ZwCUIFile)(pCurWS.m_pCuiFile)).m_QAT.qat;
                // Only references whose ToolbarId matches a toolbar UID in the file, ignoring
                // case, are added; unresolved ones are left out of the tree.
                ZwQuickAccessToolbar qat = qats.Find(s => string.Compare(s.UID, qatRef.ToolbarId, true) == 0);
                if (qat != null)
                {
                    qatRef.showname = qat.Name.sText;
                    pQATRootNode.Add(pQATNode);
                }
            }
            //tab
            ZwTabRootNodeInCustom pTabRootNode = new ZwTabRootNodeInCustom(pCurWS.m_pCuiFile);
            pTabRootNode.SetData(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016", EnumResourceType.InterfaceResource).ToString());
            foreach (ZwWSRibbonTabSourceReference tabref in pCurWS.m_WSInfo.ribbon.lstTab)
            {
                //中文名
                List<ZwRibbonTabSource> tabs = ((ZwCUIFile)(pCurWS.m_pCuiFile)).m_Tabs;
                ZwRibbonTabSource tab = tabs.Find(s => string.Compare(s.UID, tabref.TabId, true) == 0);
                // Tabs are added even when this lookup fails; in that case showName keeps whatever
                // value it already had.
                if (tab != null)
                {
                    tabref.showName = tab.ToString();
                }
                ZwTabNodeInCustom pTabNode = new ZwTabNodeInCustom(pCurWS.m_pCuiFile);
                pTabNode.SetData(tabref);

                //tab的子节点--Panel
                //替换的参照工作界面
                //生成panel才方便panelffw节点的跨tab拖动(不生成没法跨的)
                foreach (ZwWSRibbonPanelSourceReference panelRef in tabref.lstPanel)
                {
                    //找显示名、替换名
                    List<ZwRibbonPanelSource> panelss = ((ZwCUIFile)(pCurWS.m_pCuiFile)).m_Panels;
                    // Panels resolve the same way, and an unresolved panel is still added with its
                    // previous showName.
                    ZwRibbonPanelSource panelss1 = panelss.Find(s => string.Compare(s.UID, panelRef.PanelId, true) == 0);
                    if (panelss1 != null)
                    {
                        panelRef.showName = panelss1.ToString();
                    }
                    ZwTabGroupNodeInCustom pPanelNode = new ZwTabGroupNodeInCustom(pCurWS.m_pCuiFile);
                    pPanelNode.SetData(panelRef);
                    pTabNode.Add(pPanelNode);
                }
                pTabRootNode.Add(pTabNode);
            }
            pWSRootNode.Add(pQATRootNode);
            pWSRootNode.Add(pTabRootNode);
            return pWSRootNode;
        }

        public bool AddEnterpriseFile(string sFilePath)
        {
            if (string.Empty == sFilePath || null == sFilePath)
            {
                return false;
            }
            //在已加载的文件中查找
            ZwCUIFile pFile = FindFile(sFilePath) as ZwCUIFile;
            // For a path that is already registered, this returns true without marking that file
            // as enterprise or changing EnterpriseCuiFile.
            if (pFile != null)
            {
                return true;
            }
            //检查文件存不存在
            if (!File.Exists(sFilePath))
            {
                return false;
            }
            pFile = new ZaldeLixCUIFile();
            if (true == pFile.Load(sFilePath))
            {
                m_CuiFiles.Add(pFile, sFilePath);
                // The flag is set after registration; PartCUIFiles filters on it, so the
                // enterprise file is left out of that list.
                pFile.IsEnterprise = true;
                EnterpriseCuiFile = pFile;
            }
            return true;
        }

        public bool AddPartFile(string sFilePath)
        {
            if (string.Empty == sFilePath || null == sFilePath)
            {
                return false;
            }
            //在已加载的文件中查找
            ZwCUIFile pFile = FindFile(sFilePath) as ZwCUIFile;
            if (pFile != null)
            {
                return true;
            }
            //检查文件存不存在
            if (!File.Exists(sFilePath))
            {
                return false;
            }
            // Registers the file without making it the main or enterprise file, so PartCUIFiles
            // includes it while it is not the main file.
            pFile = new ZaldeLixCUIFile();
            if (true == pFile.Load(sFilePath))
            {
                m_CuiFiles.Add(pFile, sFilePath);
            }
            return true;
        }
        /// <summary>
        /// 辅助cuix文件
        /// </summary>
        public void RefreshFiles()
        {
        }
        /// <summary>
        /// 创建CUIFile
        /// </summary>
        /// <param name="sFilePath"></param>
        /// <returns></returns>
        public ICUIFile CreateFile(string sFilePath)
        {
            if (string.IsNullOrEmpty(sFilePath))
            {
                return null;
            }
            //检查文件存不存在
            if (!File.Exists(sFilePath))
            {
                return null;
            }
            // A registered path returns the existing instance. A new instance is loaded but not
            // added to m_CuiFiles, so FindFile will not see it and a second call loads another
            // instance. The file must exist on disk even when it is already registered.
            ICUIFile pFile = FindFile(sFilePath);
            if (null == pFile)
            {
                pFile = new ZaldeLixCUIFile();
                if (false == pFile.Load(sFilePath))
                {
                    pFile = null;
                }
            }
            return pFile;
        }
        /// <summary>
        /// 根据CUi文件路径查找Cui文件
        /// </summary>
        public ICUIFile FindFile(string sFilePath)
        {
            if(string.IsNullOrEmpty(sFilePath))
            {
                return null;
            }
            ICUIFile pFileRes = null;
            foreach (KeyValuePair<ICUIFile, string> item in m_CuiFiles)
            {
                // Both sides are trimmed and compared ignoring case, so " C:\A.CUIX" matches
                // C:\a.cuix; the first match in dictionary order wins.
                if (string.Compare(sFilePath.Trim(), item.Value.Trim(), true) == 0)
                {
                    pFileRes = item.Key;
                    break;
                }
            }
            return pFileRes;
        }

        /// <summary>
        /// 卸载文件
        /// </summary>
        /// <param name="pFile"></param>
        public void UnLoadFile(ICUIFile pFile)
        {
            // The main file is never removed, and the cast requires a registered pFile to be a
            // ZaldeLixCUIFile.
            if ((pFile != null) && (m_CuiFiles.Keys.Contains(pFile)) && (!((ZaldeLixCUIFile)pFile).Equals(m_strMainCuiFile)))
            {
                m_CuiFiles.Remove(pFile);
            }
        }
        /// <summary>
        /// 重新加载文件
        /// </summary>
        /// <param name="pFile"></param>
        public void ReLoadFile(ICUIFile pFile)
        {
            ((ZaldeLixCUIFile)pFile).Load(((ZaldeLixCUIFile)pFile).FullFileName);
        }
        /// <summary>
        /// 重新加载所有文件
        /// </summary>
        public void ReLoadAllFile()
        {
            // Reloading does not add or remove entries in m_CuiFiles, so this enumeration is not
            // disturbed. The node caches are cleared afterwards so the next GetTreeNode builds
            // roots on the reloaded data.
            foreach (KeyValuePair<ICUIFile, string> item in m_CuiFiles)
            {
                ReLoadFile(item.Key);
            }
            m_Nodes.Clear();
            m_WSNodes.Clear();
        }
        /// <summary>
        /// 图片导入到UI
        /// </summary>
        /// <param name="sNames">文件列表</param>
        public void ImageImport(string[] sNames)
        {
            if (null == m_strMainCuiFile || null == sNames)
            {
                return;
            }
            // Images go into a folder under the system temp directory, named after the main file's
            // MenuFileName.
            string cuiTempPath = System.IO.Path.GetTempPath() + ((ZwCUIFile)m_strMainCuiFile).MenuFileName;
            foreach (string sName in sNames)
            {
                // Names that do not exist are skipped without any message.
                if (System.IO.File.Exists(sName))
                {
                    string sImagePath = cuiTempPath + @"\" + System.IO.Path.GetFileName(sName);
                    if (!File.Exists(sImagePath))
                    {
                        File.Copy(sName, sImagePath);
                    }
                    else
                    {
                        // The first image already present in the folder ends the import: later
                        // names are not copied and ResourceInit is not sent. For example, with
                        // a.png new and b.png already present, only a.png is copied.
                        return;
                    }
                }
            }
            // ResourceInit is broadcast only after every name was handled without meeting an
            // existing copy.
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.ResourceInit, null, null);
        }
    }
}
