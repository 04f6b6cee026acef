Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Geometry

Module MoveObject_Module
    ''' <summary>
    ''' Moves the (hidden) source entity to the start of the tile grid and shows it again, so that
    ''' ArrayObject copies a visible tile. The grid starts one tile before the lower-left corner of
    ''' the boundary's box (boundMin, in the current rotated UCS), and the entity keeps its offset
    ''' inside its tile window PurpleMin..PurpleMax (world points).
    ''' </summary>
    Public Sub MoveObject(ByVal InsertedBlockID As ObjectId, ByVal boundMin As Point3d, _
                          ByVal PurpleMin As Point3d, ByVal PurpleMax As Point3d, _
                          ByVal width As Double, ByVal height As Double, ByVal RotationAng As Double)
        Dim acAppDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acDoc As Database = acAppDoc.Database
        Dim ucs As Matrix3d = acAppDoc.Editor.CurrentUserCoordinateSystem

        ' The tile window's lower-left corner in the rotated UCS.
        Dim winA As Point3d = PurpleMin.TransformBy(ucs.Inverse())
        Dim winB As Point3d = PurpleMax.TransformBy(ucs.Inverse())
        Dim winMin As New Point3d(Math.Min(winA.X, winB.X), Math.Min(winA.Y, winB.Y), 0)
        Dim gridStart As New Point3d(boundMin.X - width, boundMin.Y - height, 0)

        Dim moveUcs As Vector3d = gridStart - winMin
        Dim moveWorld As Vector3d = moveUcs.TransformBy(ucs)

        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
                Dim ent As Entity = acTrans.GetObject(InsertedBlockID, OpenMode.ForWrite)
                ent.TransformBy(Matrix3d.Displacement(moveWorld))
                ent.Visible = True
                acTrans.Commit()
            End Using
        End Using
    End Sub
End Module
