using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Runtime;

namespace CppInteropWrapper
{
    // The wrapper's own native object: one, shared by every wrapper, until one of them is disposed.
    internal struct CUnmanagedClass
    {
    }

    public unsafe partial class CMCppWrapper
    {
        private static CUnmanagedClass* s_pUnmanagedObj;

        private static CUnmanagedClass* CreateUnmanagedObject()
        {
            if (s_pUnmanagedObj == null)
            {
                s_pUnmanagedObj = (CUnmanagedClass*)Marshal.AllocHGlobal(sizeof(CUnmanagedClass)).ToPointer();
            }
            return s_pUnmanagedObj;
        }
        private static void releaseThisObj()
        {
            if (s_pUnmanagedObj != null)
            {
                Marshal.FreeHGlobal((IntPtr)s_pUnmanagedObj);
                s_pUnmanagedObj = null;
            }
        }
        private static int CallgetFirstOpenedDocPositioin()
        {
            return Application.DocumentManager.FirstOpenedDocumentPosition;
        }
        private static bool CallopenSpecificFile(char* szFileName)
        {
            return Application.DocumentManager.TryOpen(new String(szFileName));
        }
        private static void CallenqueDropOpenFile(char* szFileName)
        {
            Application.DocumentManager.EnqueueDroppedFile(new String(szFileName));
        }
        private static void CallopenDropFiles()
        {
            Application.DocumentManager.OpenDroppedFiles();
        }
        private static int zwGetProductAuthorization()
        {
            return LicenceServer.GetProductAuthorization();
        }

        public String getCustomResFileName()
        {
            return Application.CustomResourceFile;
        }
        public String ReturnProductNameString()
        {
            return Application.ProductName;
        }
        public String ReturnLocalIdString()
        {
            return Application.LanguageName;
        }
        public String getCurrentVersion()
        {
            return Application.LanguageName;
        }
        public String GetRoamableSupportFolder()
        {
            return Application.RoamableSupportFolder;
        }
        public void ExecuteCommand(String szCommand, int nId)
        {
            Application.ExecuteCommand(szCommand, nId, 0, 0);
        }
        public void ExecuteCommand(String szCommand, int nId, int wParam, int lParam)
        {
            Application.ExecuteCommand(szCommand, nId, wParam, lParam);
        }
        public void SetRibbonMinimize(int nFlag)
        {
            Application.RibbonMinimize = nFlag;
        }
        public void SetFocusToZcadView()
        {
            EvnoTec.ZaldeLix.Internal.Utils.SetFocusToDwgView();
        }
        public void ReturnFocusToMainframe()
        {
            Application.ViewHasFocus = false;
        }
        public bool isRibbonApp()
        {
            return Utilities.IsRibbonApp();
        }
        public String workSpaceSwitchTo()
        {
            return Application.WorkspaceSwitchTo();
        }
    }
}
