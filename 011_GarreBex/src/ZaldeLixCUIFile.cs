/*
 * Unzips a CUI package into its own folder under the system temp directory and picks one of two
 * names for each section file. It then loads the workspace, menu group, quick access toolbar and
 * ribbon sections through the base class loaders. That folder is also the working copy for
 * writing: Save and the QATCuiFileEdit message both write the four edited sections back into it
 * and zip the folder again. The constructor subscribes to the message center and UnInit
 * unsubscribes, so each instance needs both calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Media.Imaging;
using System.Windows.Interop;
using System.Windows;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZaldeLixCUIFile : ZwCUIFile
    {
        System.Collections.Generic.List<string> tmpLst = new List<string>();
        private string m_sUnZipPath = string.Empty;//临时文件用来id2index的
        public ZaldeLixCUIFile()
        {
            // Subscribing here means every live instance receives QATCuiFileEdit broadcasts, such
            // as the one ZwCUIMainTree.SetCurrentWS sends, and rewrites its own package in
            // response.
            m_MsgCenter.SubscribeMsg(this, MsgType.QATCuiFileEdit);
            
        }
        public override void UnInit()
        {
            base.UnInit();
            // This drops the instance from the message center; until UnInit runs, the subscription
            // made in the constructor stays in place.
            m_MsgCenter.UnSubscribeMsg(this, MsgType.QATCuiFileEdit);
        }
        public override bool Load(string sFileName)
        {
            // The base Load runs before the existence check, so it is called even for a path that
            // does not exist.
            base.Load(sFileName);
            //检查文件存不存在
            if (!File.Exists(sFileName))
            {
                return false;
            }
            // Only the file name picks the extraction folder, so packages with the same name in
            // different directories share one folder; for example both a\menu.cuix and b\menu.cuix
            // extract to the temp folder named menu.
            string strCuiFilename = Path.GetFileName(sFileName);
            m_sPath = GetTempPath(strCuiFilename);

            // An exception during extraction gives the same false result as a failed extraction,
            // so callers only ever see the boolean.
            try
            {
                //解压
                if (!UnCompress(sFileName, m_sPath))
                {
                    return false;
                }
            }
            catch (System.Exception)
            {
                return false;
            }

            // The section file paths are set from what was actually extracted before any section
            // loader runs.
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
        /// 判断是否是nCad或者zwCad皮肤
        /// </summary>
        private void IsAutoCadCui()
        {
            if (string.IsNullOrEmpty(m_MenuGroup.Name) || string.Compare(m_MenuGroup.Name, "zaldelix", true) != 0)
            {
                AutoCad2ZaldeLix();
            }
        }
        /// <summary>
        /// autocad的cui文件转zwcad
        /// </summary>
        private void AutoCad2ZaldeLix()
        {
            string sCmd;
            foreach (ZwMacroGroup group in m_MenuGroup.MacroGroup)
            {
                foreach (ZwMenuMacro macro in group.Macros)
                {
                    if (string.IsNullOrEmpty(macro.Macro.Command))
                    {
                        continue;
                    }
                    sCmd = macro.Macro.Command.Trim();

                    if (ZwWpfHelp.G_ZaldeLixCommandMap.Keys.Contains(sCmd))
                    {
                        macro.Macro.sSmallImage = ZwWpfHelp.G_ZaldeLixCommandMap[sCmd];
                        macro.Macro.sLargeImage = ZwWpfHelp.G_ZaldeLixCommandMap[sCmd];
                    }
                    else
                    {
                        macro.Macro.sSmallImage = "ZWRC_HELP";
                        macro.Macro.sLargeImage = "ZWRC_HELP";
                    }
                }
            }
        }

        /// <summary>
        /// Resolves all seven section paths the same way, preferring the unprefixed name when it
        /// was extracted and otherwise using the Zw-prefixed name. Always returns true.
        /// </summary>
        private bool SetConfigFile()
        {
            m_strWSRootFile = SetConfigFile("ZwWorkspaceRoot.cui", "WorkspaceRoot.cui");
            m_strMenuGroupFile = SetConfigFile("ZwMenuGroup.cui", "MenuGroup.cui");
            m_strQATFile = SetConfigFile("ZwQuickAccessToolbarRoot.cui", "QuickAccessToolbarRoot.cui");
            m_strRibbonRootFile = SetConfigFile("ZwRibbonRoot.cui", "RibbonRoot.cui");
            m_strAcceleratorFile = SetConfigFile("ZwAcceleratorRoot.cui", "AcceleratorRoot.cui");
            m_strPopMenuFile = SetConfigFile("ZwPopMenuRoot.cui", "PopMenuRoot.cui");
            m_strToolBarFile = SetConfigFile("ZwToolbarRoot.cui", "ToolbarRoot.cui");
            return true;
        }

        /// <summary>
        /// 解压缓存中存在sStr2文件时使用它
        /// 否则使用sStr1文件
        /// </summary>
        private string SetConfigFile(string sStr1, string sStr2)
        {
            // With WorkspaceRoot.cui present in m_sPath the result is m_sPath\WorkspaceRoot.cui;
            // when it is absent the result is m_sPath\ZwWorkspaceRoot.cui, returned without
            // checking that this second file exists.
            string sConfigFile = m_sPath + "\\" + sStr2;
            if (File.Exists(sConfigFile))
            {
                return sConfigFile;
            }
            sConfigFile = m_sPath + "\\" + sStr1;
            return sConfigFile;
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
                int pos = m_strFileName.LastIndexOf("\\");
                strPath = m_strFileName.Substring(0, pos);
                strPath += "\\CuiCache";
            }
            return strPath;
        }
        /// <summary>
        /// 获取用户相应文件的缓存路径
        /// </summary>
        /// <returns></returns>
        private string GetTempPath(string sCuiName)
        {
            //取系统临时目录下
            string sCuiTempPath = Path.GetFileNameWithoutExtension(Path.GetTempPath() + sCuiName);
            // Path.GetFileNameWithoutExtension strips both the temp prefix and the extension,
            // leaving only the stem, and Path.GetTempPath ends with a separator; so for
            // custom.cuix the result is the temp directory followed by custom.
            string strPath = Path.GetTempPath() + sCuiTempPath;

            return strPath;
        }
        /// <summary>
        /// 打包
        /// </summary>
        /// <param name="sTartgetPath"></param>
        /// <param name="sTargetFile"></param>
        /// <returns></returns>
        public bool Compress(string sTartgetPath, string sTargetFile)
        {
            // Packs the whole folder sTartgetPath into the file sTargetFile through ZwZip and
            // returns ZwZip's result unchanged.
            GarreBex.ZwZip zip = new ZwZip();
            bool bRes = zip.Compress(sTartgetPath, sTargetFile);
            return bRes;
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
                ZwZip cZip = new ZwZip();
                // Top-level files left from an earlier extraction are deleted first, while
                // subfolders stay. A missing folder only makes ClearFiles return false, which is
                // ignored here, so extraction still goes ahead.
                ClearFiles(sTartgetPath);
                bool bRes = cZip.UnCompress(sSource, sTartgetPath);
                return bRes;
            }
            catch (System.Exception)
            {
                return false;
            }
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
                        // Writes the same four sections as Save and repacks into the file it was
                        // loaded from, so any broadcast of this message rewrites the package on
                        // disk. Unlike Save, the Compress result is discarded and m_bIsTempFile is
                        // left as it was.
                        WriteWorkSpaceRoot();
                        WriteMenuGroup();
                        //创建TAB
                        WriteRibbonRoot();
                        //保存QAT的系统和替换修改
                        WriteQAT();
                        Compress(m_sPath, m_strFileName);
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
            // An empty or null name saves over the loaded package. Any other name writes a copy
            // there, while m_strFileName and m_sPath keep pointing at the original.
            if (string.IsNullOrEmpty(sFileName))
            {
                bRes = Compress(m_sPath, m_strFileName);
            }
            else
            {
                bRes = Compress(m_sPath, sFileName);
            }
            // The flag is cleared even when Compress returns false.
            m_bIsTempFile = false;
            return bRes;
        }

        /// <summary>
        /// 获取Image对象
        /// </summary>
        /// <param name="sName">图片名</param>
        /// <returns></returns>
        public BitmapImage GetImage(string sName)
        {
            return null;
        }

        /// <summary>
        /// Deletes only the files directly inside sPath, as returned by Directory.GetFiles, and
        /// leaves subfolders alone. Returns false when the folder is missing or a delete throws; in
        /// that case the files deleted before the failure stay deleted.
        /// </summary>
        private bool ClearFiles(string sPath)
        {
            bool bRes = false;
            if (!Directory.Exists(sPath))
            {
                return bRes;
            }
            try
            {
                foreach (string file in Directory.GetFiles(sPath))
                {
                    File.Delete(file);
                }
                bRes = true;
            }
            catch (System.Exception)
            {
                return false;
            }
            return bRes;
        }
    }
}
