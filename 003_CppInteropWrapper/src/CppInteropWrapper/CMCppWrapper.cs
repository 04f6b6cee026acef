/*
 * Wraps a native object for managed callers: the constructor keeps the pointer returned by
 * CreateUnmanagedObject, and the public methods pass work to the matching Call helpers. Strings
 * are copied into unmanaged UTF-16 buffers for each call. GetCurrentAuthType flags a change in the
 * authorization value by setting its sign bit.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using System.Runtime.InteropServices;

namespace CppInteropWrapper
{
    public unsafe partial class CMCppWrapper : IDisposable
    {
        private CUnmanagedClass* m_pUnmanagedObj; // Native object pointer

        /// <summary>
        /// Last authorization value seen; starting at -1 means the first read differs unless the
        /// native side returns -1.
        /// </summary>
        int m_AuthType = -1;

        public CMCppWrapper()
        {
            m_pUnmanagedObj = CreateUnmanagedObject();
        }
        public int getFirstOpenedDocPositioin()
        {
            return CallgetFirstOpenedDocPositioin();
        }
        public bool openSpecificFile(String szFileName)
        {
            bool bReturn;
            IntPtr ptrFileName;
            // The buffer is freed as soon as the native call returns, so it is valid only during
            // that call.
            ptrFileName = Marshal.StringToHGlobalUni(szFileName);
            bReturn = CallopenSpecificFile((char*)ptrFileName.ToPointer());
            Marshal.FreeHGlobal(ptrFileName);
            return bReturn;
        }
        public void enqueDropOpenFile(String szFileName)
        {
            IntPtr ptrFileName;
            ptrFileName = Marshal.StringToHGlobalUni(szFileName);
            // The finally block frees the buffer even if the native call throws.
            try
            {
                CallenqueDropOpenFile((char*)ptrFileName.ToPointer());
            }
            finally
            {
                Marshal.FreeHGlobal(ptrFileName);
            }
        }
        public void openDropFiles()
        {
            CallopenDropFiles();
        }
        
        public void ZwDataExchange(int nId,double iVal)
        {
        }
        public void ZwDataExchange(int nId,String iVal)
        {
        }
        public void ZwDataExchange(int nId,int iVal)
        {
        }
        public void ZwSysGetParameter(String sName,ref double iVal)
        {
        }
        public void ZwSysGetParameter(String sName,ref String iVal)
        {
        }
        public int GetCurrentAuthType()
        {
            int iRet = zwGetProductAuthorization();
            // Example: cached -1, native returns 2, so the cache becomes 2 and the result is 2 |
            // int.MinValue = -2147483646; the next call returns plain 2.
            if (m_AuthType != iRet)
            {
                m_AuthType = iRet;
                iRet = iRet | (int.MinValue);
            }
            return iRet;
        }

        // This code added to correctly implement the disposable pattern.
        protected virtual void Dispose(bool fDisposing)
        {
            if (fDisposing)
            {

                releaseThisObj();
                // Free unmanaged objects
            }
        }
        
        public void Dispose()
        {
            Dispose(true);
            // Cleanup has already run, so the finalizer is skipped.
            GC.SuppressFinalize(this);
        }
    }
}
