Imports System.Collections.ObjectModel
Imports System.IO
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.Geometry
Imports dotNetExpress.dotNetExpress
Imports Application = EvnoTec.ZaldeLix.ApplicationServices.Application

Partial Public Class MainDlg
    ''' <summary>
    ''' Fills the three name lists from the current drawing: block definitions, xrefs (with the
    ''' file found for each and its preview) and the images of the image dictionary.
    ''' </summary>
    Private Sub ReadExistEnt(ByVal blocks As ObservableCollection(Of BlockObjectDatas), _
                             ByVal xrefs As ObservableCollection(Of XrefObjectDatas), _
                             ByVal images As ObservableCollection(Of ImageObjectDatas))
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        ' The lock and the transaction span both the block table walk and the image dictionary
        ' walk, so all three lists come from one read of the drawing.
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDb.TransactionManager.StartTransaction
                Dim blockTable As BlockTable = trans.GetObject(ZcCurDb.BlockTableId, OpenMode.ForRead)
                For Each id As ObjectId In blockTable
                    Dim btr As BlockTableRecord = trans.GetObject(id, OpenMode.ForRead)
                    ' Layouts (the model and paper spaces), anonymous blocks and xref-dependent
                    ' blocks are skipped, so only named definitions of this drawing itself are
                    ' listed.
                    If btr.IsLayout OrElse btr.IsAnonymous OrElse btr.IsDependent Then
                        Continue For
                    End If
                    ' Xref definitions are block table records too; this flag sends them to the
                    ' xref list instead of the block list.
                    If btr.IsFromExternalReference Then
                        Dim xrefObj As New XrefObjectDatas()
                        xrefObj.XrefName = btr.Name
                        ' The stored path is set first so the row still has a file name when
                        ' FindFile throws.
                        xrefObj.FullName = btr.PathName
                        ' Only host runtime exceptions are caught; a failed search skips the
                        ' preview as well, leaving the stored path and no picture.
                        Try
                            xrefObj.FullName = HostApplicationServices.Current.FindFile(btr.PathName, ZcCurDb, FindFileHint.XRefDrawing)
                            xrefObj.BitMap = getXrefPreview(xrefObj.FullName)
                        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                        End Try
                        ' The row is added whether or not its file was found, so unresolved xrefs
                        ' still appear in the list.
                        xrefs.Add(xrefObj)
                    Else
                        Dim blockObj As New BlockObjectDatas()
                        blockObj.BlockName = btr.Name
                        ' A block row carries only its name.
                        blocks.Add(blockObj)
                    End If
                Next
                ' A drawing without an image dictionary gives a null id, and then the image list
                ' stays empty.
                Dim imageDictId As ObjectId = RasterImageDef.GetImageDictionary(ZcCurDb)
                If Not imageDictId.IsNull Then
                    Dim imageDict As DBDictionary = trans.GetObject(imageDictId, OpenMode.ForRead)
                    For Each entry As DBDictionaryEntry In imageDict
                        ' Dictionary entries that are not image definitions are skipped.
                        Dim imageDef As RasterImageDef = TryCast(trans.GetObject(entry.Value, OpenMode.ForRead), RasterImageDef)
                        If imageDef Is Nothing Then
                            Continue For
                        End If
                        Dim imageObj As New ImageObjectDatas()
                        ' The dictionary key, not the file name, is the name shown for the image.
                        imageObj.ImageName = entry.Key
                        imageObj.FullName = imageDef.SourceFileName
                        Try
                            imageObj.FullName = HostApplicationServices.Current.FindFile(imageDef.SourceFileName, ZcCurDb, FindFileHint.EmbeddedImageFile)
                            ' UriKind.RelativeOrAbsolute lets a relative path from FindFile be
                            ' accepted as well as a full one.
                            imageObj.BitMap = New System.Windows.Media.Imaging.BitmapImage(New Uri(imageObj.FullName, UriKind.RelativeOrAbsolute))
                        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                        End Try
                        images.Add(imageObj)
                    Next
                End If
                ' Nothing was opened for write, so committing only ends the transaction.
                trans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A picture of the curves of the block (the model space of an xref drawing), drawn black on
    ''' white and fitted into 200 by 150 pixels.
    ''' </summary>
    Private Function getXrefBitMap(ByVal btr As BlockTableRecord) As System.Windows.Media.Imaging.BitmapImage
        ' A margin of 5 pixels on each side leaves 190 by 140 pixels for the drawing.
        Const W As Integer = 200
        Const H As Integer = 150
        ' Each curve becomes one stroke of 33 points sampled along its parameter range.
        Dim strokes As New List(Of List(Of Point3d))
        Dim ext As Extents3d = Nothing
        Dim hasExt As Boolean = False
        ' The transaction belongs to the database of btr itself, so a record of any loaded
        ' database can be drawn.
        Using trans As Transaction = btr.Database.TransactionManager.StartTransaction
            For Each id As ObjectId In btr
                Dim crv As Curve = TryCast(trans.GetObject(id, OpenMode.ForRead), Curve)
                ' Entities that are not curves, and curves without bounds, are left out of both
                ' the picture and the extents.
                If crv Is Nothing OrElse Not crv.Bounds.HasValue Then
                    Continue For
                End If
                Dim stroke As New List(Of Point3d)
                ' Evenly spaced parameters: i = 0 gives StartParam and i = 32 gives EndParam; a
                ' circle running from 0 to 2π is sampled every π/16.
                For i As Integer = 0 To 32
                    stroke.Add(crv.GetPointAtParameter(crv.StartParam + (crv.EndParam - crv.StartParam) * i / 32))
                Next
                strokes.Add(stroke)
                ' The first box replaces the default value instead of being added to it, so the
                ' origin is not pulled into the extents.
                If hasExt Then
                    ext.AddExtents(crv.Bounds.Value)
                Else
                    ext = crv.Bounds.Value
                    hasExt = True
                End If
            Next
        End Using
        Using bmp As New Bitmap(W, H)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                If hasExt Then
                    ' The floor of 0.000001 avoids division by zero for a single horizontal or
                    ' vertical line.
                    Dim dx As Double = Math.Max(ext.MaxPoint.X - ext.MinPoint.X, 0.000001)
                    Dim dy As Double = Math.Max(ext.MaxPoint.Y - ext.MinPoint.Y, 0.000001)
                    ' One scale for both axes keeps the proportions; extents of 100 by 20 give
                    ' min(1.9, 7) = 1.9, so the picture fills 190 by 38 pixels.
                    Dim s As Double = Math.Min((W - 10) / dx, (H - 10) / dy)
                    For Each stroke As List(Of Point3d) In strokes
                        Dim pts(stroke.Count - 1) As PointF
                        For i As Integer = 0 To stroke.Count - 1
                            ' Bitmap rows grow downward, so Y is flipped; the minimum point lands
                            ' at (5, 145).
                            pts(i) = New PointF(CSng(5 + (stroke(i).X - ext.MinPoint.X) * s), CSng(H - 5 - (stroke(i).Y - ext.MinPoint.Y) * s))
                        Next
                        g.DrawLines(Pens.Black, pts)
                    Next
                End If
            End Using
            Dim ms As New MemoryStream()
            bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ' The stream is rewound so the decoder reads the PNG from its start.
            ms.Position = 0
            Dim result As New System.Windows.Media.Imaging.BitmapImage()
            result.BeginInit()
            ' OnLoad makes EndInit read the whole stream, so the result stays usable after the GDI
            ' bitmap is disposed at End Using.
            result.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            result.StreamSource = ms
            result.EndInit()
            Return result
        End Using
    End Function
End Class
