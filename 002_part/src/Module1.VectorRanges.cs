/*
 * Helpers that copy, build, tear down, measure and step over packed arrays of DrawPoint (16-byte),
 * ZcDMMWideString (12-byte), ZcDMMEPlotProperty (36-byte) and PointNum (28-byte) values, plus thin
 * wrappers over GDI drawing calls. The vector helpers treat a container as raw 32-bit words: word
 * 0 is the buffer start, word 4 the next free slot and word 8 the limit, while the block at offset
 * 12 is passed on as the allocator-typed argument. The Construct, Emplace and Transfer helpers
 * skip a null destination, copy into caller-supplied storage, and pass that storage to delete if
 * the copy throws. The DrawPoint-vector Destroy, Release and Delete helpers free the buffer and
 * zero its three words, so after MoveAssignDrawPointVector only the destination holds a buffer.
 * The Distance, Advance and Difference helpers turn byte offsets into element counts using each
 * element size.
 */
using System;

internal partial class Module1
{
    /// <summary>
    /// Copies a PointNum from _Val into the storage at _Ptr one field at a time: three doubles at
    /// offsets 0, 8 and 16 and an int at 24, 28 bytes in all. A null _Ptr is accepted and nothing
    /// is written.
    /// </summary>
    internal static unsafe void ConstructPointNumAt(PointNum* _Ptr, PointNum* _Val)
    {
        // _Pnode and target both keep the destination so the failure path below can pass it to the
        // two-argument delete.
        void* _Pnode = (void*)_Ptr;
        PointNum* target = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                *(double*)_Ptr = *(double*)_Val;
                *(double*)((nint)_Ptr + 8) = *(double*)((nint)_Val + 8);
                *(double*)((nint)_Ptr + 16) = *(double*)((nint)_Val + 16);
                *(int*)((nint)_Ptr + 24) = *(int*)((nint)_Val + 24);
                // Set only after all four fields are written; if anything before this throws,
                // completed stays false and the finally block releases the destination.
                completed = true;
            }
        }
        finally
        {
            // Reached with completed false only on the exceptional path, since both normal
            // branches set it to true.
            if (!completed)
            {
                delete((void*)target, _Pnode);
            }
        }
    }

    /// <summary>
    /// Builds a value at _Ptr from _Val through bbd, using the same null check and delete-on-throw
    /// guard as ConstructPointNumAt.
    /// </summary>
    internal static unsafe void ConstructDrawPointVectorAt(std.hi* _Ptr, std.hi* _Val)
    {
        void* _Pnode = (void*)_Ptr;
        std.hi* target = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                bbd(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, _Pnode);
            }
        }
    }

    /// <summary>
    /// Performs the same 28-byte field copy as ConstructPointNumAt, but without a null check or
    /// guard, and returns _Dest so that assignments can be chained.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe PointNum* AssignPointNum(PointNum* _Dest, PointNum* _Val)
    {
        *(double*)_Dest = *(double*)_Val;
        *(double*)((nint)_Dest + 8) = *(double*)((nint)_Val + 8);
        *(double*)((nint)_Dest + 16) = *(double*)((nint)_Val + 16);
        *(int*)((nint)_Dest + 24) = *(int*)((nint)_Val + 24);
        return _Dest;
    }

    /// <summary>
    /// Reads the 32-bit word at the start of the iterator and returns it as the address of the
    /// DrawPoint it refers to.
    /// </summary>
    internal static unsafe DrawPoint* IteratorPointer(std.br* self)
    {
        return (DrawPoint*)*(int*)self;
    }

    /// <summary>
    /// Copies word 0 of the container into the result iterator, which gives the first element;
    /// VectorEnd does the same with word 4.
    /// </summary>
    internal static unsafe std.bs* VectorBegin(std.hi* self, std.bs* retstr)
    {
        *(int*)retstr = *(int*)self;
        return retstr;
    }

    /// <summary>
    /// Word 4 marks the slot after the last stored point, so VectorBegin and VectorEnd together
    /// span exactly the stored elements.
    /// </summary>
    internal static unsafe std.bs* VectorEnd(std.hi* self, std.bs* retstr)
    {
        *(int*)retstr = *(int*)((nint)self + 4);
        return retstr;
    }

    /// <summary>
    /// The tag values carry no data; the random-access tag is converted to the forward tag only so
    /// that it fits bmk's parameter type.
    /// </summary>
    internal static unsafe void InsertWideStringRange(std.fg* self, std.bn _Where, std.bn _First, std.bn _Last)
    {
        std.random_access_iterator_tag category = default(std.random_access_iterator_tag);
        std.forward_iterator_tag _Is_OI = category;
        bmk(self, _Where, _First, _Last, _Is_OI);
    }

    /// <summary>
    /// Performs the same tag conversion as InsertWideStringRange and forwards to bml for the
    /// plot-property container.
    /// </summary>
    internal static unsafe void InsertPlotPropertyRange(std.hc* self, std.bo _Where, std.bo _First, std.bo _Last)
    {
        std.random_access_iterator_tag category = default(std.random_access_iterator_tag);
        std.forward_iterator_tag _Is_OI = category;
        bml(self, _Where, _First, _Last, _Is_OI);
    }

    /// <summary>
    /// Passes the range to boj, with the block at offset 12 of self as its std.hx* argument, and
    /// returns boj's result.
    /// </summary>
    internal static unsafe DrawPoint* MoveDrawPointRange(std.hi* self, std.br _First, std.br _Last, DrawPoint* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return boj(_First, _Last, _Ptr, (std.hx*)((nint)self + 12), _Is_vec);
    }

    /// <summary>
    /// Rotates [_First,_Last) through bol so that the block starting at _Mid comes first, and
    /// returns the new position of the element that was at _First.
    /// </summary>
    internal static unsafe DrawPoint* RotateDrawPoints(DrawPoint* _First, DrawPoint* _Mid, DrawPoint* _Last)
    {
        // When either half is empty the rotation would change nothing, so bol is skipped and
        // _First is returned unchanged.
        if ((nint)_First != (nint)_Mid && (nint)_Mid != (nint)_Last)
        {
            bol(_First, _Mid, _Last, 0, 0);
            // The old first element moves forward by the length of [_Mid,_Last). For example, with
            // _First 0x100, _Mid 0x120 and _Last 0x150, that length is 0x30 >> 4 = 3 points, so
            // the result is 0x100 + 3*16 = 0x130.
            _First = (DrawPoint*)(((nint)_Last - (nint)_Mid >> 4) * 16 + (nint)_First);
        }
        return _First;
    }

    /// <summary>
    /// The Unchecked, Unfancy, Unwrap, Pass, AddressOf and Forward helpers all return their
    /// argument unchanged, because the iterators here are already plain addresses.
    /// </summary>
    internal static unsafe NumMap* UncheckedNumMap(NumMap* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Tears down the attribute at _Pdest through ayb; this helper does not free the attribute's
    /// storage.
    /// </summary>
    internal static unsafe void DestroyXmlAttributeAt(std.hk* _Alval, ZcDMMXMLAttribute* _Pdest)
    {
        ayb(_Pdest);
    }

    internal static unsafe ZcDMMEPlotProperty* UncheckedPlotProperty(ZcDMMEPlotProperty* _Arg)
    {
        return _Arg;
    }

    internal static unsafe ZcDMMWideString* UncheckedWideString(ZcDMMWideString* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Does nothing, so NumMap elements get no per-element teardown here. The other NumMap,
    /// PointNum and DrawPoint Destroy and Release helpers in this file are empty in the same way.
    /// </summary>
    internal static unsafe void DestroyNumMapAt(std.hq* _Alval, NumMap* _Pdest)
    {
    }

    internal static unsafe ZcDMMXMLAttribute* UncheckedXmlAttribute(ZcDMMXMLAttribute* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// The Null helpers ignore their argument and return a null pointer of the element type.
    /// </summary>
    internal static unsafe ZcDMMEPlotProperty* NullPlotProperty(ZcDMMEPlotProperty* self)
    {
        return null;
    }

    internal static unsafe void DestroyPlotPropertyAt(std.hm* _Alval, ZcDMMEPlotProperty* _Pdest)
    {
        aym(_Pdest);
    }

    internal static unsafe NumMap* NullNumMap(NumMap* self)
    {
        return null;
    }

    internal static unsafe PointNum* NullPointNum(PointNum* self)
    {
        return null;
    }

    internal static unsafe void DestroyPointNumAt(std.ht* _Alval, PointNum* _Pdest)
    {
    }

    internal static unsafe std.hi* NullDrawPointVector(std.hi* self)
    {
        return null;
    }

    /// <summary>
    /// Frees the buffer held by the vector at _Pdest and clears the vector: cok runs on the object
    /// first, then delete runs on the buffer address in word 0.
    /// </summary>
    internal static unsafe void DestroyDrawPointVectorAt(std.hv* _Alval, std.hi* _Pdest)
    {
        // A zero word 0 means there is no buffer, so nothing is freed. Because all three words are
        // zeroed afterwards, a second call on the same object takes this branch and deletes
        // nothing.
        if (*(int*)_Pdest != 0)
        {
            cok((std._Container_base0*)_Pdest);
            delete(*(int*)_Pdest);
        }
        *(int*)_Pdest = 0;
        *(int*)((nint)_Pdest + 4) = 0;
        *(int*)((nint)_Pdest + 8) = 0;
    }

    internal static unsafe DrawPoint* NullDrawPoint(DrawPoint* self)
    {
        return null;
    }

    internal static unsafe void DestroyDrawPointAt(std.hx* _Alval, DrawPoint* _Pdest)
    {
    }

    /// <summary>
    /// Works like MoveDrawPointRange but takes std.bs iterators and forwards to bow.
    /// </summary>
    internal static unsafe DrawPoint* MoveDrawPointConstRange(std.hi* self, std.bs _First, std.bs _Last, DrawPoint* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bow(_First, _Last, _Ptr, (std.hx*)((nint)self + 12), _Is_vec);
    }

    /// <summary>
    /// DestroyXmlAttribute and DestroyPlotProperty only run ayb or aym on the element; freeing its
    /// memory is left to the caller.
    /// </summary>
    internal static unsafe void DestroyXmlAttribute(std.hk* self, ZcDMMXMLAttribute* _Ptr)
    {
        ayb(_Ptr);
    }

    internal static unsafe void DestroyPlotProperty(std.hm* self, ZcDMMEPlotProperty* _Ptr)
    {
        aym(_Ptr);
    }

    internal static unsafe void DestroyNumMap(std.hq* self, NumMap* _Ptr)
    {
    }

    internal static unsafe void DestroyPointNum(std.ht* self, PointNum* _Ptr)
    {
    }

    /// <summary>
    /// Follows the same free-and-zero sequence as DestroyDrawPointVectorAt, with the same behaviour
    /// when word 0 is zero.
    /// </summary>
    internal static unsafe void DestroyDrawPointVector(std.hv* self, std.hi* _Ptr)
    {
        if (*(int*)_Ptr != 0)
        {
            cok((std._Container_base0*)_Ptr);
            delete(*(int*)_Ptr);
        }
        *(int*)_Ptr = 0;
        *(int*)((nint)_Ptr + 4) = 0;
        *(int*)((nint)_Ptr + 8) = 0;
    }

    internal static unsafe void DestroyDrawPoint(std.hx* self, DrawPoint* _Ptr)
    {
    }

    /// <summary>
    /// Forwards to boj with the caller's std.hx*, whereas MoveDrawPointRange makes the same call
    /// with the block at self + 12.
    /// </summary>
    internal static unsafe DrawPoint* CopyMoveDrawPoints(std.br _First, std.br _Last, DrawPoint* _Dest, std.hx* _Al)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return boj(_First, _Last, _Dest, _Al, _Is_vec);
    }

    internal static unsafe DrawPoint* UnwrapDrawPoint(DrawPoint* _Src)
    {
        return _Src;
    }

    /// <summary>
    /// Returns the category pointer it was given; the iterator argument is not read.
    /// </summary>
    internal static unsafe std.random_access_iterator_tag* DrawPointIteratorCategory(std.random_access_iterator_tag* category, DrawPoint** iterator)
    {
        return category;
    }

    /// <summary>
    /// Performs the same rotation as RotateDrawPoints, but without the empty-range checks or the
    /// computed result.
    /// </summary>
    internal static unsafe void ReverseDrawPoints(DrawPoint* _First, DrawPoint* _Mid, DrawPoint* _Last, std.random_access_iterator_tag category)
    {
        bol(_First, _Mid, _Last, 0, 0);
    }

    /// <summary>
    /// Shifting the byte distance right by 4 gives whole 16-byte DrawPoints; for example, 0x100 to
    /// 0x140 is 0x40 &gt;&gt; 4 = 4.
    /// </summary>
    internal static unsafe int DrawPointDistance(DrawPoint* _First, DrawPoint* _Last)
    {
        return (int)((nint)_Last - (nint)_First >> 4);
    }

    /// <summary>
    /// Moves the pointer stored at _Where by _Off whole points of 16 bytes each. A negative _Off
    /// moves it back, so _Off = -2 subtracts 32.
    /// </summary>
    internal static unsafe void AdvanceDrawPoint(DrawPoint** _Where, int _Off)
    {
        *(int*)_Where = *(int*)_Where + _Off * 16;
    }

    /// <summary>
    /// Copy-constructs an attribute at _Pdest from _Src through axz. A null _Pdest does nothing,
    /// and if axz throws, the finally block passes _Pdest to delete.
    /// </summary>
    internal static unsafe void ConstructXmlAttribute(std.hk* _Alval, ZcDMMXMLAttribute* _Pdest, ZcDMMXMLAttribute* _Src)
    {
        ZcDMMXMLAttribute* target = _Pdest;
        bool completed = false;
        try
        {
            if (_Pdest == null)
            {
                completed = true;
            }
            else
            {
                axz(_Pdest, _Src);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Uses the same guard as ConstructXmlAttribute, with ayl doing the copy.
    /// </summary>
    internal static unsafe void ConstructPlotProperty(std.hm* _Alval, ZcDMMEPlotProperty* _Pdest, ZcDMMEPlotProperty* _Src)
    {
        ZcDMMEPlotProperty* target = _Pdest;
        bool completed = false;
        try
        {
            if (_Pdest == null)
            {
                completed = true;
            }
            else
            {
                ayl(_Pdest, _Src);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Allocator-style form of ConstructPointNumAt that performs the same 28-byte copy under the
    /// same guard.
    /// </summary>
    internal static unsafe void ConstructPointNum(std.ht* _Alval, PointNum* _Pdest, PointNum* _Src)
    {
        PointNum* target = _Pdest;
        bool completed = false;
        try
        {
            if (_Pdest == null)
            {
                completed = true;
            }
            else
            {
                *(double*)_Pdest = *(double*)_Src;
                *(double*)((nint)_Pdest + 8) = *(double*)((nint)_Src + 8);
                *(double*)((nint)_Pdest + 16) = *(double*)((nint)_Src + 16);
                *(int*)((nint)_Pdest + 24) = *(int*)((nint)_Src + 24);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Move-constructs a DrawPoint vector at _Pdest from _Src, leaving _Src with three zero words.
    /// </summary>
    internal static unsafe void ConstructDrawPointVector(std.hv* _Alval, std.hi* _Pdest, std.hi* _Src)
    {
        std.hi* target = _Pdest;
        bool completed = false;
        try
        {
            if (_Pdest == null)
            {
                completed = true;
            }
            else
            {
                *(int*)_Pdest = 0;
                *(int*)((nint)_Pdest + 4) = 0;
                *(int*)((nint)_Pdest + 8) = 0;
                // The three words are zeroed first because MoveAssignDrawPointVector frees word 0
                // whenever it is non-zero; leftover bytes in fresh storage would otherwise be
                // passed to delete.
                MoveAssignDrawPointVector(_Pdest, _Src);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Const-iterator counterpart of CopyMoveDrawPoints, forwarded to bow.
    /// </summary>
    internal static unsafe DrawPoint* CopyMoveDrawPointsConst(std.bs _First, std.bs _Last, DrawPoint* _Dest, std.hx* _Al)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bow(_First, _Last, _Dest, _Al, _Is_vec);
    }

    /// <summary>
    /// The Release helpers tear down one element in place: attributes through ayb, plot properties
    /// through aym, and a DrawPoint vector through the same free-and-zero steps as
    /// DestroyDrawPointVectorAt.
    /// </summary>
    internal static unsafe void ReleaseXmlAttribute(ZcDMMXMLAttribute* _Ptr)
    {
        ayb(_Ptr);
    }

    internal static unsafe void ReleasePlotProperty(ZcDMMEPlotProperty* _Ptr)
    {
        aym(_Ptr);
    }

    internal static unsafe void ReleaseNumMap(NumMap* _Ptr)
    {
    }

    internal static unsafe void ReleasePointNum(PointNum* _Ptr)
    {
    }

    internal static unsafe void ReleaseDrawPointVector(std.hi* _Ptr)
    {
        if (*(int*)_Ptr != 0)
        {
            cok((std._Container_base0*)_Ptr);
            delete(*(int*)_Ptr);
        }
        *(int*)_Ptr = 0;
        *(int*)((nint)_Ptr + 4) = 0;
        *(int*)((nint)_Ptr + 8) = 0;
    }

    internal static unsafe void ReleaseDrawPoint(DrawPoint* _Ptr)
    {
    }

    /// <summary>
    /// Runs ayb on self, then frees self's own memory only when bit 0 of flags is set: flags 1
    /// tears down and frees, while flags 0 only tears down. Self is returned in both cases.
    /// </summary>
    internal static unsafe void* DeleteXmlAttribute(ZcDMMXMLAttribute* self, uint flags)
    {
        ayb(self);
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return (void*)self;
    }

    /// <summary>
    /// Applies the same flag rule as DeleteXmlAttribute, with aym as the teardown.
    /// </summary>
    internal static unsafe void* DeletePlotProperty(ZcDMMEPlotProperty* self, uint flags)
    {
        aym(self);
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return (void*)self;
    }

    /// <summary>
    /// Empties the vector as DestroyDrawPointVector does, then frees the vector object itself when
    /// bit 0 of flags is set.
    /// </summary>
    internal static unsafe void* DeleteDrawPointVector(std.hi* self, uint flags)
    {
        if (*(int*)self != 0)
        {
            cok((std._Container_base0*)self);
            delete(*(int*)self);
        }
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        if ((flags & 1u) != 0u)
        {
            delete((void*)self);
        }
        return (void*)self;
    }

    /// <summary>
    /// The Emplace forms repeat the Construct pattern: _Ptr1 keeps the destination for the failure
    /// path, which deletes it only when ayl throws.
    /// </summary>
    internal static unsafe void EmplacePlotProperty(std.hm* self, ZcDMMEPlotProperty* _Ptr, ZcDMMEPlotProperty* _Val)
    {
        ZcDMMEPlotProperty* _Ptr1 = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                ayl(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)_Ptr1, (void*)_Ptr);
            }
        }
    }

    /// <summary>
    /// Computes capacity in elements from the byte span between word 0 and word 8, divided by the
    /// 12-byte element size; a span of 120 bytes gives 10.
    /// </summary>
    internal static unsafe uint WideStringCapacity(std.fg* self)
    {
        return (uint)((*(int*)((nint)self + 8) - *(int*)self) / 12);
    }

    /// <summary>
    /// Counts elements from word 0 to word 4; for example, start 0x200 and next free slot 0x224 are
    /// 36 bytes apart, which is 3 strings.
    /// </summary>
    internal static unsafe uint WideStringCount(std.fg* self)
    {
        return (uint)((*(int*)((nint)self + 4) - *(int*)self) / 12);
    }

    /// <summary>
    /// Returns a fixed cap, which CalculateWideStringGrowth also tests against.
    /// </summary>
    internal static unsafe uint WideStringMaxCount(std.fg* self)
    {
        return 357913941u;
    }

    /// <summary>
    /// Proposes a new capacity when at least _Count elements are needed: normally the current
    /// capacity grown by half, but never less than _Count.
    /// </summary>
    internal static unsafe uint CalculateWideStringGrowth(std.fg* self, uint _Count)
    {
        uint growth;
        uint capacity = (uint)((*(int*)((nint)self + 8) - *(int*)self) / 12);
        uint half = capacity >> 1;
        // The test is written as cap - half < capacity so that the check itself cannot wrap. With
        // capacity 10, half is 5 and growth is 15; with capacity 300000000, the cap minus
        // 150000000 is below capacity, so growth becomes 0 and _Count is used.
        if (357913941u - half < capacity)
        {
            growth = 0u;
        }
        else
        {
            growth = half + capacity;
        }
        uint result = growth;
        // A request larger than the 1.5x step is taken as is: capacity 10 with _Count 20 gives 20,
        // while _Count 12 gives 15.
        if (growth < _Count)
        {
            result = _Count;
        }
        return result;
    }

    /// <summary>
    /// Does nothing with the range it is given.
    /// </summary>
    internal static unsafe void OrphanWideStringRange(std.fg* self, ZcDMMWideString* first, ZcDMMWideString* last)
    {
    }

    /// <summary>
    /// Requests room for _Count strings from box and returns box's pointer unchanged.
    /// </summary>
    internal static unsafe ZcDMMWideString* AllocateWideStrings(std.ho* self, uint _Count)
    {
        return box(_Count, 0);
    }

    /// <summary>
    /// Emplace form of ConstructPointNum, with the same 28-byte copy and delete-on-throw guard.
    /// </summary>
    internal static unsafe void EmplacePointNum(std.ht* self, PointNum* _Ptr, PointNum* _Val)
    {
        PointNum* _Ptr1 = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                *(double*)_Ptr = *(double*)_Val;
                *(double*)((nint)_Ptr + 8) = *(double*)((nint)_Val + 8);
                *(double*)((nint)_Ptr + 16) = *(double*)((nint)_Val + 16);
                *(int*)((nint)_Ptr + 24) = *(int*)((nint)_Val + 24);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)_Ptr1, (void*)_Ptr);
            }
        }
    }

    /// <summary>
    /// Emplace form of ConstructDrawPointVector: zeroes the slot, then moves _Val into it, leaving
    /// _Val empty.
    /// </summary>
    internal static unsafe void EmplaceDrawPointVector(std.hv* self, std.hi* _Ptr, std.hi* _Val)
    {
        std.hi* _Ptr1 = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                *(int*)_Ptr = 0;
                *(int*)((nint)_Ptr + 4) = 0;
                *(int*)((nint)_Ptr + 8) = 0;
                MoveAssignDrawPointVector(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)_Ptr1, (void*)_Ptr);
            }
        }
    }

    /// <summary>
    /// Computes the element distance between two iterators from their 32-bit addresses. The shift
    /// is arithmetic, so self before _Right gives a negative count: 0x100 - 0x140 = -0x40 &gt;&gt;
    /// 4 = -4.
    /// </summary>
    internal static unsafe int IteratorDifference(std.br* self, std.bs* _Right)
    {
        return *(int*)self - *(int*)_Right >> 4;
    }

    /// <summary>
    /// Returns the same fixed cap as WideStringMaxCount.
    /// </summary>
    internal static unsafe uint DrawPointVectorMaxCount(std.ho* self)
    {
        return 357913941u;
    }

    /// <summary>
    /// Zeroes self so that MoveAssignDrawPointVector finds no buffer to free, then takes _Right's
    /// buffer and returns self.
    /// </summary>
    internal static unsafe std.hi* MoveConstructDrawPointVector(std.hi* self, std.hi* _Right)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        MoveAssignDrawPointVector(self, _Right);
        return self;
    }

    internal static unsafe int ConstIteratorDifference(std.bs* self, std.bs* _Right)
    {
        return *(int*)self - *(int*)_Right >> 4;
    }

    /// <summary>
    /// Transfers _Right's buffer to self: self's old buffer is freed, the three words are copied
    /// across, and _Right is zeroed. Zeroing _Right means a later Destroy of _Right frees nothing.
    /// </summary>
    internal static unsafe void MoveAssignDrawPointVector(std.hi* self, std.hi* _Right)
    {
        // Guards against a self-move; without this check, the buffer would be freed and its
        // now-dead words copied back into the same object.
        if ((nint)self != (nint)_Right)
        {
            if (*(int*)self != 0)
            {
                cok((std._Container_base0*)self);
                delete(*(int*)self);
            }
            *(int*)self = 0;
            *(int*)((nint)self + 4) = 0;
            *(int*)((nint)self + 8) = 0;
            // col is called after self is cleared but while _Right still holds its buffer words.
            col((std._Container_base0*)self, (std._Container_base0*)_Right);
            *(int*)self = *(int*)_Right;
            *(int*)((nint)self + 4) = *(int*)((nint)_Right + 4);
            *(int*)((nint)self + 8) = *(int*)((nint)_Right + 8);
            *(int*)_Right = 0;
            *(int*)((nint)_Right + 4) = 0;
            *(int*)((nint)_Right + 8) = 0;
        }
    }

    /// <summary>
    /// Appends a copy of *_Val at word 4. If word 4 has reached word 8 it first grows through bdt,
    /// then advances word 4 by one 16-byte point.
    /// </summary>
    internal static unsafe void PushBackDrawPoint(std.hi* self, DrawPoint* _Val)
    {
        uint last = (uint)(*(int*)((nint)self + 4));
        // True when _Val points into the current elements, at or after word 0 and before word 4.
        bool insideVector = !((nuint)(nint)_Val >= last) && !((uint)(*(int*)self) > (nuint)(nint)_Val);
        if (insideVector)
        {
            // The source is kept as an index rather than an address, so after bdt it is rebuilt
            // from word 0 as read at that point. For example, with start 0x1000 and _Val at
            // 0x1020, the index is 2 and the source becomes word 0 + 32.
            uint index = (uint)(int)((nint)_Val - *(int*)self >> 4);
            // last was read before any growth; when it equals word 8, no free slot remains.
            if ((int)last == *(int*)((nint)self + 8))
            {
                bdt(self, 1u);
            }
            // bmz builds the new point in the slot at word 4 from the re-derived source address.
            bmz((std.hx*)((nint)self + 12), (DrawPoint*)*(int*)((nint)self + 4), (DrawPoint*)((int)(index * 16u) + *(int*)self));
            *(int*)((nint)self + 4) = *(int*)((nint)self + 4) + 16;
        }
        else
        {
            // _Val lies outside the vector, so its address is used directly, even after bdt.
            if ((int)last == *(int*)((nint)self + 8))
            {
                bdt(self, 1u);
            }
            bmz((std.hx*)((nint)self + 12), (DrawPoint*)*(int*)((nint)self + 4), _Val);
            *(int*)((nint)self + 4) = *(int*)((nint)self + 4) + 16;
        }
    }

    /// <summary>
    /// Returns the allocator passed in without reading self.
    /// </summary>
    internal static unsafe std.hx* SelectDrawPointAllocator(std.hi* self, std.hx* allocator)
    {
        return allocator;
    }

    /// <summary>
    /// Forwards the range to bpu, with the block at self + 12 as its std.ho* argument and an extra
    /// 0.
    /// </summary>
    internal static unsafe ZcDMMWideString* MoveWideStringRange(std.fg* self, ZcDMMWideString* _First, ZcDMMWideString* _Last, ZcDMMWideString* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bpu(_First, _Last, _Ptr, (std.ho*)((nint)self + 12), 0, _Is_vec);
    }

    /// <summary>
    /// Iterator-range variant of MoveWideStringRange, forwarded to bpw.
    /// </summary>
    internal static unsafe ZcDMMWideString* MoveWideStringIteratorRange(std.fg* self, std.bn _First, std.bn _Last, ZcDMMWideString* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bpw(_First, _Last, _Ptr, (std.ho*)((nint)self + 12), _Is_vec);
    }

    /// <summary>
    /// String version of RotateDrawPoints for 12-byte elements. For example, _First 0x100, _Mid
    /// 0x118 and _Last 0x13C give 36 / 12 * 12 = 36 bytes, so the result is 0x124.
    /// </summary>
    internal static unsafe ZcDMMWideString* RotateWideStrings(ZcDMMWideString* _First, ZcDMMWideString* _Mid, ZcDMMWideString* _Last)
    {
        if ((nint)_First != (nint)_Mid && (nint)_Mid != (nint)_Last)
        {
            bpy(_First, _Mid, _Last, 0, 0);
            _First = (ZcDMMWideString*)(((nint)_Last - (nint)_Mid) / 12 * 12 + (nint)_First);
        }
        return _First;
    }

    /// <summary>
    /// Forwards a plot-property range to bqc, with the block at self + 12.
    /// </summary>
    internal static unsafe ZcDMMEPlotProperty* MovePlotPropertyRange(std.hc* self, std.bo _First, std.bo _Last, ZcDMMEPlotProperty* _Ptr)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bqc(_First, _Last, _Ptr, (std.hm*)((nint)self + 12), _Is_vec);
    }

    /// <summary>
    /// Rotation for 36-byte plot properties through bqe; the result moves _First forward by the
    /// whole-element length of [_Mid,_Last).
    /// </summary>
    internal static unsafe ZcDMMEPlotProperty* RotatePlotProperties(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Mid, ZcDMMEPlotProperty* _Last)
    {
        if ((nint)_First != (nint)_Mid && (nint)_Mid != (nint)_Last)
        {
            bqe(_First, _Mid, _Last, 0, 0);
            _First = (ZcDMMEPlotProperty*)(((nint)_Last - (nint)_Mid) / 36 * 36 + (nint)_First);
        }
        return _First;
    }

    internal static unsafe DrawPoint* UnfancyDrawPoint(DrawPoint* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Returns a default tag value; neither argument is read.
    /// </summary>
    internal static unsafe std._Nonscalar_ptr_iterator_tag DrawPointPointerCategory(std.br* self, DrawPoint** pointer)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// The Null offset helpers ignore their argument and return null.
    /// </summary>
    internal static unsafe int* NullDrawPointOffset(DrawPoint* self)
    {
        return null;
    }

    /// <summary>
    /// Adds the element count of [_First,_Last) to the running total at *_Off instead of
    /// overwriting it; *_Off of 5 plus a 0x30-byte span gives 8.
    /// </summary>
    internal static unsafe void AccumulateDrawPointDistance(DrawPoint* _First, DrawPoint* _Last, int* _Off, std.random_access_iterator_tag category)
    {
        *_Off = (int)(*_Off + ((nint)_Last - (nint)_First >> 4));
    }

    /// <summary>
    /// Tag-selected form of AdvanceDrawPoint, with the same 16-byte step.
    /// </summary>
    internal static unsafe void AdvanceDrawPointByTag(DrawPoint** _Where, int _Off, std.random_access_iterator_tag category)
    {
        *(int*)_Where = *(int*)_Where + _Off * 16;
    }

    internal static unsafe ZcDMMXMLAttribute* UnfancyXmlAttribute(ZcDMMXMLAttribute* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Emplace form of ConstructXmlAttribute, with axz doing the copy.
    /// </summary>
    internal static unsafe void EmplaceXmlAttribute(std.hk* self, ZcDMMXMLAttribute* _Ptr, ZcDMMXMLAttribute* _Val)
    {
        ZcDMMXMLAttribute* _Ptr1 = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                axz(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)_Ptr1, (void*)_Ptr);
            }
        }
    }

    internal static unsafe ZcDMMEPlotProperty* UnfancyPlotProperty(ZcDMMEPlotProperty* _Arg)
    {
        return _Arg;
    }

    internal static unsafe NumMap* UnfancyNumMap(NumMap* _Arg)
    {
        return _Arg;
    }

    internal static unsafe PointNum* UnfancyPointNum(PointNum* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std.hi* UnfancyDrawPointVector(std.hi* _Arg)
    {
        return _Arg;
    }

    internal static unsafe DrawPoint* AddressOfDrawPoint(DrawPoint* _Arg)
    {
        return _Arg;
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag DrawPointConstPointerCategory(std.bs* self, DrawPoint** pointer)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    /// <summary>
    /// Always returns false, so any two DrawPoint allocators count as interchangeable; this matches
    /// AllocatorsEqual.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool AllocatorsDiffer(std.hx* _Left, std.hx* _Right)
    {
        return false;
    }

    internal static unsafe DrawPoint* ForwardDrawPoint(DrawPoint* _Val)
    {
        return _Val;
    }

    /// <summary>
    /// Forwards to bpu with an extra 0 argument, as MoveWideStringRange does.
    /// </summary>
    internal static unsafe ZcDMMWideString* CopyMoveWideStrings(ZcDMMWideString* _First, ZcDMMWideString* _Last, ZcDMMWideString* _Dest, std.ho* _Al)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bpu(_First, _Last, _Dest, _Al, 0, _Is_vec);
    }

    /// <summary>
    /// Iterator-range counterpart of CopyMoveWideStrings, forwarded to bpw.
    /// </summary>
    internal static unsafe ZcDMMWideString* CopyMoveWideStringIterators(std.bn _First, std.bn _Last, ZcDMMWideString* _Dest, std.ho* _Al)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bpw(_First, _Last, _Dest, _Al, _Is_vec);
    }

    internal static unsafe ZcDMMWideString* UnwrapWideString(ZcDMMWideString* _Src)
    {
        return _Src;
    }

    internal static unsafe std.random_access_iterator_tag* WideStringIteratorCategory(std.random_access_iterator_tag* category, ZcDMMWideString** iterator)
    {
        return category;
    }

    /// <summary>
    /// Rotates through bpy without the empty-range checks of RotateWideStrings.
    /// </summary>
    internal static unsafe void ReverseWideStrings(ZcDMMWideString* _First, ZcDMMWideString* _Mid, ZcDMMWideString* _Last, std.random_access_iterator_tag category)
    {
        bpy(_First, _Mid, _Last, 0, 0);
    }

    /// <summary>
    /// Divides the byte distance by the 12-byte size; 0x30 bytes is 48 / 12 = 4 strings.
    /// </summary>
    internal static unsafe int WideStringDistance(ZcDMMWideString* _First, ZcDMMWideString* _Last)
    {
        return (int)(((nint)_Last - (nint)_First) / 12);
    }

    /// <summary>
    /// Moves the stored pointer by _Off strings of 12 bytes each; _Off 3 adds 36.
    /// </summary>
    internal static unsafe void AdvanceWideString(ZcDMMWideString** _Where, int _Off)
    {
        *(int*)_Where = *(int*)_Where + _Off * 12;
    }

    /// <summary>
    /// Forwards to bqc with the caller's std.hm* argument.
    /// </summary>
    internal static unsafe ZcDMMEPlotProperty* CopyMovePlotProperties(std.bo _First, std.bo _Last, ZcDMMEPlotProperty* _Dest, std.hm* _Al)
    {
        std._Nonscalar_ptr_iterator_tag _Is_vec = default(std._Nonscalar_ptr_iterator_tag);
        return bqc(_First, _Last, _Dest, _Al, _Is_vec);
    }

    internal static unsafe ZcDMMEPlotProperty* UnwrapPlotProperty(ZcDMMEPlotProperty* _Src)
    {
        return _Src;
    }

    internal static unsafe std.random_access_iterator_tag* PlotPropertyIteratorCategory(std.random_access_iterator_tag* category, ZcDMMEPlotProperty** iterator)
    {
        return category;
    }

    /// <summary>
    /// Rotates through bqe without the empty-range checks of RotatePlotProperties.
    /// </summary>
    internal static unsafe void ReversePlotProperties(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Mid, ZcDMMEPlotProperty* _Last, std.random_access_iterator_tag category)
    {
        bqe(_First, _Mid, _Last, 0, 0);
    }

    /// <summary>
    /// Divides the byte distance by the 36-byte size; 72 bytes gives 2 properties.
    /// </summary>
    internal static unsafe int PlotPropertyDistance(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last)
    {
        return (int)(((nint)_Last - (nint)_First) / 36);
    }

    /// <summary>
    /// Steps 36 bytes per property; _Off -1 moves back one element.
    /// </summary>
    internal static unsafe void AdvancePlotProperty(ZcDMMEPlotProperty** _Where, int _Off)
    {
        *(int*)_Where = *(int*)_Where + _Off * 36;
    }

    /// <summary>
    /// Always returns true, consistent with AllocatorsDiffer returning false.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool AllocatorsEqual(std.hx* left, std.hx* right)
    {
        return true;
    }

    /// <summary>
    /// Uses division rather than a shift because 12 is not a power of two; for whole-element spans
    /// the result is exact, so iterators 0x30 apart give 4.
    /// </summary>
    internal static unsafe int WideStringIteratorDifference(std.bn* self, std.bn* _Right)
    {
        return (*(int*)self - *(int*)_Right) / 12;
    }

    /// <summary>
    /// Same calculation for 36-byte plot properties: iterators 108 bytes apart give 3.
    /// </summary>
    internal static unsafe int PlotPropertyIteratorDifference(std.bo* self, std.bo* _Right)
    {
        return (*(int*)self - *(int*)_Right) / 36;
    }

    internal static unsafe ZcDMMWideString* NullWideString(ZcDMMWideString* self)
    {
        return null;
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag WideStringPointerCategory(std.bn* self, ZcDMMWideString** pointer)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    internal static unsafe int* NullWideStringOffset(ZcDMMWideString* self)
    {
        return null;
    }

    /// <summary>
    /// Adds the 12-byte element count of the range to *_Off.
    /// </summary>
    internal static unsafe void AccumulateWideStringDistance(ZcDMMWideString* _First, ZcDMMWideString* _Last, int* _Off, std.random_access_iterator_tag category)
    {
        *_Off = (int)(*_Off + ((nint)_Last - (nint)_First) / 12);
    }

    internal static unsafe void AdvanceWideStringByTag(ZcDMMWideString** _Where, int _Off, std.random_access_iterator_tag category)
    {
        *(int*)_Where = *(int*)_Where + _Off * 12;
    }

    internal static unsafe std._Nonscalar_ptr_iterator_tag PlotPropertyPointerCategory(std.bo* self, ZcDMMEPlotProperty** pointer)
    {
        return default(std._Nonscalar_ptr_iterator_tag);
    }

    internal static unsafe int* NullPlotPropertyOffset(ZcDMMEPlotProperty* self)
    {
        return null;
    }

    /// <summary>
    /// Adds the 36-byte element count of the range to *_Off.
    /// </summary>
    internal static unsafe void AccumulatePlotPropertyDistance(ZcDMMEPlotProperty* _First, ZcDMMEPlotProperty* _Last, int* _Off, std.random_access_iterator_tag category)
    {
        *_Off = (int)(*_Off + ((nint)_Last - (nint)_First) / 36);
    }

    internal static unsafe void AdvancePlotPropertyByTag(ZcDMMEPlotProperty** _Where, int _Off, std.random_access_iterator_tag category)
    {
        *(int*)_Where = *(int*)_Where + _Off * 36;
    }

    internal static unsafe DrawPoint* PassDrawPoint(DrawPoint* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Returns the address stored in the iterator's first word.
    /// </summary>
    internal static unsafe ZcDMMWideString* WideStringIteratorPointer(std.bn* self)
    {
        return (ZcDMMWideString*)*(int*)self;
    }

    /// <summary>
    /// Pre-increment: moves the iterator forward by one 12-byte string and returns the same
    /// iterator.
    /// </summary>
    internal static unsafe std.bn* IncrementWideStringIterator(std.bn* self)
    {
        *(int*)self = *(int*)self + 12;
        return self;
    }

    internal static unsafe ZcDMMEPlotProperty* PlotPropertyIteratorPointer(std.bo* self)
    {
        return (ZcDMMEPlotProperty*)*(int*)self;
    }

    /// <summary>
    /// Pre-increment by one 36-byte plot property, returning the same iterator.
    /// </summary>
    internal static unsafe std.bo* IncrementPlotPropertyIterator(std.bo* self)
    {
        *(int*)self = *(int*)self + 36;
        return self;
    }

    /// <summary>
    /// Copy-constructs a string at _Pdest through axk. A null destination does nothing, and a throw
    /// from axk sends _Pdest to delete.
    /// </summary>
    internal static unsafe void ConstructWideString(std.ho* _Alval, ZcDMMWideString* _Pdest, ZcDMMWideString* _Src)
    {
        ZcDMMWideString* target = _Pdest;
        bool completed = false;
        try
        {
            if (_Pdest == null)
            {
                completed = true;
            }
            else
            {
                axk(_Pdest, _Src);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, (void*)_Pdest);
            }
        }
    }

    /// <summary>
    /// Same steps as ConstructWideString.
    /// </summary>
    internal static unsafe void CopyConstructWideString(std.ho* _Alval, ZcDMMWideString* _Pdest, ZcDMMWideString* _Src)
    {
        void* _Pnode = (void*)_Pdest;
        ZcDMMWideString* target = _Pdest;
        bool completed = false;
        try
        {
            if (_Pdest == null)
            {
                completed = true;
            }
            else
            {
                axk(_Pdest, _Src);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, _Pnode);
            }
        }
    }

    /// <summary>
    /// Swaps two plot properties through bqu.
    /// </summary>
    internal static unsafe void SwapPlotProperties(ZcDMMEPlotProperty* _Left, ZcDMMEPlotProperty* _Right)
    {
        bqu(_Left, _Right);
    }

    /// <summary>
    /// Emplace form of ConstructWideString, using axk and the same guard.
    /// </summary>
    internal static unsafe void EmplaceWideString(std.ho* self, ZcDMMWideString* _Ptr, ZcDMMWideString* _Val)
    {
        void* _Pnode = (void*)_Ptr;
        ZcDMMWideString* target = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                axk(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, _Pnode);
            }
        }
    }

    /// <summary>
    /// Same steps as EmplaceWideString.
    /// </summary>
    internal static unsafe void EmplaceWideStringNode(std.ho* self, ZcDMMWideString* _Ptr, ZcDMMWideString* _Val)
    {
        ZcDMMWideString* _Ptr1 = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                axk(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)_Ptr1, (void*)_Ptr);
            }
        }
    }

    internal static unsafe ZcDMMWideString* UncheckedWideStringIterator(ZcDMMWideString* _Arg)
    {
        return _Arg;
    }

    internal static unsafe ZcDMMWideString* UncheckedWideStringConstIterator(ZcDMMWideString* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Uses the same axk copy, null check and delete-on-throw guard, but takes no allocator
    /// argument.
    /// </summary>
    internal static unsafe void TransferWideString(ZcDMMWideString* _Ptr, ZcDMMWideString* _Val)
    {
        void* _Pnode = (void*)_Ptr;
        ZcDMMWideString* target = _Ptr;
        bool completed = false;
        try
        {
            if (_Ptr == null)
            {
                completed = true;
            }
            else
            {
                axk(_Ptr, _Val);
                completed = true;
            }
        }
        finally
        {
            if (!completed)
            {
                delete((void*)target, _Pnode);
            }
        }
    }

    internal static unsafe ZcDMMWideString* UncheckedWideStringBegin(ZcDMMWideString* _Arg)
    {
        return _Arg;
    }

    internal static unsafe ZcDMMEPlotProperty* UncheckedPlotPropertyBegin(ZcDMMEPlotProperty* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Zeroes all four 32-bit words of the rectangle.
    /// </summary>
    internal static unsafe CRect* InitializeRect(CRect* self)
    {
        *(int*)self = 0;
        *(int*)((nint)self + 4) = 0;
        *(int*)((nint)self + 8) = 0;
        *(int*)((nint)self + 12) = 0;
        return self;
    }

    /// <summary>
    /// Subtracts word 0 from word 8; a rectangle from 10 to 50 gives 40, and the result is negative
    /// when word 8 is smaller.
    /// </summary>
    internal static unsafe int RectWidth(CRect* self)
    {
        return *(int*)((nint)self + 8) - *(int*)self;
    }

    /// <summary>
    /// Returns self unchanged.
    /// </summary>
    internal static unsafe CObject* GetRuntimeClass(CObject* self)
    {
        return self;
    }

    /// <summary>
    /// ValidateObject, SerializeObject, DestroyObject and DumpObject do nothing with their
    /// arguments.
    /// </summary>
    internal static unsafe void ValidateObject(CObject* self)
    {
    }

    internal static unsafe void SerializeObject(CObject* self, CArchive* ar)
    {
    }

    internal static unsafe void DestroyObject(CObject* self)
    {
    }

    internal static unsafe void DumpObject(CObject* self, CDumpContext* dc)
    {
    }

    /// <summary>
    /// Registers bsm through _atexit_m, passing its address as a function pointer.
    /// </summary>
    internal static unsafe void RegisterExitHandler()
    {
        _atexit_m((delegate*<void>)(&bsm));
    }

    /// <summary>
    /// Fetches a GDI stock object with GetStockObject and stores its handle in word 4 of self, even
    /// when the handle is null.
    /// </summary>
    internal static unsafe int AttachStockObject(CGdiObject* self, int nIndex)
    {
        void* _hObject = GetStockObject(nIndex);
        *(int*)((nint)self + 4) = (int)_hObject;
        int result;
        // Reports 0 when GetStockObject returned no handle and 1 otherwise.
        if ((nint)_hObject == 0)
        {
            result = 0;
        }
        else
        {
            result = 1;
        }
        return result;
    }

    /// <summary>
    /// Creates a solid brush of crColor, hands the new handle to cqe, and returns cqe's result.
    /// </summary>
    internal static unsafe int CreateSolidBrushObject(CBrush* self, uint crColor)
    {
        return cqe((CGdiObject*)self, (void*)CreateSolidBrush(crColor));
    }

    /// <summary>
    /// Each drawing wrapper passes word 4 of self as the device context to the matching GDI call
    /// and returns that call's result unchanged.
    /// </summary>
    internal static unsafe int DrawArc(CDC* self, int x1, int y1, int x2, int y2, int x3, int y3, int x4, int y4)
    {
        return Arc(*(int*)((nint)self + 4), x1, y1, x2, y2, x3, y3, x4, y4);
    }

    internal static unsafe int DrawEllipse(CDC* self, int x1, int y1, int x2, int y2)
    {
        return Ellipse(*(int*)((nint)self + 4), x1, y1, x2, y2);
    }

    /// <summary>
    /// nCount is the number of points read from lpPoints.
    /// </summary>
    internal static unsafe int DrawPolygon(CDC* self, tagPOINT* lpPoints, int nCount)
    {
        return Polygon(*(int*)((nint)self + 4), lpPoints, nCount);
    }

    /// <summary>
    /// lpPolyCounts holds one vertex count for each of the nCount polygons, and lpPoints holds all
    /// their vertices in order.
    /// </summary>
    internal static unsafe int DrawPolyPolygon(CDC* self, tagPOINT* lpPoints, int* lpPolyCounts, int nCount)
    {
        return PolyPolygon(*(int*)((nint)self + 4), lpPoints, lpPolyCounts, nCount);
    }
}
