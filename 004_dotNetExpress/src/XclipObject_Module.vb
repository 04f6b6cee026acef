Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.DatabaseServices.Filters
Imports EvnoTec.ZaldeLix.Geometry

Module XclipObject_Module
    ''' <summary>
    ''' ACAD_FILTER under the reference's extension dictionary, with the SPATIAL entry inside it, is
    ''' where a block reference's clip filter is stored.
    ''' </summary>
    Private Const FILTER_DICT As String = "ACAD_FILTER"
    Private Const SPATIAL As String = "SPATIAL"

    ''' <summary>
    ''' Clips every kept tile to the boundary: blocks and xrefs get a spatial filter (the boundary
    ''' in block coordinates), images a polygonal clip boundary (in pixels).
    ''' </summary>
    Public Sub XclipObject(ByVal ids As ObjectIdCollection, ByVal boundId As ObjectId, ByVal boundPts As Point3dCollection, ByVal tabFlag As String)
        ' Fewer than three points make no polygon, so nothing is clipped, as in the FilterObject
        ' guard.
        If ids Is Nothing OrElse boundPts Is Nothing OrElse boundPts.Count < 3 Then
            Exit Sub
        End If
        Dim acAppDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acDoc As Database = acAppDoc.Database

        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
                For Each id As ObjectId In ids
                    ' Opened for write because clipping changes the entity; ids that are not
                    ' entities give Nothing and match neither branch.
                    Dim ent As Entity = TryCast(acTrans.GetObject(id, OpenMode.ForWrite), Entity)
                    ' A raster image is clipped only on the image tab; on other tabs it matches
                    ' neither branch.
                    If tabFlag = "Image" AndAlso TypeOf ent Is RasterImage Then
                        ClipImage(ent, boundPts)
                    ElseIf TypeOf ent Is BlockReference Then
                        ClipBlock(ent, boundPts, acTrans)
                    End If
                Next
                acTrans.Commit()
            End Using
        End Using
    End Sub

    Private Sub ClipImage(ByVal img As RasterImage, ByVal boundPts As Point3dCollection)
        ' The inverse of the pixel-to-model transform takes world points into the image's pixel
        ' coordinates.
        Dim toPixels As Matrix3d = img.GetPixelToModelTransform().Inverse()
        Dim pts As New Point2dCollection
        For Each pt As Point3d In boundPts
            Dim px As Point3d = pt.TransformBy(toPixels)
            pts.Add(New Point2d(px.X, px.Y))
        Next
        ' A polygonal clip is closed by repeating its first point.
        pts.Add(pts(0))
        ' The polygon is given in pixel space and needs at least three distinct points plus the
        ' closing one.
        img.SetClipBoundary(ClipBoundaryType.Poly, pts)
        ' The boundary is set first and then switched on.
        img.IsClipped = True
    End Sub

    Private Sub ClipBlock(ByVal blkRef As BlockReference, ByVal boundPts As Point3dCollection, ByVal acTrans As Transaction)
        ' The boundary is taken into the reference's block coordinates, the space in which the
        ' filter definition is stored.
        Dim toBlock As Matrix3d = blkRef.BlockTransform.Inverse()
        Dim pts As New Point2dCollection
        For Each pt As Point3d In boundPts
            Dim local As Point3d = pt.TransformBy(toBlock)
            pts.Add(New Point2d(local.X, local.Y))
        Next
        Dim filter As New SpatialFilter()
        ' Normal along Z, elevation 0, front and back clip distances 0, and True enables the
        ' filter.
        filter.Definition = New SpatialFilterDefinition(pts, Vector3d.ZAxis, 0.0, 0.0, 0.0, True)

        ' The extension dictionary is created on the first clip and reused after that.
        If blkRef.ExtensionDictionary.IsNull Then
            blkRef.CreateExtensionDictionary()
        End If
        Dim extDict As DBDictionary = acTrans.GetObject(blkRef.ExtensionDictionary, OpenMode.ForWrite)
        Dim filterDict As DBDictionary
        ' A reference clipped before already has this dictionary, and it is reused.
        If extDict.Contains(FILTER_DICT) Then
            filterDict = acTrans.GetObject(extDict.GetAt(FILTER_DICT), OpenMode.ForWrite)
        Else
            filterDict = New DBDictionary()
            extDict.SetAt(FILTER_DICT, filterDict)
            acTrans.AddNewlyCreatedDBObject(filterDict, True)
        End If
        ' An earlier filter is erased before the new one takes its key, so clipping a tile again
        ' replaces its clip and leaves no old filter object behind.
        If filterDict.Contains(SPATIAL) Then
            acTrans.GetObject(filterDict.GetAt(SPATIAL), OpenMode.ForWrite).Erase()
        End If
        filterDict.SetAt(SPATIAL, filter)
        ' The new filter is registered with the transaction after it has been stored under its
        ' key.
        acTrans.AddNewlyCreatedDBObject(filter, True)
    End Sub
End Module
