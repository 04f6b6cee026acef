Imports System.IO
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Geometry
Imports Xunit

' The host's documents, prompts and console are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh drawing made active in the host stand-in, with helpers to add entities and to type the
''' answers to the prompts.
''' </summary>
Friend Class Drawing
    ''' <summary>
    ''' The constructor adds and activates this document, and every helper below reaches its
    ''' database through it.
    ''' </summary>
    Public ReadOnly Doc As Document
    ''' <summary>
    ''' Gathers everything written to the console once this drawing exists, so a test can search the
    ''' prompts and messages the commands print.
    ''' </summary>
    Public ReadOnly Output As New StringWriter()

    Public Sub New(ParamArray answers As String())
        Doc = Application.DocumentManager.Add()
        ' Answers are joined by line feeds, with one more at the end when there are any, so each
        ' answer is read as one line: Drawing("30,20") supplies "30,20" and then end of input.
        Console.SetIn(New StringReader(String.Join(vbLf, answers) & If(answers.Length > 0, vbLf, "")))
        ' A later Drawing replaces the reader and writer again, so only the newest drawing's
        ' Output keeps growing.
        Console.SetOut(Output)
    End Sub

    Public ReadOnly Property Db As Database
        Get
            Return Doc.Database
        End Get
    End Property

    ''' <summary>
    ''' Appends to the current space in its own committed transaction, so the entity is in the
    ''' database when its id comes back.
    ''' </summary>
    Public Function Add(ByVal ent As Entity) As ObjectId
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(Db.CurrentSpaceId, OpenMode.ForWrite)
            Dim id As ObjectId = ms.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            tr.Commit()
            Return id
        End Using
    End Function

    Public Function Line(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As ObjectId
        Return Add(New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0)))
    End Function

    ''' <summary>A block "TILE" holding a 10 by 10 square, referenced at (x, y).</summary>
    Public Function Tile(ByVal x As Double, ByVal y As Double) As ObjectId
        Dim btrId As ObjectId
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(Db.BlockTableId, OpenMode.ForWrite)
            ' The definition is made only on the first call for a database, and later tiles reuse
            ' it.
            If bt.Has("TILE") Then
                btrId = bt("TILE")
            Else
                Dim btr As New BlockTableRecord()
                btr.Name = "TILE"
                btrId = bt.Add(btr)
                Dim sq As New Polyline()
                sq.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
                sq.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
                sq.AddVertexAt(2, New Point2d(10, 10), 0, 0, 0)
                sq.AddVertexAt(3, New Point2d(0, 10), 0, 0, 0)
                sq.Closed = True
                btr.AppendEntity(sq)
            End If
            tr.Commit()
        End Using
        ' The reference goes in through Add, in a second transaction, after the definition is
        ' committed.
        Return Add(New BlockReference(New Point3d(x, y, 0), btrId))
    End Function

    Public Function Open(Of T As DBObject)(ByVal id As ObjectId) As T
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            ' Opens for read with erased objects allowed, so a test can still read an entity that
            ' a command erased.
            Return CType(tr.GetObject(id, OpenMode.ForRead, True), T)
        End Using
    End Function

    Public Function ModelSpaceCount() As Integer
        Dim n As Integer = 0
        For Each id As ObjectId In Open(Of BlockTableRecord)(Db.CurrentSpaceId)
            n += 1
        Next
        Return n
    End Function
End Class
