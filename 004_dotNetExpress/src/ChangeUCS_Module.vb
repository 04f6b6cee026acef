' Handles user coordinate system work for the active document and for drawing files read from
' disk. RotateUCS rotates the XY parts of the stored UCS axes by a given angle, keeps the UCS
' origin, and installs the result as the editor's current UCS. BoundaryObject calls it before
' converting points with that UCS's inverse. getUCSTransform opens a drawing file in a separate
' Database and returns a translation by that drawing's insertion base point.
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry

Module ChangeUCS_Module
    ''' <summary>
    ''' 改变UCS并平移相应距离
    ''' </summary>
    ''' <remarks> 
    ''' </remarks>
    Sub RotateUCS(ByVal RotationAng As Double)

        '定义一个应用程序对象，一个数据库和一个编辑器
        Dim acAppDoc As Document
        Dim acDoc As Database
        Dim acEd As Editor
        acAppDoc = Application.DocumentManager.MdiActiveDocument
        acDoc = acAppDoc.Database
        acEd = acAppDoc.Editor

        '定义原点，X ，Y ，Z向量以及旋转变量
        Dim x As Double = acDoc.Ucsxdir.X
        Dim y As Double = acDoc.Ucsxdir.Y
        Dim z As Double = acDoc.Ucsydir.X
        Dim t As Double = acDoc.Ucsydir.Y
        Dim acVec2d As Vector2d = New Vector2d(x, y)
        Dim dRotationAngle As Double = acVec2d.Angle

        Dim acNewUCSMatrix3d As Matrix3d
        Dim acNewUCSOrigin As Point3d = acDoc.Ucsorg
        ' Rotates the XY parts of the current X and Y axes by RotationAng using the 2D rotation
        ' formula, dropping their Z parts; for example, X axis (1,0) with π/6 gives about (0.866,
        ' 0.5).
        Dim acNewUCSXAxis As Vector3d = New Vector3d(x * Math.Cos(RotationAng) - y * Math.Sin(RotationAng), x * Math.Sin(RotationAng) + y * Math.Cos(RotationAng), 0)
        Dim acNewUCSYAxis As Vector3d = New Vector3d(z * Math.Cos(RotationAng) - t * Math.Sin(RotationAng), z * Math.Sin(RotationAng) + t * Math.Cos(RotationAng), 0)
        Dim acNewUCSZAxis As Vector3d = acNewUCSXAxis.CrossProduct(acNewUCSYAxis)

        ' Maps the world origin and axes onto the unchanged UCS origin and the rotated axes, so
        ' this matrix turns a point's UCS coordinates into world coordinates.
        acNewUCSMatrix3d = Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis, acNewUCSOrigin, acNewUCSXAxis, acNewUCSYAxis, acNewUCSZAxis)
        acEd.CurrentUserCoordinateSystem = acNewUCSMatrix3d

    End Sub

    '''<summary>
    '''将该dwg文件的UCS转化为matrix3d矩阵并返回
    ''' </summary>
    ''' <returns>返回得到的AECRefMatrix</returns>
    ''' <remarks> 
    ''' </remarks>
    Function getUCSTransform(ByVal filename As String) As Matrix3d
        Dim ZcDb As Database = New Database
        Try
            ZcDb.ReadDwgFile(filename, IO.FileShare.Read, True, "")

            ' The result is a pure translation by the file's Insbase; none of the file's UCS
            ' settings are read.
            Dim acUCSInverseVector3d As Vector3d = New Vector3d(ZcDb.Insbase.X, ZcDb.Insbase.Y, ZcDb.Insbase.Z)

            Return Matrix3d.Displacement(acUCSInverseVector3d)
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
            ' Only ZaldeLix runtime exceptions fall back to identity. Other exceptions propagate to
            ' the caller.
            Return Matrix3d.Identity
        Finally
            ZcDb.Dispose()
        End Try
    End Function
End Module
