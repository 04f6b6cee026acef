/*
 * Keeps managed context objects reachable from native structs, and reads or writes fields of
 * native combo exec contexts. A handle slot holds a GCHandle's IntPtr in its first 32-bit int.
 * Alloc creates the handle, Copy adds a second handle to the same target, Assign retargets an
 * existing one, Free releases it and zeroes the slot, and the To functions cast the target back. A
 * slot needs Alloc or Copy before Assign, To or Free, and each Alloc or Copy needs exactly one
 * Free. Other accessors use fixed byte offsets in exec-context structs, or a handle slot at byte 4
 * of a wrapper.
 */
using System;
using System.Runtime.InteropServices;
using nmZwExchangeData;
using ZwRibbonData;

internal unsafe partial class Module1
{
    // ZwTextSizeInfoCtx

    internal static unsafe TextSizeHandle* AllocTextSizeHandle(TextSizeHandle* h, nmZwExchangeData.ZwTextSizeInfoCtx t)
    {
        // GCHandle.Alloc with no type argument makes a Normal handle, so t stays reachable until
        // FreeTextSizeHandle runs, even with no other managed reference. The handle is not pinned,
        // so the object may still move.
        GCHandle handle = GCHandle.Alloc(t);
        // ToIntPtr gives the opaque handle value, not the object's address. It is written into the
        // slot's first int, which is the form every To, Copy, Assign and Free function here reads
        // back.
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        // Returns the same slot pointer it was given, now holding a live handle.
        return h;
    }

    /// <summary>
    /// Leaves h holding a separate handle to the object r refers to, so h and r must each be freed
    /// once, and freeing one keeps the other's target alive. Any value already in h is overwritten
    /// without a Free, so h must not hold a live handle on entry.
    /// </summary>
    internal static unsafe TextSizeHandle* CopyTextSizeHandle(TextSizeHandle* h, TextSizeHandle* r)
    {
        // Rebuilds the GCHandle from r's stored int. The explicit IntPtr-to-GCHandle conversion
        // throws InvalidOperationException when the slot is 0, as it is after a Free.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    /// <summary>
    /// Releases the handle in h and sets the slot to 0. The object becomes collectable once no
    /// other handle or reference holds it.
    /// </summary>
    [System.Security.SecurityCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe void FreeTextSizeHandle(TextSizeHandle* h)
    {
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        // After Free the old handle value is invalid. Zeroing the slot next makes a later To,
        // Assign or second Free on it throw in the conversion instead of reaching a released
        // handle.
        handle.Free();
        *((int*)h) = 0;
    }

    /// <summary>
    /// Points h's existing handle at the object held by r without allocating a new handle, so h and
    /// r keep their own Free calls. Example: if h holds A and r holds B, afterwards both slots
    /// yield B, and h no longer keeps A alive.
    /// </summary>
    internal static unsafe TextSizeHandle* AssignTextSizeHandle(TextSizeHandle* h, TextSizeHandle* r)
    {
        // r is read first, so an empty or mistyped r throws before h is touched.
        nmZwExchangeData.ZwTextSizeInfoCtx t = ToTextSizeInfoCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        // Setting Target on an allocated handle swaps the referent in place. The IntPtr stored in
        // h does not change, so native copies of h's value see the new object.
        handle.Target = t;
        return h;
    }

    // ZwUCSExchangeCtx

    [System.Security.SecuritySafeCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe GcHandleBox* AllocUcsHandle(GcHandleBox* h)
    {
        // Allocates a handle with a null target, giving a live slot that AssignUcsHandle can fill
        // later. It still needs FreeUcsHandle even if it is never assigned.
        IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    /// <summary>
    /// Works like AllocTextSizeHandle: a Normal handle keeps t alive until FreeUcsHandle.
    /// </summary>
    internal static unsafe GcHandleBox* AllocUcsHandle(GcHandleBox* h, nmZwExchangeData.ZwUCSExchangeCtx t)
    {
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleBox* CopyUcsHandle(GcHandleBox* h, GcHandleBox* r)
    {
        // r must hold a live handle; a zeroed slot throws here.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    [System.Security.SecurityCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe void FreeUcsHandle(GcHandleBox* h)
    {
        // Freeing the same slot twice throws, because the first call leaves 0 in it.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Free();
        *((int*)h) = 0;
    }

    internal static unsafe GcHandleBox* AssignUcsHandle(GcHandleBox* h, GcHandleBox* r)
    {
        // Reads r's object, then retargets h's handle. No handle count changes, so the Alloc/Free
        // pairing stays as it was.
        nmZwExchangeData.ZwUCSExchangeCtx t = ToUcsExchangeCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Target = t;
        return h;
    }

    // ZwViewListInfoCtx

    [System.Security.SecuritySafeCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe GcHandleCell* AllocViewListHandle(GcHandleCell* h)
    {
        // Creates an empty handle for later use by AssignViewListHandle. Casting its target before
        // that yields no view-list object.
        IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    /// <summary>
    /// Pins nothing; it only keeps t reachable until FreeViewListHandle.
    /// </summary>
    internal static unsafe GcHandleCell* AllocViewListHandle(GcHandleCell* h, nmZwExchangeData.ZwViewListInfoCtx t)
    {
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleCell* CopyViewListHandle(GcHandleCell* h, GcHandleCell* r)
    {
        // The new handle shares r's target but is freed independently of r.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    [System.Security.SecurityCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe void FreeViewListHandle(GcHandleCell* h)
    {
        // Zeroing after Free marks the slot as released for every function that reads it.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Free();
        *((int*)h) = 0;
    }

    internal static unsafe GcHandleCell* AssignViewListHandle(GcHandleCell* h, GcHandleCell* r)
    {
        // h must already hold an allocated handle, from either AllocViewListHandle overload or
        // CopyViewListHandle.
        nmZwExchangeData.ZwViewListInfoCtx t = ToViewListInfoCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Target = t;
        return h;
    }

    // ZwUndoExchangeCtx

    [System.Diagnostics.DebuggerStepThrough()]
    [System.Security.SecuritySafeCritical()]
    internal static unsafe GcHandleSlot* AllocUndoHandle(GcHandleSlot* h)
    {
        // Empty-target handle for the undo context. It is filled through AssignUndoHandle.
        IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleSlot* AllocUndoHandle(GcHandleSlot* h, nmZwExchangeData.ZwUndoExchangeCtx t)
    {
        // t stays reachable while the handle exists, whether or not managed code still references
        // it.
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleSlot* CopyUndoHandle(GcHandleSlot* h, GcHandleSlot* r)
    {
        // Reading r converts its int back to a GCHandle, which fails if r was never allocated or
        // is already freed.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    [System.Security.SecurityCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe void FreeUndoHandle(GcHandleSlot* h)
    {
        // Exactly one Free per Alloc or Copy; freeing the slot leaves copies made from it still
        // valid.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Free();
        *((int*)h) = 0;
    }

    internal static unsafe GcHandleSlot* AssignUndoHandle(GcHandleSlot* h, GcHandleSlot* r)
    {
        // Assigning a slot to itself is harmless: the handle is reset to the object it already
        // holds.
        nmZwExchangeData.ZwUndoExchangeCtx t = ToUndoExchangeCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Target = t;
        return h;
    }

    // ZwCircSidesInfoCtx

    [System.Diagnostics.DebuggerStepThrough()]
    [System.Security.SecuritySafeCritical()]
    internal static unsafe CircSidesHandle* AllocCircSidesHandle(CircSidesHandle* h)
    {
        // Same empty-handle pattern for the circle-sides context.
        IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe CircSidesHandle* AllocCircSidesHandle(CircSidesHandle* h, nmZwExchangeData.ZwCircSidesInfoCtx t)
    {
        // The handle, not the slot struct, is what keeps t alive.
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe CircSidesHandle* CopyCircSidesHandle(CircSidesHandle* h, CircSidesHandle* r)
    {
        // Each copy is its own handle, so copies must be freed individually.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    [System.Security.SecurityCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe void FreeCircSidesHandle(CircSidesHandle* h)
    {
        // After this the slot reads 0, and any use other than a fresh Alloc throws.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Free();
        *((int*)h) = 0;
    }

    internal static unsafe CircSidesHandle* AssignCircSidesHandle(CircSidesHandle* h, CircSidesHandle* r)
    {
        // Casting r's target to ZwCircSidesInfoCtx throws InvalidCastException if r holds a
        // different type.
        nmZwExchangeData.ZwCircSidesInfoCtx t = ToCircSidesInfoCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Target = t;
        return h;
    }

    // ZwShadeModeComboInfoCtx

    [System.Security.SecuritySafeCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe GcHandleRef* AllocShadeModeHandle(GcHandleRef* h)
    {
        // Empty handle for the shade-mode combo context, meant to be filled by
        // AssignShadeModeHandle.
        IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleRef* AllocShadeModeHandle(GcHandleRef* h, nmZwExchangeData.ZwShadeModeComboInfoCtx t)
    {
        // Keeps t reachable until FreeShadeModeHandle releases the handle.
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleRef* CopyShadeModeHandle(GcHandleRef* h, GcHandleRef* r)
    {
        // r's handle is only read here; its target and lifetime are unchanged.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    [System.Security.SecurityCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe void FreeShadeModeHandle(GcHandleRef* h)
    {
        // Frees the handle and clears the slot so repeated frees throw instead of releasing twice.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Free();
        *((int*)h) = 0;
    }

    internal static unsafe GcHandleRef* AssignShadeModeHandle(GcHandleRef* h, GcHandleRef* r)
    {
        // Retargets h's handle to r's object; both slots then yield the same instance.
        nmZwExchangeData.ZwShadeModeComboInfoCtx t = ToShadeModeComboInfoCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Target = t;
        return h;
    }

    // ZwMLeaderStyleComboInfoCtx

    [System.Security.SecuritySafeCritical()]
    [System.Diagnostics.DebuggerStepThrough()]
    internal static unsafe GcHandleTag* AllocMLeaderStyleHandle(GcHandleTag* h)
    {
        // Empty handle for the multileader style combo context, filled later by
        // AssignMLeaderStyleHandle.
        IntPtr ptr = GCHandle.ToIntPtr(GCHandle.Alloc(null));
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleTag* AllocMLeaderStyleHandle(GcHandleTag* h, nmZwExchangeData.ZwMLeaderStyleComboInfoCtx t)
    {
        // t is kept alive by this handle until FreeMLeaderStyleHandle.
        GCHandle handle = GCHandle.Alloc(t);
        IntPtr ptr = GCHandle.ToIntPtr(handle);
        *((int*)h) = (int)ptr.ToPointer();
        return h;
    }

    internal static unsafe GcHandleTag* CopyMLeaderStyleHandle(GcHandleTag* h, GcHandleTag* r)
    {
        // The copy outlives r if r is freed first.
        IntPtr ptr = new IntPtr(*((int*)r));
        GCHandle handle = ((GCHandle)ptr);
        // 创建一个新的Handle持有同一对象
        IntPtr copyPtr = GCHandle.ToIntPtr(GCHandle.Alloc(handle.Target));
        *((int*)h) = (int)copyPtr.ToPointer();
        return h;
    }

    [System.Diagnostics.DebuggerStepThrough()]
    [System.Security.SecurityCritical()]
    internal static unsafe void FreeMLeaderStyleHandle(GcHandleTag* h)
    {
        // The slot is zeroed after Free so a stale value cannot be converted again.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Free();
        *((int*)h) = 0;
    }

    internal static unsafe GcHandleTag* AssignMLeaderStyleHandle(GcHandleTag* h, GcHandleTag* r)
    {
        // h must hold a live handle; its stored IntPtr is kept and only the target changes.
        nmZwExchangeData.ZwMLeaderStyleComboInfoCtx t = ToMLeaderStyleComboInfoCtx(r);
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        handle.Target = t;
        return h;
    }

    // common

    internal static unsafe EmptyStateA* IdentityLayerInfoAllocator(EmptyStateA* h, EmptyStateA* r)
    {
        // Returns h unchanged and ignores r. No GCHandle is created or copied, so nothing here
        // needs a matching Free.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwLayerInfoCtx ToLayerInfoCtx(LayerInfoCtxHandle* h)
    {
        // Reads the slot's int back into a GCHandle and casts its Target. The slot must hold a
        // live handle, and the cast throws InvalidCastException if the handle holds another type.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwLayerInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateB* IdentityLtypeInfoAllocator(EmptyStateB* h, EmptyStateB* r)
    {
        // Identity: returns h as given, with r unused.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwLtypeInfoCtx ToLtypeInfoCtx(LinetypeInfoHandle* h)
    {
        // Same read-and-cast as ToLayerInfoCtx, for the linetype context slot.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwLtypeInfoCtx)handle.Target;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe ZwLWInfoCtx ToLWInfoCtx(LWInfoHolder* h)
    {
        // Returns the object the handle currently targets; a later Assign on the same slot changes
        // what this returns.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (ZwLWInfoCtx)handle.Target;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwColorComboInfoCtx ToColorComboInfoCtx(ColorComboHandle* h)
    {
        // Casts the target to ZwColorComboInfoCtx; the slot type alone does not guarantee that
        // type.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwColorComboInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateC* GetTextStyleAllocator(EmptyStateC* h, EmptyStateC* r)
    {
        // Returns h without touching either slot.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwTxtStyleComboInfoCtx ToTxtStyleComboInfoCtx(TextStyleComboHandle* h)
    {
        // Converts the text style combo slot to its managed context.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwTxtStyleComboInfoCtx)handle.Target;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwDimStyleInfoCtx ToDimStyleInfoCtx(DimStyleHandle* h)
    {
        // Converts the dimension style slot; a zeroed slot throws in the conversion.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwDimStyleInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateD* GetTableStyleAllocator(EmptyStateD* h, EmptyStateD* r)
    {
        // Returns h; r is not read.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwTblStyleComboInfoCtx ToTblStyleComboInfoCtx(TableStyleComboHandle* h)
    {
        // Reads the table style combo context from its handle.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwTblStyleComboInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateE* IdentityLayerStateComboAllocator(EmptyStateE* h, EmptyStateE* r)
    {
        // Returns h unchanged.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwLayerStateInfoCtx ToLayerStateInfoCtx(LayerStateHandle* h)
    {
        // Converts the layer state slot to its managed context.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwLayerStateInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateF* GetTextSizeAllocator(EmptyStateF* h, EmptyStateF* r)
    {
        // Returns h unchanged; no handle work happens.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwTextSizeInfoCtx ToTextSizeInfoCtx(TextSizeHandle* h)
    {
        // Used by AssignTextSizeHandle to read the source slot before retargeting.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwTextSizeInfoCtx)handle.Target;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwUCSExchangeCtx ToUcsExchangeCtx(GcHandleBox* h)
    {
        // Used by AssignUcsHandle to read the source object.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwUCSExchangeCtx)handle.Target;
    }

    internal static unsafe EmptyStateG* GetViewListAllocator(EmptyStateG* h, EmptyStateG* r)
    {
        // Returns h as given.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwViewListInfoCtx ToViewListInfoCtx(GcHandleCell* h)
    {
        // Used by AssignViewListHandle to read the source object.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwViewListInfoCtx)handle.Target;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwUndoExchangeCtx ToUndoExchangeCtx(GcHandleSlot* h)
    {
        // Used by AssignUndoHandle to read the source object.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwUndoExchangeCtx)handle.Target;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwCircSidesInfoCtx ToCircSidesInfoCtx(CircSidesHandle* h)
    {
        // Used by AssignCircSidesHandle to read the source object.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwCircSidesInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateH* GetShadeModeAllocator(EmptyStateH* h, EmptyStateH* r)
    {
        // Returns h; r is ignored.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwShadeModeComboInfoCtx ToShadeModeComboInfoCtx(GcHandleRef* h)
    {
        // Used by AssignShadeModeHandle to read the source object.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwShadeModeComboInfoCtx)handle.Target;
    }

    internal static unsafe EmptyStateJ* IdentityMLeaderStyleAllocator(EmptyStateJ* h, EmptyStateJ* r)
    {
        // Returns h unchanged.
        return h;
    }

    [System.Security.SecuritySafeCritical()]
    internal static unsafe nmZwExchangeData.ZwMLeaderStyleComboInfoCtx ToMLeaderStyleComboInfoCtx(GcHandleTag* h)
    {
        // Used by AssignMLeaderStyleHandle to read the source object.
        IntPtr ptr = new IntPtr(*((int*)h));
        GCHandle handle = ((GCHandle)ptr);
        return (nmZwExchangeData.ZwMLeaderStyleComboInfoCtx)handle.Target;
    }

    // CZwLayerComboExecCtx

    internal static unsafe void RegisterLayerComboExecCtxCleanup()
    {
        // Hands DestroyLayerComboExecCtx to _atexit_m so it runs at exit rather than being called
        // directly here.
        _atexit_m(DestroyLayerComboExecCtx);
    }

    /// <summary>
    /// (int*)h + 5 steps five 4-byte ints, which is byte 20. One bool byte is written there,
    /// between the index at 16 and the enabled flag at 21.
    /// </summary>
    internal static unsafe void SetLayerComboFocused(CZwLayerComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
    {
        *((bool*)((int*)h + 5)) = bFocus;
    }

    /// <summary>
    /// Offsets this code uses for the struct: eOper int at 0, curSel int at 12, index int at 16,
    /// focused at 20, enabled at 21, dropped at 23, text pointer at 24, layer info vector at 28.
    /// Any change to the native layout must be mirrored in every accessor below.
    /// </summary>
    internal static unsafe int GetLayerComboCurSel(CZwLayerComboExecCtx* h)
    {
        return *((int*)h + 3);
    }

    /// <summary>
    /// Writes curSel at byte 12 with no range check; any int, including -1, is stored as given.
    /// </summary>
    internal static unsafe void SetLayerComboCurSel(CZwLayerComboExecCtx* h, int nCurSel)
    {
        *((int*)h + 3) = nCurSel;
    }

    /// <summary>
    /// The first int is read as eOper; a value outside the enum's named members still converts
    /// without error.
    /// </summary>
    internal static unsafe CZwLayerComboExecCtx.eOper GetLayerComboOper(CZwLayerComboExecCtx* h)
    {
        return ((CZwLayerComboExecCtx.eOper)(*((int*)h)));
    }

    /// <summary>
    /// sbyte* arithmetic counts bytes, so +21 is byte 21, while int* arithmetic counts 4-byte steps
    /// (int* + 3 is byte 12).
    /// </summary>
    internal static unsafe void SetLayerComboEnabled(CZwLayerComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
    {
        *((bool*)((sbyte*)h + 21)) = bEnabled;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLayerComboEnabled(CZwLayerComboExecCtx* h)
    {
        // Reads the one-byte enabled flag at 21.
        return ((bool)(*((bool*)((sbyte*)h + 21))));
    }

    /// <summary>
    /// Byte 23 holds the dropped flag; byte 22 is not used by any accessor here.
    /// </summary>
    internal static unsafe void SetLayerComboDropped(CZwLayerComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bDropped)
    {
        *((bool*)((sbyte*)h + 23)) = bDropped;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLayerComboDropped(CZwLayerComboExecCtx* h)
    {
        return ((bool)(*((bool*)((sbyte*)h + 23))));
    }

    /// <summary>
    /// Returns the address of the vector embedded at byte 28, not a copy. Writes through it change
    /// the native context, and it is valid only as long as h is.
    /// </summary>
    internal static unsafe LayerInfoVector* GetLayerComboInfos(CZwLayerComboExecCtx* h)
    {
        return ((LayerInfoVector*)((sbyte*)h + 28));
    }

    /// <summary>
    /// The index int at byte 16 is separate from curSel at 12; each has its own getter and setter.
    /// </summary>
    internal static unsafe void SetLayerComboIndex(CZwLayerComboExecCtx* h, int nIndex)
    {
        *((int*)h + 4) = nIndex;
    }

    internal static unsafe int GetLayerComboIndex(CZwLayerComboExecCtx* h)
    {
        return *((int*)h + 4);
    }

    /// <summary>
    /// Stores the caller's pointer as is, with no characters copied, so the text must stay valid
    /// while the context uses it.
    /// </summary>
    internal static unsafe void SetLayerComboText(CZwLayerComboExecCtx* h, char* pText)
    {
        *((char**)((int*)h + 6)) = pText;
    }

    internal static unsafe char* GetLayerComboText(CZwLayerComboExecCtx* h)
    {
        // Returns the stored pointer; the characters stay owned by whoever set it.
        return *((char**)((int*)h + 6));
    }

    // CZwLayerInfoCtxWrapper

    internal static unsafe int GetLayerInfoCurSel(CZwLayerInfoCtxWrapper* h)
    {
        // The managed context's handle slot sits at byte 4 of the wrapper. GetLayerInfoCtx
        // resolves it, and the call is forwarded to that object.
        return GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).curSel();
    }

    internal static unsafe void SetLayerInfoCurSel(CZwLayerInfoCtxWrapper* h, int nCurSel)
    {
        // Changes the managed context, not the native exec-context struct, so the two curSel
        // values can differ.
        GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).setCurSel(nCurSel);
    }

    internal static unsafe int GetLayerInfoIndex(CZwLayerInfoCtxWrapper* h)
    {
        return GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).getIndex();
    }

    internal static unsafe void SetLayerInfoIndex(CZwLayerInfoCtxWrapper* h, int nIndex)
    {
        GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).setIndex(nIndex);
    }

    /// <summary>
    /// Returns 1 or 0 as an int, unlike the bool results of IsLayerInfoDropped and
    /// IsLayerInfoFocused.
    /// </summary>
    internal static unsafe int IsLayerInfoEnabled(CZwLayerInfoCtxWrapper* h)
    {
        return ((int)(GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).isEnable() ? 1 : 0));
    }

    internal static unsafe void SetLayerInfoEnabled(CZwLayerInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
    {
        GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).setEnable(bEnable);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLayerInfoDropped(CZwLayerInfoCtxWrapper* h)
    {
        return GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).isDroped();
    }

    internal static unsafe void SetLayerInfoDropped(CZwLayerInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
    {
        // The parameter named bEnable sets the dropped state, not the enabled state.
        GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).setIsDropped(bEnable);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLayerInfoFocused(CZwLayerInfoCtxWrapper* h)
    {
        return GetLayerInfoCtx((LayerInfoCtxHandle*)((sbyte*)h + 4)).isFocused();
    }

    // CZwLtypeExecCtx

    internal static unsafe CZwLtypeExecCtx.eOper GetLtypeOper(CZwLtypeExecCtx* h)
    {
        // eOper is the first int, as in the combo exec contexts.
        return ((CZwLtypeExecCtx.eOper)(*((int*)h)));
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool GetLtypeFlag(CZwLtypeExecCtx* h)
    {
        // Reads the one-byte flag at byte 16.
        return ((bool)(*((bool*)((sbyte*)h + 16))));
    }

    // CZwColorComboExecCtx

    internal static unsafe void SetColorComboFocused(CZwColorComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
    {
        *((bool*)((int*)h + 5)) = bFocus;
    }

    /// <summary>
    /// Offsets this code uses for the struct: eOper at 0, curSel at 12, index at 16, focused at 20,
    /// enabled at 21, flag at 24. The focused setter above writes byte 20 via (int*)h + 5.
    /// </summary>
    internal static unsafe int GetColorComboCurSel(CZwColorComboExecCtx* h)
    {
        return *((int*)h + 3);
    }

    internal static unsafe CZwColorComboExecCtx.eOper GetColorComboOper(CZwColorComboExecCtx* h)
    {
        // Reads the first int as the color combo's eOper.
        return ((CZwColorComboExecCtx.eOper)(*((int*)h)));
    }

    /// <summary>
    /// Writes the enabled byte at offset 21.
    /// </summary>
    internal static unsafe void SetColorComboEnabled(CZwColorComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
    {
        *((bool*)((sbyte*)h + 21)) = bEnabled;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsColorComboEnabled(CZwColorComboExecCtx* h)
    {
        return ((bool)(*((bool*)((sbyte*)h + 21))));
    }

    /// <summary>
    /// Byte 24 follows the index int at 16–19 and the flags at 20 and 21.
    /// </summary>
    internal static unsafe void SetColorComboFlag(CZwColorComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bValue)
    {
        *((bool*)((sbyte*)h + 24)) = bValue;
    }

    /// <summary>
    /// Byte 16 via sbyte* is the same location as (int*)h + 4.
    /// </summary>
    internal static unsafe int GetColorComboIndex(CZwColorComboExecCtx* h)
    {
        return *((int*)((sbyte*)h + 16));
    }

    // CZwColorComboInfoCtxWrapper

    internal static unsafe void SetColorInfoCurSel(CZwColorComboInfoCtxWrapper* h, int nCurSel)
    {
        // As with the layer wrapper, the handle slot is at byte 4 and calls go to the managed
        // color context.
        GetColorComboInfoContext((ColorComboHandle*)((sbyte*)h + 4)).setCurSel(nCurSel);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsColorInfoEnabled(CZwColorComboInfoCtxWrapper* h)
    {
        return GetColorComboInfoContext((ColorComboHandle*)((sbyte*)h + 4)).isEnabled();
    }

    internal static unsafe void SetColorInfoEnabled(CZwColorComboInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
    {
        GetColorComboInfoContext((ColorComboHandle*)((sbyte*)h + 4)).setEnabled(bEnable);
    }

    internal static unsafe void SetColorInfoIndex(CZwColorComboInfoCtxWrapper* h, int nIndex)
    {
        GetColorComboInfoContext((ColorComboHandle*)((sbyte*)h + 4)).setIndex(nIndex);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsColorInfoFocused(CZwColorComboInfoCtxWrapper* h)
    {
        return GetColorComboInfoContext((ColorComboHandle*)((sbyte*)h + 4)).isFocused();
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsColorInfoEntryOther(CZwColorComboInfoCtxWrapper* h)
    {
        // Forwards isEntryOther from the managed context without reading native fields.
        return GetColorComboInfoContext((ColorComboHandle*)((sbyte*)h + 4)).isEntryOther();
    }

    // CZwTxtStylComboExecCtx

    internal static unsafe void SetTxtStyleComboFocused(CZwTxtStylComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
    {
        *((bool*)((int*)h + 6)) = bFocus;
    }

    /// <summary>
    /// The text style exec ctx is laid out 4 bytes later than the layer one: user data pointer at
    /// 12, curSel at 16, index at 20, focused at 24 (written by the setter above via int* + 6),
    /// enabled at 25, text pointer at 28, style vector at 32.
    /// </summary>
    internal static unsafe int GetTxtStyleComboCurSel(CZwTxtStylComboExecCtx* h)
    {
        return *((int*)h + 4);
    }

    /// <summary>
    /// Writes curSel at byte 16 without validation.
    /// </summary>
    internal static unsafe void SetTxtStyleComboCurSel(CZwTxtStylComboExecCtx* h, int nCurSel)
    {
        *((int*)h + 4) = nCurSel;
    }

    internal static unsafe CZwTxtStylComboExecCtx.eOper GetTxtStyleComboOper(CZwTxtStylComboExecCtx* h)
    {
        // eOper is the first int.
        return ((CZwTxtStylComboExecCtx.eOper)(*((int*)h)));
    }

    /// <summary>
    /// Writes the enabled byte at 25.
    /// </summary>
    internal static unsafe void SetTxtStyleComboEnabled(CZwTxtStylComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bEnabled)
    {
        *((bool*)((sbyte*)h + 25)) = bEnabled;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTxtStyleComboEnabled(CZwTxtStylComboExecCtx* h)
    {
        return ((bool)(*((bool*)((sbyte*)h + 25))));
    }

    /// <summary>
    /// Returns the embedded vector's address at byte 32, valid only while h is.
    /// </summary>
    internal static unsafe TextStyleVector* GetTxtStyleComboInfos(CZwTxtStylComboExecCtx* h)
    {
        return ((TextStyleVector*)((sbyte*)h + 32));
    }

    /// <summary>
    /// The index int at byte 20, one int after curSel.
    /// </summary>
    internal static unsafe void SetTxtStyleComboIndex(CZwTxtStylComboExecCtx* h, int nIndex)
    {
        *((int*)h + 5) = nIndex;
    }

    internal static unsafe int GetTxtStyleComboIndex(CZwTxtStylComboExecCtx* h)
    {
        return *((int*)h + 5);
    }

    /// <summary>
    /// Stores the pointer without copying. FreeTxtStyleComboText will later pass this same pointer
    /// to free.
    /// </summary>
    internal static unsafe void SetTxtStyleComboText(CZwTxtStylComboExecCtx* h, char* pText)
    {
        *((char**)((int*)h + 7)) = pText;
    }

    /// <summary>
    /// Returns the stored pointer, which is null after FreeTxtStyleComboText.
    /// </summary>
    internal static unsafe char* GetTxtStyleComboText(CZwTxtStylComboExecCtx* h)
    {
        return *((char**)((int*)h + 7));
    }

    internal static unsafe void* GetTxtStyleComboUserData(CZwTxtStylComboExecCtx* h)
    {
        // Returns the pointer at byte 12 itself; this code never dereferences it.
        return *((void**)((int*)h + 3));
    }

    internal static unsafe void FreeTxtStyleComboText(CZwTxtStylComboExecCtx* h)
    {
        // The pointer at byte 28 is read as a 32-bit uint only to test it for zero.
        uint text = ((uint)(*((void**)((int*)h + 7))));
        // A null pointer means there is nothing to release. Since the slot is nulled after free, a
        // second call does nothing.
        if ((text != 0U))
        {
            // The text must come from an allocation that free can release, and after this call any
            // caller still holding the pointer must not use it.
            free(((void*)(text)));
            *((void**)((int*)h + 7)) = null;
        }
    }

    // ZwTxtStyleComboInfoCtxWrapper

    internal static unsafe int GetTxtStyleInfoCurSel(ZwTxtStyleComboInfoCtxWrapper* h)
    {
        // The handle slot is at byte 4 of the wrapper, as in the layer and color wrappers.
        return GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).curSel();
    }

    internal static unsafe void SetTxtStyleInfoCurSel(ZwTxtStyleComboInfoCtxWrapper* h, int nCurSel)
    {
        GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).setCurSel(nCurSel);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTxtStyleInfoEnabled(ZwTxtStyleComboInfoCtxWrapper* h)
    {
        return GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).isEnabled();
    }

    internal static unsafe void SetTxtStyleInfoEnabled(ZwTxtStyleComboInfoCtxWrapper* h, [MarshalAs(UnmanagedType.U1)] bool bEnable)
    {
        GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).setEnabled(bEnable);
    }

    internal static unsafe int GetTxtStyleInfoIndex(ZwTxtStyleComboInfoCtxWrapper* h)
    {
        return GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).getIndex();
    }

    internal static unsafe void SetTxtStyleInfoIndex(ZwTxtStyleComboInfoCtxWrapper* h, int nIndex)
    {
        GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).setIndex(nIndex);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsTxtStyleInfoFocused(ZwTxtStyleComboInfoCtxWrapper* h)
    {
        return GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).isFocused();
    }

    internal static unsafe void SetTxtStyleInfoLBText(ZwTxtStyleComboInfoCtxWrapper* h, char* pStr)
    {
        // new string copies the UTF-16 characters up to the first null char, so pStr may be
        // released once this returns.
        string text = new string(pStr);
        GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).setLBText(text);
    }

    internal static unsafe void SetTxtStyleInfoBitmap(ZwTxtStyleComboInfoCtxWrapper* h, void* pBmp)
    {
        IntPtr bmp = new IntPtr(pBmp);
        // The bitmap pointer is passed on as an IntPtr; this code neither copies nor releases the
        // bitmap.
        GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((sbyte*)h + 4)).setHBitmap(bmp);
    }

    // CZwTblStyleComboExecCtx

    internal static unsafe void SetTblStyleComboFocused(CZwTblStyleComboExecCtx* h, [MarshalAs(UnmanagedType.U1)] bool bFocus)
    {
        *((bool*)((int*)h + 5)) = bFocus;
    }

    /// <summary>
    /// Table style exec ctx offsets used here: curSel int at 12, and focused at byte 20 via int* +
    /// 5 in the setter above.
    /// </summary>
    internal static unsafe int GetTblStyleComboCurSel(CZwTblStyleComboExecCtx* h)
    {
        return *((int*)h + 3);
    }
}
