/*
 * Declares a parameterless void delegate marshalled with the cdecl calling convention for native
 * function-pointer calls.
 */
namespace EvnoTec.ZaldeLix.Runtime
{
    [System.Runtime.InteropServices.UnmanagedFunctionPointer(System.Runtime.InteropServices.CallingConvention.Cdecl)]
    public delegate void CommandInvokeHandler();
}
