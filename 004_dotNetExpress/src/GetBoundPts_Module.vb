' Turns a polyline boundary into an ordered Point3dCollection tracing its outline. GetBoundPts
' walks the vertices once. A non-arc segment contributes only its starting vertex, while an arc
' segment is sampled at parameter steps between its start and end vertices. A point equal to the
' last one collected is skipped, so shared segment ends are not repeated.
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Geometry

Module GetBoundPts_Module
    ''' <summary>
    '''     获取由连续直线和弧组成的多线段P的边界点集
    ''' </summary>
    ''' <param name="HatchBoundEnt">多线段的实体</param>
    ''' <remarks>
    ''' </remarks>
    Public Function GetBoundPts(ByVal HatchBoundEnt As Polyline)
        Dim HatchBoundPts As Point3dCollection
        Dim bulgeStep As Double
        HatchBoundPts = New Point3dCollection

        '遍历边界每一点，然后分则两种情况获取每段弧或者直线的边界点
        '两种情况分别为：直线 和 弧
        For ix As Integer = 0 To HatchBoundEnt.NumberOfVertices - 1 Step 1
            Dim approxBulgeAt As Double

            '折线类型
            Dim type As SegmentType = HatchBoundEnt.GetSegmentType(ix)

            '获取点
            Dim ptAt As Point3d = HatchBoundEnt.GetPoint3dAt(ix)

            '如果为弧
            If type = SegmentType.Arc Then
                Dim arc As CircularArc2d = HatchBoundEnt.GetArcSegment2dAt(ix)
                Dim arcLen As Double = (arc.EndAngle - arc.StartAngle) * arc.Radius

                Dim startPt As Point3d
                Dim endPt As Point3d
                Dim endParam As Double
                '校准弧段精度
                Dim approxStartBulgeAt As Double
                '获取弧段终点的参数，并确定校准后的终点的参数
                Try
                    ' If reading the next vertex or its parameter fails, the polyline's EndParam
                    ' is used as the arc's end.
                    endPt = HatchBoundEnt.GetPoint3dAt(ix + 1)
                    endParam = HatchBoundEnt.GetParameterAtPoint(endPt)
                Catch ex As Exception
                    endParam = HatchBoundEnt.EndParam
                End Try
                startPt = ptAt
                approxStartBulgeAt = HatchBoundEnt.GetParameterAtPoint(startPt)
                approxBulgeAt = approxStartBulgeAt
                ' The step is in parameter units: a twentieth of the arc's span, unless arcLen
                ' selects a fixed step below, and arcs of length 100 or more keep the twentieth.
                ' Example: start parameter 2, end parameter 3 and arcLen 30 give step 0.15 and
                ' samples at 2, 2.15 … 2.9, so the end point itself is not sampled here.
                bulgeStep = (endParam - approxStartBulgeAt) / 20
                '如果弧长在50～100之间，参数步长为0.1
                If arcLen > 50 And arcLen < 100 Then
                    bulgeStep = 0.1
                    '如果弧长在20～50之间，参数步长为0.15
                ElseIf arcLen > 20 And arcLen <= 50 Then
                    bulgeStep = 0.15
                    '如果弧长不大于20，参数步长为0.2
                ElseIf arcLen <= 20 Then
                    bulgeStep = 0.2
                End If
                '遍历弧段，将弧线上的点装入HatchBound里
                While (approxBulgeAt <= endParam)
                    Dim pt As Point3d = HatchBoundEnt.GetPointAtParameter(approxBulgeAt)
                    approxBulgeAt += bulgeStep
                    '如果点集的数量不为0，且最后一个点与待装入点相同，则舍弃掉
                    If HatchBoundPts.Count <> 0 AndAlso pt = HatchBoundPts(HatchBoundPts.Count - 1) Then
                        Continue While
                    Else
                        HatchBoundPts.Add(pt)
                    End If
                End While
            Else
                '如果点集的数量不为0，且最后一个点与待装入点相同，则舍弃掉
                If HatchBoundPts.Count <> 0 AndAlso ptAt = HatchBoundPts(HatchBoundPts.Count - 1) Then
                    Continue For
                Else
                    '否则，加到点集中
                    HatchBoundPts.Add(ptAt)
                End If
            End If
        Next
        Return HatchBoundPts
    End Function
End Module
