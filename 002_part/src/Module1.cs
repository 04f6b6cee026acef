/*
 * Keeps the bookkeeping for several growable arrays of fixed-size records on raw 32-bit addresses,
 * plus a few geometry and string helpers. Every array header is three ints: the start of storage,
 * the end of the used elements and the end of capacity. Per-type state at byte offset 12 is passed
 * to the element helpers. Size, capacity, membership and iterators all come from those addresses
 * and the record size, which is 36, 16, 12 or 32 bytes depending on the array. Construct zeroes
 * the header, push-back appends one record after a capacity check, and tidy or destruct frees the
 * storage and then zeroes the header. GetArcBulge depends on the full-circle value that
 * InitializeFullCircle stores, and the id setter replaces a string owned at offset 16 of a
 * properties record.
 */
using System;

internal unsafe static partial class Module1
{
    /// <summary>
    /// The id field is a 32-bit int at byte offset 16 that holds a wide-character buffer address,
    /// with zero meaning no id. A nonzero old buffer is passed to delete before it is replaced, so
    /// the field owns its buffer and a null id simply clears it.
    /// </summary>
    internal static void SetPlotPropertiesId(ZcDMMEPlotProperties* properties, char* id)
    {
        int* idSlot = (int*)((byte*)properties + 16);
        if (*idSlot != 0)
        {
            delete((void*)*idSlot);
        }
        if (id == null)
        {
            *idSlot = 0;
            return;
        }
        char* end = id;
        // Walks to the terminating zero to measure the string. For "AB", end stops two characters
        // past id.
        while (*end != '\0')
        {
            end++;
        }
        // The count includes the terminator, so "AB" gives 3 and later 6 bytes, at two bytes per
        // character.
        uint count = (uint)(end - id) + 1u;
        // Doubling a count above 2147483647 would wrap around the uint range and request a tiny
        // size, so such counts saturate to uint.MaxValue instead.
        uint byteCount = count <= 2147483647u ? count << 1 : uint.MaxValue;
        // The byte count goes to cpg, and the address it returns becomes the new owned value of
        // the id field.
        char* copy = (char*)cpg(byteCount);
        *idSlot = (int)copy;
        char* source = id;
        char* target = copy;
        char current;
        // A do-while tests after writing, so the terminating zero is copied too and the copy is a
        // complete string.
        do
        {
            current = *source++;
            *target++ = current;
        }
        while (current != '\0');
    }

    internal static void InitializeFullCircle()
    {
        // 8·atan(1) is 2π. GetArcBulge adds aes to wrap negative sweeps, so this must have run
        // before any bulge is computed.
        aes = Math.Atan(1d) * 8d;
    }

    internal static CombineHelper* CombineHelperConstruct(CombineHelper* helper)
    {
        return helper;
    }

    internal static void CombineHelperDestruct(CombineHelper* helper)
    {
    }

    /// <summary>
    /// Computes the bulge as tan(sweep/4), where sweep is cpc minus cpb. For a quarter arc from 0
    /// to π/2 this gives tan(π/8), about 0.414, and a semicircle of sweep π gives tan(π/4) = 1.
    /// </summary>
    internal static double GetArcBulge(ZcDbArc** arc)
    {
        double startAngle = cpb(*arc);
        double sweep = cpc(*arc) - startAngle;
        // A negative difference means the arc passes through angle zero. Adding the full circle
        // gives the positive sweep: for cpb 3π/2 and cpc 0, the value −3π/2 + 2π = π/2 yields the
        // same 0.414 bulge.
        if (sweep < 0d)
        {
            sweep = aes + sweep;
        }
        return Math.Tan(sweep * 0.25);
    }

    internal static PointNum* PointNumConstruct(PointNum* point)
    {
        // Only the first three doubles are set here. The PointNum array elsewhere in this class
        // advances through records in 32-byte steps.
        double* coordinates = (double*)point;
        coordinates[0] = 0d;
        coordinates[1] = 0d;
        coordinates[2] = 0d;
        return point;
    }

    internal static std.hb* XmlAttributeVectorConstruct(std.hb* vector)
    {
        // All three addresses at zero is the empty state: no storage is owned, size and capacity
        // are 0, and tidy will skip delete.
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    internal static void XmlAttributeVectorDestruct(std.hb* vector)
    {
        XmlAttributeVectorTidy(vector);
    }

    internal static std.hc* PlotPropertyVectorConstruct(std.hc* vector)
    {
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    internal static void PlotPropertyVectorDestruct(std.hc* vector)
    {
        PlotPropertyVectorTidy(vector);
    }

    internal static std.bo* PlotPropertyVectorBegin(std.hc* vector, std.bo* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.bo* PlotPropertyVectorEnd(std.hc* vector, std.bo* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    internal static uint PlotPropertyVectorSize(std.hc* vector)
    {
        int* slots = (int*)vector;
        // Plot property records are 36 bytes each. If first is 0x1000 and last is 0x1048, the
        // difference of 72 bytes divided by 36 gives a size of 2.
        return (uint)((slots[1] - slots[0]) / 36);
    }

    internal static std.fg* WideStringVectorConstruct(std.fg* vector)
    {
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    internal static void WideStringVectorDestruct(std.fg* vector)
    {
        WideStringVectorTidy(vector);
    }

    internal static std.bn* WideStringVectorBegin(std.fg* vector, std.bn* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.bn* WideStringVectorEnd(std.fg* vector, std.bn* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    internal static std.fh* NumMapVectorConstruct(std.fh* vector)
    {
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    /// <summary>
    /// Frees NumMap storage with no per-element call, which matches NumMapVectorDestroy having no
    /// body.
    /// </summary>
    internal static void NumMapVectorDestruct(std.fh* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            // cok gets the header while its addresses are still intact, before the storage is
            // released.
            cok((std._Container_base0*)vector);
            delete((void*)slots[0]);
        }
        // Zeroing after the free leaves a valid empty vector, so a second destruct or tidy finds
        // nothing to delete.
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static std.hd* NumMapVectorBegin(std.fh* vector, std.hd* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.hd* NumMapVectorEnd(std.fh* vector, std.hd* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    internal static uint NumMapVectorSize(std.fh* vector)
    {
        int* slots = (int*)vector;
        // Shifting right by 4 divides by the 16-byte record size. The same shift with slot 2 gives
        // capacity.
        return (uint)((slots[1] - slots[0]) >> 4);
    }

    /// <summary>
    /// Appends one 16-byte record at the current end. The source may be one of this vector's own
    /// elements, and that case is handled separately.
    /// </summary>
    internal static void NumMapVectorPushBack(std.fh* vector, NumMap* value)
    {
        int* slots = (int*)vector;
        std.hq* allocator = (std.hq*)((byte*)vector + 12);
        uint last = (uint)slots[1];
        // This unsigned test of first <= value < last detects a source that already lies inside
        // the used part of this array.
        if ((uint)value < last && (uint)slots[0] <= (uint)value)
        {
            // The index is taken before bcs can run, and the address is rebuilt from slots[0]
            // afterwards. The source is therefore still found if slots[0] changes during that
            // call. For example, value = first + 48 gives index 3, which is rebuilt as new first +
            // 48.
            uint index = (uint)(((int)value - slots[0]) >> 4);
            // The array is full when the used end equals the capacity end. Only then is bcs
            // called, with 1u.
            if ((int)last == slots[2])
            {
                bcs(vector, 1u);
            }
            // bhv receives the allocator state, the slot at the current end and the source record.
            bhv(allocator, (NumMap*)slots[1], (NumMap*)(slots[0] + (int)(index * 16u)));
        }
        else
        {
            if ((int)last == slots[2])
            {
                bcs(vector, 1u);
            }
            // A source outside the array is passed to bhw unchanged, with the same end slot.
            bhw(allocator, (NumMap*)slots[1], value);
        }
        // The end is moved forward by one record only after the new record has been written, so
        // size grows by exactly one.
        slots[1] += 16;
    }

    internal static std.hd* NumMapIteratorConstruct(std.hd* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static NumMap* NumMapIteratorDereference(std.hd* iterator)
    {
        // The iterator's single int is reinterpreted as the element address. The const and plain
        // iterator types share this layout.
        return (NumMap*)*(int*)iterator;
    }

    internal static bool NumMapConstIteratorNotEquals(std.bq* left, std.bq* right)
    {
        return *(int*)left != *(int*)right;
    }

    internal static std.fi* PointNumVectorConstruct(std.fi* vector)
    {
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    internal static void PointNumVectorDestruct(std.fi* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static std.he* PointNumVectorBegin(std.fi* vector, std.he* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.he* PointNumVectorEnd(std.fi* vector, std.he* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    /// <summary>
    /// Has the same shape as the NumMap push-back but with 32-byte records. The shift by 5 and the
    /// advance of 32 both follow from that size.
    /// </summary>
    internal static void PointNumVectorPushBack(std.fi* vector, PointNum* value)
    {
        int* slots = (int*)vector;
        std.ht* allocator = (std.ht*)((byte*)vector + 12);
        uint last = (uint)slots[1];
        if ((uint)value < last && (uint)slots[0] <= (uint)value)
        {
            // With 32-byte records, value = first + 64 gives index 2, which is rebuilt as the
            // current first + 64.
            uint index = (uint)(((int)value - slots[0]) >> 5);
            if ((int)last == slots[2])
            {
                bdc(vector, 1u);
            }
            bhz(allocator, (PointNum*)slots[1], (PointNum*)(slots[0] + (int)(index * 32u)));
        }
        else
        {
            if ((int)last == slots[2])
            {
                bdc(vector, 1u);
            }
            bia(allocator, (PointNum*)slots[1], value);
        }
        slots[1] += 32;
    }

    internal static std.he* PointNumIteratorConstruct(std.he* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static PointNum* PointNumIteratorDereference(std.he* iterator)
    {
        return (PointNum*)*(int*)iterator;
    }

    internal static bool PointNumConstIteratorNotEquals(std.hf* left, std.hf* right)
    {
        return *(int*)left != *(int*)right;
    }

    internal static std.hg* DrawPointListVectorConstruct(std.hg* vector)
    {
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    internal static void DrawPointListVectorDestruct(std.hg* vector)
    {
        DrawPointListVectorTidy(vector);
    }

    internal static std.hh* DrawPointListVectorBegin(std.hg* vector, std.hh* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.hh* DrawPointListVectorEnd(std.hg* vector, std.hh* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    /// <summary>
    /// Each element is a 16-byte std.hi, itself a DrawPoint array header with three addresses and
    /// state at offset 12, as DrawPointVectorPushBack reads it.
    /// </summary>
    internal static void DrawPointListVectorPushBack(std.hg* vector, std.hi* value)
    {
        int* slots = (int*)vector;
        std.hv* allocator = (std.hv*)((byte*)vector + 12);
        uint last = (uint)slots[1];
        if ((uint)value < last && (uint)slots[0] <= (uint)value)
        {
            uint index = (uint)(((int)value - slots[0]) >> 4);
            if ((int)last == slots[2])
            {
                bdm(vector, 1u);
            }
            bic(allocator, (std.hi*)slots[1], (std.hi*)(slots[0] + (int)(index * 16u)));
        }
        else
        {
            if ((int)last == slots[2])
            {
                bdm(vector, 1u);
            }
            bid(allocator, (std.hi*)slots[1], value);
        }
        slots[1] += 16;
    }

    internal static std.hi* DrawPointVectorConstruct(std.hi* vector)
    {
        int* slots = (int*)vector;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return vector;
    }

    internal static void DrawPointVectorDestruct(std.hi* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static std.br* DrawPointVectorBegin(std.hi* vector, std.br* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.br* DrawPointVectorEnd(std.hi* vector, std.br* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    /// <summary>
    /// Follows the same append pattern for 16-byte DrawPoint records, using bdt when full and bif
    /// or bic-style helpers chosen by whether the source lies inside the array.
    /// </summary>
    internal static void DrawPointVectorPushBack(std.hi* vector, DrawPoint* value)
    {
        int* slots = (int*)vector;
        std.hx* allocator = (std.hx*)((byte*)vector + 12);
        uint last = (uint)slots[1];
        if ((uint)value < last && (uint)slots[0] <= (uint)value)
        {
            uint index = (uint)(((int)value - slots[0]) >> 4);
            if ((int)last == slots[2])
            {
                bdt(vector, 1u);
            }
            bif(allocator, (DrawPoint*)slots[1], (DrawPoint*)(slots[0] + (int)(index * 16u)));
        }
        else
        {
            if ((int)last == slots[2])
            {
                bdt(vector, 1u);
            }
            big(allocator, (DrawPoint*)slots[1], value);
        }
        slots[1] += 16;
    }

    internal static std.br* DrawPointIteratorConstruct(std.br* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static DrawPoint* DrawPointIteratorDereference(std.br* iterator)
    {
        return (DrawPoint*)*(int*)iterator;
    }

    internal static bool DrawPointConstIteratorNotEquals(std.bs* left, std.bs* right)
    {
        return *(int*)left != *(int*)right;
    }

    internal static std.hh* DrawPointListIteratorConstruct(std.hh* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static std.hi* DrawPointListIteratorDereference(std.hh* iterator)
    {
        return (std.hi*)*(int*)iterator;
    }

    internal static bool DrawPointListConstIteratorNotEquals(std.hj* left, std.hj* right)
    {
        return *(int*)left != *(int*)right;
    }

    internal static uint XmlAttributeVectorCapacity(std.hb* vector)
    {
        int* slots = (int*)vector;
        // Capacity uses slot 2, so the gap between capacity and size is the room left before the
        // next push-back calls its growth helper.
        return (uint)((slots[2] - slots[0]) >> 4);
    }

    internal static uint XmlAttributeVectorSize(std.hb* vector)
    {
        int* slots = (int*)vector;
        return (uint)((slots[1] - slots[0]) >> 4);
    }

    /// <summary>
    /// Calls blh on each 16-byte record in the half-open range first to last, leaving the storage
    /// itself allocated. Passing equal pointers does nothing.
    /// </summary>
    internal static void XmlAttributeVectorDestroy(std.hb* vector, ZcDMMXMLAttribute* first, ZcDMMXMLAttribute* last)
    {
        std.hk* allocator = (std.hk*)((byte*)vector + 12);
        ZcDMMXMLAttribute* current = first;
        while (current != last)
        {
            blh(allocator, current);
            current = (ZcDMMXMLAttribute*)((byte*)current + 16);
        }
    }

    /// <summary>
    /// The order is cok, then blh for each used record, then delete of the block, then zeroing.
    /// Every element is handled before its memory is released.
    /// </summary>
    internal static void XmlAttributeVectorTidy(std.hb* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            ZcDMMXMLAttribute* last = (ZcDMMXMLAttribute*)slots[1];
            ZcDMMXMLAttribute* current = (ZcDMMXMLAttribute*)slots[0];
            std.hk* allocator = (std.hk*)((byte*)vector + 12);
            // The loop stops at slots[1], so only used records are visited. The spare capacity up
            // to slots[2] is not touched.
            while (current != last)
            {
                blh(allocator, current);
                current = (ZcDMMXMLAttribute*)((byte*)current + 16);
            }
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    /// <summary>
    /// The allocator argument is not read. The value header is just zeroed to the empty state.
    /// </summary>
    internal static std.ib* XmlAttributeVectorValConstruct(std.ib* values, std.hk* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void XmlAttributeVectorValDestruct(std.ib* values)
    {
    }

    /// <summary>
    /// The allocator types hold no data that is read here, so both constructors return the pointer
    /// they were given.
    /// </summary>
    internal static std.hk* XmlAttributeAllocatorConstruct(std.hk* allocator)
    {
        return allocator;
    }

    internal static std.hk* XmlAttributeAllocatorConstruct(std.hk* allocator, std.hk* other)
    {
        return allocator;
    }

    internal static void XmlAttributeAllocatorDeallocate(std.hk* allocator, ZcDMMXMLAttribute* pointer, uint count)
    {
        // The element count is ignored, and only the block address reaches delete.
        delete((void*)pointer);
    }

    internal static std.ic* PlotPropertyVectorBegin(std.hc* vector, std.ic* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.ic* PlotPropertyVectorEnd(std.hc* vector, std.ic* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    /// <summary>
    /// The same tidy sequence as for XML attributes, but each record goes to blo and the step is 36
    /// bytes.
    /// </summary>
    internal static void PlotPropertyVectorTidy(std.hc* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            ZcDMMEPlotProperty* last = (ZcDMMEPlotProperty*)slots[1];
            ZcDMMEPlotProperty* current = (ZcDMMEPlotProperty*)slots[0];
            std.hm* allocator = (std.hm*)((byte*)vector + 12);
            while (current != last)
            {
                blo(allocator, current);
                // This 36-byte stride must match the divisor in Size, Capacity and GrowTo, or the
                // walk would not land on slots[1].
                current = (ZcDMMEPlotProperty*)((byte*)current + 36);
            }
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    /// <summary>
    /// Has no body, so nothing is tracked per range for plot property arrays.
    /// </summary>
    internal static void PlotPropertyVectorOrphanRange(std.hc* vector, ZcDMMEPlotProperty* first, ZcDMMEPlotProperty* last)
    {
    }

    internal static std.ie* PlotPropertyVectorValConstruct(std.ie* values, std.hm* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void PlotPropertyVectorValDestruct(std.ie* values)
    {
    }

    internal static std.hm* PlotPropertyAllocatorConstruct(std.hm* allocator)
    {
        return allocator;
    }

    internal static std.hm* PlotPropertyAllocatorConstruct(std.hm* allocator, std.hm* other)
    {
        return allocator;
    }

    internal static std.ig* WideStringVectorBegin(std.fg* vector, std.ig* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.ig* WideStringVectorEnd(std.fg* vector, std.ig* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    internal static void WideStringVectorTidy(std.fg* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            ZcDMMWideString* last = (ZcDMMWideString*)slots[1];
            ZcDMMWideString* current = (ZcDMMWideString*)slots[0];
            std.ho* allocator = (std.ho*)((byte*)vector + 12);
            while (current != last)
            {
                blp(allocator, current);
                // Wide string records are 12 bytes apart, and blp is called on each before the
                // block is deleted.
                current = (ZcDMMWideString*)((byte*)current + 12);
            }
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static std.ih* WideStringVectorValConstruct(std.ih* values, std.ho* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void WideStringVectorValDestruct(std.ih* values)
    {
    }

    internal static std.ho* WideStringAllocatorConstruct(std.ho* allocator)
    {
        return allocator;
    }

    internal static std.ho* WideStringAllocatorConstruct(std.ho* allocator, std.ho* other)
    {
        return allocator;
    }

    /// <summary>
    /// The owner argument is unused. The iterator stores nothing but the element address.
    /// </summary>
    internal static std.bn* WideStringIteratorConstruct(std.bn* iterator, ZcDMMWideString* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static std.bo* PlotPropertyIteratorConstruct(std.bo* iterator, ZcDMMEPlotProperty* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static void NumMapVectorDestroy(std.fh* vector, NumMap* first, NumMap* last)
    {
    }

    /// <summary>
    /// On an empty array both addresses are 0, and no unsigned pointer is below 0, so the result is
    /// false.
    /// </summary>
    internal static bool NumMapVectorInside(std.fh* vector, NumMap* pointer)
    {
        int* slots = (int*)vector;
        return (uint)pointer < (uint)slots[1] && (uint)slots[0] <= (uint)pointer;
    }

    /// <summary>
    /// Behaves exactly like NumMapVectorDestruct: one cok and one delete, then an empty header.
    /// </summary>
    internal static void NumMapVectorTidy(std.fh* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static void NumMapVectorOrphanRange(std.fh* vector, NumMap* first, NumMap* last)
    {
    }

    internal static std.ii* NumMapVectorValConstruct(std.ii* values, std.hq* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void NumMapVectorValDestruct(std.ii* values)
    {
    }

    internal static std.hq* NumMapAllocatorConstruct(std.hq* allocator)
    {
        return allocator;
    }

    internal static std.hq* NumMapAllocatorConstruct(std.hq* allocator, std.hq* other)
    {
        return allocator;
    }

    internal static std.hd* NumMapIteratorConstruct(std.hd* iterator, NumMap* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static std.hd* NumMapIteratorIncrement(std.hd* iterator)
    {
        *(int*)iterator += 16;
        return iterator;
    }

    internal static std.bq* NumMapConstIteratorConstruct(std.bq* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static NumMap* NumMapConstIteratorDereference(std.bq* iterator)
    {
        return (NumMap*)*(int*)iterator;
    }

    internal static bool NumMapConstIteratorEquals(std.bq* left, std.bq* right)
    {
        return *(int*)left == *(int*)right;
    }

    internal static bool PointNumVectorInside(std.fi* vector, PointNum* pointer)
    {
        int* slots = (int*)vector;
        return (uint)pointer < (uint)slots[1] && (uint)slots[0] <= (uint)pointer;
    }

    internal static void PointNumVectorTidy(std.fi* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static void PointNumVectorOrphanRange(std.fi* vector, PointNum* first, PointNum* last)
    {
    }

    internal static std.ij* PointNumVectorValConstruct(std.ij* values, std.ht* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void PointNumVectorValDestruct(std.ij* values)
    {
    }

    internal static std.ht* PointNumAllocatorConstruct(std.ht* allocator)
    {
        return allocator;
    }

    internal static std.ht* PointNumAllocatorConstruct(std.ht* allocator, std.ht* other)
    {
        return allocator;
    }

    internal static std.he* PointNumIteratorConstruct(std.he* iterator, PointNum* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static std.he* PointNumIteratorIncrement(std.he* iterator)
    {
        *(int*)iterator += 32;
        return iterator;
    }

    internal static std.hf* PointNumConstIteratorConstruct(std.hf* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static PointNum* PointNumConstIteratorDereference(std.hf* iterator)
    {
        return (PointNum*)*(int*)iterator;
    }

    internal static bool PointNumConstIteratorEquals(std.hf* left, std.hf* right)
    {
        return *(int*)left == *(int*)right;
    }

    internal static bool DrawPointListVectorInside(std.hg* vector, std.hi* pointer)
    {
        int* slots = (int*)vector;
        return (uint)pointer < (uint)slots[1] && (uint)slots[0] <= (uint)pointer;
    }

    /// <summary>
    /// Each list element is an inner DrawPoint array, so blx is called per element before the outer
    /// block is deleted.
    /// </summary>
    internal static void DrawPointListVectorTidy(std.hg* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            std.hi* last = (std.hi*)slots[1];
            std.hi* current = (std.hi*)slots[0];
            std.hv* allocator = (std.hv*)((byte*)vector + 12);
            while (current != last)
            {
                blx(allocator, current);
                current = (std.hi*)((byte*)current + 16);
            }
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static void DrawPointListVectorOrphanRange(std.hg* vector, std.hi* first, std.hi* last)
    {
    }

    internal static std.ik* DrawPointListVectorValConstruct(std.ik* values, std.hv* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void DrawPointListVectorValDestruct(std.ik* values)
    {
    }

    internal static std.hv* DrawPointListAllocatorConstruct(std.hv* allocator)
    {
        return allocator;
    }

    internal static std.hv* DrawPointListAllocatorConstruct(std.hv* allocator, std.hv* other)
    {
        return allocator;
    }

    internal static bool DrawPointVectorInside(std.hi* vector, DrawPoint* pointer)
    {
        int* slots = (int*)vector;
        return (uint)pointer < (uint)slots[1] && (uint)slots[0] <= (uint)pointer;
    }

    /// <summary>
    /// DrawPoint records get no per-element call. The block is freed directly, as with NumMap and
    /// PointNum.
    /// </summary>
    internal static void DrawPointVectorTidy(std.hi* vector)
    {
        int* slots = (int*)vector;
        if (slots[0] != 0)
        {
            cok((std._Container_base0*)vector);
            delete((void*)slots[0]);
        }
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
    }

    internal static void DrawPointVectorOrphanRange(std.hi* vector, DrawPoint* first, DrawPoint* last)
    {
    }

    internal static std.il* DrawPointVectorValConstruct(std.il* values, std.hx* allocator)
    {
        int* slots = (int*)values;
        slots[0] = 0;
        slots[1] = 0;
        slots[2] = 0;
        return values;
    }

    internal static void DrawPointVectorValDestruct(std.il* values)
    {
    }

    internal static std.hx* DrawPointAllocatorConstruct(std.hx* allocator)
    {
        return allocator;
    }

    internal static std.hx* DrawPointAllocatorConstruct(std.hx* allocator, std.hx* other)
    {
        return allocator;
    }

    internal static std.br* DrawPointIteratorConstruct(std.br* iterator, DrawPoint* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static std.br* DrawPointIteratorIncrement(std.br* iterator)
    {
        *(int*)iterator += 16;
        return iterator;
    }

    internal static std.bs* DrawPointConstIteratorConstruct(std.bs* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static DrawPoint* DrawPointConstIteratorDereference(std.bs* iterator)
    {
        return (DrawPoint*)*(int*)iterator;
    }

    internal static bool DrawPointConstIteratorEquals(std.bs* left, std.bs* right)
    {
        return *(int*)left == *(int*)right;
    }

    internal static std.hh* DrawPointListIteratorConstruct(std.hh* iterator, std.hi* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static std.hh* DrawPointListIteratorIncrement(std.hh* iterator)
    {
        *(int*)iterator += 16;
        return iterator;
    }

    internal static std.hj* DrawPointListConstIteratorConstruct(std.hj* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static std.hi* DrawPointListConstIteratorDereference(std.hj* iterator)
    {
        return (std.hi*)*(int*)iterator;
    }

    internal static bool DrawPointListConstIteratorEquals(std.hj* left, std.hj* right)
    {
        return *(int*)left == *(int*)right;
    }

    internal static std.io* XmlAttributeVectorBegin(std.hb* vector, std.io* result)
    {
        *(int*)result = ((int*)vector)[0];
        return result;
    }

    internal static std.io* XmlAttributeVectorEnd(std.hb* vector, std.io* result)
    {
        *(int*)result = ((int*)vector)[1];
        return result;
    }

    internal static uint XmlAttributeVectorMaxSize(std.hb* vector)
    {
        // 268435455 is floor(4294967295 / 16), the largest count of 16-byte records whose byte
        // total fits in a uint.
        return 268435455u;
    }

    internal static ZcDMMXMLAttribute* XmlAttributeAllocatorAllocate(std.hk* allocator, uint count)
    {
        // bim receives the count and a typed null, and its result is the new record block.
        return (ZcDMMXMLAttribute*)bim(count, (ZcDMMXMLAttribute*)null);
    }

    internal static uint PlotPropertyVectorCapacity(std.hc* vector)
    {
        int* slots = (int*)vector;
        return (uint)((slots[2] - slots[0]) / 36);
    }

    internal static uint PlotPropertyVectorMaxSize(std.hc* vector)
    {
        // 119304647 is floor(4294967295 / 36), the limit for 36-byte plot property records.
        return 119304647u;
    }

    internal static void PlotPropertyVectorDestroy(std.hc* vector, ZcDMMEPlotProperty* first, ZcDMMEPlotProperty* last)
    {
        std.hm* allocator = (std.hm*)((byte*)vector + 12);
        ZcDMMEPlotProperty* current = first;
        while (current != last)
        {
            blo(allocator, current);
            current = (ZcDMMEPlotProperty*)((byte*)current + 36);
        }
    }

    /// <summary>
    /// Proposes a new capacity of one and a half times the current one, never below count. Capacity
    /// 10 gives 15, so count 11 yields 15, while capacity 0 gives 0 and count 1 yields 1.
    /// </summary>
    internal static uint PlotPropertyVectorGrowTo(std.hc* vector, uint count)
    {
        int* slots = (int*)vector;
        uint capacity = (uint)((slots[2] - slots[0]) / 36);
        uint half = capacity >> 1;
        // The check is max minus half, so the addition itself cannot overflow. With capacity
        // 100000000, half is 50000000 and the remainder 69304647 is below capacity, so grown
        // becomes 0 and the requested count is returned.
        uint grown = 119304647u - half < capacity ? 0u : half + capacity;
        return grown < count ? count : grown;
    }

    internal static void PlotPropertyAllocatorDeallocate(std.hm* allocator, ZcDMMEPlotProperty* pointer, uint count)
    {
        delete((void*)pointer);
    }

    internal static void WideStringVectorDestroy(std.fg* vector, ZcDMMWideString* first, ZcDMMWideString* last)
    {
        std.ho* allocator = (std.ho*)((byte*)vector + 12);
        ZcDMMWideString* current = first;
        while (current != last)
        {
            blp(allocator, current);
            current = (ZcDMMWideString*)((byte*)current + 12);
        }
    }

    internal static void WideStringAllocatorDeallocate(std.ho* allocator, ZcDMMWideString* pointer, uint count)
    {
        delete((void*)pointer);
    }

    internal static bool WideStringIteratorNotEquals(std.bn* left, std.bn* right)
    {
        return *(int*)left != *(int*)right;
    }

    internal static bool PlotPropertyIteratorNotEquals(std.bo* left, std.bo* right)
    {
        return *(int*)left != *(int*)right;
    }

    internal static uint NumMapVectorCapacity(std.fh* vector)
    {
        int* slots = (int*)vector;
        return (uint)((slots[2] - slots[0]) >> 4);
    }

    internal static uint NumMapVectorMaxSize(std.fh* vector)
    {
        return 268435455u;
    }

    /// <summary>
    /// Uses the same growth rule with the 16-byte limit. Capacity 8 gives 12, and count 20 against
    /// capacity 8 gives 20.
    /// </summary>
    internal static uint NumMapVectorGrowTo(std.fh* vector, uint count)
    {
        int* slots = (int*)vector;
        uint capacity = (uint)((slots[2] - slots[0]) >> 4);
        uint half = capacity >> 1;
        // If adding half would pass 268435455, grown becomes 0, so the comparison below always
        // falls back to count.
        uint grown = 268435455u - half < capacity ? 0u : half + capacity;
        return grown < count ? count : grown;
    }

    internal static void NumMapAllocatorDeallocate(std.hq* allocator, NumMap* pointer, uint count)
    {
        delete((void*)pointer);
    }

    internal static std.bq* NumMapConstIteratorConstruct(std.bq* iterator, NumMap* pointer, std._Container_base0* owner)
    {
        *(int*)iterator = (int)pointer;
        return iterator;
    }

    internal static std.bq* NumMapConstIteratorIncrement(std.bq* iterator)
    {
        *(int*)iterator += 16;
        return iterator;
    }

    /// <summary>
    /// Has no body, so NumMap iterators from different arrays are compared only by address.
    /// </summary>
    internal static void NumMapConstIteratorCompat(std.bq* iterator, std.bq* other)
    {
    }

    internal static uint PointNumVectorCapacity(std.fi* vector)
    {
        int* slots = (int*)vector;
        // Shifting by 5 divides by 32. A 0x100-byte gap between slot 0 and slot 2 means room for 8
        // points.
        return (uint)((slots[2] - slots[0]) >> 5);
    }

    internal static uint PointNumVectorSize(std.fi* vector)
    {
        int* slots = (int*)vector;
        return (uint)((slots[1] - slots[0]) >> 5);
    }

    internal static uint PointNumVectorMaxSize(std.fi* vector)
    {
        // 134217727 is floor(4294967295 / 32), the limit for 32-byte PointNum records.
        return 134217727u;
    }
}
