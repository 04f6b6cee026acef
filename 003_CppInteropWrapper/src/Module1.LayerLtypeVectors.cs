/*
 * Manages raw native memory for combo-box execution contexts and for four kinds of element
 * vectors, using fixed byte offsets: layer info (20-byte elements), layer-state combo info (4
 * bytes), line-type info (24 bytes) and multileader style combo info (8 bytes). It also reaches
 * managed context objects through GC handles stored in native wrappers. Each vector is three
 * 32-bit words at offsets 0, 4 and 8, with word 0 holding the first element and word 4 the end
 * position that iterators and destroy loops stop at; the address at offset 12 is passed to the
 * per-element helpers as their allocator argument. Destroy functions walk from word 0 to word 4,
 * release what each element owns, delete the block at word 0 and zero all three words, so a second
 * destroy finds zero and frees nothing. Every pointer is stored and compared as a 32-bit int, so
 * these layouts hold only where pointers are four bytes.
 */
using System;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module1
{
    /// <summary>
    /// Sets up a fresh combo execution context. Word 0 is cleared, the proxy goes to offset 4 (read
    /// back by GetLayerComboProxy) and the combo object to 8. Offset 12 gets -1, the bytes at 20
    /// and 21 get 0 and 1, and the result pointer at 24 (freed by ReleaseLayerComboResult) is
    /// cleared. The layer vector at 28 starts empty, and ctx is returned so the call can be
    /// chained.
    /// </summary>
    internal static unsafe CZwLayerComboExecCtx* InitLayerComboExecCtx(CZwLayerComboExecCtx* ctx, void* ComboObj, void* comboProxy)
    {
        *(int*)ctx = 0;
        *(int*)((byte*)ctx + 4) = (int)comboProxy;
        *(int*)((byte*)ctx + 8) = (int)ComboObj;
        *(int*)((byte*)ctx + 12) = -1;
        *((sbyte*)((byte*)ctx + 20)) = 0;
        *((sbyte*)((byte*)ctx + 21)) = 1;
        *(int*)((byte*)ctx + 24) = 0;
        // The embedded vector starts with all three words zero, which DestroyLayerInfoVector
        // treats as nothing to free.
        std.LayerInfoVector* layers = (std.LayerInfoVector*)((byte*)ctx + 28);
        *(int*)layers = 0;
        *(int*)((byte*)layers + 4) = 0;
        *(int*)((byte*)layers + 8) = 0;
        return ctx;
    }

    /// <summary>
    /// Reads back the proxy pointer that InitLayerComboExecCtx stored at offset 4.
    /// </summary>
    internal static unsafe void* GetLayerComboProxy(CZwLayerComboExecCtx* ctx)
    {
        return (void*)*(int*)((byte*)ctx + 4);
    }

    /// <summary>
    /// Frees the buffer held at offset 24 and clears the slot. A second call, or a call on a
    /// context fresh from InitLayerComboExecCtx, sees zero and frees nothing.
    /// </summary>
    internal static unsafe void ReleaseLayerComboResult(CZwLayerComboExecCtx* ctx)
    {
        uint result = (uint)(*(int*)((byte*)ctx + 24));
        if (result != (uint)0)
        {
            free((void*)result);
            *(int*)((byte*)ctx + 24) = 0;
        }
    }

    /// <summary>
    /// Returns the first argument unchanged; the second is not read.
    /// </summary>
    internal static unsafe CHostAppService* IdentityHostService(CHostAppService* service, CHostAppService* other)
    {
        return service;
    }

    /// <summary>
    /// Reads the GC handle stored at wrapper offset 4 and resolves it to the managed layer info
    /// context. It then converts that context's combo proxy IntPtr back to a raw pointer.
    /// </summary>
    internal static unsafe void* GetLayerComboProxyFromInfo(CZwLayerInfoCtxWrapper* wrapper)
    {
        IntPtr proxy = GetLayerInfoCtx((LayerInfoCtxHandle*)((byte*)wrapper + 4)).comboProxy();
        return proxy.ToPointer();
    }

    /// <summary>
    /// Wraps the raw pointer in an IntPtr and stores it on the managed context reached through the
    /// handle at wrapper offset 4, the same context GetLayerComboProxyFromInfo reads.
    /// </summary>
    internal static unsafe void SetLayerComboProxyFromInfo(CZwLayerInfoCtxWrapper* wrapper, void* pComData)
    {
        IntPtr proxy = new IntPtr(pComData);
        GetLayerInfoCtx((LayerInfoCtxHandle*)((byte*)wrapper + 4)).setComboProxy(proxy);
    }

    internal static unsafe CZwLayerComboExecCtx.eOper GetLayerOper(CZwLayerInfoCtxWrapper* wrapper)
    {
        CZwLayerComboExecCtx.eOper oper = GetLayerInfoCtx((LayerInfoCtxHandle*)((byte*)wrapper + 4)).layerOper();
        return oper;
    }

    internal static unsafe void* GetLayerObject(CZwLayerInfoCtxWrapper* wrapper)
    {
        IntPtr layerObject = GetLayerInfoCtx((LayerInfoCtxHandle*)((byte*)wrapper + 4)).layerObject();
        return layerObject.ToPointer();
    }

    /// <summary>
    /// Zeroes the three words, giving the empty state that DestroyLayerInfoVector skips.
    /// </summary>
    internal static unsafe std.LayerInfoVector* InitLayerInfoVector(std.LayerInfoVector* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    internal static unsafe void DestroyLayerInfoVectorWrapper(std.LayerInfoVector* vector)
    {
        DestroyLayerInfoVector(vector);
    }

    /// <summary>
    /// Writes the vector's first-element pointer (word 0) into the first word at iterator. Together
    /// with GetLayerVectorLast, which copies word 4, this bounds a range of 20-byte elements.
    /// </summary>
    internal static unsafe std.ra* GetLayerVectorFirst(std.LayerInfoVector* vector, std.ra* iterator)
    {
        *(int*)iterator = *(int*)vector;
        return iterator;
    }

    /// <summary>
    /// Copies word 4, the end position the destroy loop stops at, into the first word at iterator.
    /// </summary>
    internal static unsafe std.ra* GetLayerVectorLast(std.LayerInfoVector* vector, std.ra* iterator)
    {
        *(int*)iterator = *(int*)((byte*)vector + 4);
        return iterator;
    }

    /// <summary>
    /// Tears the vector down, but only when word 0 is non-null. In that case it passes the vector
    /// to cmg, frees each element's buffer from word 0 up to word 4 in 20-byte steps, then deletes
    /// the block at word 0. Whatever the starting state, all three words end at zero.
    /// </summary>
    internal static unsafe void DestroyLayerInfoVector(std.LayerInfoVector* vector)
    {
        if (*(int*)vector != 0)
        {
            cmg((std._Container_base0*)vector);
            CZwLayerInfo* current;
            CZwLayerInfo* last;
            last = (CZwLayerInfo*)*(int*)((byte*)vector + 4);
            current = (CZwLayerInfo*)*(int*)vector;
            if ((int)current != (int)last)
            {
                // The address at vector offset 12 is handed to FreeLayerInfoBuffer as its
                // allocator argument; that helper does not read it.
                std.LayerInfoVector* allocator = (std.LayerInfoVector*)((byte*)vector + 12);
                do
                {
                    FreeLayerInfoBuffer((std.EmptyStateA*)allocator, current);
                    // Each step moves exactly 20 bytes, so the loop ends only if word 4 sits a
                    // whole number of elements past word 0.
                    current = (CZwLayerInfo*)((byte*)current + 20);
                }
                while ((int)current != (int)last);
            }
            // The block is deleted after the loop because the loop still reads each element's
            // buffer pointer at offset 16.
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    /// <summary>
    /// Clears the three words; _Al is not read.
    /// </summary>
    internal static unsafe std.rb* InitLayerInfoAllocator(std.rb* allocator, std.EmptyStateA* _Al)
    {
        *(int*)allocator = 0;
        *(int*)((byte*)allocator + 4) = 0;
        *(int*)((byte*)allocator + 8) = 0;
        return allocator;
    }

    internal static unsafe void ReleaseLayerInfoAllocator(std.rb* allocator)
    {
    }

    internal static unsafe std.EmptyStateA* IdentityLayerInfoAllocator(std.EmptyStateA* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Counts elements from the span between word 0 and word 8, in 20-byte units: a 200-byte span
    /// gives 10. Unlike the destroy loop, which stops at word 4, this uses word 8.
    /// </summary>
    internal static unsafe uint LayerInfoVectorSize(std.LayerInfoVector* vector)
    {
        return (uint)((*(int*)((byte*)vector + 8) - *(int*)vector) / 20);
    }

    /// <summary>
    /// Returns a fixed cap without reading the vector. The same constant bounds
    /// GetLayerInfoGrowCapacity and is returned by LayerInfoMaxAllocCount.
    /// </summary>
    internal static unsafe uint LayerInfoVectorMaxSize(std.LayerInfoVector* vector)
    {
        return (uint)214748364;
    }

    /// <summary>
    /// Walks from _First to _Last in 20-byte steps and frees each element's buffer through
    /// FreeLayerInfoBuffer; nothing is added to the vector. An empty range does nothing, and vector
    /// only supplies the offset-12 address.
    /// </summary>
    internal static unsafe void AppendLayerInfoRange(std.LayerInfoVector* vector, CZwLayerInfo* _First, CZwLayerInfo* _Last)
    {
        CZwLayerInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            std.LayerInfoVector* allocator = (std.LayerInfoVector*)((byte*)vector + 12);
            do
            {
                FreeLayerInfoBuffer((std.EmptyStateA*)allocator, current);
                current = (CZwLayerInfo*)((byte*)current + 20);
            }
            while ((int)current != (int)_Last);
        }
    }

    /// <summary>
    /// Proposes a new capacity: the current count (word 0 to word 8, over 20) grown by half, or
    /// _Count if that is larger. For 10 elements, half is 5 and grown is 15, so a request for 20
    /// returns 20 and a request for 12 returns 15.
    /// </summary>
    internal static unsafe uint GetLayerInfoGrowCapacity(std.LayerInfoVector* vector, uint _Count)
    {
        uint grown;
        uint size = (uint)((*(int*)((byte*)vector + 8) - *(int*)vector) / 20);
        uint half = size >> 1;
        // The test is written as a subtraction so it cannot wrap. When cap minus half is below
        // size, adding half would pass the cap, so grown becomes 0 and the result falls back to
        // _Count.
        if ((uint)214748364 - half < size)
        {
            grown = 0u;
        }
        else
        {
            grown = half + size;
        }
        uint capacity = grown;
        if (grown < _Count)
        {
            capacity = _Count;
        }
        return capacity;
    }

    /// <summary>
    /// Deletes the block as one allocation; count and the allocator are not read.
    /// </summary>
    internal static unsafe void DeallocateLayerInfo(std.EmptyStateA* allocator, CZwLayerInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Stores the element address in the first word at iterator; _Pvector is not kept.
    /// </summary>
    internal static unsafe std.ra* MakeLayerInfoIterator(std.ra* iterator, CZwLayerInfo* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)iterator = (int)_Parg;
        return iterator;
    }

    /// <summary>
    /// Moves by _Off whole elements: an offset of 3 adds 60 bytes, and a negative offset moves
    /// back.
    /// </summary>
    internal static unsafe std.ra* OffsetLayerInfoIterator(std.ra* iterator, int _Off)
    {
        *(int*)iterator = *(int*)iterator + _Off * 20;
        return iterator;
    }

    /// <summary>
    /// Compares only the first words, so the two positions differ exactly when they hold different
    /// addresses. The result is marshalled as a one-byte value.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool LayerInfoIteratorNotEqual(std.om* left, std.om* _Right)
    {
        return *(int*)left != *(int*)_Right;
    }

    /// <summary>
    /// All allocation is left to bsn, called with the requested count and a 0 second argument; the
    /// allocator argument is not read.
    /// </summary>
    internal static unsafe CZwLayerInfo* AllocateLayerInfos(std.EmptyStateA* allocator, uint _Count)
    {
        return bsn(_Count, 0);
    }

    internal static unsafe uint LayerInfoMaxAllocCount(std.EmptyStateA* allocator)
    {
        return (uint)214748364;
    }

    internal static unsafe std.om* MakeLayerInfoConstIterator(std.om* iterator, CZwLayerInfo* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)iterator = (int)_Parg;
        return iterator;
    }

    /// <summary>
    /// Same stepping as OffsetLayerInfoIterator, 20 bytes per element: an offset of -1 moves back
    /// 20 bytes.
    /// </summary>
    internal static unsafe std.om* OffsetLayerInfoConstIterator(std.om* iterator, int _Off)
    {
        *(int*)iterator = *(int*)iterator + _Off * 20;
        return iterator;
    }

    /// <summary>
    /// True when both first words hold the same address; it is the negation of
    /// LayerInfoIteratorNotEqual.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool LayerInfoConstIteratorEquals(std.om* left, std.om* _Right)
    {
        return *(int*)left == *(int*)_Right;
    }

    internal static unsafe void ReleaseLayerInfoIterator(std.om* iterator, std.om* other)
    {
    }

    /// <summary>
    /// Passes the fill on to bsq with a default tag value and 0, adding no logic of its own.
    /// </summary>
    internal static unsafe void UninitLayerInfoFill(CZwLayerInfo* _First, uint _Count, CZwLayerInfo* _Pval, std.EmptyStateA* _Al)
    {
        std._Nonscalar_ptr_iterator_tag source = default(std._Nonscalar_ptr_iterator_tag);
        std._Nonscalar_ptr_iterator_tag tag = source;
        bsq(_First, _Count, _Pval, _Al, 0, tag);
    }

    /// <summary>
    /// Forwards _First, _Last and _Ptr to bsv, with the vector's offset-12 address as its allocator
    /// argument, and returns bsv's result. UninitLayerInfoCopy does the same with a caller-supplied
    /// allocator.
    /// </summary>
    internal static unsafe CZwLayerInfo* UninitLayerInfoCopyFromIter(std.LayerInfoVector* vector, CZwLayerInfo* _First, CZwLayerInfo* _Last, CZwLayerInfo* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag source = default(std._Nonscalar_ptr_iterator_tag);
        std._Nonscalar_ptr_iterator_tag tag = source;
        return bsv(_First, _Last, _Ptr, (std.EmptyStateA*)((byte*)vector + 12), 0, tag);
    }

    /// <summary>
    /// Uses the same walk as the destroy loop but over an explicit range. It frees each 20-byte
    /// element's buffer and leaves the element memory itself allocated.
    /// </summary>
    internal static unsafe void DestroyLayerInfoRange(CZwLayerInfo* _First, CZwLayerInfo* _Last, std.EmptyStateA* _Al)
    {
        CZwLayerInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            do
            {
                FreeLayerInfoBuffer(_Al, current);
                current = (CZwLayerInfo*)((byte*)current + 20);
            }
            while ((int)current != (int)_Last);
        }
    }

    /// <summary>
    /// Returns null whatever is passed; info is not read.
    /// </summary>
    internal static unsafe CZwLayerInfo* NullLayerInfoPointer(CZwLayerInfo* info)
    {
        return null;
    }

    /// <summary>
    /// Returns a default tag; both pointers are ignored.
    /// </summary>
    internal static unsafe std._Nonscalar_ptr_iterator_tag MakeUnusedIteratorTag(CZwLayerInfo* first, CZwLayerInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag tag = default(std._Nonscalar_ptr_iterator_tag);
        return tag;
    }

    internal static unsafe CZwLayerInfo* UninitLayerInfoCopy(CZwLayerInfo* _First, CZwLayerInfo* _Last, CZwLayerInfo* _Dest, std.EmptyStateA* _Al)
    {
        std._Nonscalar_ptr_iterator_tag source = default(std._Nonscalar_ptr_iterator_tag);
        std._Nonscalar_ptr_iterator_tag tag = source;
        return bsv(_First, _Last, _Dest, _Al, 0, tag);
    }

    /// <summary>
    /// The tag only selects this overload. The loop frees each element's buffer from _First to
    /// _Last by advancing _First itself.
    /// </summary>
    internal static unsafe void DestroyLayerInfoRangeTagged(CZwLayerInfo* _First, CZwLayerInfo* _Last, std.EmptyStateA* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        if ((int)_First != (int)_Last)
        {
            do
            {
                FreeLayerInfoBuffer(_Al, _First);
                _First = (CZwLayerInfo*)((byte*)_First + 20);
            }
            while ((int)_First != (int)_Last);
        }
    }

    /// <summary>
    /// Each 20-byte element owns a buffer pointer at offset 16. A zero pointer is skipped, so
    /// cleared elements can pass through here, and the allocator argument is not used.
    /// </summary>
    internal static unsafe void FreeLayerInfoBuffer(std.EmptyStateA* _Alval, CZwLayerInfo* _Pdest)
    {
        uint buffer = (uint)(*(int*)((byte*)_Pdest + 16));
        if (buffer != (uint)0)
        {
            free((void*)buffer);
        }
    }

    internal static unsafe CZwLayerInfo* IdentityLayerInfo(CZwLayerInfo* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Same steps as FreeLayerInfoBuffer: frees the offset-16 buffer only when it is non-zero.
    /// </summary>
    internal static unsafe void FreeLayerInfoBufferAlloc(std.EmptyStateA* allocator, CZwLayerInfo* _Ptr)
    {
        uint buffer = (uint)(*(int*)((byte*)_Ptr + 16));
        if (buffer != (uint)0)
        {
            free((void*)buffer);
        }
    }

    internal static unsafe CZwLayerInfo* IdentityLayerInfoPtr(CZwLayerInfo* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Frees only the owned buffer at offset 16; the element's own storage stays allocated.
    /// </summary>
    internal static unsafe void FreeLayerInfoData(CZwLayerInfo* _Ptr)
    {
        uint buffer = (uint)(*(int*)((byte*)_Ptr + 16));
        if (buffer != (uint)0)
        {
            free((void*)buffer);
        }
    }

    /// <summary>
    /// Frees the offset-16 buffer, then deletes the element itself only when bit 0 of flags is set.
    /// With flags 0 the storage stays for the caller; with flags 1 the returned pointer no longer
    /// refers to live memory.
    /// </summary>
    internal static unsafe void* ReleaseLayerInfo(CZwLayerInfo* info, uint flags)
    {
        uint buffer = (uint)(*(int*)((byte*)info + 16));
        if (buffer != (uint)0)
        {
            free((void*)buffer);
        }
        if ((flags & 1u) != (uint)0)
        {
            delete((void*)info);
        }
        return (void*)info;
    }

    /// <summary>
    /// The pointer in the element's first word is freed with no zero check, unlike the layer info
    /// helpers.
    /// </summary>
    internal static unsafe void FreeLayerStateComboInfo(CZwLayerStateComboInfo* info)
    {
        free((void*)*(int*)info);
    }

    /// <summary>
    /// Sets up a layer-state combo context. Word 0 is cleared, the proxy at 4 stays zero until
    /// SetLayerStateComboProxy, the combo object goes to 8, 12 gets 0 and 16 gets -1. The bytes at
    /// 24 to 26 get 0, 1 and 0, and the vector at 28 starts empty; GetLayerStateComboVector exposes
    /// it and DestroyLayerStateComboExecCtx tears it down.
    /// </summary>
    internal static unsafe CZwLayerStateComboExecCtx* InitLayerStateComboExecCtx(CZwLayerStateComboExecCtx* ctx, void* LayerStateComboObj)
    {
        *(int*)ctx = 0;
        *(int*)((byte*)ctx + 4) = 0;
        *(int*)((byte*)ctx + 8) = (int)LayerStateComboObj;
        *(int*)((byte*)ctx + 12) = 0;
        *(int*)((byte*)ctx + 16) = -1;
        *((sbyte*)((byte*)ctx + 24)) = 0;
        *((sbyte*)((byte*)ctx + 25)) = 1;
        *((sbyte*)((byte*)ctx + 26)) = 0;
        std.qd* states = (std.qd*)((byte*)ctx + 28);
        *(int*)states = 0;
        *(int*)((byte*)states + 4) = 0;
        *(int*)((byte*)states + 8) = 0;
        return ctx;
    }

    /// <summary>
    /// Returns the address of the embedded vector at offset 28, so changes made through it change
    /// the context.
    /// </summary>
    internal static unsafe std.qd* GetLayerStateComboVector(CZwLayerStateComboExecCtx* ctx)
    {
        return (std.qd*)((byte*)ctx + 28);
    }

    /// <summary>
    /// Stores the proxy at offset 4, the slot InitLayerStateComboExecCtx left zero and
    /// GetLayerStateComboProxy reads.
    /// </summary>
    internal static unsafe void SetLayerStateComboProxy(CZwLayerStateComboExecCtx* ctx, void* pProxy)
    {
        *(int*)((byte*)ctx + 4) = (int)pProxy;
    }

    internal static unsafe void* GetLayerStateComboProxy(CZwLayerStateComboExecCtx* ctx)
    {
        return (void*)*(int*)((byte*)ctx + 4);
    }

    internal static unsafe CZwLayerStateInfoCtxWrapper.enumOper GetLayerStateOper(CZwLayerStateInfoCtxWrapper* wrapper)
    {
        CZwLayerStateInfoCtxWrapper.enumOper oper = GetLayerStateInfoCtx((LayerStateHandle*)((byte*)wrapper + 4)).getOper();
        return oper;
    }

    internal static unsafe void* GetLayerStateComboObject(CZwLayerStateInfoCtxWrapper* wrapper)
    {
        IntPtr comboObject = GetLayerStateInfoCtx((LayerStateHandle*)((byte*)wrapper + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal static unsafe void* GetLayerStateComboProxyFromInfo(CZwLayerStateInfoCtxWrapper* wrapper)
    {
        IntPtr proxy = GetLayerStateInfoCtx((LayerStateHandle*)((byte*)wrapper + 4)).comboProxy();
        return proxy.ToPointer();
    }

    internal static unsafe void SetLayerStateComboProxyFromInfo(CZwLayerStateInfoCtxWrapper* wrapper, void* pProxy)
    {
        IntPtr proxy = new IntPtr(pProxy);
        GetLayerStateInfoCtx((LayerStateHandle*)((byte*)wrapper + 4)).setComboProxy(proxy);
    }

    /// <summary>
    /// Releases only the embedded vector at offset 28; the proxy and combo object pointers are left
    /// untouched.
    /// </summary>
    internal static unsafe void DestroyLayerStateComboExecCtx(CZwLayerStateComboExecCtx* ctx)
    {
        DestroyLayerStateComboVector((std.qd*)((byte*)ctx + 28));
    }

    internal static unsafe std.qd* InitLayerStateComboVector(std.qd* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    internal static unsafe void DestroyLayerStateComboVectorWrapper(std.qd* vector)
    {
        DestroyLayerStateComboVector(vector);
    }

    /// <summary>
    /// Count is word 4 minus word 0, shifted right by 2 for 4-byte elements: a 12-byte span gives
    /// 3.
    /// </summary>
    internal static unsafe uint LayerStateComboVectorSize(std.qd* vector)
    {
        return (uint)(*(int*)((byte*)vector + 4) - *(int*)vector >> 2);
    }

    /// <summary>
    /// Returns the address of element _Pos, base plus 4 per index: _Pos 2 gives base + 8. Callers
    /// must keep _Pos below LayerStateComboVectorSize, since nothing here checks it.
    /// </summary>
    internal static unsafe CZwLayerStateComboInfo* GetLayerStateComboAt(std.qd* vector, uint _Pos)
    {
        return (CZwLayerStateComboInfo*)((int)(_Pos * 4u) + *(int*)vector);
    }

    /// <summary>
    /// Follows the DestroyLayerInfoVector pattern in 4-byte steps. Each element's single pointer is
    /// freed through FreeLayerStateComboElement, then the block is deleted and the three words
    /// zeroed.
    /// </summary>
    internal static unsafe void DestroyLayerStateComboVector(std.qd* vector)
    {
        if (*(int*)vector != 0)
        {
            cmg((std._Container_base0*)vector);
            CZwLayerStateComboInfo* current;
            CZwLayerStateComboInfo* last;
            last = (CZwLayerStateComboInfo*)*(int*)((byte*)vector + 4);
            current = (CZwLayerStateComboInfo*)*(int*)vector;
            if ((int)current != (int)last)
            {
                std.qd* allocator = (std.qd*)((byte*)vector + 12);
                do
                {
                    FreeLayerStateComboElement((std.EmptyStateE*)allocator, current);
                    current = (CZwLayerStateComboInfo*)((byte*)current + 4);
                }
                while ((int)current != (int)last);
            }
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    internal static unsafe std.rj* InitLayerStateComboAllocator(std.rj* allocator, std.EmptyStateE* _Al)
    {
        *(int*)allocator = 0;
        *(int*)((byte*)allocator + 4) = 0;
        *(int*)((byte*)allocator + 8) = 0;
        return allocator;
    }

    internal static unsafe void ReleaseLayerStateComboAllocator(std.rj* allocator)
    {
    }

    internal static unsafe std.EmptyStateE* IdentityLayerStateComboAllocator(std.EmptyStateE* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Walks _First to _Last in 4-byte steps, freeing the pointer each element holds; nothing is
    /// added to the vector.
    /// </summary>
    internal static unsafe void AppendLayerStateComboRange(std.qd* vector, CZwLayerStateComboInfo* _First, CZwLayerStateComboInfo* _Last)
    {
        CZwLayerStateComboInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            std.qd* allocator = (std.qd*)((byte*)vector + 12);
            do
            {
                FreeLayerStateComboElement((std.EmptyStateE*)allocator, current);
                current = (CZwLayerStateComboInfo*)((byte*)current + 4);
            }
            while ((int)current != (int)_Last);
        }
    }

    /// <summary>
    /// Deletes the block as one allocation; count is not read.
    /// </summary>
    internal static unsafe void DeallocateLayerStateCombo(std.EmptyStateE* allocator, CZwLayerStateComboInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal static unsafe void DestroyLayerStateComboRange(CZwLayerStateComboInfo* _First, CZwLayerStateComboInfo* _Last, std.EmptyStateE* _Al)
    {
        CZwLayerStateComboInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            do
            {
                FreeLayerStateComboElement(_Al, current);
                current = (CZwLayerStateComboInfo*)((byte*)current + 4);
            }
            while ((int)current != (int)_Last);
        }
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag MakeUnusedStateComboTag(CZwLayerStateComboInfo* first, CZwLayerStateComboInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag tag = default(std._Nonscalar_ptr_iterator_tag);
        return tag;
    }

    internal static unsafe void DestroyLayerStateComboRangeTagged(CZwLayerStateComboInfo* _First, CZwLayerStateComboInfo* _Last, std.EmptyStateE* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        if ((int)_First != (int)_Last)
        {
            do
            {
                FreeLayerStateComboElement(_Al, _First);
                _First = (CZwLayerStateComboInfo*)((byte*)_First + 4);
            }
            while ((int)_First != (int)_Last);
        }
    }

    /// <summary>
    /// Frees the pointer in the element's only word, with no check for zero.
    /// </summary>
    internal static unsafe void FreeLayerStateComboElement(std.EmptyStateE* _Alval, CZwLayerStateComboInfo* _Pdest)
    {
        free((void*)*(int*)_Pdest);
    }

    internal static unsafe void FreeLayerStateComboAlloc(std.EmptyStateE* allocator, CZwLayerStateComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    internal static unsafe void FreeLayerStateComboData(CZwLayerStateComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    /// <summary>
    /// Frees the held pointer, then deletes the element itself when bit 0 of flags is set. The
    /// pointer passed in is returned either way.
    /// </summary>
    internal static unsafe void* ReleaseLayerStateCombo(CZwLayerStateComboInfo* info, uint flags)
    {
        free((void*)*(int*)info);
        if ((flags & 1u) != (uint)0)
        {
            delete((void*)info);
        }
        return (void*)info;
    }

    /// <summary>
    /// Clears a 24-byte line-type entry: the byte at 0, the 8-byte value at 8, the buffer pointer
    /// at 16 that FreeLtypeInfo frees, and the word at 20. Bytes 1 to 7 are not written.
    /// </summary>
    internal static unsafe CZwLtypeInfo* InitLtypeInfo(CZwLtypeInfo* info)
    {
        *((sbyte*)info) = 0;
        *(long*)((byte*)info + 8) = 0L;
        *(int*)((byte*)info + 16) = 0;
        *(int*)((byte*)info + 20) = 0;
        return info;
    }

    internal static unsafe void FreeLtypeInfo(CZwLtypeInfo* info)
    {
        free((void*)*(int*)((byte*)info + 16));
    }

    /// <summary>
    /// Reads the current selection from the managed line-type context reached through the handle at
    /// wrapper offset 4; SetLtypeCurSel writes through the same context.
    /// </summary>
    internal static unsafe int GetLtypeCurSel(CZwLtypeInfoCtxWrapper* wrapper)
    {
        int curSel = GetLtypeContext((LinetypeInfoHandle*)((byte*)wrapper + 4)).curSel();
        return curSel;
    }

    internal static unsafe void SetLtypeCurSel(CZwLtypeInfoCtxWrapper* wrapper, int nCurSel)
    {
        GetLtypeContext((LinetypeInfoHandle*)((byte*)wrapper + 4)).setCurSel(nCurSel);
    }

    internal static unsafe CZwLtypeInfoCtxWrapper.enumOper GetLtypeOper(CZwLtypeInfoCtxWrapper* wrapper)
    {
        CZwLtypeInfoCtxWrapper.enumOper oper = GetLtypeContext((LinetypeInfoHandle*)((byte*)wrapper + 4)).ltypeOper();
        return oper;
    }

    internal static unsafe void* GetLtypeObject(CZwLtypeInfoCtxWrapper* wrapper)
    {
        IntPtr ltypeObject = GetLtypeContext((LinetypeInfoHandle*)((byte*)wrapper + 4)).ltypeObject();
        return ltypeObject.ToPointer();
    }

    internal static unsafe std.qa* InitLtypeInfoVector(std.qa* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    internal static unsafe void DestroyLtypeInfoVectorWrapper(std.qa* vector)
    {
        DestroyLtypeInfoVector(vector);
    }

    /// <summary>
    /// Count is word 4 minus word 0, over 24: a 72-byte span gives 3. LtypeInfoVectorCount measures
    /// to word 8 instead.
    /// </summary>
    internal static unsafe uint LtypeInfoVectorSize(std.qa* vector)
    {
        return (uint)((*(int*)((byte*)vector + 4) - *(int*)vector) / 24);
    }

    /// <summary>
    /// Element _Pos sits _Pos * 24 bytes past word 0, so _Pos 2 gives base + 48.
    /// GetLtypeInfoAtIndex computes the same, and neither checks the index.
    /// </summary>
    internal static unsafe CZwLtypeInfo* GetLtypeInfoAt(std.qa* vector, uint _Pos)
    {
        return (CZwLtypeInfo*)((int)(_Pos * 24u) + *(int*)vector);
    }

    internal static unsafe CZwLtypeInfo* GetLtypeInfoAtIndex(std.qa* vector, uint _Pos)
    {
        return (CZwLtypeInfo*)((int)(_Pos * 24u) + *(int*)vector);
    }

    /// <summary>
    /// The word at handle holds a GCHandle value, which is turned back into the handle and its
    /// target cast to ZwLtypeInfoCtx. A target of another type throws InvalidCastException, and a
    /// zero word makes the conversion throw InvalidOperationException.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe nmZwExchangeData.ZwLtypeInfoCtx GetLtypeContext(LinetypeInfoHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr((void*)(*(int*)handle));
        return (nmZwExchangeData.ZwLtypeInfoCtx)gcHandle.Target;
    }

    internal static unsafe std.rc* GetLtypeVectorFirst(std.qa* vector, std.rc* iterator)
    {
        *(int*)iterator = *(int*)vector;
        return iterator;
    }

    internal static unsafe std.rc* GetLtypeVectorLast(std.qa* vector, std.rc* iterator)
    {
        *(int*)iterator = *(int*)((byte*)vector + 4);
        return iterator;
    }

    /// <summary>
    /// Same teardown as DestroyLayerInfoVector, with 24-byte steps and FreeLtypeInfoBuffer called
    /// for each entry.
    /// </summary>
    internal static unsafe void DestroyLtypeInfoVector(std.qa* vector)
    {
        if (*(int*)vector != 0)
        {
            cmg((std._Container_base0*)vector);
            CZwLtypeInfo* current;
            CZwLtypeInfo* last;
            last = (CZwLtypeInfo*)*(int*)((byte*)vector + 4);
            current = (CZwLtypeInfo*)*(int*)vector;
            if ((int)current != (int)last)
            {
                std.qa* allocator = (std.qa*)((byte*)vector + 12);
                do
                {
                    FreeLtypeInfoBuffer((std.EmptyStateB*)allocator, current);
                    current = (CZwLtypeInfo*)((byte*)current + 24);
                }
                while ((int)current != (int)last);
            }
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    internal static unsafe std.rd* InitLtypeInfoAllocator(std.rd* allocator, std.EmptyStateB* _Al)
    {
        *(int*)allocator = 0;
        *(int*)((byte*)allocator + 4) = 0;
        *(int*)((byte*)allocator + 8) = 0;
        return allocator;
    }

    internal static unsafe void ReleaseLtypeInfoAllocator(std.rd* allocator)
    {
    }

    internal static unsafe std.EmptyStateB* IdentityLtypeInfoAllocator(std.EmptyStateB* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Unlike LtypeInfoVectorSize, measures the span to word 8: 240 bytes gives 10.
    /// GetLtypeGrowCapacity uses this same span.
    /// </summary>
    internal static unsafe uint LtypeInfoVectorCount(std.qa* vector)
    {
        return (uint)((*(int*)((byte*)vector + 8) - *(int*)vector) / 24);
    }

    internal static unsafe uint LtypeInfoVectorMaxSize(std.qa* vector)
    {
        return (uint)178956970;
    }

    internal static unsafe void AppendLtypeInfoRange(std.qa* vector, CZwLtypeInfo* _First, CZwLtypeInfo* _Last)
    {
        CZwLtypeInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            std.qa* allocator = (std.qa*)((byte*)vector + 12);
            do
            {
                FreeLtypeInfoBuffer((std.EmptyStateB*)allocator, current);
                current = (CZwLtypeInfo*)((byte*)current + 24);
            }
            while ((int)current != (int)_Last);
        }
    }

    /// <summary>
    /// Same growth rule as GetLayerInfoGrowCapacity, with 24-byte entries and the line-type cap.
    /// For 8 entries, half is 4 and grown is 12, so a request for 5 still returns 12.
    /// </summary>
    internal static unsafe uint GetLtypeGrowCapacity(std.qa* vector, uint _Count)
    {
        uint grown;
        uint size = (uint)((*(int*)((byte*)vector + 8) - *(int*)vector) / 24);
        uint half = size >> 1;
        // When cap minus half is below size, adding half would exceed the cap, so grown is 0 and
        // the result becomes _Count.
        if ((uint)178956970 - half < size)
        {
            grown = 0u;
        }
        else
        {
            grown = half + size;
        }
        uint capacity = grown;
        if (grown < _Count)
        {
            capacity = _Count;
        }
        return capacity;
    }

    /// <summary>
    /// Deletes the block as one allocation; count and the allocator are not read.
    /// </summary>
    internal static unsafe void DeallocateLtypeInfo(std.EmptyStateB* allocator, CZwLtypeInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal static unsafe std.rc* MakeLtypeInfoIterator(std.rc* iterator, CZwLtypeInfo* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)iterator = (int)_Parg;
        return iterator;
    }

    /// <summary>
    /// Moves by whole 24-byte entries: an _Off of 2 adds 48 bytes.
    /// </summary>
    internal static unsafe std.rc* OffsetLtypeInfoIterator(std.rc* iterator, int _Off)
    {
        *(int*)iterator = *(int*)iterator + _Off * 24;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool LtypeInfoIteratorNotEqual(std.oo* left, std.oo* _Right)
    {
        return *(int*)left != *(int*)_Right;
    }

    /// <summary>
    /// Allocation is delegated to bvu with the count and a 0 second argument.
    /// </summary>
    internal static unsafe CZwLtypeInfo* AllocateLtypeInfos(std.EmptyStateB* allocator, uint _Count)
    {
        return bvu(_Count, 0);
    }

    internal static unsafe uint LtypeInfoMaxAllocCount(std.EmptyStateB* allocator)
    {
        return (uint)178956970;
    }

    internal static unsafe std.oo* MakeLtypeInfoConstIterator(std.oo* iterator, CZwLtypeInfo* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)iterator = (int)_Parg;
        return iterator;
    }

    internal static unsafe std.oo* OffsetLtypeInfoConstIterator(std.oo* iterator, int _Off)
    {
        *(int*)iterator = *(int*)iterator + _Off * 24;
        return iterator;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool LtypeInfoConstIteratorEquals(std.oo* left, std.oo* _Right)
    {
        return *(int*)left == *(int*)_Right;
    }

    internal static unsafe void ReleaseLtypeInfoIterator(std.oo* iterator, std.oo* other)
    {
    }

    /// <summary>
    /// Hands the fill to bvx with a default tag and 0.
    /// </summary>
    internal static unsafe void UninitLtypeInfoFill(CZwLtypeInfo* _First, uint _Count, CZwLtypeInfo* _Pval, std.EmptyStateB* _Al)
    {
        std._Nonscalar_ptr_iterator_tag source = default(std._Nonscalar_ptr_iterator_tag);
        std._Nonscalar_ptr_iterator_tag tag = source;
        bvx(_First, _Count, _Pval, _Al, 0, tag);
    }

    /// <summary>
    /// Forwards to bwc with the vector's offset-12 address as its allocator argument and returns
    /// bwc's result. UninitLtypeInfoCopy does the same with a caller-supplied allocator.
    /// </summary>
    internal static unsafe CZwLtypeInfo* UninitLtypeInfoCopyFromIter(std.qa* vector, CZwLtypeInfo* _First, CZwLtypeInfo* _Last, CZwLtypeInfo* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag source = default(std._Nonscalar_ptr_iterator_tag);
        std._Nonscalar_ptr_iterator_tag tag = source;
        return bwc(_First, _Last, _Ptr, (std.EmptyStateB*)((byte*)vector + 12), 0, tag);
    }

    internal static unsafe void DestroyLtypeInfoRange(CZwLtypeInfo* _First, CZwLtypeInfo* _Last, std.EmptyStateB* _Al)
    {
        CZwLtypeInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            do
            {
                FreeLtypeInfoBuffer(_Al, current);
                current = (CZwLtypeInfo*)((byte*)current + 24);
            }
            while ((int)current != (int)_Last);
        }
    }

    internal static unsafe CZwLtypeInfo* NullLtypeInfoPointer(CZwLtypeInfo* info)
    {
        return null;
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag MakeUnusedLtypeTag(CZwLtypeInfo* first, CZwLtypeInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag tag = default(std._Nonscalar_ptr_iterator_tag);
        return tag;
    }

    internal static unsafe CZwLtypeInfo* UninitLtypeInfoCopy(CZwLtypeInfo* _First, CZwLtypeInfo* _Last, CZwLtypeInfo* _Dest, std.EmptyStateB* _Al)
    {
        std._Nonscalar_ptr_iterator_tag source = default(std._Nonscalar_ptr_iterator_tag);
        std._Nonscalar_ptr_iterator_tag tag = source;
        return bwc(_First, _Last, _Dest, _Al, 0, tag);
    }

    /// <summary>
    /// The tag only selects this overload; each 24-byte entry's buffer is freed as _First advances
    /// to _Last.
    /// </summary>
    internal static unsafe void DestroyLtypeInfoRangeTagged(CZwLtypeInfo* _First, CZwLtypeInfo* _Last, std.EmptyStateB* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        if ((int)_First != (int)_Last)
        {
            do
            {
                FreeLtypeInfoBuffer(_Al, _First);
                _First = (CZwLtypeInfo*)((byte*)_First + 24);
            }
            while ((int)_First != (int)_Last);
        }
    }

    /// <summary>
    /// Frees the offset-16 buffer of a line-type entry without the zero check FreeLayerInfoBuffer
    /// makes. An entry from InitLtypeInfo holds zero there.
    /// </summary>
    internal static unsafe void FreeLtypeInfoBuffer(std.EmptyStateB* _Alval, CZwLtypeInfo* _Pdest)
    {
        free((void*)*(int*)((byte*)_Pdest + 16));
    }

    internal static unsafe CZwLtypeInfo* IdentityLtypeInfo(CZwLtypeInfo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void FreeLtypeInfoBufferAlloc(std.EmptyStateB* allocator, CZwLtypeInfo* _Ptr)
    {
        free((void*)*(int*)((byte*)_Ptr + 16));
    }

    internal static unsafe CZwLtypeInfo* IdentityLtypeInfoPtr(CZwLtypeInfo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe void FreeLtypeInfoData(CZwLtypeInfo* _Ptr)
    {
        free((void*)*(int*)((byte*)_Ptr + 16));
    }

    /// <summary>
    /// Frees the offset-16 buffer, then deletes the entry itself when bit 0 of flags is set. The
    /// same address is returned either way.
    /// </summary>
    internal static unsafe void* ReleaseLtypeInfo(CZwLtypeInfo* info, uint flags)
    {
        free((void*)*(int*)((byte*)info + 16));
        if ((flags & 1u) != (uint)0)
        {
            delete((void*)info);
        }
        return (void*)info;
    }

    /// <summary>
    /// Clears both words of the item; the second word is the one ReleaseComboProxyItemData deletes.
    /// </summary>
    internal static unsafe ZwLWComboProxy.ItemData* InitComboProxyItemData(ZwLWComboProxy.ItemData* item)
    {
        *(int*)item = 0;
        *(int*)((byte*)item + 4) = 0;
        return item;
    }

    /// <summary>
    /// Deletes the object at offset 4 only when it is non-zero, so a freshly initialised item
    /// releases nothing.
    /// </summary>
    internal static unsafe void ReleaseComboProxyItemData(ZwLWComboProxy.ItemData* item)
    {
        uint data = (uint)(*(int*)((byte*)item + 4));
        if (data != (uint)0)
        {
            delete((void*)data);
        }
    }

    /// <summary>
    /// The wrapper is not read; zwDestroyLWComboProxy is called with no arguments.
    /// </summary>
    internal static unsafe void DestroyLWeightComboProxy(CZwLWeightInfoCtxWrapper* wrapper)
    {
        zwDestroyLWComboProxy();
    }

    /// <summary>
    /// Reads the GCHandle value stored in the first word of holder and casts its target to
    /// ZwLWInfoCtx.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe ZwRibbonData.ZwLWInfoCtx GetLWInfoContext(LWInfoHolder* holder)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr((void*)(*(int*)holder));
        return (ZwRibbonData.ZwLWInfoCtx)gcHandle.Target;
    }

    /// <summary>
    /// The wrapper pointer itself is treated as the handle holder, at offset 0 rather than the
    /// offset 4 the other wrappers use. The first two SendMessage arguments are null, and the
    /// message type and both parameters are forwarded.
    /// </summary>
    internal static unsafe void SendRibbonMessage(ZwMessageCenterWrapper* wrapper, ZwRibbonBase.MsgType eType, object wparam, object lparam)
    {
        GetWpfMessageCenter((GcHandleHolder*)wrapper).SendMessage((object)null, (object)null, eType, wparam, lparam);
    }

    /// <summary>
    /// Same handle-to-object step as GetLtypeContext, casting the target to CWpfMessageCenter.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe ZwRibbonBase.CWpfMessageCenter GetWpfMessageCenter(GcHandleHolder* holder)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr((void*)(*(int*)holder));
        return (ZwRibbonBase.CWpfMessageCenter)gcHandle.Target;
    }

    /// <summary>
    /// Frees the pointer in the element's first word; these elements are 8 bytes, as the destroy
    /// loops step.
    /// </summary>
    internal static unsafe void FreeMLeaderStyleComboInfo(CZwMLeaderStyleComboInfo* info)
    {
        free((void*)*(int*)info);
    }

    /// <summary>
    /// Same layout as InitLayerComboExecCtx, except that the proxy at offset 4 starts zero and is
    /// set later through SetMLeaderStyleComboProxy. The combo object goes to 8, and the style
    /// vector at 28 starts empty.
    /// </summary>
    internal static unsafe CZwMLeaderStyleComboExecCtx* InitMLeaderStyleComboExecCtx(CZwMLeaderStyleComboExecCtx* ctx, void* colorComboObj)
    {
        *(int*)ctx = 0;
        *(int*)((byte*)ctx + 4) = 0;
        *(int*)((byte*)ctx + 8) = (int)colorComboObj;
        *(int*)((byte*)ctx + 12) = -1;
        *((sbyte*)((byte*)ctx + 20)) = 0;
        *((sbyte*)((byte*)ctx + 21)) = 1;
        *(int*)((byte*)ctx + 24) = 0;
        std.MLeaderStyleComboInfoVector* styles = (std.MLeaderStyleComboInfoVector*)((byte*)ctx + 28);
        *(int*)styles = 0;
        *(int*)((byte*)styles + 4) = 0;
        *(int*)((byte*)styles + 8) = 0;
        return ctx;
    }

    internal static unsafe void SetMLeaderStyleComboProxy(CZwMLeaderStyleComboExecCtx* ctx, void* pProxy)
    {
        *(int*)((byte*)ctx + 4) = (int)pProxy;
    }

    internal static unsafe void* GetMLeaderStyleComboProxy(CZwMLeaderStyleComboExecCtx* ctx)
    {
        return (void*)*(int*)((byte*)ctx + 4);
    }

    /// <summary>
    /// Returns the operation read from the managed multileader style context found through the
    /// handle at wrapper offset 4.
    /// </summary>
    internal static unsafe ZwMLeaderStyleInfoCtxWrapper.enumOper GetMLeaderStyleOper(ZwMLeaderStyleInfoCtxWrapper* wrapper)
    {
        ZwMLeaderStyleInfoCtxWrapper.enumOper oper = GetMLeaderStyleInfoCtx((GcHandleTag*)((byte*)wrapper + 4)).getOper();
        return oper;
    }

    internal static unsafe void* GetMLeaderStyleComboObject(ZwMLeaderStyleInfoCtxWrapper* wrapper)
    {
        IntPtr comboObject = GetMLeaderStyleInfoCtx((GcHandleTag*)((byte*)wrapper + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal static unsafe void* GetMLeaderStyleComboProxyFromInfo(ZwMLeaderStyleInfoCtxWrapper* wrapper)
    {
        IntPtr proxy = GetMLeaderStyleInfoCtx((GcHandleTag*)((byte*)wrapper + 4)).comboProxy();
        return proxy.ToPointer();
    }

    internal static unsafe void SetMLeaderStyleComboProxyFromInfo(ZwMLeaderStyleInfoCtxWrapper* wrapper, void* pProxy)
    {
        IntPtr proxy = new IntPtr(pProxy);
        GetMLeaderStyleInfoCtx((GcHandleTag*)((byte*)wrapper + 4)).setComboProxy(proxy);
    }

    internal static unsafe std.MLeaderStyleComboInfoVector* InitMLeaderStyleComboVector(std.MLeaderStyleComboInfoVector* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    internal static unsafe void DestroyMLeaderStyleComboVectorWrapper(std.MLeaderStyleComboInfoVector* vector)
    {
        DestroyMLeaderStyleComboVector(vector);
    }

    /// <summary>
    /// Teardown in 8-byte steps, calling ReleaseLeaderStyleAt on each element before deleting the
    /// block and zeroing all three words.
    /// </summary>
    internal static unsafe void DestroyMLeaderStyleComboVector(std.MLeaderStyleComboInfoVector* vector)
    {
        if (*(int*)vector != 0)
        {
            cmg((std._Container_base0*)vector);
            CZwMLeaderStyleComboInfo* current;
            CZwMLeaderStyleComboInfo* last;
            last = (CZwMLeaderStyleComboInfo*)*(int*)((byte*)vector + 4);
            current = (CZwMLeaderStyleComboInfo*)*(int*)vector;
            if ((int)current != (int)last)
            {
                std.MLeaderStyleComboInfoVector* allocator = (std.MLeaderStyleComboInfoVector*)((byte*)vector + 12);
                do
                {
                    ReleaseLeaderStyleAt((std.EmptyStateJ*)allocator, current);
                    current = (CZwMLeaderStyleComboInfo*)((byte*)current + 8);
                }
                while ((int)current != (int)last);
            }
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    internal static unsafe std.rp* InitMLeaderStyleComboAllocator(std.rp* allocator, std.EmptyStateJ* _Al)
    {
        *(int*)allocator = 0;
        *(int*)((byte*)allocator + 4) = 0;
        *(int*)((byte*)allocator + 8) = 0;
        return allocator;
    }

    internal static unsafe void ReleaseMLeaderStyleComboAllocator(std.rp* allocator)
    {
    }

    internal static unsafe std.EmptyStateJ* IdentityMLeaderStyleAllocator(std.EmptyStateJ* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Walks _First to _Last in 8-byte steps, releasing each element through ReleaseLeaderStyleAt;
    /// nothing is added to the vector.
    /// </summary>
    internal static unsafe void AppendMLeaderStyleComboRange(std.MLeaderStyleComboInfoVector* vector, CZwMLeaderStyleComboInfo* _First, CZwMLeaderStyleComboInfo* _Last)
    {
        CZwMLeaderStyleComboInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            std.MLeaderStyleComboInfoVector* allocator = (std.MLeaderStyleComboInfoVector*)((byte*)vector + 12);
            do
            {
                ReleaseLeaderStyleAt((std.EmptyStateJ*)allocator, current);
                current = (CZwMLeaderStyleComboInfo*)((byte*)current + 8);
            }
            while ((int)current != (int)_Last);
        }
    }

    /// <summary>
    /// Deletes the block as one allocation; count is not read.
    /// </summary>
    internal static unsafe void DeallocateMLeaderStyleCombo(std.EmptyStateJ* allocator, CZwMLeaderStyleComboInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Releases each 8-byte element from _First up to _Last and leaves the element storage
    /// allocated.
    /// </summary>
    internal static unsafe void DestroyMLeaderStyleComboRange(CZwMLeaderStyleComboInfo* _First, CZwMLeaderStyleComboInfo* _Last, std.EmptyStateJ* _Al)
    {
        CZwMLeaderStyleComboInfo* current;
        current = _First;
        if ((int)_First != (int)_Last)
        {
            do
            {
                ReleaseLeaderStyleAt(_Al, current);
                current = (CZwMLeaderStyleComboInfo*)((byte*)current + 8);
            }
            while ((int)current != (int)_Last);
        }
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag MakeUnusedMLeaderTag(CZwMLeaderStyleComboInfo* first, CZwMLeaderStyleComboInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag tag = default(std._Nonscalar_ptr_iterator_tag);
        return tag;
    }

    /// <summary>
    /// The tag only picks this overload; each 8-byte element is released as _First advances to
    /// _Last.
    /// </summary>
    internal static unsafe void DestroyMLeaderStyleComboRangeTagged(CZwMLeaderStyleComboInfo* _First, CZwMLeaderStyleComboInfo* _Last, std.EmptyStateJ* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        if ((int)_First != (int)_Last)
        {
            do
            {
                ReleaseLeaderStyleAt(_Al, _First);
                _First = (CZwMLeaderStyleComboInfo*)((byte*)_First + 8);
            }
            while ((int)_First != (int)_Last);
        }
    }
}
