/*
 * Provides static helpers that let managed code work on native C++ objects held in raw memory:
 * BSTR and VARIANT copies, handle and registry-key ownership transfers, combo execution contexts,
 * and a vector of 16-byte color combo elements. Most helpers reach fields by pointer casts at
 * fixed byte offsets, so those offsets must match the native layouts exactly. Native structs reach
 * managed context objects through a GCHandle value stored in a pointer-sized slot: an Alloc method
 * creates the handle, a Set method swaps its target, Copy makes a second independent handle, and
 * Free releases it, so each Alloc or Copy needs exactly one Free. Failed COM calls are routed
 * through ThrowIfFailed, which turns an HRESULT into an MFC exception.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Security;

internal unsafe partial class Module1
{
    /// <summary>
    /// E_OUTOFMEMORY; ThrowIfFailed compares against it to choose the memory exception over the OLE
    /// one, and AssignBstr passes it when a BSTR copy fails.
    /// </summary>
    private const int OutOfMemoryHResult = unchecked((int)0x8007000E);
    /// <summary>
    /// VT_EMPTY; written into a VARIANT's type field before VariantCopy so the copy does not try to
    /// clear whatever bytes the destination held.
    /// </summary>
    private const short VariantTypeEmpty = 0;
    /// <summary>
    /// VT_ERROR; on a failed copy the destination becomes an error variant whose 32-bit code,
    /// stored at byte offset 8, is the failing HRESULT.
    /// </summary>
    private const short VariantTypeError = 10;
    /// <summary>
    /// Byte size of one color combo element; the vector helpers step by it, and the shift by 4 in
    /// GetColorComboCount divides by this same 16.
    /// </summary>
    private const int ColorComboInfoSize = 16;

    /// <summary>
    /// Maps an HRESULT to an MFC exception: out-of-memory becomes a memory exception, any other
    /// code an OLE exception carrying hr. It does not test hr for success itself, so callers invoke
    /// it only after their own failure check.
    /// </summary>
    internal static void ThrowIfFailed(int hr)
    {
        if (hr == OutOfMemoryHResult)
        {
            AfxThrowMemoryException();
        }
        AfxThrowOleException(hr);
    }

    /// <summary>
    /// Releases the Win32 critical section at the start of the wrapper; the cast relies on that
    /// section being the wrapper's first member. Always reports 0.
    /// </summary>
    internal static int DeleteCriticalSectionHandle(ATL.CComCriticalSection* section)
    {
        DeleteCriticalSection((_RTL_CRITICAL_SECTION*)section);
        return 0;
    }

    /// <summary>
    /// Gives target its own copy of source's BSTR, copied by byte length so embedded nulls and odd
    /// byte counts survive. A null source yields a null target without error; a non-null source
    /// whose allocation returns null raises the out-of-memory exception after target has already
    /// been set to null.
    /// </summary>
    internal static ATL.CComBSTR* AssignBstr(ATL.CComBSTR* target, ATL.CComBSTR* source)
    {
        char* sourceString = *(char**)source;
        char* copy = sourceString == null
            ? null
            : SysAllocStringByteLen((sbyte*)sourceString, SysStringByteLen(sourceString));
        *(char**)target = copy;
        // Only a non-null source with a null copy counts as failure; a null source legitimately
        // produces a null target.
        if (*(char**)source != null && copy == null)
        {
            ThrowIfFailed(OutOfMemoryHResult);
        }
        return target;
    }

    /// <summary>
    /// Returns a fresh BSTR duplicating the wrapper's string, or null when it holds none; the
    /// caller owns the result and must free it, while the wrapper keeps its own string.
    /// </summary>
    internal static char* CopyBstrChars(ATL.CComBSTR* bstr)
    {
        char* value = *(char**)bstr;
        if (value == null)
        {
            return null;
        }
        return SysAllocStringByteLen((sbyte*)value, SysStringByteLen(value));
    }

    /// <summary>
    /// True only when no BSTR pointer is held; a non-null BSTR of zero length counts as not empty
    /// here.
    /// </summary>
    internal static bool IsBstrEmpty(ATL.CComBSTR* bstr)
    {
        return *(char**)bstr == null;
    }

    /// <summary>
    /// Copies source into target and throws on failure. Target's type is set to VT_EMPTY first
    /// because VariantCopy clears the destination before copying, so target may be uninitialized
    /// memory on entry.
    /// </summary>
    internal static ATL.CComVariant* AssignVariant(ATL.CComVariant* target, ATL.CComVariant* source)
    {
        *(short*)target = VariantTypeEmpty;
        int hr = VariantCopy((tagVARIANT*)target, (tagVARIANT*)source);
        // On failure target is left as VT_ERROR holding hr, a defined variant state, before the
        // exception is thrown.
        if (hr < 0)
        {
            *(short*)target = VariantTypeError;
            *(int*)((byte*)target + 8) = hr;
            ThrowIfFailed(hr);
        }
        return target;
    }

    /// <summary>
    /// Raw VariantCopy with no pre-clear and no throwing: target must already hold a valid variant,
    /// and the caller checks the returned HRESULT.
    /// </summary>
    internal static int CopyVariantFrom(ATL.CComVariant* target, tagVARIANT* source)
    {
        return VariantCopy((tagVARIANT*)target, source);
    }

    /// <summary>
    /// Throwing form of CopyVariantFrom; unlike AssignVariant it does not reset target first, so
    /// target must already be an initialized variant.
    /// </summary>
    internal static void SetVariantFrom(ATL.CComVariant* target, tagVARIANT* source)
    {
        int hr = VariantCopy((tagVARIANT*)target, source);
        if (hr < 0)
        {
            *(short*)target = VariantTypeError;
            *(int*)((byte*)target + 8) = hr;
            ThrowIfFailed(hr);
        }
    }

    /// <summary>
    /// Copies the span's first 8 bytes as one 64-bit value, which is all this assignment transfers.
    /// </summary>
    internal static ATL.CFileTimeSpan* AssignFileTimeSpan(ATL.CFileTimeSpan* target, ATL.CFileTimeSpan* span)
    {
        *(long*)target = *(long*)span;
        return target;
    }

    internal static int _AfxInitManaged()
    {
        return 0;
    }

    internal static CArchive* AssignArchive(CArchive* target, CArchive* source)
    {
        // Passes the address of the member at byte offset 20 of target to cmf before returning
        // target.
        cmf((ATL.bs*)((byte*)target + 20));
        return target;
    }

    internal static CDumpContext* AssignDumpContext(CDumpContext* target, CDumpContext* source)
    {
        return target;
    }

    /// <summary>
    /// Transfers ownership of the raw handle: source is cleared so only target will close it. The
    /// value is read before clearing, so moving a wrapper onto itself keeps its handle.
    /// </summary>
    internal static ATL.CHandle* MoveHandle(ATL.CHandle* target, ATL.CHandle* source)
    {
        void* handle = *(void**)source;
        *(void**)source = null;
        *(void**)target = handle;
        return target;
    }

    /// <summary>
    /// Stores handle without touching any previous value; if target already held a handle, closing
    /// it is the caller's job.
    /// </summary>
    internal static void SetHandle(ATL.CHandle* target, void* handle)
    {
        *(void**)target = handle;
    }

    /// <summary>
    /// Detaches and returns the handle, leaving target null so its own cleanup will not close it;
    /// the caller now owns the returned value.
    /// </summary>
    internal static void* ReleaseHandle(ATL.CHandle* target)
    {
        void* handle = *(void**)target;
        *(void**)target = null;
        return handle;
    }

    internal static ATL.CAtlReleaseManagedClassFactories* ReleaseManagedFactories(ATL.CAtlReleaseManagedClassFactories* factories)
    {
        return factories;
    }

    internal static void RegisterExitHandler()
    {
        // Registers awj with _atexit_m so it runs during managed exit processing.
        _atexit_m((delegate*<void>)(&awj));
    }

    /// <summary>
    /// Moves an open registry key between wrappers: the HKEY at offset 0 goes to target and source
    /// is left with a null key. The 32-bit fields at offsets 4 and 8 are zeroed in both wrappers
    /// rather than copied.
    /// </summary>
    internal static ATL.CRegKey* MoveRegKey(ATL.CRegKey* target, ATL.CRegKey* key)
    {
        HKEY__* handle = *(HKEY__**)key;
        *(HKEY__**)key = null;
        *(int*)((byte*)key + 4) = 0;
        *(int*)((byte*)key + 8) = 0;
        *(HKEY__**)target = handle;
        *(int*)((byte*)target + 4) = 0;
        *(int*)((byte*)target + 8) = 0;
        return target;
    }

    /// <summary>
    /// Hands the HKEY to the caller and resets the wrapper to a null key with zeroed offset-4 and
    /// offset-8 fields, so the wrapper will not close the key and the caller must.
    /// </summary>
    internal static HKEY__* DetachRegKey(ATL.CRegKey* key)
    {
        HKEY__* handle = *(HKEY__**)key;
        *(HKEY__**)key = null;
        *(int*)((byte*)key + 4) = 0;
        *(int*)((byte*)key + 8) = 0;
        return handle;
    }

    /// <summary>
    /// Takes over hKey without closing any key the wrapper already held, then resets the two 32-bit
    /// fields that follow it.
    /// </summary>
    internal static void AttachRegKey(ATL.CRegKey* key, HKEY__* hKey)
    {
        *(HKEY__**)key = hKey;
        *(int*)((byte*)key + 4) = 0;
        *(int*)((byte*)key + 8) = 0;
    }

    /// <summary>
    /// Writes the culture name for the given LCID into the caller's ANSI buffer, terminator
    /// included, and returns 1; a null buffer returns 0 without work. For example 1033 produces the
    /// five bytes of en-US followed by a zero. No length is passed, so the buffer must be large
    /// enough for any culture name.
    /// </summary>
    internal static int ZwGetLocaleInfo(uint Locale, sbyte* lpCultureName)
    {
        if (lpCultureName == null)
        {
            return 0;
        }
        // An unknown LCID makes the CultureInfo constructor throw here, before any unmanaged
        // memory is allocated, so nothing is left to free.
        IntPtr cultureName = Marshal.StringToHGlobalAnsi(new CultureInfo((int)Locale, false).Name);
        try
        {
            sbyte* source = (sbyte*)cultureName.ToPointer();
            sbyte* destination = lpCultureName;
            sbyte current;
            // A do-while copies the terminating zero too, because the test runs after the byte has
            // been written.
            do
            {
                current = *source;
                *destination = current;
                source++;
                destination++;
            } while (current != 0);
        }
        finally
        {
            // Frees the unmanaged copy from StringToHGlobalAnsi even if copying throws.
            Marshal.FreeHGlobal(cultureName);
        }
        return 1;
    }

    /// <summary>
    /// Lays out a fresh context: int 0 at offset 0, combo proxy at 4, list object at 8, selection
    /// 1000 at 12, and flag bytes 0 and 1 at 16 and 17. The parameters come as object then proxy,
    /// but the proxy lands at the lower offset, which is where GetCircSidesListProxy reads it.
    /// </summary>
    internal static CZwCircSidesListExecCtx* InitCircSidesListContext(CZwCircSidesListExecCtx* context, void* circSidesListObj, void* comboProxy)
    {
        *(int*)context = 0;
        *(void**)((byte*)context + 4) = comboProxy;
        *(void**)((byte*)context + 8) = circSidesListObj;
        *(int*)((byte*)context + 12) = 1000;
        *((byte*)context + 16) = 0;
        *((byte*)context + 17) = 1;
        return context;
    }

    /// <summary>
    /// Widens the short selection into the 32-bit slot at offset 12; sign extension keeps -1 as -1.
    /// </summary>
    internal static void SetCircSidesListSel(CZwCircSidesListExecCtx* context, short curSel)
    {
        *(int*)((byte*)context + 12) = curSel;
    }

    internal static void* GetCircSidesListProxy(CZwCircSidesListExecCtx* context)
    {
        return *(void**)((byte*)context + 4);
    }

    internal static short GetCircSides(ZwCircSidesInfoCtxWrapper* wrapper)
    {
        // Reads through the GCHandle slot at offset 4 of the wrapper; every CircSides accessor
        // below uses that same slot, so it must hold an allocated handle whose target is a
        // ZwCircSidesInfoCtx.
        return GetCircSidesInfoContext((CircSidesHandle*)((byte*)wrapper + 4)).getCircSides();
    }

    internal static ZwCircSidesInfoCtxWrapper.enumOper GetCircSidesOper(ZwCircSidesInfoCtxWrapper* wrapper)
    {
        return GetCircSidesInfoContext((CircSidesHandle*)((byte*)wrapper + 4)).getOper();
    }

    internal static void* GetCircSidesComboObject(ZwCircSidesInfoCtxWrapper* wrapper)
    {
        IntPtr comboObject = GetCircSidesInfoContext((CircSidesHandle*)((byte*)wrapper + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal static void* GetCircSidesComboProxy(ZwCircSidesInfoCtxWrapper* wrapper)
    {
        IntPtr comboProxy = GetCircSidesInfoContext((CircSidesHandle*)((byte*)wrapper + 4)).comboProxy();
        return comboProxy.ToPointer();
    }

    internal static void SetCircSidesComboProxy(ZwCircSidesInfoCtxWrapper* wrapper, void* proxy)
    {
        IntPtr proxyPointer = new IntPtr(proxy);
        // Replaces the proxy stored in the managed context; the pointer is only wrapped in an
        // IntPtr, not copied or owned.
        GetCircSidesInfoContext((CircSidesHandle*)((byte*)wrapper + 4)).setComboProxy(proxyPointer);
    }

    /// <summary>
    /// Converts the pointer-sized value in the slot back to a GCHandle and casts its target. A zero
    /// slot throws InvalidOperationException at the conversion, a target of another type throws
    /// InvalidCastException, and a handle allocated with no target returns null, so the caller's
    /// next member access throws.
    /// </summary>
    [SecuritySafeCritical]
    internal static nmZwExchangeData.ZwCircSidesInfoCtx GetCircSidesInfoContext(CircSidesHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        return (nmZwExchangeData.ZwCircSidesInfoCtx)gcHandle.Target;
    }

    internal static std._Exception_ptr* AssignExceptionPtr(std._Exception_ptr* target, std._Exception_ptr* source)
    {
        // Delegates the copy to __ExceptionPtrCopy and returns target for chaining.
        __ExceptionPtrCopy((void*)target, (void*)source);
        return target;
    }

    /// <summary>
    /// Zeroes both 32-bit fields of target before calling axm with target and source, so axm sees
    /// zeroed fields rather than leftover bytes.
    /// </summary>
    internal static std._Iterator_base12* AssignIteratorBase(std._Iterator_base12* target, std._Iterator_base12* source)
    {
        *(int*)target = 0;
        *(int*)((byte*)target + 4) = 0;
        axm(target, source);
        return target;
    }

    internal static void DestroyIteratorBase(std._Iterator_base12* iterator)
    {
    }

    internal static std.ObjectAllocator* AssignObjectAllocator(std.ObjectAllocator* target, std.ObjectAllocator* source)
    {
        return target;
    }

    /// <summary>
    /// Frees the buffer whose pointer sits at offset 4 of the 16-byte element; the element itself
    /// stays allocated.
    /// </summary>
    internal static void FreeColorComboInfo(CZwColorComboInfo* info)
    {
        free(*(void**)((byte*)info + 4));
    }

    /// <summary>
    /// Builds a color combo context: int 0 at offset 0, proxy null at 4, combo object at 8,
    /// selection -1 at 12, flag bytes 20 to 23 set to 0, 1, 0, 0, and an empty vector at 28.
    /// </summary>
    internal static CZwColorComboExecCtx* InitColorComboContext(CZwColorComboExecCtx* context, void* colorComboObj)
    {
        *(int*)context = 0;
        *(void**)((byte*)context + 4) = null;
        *(void**)((byte*)context + 8) = colorComboObj;
        *(int*)((byte*)context + 12) = -1;
        *((byte*)context + 20) = 0;
        *((byte*)context + 21) = 1;
        *((byte*)context + 22) = 0;
        *((byte*)context + 23) = 0;
        // Begin, end and capacity end of the embedded vector are zeroed so ClearColorComboList
        // later sees a null begin and skips freeing.
        std.ColorComboVector* list = (std.ColorComboVector*)((byte*)context + 28);
        *(int*)list = 0;
        *(int*)((byte*)list + 4) = 0;
        *(int*)((byte*)list + 8) = 0;
        return context;
    }

    internal static void SetColorComboSel(CZwColorComboExecCtx* context, int curSel)
    {
        *(int*)((byte*)context + 12) = curSel;
    }

    /// <summary>
    /// Byte 22 of the context, which InitColorComboContext starts as false.
    /// </summary>
    internal static void SetColorComboFlag(CZwColorComboExecCtx* context, bool flag)
    {
        *(bool*)((byte*)context + 22) = flag;
    }

    /// <summary>
    /// Returns the embedded vector by address, so callers modify the context's own list; it lives
    /// only as long as the context.
    /// </summary>
    internal static std.ColorComboVector* GetColorComboList(CZwColorComboExecCtx* context)
    {
        return (std.ColorComboVector*)((byte*)context + 28);
    }

    internal static void SetColorComboProxy(CZwColorComboExecCtx* context, void* proxy)
    {
        *(void**)((byte*)context + 4) = proxy;
    }

    internal static void* GetColorComboProxy(CZwColorComboExecCtx* context)
    {
        return *(void**)((byte*)context + 4);
    }

    /// <summary>
    /// Stores the index at offset 16, between the selection at 12 and the flag bytes starting at
    /// 20.
    /// </summary>
    internal static void SetColorComboIndex(CZwColorComboExecCtx* context, int index)
    {
        *(int*)((byte*)context + 16) = index;
    }

    internal static string StringFromChars(char* chars)
    {
        // Builds a managed string from a null-terminated UTF-16 buffer; the characters are copied,
        // so the buffer may be freed afterwards.
        return new string(chars);
    }

    internal static int GetColorComboCurSel(CZwColorComboInfoCtxWrapper* wrapper)
    {
        // Like the CircSides accessors, reads the ZwColorComboInfoCtx through the GCHandle slot at
        // offset 4 of the wrapper; every ColorCombo wrapper accessor below goes through that slot.
        return GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).curSel();
    }

    internal static bool GetColorComboUpdateFlag(CZwColorComboInfoCtxWrapper* wrapper)
    {
        return GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).updateFlag();
    }

    internal static int GetColorComboIndex(CZwColorComboInfoCtxWrapper* wrapper)
    {
        return GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).getIndex();
    }

    internal static CZwColorComboInfoCtxWrapper.enumOper GetColorComboOper(CZwColorComboInfoCtxWrapper* wrapper)
    {
        return GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).colorComboOper();
    }

    internal static void* GetColorComboObject(CZwColorComboInfoCtxWrapper* wrapper)
    {
        IntPtr comboObject = GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).colorComboObject();
        return comboObject.ToPointer();
    }

    internal static void* GetColorComboProxy(CZwColorComboInfoCtxWrapper* wrapper)
    {
        IntPtr comboProxy = GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).colorComboProxy();
        return comboProxy.ToPointer();
    }

    internal static void SetColorComboProxyPtr(CZwColorComboInfoCtxWrapper* wrapper, void* proxy)
    {
        // Wraps the raw proxy pointer for the managed context without taking ownership of what it
        // points to.
        IntPtr proxyPointer = new IntPtr(proxy);
        GetColorComboInfoContext((ColorComboHandle*)((byte*)wrapper + 4)).setColorComboProxy(proxyPointer);
    }

    internal static void DestroyColorComboExec(CZwColorComboExecCtx* context)
    {
        // Tears down a context by clearing its embedded vector at offset 28, freeing each
        // element's buffer and the storage block.
        ClearColorComboList((std.ColorComboVector*)((byte*)context + 28));
    }

    /// <summary>
    /// Sets begin, end and capacity end to zero, the empty state the other vector helpers expect
    /// before anything is allocated.
    /// </summary>
    internal static std.ColorComboVector* InitColorComboVector(std.ColorComboVector* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    internal static void ClearColorComboVector(std.ColorComboVector* vector)
    {
        ClearColorComboList(vector);
    }

    internal static uint GetColorComboCount(std.ColorComboVector* vector)
    {
        // Element count is the byte distance from begin to end divided by 16 through the shift;
        // begin 0x1000 and end 0x1040 give 64 bytes, so 4 elements. A zeroed vector gives 0.
        return (uint)((*(int*)((byte*)vector + 4) - *(int*)vector) >> 4);
    }

    internal static CZwColorComboInfo* GetColorComboAt(std.ColorComboVector* vector, uint position)
    {
        // Returns the address of element position by stepping 16 bytes per index from begin;
        // nothing checks the index, so position must be below GetColorComboCount.
        return (CZwColorComboInfo*)(*(byte**)vector + position * (uint)ColorComboInfoSize);
    }

    [SecuritySafeCritical]
    internal static nmZwExchangeData.ZwColorComboInfoCtx GetColorComboInfoContext(ColorComboHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        return (nmZwExchangeData.ZwColorComboInfoCtx)gcHandle.Target;
    }

    /// <summary>
    /// Destroys every element, deletes the storage and leaves the vector empty. With begin B and
    /// end B+48 the loop frees the buffers of the elements at B, B+16 and B+32, then deletes B. The
    /// three pointers are zeroed even when begin was already null, so clearing twice does nothing
    /// more.
    /// </summary>
    internal static void ClearColorComboList(std.ColorComboVector* vector)
    {
        if (*(void**)vector != null)
        {
            // cmg receives the vector as a container before any element is touched.
            cmg((std._Container_base0*)vector);
            CZwColorComboInfo* last = *(CZwColorComboInfo**)((byte*)vector + 4);
            CZwColorComboInfo* current = *(CZwColorComboInfo**)vector;
            // Begin equal to end means allocated but empty storage: no element is destroyed, yet
            // the block is still deleted.
            if (current != last)
            {
                std.ColorComboAllocator* allocator = (std.ColorComboAllocator*)((byte*)vector + 12);
                do
                {
                    DestroyColorComboElement(allocator, current);
                    current = (CZwColorComboInfo*)((byte*)current + ColorComboInfoSize);
                } while (current != last);
            }
            delete(*(void**)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Zeroes the three 32-bit fields of vectorAllocator, leaving an empty vector.
    /// </summary>
    internal static std.ColorComboVectorAllocator* InitComboAllocator(std.ColorComboVectorAllocator* vectorAllocator, std.ColorComboAllocator* allocator)
    {
        *(int*)vectorAllocator = 0;
        *(int*)((byte*)vectorAllocator + 4) = 0;
        *(int*)((byte*)vectorAllocator + 8) = 0;
        return vectorAllocator;
    }

    internal static void DestroyComboAllocator(std.ColorComboVectorAllocator* vectorAllocator)
    {
    }

    internal static std.ColorComboAllocator* GetAllocator(std.ColorComboAllocator* allocator)
    {
        return allocator;
    }

    internal static std.ColorComboAllocator* AssignAllocator(std.ColorComboAllocator* target, std.ColorComboAllocator* source)
    {
        return target;
    }

    /// <summary>
    /// Walks first to last and frees each element's offset-4 buffer through
    /// DestroyColorComboElement; nothing is constructed.
    /// </summary>
    internal static void ConstructColorComboRange(std.ColorComboVector* vector, CZwColorComboInfo* first, CZwColorComboInfo* last)
    {
        CZwColorComboInfo* current = first;
        if (first != last)
        {
            std.ColorComboAllocator* allocator = (std.ColorComboAllocator*)((byte*)vector + 12);
            do
            {
                DestroyColorComboElement(allocator, current);
                current = (CZwColorComboInfo*)((byte*)current + ColorComboInfoSize);
            } while (current != last);
        }
    }

    /// <summary>
    /// Deletes the element block itself; element buffers must be freed beforehand, since this does
    /// not visit them.
    /// </summary>
    internal static void DeallocateColorCombo(std.ColorComboAllocator* allocator, CZwColorComboInfo* info, uint count)
    {
        delete((void*)info);
    }

    /// <summary>
    /// Frees each element's buffer in the range from first up to last. The do-while stops only on
    /// exact equality, so last must be first plus a multiple of 16 bytes; an empty range is caught
    /// by the first check.
    /// </summary>
    internal static void DestroyColorComboRange(CZwColorComboInfo* first, CZwColorComboInfo* last, std.ColorComboAllocator* allocator)
    {
        CZwColorComboInfo* current = first;
        if (first != last)
        {
            do
            {
                DestroyColorComboElement(allocator, current);
                current = (CZwColorComboInfo*)((byte*)current + ColorComboInfoSize);
            } while (current != last);
        }
    }

    internal static std._Nonscalar_ptr_iterator_tag ColorComboIteratorTag(CZwColorComboInfo* first, CZwColorComboInfo* last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Same walk as DestroyColorComboRange, advancing the first parameter directly.
    /// </summary>
    internal static void DestroyColorComboRangeAlloc(CZwColorComboInfo* first, CZwColorComboInfo* last, std.ColorComboAllocator* allocator, std._Nonscalar_ptr_iterator_tag tag)
    {
        if (first != last)
        {
            do
            {
                DestroyColorComboElement(allocator, first);
                first = (CZwColorComboInfo*)((byte*)first + ColorComboInfoSize);
            } while (first != last);
        }
    }

    /// <summary>
    /// Frees only the buffer at offset 4; the 16-byte slot stays in the vector's storage and goes
    /// away when the block is deleted.
    /// </summary>
    internal static void DestroyColorComboElement(std.ColorComboAllocator* allocator, CZwColorComboInfo* info)
    {
        free(*(void**)((byte*)info + 4));
    }

    internal static void DestroyColorComboPtr(std.ColorComboAllocator* allocator, CZwColorComboInfo* info)
    {
        free(*(void**)((byte*)info + 4));
    }

    internal static void FreeColorComboData(CZwColorComboInfo* info)
    {
        free(*(void**)((byte*)info + 4));
    }

    /// <summary>
    /// Frees the element's buffer, then also deletes the element when bit 0 of flags is set: flags
    /// 0 frees only the buffer, flags 1 frees both. The returned pointer must not be used after a
    /// deleting call.
    /// </summary>
    internal static void* DeleteColorCombo(CZwColorComboInfo* info, uint flags)
    {
        free(*(void**)((byte*)info + 4));
        if ((flags & 1u) != 0u)
        {
            delete((void*)info);
        }
        return (void*)info;
    }

    internal static void ReleaseDSComboProxy(ZwDimStyleInfoCtxWrapper* wrapper)
    {
        // Calls zwDestroyDSComboProxy with no arguments.
        zwDestroyDSComboProxy();
    }

    /// <summary>
    /// Same conversion as the ColorCombo and CircSides lookups, typed for ZwDimStyleInfoCtx.
    /// </summary>
    [SecuritySafeCritical]
    internal static nmZwExchangeData.ZwDimStyleInfoCtx GetDimStyleInfoContext(DimStyleHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        return (nmZwExchangeData.ZwDimStyleInfoCtx)gcHandle.Target;
    }

    internal static void RegisterDimStyleExit()
    {
        // Registers bao for managed exit processing through _atexit_m, as RegisterExitHandler does
        // for awj.
        _atexit_m((delegate*<void>)(&bao));
    }

    /// <summary>
    /// Deep-copies a view list entry: the short at offset 4 is copied and the wide string at offset
    /// 0 is duplicated with wcsdup, so target and info own separate strings that must each be
    /// freed. Any string target held before is overwritten.
    /// </summary>
    internal static CZwViewListInfo* AssignViewListInfo(CZwViewListInfo* target, CZwViewListInfo* info)
    {
        *(short*)((byte*)target + 4) = *(short*)((byte*)info + 4);
        *(char**)target = wcsdup(*(char**)info);
        return target;
    }

    /// <summary>
    /// Allocates a Normal GCHandle with no target and stores its value in the slot;
    /// SetLayerInfoTarget fills the target later, and the handle lives until FreeLayerInfoHandle.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static LayerInfoCtxHandle* AllocLayerInfoHandle(LayerInfoCtxHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static LayerInfoCtxHandle* AllocLayerInfoHandleFrom(LayerInfoCtxHandle* handle, nmZwExchangeData.ZwLayerInfoCtx context)
    {
        // The Normal GCHandle roots context, so the garbage collector keeps it alive while native
        // code holds only the stored pointer value.
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    /// <summary>
    /// Creates a second, independent GCHandle to the same object rather than sharing source's
    /// handle, so target and source are each freed on their own without invalidating the other.
    /// </summary>
    internal static LayerInfoCtxHandle* CopyLayerInfoHandle(LayerInfoCtxHandle* target, LayerInfoCtxHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    /// <summary>
    /// Frees the GCHandle and nulls the slot. A second call on the nulled slot throws
    /// InvalidOperationException at the conversion instead of freeing the handle twice.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void FreeLayerInfoHandle(LayerInfoCtxHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Reuses target's existing handle and only swaps its target to the object bej returns for
    /// source; target must already hold an allocated handle, and no new handle is created, so
    /// nothing extra needs freeing.
    /// </summary>
    internal static LayerInfoCtxHandle* SetLayerInfoTarget(LayerInfoCtxHandle* target, LayerInfoCtxHandle* source)
    {
        nmZwExchangeData.ZwLayerInfoCtx context = bej(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// Same lifecycle as the layer-info helpers, for ZwLtypeInfoCtx: allocate empty, allocate from
    /// a context, copy into a new handle, free, or retarget.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static LinetypeInfoHandle* AllocLtypeInfoHandle(LinetypeInfoHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static LinetypeInfoHandle* AllocLtypeInfoHandleFrom(LinetypeInfoHandle* handle, nmZwExchangeData.ZwLtypeInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    /// <summary>
    /// Second handle to the same object; both must be freed separately.
    /// </summary>
    internal static LinetypeInfoHandle* CopyLtypeInfoHandle(LinetypeInfoHandle* target, LinetypeInfoHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void FreeLtypeInfoHandle(LinetypeInfoHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Retargets target's existing handle to the object bel returns for source.
    /// </summary>
    internal static LinetypeInfoHandle* SetLtypeInfoTarget(LinetypeInfoHandle* target, LinetypeInfoHandle* source)
    {
        nmZwExchangeData.ZwLtypeInfoCtx context = bel(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// LWInfoHolder follows the same GCHandle pattern, holding a ZwRibbonData.ZwLWInfoCtx.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static LWInfoHolder* AllocLWInfoHandle(LWInfoHolder* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static LWInfoHolder* AllocLWInfoHandleFrom(LWInfoHolder* handle, ZwRibbonData.ZwLWInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static LWInfoHolder* CopyLWInfoHandle(LWInfoHolder* target, LWInfoHolder* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void FreeLWInfoHandle(LWInfoHolder* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Retargets with bem's result; the slot keeps its handle value.
    /// </summary>
    internal static LWInfoHolder* SetLWInfoTarget(LWInfoHolder* target, LWInfoHolder* source)
    {
        ZwRibbonData.ZwLWInfoCtx context = bem(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// A ColorComboHandle such as the one at offset 4 of CZwColorComboInfoCtxWrapper gets its
    /// GCHandle here; until SetColorComboTarget runs, its target is null and the wrapper accessors'
    /// member calls throw.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static ColorComboHandle* AllocColorComboHandle(ColorComboHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static ColorComboHandle* AllocColorComboHandleFrom(ColorComboHandle* handle, nmZwExchangeData.ZwColorComboInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static ColorComboHandle* CopyColorComboHandle(ColorComboHandle* target, ColorComboHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    /// <summary>
    /// After this, GetColorComboInfoContext on the same slot throws, since the slot holds zero.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void FreeColorComboHandle(ColorComboHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// ben supplies the object; the handle the wrapper accessors read stays the same, so their
    /// lookups see the new context at once.
    /// </summary>
    internal static ColorComboHandle* SetColorComboTarget(ColorComboHandle* target, ColorComboHandle* source)
    {
        nmZwExchangeData.ZwColorComboInfoCtx context = ben(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// Text style combo handles use the same allocate, copy, retarget and free steps for
    /// ZwTxtStyleComboInfoCtx.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static TextStyleComboHandle* AllocTxtStyleHandle(TextStyleComboHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static TextStyleComboHandle* AllocTxtStyleHandleFrom(TextStyleComboHandle* handle, nmZwExchangeData.ZwTxtStyleComboInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    /// <summary>
    /// New handle to the shared target; freeing either one leaves the other valid.
    /// </summary>
    internal static TextStyleComboHandle* CopyTxtStyleHandle(TextStyleComboHandle* target, TextStyleComboHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void FreeTxtStyleHandle(TextStyleComboHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Retargets with bep's result.
    /// </summary>
    internal static TextStyleComboHandle* SetTxtStyleTarget(TextStyleComboHandle* target, TextStyleComboHandle* source)
    {
        nmZwExchangeData.ZwTxtStyleComboInfoCtx context = bep(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// Dimension style handles; GetDimStyleInfoContext reads the slot these helpers fill.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static DimStyleHandle* AllocDimStyleHandle(DimStyleHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static DimStyleHandle* AllocDimStyleHandleFrom(DimStyleHandle* handle, nmZwExchangeData.ZwDimStyleInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static DimStyleHandle* CopyDimStyleHandle(DimStyleHandle* target, DimStyleHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void FreeDimStyleHandle(DimStyleHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Swaps the context seen by GetDimStyleInfoContext to beq's result without reallocating the
    /// handle.
    /// </summary>
    internal static DimStyleHandle* SetDimStyleTarget(DimStyleHandle* target, DimStyleHandle* source)
    {
        nmZwExchangeData.ZwDimStyleInfoCtx context = beq(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// Table style combo handles, same pattern, for ZwTblStyleComboInfoCtx.
    /// </summary>
    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static TableStyleComboHandle* AllocTblStyleHandle(TableStyleComboHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static TableStyleComboHandle* AllocTblStyleHandleFrom(TableStyleComboHandle* handle, nmZwExchangeData.ZwTblStyleComboInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static TableStyleComboHandle* CopyTblStyleHandle(TableStyleComboHandle* target, TableStyleComboHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void FreeTblStyleHandle(TableStyleComboHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Retargets with bes's result.
    /// </summary>
    internal static TableStyleComboHandle* SetTblStyleTarget(TableStyleComboHandle* target, TableStyleComboHandle* source)
    {
        nmZwExchangeData.ZwTblStyleComboInfoCtx context = bes(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// Layer state handles, same pattern, for ZwLayerStateInfoCtx.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static LayerStateHandle* AllocLayerStateHandle(LayerStateHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static LayerStateHandle* AllocLayerStateHandleFrom(LayerStateHandle* handle, nmZwExchangeData.ZwLayerStateInfoCtx context)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(context);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }

    internal static LayerStateHandle* CopyLayerStateHandle(LayerStateHandle* target, LayerStateHandle* source)
    {
        GCHandle sourceHandle = (GCHandle)new IntPtr(*(void**)source);
        IntPtr pointer = (IntPtr)GCHandle.Alloc(sourceHandle.Target);
        *(void**)target = pointer.ToPointer();
        return target;
    }

    /// <summary>
    /// Nulls the slot after freeing so a stale handle value is never converted back.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void FreeLayerStateHandle(LayerStateHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)handle);
        gcHandle.Free();
        *(void**)handle = null;
    }

    /// <summary>
    /// Retargets with beu's result.
    /// </summary>
    internal static LayerStateHandle* SetLayerStateTarget(LayerStateHandle* target, LayerStateHandle* source)
    {
        nmZwExchangeData.ZwLayerStateInfoCtx context = beu(source);
        GCHandle gcHandle = (GCHandle)new IntPtr(*(void**)target);
        gcHandle.Target = context;
        return target;
    }

    /// <summary>
    /// Allocates a GCHandle with no target for a TextSizeHandle, the same way as the other Alloc
    /// methods; it needs a matching free like them.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static TextSizeHandle* AllocPlaceholderHandle(TextSizeHandle* handle)
    {
        IntPtr pointer = (IntPtr)GCHandle.Alloc(null);
        *(void**)handle = pointer.ToPointer();
        return handle;
    }
}
