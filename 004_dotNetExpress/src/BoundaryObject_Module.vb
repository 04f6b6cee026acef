' Turns a boundary picked by the user into a polyline in the current space and records a bounding
' rectangle for it in HatchBoundExts. BoundaryObject prompts for an internal point until a
' boundary is traced or the prompt is cancelled, and keeps only the last traced object. If that
' object is not a Polyline, getBoundPolyline explodes it, converts each curve piece with
' convertToPolyline, and chains the pieces end to end with joinPlines. Finally, the corners of the
' boundary's extents are re-expressed in the UCS that RotateUCS sets, and their bounds are stored.
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Runtime
Imports EvnoTec.ZaldeLix.Geometry

Module BoundaryObject_Module
    ''' <summary>
    ''' Holds the axis-aligned extents of the four transformed boundary-box corners. Only
    ''' BoundaryObject writes it, and it is left unchanged when no boundary is created.
    ''' </summary>
    Public HatchBoundExts As Extents3d

    ''' <summary>
    ''' Join boundary polyline segment from end index to start index into boundary
    ''' polyline
    ''' </summary>
    ''' <param name="pline">Boundary polyline to converted</param>
    ''' <param name="cpl">Boundary polyline to be joined</param>
    ''' <param name="startIdx">Join start index</param>
    ''' <param name="endIdx">Join end index</param>
    ''' <param name="bAppToStart">Is Join from start</param>
    Private Sub joinPlines(ByRef pline As Polyline, ByVal cpl As Polyline, _
                ByVal startIdx As Integer, ByVal endIdx As Integer, _
                ByVal bAppToStart As Boolean)
        ' Copies cpl vertices from startIdx toward endIdx, excluding endIdx, so the caller can
        ' skip the vertex shared with pl. Example: for a 4-vertex cpl, startIdx 1 with endIdx 4
        ' copies indices 1, 2 and 3, while startIdx 2 with endIdx -1 copies 2, 1 and 0. When
        ' prepending, each vertex goes to index 0, so the copied run ends up reversed at the
        ' front.
        Dim [step] As Integer = 1
        If startIdx > endIdx Then
            [step] = -1
        End If
        While (startIdx <> endIdx)
            Dim pt As Point2d = cpl.GetPoint2dAt(startIdx)
            Dim bul As Double = cpl.GetBulgeAt(startIdx)
            If bAppToStart Then
                pline.AddVertexAt(0, pt, bul, 0, 0)
            Else
                pline.AddVertexAt(pline.NumberOfVertices, pt, bul, 0, 0)
            End If
            startIdx += [step]
        End While
    End Sub

    ''' <summary>
    ''' Returns the change of direction at pt2 between pt1→pt2 and pt2→pt3, folded into the range 0
    ''' to π/2. Going straight gives 0 and a right-angle turn gives π/2, while a 170° turn gives
    ''' 10°, so near-reversals also count as small.
    ''' </summary>
    Private Function getAngel(ByVal pt1 As Point2d, ByVal pt2 As Point2d, ByVal pt3 As Point2d) As Double
        Dim v21 As Vector2d = New Vector2d(pt2.X - pt1.X, pt2.Y - pt1.Y)
        Dim v23 As Vector2d = New Vector2d(pt3.X - pt2.X, pt3.Y - pt2.Y)
        Dim dAng As Double = Math.Abs(v21.GetAngleTo(v23))
        If dAng > Math.PI / 2 Then
            dAng = Math.PI - dAng
        End If
        Return dAng
    End Function

    ''' <summary>
    ''' Segment curve to Polyline
    ''' </summary>
    ''' <param name="crv">Curve to be converted</param>
    ''' <returns>Converted polyline</returns>
    Private Function convertToPolyline(ByVal crv As Curve) As Polyline
        Dim pl As Polyline = New Polyline()
        Dim ext As Plane = New Plane()
        If TypeOf crv Is Line Then
            Dim pline As Line = crv
            pl.AddVertexAt(0, pline.EndPoint.Convert2d(ext), 0, 0, 0)
            pl.AddVertexAt(0, pline.StartPoint.Convert2d(ext), 0, 0, 0)
        Else
            Try
                ' After the first three vertices, a vertex is kept only when the direction change
                ' at the last kept vertex exceeds π/60, which is 3°. Almost straight runs are
                ' thinned this way, but the final vertex is always kept.
                Dim spl As Polyline = crv.Spline.ToPolyline()
                Dim i As Integer
                For i = 0 To spl.NumberOfVertices - 1 Step 1
                    Dim pt3 As Point2d = spl.GetPoint2dAt(i)
                    If pl.NumberOfVertices > 2 AndAlso i < spl.NumberOfVertices - 1 Then
                        Dim pt2 As Point2d = pl.GetPoint2dAt(pl.NumberOfVertices - 1)
                        Dim pt1 As Point2d = pl.GetPoint2dAt(pl.NumberOfVertices - 2)
                        Dim tmpAng As Double = getAngel(pt1, pt2, pt3)
                        If tmpAng > Math.PI / 60 Then
                            pl.AddVertexAt(pl.NumberOfVertices, pt3, spl.GetBulgeAt(i), 0, 0)
                        End If
                    Else
                        pl.AddVertexAt(pl.NumberOfVertices, pt3, spl.GetBulgeAt(i), 0, 0)
                    End If
                Next
            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                ' This fallback runs when the spline conversion throws; it samples the curve in 50
                ' equal parameter steps. If that step covers less than 1 unit of length, it
                ' switches to the parameter step for length 1, capped at a third of the range.
                ' Example: a range of 0 to 10 gives dT 0.2 and points at 0, 0.2 … 9.8 plus the end
                ' point, all joined by straight segments.
                Dim dT As Double = (crv.EndParam - crv.StartParam) / 50
                If (crv.GetDistanceAtParameter(crv.StartParam + dT) < 1) Then
                    dT = crv.GetParameterAtDistance(1) - crv.StartParam
                    If (dT > (crv.EndParam - crv.StartParam) / 3) Then
                        dT = (crv.EndParam - crv.StartParam) / 3
                    End If
                End If
                Dim d As Double = crv.StartParam
                While d < crv.EndParam
                    pl.AddVertexAt(pl.NumberOfVertices, crv.GetPointAtParameter(d).Convert2d(ext), 0, 0, 0)
                    d += dT
                End While
                pl.AddVertexAt(pl.NumberOfVertices, crv.GetPointAtParameter(crv.EndParam).Convert2d(ext), 0, 0, 0)
            End Try
        End If
        Return pl
    End Function

    ''' <summary>
    ''' Boundary object convert to polyline
    ''' </summary>
    ''' <param name="ent">Boundary object to be converted</param>
    ''' <returns>Converted Polyline</returns>
    Private Function getBoundPolyline(ByVal ent As Entity) As Polyline
        '获取边界
        Dim entitySet As DBObjectCollection = New DBObjectCollection()
        '将Entity炸开
        ent.Explode(entitySet)
        '遍历每个DBObject，分别将其放入plineList中
        Dim plineList As List(Of Polyline) = New List(Of Polyline)()
        ' Non-curve pieces are exploded again recursively and contribute the polyline that the
        ' recursion returns.
        For Each obj As DBObject In entitySet
            If Not TypeOf obj Is Curve Then
                plineList.Add(getBoundPolyline(obj))
                Continue For
            End If
            '将边界转换为Polyline
            Dim crv As Curve = TryCast(obj, Curve)
            If TypeOf crv Is Polyline Then
                plineList.Add(TryCast(crv, Polyline))
            Else
                plineList.Add(convertToPolyline(crv))
            End If
        Next
        If plineList.Count = 0 Then
            Return New Polyline(0)
        End If
        Dim pl As Polyline = plineList(0)
        plineList.RemoveAt(0)
        Dim i As Integer = 0
        ' Chains pieces onto pl. Each match on a shared start or end point copies the piece minus
        ' the duplicated vertex and restarts the scan at 0. The loop ends when the list is empty
        ' or a full pass finds no touching piece, so unconnected pieces are left out.
        While plineList.Count > 0 AndAlso i < plineList.Count
            Dim cpl As Polyline = plineList(i)
            If cpl.StartPoint = pl.StartPoint Then
                joinPlines(pl, cpl, 1, cpl.NumberOfVertices, True)
                plineList.Remove(cpl)
                i = 0
            Else
                If cpl.EndPoint = pl.StartPoint Then
                    ' The piece's end meets pl's start, so cpl is walked backwards from its
                    ' second-to-last vertex and its last vertex is not repeated.
                    joinPlines(pl, cpl, cpl.NumberOfVertices - 2, -1, True)
                    plineList.Remove(cpl)
                    i = 0
                Else
                    If cpl.StartPoint = pl.EndPoint Then
                        joinPlines(pl, cpl, 1, cpl.NumberOfVertices, False)
                        plineList.Remove(cpl)
                        i = 0
                    Else
                        If cpl.EndPoint = pl.EndPoint Then
                            joinPlines(pl, cpl, cpl.NumberOfVertices - 2, -1, False)
                            plineList.Remove(cpl)
                            i = 0
                        Else
                            i += 1
                        End If
                    End If
                End If
            End If
        End While
        '连接闭合
        If pl.StartPoint <> pl.EndPoint Then
            ' Repeats the first vertex so that the chain ends where it started; the Closed flag is
            ' not set.
            pl.AddVertexAt(pl.NumberOfVertices, pl.GetPoint2dAt(0), 0, 0, 0)
        End If
        Return pl
    End Function

    ''' <summary>
    ''' Get Boundary Object
    ''' </summary>
    ''' <returns>Boundary Object to be output</returns>
    Function BoundaryObject(ByVal RotationAng As Double)

        '定义一个应用程序对象，一个数据库和一个编辑器
        Dim acAppDoc As Document
        Dim acDoc As Database
        Dim acEd As Editor
        Dim pxrValue As ObjectId
        acAppDoc = Application.DocumentManager.MdiActiveDocument
        acDoc = acAppDoc.Database
        acEd = acAppDoc.Editor

        Dim entitySet As DBObjectCollection
        entitySet = Nothing
        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()

                '内部点拾取
                Do
                    ' Prompts repeatedly until a boundary is found. Cancel leaves entitySet as
                    ' Nothing on the first try, or as an empty collection after a failed trace,
                    ' and in both cases no entity is created.
                    Dim ptr As PromptPointResult = acEd.GetPoint(vbCrLf + Utils.FromZRX.LoadRes(309, _
                                "Select internal point: "))
                    If ptr.Status = PromptStatus.Cancel Then
                        Exit Do
                    End If
                    '获取边界
                    entitySet = acEd.TraceBoundary(ptr.Value, False)
                    If entitySet.Count = 0 Then
                        acEd.WriteMessage(Utils.FromZRX.LoadRes(362, _
                                "Valid hatch boundary not found." + vbCrLf))
                    End If
                Loop While entitySet.Count <= 0
            End Using
        End Using

        ' Nothing is written in the first transaction, so it ends without Commit; this second
        ' transaction holds all the changes.
        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()

                '以边界创建边界多段线
                If Not entitySet Is Nothing Then
                    '获取BlockTableRecord
                    Dim curSpace As BlockTableRecord = acTrans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                    For ix As Integer = 0 To entitySet.Count - 1 Step 1
                        Dim ent As Entity
                        ent = (TryCast(entitySet(ix), Entity))

                        ' Only the last traced object becomes the boundary; each earlier one is
                        ' disposed without being added.
                        If ix = (entitySet.Count - 1) Then

                            If Not TypeOf ent Is Polyline Then
                                Dim origEnt As Entity = ent
                                ent = getBoundPolyline(ent)
                                origEnt.Dispose()
                            End If
                            ' The ObjectId of the appended boundary is the function's result; when
                            ' nothing is appended, the default ObjectId is returned.
                            pxrValue = curSpace.AppendEntity(ent)
                            acTrans.AddNewlyCreatedDBObject(ent, True)
                            If Not ent Is Nothing Then
                                Dim tempExtents As Extents3d = ent.Bounds.GetValueOrDefault()

                                '通过边界点集的最值圈定外包矩形
                                Dim pt1 As Point3d = New Point3d(tempExtents.MaxPoint.X, tempExtents.MaxPoint.Y, 0)
                                ' These are the corners of the boundary's extents at Z 0: pt1 is
                                ' the max, pt2 the min, pt3 is (maxX, minY) and pt4 is (minX,
                                ' maxY).
                                Dim pt2 As Point3d = New Point3d(tempExtents.MinPoint.X, tempExtents.MinPoint.Y, 0)
                                Dim pt3 As Point3d = New Point3d(pt1.X, pt2.Y, 0)
                                Dim pt4 As Point3d = New Point3d(pt2.X, pt1.Y, 0)

                                '定义一个Pline，创建外包矩形框
                                Dim ExtPl As Polyline
                                ' ExtPl is built only to measure the transformed corners and is
                                ' never added to the drawing. RotateUCS leaves the editor's UCS
                                ' rotated, and the transforms below use that new matrix.
                                ExtPl = New Polyline
                                '对UCS进行旋转，判断是否旋转的UCS
                                ChangeUCS_Module.RotateUCS(RotationAng)
                                '转到世界坐标系下
                                pt1 = pt1.TransformBy(acAppDoc.Editor.CurrentUserCoordinateSystem.Inverse)
                                pt3 = pt3.TransformBy(acAppDoc.Editor.CurrentUserCoordinateSystem.Inverse)
                                pt2 = pt2.TransformBy(acAppDoc.Editor.CurrentUserCoordinateSystem.Inverse)
                                pt4 = pt4.TransformBy(acAppDoc.Editor.CurrentUserCoordinateSystem.Inverse)

                                ExtPl.AddVertexAt(0, New Point2d(pt2.X, pt2.Y), 0I, 0, 0)
                                ExtPl.AddVertexAt(1, New Point2d(pt3.X, pt3.Y), 0I, 0, 0)
                                ExtPl.AddVertexAt(2, New Point2d(pt1.X, pt1.Y), 0I, 0, 0)
                                ExtPl.AddVertexAt(3, New Point2d(pt4.X, pt4.Y), 0I, 0, 0)
                                ExtPl.Closed = True
                                HatchBoundExts = ExtPl.Bounds.GetValueOrDefault()
                            End If
                        Else
                            entitySet(ix).Dispose()
                        End If
                    Next

                    acTrans.Commit()
                End If

                ' The value is returned inside the Using blocks, so the transaction and the
                ' document lock are disposed on the way out.
                Return pxrValue
            End Using
        End Using

    End Function
End Module
