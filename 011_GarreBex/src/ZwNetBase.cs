/*
 * Static helpers that the add-in uses to work with the host: running a command macro, choosing a
 * color, setting a system variable, showing a modal form, and checking the OS and how the host was
 * started. The two fields hold reference-edit state that any caller can read or change.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.EditorInput;
using ZwRibbonControlsLibrary;

namespace GarreBex
{
    /// <summary>
    /// 与宿主交互的公共方法: 执行命令宏、颜色对话框、系统变量、模态对话框、系统信息
    /// </summary>
    public static class ZwNetBase
    {
        /// <summary>
        /// 参照编辑的外部参照文件名及其选择集
        /// </summary>
        public static string m_XrefFilename = string.Empty;
        /// <summary>
        /// Shared by all callers; nothing here clears it.
        /// </summary>
        public static SelectionSet m_XrefSel = null;

        /// <summary>
        /// 操作系统是否为Windows 8或更高版本
        /// </summary>
        public static bool IsWindows8
        {
            get
            {
                // 6.2 is the Windows NT version number of Windows 8, so later versions also pass.
                return Environment.OSVersion.Platform == PlatformID.Win32NT && Environment.OSVersion.Version >= new Version(6, 2);
            }
        }

        /// <summary>
        /// 宿主是否由OLE自动化启动
        /// </summary>
        public static bool IsStartedByOLE()
        {
            // Skip(1) leaves out the program path. Leading slashes and hyphens are trimmed, so
            // "/Embedding", "-automation" and "Embedding" all match, case-insensitively.
            return Environment.GetCommandLineArgs().Skip(1).Any(s => string.Compare(s.TrimStart('/', '-'), "Embedding", true) == 0
                || string.Compare(s.TrimStart('/', '-'), "Automation", true) == 0);
        }

        /// <summary>
        /// 在命令行执行命令宏
        /// </summary>
        public static void ExecuteCommand(string sMacro)
        {
            // The whole macro text goes to one command object and runs at once.
            ZwCommand cmd = new ZwCommand();
            cmd.SetCommandText(sMacro);
            cmd.Execute();
        }

        /// <summary>
        /// 打开颜色对话框, 取消时返回null
        /// </summary>
        public static Color GetColorFromColorDialog(Color initColor, bool bByLayerByBlock)
        {
            using (ColorDialog dlg = new ColorDialog())
            {
                dlg.FullOpen = true;
                // With no initial color the dialog opens on its own default.
                if (initColor != null)
                {
                    dlg.Color = initColor.ColorValue;
                }
                if (dlg.ShowDialog() != DialogResult.OK)
                {
                    return null;
                }
                // Only red, green and blue are carried over into a new color.
                return Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B);
            }
        }

        public static void SetSysVarValue(string sName, object value)
        {
            EvnoTec.ZaldeLix.ApplicationServices.Application.SetSystemVariable(sName, value);
        }

        /// <summary>
        /// 显示模态对话框
        /// </summary>
        public static DialogResult ShowModalDialog(Form form)
        {
            // Blocks until the form closes and passes on its result.
            return form.ShowDialog();
        }
    }
}
