' Builds a rectangular array of copies of one entity in the active document's current space, all
' within one transaction. ArrayObject first places nColumns - 1 clones along RotationAng, spaced
' by ColumnOffset. It then gives each member of that first line, the original included, nRows - 1
' clones along RotationAng plus 90 degrees, spaced by RowOffset. CalPtMove shifts each clone by a
' vector built from PolarPoints, appends it, and adds its ObjectId to the module-level
' acDBObjCollLvlsID. That collection therefore lists the original and all clones of the latest
' call, in creation order.
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry

Module ArrayObject_Module
    '阵列ID集合
    Public acDBObjCollLvlsID As ObjectIdCollection
    ''' <summary>
    ''' 矩形阵列排序顺序为行优先排列，列后排列，即行序号不断增加，当行序号达到最大时，就增加列
    ''' <param name ="RotationAng">阵列角度</param>>
    ''' <param name ="InsertedBlockID">插入块的ID</param>>
    ''' <param name ="ColumnOffset">列偏移量</param>>
    ''' <param name ="RowOffset">行偏移量</param>>
    ''' <param name ="nRows">行号</param>>
    ''' <param name ="nColumns">列号</param>>
    ''' <remarks>
    ''' </remarks>
    ''' </summary>
    Public Sub ArrayObject(ByVal RotationAng As Double, ByVal InsertedBlockID As ObjectId, _
                           ByVal ColumnOffset As Double, ByVal RowOffset As Double, ByVal nRows As Integer, ByVal nColumns As Integer)

        '定义一个应用程序对象，一个数据库和一个编辑器
        Dim acAppDoc As Document
        Dim acDoc As Database
        Dim acEd As Editor
        acAppDoc = Application.DocumentManager.MdiActiveDocument
        acDoc = acAppDoc.Database
        acEd = acAppDoc.Editor

        ' The collection is reset here, before any clone is made, because CalPtMove adds to it.
        acDBObjCollLvlsID = New ObjectIdCollection

        '定义阵列的参数
        Dim dArrayAng As Double '阵列旋转角度
        Dim dRowAngOffset As Double     '行方向相对第一列方向的转角
        Dim acPt2dArrayBase As Point2d     '阵列操作的基点
        Dim acPt3dArrayBase As Point3d     '外包框的最小点

        '定义阵列所需要的obj
        Dim InsertedBlock As Entity
        Dim acDBObjColl0, acDBObjCollLvls As DBObjectCollection
        Dim Ext As Extents3d
        Dim ZcBlkTblRec As BlockTableRecord
        Dim acEntClone As Entity
        Dim i As Integer
        Dim ZcObject As DBObject
        Dim acEntClone1 As Entity
        Dim acEntClone2 As Entity
        Dim j As Integer

        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()

                ZcBlkTblRec = acTrans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                InsertedBlock = acTrans.GetObject(InsertedBlockID, OpenMode.ForWrite)
                Ext = InsertedBlock.Bounds.GetValueOrDefault()
                acPt3dArrayBase = New Point3d(Ext.MinPoint.X, Ext.MinPoint.Y, Ext.MinPoint.Z)
                ' This is the top-left corner of the extents. CalPtMove only measures a vector
                ' from it, so each move depends on angle and distance alone.
                acPt2dArrayBase = New Point2d(Ext.MinPoint.X, Ext.MaxPoint.Y)
                dArrayAng = RotationAng

                '将第一列矩形阵列
                acDBObjColl0 = New DBObjectCollection '阵列元素集合
                ' The original is put in this set so that it also receives row copies below.
                acDBObjColl0.Add(InsertedBlock)
                acDBObjCollLvlsID.Add(InsertedBlockID)

                '将第一列阵列元素加入集合
                For i = 1 To nColumns - 1

                    ' This loop is skipped when nColumns is 1 or less. Example: RotationAng 0,
                    ' ColumnOffset 10 and nColumns 3 give clones shifted by (10,0) and (20,0).
                    acEntClone = CType(InsertedBlock.Clone, Entity)
                    acDBObjColl0.Add(acEntClone)
                    CalPtMove(acPt2dArrayBase, dArrayAng, ColumnOffset, i, acEntClone, ZcBlkTblRec, acTrans)
                Next i

                '将第一列阵列元素的旋转角度加上旋转角
                dRowAngOffset = Math.PI / 2
                ' Rows run perpendicular to the first line: along +Y for RotationAng 0, and along
                ' -X for RotationAng π/2.
                dArrayAng = dArrayAng + dRowAngOffset

                '未阵列的集合
                acDBObjCollLvls = New DBObjectCollection

                For Each ZcObject In acDBObjColl0

                    acDBObjCollLvls.Add(ZcObject)

                Next

                '将其它列阵列了的元素集合与未阵列的集合做合
                For Each acEntClone1 In acDBObjColl0

                    '将每一行的元素加入集合
                    For j = 1 To nRows - 1
                        ' Row copies are cloned from first-line entities that are already placed.
                        ' With RowOffset 5 the item at (20,0) gets a copy at (20,5), and nRows 2
                        ' with nColumns 3 yields 6 entities.
                        acEntClone2 = CType(acEntClone1.Clone, Entity)
                        acDBObjCollLvls.Add(acEntClone2)
                        CalPtMove(acPt2dArrayBase, dArrayAng, RowOffset, j, acEntClone2, ZcBlkTblRec, acTrans)
                    Next j


                Next acEntClone1

                acTrans.Commit()

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Moves one clone by RowOffset * nRowsCount along dArrayAng; for example, angle 0, offset 10
    ''' and count 2 give (20,0,0). It then appends the clone to ZcBlkTblRec and registers it with
    ''' ZcTrans, so the caller's Commit keeps it.
    ''' </summary>
    Private Sub CalPtMove(ByVal acPt2dArrayBase As Point2d, ByVal dArrayAng As Double, ByVal RowOffset As Double, _
                          ByVal nRowsCount As Double, ByVal acEntClone As Entity, ByVal ZcBlkTblRec As BlockTableRecord, ByVal ZcTrans As Transaction)

        Dim acEntCloneMatrix As Matrix3d
        Dim acDwgArrayPtMove, acNewPt2d As Point2d
        Dim acVecDwg As Vector2d
        Dim acVecDwgAsVector3d As Vector3d

        acDwgArrayPtMove = PolarPoints(acPt2dArrayBase, dArrayAng, RowOffset * nRowsCount)
        acNewPt2d = acDwgArrayPtMove

        '获取向量
        acVecDwg = acPt2dArrayBase.GetVectorTo(acNewPt2d)

        '转化为三维向量
        acVecDwgAsVector3d = New Vector3d(acVecDwg.X, acVecDwg.Y, 0)

        '变换函数
        acEntCloneMatrix = Matrix3d.Displacement(acVecDwgAsVector3d)

        '转变实体
        acEntClone.TransformBy(acEntCloneMatrix)

        '加入集合
        acDBObjCollLvlsID.Add(ZcBlkTblRec.AppendEntity(acEntClone))
        ZcTrans.AddNewlyCreatedDBObject(acEntClone, True)
        nRowsCount = nRowsCount + 1

    End Sub

    ''' <summary>
    ''' Returns the point dDist away from pPt in direction dAng, measured in radians
    ''' counterclockwise from +X; for example, (0,0), π/2 and 5 give about (0,5).
    ''' </summary>
    Function PolarPoints(ByVal pPt As Point2d, ByVal dAng As Double, ByVal dDist As Double)

        Return New Point2d(pPt.X + dDist * Math.Cos(dAng), pPt.Y + dDist * Math.Sin(dAng))

    End Function
End Module
