Imports System.IO
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.DatabaseServices.Filters
Imports EvnoTec.ZaldeLix.Geometry
Imports Xunit

''' <summary>
''' The SuperHatch modules, run as MainDlg.ComOpara runs them, on drawings of the host stand-in.
''' </summary>
Public Class SuperHatchTests

    <Fact>
    Public Sub RotateUCSTurnsTheCurrentUcsAboutZ()
        Dim dwg As New Drawing()
        ' The rotation applies first and the displacement second, so the UCS axes start at 30
        ' degrees and its origin at (5,5).
        dwg.Doc.Editor.CurrentUserCoordinateSystem = Matrix3d.Displacement(New Vector3d(5, 5, 0)) * Matrix3d.Rotation(Math.PI / 6, Vector3d.ZAxis, Point3d.Origin)

        ChangeUCS_Module.RotateUCS(Math.PI / 6)

        Dim x As Vector3d = dwg.Db.Ucsxdir
        Dim y As Vector3d = dwg.Db.Ucsydir
        ' Another 30 degrees should give axes at 60 degrees, x = (0.5, 0.866) and y = (-0.866,
        ' 0.5), checked to 9 decimals, while the origin stays at (5,5).
        Assert.Equal(Math.Cos(Math.PI / 3), x.X, 9)
        Assert.Equal(Math.Sin(Math.PI / 3), x.Y, 9)
        Assert.Equal(-Math.Sin(Math.PI / 3), y.X, 9)
        Assert.Equal(Math.Cos(Math.PI / 3), y.Y, 9)
        Assert.True(New Point3d(5, 5, 0) = dwg.Db.Ucsorg)
    End Sub

    <Fact>
    Public Sub GetUCSTransformMovesByTheFilesInsertionBase()
        Dim src As New Drawing()
        src.Db.Insbase = New Point3d(5, -2, 1)
        ' A fresh Guid in the name keeps runs apart, and the Finally below deletes the file even
        ' when an assertion fails.
        Dim dwgFile As String = Path.Combine(Path.GetTempPath(), "dnx_insbase_" & Guid.NewGuid().ToString("N") & ".dwg")
        src.Db.SaveAs(dwgFile, DwgVersion.Current)
        Try
            Dim m As Matrix3d = ChangeUCS_Module.getUCSTransform(dwgFile)
            ' The transform is a move by the insertion base: (1,1,0) plus (5,-2,1) gives (6,-1,1).
            Assert.True(New Point3d(6, -1, 1) = New Point3d(1, 1, 0).TransformBy(m))
            ' A file that does not exist yields the identity rather than an exception.
            Assert.True(Matrix3d.Identity = ChangeUCS_Module.getUCSTransform(dwgFile & ".missing"))
        Finally
            File.Delete(dwgFile)
        End Try
    End Sub

    <Fact>
    Public Sub BoundaryObjectTracesTheClosedRegionAroundThePickedPoint()
        ' Lines that run past each other's ends; the region round (30,20) is the 100 by 50 box.
        Dim dwg As New Drawing("30,20")
        ' The four long lines cross at (0,0), (100,0), (100,50) and (0,50), so the enclosed region
        ' is 100 by 50, which is 5000 in area; the line from (200,0) to (300,0) encloses nothing.
        dwg.Line(-10, 0, 110, 0)
        dwg.Line(-10, 50, 110, 50)
        dwg.Line(0, -10, 0, 60)
        dwg.Line(100, -10, 100, 60)
        dwg.Line(200, 0, 300, 0)

        Dim id As ObjectId = BoundaryObject_Module.BoundaryObject(0.0)

        Dim pl As Polyline = dwg.Open(Of Polyline)(id)
        Assert.Equal(5000, pl.Area, 6)
        Assert.True(pl.Closed)
        ' HatchBoundExts is shared module state, and BoundaryObject leaves it at the boundary's
        ' extents.
        Assert.True(New Point3d(0, 0, 0) = BoundaryObject_Module.HatchBoundExts.MinPoint)
        Assert.True(New Point3d(100, 50, 0) = BoundaryObject_Module.HatchBoundExts.MaxPoint)
    End Sub

    <Fact>
    Public Sub BoundaryObjectReportsAPointOutsideEveryBoundaryAndAsksAgain()
        ' The point (500,500) lies outside the triangle, and only one answer is supplied, so the
        ' repeated prompt meets end of input.
        Dim dwg As New Drawing("500,500")
        dwg.Line(0, 0, 100, 0)
        dwg.Line(100, 0, 100, 50)
        dwg.Line(100, 50, 0, 0)
        Dim before As Integer = dwg.ModelSpaceCount()

        Dim id As ObjectId = BoundaryObject_Module.BoundaryObject(0.0)

        Assert.True(id.IsNull)
        ' A failed pick must leave the space's entity count unchanged.
        Assert.Equal(before, dwg.ModelSpaceCount())
        Dim text As String = dwg.Output.ToString()
        Assert.Contains("Valid hatch boundary not found.", text)
        ' Splitting on the prompt text yields one more piece than there are prompts, so
        ' subtracting one counts two prompts.
        Assert.Equal(2, text.Split({"Select internal point"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub GetBoundPtsKeepsCornersAndSamplesArcsByTheirLength()
        ' A 10 by 10 box whose right side is a half circle of radius 5 (length 15.7): such a short
        ' arc is sampled at parameter steps of 0.2.
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        ' A bulge of 1 makes the segment from (10,0) to (10,10) a half circle about (10,5) with
        ' radius 5, bulging towards larger X.
        pl.AddVertexAt(1, New Point2d(10, 0), 1, 0, 0)
        pl.AddVertexAt(2, New Point2d(10, 10), 0, 0, 0)
        pl.AddVertexAt(3, New Point2d(0, 10), 0, 0, 0)
        pl.Closed = True

        Dim pts As Point3dCollection = GetBoundPts_Module.GetBoundPts(pl)

        ' The arc's parameters run from 1 to 2, so steps of 0.2 give six points (1.0 to 2.0),
        ' which fill pts(1) to pts(6); with the corners (0,0) and (0,10) that makes 8.
        Assert.Equal(8, pts.Count)
        Assert.True(New Point3d(0, 0, 0) = pts(0))
        Assert.True(New Point3d(10, 0, 0) = pts(1))
        For i As Integer = 1 To 6
            Assert.Equal(5, pts(i).DistanceTo(New Point3d(10, 5, 0)), 9)
            ' The small tolerance allows for rounding at the arc's ends, where X is exactly 10.
            Assert.True(pts(i).X >= 10 - 0.000000001)
        Next
        Assert.True(New Point3d(0, 10, 0) = pts(7))
    End Sub

    <Fact>
    Public Sub MoveObjectStartsTheGridOneTileBeforeTheBoundaryAndShowsTheSource()
        Dim dwg As New Drawing()
        Dim id As ObjectId = dwg.Tile(50, 50)
        Using tr As Transaction = dwg.Db.TransactionManager.StartTransaction()
            ' The tile is hidden first, so the test can show that MoveObject makes it visible
            ' again.
            CType(tr.GetObject(id, OpenMode.ForWrite), Entity).Visible = False
            tr.Commit()
        End Using

        ' The tile sits 2 units inside its 14 by 14 window.
        MoveObject_Module.MoveObject(id, New Point3d(0, 0, 0), New Point3d(48, 48, 0), New Point3d(62, 62, 0), 14, 14, 0)

        Dim br As BlockReference = dwg.Open(Of BlockReference)(id)
        ' The tile is offset by 2 within its window and the boundary starts at 0, so one 14 unit
        ' tile before that puts it at 0 - 14 + 2 = -12 on each axis.
        Assert.True(New Point3d(-12, -12, 0) = br.Position)
        Assert.True(br.Visible)
    End Sub

    <Fact>
    Public Sub ArrayObjectCopiesTheTileIntoColumnsAndRows()
        Dim dwg As New Drawing()
        Dim id As ObjectId = dwg.Tile(0, 0)

        ArrayObject_Module.ArrayObject(0, id, 10, 10, 2, 3)

        ' acDBObjCollLvlsID is shared module state that ArrayObject fills with the tiles it lays
        ' out.
        Dim ids As ObjectIdCollection = ArrayObject_Module.acDBObjCollLvlsID
        Assert.Equal(6, ids.Count)
        Dim places As New List(Of String)
        For Each tileId As ObjectId In ids
            Dim p As Point3d = dwg.Open(Of BlockReference)(tileId).Position
            places.Add(Math.Round(p.X) & "," & Math.Round(p.Y))
        Next
        ' Both lists are sorted as text, because the assertion does not depend on the order the
        ' ids come in.
        places.Sort()
        Dim expected As New List(Of String)
        For c As Integer = 0 To 2
            For r As Integer = 0 To 1
                expected.Add(c * 10 & "," & r * 10)
            Next
        Next
        expected.Sort()
        Assert.Equal(expected, places)
    End Sub

    ''' <summary>Tiles at x 0..30, y 0..20 (step 10) and a boundary box from (5,5) to (25,15).</summary>
    Private Function ArrayAndBoundary(ByVal dwg As Drawing, ByRef boundPts As Point3dCollection) As ObjectIdCollection
        ' With 3 and 4 the array holds 12 tiles, and each tile spans 10 units up and right from
        ' its insertion point.
        ArrayObject_Module.ArrayObject(0, dwg.Tile(0, 0), 10, 10, 3, 4)
        boundPts = New Point3dCollection({New Point3d(5, 5, 0), New Point3d(25, 5, 0), New Point3d(25, 15, 0), New Point3d(5, 15, 0)})
        Dim bound As New Polyline()
        For i As Integer = 0 To 3
            bound.AddVertexAt(i, New Point2d(boundPts(i).X, boundPts(i).Y), 0, 0, 0)
        Next
        bound.Closed = True
        Dim boundId As ObjectId = dwg.Add(bound)
        Return FilterObject_Module.FilterObject(boundId, boundPts, "Block")
    End Function

    <Fact>
    Public Sub FilterObjectKeepsTheTilesInsideOrCrossingTheBoundary()
        Dim dwg As New Drawing()
        Dim boundPts As Point3dCollection = Nothing

        Dim kept As ObjectIdCollection = ArrayAndBoundary(dwg, boundPts)

        Dim places As New List(Of String)
        For Each id As ObjectId In kept
            Dim p As Point3d = dwg.Open(Of BlockReference)(id).Position
            places.Add(Math.Round(p.X) & "," & Math.Round(p.Y))
        Next
        places.Sort()
        ' A tile overlaps the box from 5 to 25 in X when it starts at 0, 10 or 20, and overlaps
        ' the box from 5 to 15 in Y when it starts at 0 or 10, so 3 times 2 tiles are kept.
        Assert.Equal({"0,0", "0,10", "10,0", "10,10", "20,0", "20,10"}, places.ToArray())
    End Sub

    <Fact>
    Public Sub DeleteAarryBlockErasesTheTilesNotKept()
        Dim dwg As New Drawing()
        Dim boundPts As Point3dCollection = Nothing
        Dim kept As ObjectIdCollection = ArrayAndBoundary(dwg, boundPts)

        DeleteAarryBlock_Module.DeleteAarryBlock(kept)

        Dim erased As Integer = 0
        For Each id As ObjectId In ArrayObject_Module.acDBObjCollLvlsID
            ' Each tile must be erased exactly when it was not kept, and 12 tiles minus the 6 kept
            ' leaves 6 erased.
            Assert.Equal(Not kept.Contains(id), id.IsErased)
            If id.IsErased Then erased += 1
        Next
        Assert.Equal(6, erased)
    End Sub

    <Fact>
    Public Sub XclipObjectClipsEachTileToTheBoundaryInBlockCoordinates()
        Dim dwg As New Drawing()
        Dim boundPts As Point3dCollection = Nothing
        Dim kept As ObjectIdCollection = ArrayAndBoundary(dwg, boundPts)

        XclipObject_Module.XclipObject(kept, ObjectId.Null, boundPts, "Block")

        For Each id As ObjectId In kept
            Dim br As BlockReference = dwg.Open(Of BlockReference)(id)
            Dim extDict As DBDictionary = dwg.Open(Of DBDictionary)(br.ExtensionDictionary)
            ' The clip is read from the reference's extension dictionary, under ACAD_FILTER and
            ' then SPATIAL.
            Dim filterDict As DBDictionary = dwg.Open(Of DBDictionary)(extDict.GetAt("ACAD_FILTER"))
            Dim filter As SpatialFilter = dwg.Open(Of SpatialFilter)(filterDict.GetAt("SPATIAL"))
            Dim pts As Point2dCollection = filter.Definition.GetPoints()
            Assert.Equal(4, pts.Count)
            ' The clip corners are in the block's own coordinates, which is the world corner minus
            ' the insertion point: the tile at (10,10) gets (-5,-5) and (15,5).
            Assert.True(New Point2d(5 - br.Position.X, 5 - br.Position.Y) = pts(0))
            Assert.True(New Point2d(25 - br.Position.X, 15 - br.Position.Y) = pts(2))
        Next
    End Sub

    <Fact>
    Public Sub GroupObjectGathersTheTilesInOneNewGroup()
        Dim dwg As New Drawing()
        Dim boundPts As Point3dCollection = Nothing
        Dim kept As ObjectIdCollection = ArrayAndBoundary(dwg, boundPts)

        GroupObject_Module.GroupObject(kept)

        Dim groups As DBDictionary = dwg.Open(Of DBDictionary)(dwg.Db.GroupDictionaryId)
        ' Exactly one group entry means the call created a single group for all the kept tiles.
        Assert.Equal(1, groups.Count)
        For Each entry As DBDictionaryEntry In groups
            Dim grp As Group = dwg.Open(Of Group)(entry.Value)
            ' Both id lists are sorted before the comparison, so only the membership of the group
            ' is checked, not its order.
            Assert.Equal(kept.Cast(Of ObjectId)().OrderBy(Function(i) i).ToArray(), grp.GetAllEntityIds().OrderBy(Function(i) i).ToArray())
        Next
    End Sub
End Class
