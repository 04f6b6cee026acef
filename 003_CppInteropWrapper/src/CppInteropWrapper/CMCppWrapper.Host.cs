/*
 * Connects the wrapper's native side to the host application. A single unmanaged block is
 * allocated on the first CreateUnmanagedObject call and freed by releaseThisObj, and it is
 * non-null for exactly as long as the three document-collection handlers stay subscribed. Those
 * handlers forward activation, pending close and close to the ribbon message bus as
 * AC_DOC_ACTIVATED, AC_DOC_DESTROYED and AC_DOC_CHANGED. The other static methods take raw char
 * pointers, copy them into managed strings and call the document manager. The public instance
 * methods pass straight through to Application properties and commands.
 */
using System;
using System.Runtime.InteropServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.Runtime;
using ZwRibbonBase;

namespace CppInteropWrapper
{
    // The wrapper's own native object: one, shared by every wrapper, until one of them is disposed. While it lives,
    // the host's document events reach the ribbon's message bus: a drawing made active, one about to close (the
    // combos let go of it) and, once it is closed, the change of drawings (the combos read the active one again).
    internal struct CUnmanagedClass
    {
    }

    public unsafe partial class CMCppWrapper
    {
        /// <summary>
        /// Shared by every wrapper instance. CreateUnmanagedObject and releaseThisObj both test it,
        /// so subscribing and unsubscribing each happen once per allocation.
        /// </summary>
        private static CUnmanagedClass* s_pUnmanagedObj;
        /// <summary>
        /// Removing a handler needs a delegate equal to the one that was added. Keeping the three
        /// handlers in static readonly fields makes -= undo exactly the += done earlier.
        /// </summary>
        private static readonly DocumentCollectionEventHandler s_docActivated = (sender, e) => SendRibbonMessage(MsgType.AC_DOC_ACTIVATED);
        private static readonly DocumentCollectionEventHandler s_docToBeDestroyed = (sender, e) => SendRibbonMessage(MsgType.AC_DOC_DESTROYED);
        private static readonly DocumentCollectionEventHandler s_docDestroyed = (sender, e) => SendRibbonMessage(MsgType.AC_DOC_CHANGED);

        /// <summary>
        /// Idempotent: a second call returns the same pointer and adds no handlers. The struct is
        /// empty, so sizeof gives 1 byte, and the block is never read through here; only its
        /// non-null address is used.
        /// </summary>
        private static CUnmanagedClass* CreateUnmanagedObject()
        {
            if (s_pUnmanagedObj == null)
            {
                s_pUnmanagedObj = (CUnmanagedClass*)Marshal.AllocHGlobal(sizeof(CUnmanagedClass)).ToPointer();
                Application.DocumentManager.DocumentActivated += s_docActivated;
                Application.DocumentManager.DocumentToBeDestroyed += s_docToBeDestroyed;
                Application.DocumentManager.DocumentDestroyed += s_docDestroyed;
            }
            return s_pUnmanagedObj;
        }
        /// <summary>
        /// Frees the block and detaches the handlers. When nothing is allocated it does nothing, so
        /// a repeated release changes nothing.
        /// </summary>
        private static void releaseThisObj()
        {
            if (s_pUnmanagedObj != null)
            {
                Marshal.FreeHGlobal((IntPtr)s_pUnmanagedObj);
                s_pUnmanagedObj = null;
                Application.DocumentManager.DocumentActivated -= s_docActivated;
                Application.DocumentManager.DocumentToBeDestroyed -= s_docToBeDestroyed;
                Application.DocumentManager.DocumentDestroyed -= s_docDestroyed;
            }
        }
        /// <summary>
        /// Every argument except the message type is null, so receivers learn only which kind of
        /// document event happened.
        /// </summary>
        private static void SendRibbonMessage(MsgType eType)
        {
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, eType, null, null);
        }
        private static int CallgetFirstOpenedDocPositioin()
        {
            return Application.DocumentManager.FirstOpenedDocumentPosition;
        }
        /// <summary>
        /// new String(char*) copies characters up to the first null character.
        /// </summary>
        private static bool CallopenSpecificFile(char* szFileName)
        {
            return Application.DocumentManager.TryOpen(new String(szFileName));
        }
        /// <summary>
        /// Only queues the file; nothing opens until CallopenDropFiles runs, so every dropped file
        /// is enqueued first.
        /// </summary>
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
        /// <summary>
        /// Short form of the overload below, with both message parameters set to 0.
        /// </summary>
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
