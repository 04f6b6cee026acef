/*
 * Reads a CUI package that is unzipped into a CuiCache folder beside the package file, using fixed
 * unprefixed section file names. It then loads the workspace, menu group, quick access toolbar and
 * ribbon sections through the base class. Save and the QATCuiFileEdit message write the edited
 * sections back into that folder, and Save then repacks it. The constructor subscribes to the
 * message center and UnInit unsubscribes, so each instance needs both calls.
 */
using System;
using System.Collections.Generic;
using ZwRibbonBase;

namespace GarreBex
{
    public partial class ZwAutoCADCUIFile : ZwCUIFile
    {
        System.Collections.Generic.List<string> tmpLst = new List<string>();
        private string m_sUnZipPath = string.Empty;
        /// <summary>
        /// 构造函数
        /// </summary>
        public ZwAutoCADCUIFile()
        {
            //预定义QAT保存消息同步
            m_MsgCenter.SubscribeMsg(this, MsgType.QATCuiFileEdit);
        }
        /// <summary>
        /// 反初始化
        /// </summary>
        public override void UnInit()
        {
            base.UnInit();
            m_MsgCenter.UnSubscribeMsg(this, MsgType.QATCuiFileEdit);
        }
        /// <summary>
        /// 加载文件
        /// </summary>
        /// <param name="sFileName"></param>
        /// <returns></returns>
        public override bool Load(string sFileName)
        {
            // GetTempPath derives the cache folder from m_strFileName, which must already hold the
            // package path at this point. The empty arguments passed to UnCompress are not used.
            base.Load(sFileName);
            //获取缓存路径
            m_sPath = GetTempPath();
            //解压
            if (!UnCompress("", ""))
            {
                return false;
            }
            //设置config文件
            SetConfigFile();
            //加载WorkSpaceRoot节点
            WorkSpaceRoot();
            //加载MenuGroup节点
            MenuGroup();
            //加载quickAccessToolbar节点
            QAT();
            //加载tab节点
            RibbonRoot();
            return true;
        }
        /// <summary>
        /// 设置文件名称
        /// </summary>
        /// <returns></returns>
        private bool SetConfigFile()
        {
            // Unlike the fallback choice in ZaldeLixCUIFile, these names are fixed and none of
            // them is checked for existence here.
            m_strMenuGroupFile = m_sPath + "\\MenuGroup.cui";
            m_strWSRootFile = m_sPath + "\\WorkspaceRoot.cui";
            m_strQATFile = m_sPath + "\\QuickAccessToolbarRoot.cui";
            m_strRibbonRootFile = m_sPath + "\\RibbonRoot.cui";
            m_strAcceleratorFile = m_sPath + "\\AcceleratorRoot.cui";
            m_strPopMenuFile = m_sPath + "\\PopMenuRoot.cui";
            m_strToolBarFile = m_sPath + "\\ToolbarRoot.cui";
            return true;
        }
        /// <summary>
        /// 获取缓存路径
        /// </summary>
        /// <returns></returns>
        private string GetTempPath()
        {
            string strPath = string.Empty;
            if (!string.IsNullOrEmpty(m_strFileName))
            {
                // For C:\cad\menu.cuix, pos is the last backslash and the result is
                // C:\cad\CuiCache. A name with no backslash gives pos -1 and Substring throws; an
                // empty m_strFileName yields an empty path.
                int pos = m_strFileName.LastIndexOf("\\");
                strPath = m_strFileName.Substring(0, pos);
                strPath += "\\CuiCache";
            }
            return strPath;
        }
        /// <summary>
        /// 解包
        /// </summary>
        /// <param name="sSource"></param>
        /// <param name="sTartgetPath"></param>
        /// <returns></returns>
        public bool UnCompress(string sSource, string sTartgetPath)
        {
            try
            {
                // Both parameters are ignored: the source is always m_strFileName and the target
                // is always the CuiCache folder. Existing files in the folder are not deleted
                // first, and any exception becomes false.
                string sZipPath = GetTempPath();
                ZwZip cZip = new ZwZip();
                if (!cZip.UnCompress(m_strFileName, sZipPath))
                {
                    return false;
                }
            }
            catch (System.Exception)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// 消息响应
        /// </summary>
        /// <param name="nId"></param>
        /// <param name="wParam"></param>
        /// <param name="lParam"></param>
        public override void OnMessage(MsgType nId, object wParam, object lParam)
        {
            base.OnMessage(nId, wParam, lParam);
            switch (nId)
            {
                case MsgType.QATCuiFileEdit:
                    {
                        // Writes the four edited sections into the cache folder whenever the
                        // message arrives, for example after ZwCUIMainTree.SetCurrentWS changes
                        // the current workspace.
                        WriteWorkSpaceRoot();
                        WriteMenuGroup();
                        //创建TAB
                        WriteRibbonRoot();
                        //保存QAT的系统和替换修改
                        WriteQAT();
                        Compress("", "");
                    }
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// 保存
        /// </summary>
        /// <param name="sFileName"></param>
        /// <returns></returns>
        public override bool Save(string sFileName)
        {
            bool bRes = true;
            //保存消息响应的最新数据到CUI文件
            WriteWorkSpaceRoot();
            WriteMenuGroup();
            //创建TAB
            WriteRibbonRoot();
            //保存QAT的系统和替换修改
            WriteQAT();
            // An empty or null name repacks over the loaded package. Otherwise the cache is packed
            // to the new name and m_strFileName is unchanged; m_bIsTempFile is cleared whatever
            // Compress returns.
            if (string.IsNullOrEmpty(sFileName))
            {
                bRes = Compress(m_sPath, m_strFileName);
            }
            else
            {
                bRes = Compress(m_sPath, sFileName);
            }
            m_bIsTempFile = false;
            return bRes;
        }
    }
}
