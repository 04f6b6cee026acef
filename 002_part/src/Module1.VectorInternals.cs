/*
 * Gives vector-style storage helpers that work on raw memory. A container is read as 32-bit
 * positions: the start at offset 0, the end of the used elements at offset 4 and the end of the
 * reserved space at offset 8, with its allocator at offset 12. Size, capacity and growth are
 * computed from byte differences divided by the element stride. Iterators are one 32-bit pointer
 * that is advanced by the stride and compared by value. Range helpers walk pointers stride by
 * stride and hand the per-element work to other routines, with empty tag structs choosing the
 * overload.
 */
using System;
using System.Runtime;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module1
{
    /// <summary>
    /// Has no body, so a PointNum range gets no per-element teardown here, unlike the std.hg
    /// overload, which calls blx on each slot.
    /// </summary>
    internal unsafe static void Destroy(std.fi* self, PointNum* _First, PointNum* _Last)
    {
    }

    /// <summary>
    /// Returns the new element capacity for a container whose elements are 32 bytes: the current
    /// capacity plus half of it, raised to _Count when that is larger. The result is 0 before the
    /// clamp when growing would pass 134217727 elements, so in that case _Count alone is returned.
    /// </summary>
    internal unsafe static uint GrowTo(std.fi* self, uint _Count)
    {
        uint result;
        // Capacity in elements is the reserved-end position minus the start, shifted right by 5
        // (32-byte elements); for example, 320 bytes gives 10.
        uint num = (uint)(*(int*)((nint)self + 8) - *(int*)self >> 5);
        uint num2 = num >> 1;
        // Checks the limit without computing num2 + num, so the sum cannot wrap. For example,
        // capacity 100,000,000 has half 50,000,000, and 134217727 − 50,000,000 = 84,217,727 is
        // less than 100,000,000, so growth is refused.
        if (134217727 - num2 < num)
        {
            result = 0u;
        }
        else
        {
            result = num2 + num;
        }
        uint result2 = result;
        // The clamp never lowers a computed growth. Capacity 10 gives 15, which stays 15 for
        // _Count 12 and becomes 20 for _Count 20. An empty container gives 0 + 0, so it takes
        // _Count directly.
        if (result < _Count)
        {
            result2 = _Count;
        }
        return result2;
    }

    /// <summary>
    /// The element count is ignored; the block is freed by pointer alone, so it must be the same
    /// pointer that Allocate returned.
    /// </summary>
    internal unsafe static void Deallocate(std.ht* self, PointNum* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// The iterator is just the element address, stored as a 32-bit int in its first field; the
    /// container argument is not used.
    /// </summary>
    internal unsafe static std.hf* ConstructIterator(std.hf* self, PointNum* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    /// <summary>
    /// Moves forward one PointNum by adding 32 bytes, the same stride GrowTo uses for std.fi
    /// through its shift by 5.
    /// </summary>
    internal unsafe static std.hf* Increment(std.hf* self)
    {
        *(int*)self += 32;
        return self;
    }

    internal unsafe static void CopyIterator(std.hf* self, std.hf* other)
    {
    }

    /// <summary>
    /// Uses 16-byte elements: the reserved-end position at offset 8 minus the start, shifted right
    /// by 4.
    /// </summary>
    internal unsafe static uint Capacity(std.hg* self)
    {
        return (uint)(*(int*)((nint)self + 8) - *(int*)self >> 4);
    }

    /// <summary>
    /// Counts the used elements from the position at offset 4; for example, a start of 0x1000 and
    /// an end of 0x1040 gives 64 bytes, which is 4 elements.
    /// </summary>
    internal unsafe static uint Size(std.hg* self)
    {
        return (uint)(*(int*)((nint)self + 4) - *(int*)self >> 4);
    }

    /// <summary>
    /// Matches the bound that GrowTo for std.hg checks against.
    /// </summary>
    internal unsafe static uint MaxSize(std.hg* self)
    {
        return 268435455u;
    }

    /// <summary>
    /// Tears down each 16-byte std.hi slot in [_First, _Last) by calling blx with the container's
    /// allocator; an empty range returns before the allocator is touched.
    /// </summary>
    internal unsafe static void Destroy(std.hg* self, std.hi* _First, std.hi* _Last)
    {
        std.hi* ptr = _First;
        if (ptr == _Last)
        {
            return;
        }
        // The allocator lives at offset 12 of the container, after the three position fields.
        std.hg* allocator = (std.hg*)((nint)self + 12);
        do
        {
            // The loop only ends on an exact match with _Last, so _Last must be reached by 16-byte
            // steps from _First.
            blx((std.hv*)allocator, ptr);
            ptr = (std.hi*)((nint)ptr + 16);
        } while (ptr != _Last);
    }

    /// <summary>
    /// Same growth rule as the std.fi overload, but for 16-byte elements and a limit of 268435455.
    /// For example, capacity 8 grows to 12 unless _Count is larger.
    /// </summary>
    internal unsafe static uint GrowTo(std.hg* self, uint _Count)
    {
        uint result;
        uint num = (uint)(*(int*)((nint)self + 8) - *(int*)self >> 4);
        uint num2 = num >> 1;
        if (268435455 - num2 < num)
        {
            result = 0u;
        }
        else
        {
            result = num2 + num;
        }
        uint result2 = result;
        if (result < _Count)
        {
            result2 = _Count;
        }
        return result2;
    }

    internal unsafe static void Deallocate(std.hv* self, std.hi* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    /// <summary>
    /// std.hi uses the same three-position layout as std.hg, but its elements are DrawPoint values
    /// with a 16-byte stride.
    /// </summary>
    internal unsafe static uint Capacity(std.hi* self)
    {
        return (uint)(*(int*)((nint)self + 8) - *(int*)self >> 4);
    }

    internal unsafe static uint Size(std.hi* self)
    {
        return (uint)(*(int*)((nint)self + 4) - *(int*)self >> 4);
    }

    internal unsafe static uint MaxSize(std.hi* self)
    {
        return 268435455u;
    }

    internal unsafe static void Destroy(std.hi* self, DrawPoint* _First, DrawPoint* _Last)
    {
    }

    /// <summary>
    /// Growth for DrawPoint storage: one and a half times the current capacity, capped by the
    /// 268435455 check, and never less than _Count.
    /// </summary>
    internal unsafe static uint GrowTo(std.hi* self, uint _Count)
    {
        uint result;
        uint num = (uint)(*(int*)((nint)self + 8) - *(int*)self >> 4);
        uint num2 = num >> 1;
        if (268435455 - num2 < num)
        {
            result = 0u;
        }
        else
        {
            result = num2 + num;
        }
        uint result2 = result;
        if (result < _Count)
        {
            result2 = _Count;
        }
        return result2;
    }

    /// <summary>
    /// Frees the DrawPoint block without using the count argument.
    /// </summary>
    internal unsafe static void Deallocate(std.hx* self, DrawPoint* _Ptr, uint __unnamed001)
    {
        delete((void*)_Ptr);
    }

    internal unsafe static std.bs* ConstructIterator(std.bs* self, DrawPoint* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    /// <summary>
    /// Advances one DrawPoint, which is 16 bytes, matching the shift by 4 in the std.hi size and
    /// capacity functions.
    /// </summary>
    internal unsafe static std.bs* Increment(std.bs* self)
    {
        *(int*)self += 16;
        return self;
    }

    internal unsafe static void CopyIterator(std.bs* self, std.bs* other)
    {
    }

    internal unsafe static std.hj* ConstructIterator(std.hj* self, std.hi* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    /// <summary>
    /// std.hj iterators step over std.hi elements, which are also 16 bytes apart.
    /// </summary>
    internal unsafe static std.hj* Increment(std.hj* self)
    {
        *(int*)self += 16;
        return self;
    }

    internal unsafe static void CopyIterator(std.hj* self, std.hj* other)
    {
    }

    internal unsafe static std.ic* ConstructIterator(std.ic* self, ZcDMMEPlotProperty* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    internal unsafe static std.ig* ConstructIterator(std.ig* self, ZcDMMWideString* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    internal unsafe static uint MaxSize(std.hk* self)
    {
        return 268435455u;
    }

    /// <summary>
    /// Allocation is passed on to bix with the requested count and a second argument of 0; the size
    /// of the result is decided there.
    /// </summary>
    internal unsafe static ZcDMMEPlotProperty* Allocate(std.hm* self, uint _Count)
    {
        return bix(_Count, 0);
    }

    internal unsafe static uint MaxSize(std.hm* self)
    {
        return 119304647u;
    }

    /// <summary>
    /// Two iterators are equal when their stored 32-bit addresses match; nothing else in them is
    /// compared.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IteratorEquals(std.bn* self, std.bn* _Right)
    {
        return *(int*)self == *(int*)_Right;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IteratorEquals(std.bo* self, std.bo* _Right)
    {
        return *(int*)self == *(int*)_Right;
    }

    internal unsafe static NumMap* Allocate(std.hq* self, uint _Count)
    {
        return biy(_Count, 0);
    }

    internal unsafe static uint MaxSize(std.hq* self)
    {
        return 268435455u;
    }

    internal unsafe static PointNum* Allocate(std.ht* self, uint _Count)
    {
        return biz(_Count, 0);
    }

    internal unsafe static uint MaxSize(std.ht* self)
    {
        return 134217727u;
    }

    internal unsafe static std.hi* Allocate(std.hv* self, uint _Count)
    {
        return bja(_Count, 0);
    }

    internal unsafe static uint MaxSize(std.hv* self)
    {
        return 268435455u;
    }

    internal unsafe static DrawPoint* Allocate(std.hx* self, uint _Count)
    {
        return bjb(_Count, 0);
    }

    internal unsafe static uint MaxSize(std.hx* self)
    {
        return 268435455u;
    }

    internal unsafe static std.io* ConstructIterator(std.io* self, ZcDMMXMLAttribute* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    /// <summary>
    /// Negates the same address comparison that IteratorEquals uses for std.bt.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IteratorNotEquals(std.bt* self, std.bt* _Right)
    {
        return !(*(int*)self == *(int*)_Right);
    }

    internal unsafe static void CopyIterator(std.bn* self, std.bn* other)
    {
    }

    internal unsafe static void CopyIterator(std.bo* self, std.bo* other)
    {
    }

    internal unsafe static std.bt* ConstructIterator(std.bt* self, ZcDMMXMLAttribute* _Parg, std._Container_base0* _Pvector)
    {
        *(int*)self = (int)_Parg;
        return self;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal unsafe static bool IteratorEquals(std.bt* self, std.bt* _Right)
    {
        return *(int*)self == *(int*)_Right;
    }

    internal unsafe static void CopyIterator(std.bt* self, std.bt* other)
    {
    }

    /// <summary>
    /// Reads the element count kept as an int at offset 8 of ej.
    /// </summary>
    internal unsafe static int Length(ej* self)
    {
        return *(int*)((nint)self + 8);
    }

    /// <summary>
    /// Builds the container from a range by tagging the iterators as input iterators, which picks
    /// the bjj overload that takes that tag.
    /// </summary>
    internal unsafe static void ConstructRange(std.fg* self, std.bn _First, std.bn _Last)
    {
        std.input_iterator_tag _Cat = default(std.input_iterator_tag);
        bjj(self, _First, _Last, _Cat);
    }

    /// <summary>
    /// Same as the std.fg overload, but forwards to bjl for std.bo ranges.
    /// </summary>
    internal unsafe static void ConstructRange(std.hc* self, std.bo _First, std.bo _Last)
    {
        std.input_iterator_tag _Cat = default(std.input_iterator_tag);
        bjl(self, _First, _Last, _Cat);
    }

    /// <summary>
    /// Slots are 4 bytes wide: the address is the array start read from offset 0 plus index × 4,
    /// with no bounds check here. For example, index 3 is start + 12.
    /// </summary>
    internal unsafe static ZcDbCurve** ElementAt(fj* self, int index)
    {
        return (ZcDbCurve**)(index * 4 + *(int*)self);
    }

    /// <summary>
    /// Passes the current length as the insert position, so the value goes at the end. The length
    /// is read again afterwards, so the index returned is one less than the updated count.
    /// </summary>
    internal unsafe static int Append(fj* self, ZcDbCurve** value)
    {
        bjm(self, *(int*)((nint)self + 8), value);
        return *(int*)((nint)self + 8) - 1;
    }

    internal unsafe static int Length(fj* self)
    {
        // Same length field at offset 8 that Append reads back.
        return *(int*)((nint)self + 8);
    }

    /// <summary>
    /// Tags the source range as forward iterators so that bjq gets the overload that can measure
    /// the range before inserting.
    /// </summary>
    internal unsafe static void Insert(std.hi* self, std.bs _Where, std.br _First, std.br _Last)
    {
        std.forward_iterator_tag _Cat = default(std.forward_iterator_tag);
        bjq(self, _Where, _First, _Last, _Cat);
    }

    /// <summary>
    /// Chooses the four-argument Copy below by passing a default nonscalar-pointer tag.
    /// </summary>
    internal unsafe static ZcDMMXMLAttribute* Copy(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, ZcDMMXMLAttribute* _Dest)
    {
        return Copy(_First, _Last, _Dest, default(std._Nonscalar_ptr_iterator_tag));
    }

    /// <summary>
    /// Passes the container's allocator at offset 12 on to blf for constructing into raw memory at
    /// _Ptr.
    /// </summary>
    internal unsafe static ZcDMMXMLAttribute* CopyUninitialized(std.hb* self, ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, ZcDMMXMLAttribute* _Ptr)
    {
        return blf(_First, _Last, _Ptr, (std.hk*)((nint)self + 12), default(std._Nonscalar_ptr_iterator_tag));
    }

    /// <summary>
    /// Builds a ZcDMMEPlotProperty at _Pdest from _Src through ayl, and skips the work when _Pdest
    /// is null.
    /// </summary>
    internal unsafe static void ConsVal(std.hm* _Alval, ZcDMMEPlotProperty* _Pdest, ZcDMMEPlotProperty* _Src)
    {
        ZcDMMEPlotProperty* ptr = _Pdest;
        void* p = (void*)_Pdest;
        // The flag becomes true only after construction finishes. If ayl throws, the finally block
        // sees false and releases the target memory.
        bool flag = false;
        try
        {
            if (_Pdest != null)
            {
                ayl(_Pdest, _Src);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }

    internal unsafe static NumMap* Value(NumMap* _Val)
    {
        return _Val;
    }

    internal unsafe static PointNum* Value(PointNum* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Copy-constructs a PointNum in place by copying three doubles at offsets 0, 8 and 16 and an
    /// int at 24. That is 28 of the 32 bytes the stride reserves; a null _Pdest copies nothing.
    /// </summary>
    internal unsafe static void ConsVal(std.ht* _Alval, PointNum* _Pdest, PointNum* _Src)
    {
        PointNum* ptr = _Pdest;
        bool flag = false;
        try
        {
            if (_Pdest != null)
            {
                *(double*)_Pdest = *(double*)_Src;
                *(double*)((nint)_Pdest + 8) = *(double*)((nint)_Src + 8);
                *(double*)((nint)_Pdest + 16) = *(double*)((nint)_Src + 16);
                *(int*)((nint)_Pdest + 24) = *(int*)((nint)_Src + 24);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Does the same field-by-field copy as ConsVal; the source is read and left unchanged.
    /// </summary>
    internal unsafe static void ConsValMove(std.ht* _Alval, PointNum* _Pdest, PointNum* _Src)
    {
        PointNum* ptr = _Pdest;
        void* p = (void*)_Pdest;
        bool flag = false;
        try
        {
            if (_Pdest != null)
            {
                *(double*)_Pdest = *(double*)_Src;
                *(double*)((nint)_Pdest + 8) = *(double*)((nint)_Src + 8);
                *(double*)((nint)_Pdest + 16) = *(double*)((nint)_Src + 16);
                *(int*)((nint)_Pdest + 24) = *(int*)((nint)_Src + 24);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }

    internal unsafe static std.hi* Value(std.hi* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Constructs a std.hi element in place through bbd, using the same null check and
    /// release-on-throw pattern.
    /// </summary>
    internal unsafe static void ConsVal(std.hv* _Alval, std.hi* _Pdest, std.hi* _Src)
    {
        std.hi* ptr = _Pdest;
        bool flag = false;
        try
        {
            if (_Pdest != null)
            {
                bbd(_Pdest, _Src);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Moving also goes through bbd, the same call ConsVal uses, so the source is not cleared here.
    /// </summary>
    internal unsafe static void ConsValMove(std.hv* _Alval, std.hi* _Pdest, std.hi* _Src)
    {
        std.hi* ptr = _Pdest;
        void* p = (void*)_Pdest;
        bool flag = false;
        try
        {
            if (_Pdest != null)
            {
                bbd(_Pdest, _Src);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }

    internal unsafe static DrawPoint* Value(DrawPoint* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Calls blh on each 16-byte ZcDMMXMLAttribute in the range, using the given allocator; an
    /// empty range does nothing.
    /// </summary>
    internal unsafe static void DestroyRange(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, std.hk* _Al)
    {
        ZcDMMXMLAttribute* ptr = _First;
        if (ptr == _Last)
        {
            return;
        }
        do
        {
            blh(_Al, ptr);
            ptr = (ZcDMMXMLAttribute*)((nint)ptr + 16);
        } while (ptr != _Last);
    }

    internal unsafe static ZcDMMEPlotProperty* Copy(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, ZcDMMEPlotProperty* _Dest)
    {
        return Copy(_First, _Last, _Dest, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static ZcDMMWideString* Copy(ZcDMMWideString* _First, ZcDMMWideString* _Last, ZcDMMWideString* _Dest)
    {
        return Copy(_First, _Last, _Dest, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static void DestroyRange(NumMap* _First, NumMap* _Last, std.hq* _Al)
    {
    }

    internal unsafe static ZcDMMXMLAttribute* Move(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, ZcDMMXMLAttribute* _Dest)
    {
        return Move(_First, _Last, _Dest, default(std._Nonscalar_ptr_iterator_tag));
    }

    /// <summary>
    /// Passes the allocator at offset 12 of std.hc, plus a 0 argument, on to bln for copying into
    /// uninitialized memory.
    /// </summary>
    internal unsafe static ZcDMMEPlotProperty* CopyUninitialized(std.hc* self, ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, ZcDMMEPlotProperty* _Ptr)
    {
        return bln(_First, _Last, _Ptr, (std.hm*)((nint)self + 12), 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    /// <summary>
    /// ZcDMMEPlotProperty elements are 36 bytes apart, so blo is called every 36 bytes until the
    /// pointer equals _Last.
    /// </summary>
    internal unsafe static void DestroyRange(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, std.hm* _Al)
    {
        ZcDMMEPlotProperty* ptr = _First;
        if (ptr == _Last)
        {
            return;
        }
        do
        {
            blo(_Al, ptr);
            ptr = (ZcDMMEPlotProperty*)((nint)ptr + 36);
        } while (ptr != _Last);
    }

    /// <summary>
    /// ZcDMMWideString elements are 12 bytes apart; blp is called on each one.
    /// </summary>
    internal unsafe static void DestroyRange(ZcDMMWideString* _First, ZcDMMWideString* _Last, std.ho* _Al)
    {
        ZcDMMWideString* ptr = _First;
        if (ptr == _Last)
        {
            return;
        }
        do
        {
            blp(_Al, ptr);
            ptr = (ZcDMMWideString*)((nint)ptr + 12);
        } while (ptr != _Last);
    }

    /// <summary>
    /// Hands NumMap copying to blr with the allocator at offset 12 of std.fh.
    /// </summary>
    internal unsafe static NumMap* CopyUninitialized(std.fh* self, NumMap* _First, NumMap* _Last, NumMap* _Ptr)
    {
        return blr(_First, _Last, _Ptr, (std.hq*)((nint)self + 12), 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static PointNum* CopyUninitialized(std.fi* self, PointNum* _First, PointNum* _Last, PointNum* _Ptr)
    {
        return blt(_First, _Last, _Ptr, (std.ht*)((nint)self + 12), 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static void DestroyRange(PointNum* _First, PointNum* _Last, std.ht* _Al)
    {
    }

    /// <summary>
    /// Copies std.hi elements through blw, with the allocator at offset 12 of std.hg.
    /// </summary>
    internal unsafe static std.hi* CopyUninitialized(std.hg* self, std.hi* _First, std.hi* _Last, std.hi* _Ptr)
    {
        return blw(_First, _Last, _Ptr, (std.hv*)((nint)self + 12), 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static void DestroyRange(std.hi* _First, std.hi* _Last, std.hv* _Al)
    {
        std.hi* ptr = _First;
        if (ptr == _Last)
        {
            return;
        }
        do
        {
            blx(_Al, ptr);
            ptr = (std.hi*)((nint)ptr + 16);
        } while (ptr != _Last);
    }

    internal unsafe static DrawPoint* CopyUninitialized(std.hi* self, DrawPoint* _First, DrawPoint* _Last, DrawPoint* _Ptr)
    {
        return blz(_First, _Last, _Ptr, (std.hx*)((nint)self + 12), 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static void DestroyRange(DrawPoint* _First, DrawPoint* _Last, std.hx* _Al)
    {
    }

    /// <summary>
    /// Same in-place build as ConsVal for ZcDMMEPlotProperty, reached through the allocator
    /// overload; self is not used.
    /// </summary>
    internal unsafe static void Construct(std.hm* self, ZcDMMEPlotProperty* _Ptr, ZcDMMEPlotProperty* _Val)
    {
        ZcDMMEPlotProperty* ptr = _Ptr;
        void* p = (void*)_Ptr;
        bool flag = false;
        try
        {
            if (_Ptr != null)
            {
                ayl(_Ptr, _Val);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }

    /// <summary>
    /// Copies the 28 bytes of PointNum fields into _Ptr when it is not null.
    /// </summary>
    internal unsafe static void Construct(std.ht* self, PointNum* _Ptr, PointNum* _Val)
    {
        PointNum* ptr = _Ptr;
        void* p = (void*)_Ptr;
        bool flag = false;
        try
        {
            if (_Ptr != null)
            {
                *(double*)_Ptr = *(double*)_Val;
                *(double*)((nint)_Ptr + 8) = *(double*)((nint)_Val + 8);
                *(double*)((nint)_Ptr + 16) = *(double*)((nint)_Val + 16);
                *(int*)((nint)_Ptr + 24) = *(int*)((nint)_Val + 24);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }

    /// <summary>
    /// Builds a std.hi element through bbd and releases the target memory only if bbd throws.
    /// </summary>
    internal unsafe static void Construct(std.hv* self, std.hi* _Ptr, std.hi* _Val)
    {
        std.hi* ptr = _Ptr;
        void* p = (void*)_Ptr;
        bool flag = false;
        try
        {
            if (_Ptr != null)
            {
                bbd(_Ptr, _Val);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }

    /// <summary>
    /// Returns the tag object it was given; the iterator argument only serves to pick this
    /// overload.
    /// </summary>
    internal unsafe static std.random_access_iterator_tag* IteratorCategory(std.random_access_iterator_tag* self, std.bn* iterator)
    {
        return self;
    }

    internal unsafe static std.random_access_iterator_tag* IteratorCategory(std.random_access_iterator_tag* self, std.bo* iterator)
    {
        return self;
    }

    internal unsafe static std.random_access_iterator_tag* IteratorCategory(std.random_access_iterator_tag* self, std.br* iterator)
    {
        return self;
    }

    /// <summary>
    /// Returns an empty tag whose type picks the element-by-element Copy, Move and DestroyRange
    /// overloads.
    /// </summary>
    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Assigns a 16-byte ZcDMMXMLAttribute from each source element to each destination element in
    /// order and returns the destination just past the last one written. For example, three
    /// elements return _Dest + 48; an empty range returns _Dest unchanged.
    /// </summary>
    internal unsafe static ZcDMMXMLAttribute* Copy(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, ZcDMMXMLAttribute* _Dest, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            ZcDMMXMLAttribute* ptr = _First;
            do
            {
                // When a destination element is the same address as its source, it is skipped, so
                // copying a range onto itself leaves it as it is.
                if (_Dest != ptr)
                {
                    *(int*)_Dest = 0;
                    *(int*)((nint)_Dest + 4) = 0;
                    *(int*)((nint)_Dest + 8) = 0;
                    *(int*)((nint)_Dest + 12) = 0;
                    // After zeroing the four int fields, each source field goes through its own
                    // setter (ayc, aye, ayg, ayi) rather than a raw copy.
                    ayc(_Dest, *(int*)ptr);
                    aye(_Dest, *(int*)((nint)ptr + 4));
                    ayg(_Dest, *(int*)((nint)ptr + 8));
                    ayi(_Dest, *(int*)((nint)ptr + 12));
                }
                _Dest = (ZcDMMXMLAttribute*)((nint)_Dest + 16);
                ptr = (ZcDMMXMLAttribute*)((nint)ptr + 16);
            } while (ptr != _Last);
        }
        return _Dest;
    }

    internal unsafe static ZcDMMXMLAttribute* UninitializedCopy(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, ZcDMMXMLAttribute* _Dest, std.hk* _Al)
    {
        return blf(_First, _Last, _Dest, _Al, default(std._Nonscalar_ptr_iterator_tag));
    }

    /// <summary>
    /// Returns the pointer it was given; the "move" is only an overload marker here.
    /// </summary>
    internal unsafe static ZcDMMEPlotProperty* Move(ZcDMMEPlotProperty* _Arg)
    {
        return _Arg;
    }

    internal unsafe static NumMap* Move(NumMap* _Arg)
    {
        return _Arg;
    }

    internal unsafe static NumMap* Forward(NumMap* _Arg)
    {
        return _Arg;
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(NumMap* _First, NumMap* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    internal unsafe static PointNum* Move(PointNum* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Copies the PointNum fields from _Val into _Ptr, the same as Construct; the source is left
    /// unchanged.
    /// </summary>
    internal unsafe static void ConstructMove(std.ht* self, PointNum* _Ptr, PointNum* _Val)
    {
        PointNum* ptr = _Ptr;
        bool flag = false;
        try
        {
            if (_Ptr != null)
            {
                *(double*)_Ptr = *(double*)_Val;
                *(double*)((nint)_Ptr + 8) = *(double*)((nint)_Val + 8);
                *(double*)((nint)_Ptr + 16) = *(double*)((nint)_Val + 16);
                *(int*)((nint)_Ptr + 24) = *(int*)((nint)_Val + 24);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, (void*)_Ptr);
            }
        }
    }

    internal unsafe static PointNum* Forward(PointNum* _Arg)
    {
        return _Arg;
    }

    internal unsafe static std.hi* Move(std.hi* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Moves a std.hi through bbd, with the same release-on-throw guard as ConsVal.
    /// </summary>
    internal unsafe static void ConstructMove(std.hv* self, std.hi* _Ptr, std.hi* _Val)
    {
        std.hi* ptr = _Ptr;
        bool flag = false;
        try
        {
            if (_Ptr != null)
            {
                bbd(_Ptr, _Val);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, (void*)_Ptr);
            }
        }
    }

    internal unsafe static std.hi* Forward(std.hi* _Arg)
    {
        return _Arg;
    }

    internal unsafe static DrawPoint* Move(DrawPoint* _Arg)
    {
        return _Arg;
    }

    internal unsafe static DrawPoint* Forward(DrawPoint* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Tagged form of the ZcDMMXMLAttribute teardown. It advances _First itself by 16 bytes and
    /// calls blh on each element.
    /// </summary>
    internal unsafe static void DestroyRange(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, std.hk* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            do
            {
                blh(_Al, _First);
                _First = (ZcDMMXMLAttribute*)((nint)_First + 16);
            } while (_First != _Last);
        }
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Assigns 36-byte ZcDMMEPlotProperty elements in order and returns the destination just past
    /// the last one written.
    /// </summary>
    internal unsafe static ZcDMMEPlotProperty* Copy(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, ZcDMMEPlotProperty* _Dest, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            // The source cursor starts 8 bytes into the element, so its −8, −4, 0, +4 and +8 reads
            // are the ints at offsets 0, 4, 8, 12 and 16. The loop stops when cursor − 8 reaches
            // _Last.
            ZcDMMEPlotProperty* ptr = (ZcDMMEPlotProperty*)((nint)_First + 8);
            do
            {
                // The self-assignment check compares the destination with the start of the source
                // element (cursor − 8), not with the cursor itself.
                if ((nint)_Dest != (nint)ptr - 8)
                {
                    ayq(_Dest, *(int*)((nint)ptr - 8));
                    ayr(_Dest, *(int*)((nint)ptr - 4));
                    ayn(_Dest, *(int*)ptr);
                    ayo(_Dest, *(int*)((nint)ptr + 4));
                    ayp(_Dest, *(int*)((nint)ptr + 8));
                    // The part of the element that starts at offset 20 is copied as a std.hb
                    // through azt, not field by field.
                    azt((std.hb*)((nint)_Dest + 20), (std.hb*)((nint)ptr + 12));
                }
                _Dest = (ZcDMMEPlotProperty*)((nint)_Dest + 36);
                ptr = (ZcDMMEPlotProperty*)((nint)ptr + 36);
            } while ((nint)ptr - 8 != (nint)_Last);
        }
        return _Dest;
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(ZcDMMWideString* _First, ZcDMMWideString* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Assigns 12-byte string records: the buffer pointer is at offset 4 and the length at offset
    /// 8. The destination's old buffer is released and the source text is copied into a new buffer;
    /// offset 0 is not touched.
    /// </summary>
    internal unsafe static ZcDMMWideString* Copy(ZcDMMWideString* _First, ZcDMMWideString* _Last, ZcDMMWideString* _Dest, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            // Starting 8 bytes in makes *ptr the source length and ptr − 4 the source buffer; the
            // loop ends when ptr − 8 reaches _Last.
            ZcDMMWideString* ptr = (ZcDMMWideString*)((nint)_First + 8);
            do
            {
                // A non-zero destination buffer is freed through coz, and its pointer and length
                // are cleared before the new contents are written.
                uint num = (uint)(*(int*)((nint)_Dest + 4));
                if (num != 0)
                {
                    coz((void*)num);
                    *(int*)((nint)_Dest + 4) = 0;
                    *(int*)((nint)_Dest + 8) = 0;
                }
                *(int*)((nint)_Dest + 8) = 0;
                *(int*)((nint)_Dest + 8) = *(int*)ptr;
                // With a source length of 0, no buffer is allocated, so the destination ends with
                // a null buffer and length 0.
                uint num2 = (uint)(*(int*)ptr);
                char* ptr2 = (char*)(*(int*)((nint)ptr - 4));
                if (num2 > 0)
                {
                    *(int*)((nint)_Dest + 8) = (int)num2;
                    // The buffer size is (length + 1) × 2 bytes, which leaves room for a
                    // terminating character, and it saturates to uint.MaxValue when length + 1
                    // would pass int.MaxValue. For example, length 5 gives 12 bytes.
                    uint num3 = ((num2 + 1 <= 2147483647) ? (num2 + 1 << 1) : uint.MaxValue);
                    void* ptr3 = cpg(num3);
                    *(int*)((nint)_Dest + 4) = (int)ptr3;
                    // Copies length × 2 + 2 bytes, so the source's terminating character comes
                    // along; for length 5 that is all 12 bytes.
                    memmove(ptr3, ptr2, num2 * 2 + 2);
                }
                _Dest = (ZcDMMWideString*)((nint)_Dest + 12);
                ptr = (ZcDMMWideString*)((nint)ptr + 12);
            } while ((nint)ptr - 8 != (nint)_Last);
        }
        return _Dest;
    }

    internal unsafe static void DestroyRange(NumMap* _First, NumMap* _Last, std.hq* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
    }

    /// <summary>
    /// Does the same work as Copy: each field is assigned through ayc to ayi, and the source
    /// elements are left as they were.
    /// </summary>
    internal unsafe static ZcDMMXMLAttribute* Move(ZcDMMXMLAttribute* _First, ZcDMMXMLAttribute* _Last, ZcDMMXMLAttribute* _Dest, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            ZcDMMXMLAttribute* ptr = _First;
            do
            {
                if (_Dest != ptr)
                {
                    *(int*)_Dest = 0;
                    *(int*)((nint)_Dest + 4) = 0;
                    *(int*)((nint)_Dest + 8) = 0;
                    *(int*)((nint)_Dest + 12) = 0;
                    ayc(_Dest, *(int*)ptr);
                    aye(_Dest, *(int*)((nint)ptr + 4));
                    ayg(_Dest, *(int*)((nint)ptr + 8));
                    ayi(_Dest, *(int*)((nint)ptr + 12));
                }
                _Dest = (ZcDMMXMLAttribute*)((nint)_Dest + 16);
                ptr = (ZcDMMXMLAttribute*)((nint)ptr + 16);
            } while (ptr != _Last);
        }
        return _Dest;
    }

    /// <summary>
    /// Copies ZcDMMEPlotProperty elements into raw memory through bln with the given allocator.
    /// </summary>
    internal unsafe static ZcDMMEPlotProperty* UninitializedCopy(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, ZcDMMEPlotProperty* _Dest, std.hm* _Al)
    {
        return bln(_First, _Last, _Dest, _Al, 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    /// <summary>
    /// Calls blo on each 36-byte element, advancing _First until it equals _Last.
    /// </summary>
    internal unsafe static void DestroyRange(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, std.hm* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            do
            {
                blo(_Al, _First);
                _First = (ZcDMMEPlotProperty*)((nint)_First + 36);
            } while (_First != _Last);
        }
    }

    /// <summary>
    /// Calls blp on each 12-byte string record in the range.
    /// </summary>
    internal unsafe static void DestroyRange(ZcDMMWideString* _First, ZcDMMWideString* _Last, std.ho* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            do
            {
                blp(_Al, _First);
                _First = (ZcDMMWideString*)((nint)_First + 12);
            } while (_First != _Last);
        }
    }

    /// <summary>
    /// Copies NumMap elements through blr with the allocator supplied by the caller.
    /// </summary>
    internal unsafe static NumMap* UninitializedCopy(NumMap* _First, NumMap* _Last, NumMap* _Dest, std.hq* _Al)
    {
        return blr(_First, _Last, _Dest, _Al, 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static PointNum* UninitializedCopy(PointNum* _First, PointNum* _Last, PointNum* _Dest, std.ht* _Al)
    {
        return blt(_First, _Last, _Dest, _Al, 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(PointNum* _First, PointNum* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    internal unsafe static void DestroyRange(PointNum* _First, PointNum* _Last, std.ht* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
    }

    /// <summary>
    /// Copies std.hi elements through blw with the allocator supplied by the caller.
    /// </summary>
    internal unsafe static std.hi* UninitializedCopy(std.hi* _First, std.hi* _Last, std.hi* _Dest, std.hv* _Al)
    {
        return blw(_First, _Last, _Dest, _Al, 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(std.hi* _First, std.hi* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Calls blx on each 16-byte std.hi element until _First equals _Last.
    /// </summary>
    internal unsafe static void DestroyRange(std.hi* _First, std.hi* _Last, std.hv* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
        if (_First != _Last)
        {
            do
            {
                blx(_Al, _First);
                _First = (std.hi*)((nint)_First + 16);
            } while (_First != _Last);
        }
    }

    /// <summary>
    /// Copies DrawPoint elements through blz with the allocator supplied by the caller.
    /// </summary>
    internal unsafe static DrawPoint* UninitializedCopy(DrawPoint* _First, DrawPoint* _Last, DrawPoint* _Dest, std.hx* _Al)
    {
        return blz(_First, _Last, _Dest, _Al, 0, default(std._Nonscalar_ptr_iterator_tag));
    }

    internal unsafe static std._Nonscalar_ptr_iterator_tag PointerCategory(DrawPoint* _First, DrawPoint* _Last)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    internal unsafe static void DestroyRange(DrawPoint* _First, DrawPoint* _Last, std.hx* _Al, std._Nonscalar_ptr_iterator_tag __unnamed003)
    {
    }

    /// <summary>
    /// Form with no allocator: builds a ZcDMMEPlotProperty at _Ptr through ayl when _Ptr is not
    /// null, and releases the memory if ayl throws.
    /// </summary>
    internal unsafe static void Construct(ZcDMMEPlotProperty* _Ptr, ZcDMMEPlotProperty* _Val)
    {
        ZcDMMEPlotProperty* ptr = _Ptr;
        void* p = (void*)_Ptr;
        bool flag = false;
        try
        {
            if (_Ptr != null)
            {
                ayl(_Ptr, _Val);
            }
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                delete((void*)ptr, p);
            }
        }
    }
}
