/*
 * Wraps native drawing structures by reading and writing fields at fixed byte offsets: device
 * contexts, GDI wrappers, custom sub-entity traits, custom world draw and geometry objects, and
 * growable arrays of line segments, matrices, points and ints. Many graphics-context and traits
 * queries ignore their arguments and return fixed values (false, 0, null, a default enum or
 * eNotImplementedYet), and the Destroy and setter methods with empty bodies do nothing. The array
 * helpers share one header: buffer pointer at offset 0, physical length at 4, logical length at 8
 * and grow length at 12. The Init methods fill that header, the Append methods delegate and then
 * reread the logical length, and the SetLogicalLength methods grow capacity before storing the new
 * count. Device transforms apply four matrices stored inside the world geometry object in a fixed
 * order, and changePenByIdx swaps the shared globals g_pPen and g_pOldPen in and out of a DC.
 */
using System;

internal partial class Module1
{
    /// <summary>
    /// Reads the device handle stored as a 32-bit value at offset 4 of the CDC and forwards it to
    /// SetPixel; unlike DcHandle, there is no null check, so dc must be non-null.
    /// </summary>
    internal static unsafe uint DcSetPixel(CDC* dc, int x, int y, uint crColor)
    {
        return SetPixel(*(int*)((nint)dc + 4), x, y, crColor);
    }
    internal static double abs(double _X)
    {
        return Math.Abs(_X);
    }
    /// <summary>
    /// Does nothing; like the other Destroy methods with empty bodies below, it leaves the
    /// pointed-to memory untouched.
    /// </summary>
    internal static unsafe void DestroyRxObject(ZcRxObject* rxObject) { }
    /// <summary>
    /// An object id holds its stub pointer at offset 0; this returns that pointer as stored.
    /// </summary>
    internal static unsafe ZcDbStub* ObjectIdGetStub(ZcDbObjectId* objectId)
    {
        return *(ZcDbStub**)objectId;
    }
    /// <summary>
    /// Passes the first 32-bit word of objectId and the stub pointer read from other to
    /// c5ObjIdIsEqualTo; neither pointer is null-checked.
    /// </summary>
    internal static unsafe bool ObjectIdEquals(ZcDbObjectId* objectId, ZcDbObjectId* other)
    {
        ZcDbStub* otherStub = *(ZcDbStub**)other;
        return c5ObjIdIsEqualTo(*(int*)objectId, otherStub);
    }
    /// <summary>
    /// Extents keep the minimum point as three doubles at offsets 0, 8 and 16 and the maximum at
    /// 24, 32 and 40. This copies the minimum's x, y and z into result and returns result, so calls
    /// can be chained.
    /// </summary>
    internal static unsafe ZcGePoint3d* ExtentsMinPoint(ZcDbExtents* extents, ZcGePoint3d* result)
    {
        *(double*)result = *(double*)extents;
        *(double*)((nint)result + 8) = *(double*)((nint)extents + 8);
        *(double*)((nint)result + 16) = *(double*)((nint)extents + 16);
        return result;
    }
    /// <summary>
    /// Same copy as ExtentsMinPoint, but starting at offset 24: x comes from 24, y from 32 and z
    /// from 40.
    /// </summary>
    internal static unsafe ZcGePoint3d* ExtentsMaxPoint(ZcDbExtents* extents, ZcGePoint3d* result)
    {
        *(double*)result = *(double*)((nint)extents + 24);
        *(double*)((nint)result + 8) = *(double*)((nint)extents + 24 + 8);
        *(double*)((nint)result + 16) = *(double*)((nint)extents + 24 + 16);
        return result;
    }
    internal static unsafe void DestroyGiContext(ZcGiContext* context) { }
    /// <summary>
    /// Returns false; none of the GiContext queries in this group read the context argument.
    /// </summary>
    internal static unsafe bool GiContextIsNesting(ZcGiContext* context)
    {
        return false;
    }
    /// <summary>
    /// Clears all four bytes of color first, then sets byte 3 to 194, so only the top byte is
    /// non-zero. The clear must come first, or it would overwrite that byte.
    /// </summary>
    internal static unsafe ZcCmEntityColor* GiContextEffectiveTraitsColor(ZcGiContext* context, ZcCmEntityColor* color)
    {
        *(int*)color = 0;
        *(sbyte*)((nint)color + 3) = unchecked((sbyte)194);
        return color;
    }
    internal static unsafe ZcDb.LineWeight GiContextByBlockLineWeight(ZcGiContext* context)
    {
        return ZcDb.LineWeight.kLnWt000;
    }
    /// <summary>
    /// Writes a zero id into result regardless of the context.
    /// </summary>
    internal static unsafe ZcDbObjectId* GiContextByBlockMaterialId(ZcGiContext* context, ZcDbObjectId* result)
    {
        *(int*)result = 0;
        return result;
    }
    internal static unsafe bool GiContextSupportsTrueTypeText(ZcGiContext* context)
    {
        return false;
    }
    internal static unsafe bool GiContextSupportsOwnerDraw(ZcGiContext* context)
    {
        return false;
    }
    internal static unsafe ZcGiContextImp* GiContextGetImpl(ZcGiContext* context)
    {
        return null;
    }
    internal static unsafe ZcGiContextImp* GiContextGetConstImpl(ZcGiContext* context)
    {
        return null;
    }
    /// <summary>
    /// Returns 0 without writing bbox or char_widths, so callers must not rely on their contents
    /// after the call.
    /// </summary>
    internal static unsafe int GiContextTextExtents(ZcGiContext* context, ZcGePoint3d* location, char* text, int length, TextParams* tp, ZcGePoint3d* bbox, float* char_widths)
    {
        return 0;
    }
    /// <summary>
    /// Returns -1, unlike the other queries here, which return 0, and leaves minPoint and maxPoint
    /// unwritten.
    /// </summary>
    internal static unsafe int GiContextGetFontInfo(ZcGiContext* context, char* fontName, uint charset, double height, int weight, int pitch, int family, short italic, short underline, double widthFactor, double oblique, ZcGePoint2d* minPoint, ZcGePoint2d* maxPoint)
    {
        return -1;
    }
    internal static unsafe int GiContextMeasureText(ZcGiContext* context, ZcGePoint3d* position, ZcGeVector3d* direction, double height, double width, double oblique, bool backward, bool upsideDown)
    {
        return 0;
    }
    internal static unsafe int GiContextTextLength(ZcGiContext* context, char* text, double height, int length, bool raw, TextParams* textParams, uint flags)
    {
        return 0;
    }
    internal static unsafe int GiContextQueryState(ZcGiContext* context)
    {
        return 0;
    }
    /// <summary>
    /// Does nothing, so there is no context state to reset.
    /// </summary>
    internal static unsafe void GiContextReset(ZcGiContext* context) { }
    internal static unsafe int GiContextFindFont(ZcGiContext* context, char* fontName, bool bold, bool italic, int charset, int pitch, FontInfo* fontInfo)
    {
        return 0;
    }
    internal static unsafe bool CommonDrawIsDragging(ZcGiCommonDraw* draw)
    {
        return false;
    }
    internal static unsafe void TraitsSetPlotStyleName(ZcGiSubEntityTraits* traits, ZcDb.PlotStyleNameType type, ZcDbObjectId* id) { }
    /// <summary>
    /// Returns the by-layer type without writing idResult. TraitsSetPlotStyleName discards its
    /// arguments, so a set followed by a get does not return the value that was set.
    /// </summary>
    internal static unsafe ZcDb.PlotStyleNameType TraitsGetPlotStyleName(ZcGiSubEntityTraits* traits, ZcDbObjectId* idResult)
    {
        return ZcDb.PlotStyleNameType.kPlotStyleNameByLayer;
    }
    internal static unsafe void TraitsSetMaterial(ZcGiSubEntityTraits* traits, ZcDbObjectId materialId) { }
    internal static unsafe void TraitsSetMapper(ZcGiSubEntityTraits* traits, ZcGiMapper* mapper) { }
    internal static unsafe ZcGiMapper* TraitsMapper(ZcGiSubEntityTraits* traits)
    {
        return null;
    }
    internal static unsafe void TraitsSetVisualStyle(ZcGiSubEntityTraits* traits, ZcDbObjectId visualStyleId) { }
    /// <summary>
    /// Both edge-style calls return eNotImplementedYet and leave mask and edgeStyle as the caller
    /// passed them.
    /// </summary>
    internal static unsafe Zcad.ErrorStatus TraitsSetEdgeStyleOverride(ZcGiSubEntityTraits* traits, uint mask, ZcGiEdgeStyle* edgeStyle)
    {
        return Zcad.ErrorStatus.eNotImplementedYet;
    }
    internal static unsafe Zcad.ErrorStatus TraitsGetEdgeStyleOverride(ZcGiSubEntityTraits* traits, uint* mask, ZcGiEdgeStyle* edgeStyle)
    {
        return Zcad.ErrorStatus.eNotImplementedYet;
    }
    internal static unsafe void TraitsSetSectionable(ZcGiSubEntityTraits* traits, bool bSectionable) { }
    internal static unsafe bool TraitsSectionable(ZcGiSubEntityTraits* traits)
    {
        return false;
    }
    internal static unsafe Zcad.ErrorStatus TraitsSetDrawFlags(ZcGiSubEntityTraits* traits, uint flags)
    {
        return Zcad.ErrorStatus.eNotImplementedYet;
    }
    internal static unsafe uint TraitsDrawFlags(ZcGiSubEntityTraits* traits)
    {
        return 0;
    }
    internal static unsafe Zcad.ErrorStatus TraitsSetShadowFlags(ZcGiSubEntityTraits* traits, ZcGiSubEntityTraits.ShadowFlags flags)
    {
        return Zcad.ErrorStatus.eNotImplementedYet;
    }
    /// <summary>
    /// Returns kShadowsCastAndReceive whatever was passed to TraitsSetShadowFlags, which itself
    /// reports eNotImplementedYet.
    /// </summary>
    internal static unsafe ZcGiSubEntityTraits.ShadowFlags TraitsShadowFlags(ZcGiSubEntityTraits* traits)
    {
        return ZcGiSubEntityTraits.ShadowFlags.kShadowsCastAndReceive;
    }
    internal static unsafe void TraitsSetSelectionGeom(ZcGiSubEntityTraits* traits, bool bSelectionflag) { }
    internal static unsafe bool TraitsSelectionGeom(ZcGiSubEntityTraits* traits)
    {
        return false;
    }
    /// <summary>
    /// Ignores flags; the drawable-traits calls here store nothing.
    /// </summary>
    internal static unsafe void DrawableTraitsSetFlags(ZcGiDrawableTraits* traits, byte flags) { }
    internal static unsafe void DrawableTraitsAddLight(ZcGiDrawableTraits* traits, ZcDbObjectId* lightId) { }
    internal static unsafe void DestroyWorldGeometry(ZcGiWorldGeometry* geometry) { }
    internal static unsafe void dummyPrintfA(char* pMsg) { }

    /// <summary>
    /// Divides by the literal 3.1415926535 and then multiplies by 180. For example, passing exactly
    /// 3.1415926535 gives 1.0 times 180, which is 180.0.
    /// </summary>
    internal static double rad2degree(double rad)
    {
        return rad / 3.1415926535 * 180.0;
    }
    internal static unsafe void DestroyDrawableTraits(ZcGiDrawableTraits* traits) { }
    internal static unsafe void DestroySubEntityTraits(ZcGiSubEntityTraits* traits) { }
    /// <summary>
    /// The custom traits object stores a ushort color at 4, a 32-bit true color at 8, the selection
    /// marker at 20, fill type at 24, line weight at 28, line type scale as a double at 32 and
    /// thickness as a double at 40. The setters and getters below use those same offsets.
    /// </summary>
    internal static unsafe void CustomTraitsSetColor(AsdkCustomSubEntityTraits* traits, ushort color)
    {
        *(ushort*)((nint)traits + 4) = color;
    }
    /// <summary>
    /// Copies only the first four bytes of color into the traits.
    /// </summary>
    internal static unsafe void CustomTraitsSetTrueColor(AsdkCustomSubEntityTraits* traits, ZcCmEntityColor* color)
    {
        *(int*)((nint)traits + 8) = *(int*)color;
    }
    internal static unsafe void CustomTraitsSetSelectionMarker(AsdkCustomSubEntityTraits* traits, int markerId)
    {
        *(int*)((nint)traits + 20) = markerId;
    }
    internal static unsafe void CustomTraitsSetFillType(AsdkCustomSubEntityTraits* traits, ZcGiFillType fillType)
    {
        *(int*)((nint)traits + 24) = (int)fillType;
    }
    internal static unsafe void CustomTraitsSetLineWeight(AsdkCustomSubEntityTraits* traits, ZcDb.LineWeight lw)
    {
        *(int*)((nint)traits + 28) = (int)lw;
    }
    internal static unsafe void CustomTraitsSetLineTypeScale(AsdkCustomSubEntityTraits* traits, double dScale)
    {
        *(double*)((nint)traits + 32) = dScale;
    }
    internal static unsafe ushort CustomTraitsColor(AsdkCustomSubEntityTraits* traits)
    {
        return *(ushort*)((nint)traits + 4);
    }
    /// <summary>
    /// Copies the four-byte true color at offset 8 back into result and returns result.
    /// </summary>
    internal static unsafe ZcCmEntityColor* CustomTraitsTrueColor(AsdkCustomSubEntityTraits* traits, ZcCmEntityColor* result)
    {
        *(int*)result = *(int*)((nint)traits + 8);
        return result;
    }
    internal static unsafe ZcGiFillType CustomTraitsFillType(AsdkCustomSubEntityTraits* traits)
    {
        return (ZcGiFillType)(*(int*)((nint)traits + 24));
    }
    internal static unsafe ZcDb.LineWeight CustomTraitsLineWeight(AsdkCustomSubEntityTraits* traits)
    {
        return (ZcDb.LineWeight)(*(int*)((nint)traits + 28));
    }
    internal static unsafe double CustomTraitsLineTypeScale(AsdkCustomSubEntityTraits* traits)
    {
        return *(double*)((nint)traits + 32);
    }
    internal static unsafe void CustomTraitsSetThickness(AsdkCustomSubEntityTraits* traits, double dThickness)
    {
        *(double*)((nint)traits + 40) = dThickness;
    }
    internal static unsafe double CustomTraitsThickness(AsdkCustomSubEntityTraits* traits)
    {
        return *(double*)((nint)traits + 40);
    }
    internal static unsafe void DestroyCustomContextBase(ZcGiContext* context) { }
    /// <summary>
    /// The custom context queries return 0 or false for any context.
    /// </summary>
    internal static unsafe int CustomContextIsPsOut(AsdkCustomContext* context)
    {
        return 0;
    }
    internal static unsafe int CustomContextIsPlotGeneration(AsdkCustomContext* context)
    {
        return 0;
    }
    internal static unsafe bool CustomContextIsBoundaryClipping(AsdkCustomContext* context)
    {
        return false;
    }
    internal static unsafe void ReleaseWorldGeometry(ZcGiWorldGeometry* geometry) { }
    internal static unsafe void DestroyGeometry(ZcGiGeometry* geometry) { }
    /// <summary>
    /// Calls cqt on the same pt with each of the four matrices embedded in the geometry at offsets
    /// 64, 240, 368 and 496, in ascending order, so each call receives whatever the previous call
    /// left in pt.
    /// </summary>
    internal static unsafe void TransformToDevice(AsdkCustomWorldGeometry* geometry, ZcGePoint3d* pt)
    {
        cqt(pt, (ZcGeMatrix3d*)((nint)geometry + 64));
        cqt(pt, (ZcGeMatrix3d*)((nint)geometry + 240));
        cqt(pt, (ZcGeMatrix3d*)((nint)geometry + 368));
        cqt(pt, (ZcGeMatrix3d*)((nint)geometry + 496));
    }
    /// <summary>
    /// Entity overload: passes pEnt to cqb with the same four matrices in the same order as the
    /// point overload.
    /// </summary>
    internal static unsafe void TransformToDevice(AsdkCustomWorldGeometry* geometry, ZcGeEntity3d* pEnt)
    {
        cqb(pEnt, (ZcGeMatrix3d*)((nint)geometry + 64));
        cqb(pEnt, (ZcGeMatrix3d*)((nint)geometry + 240));
        cqb(pEnt, (ZcGeMatrix3d*)((nint)geometry + 368));
        cqb(pEnt, (ZcGeMatrix3d*)((nint)geometry + 496));
    }
    /// <summary>
    /// Multiplies cqp of the matrix at offset 368 by cqp of the matrix at offset 64; the matrices
    /// at 240 and 496 do not take part.
    /// </summary>
    internal static unsafe double DeviceScale(AsdkCustomWorldGeometry* geometry)
    {
        return cqp((ZcGeMatrix3d*)((nint)geometry + 368)) * cqp((ZcGeMatrix3d*)((nint)geometry + 64));
    }
    /// <summary>
    /// Ignores pNewExtents, so the extents returned by CustomGeometryExtents are not changed by
    /// this call.
    /// </summary>
    internal static unsafe void CustomGeometrySetExtents(AsdkCustomWorldGeometry* geometry, ZcGePoint3d* pNewExtents) { }
    internal static unsafe int CustomGeometryPushClipBoundary(AsdkCustomWorldGeometry* geometry, ZcGiClipBoundary* pBoundary)
    {
        return 0;
    }
    internal static unsafe void CustomGeometryPopClipBoundary(AsdkCustomWorldGeometry* geometry) { }
    /// <summary>
    /// Returns a pointer into the geometry at offset 192 rather than a copy, so writes through it
    /// change the geometry's own extents.
    /// </summary>
    internal static unsafe ZcDbExtents* CustomGeometryExtents(AsdkCustomWorldGeometry* geometry)
    {
        return (ZcDbExtents*)((nint)geometry + 192);
    }

    internal static unsafe void DestroyWorldDraw(ZcGiWorldDraw* draw) { }
    internal static unsafe void DestroyCommonDraw(ZcGiCommonDraw* draw) { }
    internal static unsafe ZcGiRegenType CustomDrawRegenType(AsdkCustomWorldDraw* draw)
    {
        return ZcGiRegenType.kZcGiStandardDisplay;
    }
    internal static unsafe int CustomDrawRegenAbort(AsdkCustomWorldDraw* draw)
    {
        return 0;
    }
    /// <summary>
    /// The custom world draw holds the traits pointer at 4, the geometry pointer at 8, the context
    /// pointer at 12 and the deviation as a double at 16.
    /// </summary>
    internal static unsafe ZcGiSubEntityTraits* CustomDrawSubEntityTraits(AsdkCustomWorldDraw* draw)
    {
        return *(ZcGiSubEntityTraits**)((nint)draw + 4);
    }
    /// <summary>
    /// The raw and world geometry accessors both return the pointer at offset 8, differing only in
    /// the pointer type.
    /// </summary>
    internal static unsafe ZcGiGeometry* CustomDrawRawGeometry(AsdkCustomWorldDraw* draw)
    {
        return *(ZcGiGeometry**)((nint)draw + 8);
    }
    internal static unsafe ZcGiWorldGeometry* CustomDrawGeometry(AsdkCustomWorldDraw* draw)
    {
        return *(ZcGiWorldGeometry**)((nint)draw + 8);
    }
    internal static unsafe int CustomDrawIsDragging(AsdkCustomWorldDraw* draw)
    {
        return 0;
    }
    /// <summary>
    /// Returns the deviation stored at offset 16 for every deviationType and samplePoint;
    /// CustomDrawSetDeviation writes the same field.
    /// </summary>
    internal static unsafe double CustomDrawDeviation(AsdkCustomWorldDraw* draw, ZcGiDeviationType deviationType, ZcGePoint3d* samplePoint)
    {
        return *(double*)((nint)draw + 16);
    }
    /// <summary>
    /// Always reports one isoline.
    /// </summary>
    internal static unsafe uint CustomDrawNumberOfIsolines(AsdkCustomWorldDraw* draw)
    {
        return 1;
    }
    internal static unsafe ZcGiContext* CustomDrawContext(AsdkCustomWorldDraw* draw)
    {
        return *(ZcGiContext**)((nint)draw + 12);
    }
    internal static unsafe void CustomDrawSetDeviation(AsdkCustomWorldDraw* draw, double deviation)
    {
        *(double*)((nint)draw + 16) = deviation;
    }
    /// <summary>
    /// Passes the geometry pointer at offset 8, typed as custom world geometry, to bxy together
    /// with extents, and returns bxy's result.
    /// </summary>
    internal static unsafe int CustomDrawGetExtents(AsdkCustomWorldDraw* draw, ZcDbExtents* extents)
    {
        return bxy(*(AsdkCustomWorldGeometry**)((nint)draw + 8), extents);
    }

    /// <summary>
    /// Casts the for-VP draw to the base draw type and passes it to byk.
    /// CustomDrawForVPQueryGeometry likewise reads the geometry pointer at the base layout's offset
    /// 8.
    /// </summary>
    internal static unsafe void DestroyCustomDrawForVP(AsdkCustomWorldDrawForVP* draw)
    {
        byk((AsdkCustomWorldDraw*)draw);
    }
    internal static unsafe int CustomDrawForVPQueryGeometry(AsdkCustomWorldDrawForVP* draw)
    {
        return bzk(*(AsdkCustomWorldGeometryForVP**)((nint)draw + 8));
    }
    internal static unsafe void DestroyCustomGeometryForVP(AsdkCustomWorldGeometryForVP* geometry)
    {
        bww((AsdkCustomWorldGeometry*)geometry);
    }
    /// <summary>
    /// When the buffer word at offset 0 is non-zero, passes it to cpv with 3 and then zeroes it, so
    /// a second call finds zero and does nothing. The length fields are left unchanged.
    /// </summary>
    internal static unsafe void LineSegArrayDestroy(tg* array)
    {
        uint buffer = *(uint*)array;
        if (buffer != 0)
        {
            cpv(buffer, 3);
            *(int*)array = 0;
        }
    }
    /// <summary>
    /// Uses typed pointer arithmetic on the buffer at offset 0, with no bounds check; index must be
    /// below the logical length at offset 8, and the buffer must be non-null.
    /// </summary>
    internal static unsafe ZcGeLineSeg3d* LineSegArrayAt(tg* array, int index)
    {
        return *(ZcGeLineSeg3d**)array + index;
    }
    internal static unsafe ZcGeLineSeg3d* LineSegArrayAtConst(tg* array, int index)
    {
        return *(ZcGeLineSeg3d**)array + index;
    }
    /// <summary>
    /// Passes the current logical length to cai as the position, then returns the logical length
    /// read afterwards minus one. For example, if the length goes from 3 to 4, the result is index
    /// 3.
    /// </summary>
    internal static unsafe int LineSegArrayAppend(tg* array, ZcGeLineSeg3d* value)
    {
        cai(array, *(int*)((nint)array + 8), value);
        return *(int*)((nint)array + 8) - 1;
    }
    internal static unsafe int LineSegArrayLength(tg* array)
    {
        return *(int*)((nint)array + 8);
    }

    /// <summary>
    /// Fills the whole header before any allocation, so it is valid even when initPhysicalLength is
    /// zero or negative and no buffer is requested.
    /// </summary>
    internal static unsafe th* MatrixArrayInit(th* array, int initPhysicalLength, int initGrowLength)
    {
        *(int*)array = 0;
        *(int*)((nint)array + 4) = initPhysicalLength;
        *(int*)((nint)array + 8) = 0;
        *(int*)((nint)array + 12) = initGrowLength;
        if (initPhysicalLength > 0)
        {
            // Each matrix slot is 128 bytes, and the product is reinterpreted as uint by the cast
            // below. Counts up to 0x1FFFFFF keep it below 2^32; larger counts send -1, which is
            // 0xFFFFFFFF. For example, 10 matrices give 1280 bytes.
            int byteCount = initPhysicalLength <= 0x1FFFFFF ? initPhysicalLength * 128 : -1;
            ZcGeMatrix3d* buffer = (ZcGeMatrix3d*)cpg((uint)byteCount);
            bool result = false;
            try
            {
                // Only a non-null buffer gets its slots passed to cqi before the pointer is
                // published in the header.
                if (buffer != null)
                {
                    var ptr = buffer;
                    // The counter starts at count minus one and loops while --i >= 0, giving
                    // exactly initPhysicalLength calls. For example, 3 slots run with i at 2, 1
                    // and 0.
                    int i = initPhysicalLength - 1;
                    if (i >= 0)
                    {
                        do
                        {
                            cqi(ptr++);
                        }
                        while (--i >= 0);
                    }
                    *(int*)array = (int)buffer;
                    result = true;
                }
                else
                {
                    *(int*)array = 0;
                    result = true;
                }
            }
            finally
            {
                // result is set on both branches, so coz runs only if an exception leaves the cqi
                // loop before the buffer pointer is stored.
                if (!result) coz(buffer);
            }
            // With no buffer, the physical length is reset to 0 so the header does not claim
            // capacity it lacks.
            if (*(uint*)array == 0) *(int*)((nint)array + 4) = 0;
        }
        return array;
    }
    internal static unsafe void MatrixArrayDestroy(th* array)
    {
        uint buffer = *(uint*)array;
        if (buffer != 0)
        {
            coz(buffer);
            *(int*)array = 0;
        }
    }
    internal static unsafe ZcGeMatrix3d* MatrixArrayLast(th* array)
    {
        // Addresses the element at logical length minus one; on an empty array this points one
        // slot before the buffer, so check MatrixArrayIsEmpty first.
        return *(ZcGeMatrix3d**)array + *(int*)((nint)array + 8) - 1;
    }
    internal static unsafe int MatrixArrayAppend(th* array, ZcGeMatrix3d* value)
    {
        caj(array, *(int*)((nint)array + 8), value);
        return *(int*)((nint)array + 8) - 1;
    }
    /// <summary>
    /// Decrements the logical length only when it is non-zero, leaving the element memory and the
    /// physical length as they were; an empty array stays empty.
    /// </summary>
    internal static unsafe th* MatrixArrayRemoveLast(th* array)
    {
        int length = *(int*)((nint)array + 8);
        if (length != 0)
            *(int*)((nint)array + 8) = length - 1;
        return array;
    }
    internal static unsafe int MatrixArrayLength(th* array)
    {
        return *(int*)((nint)array + 8);
    }

    internal static unsafe ry* PointArrayInit(ry* array, int initPhysicalLength, int initGrowLength)
    {
        *(int*)array = 0;
        *(int*)((nint)array + 4) = initPhysicalLength;
        *(int*)((nint)array + 8) = 0;
        *(int*)((nint)array + 12) = initGrowLength;
        if (initPhysicalLength > 0)
        {
            // Points are three doubles, 24 bytes each, and 0xAAAAAAA is the largest count whose
            // byte size fits in a uint. For example, 4 points need 96 bytes.
            int byteCount = initPhysicalLength <= 0xAAAAAAA ? initPhysicalLength * 24 : -1;
            ZcGePoint3d* buffer = (ZcGePoint3d*)cpg((uint)byteCount);
            bool result = false;
            try
            {
                if (buffer != null)
                {
                    int remaining = initPhysicalLength - 1;
                    if (remaining >= 0)
                    {
                        // The cursor starts 16 bytes in; each pass zeroes x, y and z at cursor-16,
                        // cursor-8 and cursor, then advances 24. For example, 2 points clear bytes
                        // 0 through 47.
                        var cursor = (byte*)buffer + 16;
                        do
                        {
                            *(double*)(cursor - 16) = 0.0;
                            *(double*)(cursor - 8) = 0.0;
                            *(double*)cursor = 0.0;
                            cursor += 24;
                        }
                        while (--remaining >= 0);
                    }
                    *(int*)array = (int)buffer;
                    result = true;
                }
                else
                {
                    *(int*)array = 0;
                    result = true;
                }
            }
            finally
            {
                // As in MatrixArrayInit, coz runs only if an exception occurs before the buffer is
                // stored.
                if (!result) coz(buffer);
            }
            if (*(uint*)array == 0) *(int*)((nint)array + 4) = 0;
        }
        return array;
    }
    internal static unsafe void PointArrayDestroy(ry* array)
    {
        uint buffer = *(uint*)array;
        if (buffer != 0)
        {
            coz(buffer);
            *(int*)array = 0;
        }
    }
    internal static unsafe ZcGePoint3d* PointArrayAt(ry* array, int index)
    {
        return *(ZcGePoint3d**)array + index;
    }
    internal static unsafe int PointArrayAppend(ry* array, ZcGePoint3d* value)
    {
        cal(array, *(int*)((nint)array + 8), value);
        return *(int*)((nint)array + 8) - 1;
    }
    /// <summary>
    /// Only sets the logical length to 0 through PointArraySetLogicalLength. Since 0 does not
    /// exceed a non-negative physical length, no growth occurs and the buffer is kept for reuse.
    /// </summary>
    internal static unsafe ry* PointArrayClear(ry* array)
    {
        PointArraySetLogicalLength(array, 0);
        return array;
    }
    internal static unsafe int PointArrayLength(ry* array)
    {
        return *(int*)((nint)array + 8);
    }

    internal static unsafe ru* IntArrayInit(ru* array, int initPhysicalLength, int initGrowLength)
    {
        *(int*)array = 0;
        *(int*)((nint)array + 4) = initPhysicalLength;
        *(int*)((nint)array + 8) = 0;
        *(int*)((nint)array + 12) = initGrowLength;
        if (initPhysicalLength > 0)
        {
            // Ints are 4 bytes, and the count is compared as uint, so negative or oversized counts
            // send -1. Unlike the matrix and point versions, the buffer is stored directly, with
            // no per-element initialisation and no try/finally.
            int byteCount = (uint)initPhysicalLength <= 0x3FFFFFFF ? initPhysicalLength << 2 : -1;
            void* buffer = cpg((uint)byteCount);
            *(void**)array = buffer;
            // A null buffer drops the physical length to 0 so later growth starts from an empty
            // capacity.
            if (buffer == null) *(int*)((nint)array + 4) = 0;
        }
        return array;
    }
    internal static unsafe void IntArrayDestroy(ru* array)
    {
        uint buffer = *(uint*)array;
        if (buffer != 0)
        {
            coz(buffer);
            *(int*)array = 0;
        }
    }
    internal static unsafe int* IntArrayAt(ru* array, int index)
    {
        return *(int**)array + index;
    }
    internal static unsafe int IntArrayAppend(ru* array, int* value)
    {
        can(array, *(int*)((nint)array + 8), value);
        return *(int*)((nint)array + 8) - 1;
    }
    internal static unsafe ru* IntArrayClear(ru* array)
    {
        IntArraySetLogicalLength(array, 0);
        return array;
    }
    internal static unsafe int IntArrayLength(ru* array)
    {
        return *(int*)((nint)array + 8);
    }

    internal static unsafe bool MatrixArrayIsEmpty(th* array)
    {
        return *(int*)((nint)array + 8) == 0;
    }

    /// <summary>
    /// Growth step: use the physical length itself while its byte size is under 0x10000, otherwise
    /// 0xAAA elements; take the larger of that and the grow length; then raise the target to the
    /// requested length if still short. For example, physical 10 and grow 5 give 240 bytes, a step
    /// of 10 and a target of 20. A request for 25 makes it 25.
    /// </summary>
    internal static unsafe ry* PointArraySetLogicalLength(ry* array, int length)
    {
        int physicalLength = *(int*)((nint)array + 4);
        if (length > physicalLength)
        {
            uint growByElements = ((uint)physicalLength * 24 < 0x10000) ? (uint)physicalLength : 0xAAA;
            int growLength = *(int*)((nint)array + 12);
            int growBy = (int)growByElements > growLength ? (int)growByElements : growLength;
            int newLength = physicalLength + growBy;
            if (length > newLength) newLength = length;
            car(array, newLength);
        }
        // Negative requests store a logical length of 0; they never trigger growth, since they
        // cannot exceed a non-negative physical length.
        int clampedLength = length < 0 ? 0 : length;
        int logicalLength = clampedLength;
        *(int*)((nint)array + 8) = logicalLength;
        return array;
    }
    internal static unsafe ru* IntArraySetLogicalLength(ru* array, int length)
    {
        int physicalLength = *(int*)((nint)array + 4);
        if (length > physicalLength)
        {
            // Same rule for 4-byte ints, with a cap of 0x4000 elements. For example, physical 100
            // and grow 8 give 400 bytes, a step of 100 and a target of 200, while physical 20000
            // gives 80000 bytes and a step of 16384.
            uint growByElements = ((uint)physicalLength * 4 < 0x10000) ? (uint)physicalLength : 0x4000;
            int growLength = *(int*)((nint)array + 12);
            int growBy = (int)growByElements > growLength ? (int)growByElements : growLength;
            int newLength = physicalLength + growBy;
            if (length > newLength) newLength = length;
            cas(array, newLength);
        }
        int clampedLength = length < 0 ? 0 : length;
        int logicalLength = clampedLength;
        *(int*)((nint)array + 8) = logicalLength;
        return array;
    }

    internal static unsafe void RegisterStaticCleanup()
    {
        _atexit_m(&cce);
    }
    /// <summary>
    /// Writes left, top, right and bottom as four consecutive ints, the order RectAsTagRect and
    /// DcRectangle rely on when treating the CRect as a tagRECT.
    /// </summary>
    internal static unsafe CRect* RectInit(CRect* rect, int left, int top, int right, int bottom)
    {
        *(int*)rect = left;
        *(int*)((nint)rect + 4) = top;
        *(int*)((nint)rect + 8) = right;
        *(int*)((nint)rect + 12) = bottom;
        return rect;
    }
    internal static unsafe tagRECT* RectAsTagRect(CRect* rect)
    {
        return (tagRECT*)rect;
    }

    internal static unsafe void OperatorDelete(void* p)
    {
        delete(p);
    }
    internal static unsafe void* OperatorNew(uint nSize)
    {
        return @new(nSize);
    }
    internal static unsafe void RegisterStaticCleanup2()
    {
        _atexit_m(&cdp);
    }
    /// <summary>
    /// The GDI wrappers used here (pen, region, bitmap, brush, DC) keep their handle as a 32-bit
    /// value at offset 4; a null wrapper maps to a null handle.
    /// </summary>
    internal static unsafe void* GdiObjectHandle(CGdiObject* gdiObject)
    {
        return gdiObject == null ? (void*)0 : (void*)*(int*)((nint)gdiObject + 4);
    }
    /// <summary>
    /// Hands the handle returned by CreatePen to cqe with the pen as the wrapper, and returns cqe's
    /// result; the region creators follow the same pattern.
    /// </summary>
    internal static unsafe int PenCreate(CPen* pen, int nPenStyle, int nWidth, uint crColor)
    {
        return cqe((CGdiObject*)pen, (void*)CreatePen(nPenStyle, nWidth, crColor));
    }
    internal static unsafe HRGN__* RgnHandle(CRgn* region)
    {
        return region == null ? null : *(HRGN__**)((nint)region + 4);
    }
    internal static unsafe int RgnCreateRect(CRgn* region, int x1, int y1, int x2, int y2)
    {
        return cqe((CGdiObject*)region, (void*)CreateRectRgn(x1, y1, x2, y2));
    }
    internal static unsafe int RgnCreatePolygon(CRgn* region, tagPOINT* lpPoints, int nCount, int nMode)
    {
        return cqe((CGdiObject*)region, (void*)CreatePolygonRgn(lpPoints, nCount, nMode));
    }
    /// <summary>
    /// Either source region may be null, giving a zero handle to CombineRgn, but the destination
    /// region is dereferenced without a check.
    /// </summary>
    internal static unsafe int RgnCombine(CRgn* region, CRgn* pRgn1, CRgn* pRgn2, int nCombineMode)
    {
        void* handle1 = pRgn1 == null ? (void*)0 : (void*)*(int*)((nint)pRgn1 + 4);
        void* handle2 = pRgn2 == null ? (void*)0 : (void*)*(int*)((nint)pRgn2 + 4);
        return CombineRgn(*(int*)((nint)region + 4), (HRGN__*)handle1, (HRGN__*)handle2, nCombineMode);
    }
    internal static unsafe int RgnRectInRegion(CRgn* region, tagRECT* lpRect)
    {
        return RectInRegion(*(int*)((nint)region + 4), lpRect);
    }

    internal static unsafe HDC__* DcHandle(CDC* dc)
    {
        return dc == null ? null : *(HDC__**)((nint)dc + 4);
    }
    /// <summary>
    /// The bitmap may be null, but dc must not be; csl's return value is cast to a bitmap wrapper
    /// pointer.
    /// </summary>
    internal static unsafe CBitmap* DcSelectObject(CDC* dc, CBitmap* pBitmap)
    {
        void* handle = pBitmap == null ? (void*)0 : (void*)*(int*)((nint)pBitmap + 4);
        return (CBitmap*)csl(*(int*)((nint)dc + 4), handle);
    }
    internal static unsafe void DcFillRect(CDC* dc, tagRECT* lpRect, CBrush* pBrush)
    {
        void* handle = pBrush == null ? (void*)0 : (void*)*(int*)((nint)pBrush + 4);
        FillRect(*(int*)((nint)dc + 4), lpRect, (HBRUSH__*)handle);
    }

    /// <summary>
    /// Unpacks lpRect as left, top, right and bottom ints for Rectangle.
    /// </summary>
    internal static unsafe int DcRectangle(CDC* dc, tagRECT* lpRect)
    {
        return Rectangle(*(int*)((nint)dc + 4), *(int*)lpRect, *(int*)((nint)lpRect + 4), *(int*)((nint)lpRect + 8), *(int*)((nint)lpRect + 12));
    }
    internal static unsafe bool ObjectIdIsNull(ZcDbObjectId* objectId)
    {
        return *(void**)objectId == null;
    }
    /// <summary>
    /// Takes the same argument shape as ObjectIdEquals: the first word of objectId and the stub
    /// pointer of other.
    /// </summary>
    internal static unsafe bool ObjectIdLessThan(ZcDbObjectId* objectId, ZcDbObjectId* other)
    {
        ZcDbStub* otherStub = *(ZcDbStub**)other;
        return c5ObjIdIsLessThan(*(int*)objectId, otherStub);
    }
    internal static unsafe char* ZcStringChars(ZcString* text)
    {
        return csv(text);
    }
    internal static unsafe ZcString* ZcStringAssign(ZcString* text, char* pwsz)
    {
        return csw(text, pwsz);
    }
    /// <summary>
    /// True when csx returns any non-zero value.
    /// </summary>
    internal static unsafe bool ZcStringNotEquals(ZcString* text, char* pwsz)
    {
        return csx(text, pwsz) != 0;
    }

    /// <summary>
    /// Moves each of the two 4-byte fields as raw ints, so float bit patterns are copied without
    /// conversion; the other Gdiplus copy helpers do the same.
    /// </summary>
    internal static unsafe Gdiplus.SizeF* SizeFCopy(Gdiplus.SizeF* target, Gdiplus.SizeF* size)
    {
        *(int*)target = *(int*)size;
        *(int*)((nint)target + 4) = *(int*)((nint)size + 4);
        return target;
    }
    internal static unsafe Gdiplus.Size* SizeCopy(Gdiplus.Size* target, Gdiplus.Size* size)
    {
        *(int*)target = *(int*)size;
        *(int*)((nint)target + 4) = *(int*)((nint)size + 4);
        return target;
    }
    internal static unsafe Gdiplus.PointF* PointFCopy(Gdiplus.PointF* target, Gdiplus.PointF* point)
    {
        *(int*)target = *(int*)point;
        *(int*)((nint)target + 4) = *(int*)((nint)point + 4);
        return target;
    }
    internal static unsafe Gdiplus.Point* PointCopy(Gdiplus.Point* target, Gdiplus.Point* point)
    {
        *(int*)target = *(int*)point;
        *(int*)((nint)target + 4) = *(int*)((nint)point + 4);
        return target;
    }
    /// <summary>
    /// Nulls the native pointer first so it has a defined value before GdipCloneStringFormat writes
    /// the clone into offset 0; the returned status is stored at offset 4.
    /// </summary>
    internal static unsafe Gdiplus.StringFormat* StringFormatCopy(Gdiplus.StringFormat* format, Gdiplus.StringFormat* source)
    {
        *(void**)format = null;
        *(int*)((nint)format + 4) = (int)GdipCloneStringFormat(*(Gdiplus.GpStringFormat**)source, (Gdiplus.GpStringFormat**)format);
        return format;
    }
    internal static unsafe void GraphicsPathSetNative(Gdiplus.GraphicsPath* path, Gdiplus.GpPath* nativePath)
    {
        *(void**)path = nativePath;
    }
    /// <summary>
    /// Records only non-Ok statuses at offset 4, so an earlier error stays recorded after a later
    /// success; returns the status passed in, or Ok.
    /// </summary>
    internal static unsafe Gdiplus.Status GraphicsPathSetStatus(Gdiplus.GraphicsPath* path, Gdiplus.Status status)
    {
        if ((int)status != 0)
        {
            *(int*)((nint)path + 4) = (int)status;
            return status;
        }
        return Gdiplus.Status.Ok;
    }

    internal static unsafe void DestroyIdMap(std.xw* map)
    {
        cfk((std.ya*)map);
    }
    /// <summary>
    /// Stores the reciprocal of g_iLength; for example, 200 gives 0.005.
    /// </summary>
    internal static void UpdateVisibleFuzz()
    {
        g_visibleFuzz = 1.0 / g_iLength;
    }
    internal static unsafe void DestroyIdList(std.xx* list)
    {
        cfo((std.yc*)list);
    }
    /// <summary>
    /// Selects g_pOldPen back into the DC first, so g_pPen is no longer selected while cqf and cqe
    /// work on it. It then builds the pen from zcedGetRGB(nIdx) with dWid truncated (2.9 becomes 2)
    /// and selects it. The return value of DcSelectObject is ignored, so g_pOldPen keeps its value.
    /// </summary>
    internal static unsafe void changePenByIdx(CDC* pMemDC, ushort nIdx, double dWid, int nPenStyle)
    {
        DcSelectObject(pMemDC, g_pOldPen);
        cqf((CGdiObject*)g_pPen);
        uint color = zcedGetRGB(nIdx);
        cqe((CGdiObject*)g_pPen, (void*)CreatePen(nPenStyle, (int)dWid, color));
        DcSelectObject(pMemDC, g_pPen);
    }
    internal static void initApp() { }
    internal static void unloadApp() { }
    /// <summary>
    /// Truncates toward zero, then clamps negatives to 0. For example, 3.7 gives 3, -0.5 casts to
    /// 0, and -2.3 gives 0.
    /// </summary>
    internal static int getNon0Int(double num)
    {
        int value = (int)num;
        if (value < 0)
        {
            value = 0;
        }
        return value;
    }
    /// <summary>
    /// Applies the four-matrix device transform to pt, then subtracts the offsets from x and y
    /// only. For example, a device point (120, 80) with offsets (100, 50) becomes (20, 30); z is
    /// unchanged.
    /// </summary>
    internal static unsafe void fromPaper2VpDC(ZcGePoint3d* pt, AsdkCustomWorldGeometry* pGe, int offsetX, int offsetY)
    {
        TransformToDevice(pGe, pt);
        *(double*)pt -= offsetX;
        *(double*)((nint)pt + 8) -= offsetY;
    }
    /// <summary>
    /// The null check ensures delete is only reached with a non-null pointer.
    /// </summary>
    internal static unsafe void releaseBitMap(void* pBuffer)
    {
        if (pBuffer != null)
        {
            delete(pBuffer);
        }
    }
    /// <summary>
    /// Copies the pointer at offset 4 of list into result as the end iterator.
    /// </summary>
    internal static unsafe std.yd* ListEnd(std.yc* list, std.yd* result)
    {
        *(void**)result = *(void**)((nint)list + 4);
        return result;
    }
    /// <summary>
    /// Returns the address 12 bytes past the node pointer the iterator holds, without reading the
    /// memory at that address.
    /// </summary>
    internal static unsafe std.ye* MapIteratorValue(std.yb* iterator)
    {
        return (std.ye*)(*(byte**)iterator + 12);
    }
    internal static unsafe std.yd* ListIteratorInit(std.yd* iterator)
    {
        *(void**)iterator = null;
        return iterator;
    }
    internal static unsafe std.yg* ListIteratorValue(std.yd* iterator)
    {
        return (std.yg*)(*(byte**)iterator + 12);
    }
    /// <summary>
    /// Compares only the node pointers at offset 0; IteratorNotEquals is its exact negation.
    /// </summary>
    internal static unsafe bool IteratorEquals(std.wr* iterator, std.wr* _Right)
    {
        return *(void**)iterator == *(void**)_Right;
    }
    internal static unsafe bool IteratorNotEquals(std.wr* iterator, std.wr* _Right)
    {
        return !(*(void**)iterator == *(void**)_Right);
    }

    internal static unsafe std.yb* MapEnd(std.ya* map, std.yb* result)
    {
        *(void**)result = *(void**)((nint)map + 4);
        return result;
    }
    /// <summary>
    /// Stores chf's returned pointer in result; MapEnd fills an iterator the same way from offset 4
    /// of the map, and IteratorEquals compares such pointers.
    /// </summary>
    internal static unsafe std.yb* MapFind(std.ya* map, std.yb* result, ZcDbObjectId* _Keyval)
    {
        *(void**)result = chf(map, _Keyval);
        return result;
    }
}
