Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Geometry

Module FilterObject_Module
    ''' <summary>
    ''' Returns the tiles of the last array (ArrayObject_Module.acDBObjCollLvlsID) that lie inside
    ''' the boundary polygon or cross it. A tile is the outline of its block (block and xref tabs)
    ''' or of its picture (image tab); boundPts are the boundary's corners in world coordinates.
    ''' </summary>
    Public Function FilterObject(ByVal boundId As ObjectId, ByVal boundPts As Point3dCollection, ByVal tabFlag As String) As ObjectIdCollection
        Dim kept As New ObjectIdCollection
        If acDBObjCollLvlsID Is Nothing OrElse boundPts Is Nothing OrElse boundPts.Count < 3 Then
            Return kept
        End If
        Dim acAppDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acDoc As Database = acAppDoc.Database
        Dim boundary As New List(Of Point2d)
        For Each pt As Point3d In boundPts
            boundary.Add(New Point2d(pt.X, pt.Y))
        Next

        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
                For Each id As ObjectId In acDBObjCollLvlsID
                    Dim ent As Entity = TryCast(acTrans.GetObject(id, OpenMode.ForRead), Entity)
                    If ent Is Nothing Then
                        Continue For
                    End If
                    Dim tile As List(Of Point2d) = TileOutline(ent, tabFlag, acTrans)
                    If tile IsNot Nothing AndAlso PolygonsMeet(tile, boundary) Then
                        kept.Add(id)
                    End If
                Next
                acTrans.Commit()
            End Using
        End Using
        Return kept
    End Function

    ''' <summary>
    ''' The four corners of the tile in world XY: the box of the block's contents placed by the
    ''' reference, or the picture's corners. Other entities give their bounding box.
    ''' </summary>
    Private Function TileOutline(ByVal ent As Entity, ByVal tabFlag As String, ByVal acTrans As Transaction) As List(Of Point2d)
        Dim corners As New List(Of Point3d)
        If tabFlag = "Image" AndAlso TypeOf ent Is RasterImage Then
            Dim cs As CoordinateSystem3d = CType(ent, RasterImage).Orientation
            corners.Add(cs.Origin)
            corners.Add(cs.Origin + cs.Xaxis)
            corners.Add(cs.Origin + cs.Xaxis + cs.Yaxis)
            corners.Add(cs.Origin + cs.Yaxis)
        ElseIf TypeOf ent Is BlockReference Then
            Dim blkRef As BlockReference = ent
            ' The reference without rotation, scale and position gives the box in block coordinates.
            Dim local As Entity = ent.GetTransformedCopy(blkRef.BlockTransform.Inverse())
            Dim box As Extents3d? = local.Bounds
            If Not box.HasValue Then
                Return Nothing
            End If
            Dim lo As Point3d = box.Value.MinPoint
            Dim hi As Point3d = box.Value.MaxPoint
            corners.Add(lo.TransformBy(blkRef.BlockTransform))
            corners.Add(New Point3d(hi.X, lo.Y, 0).TransformBy(blkRef.BlockTransform))
            corners.Add(hi.TransformBy(blkRef.BlockTransform))
            corners.Add(New Point3d(lo.X, hi.Y, 0).TransformBy(blkRef.BlockTransform))
        Else
            Dim box As Extents3d? = ent.Bounds
            If Not box.HasValue Then
                Return Nothing
            End If
            corners.Add(box.Value.MinPoint)
            corners.Add(New Point3d(box.Value.MaxPoint.X, box.Value.MinPoint.Y, 0))
            corners.Add(box.Value.MaxPoint)
            corners.Add(New Point3d(box.Value.MinPoint.X, box.Value.MaxPoint.Y, 0))
        End If
        Dim result As New List(Of Point2d)
        For Each pt As Point3d In corners
            result.Add(New Point2d(pt.X, pt.Y))
        Next
        Return result
    End Function

    ''' <summary>
    ''' True when the two polygons overlap: a corner of one lies inside the other or their edges cross.
    ''' </summary>
    Private Function PolygonsMeet(ByVal a As List(Of Point2d), ByVal b As List(Of Point2d)) As Boolean
        For Each pt As Point2d In a
            If Inside(pt, b) Then
                Return True
            End If
        Next
        For Each pt As Point2d In b
            If Inside(pt, a) Then
                Return True
            End If
        Next
        For i As Integer = 0 To a.Count - 1
            For j As Integer = 0 To b.Count - 1
                If Cross(a(i), a((i + 1) Mod a.Count), b(j), b((j + 1) Mod b.Count)) Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    Private Function Inside(ByVal p As Point2d, ByVal poly As List(Of Point2d)) As Boolean
        Dim result As Boolean = False
        Dim j As Integer = poly.Count - 1
        For i As Integer = 0 To poly.Count - 1
            If (poly(i).Y > p.Y) <> (poly(j).Y > p.Y) AndAlso _
                p.X < (poly(j).X - poly(i).X) * (p.Y - poly(i).Y) / (poly(j).Y - poly(i).Y) + poly(i).X Then
                result = Not result
            End If
            j = i
        Next
        Return result
    End Function

    Private Function Cross(ByVal p1 As Point2d, ByVal p2 As Point2d, ByVal q1 As Point2d, ByVal q2 As Point2d) As Boolean
        Dim d1 As Double = Side(q1, q2, p1)
        Dim d2 As Double = Side(q1, q2, p2)
        Dim d3 As Double = Side(p1, p2, q1)
        Dim d4 As Double = Side(p1, p2, q2)
        Return ((d1 > 0 AndAlso d2 < 0) OrElse (d1 < 0 AndAlso d2 > 0)) AndAlso ((d3 > 0 AndAlso d4 < 0) OrElse (d3 < 0 AndAlso d4 > 0))
    End Function

    Private Function Side(ByVal a As Point2d, ByVal b As Point2d, ByVal p As Point2d) As Double
        Return (b.X - a.X) * (p.Y - a.Y) - (b.Y - a.Y) * (p.X - a.X)
    End Function
End Module
