Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry

''' <summary>
''' Erases every entity whose ID is in acDBObjCollLvlsID but not in the passed collection of IDs to
''' keep, all inside one transaction on the locked active document. Each candidate is checked
''' against the keep list by a linear scan, so the work grows with the size of both collections.
''' </summary>
Module DeleteAarryBlock_Module
    ''' <summary>
    ''' 矩形阵列删除多余的块
    ''' <param name ="inEntID">传入不需要删除的实体</param>
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub DeleteAarryBlock(ByVal inEntID As ObjectIdCollection)

        '定义一个应用程序对象和一个数据库
        Dim acAppDoc As Document
        Dim acDoc As Database
        acAppDoc = Application.DocumentManager.MdiActiveDocument
        acDoc = acAppDoc.Database

        Dim k As Integer
        Dim bExist As Boolean
        Dim testEnt As Object
        Dim BeDeleteEnt As ObjectId
        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()

                '遍历集合删除多余的块实体
                For Each testEnt In acDBObjCollLvlsID
                    BeDeleteEnt = testEnt
                    ' bExist is reset for each candidate, so a match found for one ID never
                    ' carries over to the next.
                    bExist = False
                    ' If the keep collection is empty, this loop runs zero times, so every ID is
                    ' erased.
                    For k = 0 To inEntID.Count - 1
                        If BeDeleteEnt = inEntID.Item(k) Then
                            bExist = True
                            Exit For
                        End If
                    Next

                    If (bExist = False) Then
                        ' Opening with openErased True lets an ID that is already erased still be
                        ' opened.
                        Dim acPromptEnt As Entity = acTrans.GetObject(BeDeleteEnt, OpenMode.ForWrite, False, True)
                        acPromptEnt.Erase(True)
                    End If
                Next testEnt

                ' The erasures take effect only when the transaction is committed here; leaving
                ' the Using block without committing discards them.
                acTrans.Commit()
            End Using
        End Using
    End Sub
End Module
