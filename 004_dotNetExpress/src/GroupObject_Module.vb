Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices

''' <summary>
''' Adds the given entities as one new anonymous group of the active drawing, inside its own
''' document lock and transaction.
''' </summary>
Module GroupObject_Module
    ''' <summary>
    ''' Gathers the tiles into one new anonymous group of the drawing.
    ''' </summary>
    Public Sub GroupObject(ByVal ids As ObjectIdCollection)
        Dim acAppDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acDoc As Database = acAppDoc.Database

        Using acAppDoc.LockDocument()
            Using acTrans As Transaction = acDoc.TransactionManager.StartTransaction()
                ' The group dictionary is opened for write because the new group is stored in it.
                Dim groupDict As DBDictionary = acTrans.GetObject(acDoc.GroupDictionaryId, OpenMode.ForWrite)
                ' The second argument True makes the group selectable; its description is the
                ' host's localized text or the default.
                Dim grp As New Group(Utils.FromZRX.LoadRes(AppRes.IDS_SPH_SPH, "Super Hatch"), True)
                grp.SetAnonymous()
                ' With SetAnonymous, the key "*" has the database generate a unique group name, so
                ' repeated runs never collide on one key.
                groupDict.SetAt("*", grp)
                acTrans.AddNewlyCreatedDBObject(grp, True)
                ' Members are appended only after the group has been stored in the dictionary and
                ' added to the transaction.
                grp.Append(ids)
                acTrans.Commit()
            End Using
        End Using
    End Sub
End Module
