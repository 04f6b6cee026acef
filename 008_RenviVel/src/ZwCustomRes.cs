/*
 * Loads OEM strings, icons and images from a resource DLL through one static CDllResource that
 * every instance shares. A setPath overload must run before the Get methods, so that the DLL is
 * registered with that shared loader. The parameterless setPath takes a file name from the native
 * wrapper, or else builds one from the executable's folder and a culture subfolder. The chosen
 * path is kept in a static field that getPath returns, and GetOEMString trims the returned text at
 * its first null character.
 */
using System;
using System.Drawing;
using System.Diagnostics;
using System.IO;
using System.Threading;


namespace RenviVel
{
    class ZwCustomRes
    {
        // 存储资源Dll的文件路径
        public static  ZwDialogHelpTools.CDllResource rs = new ZwDialogHelpTools.CDllResource();

        public CppInteropWrapper.CMCppWrapper wrapperObj = new CppInteropWrapper.CMCppWrapper();

        /// <summary>
        /// Shared by all instances; it stays empty until one of the setPath overloads runs.
        /// </summary>
        private static string Path = "";

        public ZwCustomRes()
        {
        }
       
        /// <summary>
        /// Numeric IDs of OEM string resources in the DLL; the Get methods take the ID as a string,
        /// not as this enum.
        /// </summary>
        public enum ZwOemRes
        {
            IDS_ZALDELIX_OEM_TRIAL_TITLE = 4001,                           //OEM试用版标题
            IDS_ZALDELIX_OEM_TRIAL_DIALOG_TIP = 4002,                      //OEM试用版提示栏文字
            IDS_ZALDELIX_OEM_ABOUT_TITLE = 4020,                           //OEM显示“关于”对话框的标题文字
            IDS_ZALDELIX_OEM_ABOUT_DIALOG_PRODUCT_TIP = 4021,              //OEM显示“关于”对话框的产品说明文字
            IDS_ZALDELIX_OEM_ABOUT_DIALOG_AUTHSTATEMENT = 4022,            //OEM显示“关于”对话框的授权声明
            IDS_ZALDELIX_OEM_ABOUT_DIALOG_THIRDPARTYSTATEMENT = 4023,      //OEM显示“关于”对话框的第三方声明
            IDS_ZALDELIX_OEM_ABOUT_DIALOG_VERNUM = 4024,                   //OEM显示“关于”对话框的版本号文字
        }
        /**************************************************************
         * 获取OEM字符串资源
         * strID: OEM字符串资源ID
         **************************************************************/
        public string GetOEMString(string strID)
        {
            string ret="";
        
           // String resources need no size, so an empty Size is passed and the result is converted
           // to text.
           ret= rs.GetResource(strID, ZwDialogHelpTools.EnumResourceType.RT_String, new System.Drawing.Size(0, 0)).ToString();


            // Cuts the text at the first '\0', so "Title\0\0" becomes "Title"; IndexOf returns -1
            // when there is no terminator, and then the text is kept whole.
            int target = ret.IndexOf('\0');
            if (target >= 0)
            {
                ret = ret.Substring(0, target);
            }

            return ret;
        }

        /**************************************************************
         * 获取OEM的图标资源
         * strID: OEM资源ID
         **************************************************************/
        public  object GetOEMIcon(string strID, Size size)
        {
            object ret = rs.GetResource(strID, ZwDialogHelpTools.EnumResourceType.RT_Icon, size);
            return ret;
        }

        /**************************************************************
         * 获取OEM的Bitmap图片资源
         * strID: OEM资源ID
         **************************************************************/
        public  object GetOEMImage(string strID)
        {
            object ret = rs.GetResource(strID, ZwDialogHelpTools.EnumResourceType.RT_Image, new System.Drawing.Size(0, 0));

            return ret;
        }

        /**************************************************************
         * 设置OEM资源文件的路径
         *   1. 优先使用程序设定的资源文件；
         *   2. 若未设定，则在程序目录下与界面语言对应的子目录中
         *      查找ZwCustomRes.dll。
         **************************************************************/
        public  void setPath()
        {
           string szDefaultRes;
           szDefaultRes = wrapperObj.getCustomResFileName();
           // An empty or null name from the wrapper falls through to the default location beside
           // the executable.
           if (String.IsNullOrEmpty(szDefaultRes))
           {
               szDefaultRes = Process.GetCurrentProcess().MainModule.FileName;

               szDefaultRes = System.IO.Path.GetDirectoryName(szDefaultRes);

               // The resource culture set on RenviVelRes wins over the thread's culture, giving a
               // path such as <exe folder>\zh-CN\ZwCustomRes.dll.
               if (RenviVel.Properties.RenviVelRes.Culture != null)
               {
                   szDefaultRes = szDefaultRes + "\\" + RenviVel.Properties.RenviVelRes.Culture.Name.ToString() + "\\ZwCustomRes.dll";
               }
               else
               {
                   szDefaultRes = szDefaultRes + "\\" + Thread.CurrentThread.CurrentCulture.Name.ToString() + "\\ZwCustomRes.dll";
               }
           }

           // The path is stored before registration, so getPath reports it even if loading the
           // file fails.
           ZwCustomRes.Path = szDefaultRes;

            rs.AddResourceFile(ZwCustomRes.Path);

        }

        /// <summary>
        /// Skips the wrapper and culture lookup and registers the given path exactly as passed.
        /// </summary>
        public void setPath(string strPath)
        {
            ZwCustomRes.Path = strPath;

            rs.AddResourceFile(ZwCustomRes.Path);
        }

        public string getPath()
        {
            return ZwCustomRes.Path;
        }
    }
}
