/*
 * Manages native storage for several combo-box record kinds (leader style, shade mode, table
 * style, text size, text style, UCS and view list) by reading and writing fixed byte offsets, with
 * every pointer held as a 32-bit int. Each exec-context initializer zeroes its fields, stores the
 * combo object (and for shade mode the proxy) and sets one field to -1. It also empties an
 * embedded vector of three words, whose first two are the start and end that the clear routines
 * walk. Each clear routine steps from start to end at a fixed entry size, frees every entry's
 * owned buffers, deletes the block with delete and zeroes all three words. Wrapper accessors
 * resolve a managed context through the handle stored at offset 4 of the wrapper and forward to
 * it. For text size, the native strings are parsed into a managed record list.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Security;
using nmZwExchangeData;

internal partial class Module1
{
    /// <summary>
    /// Frees the buffer whose address is stored in the first four bytes of the leader-style entry.
    /// The entry's own memory is left in place.
    /// </summary>
    internal unsafe static void ReleaseLeaderStyleAt(std.EmptyStateJ* _Alval, CZwMLeaderStyleComboInfo* _Pdest)
    {
        free((void*)*(int*)_Pdest);
    }

    internal unsafe static void ReleaseLeaderStyleSlot(std.EmptyStateJ* self, CZwMLeaderStyleComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    /// <summary>
    /// Same release as ReleaseLeaderStyleAt, for callers that hold no allocator.
    /// </summary>
    internal unsafe static void ReleaseLeaderStyle(CZwMLeaderStyleComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    /// <summary>
    /// Frees the entry's inner buffer first. Bit 0 of flags then decides whether the entry block
    /// itself is deleted: flags 1 frees both, while flags 0 frees only the inner buffer, as for an
    /// entry that lives inside other storage. It returns self either way, so after flags 1 the
    /// returned pointer no longer refers to live memory.
    /// </summary>
    internal unsafe static void* DeleteLeaderStyle(CZwMLeaderStyleComboInfo* self, uint flags)
    {
        free((void*)*(int*)self);
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return self;
    }

    internal unsafe static void RegisterAtExitCleanup()
    {
        // Takes the address of RunAtExitCleanup as an unmanaged function pointer and hands it to
        // _atexit_m, so the cleanup runs when that exit list is processed rather than now.
        _atexit_m((delegate*<void>)(&RunAtExitCleanup));
    }

    /// <summary>
    /// A shade-mode item owns two separate buffers, at offsets 0 and 4. Both are freed, and the
    /// item block itself is not.
    /// </summary>
    internal unsafe static void ReleaseShadeModeItem(CZwShadeModeComboInfo* self)
    {
        free((void*)*(int*)self);
        free((void*)*(int*)((nint)self + 4));
    }

    /// <summary>
    /// Layout written here: 0 is zeroed, 4 holds the proxy, 8 the combo object, 12 starts at -1,
    /// the byte at 16 is 0 and the byte at 17 is 1. The vector starts at 20. Unlike the
    /// table-style, text-size and text-style contexts, this one receives its proxy at construction.
    /// </summary>
    internal unsafe static CZwShadeModeExecCtx* InitShadeModeExecContext(CZwShadeModeExecCtx* self, void* ShadeModeObj, void* pComboProxy)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = (int)pComboProxy;
        *(int*)((nint)self + 8) = (int)ShadeModeObj;
        *(int*)((nint)self + 12) = -1;
        *(sbyte*)((nint)self + 16) = 0;
        *(sbyte*)((nint)self + 17) = 1;
        // Zeroing the three vector words gives an empty vector, which ClearShadeModeVector and
        // ResetShadeModeRecords later recognise by a zero start.
        std.ShadeModeComboInfoVector* records = (std.ShadeModeComboInfoVector*)((nint)self + 20);
        *(int*)records = 0;
        *(int*)((nint)records + 4) = 0;
        *(int*)((nint)records + 8) = 0;
        // Returns self so the caller can use the result like a constructed object.
        return self;
    }

    internal unsafe static void* GetShadeModeComboProxy(CZwShadeModeExecCtx* self)
    {
        // Reads the proxy pointer that InitShadeModeExecContext stored at offset 4.
        return (void*)*(int*)((nint)self + 4);
    }

    internal unsafe static ZwShadeModeInfoCtxWrapper.enumOper GetShadeModeOperation(ZwShadeModeInfoCtxWrapper* self)
    {
        // The wrapper keeps a handle at offset 4. Each call resolves it again through
        // GetShadeModeInfoCtx rather than caching the context.
        var result = GetShadeModeInfoCtx((GcHandleRef*)((nint)self + 4));
        return result.getOper();
    }

    internal unsafe static void* GetShadeModeComboObject(ZwShadeModeInfoCtxWrapper* self)
    {
        // The managed context hands back an IntPtr, which is turned into a raw pointer for native
        // callers.
        IntPtr comboObject = GetShadeModeInfoCtx((GcHandleRef*)((nint)self + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal unsafe static void* GetShadeModeInfoProxy(ZwShadeModeInfoCtxWrapper* self)
    {
        IntPtr comboProxy = GetShadeModeInfoCtx((GcHandleRef*)((nint)self + 4)).comboProxy();
        return comboProxy.ToPointer();
    }

    internal unsafe static void SetShadeModeComboProxy(ZwShadeModeInfoCtxWrapper* self, void* pProxy)
    {
        // The proxy is stored in the managed context only. The native exec context's offset 4 is
        // not updated by this call.
        IntPtr proxy = new IntPtr(pProxy);
        var result = GetShadeModeInfoCtx((GcHandleRef*)((nint)self + 4));
        result.setComboProxy(proxy);
    }

    internal unsafe static void ResetShadeModeRecords(CZwShadeModeExecCtx* self)
    {
        // Empties the vector embedded at offset 20, freeing every entry's buffers. Afterwards the
        // context can be filled with new records.
        ClearShadeModeVector((std.ShadeModeComboInfoVector*)((nint)self + 20));
    }

    /// <summary>
    /// Puts the vector into its empty state without freeing anything. Use it only on fresh memory,
    /// since any existing block would be lost.
    /// </summary>
    internal unsafe static std.ShadeModeComboInfoVector* InitShadeModeVector(std.ShadeModeComboInfoVector* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeShadeModeVector(std.ShadeModeComboInfoVector* self)
    {
        // Disposal and clearing are the same operation for this vector.
        ClearShadeModeVector(self);
    }

    internal unsafe static void ClearShadeModeVector(std.ShadeModeComboInfoVector* self)
    {
        // A zero start means no block was ever allocated, so only the final reset of the three
        // words runs.
        if (*(int*)self != 0)
        {
            // OrphanAll on the container base runs before any entry is released.
            OrphanAll((std._Container_base0*)self);
            CZwShadeModeComboInfo* end = (CZwShadeModeComboInfo*)*(int*)((nint)self + 4);
            CZwShadeModeComboInfo* current = (CZwShadeModeComboInfo*)*(int*)self;
            // Entries are 12 bytes apart. For example, a start of 0x1000 and an end of 0x1024
            // visit entries at 0x1000, 0x100C and 0x1018, and the loop ends at 0x1024.
            while ((nint)current != (nint)end)
            {
                // The allocator object sits at offset 12 of the vector, right after the three
                // pointer words.
                std.EmptyStateH* allocator = (std.EmptyStateH*)((nint)self + 12);
                ReleaseShadeModeEntry(allocator, current);
                current = (CZwShadeModeComboInfo*)((nint)current + 12);
            }
            // The entries' buffers are released with free, while the block holding the entries is
            // released with delete. The two must stay paired this way.
            delete((void*)*(int*)self);
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
    }

    /// <summary>
    /// Sets the three words to zero. The allocator argument is not stored.
    /// </summary>
    internal unsafe static std.ShadeModeContainer* InitShadeModeContainer(std.ShadeModeContainer* self, std.EmptyStateH* _Al)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    /// <summary>
    /// Releases nothing; freeing is done by the matching vector clear routines.
    /// </summary>
    internal unsafe static void DisposeShadeModeContainer(std.ShadeModeContainer* self)
    {
    }

    /// <summary>
    /// Returns the allocator pointer unchanged.
    /// </summary>
    internal unsafe static std.EmptyStateH* GetShadeModeAllocator(std.EmptyStateH* self)
    {
        return self;
    }

    /// <summary>
    /// Releases the buffers of entries in [_First, _Last) at a 12-byte stride, but neither deletes
    /// the block nor moves the vector's end. The caller must adjust those. Equal pointers make this
    /// a no-op.
    /// </summary>
    internal unsafe static void DestroyShadeModeRange(std.ShadeModeComboInfoVector* self, CZwShadeModeComboInfo* _First, CZwShadeModeComboInfo* _Last)
    {
        while ((nint)_First != (nint)_Last)
        {
            std.EmptyStateH* allocator = (std.EmptyStateH*)((nint)self + 12);
            ReleaseShadeModeEntry(allocator, _First);
            _First = (CZwShadeModeComboInfo*)((nint)_First + 12);
        }
    }

    /// <summary>
    /// Deletes the whole block at _Ptr in one call. The entries' buffers must already have been
    /// released by one of the range routines.
    /// </summary>
    internal unsafe static void DeallocateShadeModeItems(std.EmptyStateH* self, CZwShadeModeComboInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// Same walk as DestroyShadeModeRange, but the allocator is passed in instead of being found at
    /// offset 12 of a vector.
    /// </summary>
    internal unsafe static void DestroyShadeModeItemRange(CZwShadeModeComboInfo* _First, CZwShadeModeComboInfo* _Last, std.EmptyStateH* _Al)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseShadeModeEntry(_Al, _First);
            _First = (CZwShadeModeComboInfo*)((nint)_First + 12);
        }
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag GetShadeModeIteratorTag(CZwShadeModeComboInfo* first, CZwShadeModeComboInfo* last)
    {
        // The tag carries no data. It only selects the tagged overload of the range destroyer.
        std._Nonscalar_ptr_iterator_tag result = default(std._Nonscalar_ptr_iterator_tag);
        return result;
    }

    /// <summary>
    /// Behaves exactly like DestroyShadeModeItemRange. The tag argument does not change the walk.
    /// </summary>
    internal unsafe static void DestroyShadeModeItemRangeTagged(CZwShadeModeComboInfo* _First, CZwShadeModeComboInfo* _Last, std.EmptyStateH* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseShadeModeEntry(_Al, _First);
            _First = (CZwShadeModeComboInfo*)((nint)_First + 12);
        }
    }

    /// <summary>
    /// Frees both owned buffers of one 12-byte entry. The word at offset 8 is not treated as an
    /// owned pointer.
    /// </summary>
    internal unsafe static void ReleaseShadeModeEntry(std.EmptyStateH* _Alval, CZwShadeModeComboInfo* _Pdest)
    {
        free((void*)*(int*)_Pdest);
        free((void*)*(int*)((nint)_Pdest + 4));
    }

    internal unsafe static void ReleaseShadeModeEntryAt(std.EmptyStateH* self, CZwShadeModeComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
        free((void*)*(int*)((nint)_Ptr + 4));
    }

    internal unsafe static void ReleaseShadeModeEntryPtr(CZwShadeModeComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
        free((void*)*(int*)((nint)_Ptr + 4));
    }

    /// <summary>
    /// Frees both inner buffers, then deletes the entry block only when bit 0 of flags is set. It
    /// returns self either way.
    /// </summary>
    internal unsafe static void* DeleteShadeModeEntry(CZwShadeModeComboInfo* self, uint flags)
    {
        free((void*)*(int*)self);
        free((void*)*(int*)((nint)self + 4));
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return self;
    }

    /// <summary>
    /// A table-style item owns one buffer, at offset 0.
    /// </summary>
    internal unsafe static void ReleaseTableStyleItem(CZwTblStyleComboInfo* self)
    {
        free((void*)*(int*)self);
    }

    /// <summary>
    /// Layout written here: 0 and 4 are zeroed (4 is the proxy, set later), 8 holds the combo
    /// object, 12 starts at -1, the bytes at 20 and 21 are 0 and 1, and 24 is zeroed. The vector
    /// starts at 28.
    /// </summary>
    internal unsafe static CZwTblStyleComboExecCtx* InitTableStyleExecContext(CZwTblStyleComboExecCtx* self, void* colorComboObj)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = (int)colorComboObj;
        *(int*)((nint)self + 12) = -1;
        *(sbyte*)((nint)self + 20) = 0;
        *(sbyte*)((nint)self + 21) = 1;
        *(int*)((nint)self + 24) = 0;
        std.TableStyleVector* records = (std.TableStyleVector*)((nint)self + 28);
        *(int*)records = 0;
        *(int*)((nint)records + 4) = 0;
        *(int*)((nint)records + 8) = 0;
        return self;
    }

    /// <summary>
    /// The proxy starts at zero from InitTableStyleExecContext and only becomes non-null once this
    /// is called.
    /// </summary>
    internal unsafe static void SetTableStyleComboProxy(CZwTblStyleComboExecCtx* self, void* pProxy)
    {
        *(int*)((nint)self + 4) = (int)pProxy;
    }

    internal unsafe static void* GetTableStyleComboProxy(CZwTblStyleComboExecCtx* self)
    {
        return (void*)*(int*)((nint)self + 4);
    }

    internal unsafe static ZwTblStyleComboInfoCtxWrapper.enumOper GetTableStyleOperation(ZwTblStyleComboInfoCtxWrapper* self)
    {
        // The handle at offset 4 of the wrapper is resolved to the managed table-style context on
        // every call.
        var context = GetTblStyleInfoCtx((TableStyleComboHandle*)((nint)self + 4));
        return context.getOper();
    }

    internal unsafe static void* GetTableStyleComboObject(ZwTblStyleComboInfoCtxWrapper* self)
    {
        IntPtr comboObject = GetTblStyleInfoCtx((TableStyleComboHandle*)((nint)self + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal unsafe static void* GetTableStyleInfoProxy(ZwTblStyleComboInfoCtxWrapper* self)
    {
        IntPtr comboProxy = GetTblStyleInfoCtx((TableStyleComboHandle*)((nint)self + 4)).comboProxy();
        return comboProxy.ToPointer();
    }

    internal unsafe static void SetTableStyleInfoProxy(ZwTblStyleComboInfoCtxWrapper* self, void* pProxy)
    {
        // Updates only the managed context's proxy. The native exec context keeps its own copy at
        // offset 4.
        IntPtr proxy = new IntPtr(pProxy);
        var context = GetTblStyleInfoCtx((TableStyleComboHandle*)((nint)self + 4));
        context.setComboProxy(proxy);
    }

    /// <summary>
    /// Produces an empty vector. Calling it on a vector that owns a block would leave that block
    /// unreleased.
    /// </summary>
    internal unsafe static std.TableStyleVector* InitTableStyleVector(std.TableStyleVector* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeTableStyleVector(std.TableStyleVector* self)
    {
        ClearTableStyleVector(self);
    }

    internal unsafe static void ClearTableStyleVector(std.TableStyleVector* self)
    {
        // With a zero start, only the final reset runs.
        if (*(int*)self != 0)
        {
            OrphanAll((std._Container_base0*)self);
            CZwTblStyleComboInfo* end = (CZwTblStyleComboInfo*)*(int*)((nint)self + 4);
            CZwTblStyleComboInfo* current = (CZwTblStyleComboInfo*)*(int*)self;
            // Table-style entries are 8 bytes apart. A start of 0x2000 and an end of 0x2010
            // release two entries.
            while ((nint)current != (nint)end)
            {
                std.EmptyStateD* allocator = (std.EmptyStateD*)((nint)self + 12);
                ReleaseTableStyleEntry(allocator, current);
                current = (CZwTblStyleComboInfo*)((nint)current + 8);
            }
            // The block is deleted only after every entry's buffer is freed. The three words are
            // then zeroed, so a second call does nothing but the reset.
            delete((void*)*(int*)self);
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
    }

    internal unsafe static std.TableStyleContainer* InitTableStyleContainer(std.TableStyleContainer* self, std.EmptyStateD* _Al)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeTableStyleContainer(std.TableStyleContainer* self)
    {
    }

    internal unsafe static std.EmptyStateD* GetTableStyleAllocator(std.EmptyStateD* self)
    {
        return self;
    }

    /// <summary>
    /// Releases entries in [_First, _Last) at an 8-byte stride without deleting the block or
    /// changing the vector's pointers.
    /// </summary>
    internal unsafe static void DestroyTableStyleRange(std.TableStyleVector* self, CZwTblStyleComboInfo* _First, CZwTblStyleComboInfo* _Last)
    {
        while ((nint)_First != (nint)_Last)
        {
            std.EmptyStateD* allocator = (std.EmptyStateD*)((nint)self + 12);
            ReleaseTableStyleEntry(allocator, _First);
            _First = (CZwTblStyleComboInfo*)((nint)_First + 8);
        }
    }

    /// <summary>
    /// Deletes the entry block as one allocation. Entry buffers must be freed beforehand.
    /// </summary>
    internal unsafe static void DeallocateTableStyleItems(std.EmptyStateD* self, CZwTblStyleComboInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal unsafe static void DestroyTableStyleItemRange(CZwTblStyleComboInfo* _First, CZwTblStyleComboInfo* _Last, std.EmptyStateD* _Al)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseTableStyleEntry(_Al, _First);
            _First = (CZwTblStyleComboInfo*)((nint)_First + 8);
        }
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag GetTableStyleIteratorTag(CZwTblStyleComboInfo* first, CZwTblStyleComboInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag result = default(std._Nonscalar_ptr_iterator_tag);
        return result;
    }

    /// <summary>
    /// Same as DestroyTableStyleItemRange. The tag only picks this overload.
    /// </summary>
    internal unsafe static void DestroyTableStyleItemRangeTagged(CZwTblStyleComboInfo* _First, CZwTblStyleComboInfo* _Last, std.EmptyStateD* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseTableStyleEntry(_Al, _First);
            _First = (CZwTblStyleComboInfo*)((nint)_First + 8);
        }
    }

    /// <summary>
    /// Frees only the first word of the 8-byte entry. The second word is not freed here.
    /// </summary>
    internal unsafe static void ReleaseTableStyleEntry(std.EmptyStateD* _Alval, CZwTblStyleComboInfo* _Pdest)
    {
        free((void*)*(int*)_Pdest);
    }

    internal unsafe static void ReleaseTableStyleEntryAt(std.EmptyStateD* self, CZwTblStyleComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    internal unsafe static void ReleaseTableStyleEntryPtr(CZwTblStyleComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    /// <summary>
    /// Bit 0 of flags controls whether the entry block is deleted after its buffer is freed.
    /// </summary>
    internal unsafe static void* DeleteTableStyleEntry(CZwTblStyleComboInfo* self, uint flags)
    {
        free((void*)*(int*)self);
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return self;
    }

    internal unsafe static void ReleaseTextSizeItem(CZwTextSizeComboInfo* self)
    {
        free((void*)*(int*)self);
    }

    /// <summary>
    /// Layout written here: 0, 4 (proxy) and 12 are zeroed, 8 holds the combo object, 16 starts at
    /// -1, and the bytes at 24, 25 and 26 are 0, 1 and 0. The vector starts at 28.
    /// </summary>
    internal unsafe static CZwTextSizeComboExecCtx* InitTextSizeExecContext(CZwTextSizeComboExecCtx* self, void* TextSizeComboObj)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = (int)TextSizeComboObj;
        *(int*)((nint)self + 12) = 0;
        *(int*)((nint)self + 16) = -1;
        *(sbyte*)((nint)self + 24) = 0;
        *(sbyte*)((nint)self + 25) = 1;
        *(sbyte*)((nint)self + 26) = 0;
        std.TextSizeVector* records = (std.TextSizeVector*)((nint)self + 28);
        *(int*)records = 0;
        *(int*)((nint)records + 4) = 0;
        *(int*)((nint)records + 8) = 0;
        return self;
    }

    internal unsafe static std.TextSizeVector* GetTextSizeRecords(CZwTextSizeComboExecCtx* self)
    {
        // Returns the address of the embedded vector, not a copy, so changes made through it
        // affect this context.
        return (std.TextSizeVector*)((nint)self + 28);
    }

    /// <summary>
    /// The proxy is zero after InitTextSizeExecContext until this is called.
    /// </summary>
    internal unsafe static void SetTextSizeComboProxy(CZwTextSizeComboExecCtx* self, void* pProxy)
    {
        *(int*)((nint)self + 4) = (int)pProxy;
    }

    internal unsafe static void* GetTextSizeComboProxy(CZwTextSizeComboExecCtx* self)
    {
        return (void*)*(int*)((nint)self + 4);
    }

    internal unsafe static CZwTextSizeInfoCtxWrapper.enumOper GetTextSizeOperation(CZwTextSizeInfoCtxWrapper* self)
    {
        // Resolves the handle at offset 4 of the wrapper to the managed text-size context.
        var context = GetTextSizeInfoCtx((TextSizeHandle*)((nint)self + 4));
        return context.getOper();
    }

    internal unsafe static void* GetTextSizeComboObject(CZwTextSizeInfoCtxWrapper* self)
    {
        IntPtr comboObject = GetTextSizeInfoCtx((TextSizeHandle*)((nint)self + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal unsafe static void* GetTextSizeInfoProxy(CZwTextSizeInfoCtxWrapper* self)
    {
        IntPtr comboProxy = GetTextSizeInfoCtx((TextSizeHandle*)((nint)self + 4)).comboProxy();
        return comboProxy.ToPointer();
    }

    internal unsafe static void SetTextSizeInfoProxy(CZwTextSizeInfoCtxWrapper* self, void* pProxy)
    {
        // Stores the proxy in the managed context, leaving the native exec context untouched.
        IntPtr proxy = new IntPtr(pProxy);
        var context = GetTextSizeInfoCtx((TextSizeHandle*)((nint)self + 4));
        context.setComboProxy(proxy);
    }

    internal unsafe static void LoadTextSizeRecords(CZwTextSizeInfoCtxWrapper* self, std.TextSizeVector* infoVec)
    {
        // Records is the managed context's own list, so clearing it drops any earlier load before
        // refilling.
        List<ZwTextSizeInfo> records = GetTextSizeInfoCtx((TextSizeHandle*)((nint)self + 4)).Records;
        records.Clear();
        // Each entry is 4 bytes, so the count is the byte distance divided by 4. For example, a
        // start of 0x3000 and an end of 0x300C give 3 records.
        int count = (*(int*)((nint)infoVec + 4) - *(int*)infoVec) / 4;
        int i = 0;
        // An empty vector, or one with end not after start, leaves the managed list empty.
        if (0 < count)
        {
            do
            {
                ZwTextSizeInfo item = default(ZwTextSizeInfo);
                // Entry i lies at start + i*4, and its single word is the address of a wide
                // string.
                CZwTextSizeComboInfo* entry = (CZwTextSizeComboInfo*)(i * 4 + *(int*)infoVec);
                // _wtof parses the string as a double. Text that does not parse yields 0.0, so
                // "12.5" stores 12.5 and "abc" stores 0.
                item.setTextSize(_wtof((char*)*(int*)entry));
                records.Add(item);
                i++;
            }
            while (i < count);
        }
    }

    /// <summary>
    /// Clears the vector at offset 28 of the exec context, the same one GetTextSizeRecords returns.
    /// </summary>
    internal unsafe static void ResetTextSizeRecords(CZwTextSizeComboExecCtx* self)
    {
        ClearTextSizeVector((std.TextSizeVector*)((nint)self + 28));
    }

    internal unsafe static std.TextSizeVector* InitTextSizeVector(std.TextSizeVector* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeTextSizeVector(std.TextSizeVector* self)
    {
        ClearTextSizeVector(self);
    }

    internal unsafe static uint GetTextSizeCount(std.TextSizeVector* self)
    {
        // The byte distance between end and start, divided by the 4-byte entry size. For example,
        // 16 bytes gives 4.
        return (uint)(*(int*)((nint)self + 4) - *(int*)self) / 4u;
    }

    internal unsafe static CZwTextSizeComboInfo* GetTextSizeAt(std.TextSizeVector* self, uint _Pos)
    {
        // Computes start + _Pos*4 with no range check. _Pos must be below GetTextSizeCount for the
        // result to point at a real entry.
        return (CZwTextSizeComboInfo*)((int)(_Pos * 4u) + *(int*)self);
    }

    internal unsafe static void ClearTextSizeVector(std.TextSizeVector* self)
    {
        // With a zero start, only the final reset runs.
        if (*(int*)self != 0)
        {
            OrphanAll((std._Container_base0*)self);
            CZwTextSizeComboInfo* end = (CZwTextSizeComboInfo*)*(int*)((nint)self + 4);
            CZwTextSizeComboInfo* current = (CZwTextSizeComboInfo*)*(int*)self;
            // Text-size entries are 4 bytes apart, one string pointer each, and each string is
            // freed before the block is deleted.
            while ((nint)current != (nint)end)
            {
                std.EmptyStateF* allocator = (std.EmptyStateF*)((nint)self + 12);
                ReleaseTextSizeEntry(allocator, current);
                current = (CZwTextSizeComboInfo*)((nint)current + 4);
            }
            delete((void*)*(int*)self);
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
    }

    internal unsafe static std.TextSizeContainer* InitTextSizeContainer(std.TextSizeContainer* self, std.EmptyStateF* _Al)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeTextSizeContainer(std.TextSizeContainer* self)
    {
    }

    internal unsafe static std.EmptyStateF* GetTextSizeAllocator(std.EmptyStateF* self)
    {
        return self;
    }

    /// <summary>
    /// Releases strings in [_First, _Last) at a 4-byte stride. The block and the vector's end stay
    /// as they are.
    /// </summary>
    internal unsafe static void DestroyTextSizeRange(std.TextSizeVector* self, CZwTextSizeComboInfo* _First, CZwTextSizeComboInfo* _Last)
    {
        while ((nint)_First != (nint)_Last)
        {
            std.EmptyStateF* allocator = (std.EmptyStateF*)((nint)self + 12);
            ReleaseTextSizeEntry(allocator, _First);
            _First = (CZwTextSizeComboInfo*)((nint)_First + 4);
        }
    }

    /// <summary>
    /// Deletes the whole entry block. Strings must already be freed.
    /// </summary>
    internal unsafe static void DeallocateTextSizeItems(std.EmptyStateF* self, CZwTextSizeComboInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal unsafe static void DestroyTextSizeItemRange(CZwTextSizeComboInfo* _First, CZwTextSizeComboInfo* _Last, std.EmptyStateF* _Al)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseTextSizeEntry(_Al, _First);
            _First = (CZwTextSizeComboInfo*)((nint)_First + 4);
        }
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag GetTextSizeIteratorTag(CZwTextSizeComboInfo* first, CZwTextSizeComboInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag result = default(std._Nonscalar_ptr_iterator_tag);
        return result;
    }

    /// <summary>
    /// Same as DestroyTextSizeItemRange. The tag only selects the overload.
    /// </summary>
    internal unsafe static void DestroyTextSizeItemRangeTagged(CZwTextSizeComboInfo* _First, CZwTextSizeComboInfo* _Last, std.EmptyStateF* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseTextSizeEntry(_Al, _First);
            _First = (CZwTextSizeComboInfo*)((nint)_First + 4);
        }
    }

    /// <summary>
    /// Frees the string buffer that the 4-byte entry points to.
    /// </summary>
    internal unsafe static void ReleaseTextSizeEntry(std.EmptyStateF* _Alval, CZwTextSizeComboInfo* _Pdest)
    {
        free((void*)*(int*)_Pdest);
    }

    internal unsafe static void ReleaseTextSizeEntryAt(std.EmptyStateF* self, CZwTextSizeComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    internal unsafe static void ReleaseTextSizeEntryPtr(CZwTextSizeComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    /// <summary>
    /// Frees the string, then deletes the entry itself when bit 0 of flags is set.
    /// </summary>
    internal unsafe static void* DeleteTextSizeEntry(CZwTextSizeComboInfo* self, uint flags)
    {
        free((void*)*(int*)self);
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return self;
    }

    internal unsafe static void ReleaseTextStyleItem(CZwTxtStyleComboInfo* self)
    {
        free((void*)*(int*)self);
    }

    /// <summary>
    /// Layout written here: 0, 4 (proxy), 12 and 28 are zeroed, 8 holds the combo object, 16 starts
    /// at -1, and the bytes at 24, 25 and 26 are 0, 1 and 0. The vector starts at 32, four bytes
    /// later than in the text-size context.
    /// </summary>
    internal unsafe static CZwTxtStylComboExecCtx* InitTextStyleExecContext(CZwTxtStylComboExecCtx* self, void* colorComboObj)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = (int)colorComboObj;
        *(int*)((nint)self + 12) = 0;
        *(int*)((nint)self + 16) = -1;
        *(sbyte*)((nint)self + 24) = 0;
        *(sbyte*)((nint)self + 25) = 1;
        *(sbyte*)((nint)self + 26) = 0;
        *(int*)((nint)self + 28) = 0;
        std.TextStyleVector* records = (std.TextStyleVector*)((nint)self + 32);
        *(int*)records = 0;
        *(int*)((nint)records + 4) = 0;
        *(int*)((nint)records + 8) = 0;
        return self;
    }

    /// <summary>
    /// The proxy remains zero after initialisation until this setter runs.
    /// </summary>
    internal unsafe static void SetTextStyleComboProxy(CZwTxtStylComboExecCtx* self, void* pProxy)
    {
        *(int*)((nint)self + 4) = (int)pProxy;
    }

    internal unsafe static void* GetTextStyleComboProxy(CZwTxtStylComboExecCtx* self)
    {
        return (void*)*(int*)((nint)self + 4);
    }

    internal unsafe static ZwTxtStyleComboInfoCtxWrapper.enumOper GetTextStyleOperation(ZwTxtStyleComboInfoCtxWrapper* self)
    {
        // The handle at offset 4 of the wrapper is turned into the managed text-style context
        // through GetTxtStyleComboInfoCtx.
        var context = GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((nint)self + 4));
        return context.getOper();
    }

    internal unsafe static void* GetTextStyleComboObject(ZwTxtStyleComboInfoCtxWrapper* self)
    {
        IntPtr comboObject = GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((nint)self + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal unsafe static void* GetTextStyleInfoProxy(ZwTxtStyleComboInfoCtxWrapper* self)
    {
        IntPtr comboProxy = GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((nint)self + 4)).comboProxy();
        return comboProxy.ToPointer();
    }

    internal unsafe static void SetTextStyleInfoProxy(ZwTxtStyleComboInfoCtxWrapper* self, void* pProxy)
    {
        // Changes only the managed context's proxy.
        IntPtr proxy = new IntPtr(pProxy);
        var context = GetTxtStyleComboInfoCtx((TextStyleComboHandle*)((nint)self + 4));
        context.setComboProxy(proxy);
    }

    /// <summary>
    /// Produces an empty vector without releasing any existing block.
    /// </summary>
    internal unsafe static std.TextStyleVector* InitTextStyleVector(std.TextStyleVector* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeTextStyleVector(std.TextStyleVector* self)
    {
        ClearTextStyleVector(self);
    }

    /// <summary>
    /// Text-style entries are 8 bytes apart. Only the first word of each is freed, then the block
    /// is deleted and the three words are zeroed.
    /// </summary>
    internal unsafe static void ClearTextStyleVector(std.TextStyleVector* self)
    {
        if (*(int*)self != 0)
        {
            OrphanAll((std._Container_base0*)self);
            CZwTxtStyleComboInfo* end = (CZwTxtStyleComboInfo*)*(int*)((nint)self + 4);
            CZwTxtStyleComboInfo* current = (CZwTxtStyleComboInfo*)*(int*)self;
            while ((nint)current != (nint)end)
            {
                std.EmptyStateC* allocator = (std.EmptyStateC*)((nint)self + 12);
                ReleaseTextStyleEntry(allocator, current);
                current = (CZwTxtStyleComboInfo*)((nint)current + 8);
            }
            delete((void*)*(int*)self);
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
    }

    internal unsafe static std.TextStyleContainer* InitTextStyleContainer(std.TextStyleContainer* self, std.EmptyStateC* _Al)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeTextStyleContainer(std.TextStyleContainer* self)
    {
    }

    internal unsafe static std.EmptyStateC* GetTextStyleAllocator(std.EmptyStateC* self)
    {
        return self;
    }

    /// <summary>
    /// Releases buffers in [_First, _Last) at an 8-byte stride and leaves the vector's pointers as
    /// they are.
    /// </summary>
    internal unsafe static void DestroyTextStyleRange(std.TextStyleVector* self, CZwTxtStyleComboInfo* _First, CZwTxtStyleComboInfo* _Last)
    {
        while ((nint)_First != (nint)_Last)
        {
            std.EmptyStateC* allocator = (std.EmptyStateC*)((nint)self + 12);
            ReleaseTextStyleEntry(allocator, _First);
            _First = (CZwTxtStyleComboInfo*)((nint)_First + 8);
        }
    }

    /// <summary>
    /// Deletes the entry block in one step once the entries have been released.
    /// </summary>
    internal unsafe static void DeallocateTextStyleItems(std.EmptyStateC* self, CZwTxtStyleComboInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal unsafe static void DestroyTextStyleItemRange(CZwTxtStyleComboInfo* _First, CZwTxtStyleComboInfo* _Last, std.EmptyStateC* _Al)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseTextStyleEntry(_Al, _First);
            _First = (CZwTxtStyleComboInfo*)((nint)_First + 8);
        }
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag GetTextStyleIteratorTag(CZwTxtStyleComboInfo* first, CZwTxtStyleComboInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag result = default(std._Nonscalar_ptr_iterator_tag);
        return result;
    }

    /// <summary>
    /// Same walk as DestroyTextStyleItemRange. The tag does not change it.
    /// </summary>
    internal unsafe static void DestroyTextStyleItemRangeTagged(CZwTxtStyleComboInfo* _First, CZwTxtStyleComboInfo* _Last, std.EmptyStateC* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseTextStyleEntry(_Al, _First);
            _First = (CZwTxtStyleComboInfo*)((nint)_First + 8);
        }
    }

    /// <summary>
    /// Frees the buffer at offset 0 of one text-style entry.
    /// </summary>
    internal unsafe static void ReleaseTextStyleEntry(std.EmptyStateC* _Alval, CZwTxtStyleComboInfo* _Pdest)
    {
        free((void*)*(int*)_Pdest);
    }

    internal unsafe static void ReleaseTextStyleEntryAt(std.EmptyStateC* self, CZwTxtStyleComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    internal unsafe static void ReleaseTextStyleEntryPtr(CZwTxtStyleComboInfo* _Ptr)
    {
        free((void*)*(int*)_Ptr);
    }

    /// <summary>
    /// Bit 0 of flags decides whether the entry block is deleted after its buffer is freed. It
    /// returns self either way.
    /// </summary>
    internal unsafe static void* DeleteTextStyleEntry(CZwTxtStyleComboInfo* self, uint flags)
    {
        free((void*)*(int*)self);
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return self;
    }

    /// <summary>
    /// Offset 0 starts at zero, which ReleaseUcsComboItem treats as "nothing to release". Offset 4
    /// starts at -1 and offset 8 at 0.
    /// </summary>
    internal unsafe static ZwUCSComboProxy.ItemData* InitUcsComboItem(ZwUCSComboProxy.ItemData* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = -1;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void ReleaseUcsComboItem(ZwUCSComboProxy.ItemData* self)
    {
        // Unlike most other entries here, this buffer is released with delete, and only when it is
        // non-zero.
        uint buffer = (uint)(*(int*)self);
        if (buffer != 0)
        {
            delete((void*)buffer);
        }
    }

    internal unsafe static void DestroyUcsComboProxy(ZwUCSExchangeCtxWrapper* self)
    {
        // Destruction is delegated entirely to zwDestroyUCSComboProxy.
        zwDestroyUCSComboProxy();
    }

    [SecuritySafeCritical]
    internal unsafe static ZwUCSExchangeCtx GetUcsExchangeContext(GcHandleBox* self)
    {
        // The first word of the box holds a GCHandle value as an int. Converting it back through
        // IntPtr recovers the handle, and a zero value makes the GCHandle conversion throw
        // InvalidOperationException.
        IntPtr handlePointer = new IntPtr((void*)(*(int*)self));
        GCHandle me2 = (GCHandle)handlePointer;
        // The handle's target is cast to ZwUCSExchangeCtx, so a target of another type throws
        // InvalidCastException.
        return (ZwUCSExchangeCtx)me2.Target;
    }

    internal unsafe static void ReleaseViewListInfo(CZwViewListInfo* self)
    {
        // The buffer at offset 0 is freed only when non-zero, so an entry with no buffer is
        // skipped.
        uint buffer = (uint)(*(int*)self);
        if (buffer != 0)
        {
            free((void*)buffer);
        }
    }

    /// <summary>
    /// Layout written here: 0, 4 (proxy) and 28 are zeroed, 8 holds the object, the short at 12 is
    /// 0, 16 starts at -1, and the bytes at 24 and 25 are 0 and 1. The vector starts at 32.
    /// </summary>
    internal unsafe static CZwViewListExecCtx* InitViewListExecContext(CZwViewListExecCtx* self, void* pObj)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = (int)pObj;
        *(short*)((nint)self + 12) = 0;
        *(int*)((nint)self + 16) = -1;
        *(sbyte*)((nint)self + 24) = 0;
        *(sbyte*)((nint)self + 25) = 1;
        *(int*)((nint)self + 28) = 0;
        std.ViewListInfoVector* records = (std.ViewListInfoVector*)((nint)self + 32);
        *(int*)records = 0;
        *(int*)((nint)records + 4) = 0;
        *(int*)((nint)records + 8) = 0;
        return self;
    }

    /// <summary>
    /// The proxy is zero until this is called after InitViewListExecContext.
    /// </summary>
    internal unsafe static void SetViewListComboProxy(CZwViewListExecCtx* self, void* pProxy)
    {
        *(int*)((nint)self + 4) = (int)pProxy;
    }

    internal unsafe static void* GetViewListComboProxy(CZwViewListExecCtx* self)
    {
        return (void*)*(int*)((nint)self + 4);
    }

    internal unsafe static void ReleaseViewListRecords(CZwViewListExecCtx* self)
    {
        // Offset 28 holds a buffer separate from the vector at 32.
        uint buffer = (uint)(*(int*)((nint)self + 28));
        if (buffer != 0)
        {
            // Zeroing the word after freeing makes a second call find zero and free nothing.
            free((void*)buffer);
            *(int*)((nint)self + 28) = 0;
        }
    }

    internal unsafe static ZwViewListInfoCtxWrapper.enumOper GetViewListOperation(ZwViewListInfoCtxWrapper* self)
    {
        // The wrapper's handle at offset 4 is resolved to the managed view-list context on each
        // call.
        var context = GetViewListInfoCtx((GcHandleCell*)((nint)self + 4));
        return context.getOper();
    }

    internal unsafe static void* GetViewListComboObject(ZwViewListInfoCtxWrapper* self)
    {
        IntPtr comboObject = GetViewListInfoCtx((GcHandleCell*)((nint)self + 4)).comboObject();
        return comboObject.ToPointer();
    }

    internal unsafe static void* GetViewListInfoProxy(ZwViewListInfoCtxWrapper* self)
    {
        IntPtr comboProxy = GetViewListInfoCtx((GcHandleCell*)((nint)self + 4)).comboProxy();
        return comboProxy.ToPointer();
    }

    internal unsafe static void SetViewListInfoProxy(ZwViewListInfoCtxWrapper* self, void* pProxy)
    {
        // Stores the proxy in the managed context only.
        IntPtr proxy = new IntPtr(pProxy);
        var context = GetViewListInfoCtx((GcHandleCell*)((nint)self + 4));
        context.setComboProxy(proxy);
    }

    /// <summary>
    /// Produces an empty vector. Any block it owned before would no longer be reachable through it.
    /// </summary>
    internal unsafe static std.ViewListInfoVector* InitViewListVector(std.ViewListInfoVector* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeViewListVector(std.ViewListInfoVector* self)
    {
        ClearViewListVector(self);
    }

    internal unsafe static void ClearViewListVector(std.ViewListInfoVector* self)
    {
        // A zero start skips straight to the reset of the three words.
        if (*(int*)self != 0)
        {
            OrphanAll((std._Container_base0*)self);
            CZwViewListInfo* end = (CZwViewListInfo*)*(int*)((nint)self + 4);
            CZwViewListInfo* current = (CZwViewListInfo*)*(int*)self;
            // View-list entries are 8 bytes apart. Each entry's first word is freed when non-zero,
            // and the block is then deleted.
            while ((nint)current != (nint)end)
            {
                std.EmptyStateG* allocator = (std.EmptyStateG*)((nint)self + 12);
                ReleaseViewListEntry(allocator, current);
                current = (CZwViewListInfo*)((nint)current + 8);
            }
            delete((void*)*(int*)self);
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
    }

    internal unsafe static std.ViewListContainer* InitViewListContainer(std.ViewListContainer* self, std.EmptyStateG* _Al)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        return self;
    }

    internal unsafe static void DisposeViewListContainer(std.ViewListContainer* self)
    {
    }

    internal unsafe static std.EmptyStateG* GetViewListAllocator(std.EmptyStateG* self)
    {
        return self;
    }

    /// <summary>
    /// Releases entries in [_First, _Last) at an 8-byte stride. Deleting the block and moving the
    /// end are left to the caller.
    /// </summary>
    internal unsafe static void DestroyViewListRange(std.ViewListInfoVector* self, CZwViewListInfo* _First, CZwViewListInfo* _Last)
    {
        while ((nint)_First != (nint)_Last)
        {
            std.EmptyStateG* allocator = (std.EmptyStateG*)((nint)self + 12);
            ReleaseViewListEntry(allocator, _First);
            _First = (CZwViewListInfo*)((nint)_First + 8);
        }
    }

    /// <summary>
    /// Deletes the view-list entry block after its entries have been released.
    /// </summary>
    internal unsafe static void DeallocateViewListItems(std.EmptyStateG* self, CZwViewListInfo* _Ptr, uint count)
    {
        delete((void*)_Ptr);
    }

    internal unsafe static void DestroyViewListItemRange(CZwViewListInfo* _First, CZwViewListInfo* _Last, std.EmptyStateG* _Al)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseViewListEntry(_Al, _First);
            _First = (CZwViewListInfo*)((nint)_First + 8);
        }
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag GetViewListIteratorTag(CZwViewListInfo* first, CZwViewListInfo* last)
    {
        std._Nonscalar_ptr_iterator_tag result = default(std._Nonscalar_ptr_iterator_tag);
        return result;
    }

    /// <summary>
    /// Same walk as DestroyViewListItemRange. The tag only chooses the overload.
    /// </summary>
    internal unsafe static void DestroyViewListItemRangeTagged(CZwViewListInfo* _First, CZwViewListInfo* _Last, std.EmptyStateG* _Al, std._Nonscalar_ptr_iterator_tag tag)
    {
        while ((nint)_First != (nint)_Last)
        {
            ReleaseViewListEntry(_Al, _First);
            _First = (CZwViewListInfo*)((nint)_First + 8);
        }
    }

    internal unsafe static void ReleaseViewListEntry(std.EmptyStateG* _Alval, CZwViewListInfo* _Pdest)
    {
        // View-list entries may hold a zero buffer, which is skipped rather than freed.
        uint buffer = (uint)(*(int*)_Pdest);
        if (buffer != 0)
        {
            free((void*)buffer);
        }
    }

    internal unsafe static void ReleaseViewListEntryAt(std.EmptyStateG* self, CZwViewListInfo* _Ptr)
    {
        uint buffer = (uint)(*(int*)_Ptr);
        if (buffer != 0)
        {
            free((void*)buffer);
        }
    }

    internal unsafe static void ReleaseViewListEntryPtr(CZwViewListInfo* _Ptr)
    {
        uint buffer = (uint)(*(int*)_Ptr);
        if (buffer != 0)
        {
            free((void*)buffer);
        }
    }

    /// <summary>
    /// Frees the non-zero buffer, then deletes the entry itself when bit 0 of flags is set. It
    /// returns self in both cases.
    /// </summary>
    internal unsafe static void* DeleteViewListEntry(CZwViewListInfo* self, uint flags)
    {
        uint buffer = (uint)(*(int*)self);
        if (buffer != 0)
        {
            free((void*)buffer);
        }
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return self;
    }
}
