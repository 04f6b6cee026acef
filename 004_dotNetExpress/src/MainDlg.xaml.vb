' Places a block, an external reference or a raster image into the current drawing, then tiles
' copies of it over an area the user picks. The constructor fills three combo boxes through
' ReadExistEnt and reopens the tab named in the LASTTAB process variable. ok_Click sends the
' selected tab to OkMainBlockFunc, OkMainXrefFunc or OkMainImageFunc. Each of these gathers the
' insertion point, scale and rotation from the dialog or the command line, and inserts one sample
' entity behind a Yes/No placement loop. ComOpara then draws a magenta rectangle around the
' sample, lets the user enlarge it, asks for a boundary and passes the result on to the move,
' array, filter, clip and group modules. The fields entOrgBounds, entRotationAng, InsertPoint and
' customiseBlockBounds carry the sample's geometry from the insert step to ComOpara, so an insert
' must always run first.
Imports System.Windows.Interop
Imports System.Windows.Forms.Form
Imports System.IO
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry
Imports System.Windows
Imports System.Collections.ObjectModel
Imports EvnoTec.ZaldeLix.Runtime
Imports dotNetExpress.Utils
Imports dotNetExpress.dotNetExpress
Imports Application = EvnoTec.ZaldeLix.ApplicationServices.Application
Partial Public Class MainDlg
    ''' <summary>
    ''' These three collections are the ItemsSource of the name combo boxes. Each browse handler
    ''' inserts a newly picked file at index 0 and selects it, so index 0 is where the browsed entry
    ''' sits. The temp path and name fields below keep the last browsed file. Later steps read them
    ''' instead of the selected item: DefineDWGXref uses tempXrefPath, image definitions use
    ''' tempImagePath, and SelectedItemChanged compares against tempBlockName.
    ''' </summary>
    Dim blockNameList As New ObservableCollection(Of BlockObjectDatas)
    '存放块名对象的集合
    Dim xrefNameList As New ObservableCollection(Of XrefObjectDatas)
    '存放外部参照名对象的集合
    Dim ImageNameList As New ObservableCollection(Of ImageObjectDatas)
    '存放图片名对象的集合
    Dim tempBlockPath As String = ""
    '判断用户点击浏览时块文件全路径
    Dim tempBlockName As String = ""
    '判断用户点击浏览时块名对象的名称
    Dim tempXrefPath As String = ""
    '判断用户点击浏览时外部参照文件全路径
    Dim tempImagePath As String = ""
    '判断用户点击浏览时点图文件全路径
    Dim entOrgBounds As Extents3d
    '查询基本的插入的块或者xref或者image的本身的边界
    Dim entRotationAng As Double
    '确定旋转角度
    Dim InsertPoint As Point3d
    'get basePoint
    Dim customiseBlockBounds As Extents3d
    ''' <summary>
    ''' tabFlag holds "Block", "Xref", "Image" or "Others". It is read from LASTTAB in the
    ''' constructor and written back by ok_Click. It is also passed to FilterObject and XclipObject.
    ''' The firstBrowse flags track whether index 0 of each list holds an entry added by browsing,
    ''' so that it can be replaced on the next browse. YorN is shared by the insertion loops: "No"
    ''' makes them ask again, and any other value ends them.
    ''' </summary>
    Dim tabFlag As String = ""
    '判断块，外部参照，图片的命令行是否都完成
    Dim firstBrowseBlk As Boolean = True
    '判断是否是第一次浏览块
    Dim firstBrowseXrf As Boolean = True
    '判断是否是第一次浏览外部参照
    Dim firstBrowseImg As Boolean = True
    '判断是否是第一次浏览图片
    Dim YorN As String = "No"
    ''' <summary>
    ''' Sets every caption by calling FromZRX.LoadRes with a resource number and English text.
    ''' Controls with the same role on the three tabs reuse one number, such as 344 for each
    ''' Insertion Point header.
    ''' </summary>
    Sub initRes()
        block.Header = FromZRX.LoadRes(339, "Block")
        block_browse.Content = FromZRX.LoadRes(340, "Browse...")
        xref_browse.Content = FromZRX.LoadRes(340, "Browse...")
        image_browse.Content = FromZRX.LoadRes(340, "Browse...")
        block_path.Content = FromZRX.LoadRes(341, "Path:")
        block_options.Header = FromZRX.LoadRes(342, "Options")
        Block_Parameters_value.Content = FromZRX.LoadRes(343, "Specify Parameters on Screen")
        block_insertion_point.Header = FromZRX.LoadRes(344, "Insertion Point")
        xref_insertion_point.Header = FromZRX.LoadRes(344, "Insertion Point")
        image_insertion_point.Header = FromZRX.LoadRes(344, "Insertion Point")
        block_scale.Header = FromZRX.LoadRes(345, "Scale")
        xref_scale.Header = FromZRX.LoadRes(345, "Scale")
        image_scale.Header = FromZRX.LoadRes(345, "Scale")
        image_rotation.Header = FromZRX.LoadRes(346, "Rotation")
        block_rotation.Header = FromZRX.LoadRes(346, "Rotation")
        xref_rotation.Header = FromZRX.LoadRes(346, "Rotation")
        block_angle.Content = FromZRX.LoadRes(347, "Angle:")
        xref_angle.Content = FromZRX.LoadRes(347, "Angle:")
        image_angle.Content = FromZRX.LoadRes(347, "Angle:")
        xRef.Header = FromZRX.LoadRes(348, "Xref")
        xref_name.Content = FromZRX.LoadRes(349, "Name:")
        image_name.Content = FromZRX.LoadRes(349, "Name:")
        block_name.Content = FromZRX.LoadRes(349, "Name:")
        xref_reference_type.Header = FromZRX.LoadRes(350, "Reference type")
        attachement.Content = FromZRX.LoadRes(351, "Attachement")
        overlay.Content = FromZRX.LoadRes(352, "Overlay")
        xref_angle_onScreen.Content = FromZRX.LoadRes(354, "Specify on Screen")
        xref_point_onScreen.Content = FromZRX.LoadRes(354, "Specify on Screen")
        xref_scale_onScreen.Content = FromZRX.LoadRes(354, "Specify on Screen")
        image_point_onScreen.Content = FromZRX.LoadRes(354, "Specify on Screen")
        image_angle_onScreen.Content = FromZRX.LoadRes(354, "Specify on Screen")
        image_scale_onScreen.Content = FromZRX.LoadRes(354, "Specify on Screen")
        xref_path_type.Header = FromZRX.LoadRes(355, "Path type")
        image_path_type.Header = FromZRX.LoadRes(355, "Path type")
        iMage.Header = FromZRX.LoadRes(356, "Image")
        preview.Header = FromZRX.LoadRes(357, "Preview")
        help.Content = FromZRX.LoadRes(360, "Help")
        cancelBtn.Content = FromZRX.LoadRes(143, "Cancel")
        ok.Content = FromZRX.LoadRes(142, "OK")
        Me.Title = FromZRX.LoadRes(370, "Super Hatch")
        ' The path-type combo items are reached by position, so the XAML must list them as full,
        ' relative and no path. DefineDWGXref relies on that same order: SelectedIndex 0 means
        ' full, 1 means relative and 2 means no path.
        Dim comitem As Controls.ComboBoxItem = xref_path_value.Items(0)
        comitem.Content = FromZRX.LoadRes(365, "Full path")
        comitem = xref_path_value.Items(1)
        comitem.Content = FromZRX.LoadRes(366, "Relative path")
        comitem = xref_path_value.Items(2)
        comitem.Content = FromZRX.LoadRes(367, "No path")

        comitem = image_path_value.Items(0)
        comitem.Content = FromZRX.LoadRes(365, "Full path")
        comitem = image_path_value.Items(1)
        comitem.Content = FromZRX.LoadRes(366, "Relative path")
        comitem = image_path_value.Items(2)
        comitem.Content = FromZRX.LoadRes(367, "No path")
    End Sub
    ''' <summary>
    ''' InitializeComponent must come first because initRes and the rest write to controls it
    ''' creates. The lists are filled before they are bound, so every combo box starts with the
    ''' entities that already exist in the drawing.
    ''' </summary>
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()
        initRes()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
        ReadExistEnt(blockNameList, xrefNameList, ImageNameList)
        ' Setting SelectedIndex after binding raises SelectionChanged. For the block combo that
        ' runs SelectedItemChanged, which writes the path label at this point.
        block_name_value.ItemsSource = blockNameList
        '块名下拉列表框绑定数据源到集合blockNameList
        If blockNameList.Count > 0 Then
            '默认当前块名已存在的模型的第一个块
            block_name_value.SelectedIndex = 0
        End If
        block_name_value.DisplayMemberPath = "BlockName"
        '将blockNameList里的对象BlockObjectDatas的属性blockName当作块名下拉列表框的本文内容
        xref_name_value.ItemsSource = xrefNameList
        '外部参照名下拉列表框绑定数据源到集合xrefNameList
        If xrefNameList.Count > 0 Then
            '默认当前外部参照名已存在的模型的第一个外部参照
            xref_name_value.SelectedIndex = 0
        End If
        xref_name_value.DisplayMemberPath = "XrefName"
        '将xrefNameList里的对象XrefObjectDatas的属性xrefName当作外部参照名下拉列表框的本文内容
        image_name_value.ItemsSource = ImageNameList
        '图片名下拉列表框绑定数据源到集合ImageNameList
        If ImageNameList.Count > 0 Then
            '默认当前图片名已存在的模型的第一个图片
            image_name_value.SelectedIndex = 0
        End If
        image_name_value.DisplayMemberPath = "ImageName"
        '将ImageNameList里的对象ImageNameDatas的属性ImageName当作外部参照名下拉列表框的本文内容

        InitControlBlock()
        InitControlXref()
        InitControlImage()
        ' LASTTAB lives only in this process's environment, so the last tab is remembered between
        ' openings of the dialog in one session and is lost when the host restarts. If the
        ' variable is unset or holds "Others", no branch matches and the tab control keeps its
        ' XAML default.
        tabFlag = Environment.GetEnvironmentVariable("LASTTAB", EnvironmentVariableTarget.Process)
        If tabFlag = "Block" Then
            TabControl1.SelectedIndex = 0
        ElseIf tabFlag = "Xref" Then
            TabControl1.SelectedIndex = 1
        ElseIf tabFlag = "Image" Then
            TabControl1.SelectedIndex = 2
        End If

    End Sub
    ''' <summary>
    ''' Applies the DWG filter to the dialog passed in and shows it modally. The caller reads
    ''' FileName from the same dialog object afterwards. The function has no declared return type,
    ''' so it returns Object, and the callers convert the result back to DialogResult.
    ''' </summary>
    Private Function GetBrowseEntResult(ByRef browseEnt As Windows.Forms.OpenFileDialog)

        browseEnt.DefaultExt = ".dwg"
        browseEnt.Filter = "dwg files (*.dwg)|*.dwg"
        ' FilterIndex is one-based, so 1 preselects the DWG filter.
        browseEnt.FilterIndex = 1
        ' RestoreDirectory puts the process's current directory back after the dialog closes, so
        ' browsing does not change it for the host.
        browseEnt.RestoreDirectory = True
        Dim result As Windows.Forms.DialogResult = browseEnt.ShowDialog
        Return result
    End Function
    ''' <summary>
    ''' On OK the previously browsed image is dropped from index 0, except on the first browse. A
    ''' new ImageObjectDatas is then built from the file name and full path. If the list already
    ''' holds an equal item, that item is selected; otherwise the new one is inserted at index 0
    ''' with a bitmap loaded and shown in the preview.
    ''' </summary>
    Private Sub image_browse_Click(sender As Object, e As RoutedEventArgs) Handles image_browse.Click
        Dim openfile As New System.Windows.Forms.OpenFileDialog()
        openfile.Title = "Open an image file"
        openfile.DefaultExt = Nothing
        ' OpenFileDialog filters come in label|patterns pairs. The first pair joins every
        ' extension, and the dialog shows it by default because FilterIndex keeps its default of
        ' 1.
        openfile.Filter = FromZRX.LoadRes(368, "All Image Files") & "|*.jpg;*.jpeg;*.gif;*.tif;*.tiff;*.bmp;*.png|" &
                               "JPGE(*.jpg,*.jpeg)|*.jpg;*.jpeg|" &
                               "GIF(*.gif)|*.gif|" &
                               "TIFF(*.tif,*.tiff)|*.tif;*.tiff|" &
                               "BMP(*.bmp)|*.bmp|PNG(*.png)|*.png"
        openfile.RestoreDirectory = True
        Dim result As Windows.Forms.DialogResult = openfile.ShowDialog()
        If (result = Windows.Forms.DialogResult.OK) Then
            '得到点图的全路径
            If firstBrowseImg Then
                firstBrowseImg = False
            Else
                ' After the first successful browse this runs on every later one and removes
                ' whatever sits at index 0, which is where the previous browse placed its entry.
                ImageNameList.RemoveAt(0)
            End If

            tempImagePath = openfile.FileName
            Dim imageObj As New ImageObjectDatas()
            imageObj.ImageName = System.IO.Path.GetFileNameWithoutExtension(tempImagePath)
            imageObj.FullName = tempImagePath
            If ImageNameList.Contains(imageObj) Then
                image_name_value.SelectedIndex = ImageNameList.IndexOf(imageObj)
            Else
                ImageNameList.Insert(0, imageObj)
                ' The bitmap is created only for a newly inserted entry. An equal item found by
                ' Contains keeps whatever BitMap it already had.
                imageObj.BitMap = New System.Windows.Media.Imaging.BitmapImage(New Uri(tempImagePath, UriKind.RelativeOrAbsolute))
                image_name_value.SelectedIndex = 0
                Image_preview.Source = imageObj.BitMap()
            End If
        End If
    End Sub
    ''' <summary>
    ''' firstBrowseBlk is False exactly while index 0 holds a block this handler inserted. A new
    ''' browse removes that entry first, so browsing repeatedly keeps only the latest file. If the
    ''' picked name matches an existing entry, nothing is inserted and the flag stays True, so the
    ''' next browse removes nothing.
    ''' </summary>
    Private Sub block_browse_Click(sender As Object, e As RoutedEventArgs) Handles block_browse.Click
        Dim browseEnt As New Windows.Forms.OpenFileDialog()
        Dim result As Windows.Forms.DialogResult = GetBrowseEntResult(browseEnt)
        If (result = Windows.Forms.DialogResult.OK) Then
            '得到块的全路径
            If Not firstBrowseBlk Then
                blockNameList.RemoveAt(0)
                firstBrowseBlk = True
            End If
            tempBlockPath = browseEnt.FileName
            Dim blockobject As New BlockObjectDatas()
            blockobject.BlockName = System.IO.Path.GetFileNameWithoutExtension(tempBlockPath)
            ' tempBlockName lets SelectedItemChanged tell whether the selected entry is the
            ' browsed file. Only then does the path label show tempBlockPath.
            tempBlockName = blockobject.BlockName
            If blockNameList.Contains(blockobject) Then
                block_name_value.SelectedIndex = blockNameList.IndexOf(blockobject)
            Else
                blockNameList.Insert(0, blockobject)
                firstBrowseBlk = False
                block_name_value.SelectedIndex = 0
            End If
            ' This is set directly because SelectionChanged does not fire when index 0 was already
            ' selected. Without it the label could keep an old path.
            block_path_string.Content = tempBlockPath
        End If
    End Sub
    ''' <summary>
    ''' Loads the DWG into a separate in-memory database and opens its model space read-only for
    ''' getXrefBitMap. Any exception, such as an unreadable or locked file, yields an empty
    ''' BitmapImage, so a bad file gives a blank preview and the browse still completes. The Using
    ''' block disposes the side database on every path.
    ''' </summary>
    Private Function getXrefPreview(ByVal name As String) As System.Windows.Media.Imaging.BitmapImage
        Using tmDB As Database = New Database
            Try
                tmDB.ReadDwgFile(name, IO.FileShare.Read, False, "")
                Using trans As Transaction = tmDB.TransactionManager.StartTransaction
                    Dim blktb As BlockTable = trans.GetObject(tmDB.BlockTableId, OpenMode.ForRead)
                    Dim blktblrcd As BlockTableRecord = trans.GetObject(blktb(BlockTableRecord.ModelSpace), OpenMode.ForRead)
                    Return getXrefBitMap(blktblrcd)
                End Using
            Catch ex As System.Exception
                Return New System.Windows.Media.Imaging.BitmapImage
            End Try
        End Using
    End Function
    ''' <summary>
    ''' Works like block_browse_Click, with an extra check. A file whose base name equals the
    ''' current drawing's DWGNAME is refused with an error message and the dialog closes. For
    ''' example, browsing Plan.dwg while Plan.dwg is open ends the command without touching the
    ''' list.
    ''' </summary>
    Private Sub xref_browse_Click(sender As Object, e As RoutedEventArgs) Handles xref_browse.Click
        Dim browseEnt As New Windows.Forms.OpenFileDialog()
        Dim result As Windows.Forms.DialogResult = GetBrowseEntResult(browseEnt)
        If (result = Windows.Forms.DialogResult.OK) Then
            '得到外部参照的全路径
            If Not firstBrowseXrf Then
                xrefNameList.RemoveAt(0)
                firstBrowseXrf = True
            End If

            tempXrefPath = browseEnt.FileName
            Dim xrefObj As New XrefObjectDatas
            xrefObj.XrefName = System.IO.Path.GetFileNameWithoutExtension(tempXrefPath)
            xrefObj.FullName = tempXrefPath
            If xrefObj.XrefName = System.IO.Path.GetFileNameWithoutExtension(Application.GetSystemVariable("DWGNAME")) Then
                '不允许掺入本图参照
                Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(FromZRX.LoadRes(326, "Error!") + vbNewLine)
                Close()
                Return
            Else
                If xrefNameList.Contains(xrefObj) Then
                    xref_name_value.SelectedIndex = xrefNameList.IndexOf(xrefObj)
                Else
                    ' The preview is built before insertion, so the item already carries its
                    ' bitmap when the selection change shows it.
                    xrefObj.BitMap = getXrefPreview(xrefObj.FullName)
                    xrefNameList.Insert(0, xrefObj)
                    firstBrowseXrf = False
                    xref_name_value.SelectedIndex = 0
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' tabFlag is assigned before the operation runs because ComOpara later passes it to the filter
    ''' and clip modules. LASTTAB is written after the operation returns, even when it was cancelled
    ''' or failed.
    ''' </summary>
    Private Sub ok_Click(sender As Object, e As RoutedEventArgs) Handles ok.Click
        If block.IsSelected Then
            tabFlag = "Block"
            OkMainBlockFunc()
        ElseIf xRef.IsSelected Then
            tabFlag = "Xref"
            OkMainXrefFunc()
        ElseIf iMage.IsSelected Then
            tabFlag = "Image"
            OkMainImageFunc()
        Else
            tabFlag = "Others"
            MsgBox("Others")
        End If
        Environment.SetEnvironmentVariable("LASTTAB", tabFlag, EnvironmentVariableTarget.Process)
    End Sub
    ''' <summary>
    ''' A SelectedIndex of -1 means the list is empty and nothing was browsed, so the warning is
    ''' shown and the dialog stays open. objID comes back from InsertImageToDocument as the null id
    ''' when the user cancelled or declined the placement, and then ComOpara is skipped.
    ''' </summary>
    Private Sub OkMainImageFunc()
        If image_name_value.SelectedIndex = -1 Then
            Dim warningMess As String = FromZRX.LoadRes(325, "Invalid Image name") & vbNewLine & FromZRX.LoadRes(313, "Only the following characters are valid:") & vbNewLine & "A-Z" & vbNewLine & "0-9" & vbNewLine & "$_-"
            WarningBox(warningMess)
            Return
        End If
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim imgName As String = image_name_value.SelectedItem.ImageName
        Dim objID As ObjectId
        InsertImageToDocument(objID, imgName, ZcDoc)
        If objID = Nothing Then
            Return
        End If
        ComOpara(ZcDoc, objID)
    End Sub
    ''' <summary>
    ''' Loops until the user accepts a placement or stops. Each pass gathers parameters, makes sure
    ''' an image definition exists, and creates and commits a RasterImage in the current space. It
    ''' then asks "Is the placement acceptable?". "No" erases the image and repeats the loop; any
    ''' other answer than "Yes" erases it and ends the loop. A parameter list without exactly three
    ''' entries means a validation failure or a cancelled prompt, and YorN is set to "Yes" only to
    ''' leave the loop.
    ''' </summary>
    Private Sub InsertImageToDocument(ByRef insertedImageID As ObjectId, ByVal imageName As String, ByVal ZcDoc As Document)
        Dim ZcCurDb As Database = ZcDoc.Database
        Dim imageParam As List(Of Object)
        Do
            imageParam = New List(Of Object)
            GetImageParameters(ZcDoc.Editor, imageParam)
            If imageParam.Count <> 3 Then
                YorN = "Yes"
                Exit Do
            End If
            Using ZcDoc.LockDocument()
                Using trans As Transaction = ZcCurDb.TransactionManager.StartTransaction
                    Dim Deflt As Boolean = False
                    ' A drawing without images has no image dictionary yet, and the call returns
                    ' the null id. In that case the dictionary is created first.
                    Dim ImageDictId As ObjectId = RasterImageDef.GetImageDictionary(ZcCurDb)
                    If ImageDictId.IsNull Then
                        ImageDictId = RasterImageDef.CreateImageDictionary(ZcCurDb)
                    End If
                    Dim ImageDict As DBDictionary = trans.GetObject(ImageDictId, OpenMode.ForRead)
                    Dim ImageDef As RasterImageDef
                    Dim imageDefID As ObjectId
                    ' Definitions are keyed by the name without extension. A second file with the
                    ' same base name reuses the existing definition and its source file.
                    If ImageDict.Contains(imageName) Then
                        '图像定义存在，只需要创建图片实体对象
                        imageDefID = ImageDict.GetAt(imageName)
                        ImageDef = trans.GetObject(imageDefID, OpenMode.ForWrite)
                    Else
                        '图片定义不存在，要首先创建一个，然后创建图片对象。
                        Dim DefImage As New RasterImageDef()
                        ' The source comes from tempImagePath, the last browsed file, not from the
                        ' FullName of the selected item.
                        DefImage.SourceFileName = tempImagePath
                        DefImage.Load()
                        ' The dictionary was opened ForRead, so it has to be upgraded before SetAt
                        ' can add the new definition.
                        ImageDict.UpgradeOpen()
                        imageDefID = ImageDict.SetAt(imageName, DefImage)
                        trans.AddNewlyCreatedDBObject(DefImage, True)
                        ImageDef = DefImage
                        Deflt = True
                    End If
                    Dim RImage As New RasterImage()
                    RImage.ImageDefId = imageDefID
                    Dim uVec As Vector3d
                    Dim vVec As Vector3d
                    ' The image size is resolution in millimetres per pixel times the pixel count.
                    ' Imperial drawings divide by 25.4 to get inches. For example, 0.5 mm/px times
                    ' 200 px gives 100 mm, which is about 3.937 units in an English drawing.
                    If ZcCurDb.Measurement = MeasurementValue.English Then
                        uVec = New Vector3d(ImageDef.ResolutionMMPerPixel.X * RImage.ImageWidth / 25.4, 0, 0)
                        vVec = New Vector3d(0, ImageDef.ResolutionMMPerPixel.Y * RImage.ImageHeight / 25.4, 0)
                    Else
                        uVec = New Vector3d(ImageDef.ResolutionMMPerPixel.X * RImage.ImageWidth, 0, 0)
                        vVec = New Vector3d(0, ImageDef.ResolutionMMPerPixel.Y * RImage.ImageHeight, 0)
                    End If
                    Dim ort As Point3d = imageParam(0)
                    ort = ort.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem)
                    ' The u and v vectors give the image's width and height in drawing units, and
                    ' both are multiplied by the chosen scale. With uVec (100,0,0) and scale 2 the
                    ' image is 200 units wide. The origin was converted from UCS to WCS on the
                    ' line above.
                    RImage.Orientation = New CoordinateSystem3d(ort, uVec * CDbl(imageParam(1)), vVec * CDbl(imageParam(1)))
                    ' The bounds are read before the rotation is applied. DrawPurpleObject rotates
                    ' these unrotated corners about InsertPoint by entRotationAng, so capturing
                    ' them after rotation would rotate the rectangle twice.
                    entOrgBounds = RImage.Bounds.GetValueOrDefault()
                    InsertPoint = ort
                    RImage.Rotation = imageParam(2)
                    Dim blkTblRcd As BlockTableRecord = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                    insertedImageID = blkTblRcd.AppendEntity(RImage)
                    trans.AddNewlyCreatedDBObject(RImage, True)
                    If Deflt Then
                        ImageDef.Dispose()
                    End If
                    ' Committing before the question makes the new image visible while the user
                    ' decides. entRotationAng is read afterwards from the committed entity.
                    trans.Commit()
                    entRotationAng = RImage.Rotation
                    Dim keywOptions2 As New PromptKeywordOptions("")
                    keywOptions2.Message = vbNewLine + FromZRX.LoadRes(314, "Is the placement acceptable? ")
                    keywOptions2.AllowArbitraryInput = False
                    keywOptions2.AllowNone = False
                    Dim Keywords2 = keywOptions2.Keywords
                    Keywords2.Add("Yes", FromZRX.LoadRes(315, "Yes"))
                    Keywords2.Add("No", FromZRX.LoadRes(316, "No"))
                    Keywords2.Default = "Yes"
                    Dim keywResult As PromptResult = ZcDoc.Editor.GetKeywords(keywOptions2)
                    YorN = keywResult.StringResult
                    ' Only the exact keyword "Yes" keeps the image. DeleteBlock opens its own lock
                    ' and transaction, nested inside the ones still open here.
                    If YorN <> "Yes" Then
                        '删除刚才插入的块
                        DeleteBlock(insertedImageID)
                        insertedImageID = Nothing
                    End If

                End Using
            End Using
        Loop While YorN = "No"
        ' An empty keyword result also clears the id, so the caller skips ComOpara.
        If YorN = "" Then
            insertedImageID = Nothing
        End If
    End Sub
    ''' <summary>
    ''' counter1 counts the values taken from the dialog, and counter2 counts those that passed
    ''' validation. Only when they are equal does the dialog close and the remaining values get
    ''' prompted on the command line. The list is filled as point, scale and angle in radians only
    ''' at the very end, so any warning or cancelled prompt leaves it empty. For example, with the
    ''' point on screen, scale "2" and angle "abc", counter1 is 2 and counter2 is 1, so a warning is
    ''' shown and nothing is added.
    ''' </summary>
    Private Sub GetImageParameters(ByVal ZcEd As Editor, ByRef imageParam As List(Of Object))
        Dim ort As Point3d = New Point3d()
        Dim scale As Double
        Dim ang As Double
        Dim counter1 As Int16 = 0
        Dim counter2 As Int16 = 0
        If image_point_onScreen.IsChecked = False Then
            counter1 += 1
            If (Not IsNumeric(x_image_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(317, "Invalid X-coordinate value.")
                WarningBox(warningMess)
            ElseIf (Not IsNumeric(y_image_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(318, "Invalid Y-coordinate value.")
                WarningBox(warningMess)
            ElseIf (Not IsNumeric(z_image_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(319, "Invalid Z-coordinate value.")
                WarningBox(warningMess)
            Else
                ' The three texts passed the IsNumeric checks above, so VB converts them
                ' implicitly to Double here.
                ort = New Point3d(x_image_value.Text, y_image_value.Text, z_image_value.Text)
                counter2 += 1
            End If
        End If
        If image_scale_onScreen.IsChecked = False Then
            counter1 += 1
            ' Or and OrElse share a precedence level and are evaluated left to right, so CDbl runs
            ' only when the text is numeric and non-empty. A zero scale is rejected; a negative
            ' one is accepted.
            If Not IsNumeric(x_image_scale_value.Text) Or x_image_scale_value.Text = "" OrElse CDbl(x_image_scale_value.Text) = 0 Then
                Dim warningMess As String = FromZRX.LoadRes(320, "Invalid scale value.")
                WarningBox(warningMess)
            Else
                scale = x_image_scale_value.Text
                counter2 += 1
            End If
        End If
        If image_angle_onScreen.IsChecked = False Then
            counter1 += 1
            If (Not IsNumeric(image_angle_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(321, "Invalid rotation value.")
                WarningBox(warningMess)
            Else
                ang = image_angle_value.Text
                ' Degrees typed in the dialog become radians, so 90 gives π/2, about 1.5708.
                ' Angles from GetAngle are already in radians and skip this step.
                ang = Math.PI * ang / 180.0
                counter2 += 1
            End If
        End If
        If counter1 = counter2 Then
            ' The dialog must close before the command-line prompts so the user can pick in the
            ' drawing. It closes here even when every value came from the dialog.
            Close()
            If image_point_onScreen.IsChecked Then
                Dim ppo As New PromptPointOptions(vbNewLine + FromZRX.LoadRes(322, "Specify insertion point:"))
                Dim ppr As PromptPointResult = ZcEd.GetPoint(ppo)
                If ppr.Status <> PromptStatus.OK Then
                    Exit Sub
                Else
                    ort = ppr.Value
                End If
            End If
            If image_scale_onScreen.IsChecked Then
                Dim pdo As New PromptDoubleOptions(vbNewLine + FromZRX.LoadRes(323, "Specify X scale factor:"))
                pdo.DefaultValue = 1
                ' AllowZero False makes the prompt reject 0, matching the check on the typed scale
                ' field.
                pdo.AllowZero = False
                Dim pdr As PromptDoubleResult = ZcEd.GetDouble(pdo)
                If pdr.Status <> PromptStatus.OK Then
                    Exit Sub
                Else
                    scale = pdr.Value
                End If
            End If
            If image_angle_onScreen.IsChecked Then
                Dim pao As New PromptAngleOptions(vbNewLine + FromZRX.LoadRes(324, "Rotation angle for image:"))
                pao.DefaultValue = 0
                Dim par As PromptDoubleResult = ZcEd.GetAngle(pao)
                If par.Status <> PromptStatus.OK Then
                    Exit Sub
                Else
                    ang = par.Value
                End If
            End If
            ' The order is fixed: InsertImageToDocument reads index 0 as the point, 1 as the scale
            ' and 2 as the angle.
            imageParam.Add(ort)
            imageParam.Add(scale)
            imageParam.Add(ang)
        End If

    End Sub
    ''' <summary>
    ''' The name decides how the xref definition is obtained. The path passed to CaseCondiction is
    ''' tempXrefPath only when the selected name equals the browsed file's base name, ignoring case;
    ''' otherwise it is empty and the existing definition is used. For example, browsing
    ''' C:\p\Site.dwg and keeping "site" selected passes the path. After a definition id is found,
    ''' the reference is inserted through InsertXrefToDocument and handed to ComOpara.
    ''' </summary>
    Private Sub OkMainXrefFunc()
        If xref_name_value.SelectedIndex = -1 Then
            Dim warningMess As String = FromZRX.LoadRes(325, "Invalid Xref name") & vbNewLine & FromZRX.LoadRes(313, "Only the following characters are valid:") & vbNewLine & "A-Z" & vbNewLine & "0-9" & vbNewLine & "$_-"
            WarningBox(warningMess)
            Return
        End If
        Dim xrefName As String = xref_name_value.SelectedItem.XrefName
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        Dim CaseIndx As Int16 = CaseCondiction(xrefName, ZcDoc, ZcCurDb, If(String.Equals(xrefName, System.IO.Path.GetFileNameWithoutExtension(tempXrefPath), StringComparison.OrdinalIgnoreCase), tempXrefPath, ""))
        '判断当前名字的块属于存在还是不存在的block，以区分操作
        Dim objID As New ObjectId
        Select Case CaseIndx
            Case 1
                ' YesNoCancel: Yes re-attaches from the file and No reuses the current definition.
                ' Cancel leaves objID null, and the method returns further down without inserting
                ' anything.
                Dim continueCmd As Windows.Forms.DialogResult = ReDefineOrNot(xrefName)
                '判断是穿过containueCmd文件名将被重定义还是选择其他文件名，输入yes为重定义，输入no为选择
                If continueCmd = Windows.Forms.DialogResult.Yes Then
                    objID = DefineDWGXref(xrefName)
                ElseIf continueCmd = Windows.Forms.DialogResult.No Then
                    objID = GetExistedEntID(xrefName)
                End If
            Case 2
                objID = DefineDWGXref(xrefName)
            Case 3
                objID = GetExistedEntID(xrefName)
            Case Else
                ZcDoc.Editor.WriteMessage(FromZRX.LoadRes(326, "Error!"))
                Return
        End Select
        Dim mtx As Matrix3d
        ' The transform is computed from the selected entry's file and passed to the drag preview
        ' while the insertion point is picked.
        mtx = ChangeUCS_Module.getUCSTransform(xref_name_value.SelectedItem.Fullname)
        Dim InsertedXrefID As ObjectId = Nothing
        If objID <> Nothing Then
            InsertXrefToDocument(InsertedXrefID, objID, mtx)
        Else
            Return
        End If
        If Not InsertedXrefID = Nothing Then
            ComOpara(ZcDoc, InsertedXrefID)
        End If
    End Sub
    ''' <summary>
    ''' Runs the tiling steps after a sample has been inserted. The UCS is rotated to the sample's
    ''' angle, and a magenta rectangle is drawn around the sample and converted into that UCS for
    ''' ChangePurpleSizes. The enlarged corners go back to WCS, the UCS is reset to World and the
    ''' rectangle is erased. Escape erases the sample. Otherwise the sample is hidden, a boundary is
    ''' requested and normalised, and the sample is moved and arrayed. The copies inside the
    ''' boundary are then filtered, clipped and grouped.
    ''' </summary>
    Private Sub ComOpara(ByVal ZcDoc As Document, ByVal InsertedEntID As ObjectId)
        '定义ucs坐标系统使得粉方框与块插入点所在平面平行
        RotateUCS(entRotationAng)
        Dim PurpleId As ObjectId
        Dim purplePtList() As Point3d = DrawPurpleObject(PurpleId)
        ' DrawPurpleObject returns WCS points, but the picks in ChangePurpleSizes are UCS points.
        ' Converting here lets the containment test compare values in one frame.
        Dim PurpleMin As Point3d = purplePtList(0).TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem.Inverse())
        Dim PurpleMax As Point3d = purplePtList(1).TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem.Inverse())
        Dim exitFlag As Boolean = False
        '判断用户在画粉方框时是否按下esc退出键
        ChangePurpleSizes(PurpleMin, PurpleMax, exitFlag, PurpleId)
        PurpleMin = PurpleMin.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem())
        PurpleMax = PurpleMax.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem())
        ' The conversion back to WCS must happen before this reset, because it uses the rotated
        ' UCS.
        ZcDoc.Editor.CurrentUserCoordinateSystem = Matrix3d.Identity
        DeleteLastObject(PurpleId)
        If exitFlag Then
            '假如用户按下退出键，删除块，改变UCS到世界坐标系且返回
            If InsertedEntID <> Nothing Then
                DeleteBlock(InsertedEntID)
                Exit Sub
            End If
        Else
            Dim HatchBoundPlineID As ObjectId
            Dim objPlinePts As ObjectIdCollection
            If InsertedEntID <> Nothing Then
                ' The sample is hidden rather than erased because MoveAndArrayObject still needs
                ' its id to move and array it.
                HideBlock(InsertedEntID)
            End If
            HatchBoundPlineID = BoundaryObject_Module.BoundaryObject(entRotationAng)
            ' A null id from BoundaryObject means no boundary was obtained, so the sample is
            ' erased and nothing is tiled.
            If (HatchBoundPlineID = Nothing) Then
                If InsertedEntID <> Nothing Then
                    DeleteBlock(InsertedEntID)
                End If
                Exit Sub
            End If
            Dim newBoundId As ObjectId = Nothing
            Dim plEntPts As New Point3dCollection
            GetNewBoundID(HatchBoundPlineID, plEntPts, newBoundId)
            ' If the user declines the large-array prompt, only the boundary polyline is erased
            ' here.
            If Not MoveAndArrayObject(PurpleMin, PurpleMax, ZcDoc, InsertedEntID) Then
                DeleteLastObject(newBoundId)
                Return
            End If
            objPlinePts = New ObjectIdCollection
            ' FilterObject receives the boundary, its vertices and tabFlag. An empty result ends
            ' the command before the delete, clip and group steps.
            objPlinePts = FilterObject_Module.FilterObject(newBoundId, plEntPts, tabFlag)
            '筛选在边界内的对象
            If objPlinePts.Count = 0 Then
                Exit Sub
            End If
            DeleteAarryBlock_Module.DeleteAarryBlock(objPlinePts)
            XclipObject_Module.XclipObject(objPlinePts, newBoundId, plEntPts, tabFlag)
            If objPlinePts IsNot Nothing Then
                GroupObject_Module.GroupObject(objPlinePts)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The path comes from the label block_path_string. SelectedItemChanged fills it only while the
    ''' browsed block is selected, so picking a block already in the drawing gives an empty path and
    ''' case 3 reuses its definition. Cancel in the redefine box leaves objID null, and nothing is
    ''' inserted.
    ''' </summary>
    Private Sub OkMainBlockFunc()
        If block_name_value.SelectedIndex = -1 Then
            Dim warningMess As String = FromZRX.LoadRes(327, "Invalid block name") & vbNewLine & FromZRX.LoadRes(313, "Only the following characters are valid:") & vbNewLine & "A-Z" & vbNewLine & "0-9" & vbNewLine & "$_-"
            WarningBox(warningMess)
            Return
        End If
        Dim InsertedBlockID As New ObjectId
        Dim blkName As String = block_name_value.SelectedItem.BlockName
        Dim tempBlkPath As String = block_path_string.Content
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        Dim CaseIndx As Int16 = CaseCondiction(blkName, ZcDoc, ZcCurDb, tempBlkPath)
        '判断当前名字的块属于存在还是不存在的block，以区分操作
        Dim objID As New ObjectId
        Select Case CaseIndx
            Case 1
                Dim continueCmd As Windows.Forms.DialogResult = ReDefineOrNot(blkName)
                '判断是穿过containueCmd文件名将被重定义还是选择其他文件名，输入yes为重定义，输入no为选择
                If continueCmd = Windows.Forms.DialogResult.Yes Then
                    objID = DefineDWGBlock(tempBlkPath, blkName)
                ElseIf continueCmd = Windows.Forms.DialogResult.No Then
                    objID = GetExistedEntID(blkName)
                End If
            Case 2
                '根据PATH定义新块
                objID = DefineDWGBlock(tempBlkPath, blkName)
            Case 3
                objID = GetExistedEntID(blkName)
            Case Else
                ZcDoc.Editor.WriteMessage(FromZRX.LoadRes(326, "Error!"))
                Return
        End Select
        If objID <> Nothing Then
            '定义已有块插入
            InsertedBlockID = InsertBlockToDocument(objID)
        End If
        If InsertedBlockID <> Nothing Then
            ComOpara(ZcDoc, InsertedBlockID)
        End If
    End Sub
    ''' <summary>
    ''' Shows a Yes/No/Cancel box owned by the dialog and returns the DialogResult as Object. The
    ''' callers compare it with Yes and No.
    ''' </summary>
    Private Function ReDefineOrNot(ByVal EntName) As Object
        Dim btn As Windows.Forms.MessageBoxButtons = Windows.Forms.MessageBoxButtons.YesNoCancel
        Dim createOrNot As String
        createOrNot = EntName & " " & FromZRX.LoadRes(328, "is already defined.") & vbNewLine & FromZRX.LoadRes(329, "Do you want to re-define it?")
        Dim dr As Windows.Forms.DialogResult
        dr = MessageBox.Show(Me, createOrNot, "ZALDELIX", btn)
        Return dr
    End Function
    ''' <summary>
    ''' Returns 1 when a path is given and the name is already in the block table, 2 when a path is
    ''' given and the name is new, and 3 when there is no path, so the existing definition is used.
    ''' For xrefs the path is tempXrefPath only while the browsed name is selected.
    ''' </summary>
    Private Function CaseCondiction(ByVal EntName As String, ByVal ZcDoc As Document, ByVal ZcCurDb As Database, ByVal EntPath As String) As Object
        ' Xrefs are also block table records, so an attached xref name counts as existing in the
        ' Has test. The transaction only reads and is never committed.
        Dim CaseIndx As Int16
        Using ZcDoc.LockDocument()
            '锁定当前文档
            Using trans As Transaction = ZcCurDb.TransactionManager.StartTransaction
                Dim blockTable As BlockTable = trans.GetObject(ZcCurDb.BlockTableId, OpenMode.ForRead)
                If EntPath <> "" Then
                    '根据PATH定义块
                    If blockTable.Has(EntName) Then
                        CaseIndx = 1
                    Else
                        CaseIndx = 2
                    End If
                Else
                    CaseIndx = 3
                End If
                Return CaseIndx
            End Using
        End Using
    End Function
    ''' <summary>
    ''' The tile size is the X and Y extent of the user's enlarged rectangle, or of the sample's
    ''' unrotated bounds if none was drawn. The area is the X and Y extent of HatchBoundExts. Each
    ''' count gets two extra rows or columns. For example, a 100×50 area with 10×10 tiles gives 12
    ''' columns and 7 rows, 84 copies, and no prompt. A 200×200 area gives 22×22 = 484, which
    ''' exceeds 320, so the user must confirm. The function returns False only when that
    ''' confirmation is not "Yes".
    ''' </summary>
    Private Function MoveAndArrayObject(ByVal PurpleMin As Point3d, ByVal PurpleMax As Point3d, ByVal ZcDoc As Document, ByVal InsertedBlockID As ObjectId) As Boolean
        '移动和阵列块的操作
        Dim width As Double
        Dim height As Double
        Dim blkMinWpt As Point3d
        Dim blkMaxWpt As Point3d
        Dim areaWidth As Double
        Dim areaHeight As Double
        Dim ColNum As Integer
        Dim RowNum As Integer
        Dim YorN As String
        ' customiseBlockBounds stays at its default when the user accepts the magenta rectangle
        ' with Enter, so the sample's bounds are used instead.
        If Not customiseBlockBounds = Nothing Then
            Dim minPt As Point3d = customiseBlockBounds.MinPoint
            Dim minPt0 As New Point3d(minPt.X, customiseBlockBounds.MinPoint.Y, 0)
            Dim maxPt As Point3d = customiseBlockBounds.MaxPoint
            Dim maxPt0 As New Point3d(maxPt.X, customiseBlockBounds.MaxPoint.Y, 0)
            width = maxPt0.X - minPt0.X
            height = maxPt0.Y - minPt0.Y
        Else
            Dim minPt As Point3d = entOrgBounds.MinPoint
            Dim minPt0 As New Point3d(minPt.X, entOrgBounds.MinPoint.Y, 0)
            Dim maxPt As Point3d = entOrgBounds.MaxPoint
            Dim maxPt0 As New Point3d(maxPt.X, entOrgBounds.MaxPoint.Y, 0)
            width = maxPt0.X - minPt0.X
            height = maxPt0.Y - minPt0.Y
        End If
        blkMaxWpt = New Point3d(HatchBoundExts.MaxPoint.X, HatchBoundExts.MaxPoint.Y, HatchBoundExts.MaxPoint.Z)
        blkMinWpt = New Point3d(HatchBoundExts.MinPoint.X, HatchBoundExts.MinPoint.Y, HatchBoundExts.MinPoint.Z)
        areaWidth = blkMaxWpt.X - blkMinWpt.X
        areaHeight = blkMaxWpt.Y - blkMinWpt.Y
        ' Assigning a Double to an Integer rounds to the nearest value, with halves going to even.
        ' An area of 45 with tiles of 10 gives 4.5 + 2 = 6.5, which becomes 6 rows.
        RowNum = areaHeight / height + 2
        ColNum = areaWidth / width + 2
        If RowNum * ColNum > 320 Then
            ZcDoc.Editor.WriteMessage(FromZRX.LoadRes(330, "hatch object is very small in relation to the boundary data.") & vbNewLine & FromZRX.LoadRes(331, "The operation may take a while to complete."))
            Dim keywOptions2 As New PromptKeywordOptions("")
            keywOptions2.Message = vbNewLine + FromZRX.LoadRes(332, "Are you sure you want to do this?")
            keywOptions2.Keywords.Add("Yes", FromZRX.LoadRes(315, "Yes"))
            keywOptions2.Keywords.Add("No", FromZRX.LoadRes(316, "No"))
            keywOptions2.Keywords.Default = "Yes"
            keywOptions2.AllowNone = True
            Dim result1 As PromptResult = ZcDoc.Editor.GetKeywords(keywOptions2)
            YorN = result1.StringResult
            ' Only the exact keyword "Yes" goes ahead. Any other result returns False, and
            ' ComOpara then erases the boundary.
            If YorN = "Yes" Then
                MoveObject_Module.MoveObject(InsertedBlockID, blkMinWpt, PurpleMin, PurpleMax, width, height, entRotationAng)
                ' The UCS is set to World again between the move and the array, so ArrayObject
                ' always starts from world coordinates.
                ZcDoc.Editor.CurrentUserCoordinateSystem = Matrix3d.Identity
                ArrayObject_Module.ArrayObject(entRotationAng, InsertedBlockID, width, height, RowNum, ColNum)
            Else
                Return False
            End If
        Else
            MoveObject_Module.MoveObject(InsertedBlockID, blkMinWpt, PurpleMin, PurpleMax, width, height, entRotationAng)
            ZcDoc.Editor.CurrentUserCoordinateSystem = Matrix3d.Identity
            ArrayObject_Module.ArrayObject(entRotationAng, InsertedBlockID, width, height, RowNum, ColNum)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Makes sure the boundary is a polyline of straight segments and returns its vertices through
    ''' plEntPts. A polyline of lines only is kept, with its vertices copied. Any other polyline
    ''' gets a point list from GetBoundPts_Module.GetBoundPts, is erased, and is replaced by a
    ''' closed red polyline through those points, keeping only X and Y and using zero bulges.
    ''' NewBoundPlineID points to whichever polyline survives.
    ''' </summary>
    Private Sub GetNewBoundID(ByVal HatchBoundPlineID As ObjectId, ByRef plEntPts As Point3dCollection, ByRef NewBoundPlineID As ObjectId)
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDB As Database = ZcDoc.Database
        Dim ZcEd As Editor = ZcDoc.Editor
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDB.TransactionManager.StartTransaction
                Dim boundrypolyline As Polyline = trans.GetObject(HatchBoundPlineID, OpenMode.ForWrite)
                If boundrypolyline.IsOnlyLines Then
                    For n = 0 To boundrypolyline.NumberOfVertices - 1
                        Dim vert As Point3d = boundrypolyline.GetPoint3dAt(n)
                        plEntPts.Add(vert)
                    Next
                    NewBoundPlineID = HatchBoundPlineID
                Else
                    ' plEntPts is ByRef and is replaced here by a new collection, so the caller's
                    ' variable ends up referring to the returned points.
                    plEntPts = GetBoundPts_Module.GetBoundPts(boundrypolyline)
                    boundrypolyline.Erase()
                    Dim currSpace As BlockTableRecord = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                    Dim bounderypolyline As New Polyline
                    Dim ix As Integer = 0
                    For Each objpt In plEntPts
                        Dim pt As Point3d = objpt
                        bounderypolyline.AddVertexAt(ix, New Point2d(pt.X, pt.Y), 0, 0, 0)
                        ix += 1
                    Next
                    bounderypolyline.Closed = True
                    bounderypolyline.ColorIndex = 1
                    NewBoundPlineID = currSpace.AppendEntity(bounderypolyline)
                    trans.AddNewlyCreatedDBObject(bounderypolyline, True)
                End If
                trans.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Hides the entity and commits at once, so the change takes effect even while the caller
    ''' continues with other transactions.
    ''' </summary>
    Private Sub HideBlock(ByVal InsertedBlockID As ObjectId)
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDB As Database = ZcDoc.Database
        Dim ZcEd As Editor = ZcDoc.Editor
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDB.TransactionManager.StartTransaction
                Dim InsertedBlockRef As Entity = trans.GetObject(InsertedBlockID, OpenMode.ForWrite)
                InsertedBlockRef.Visible = False
                trans.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Opens its own lock and transaction, so it can be called from inside another open
    ''' transaction, as the placement loops do.
    ''' </summary>
    Private Sub DeleteBlock(ByVal InsertedBlockID As ObjectId)
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDB As Database = ZcDoc.Database
        Dim ZcEd As Editor = ZcDoc.Editor
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDB.TransactionManager.StartTransaction
                Dim InsertedBlockRef As Entity = trans.GetObject(InsertedBlockID, OpenMode.ForWrite)
                InsertedBlockRef.Erase()
                trans.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Null or invalid ids are ignored, for example PurpleId before any rectangle exists. The
    ''' transaction commits only when the erase happened; otherwise it is disposed without a commit.
    ''' </summary>
    Public Sub DeleteLastObject(ByVal id As ObjectId)
        If Not id.IsValid Then
            Exit Sub
        End If
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDB As Database = ZcDoc.Database
        Dim ZcEd As Editor = ZcDoc.Editor
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDB.TransactionManager.StartTransaction
                If id.IsValid Then
                    Dim ent As Entity = trans.GetObject(id, OpenMode.ForWrite)
                    ent.Erase()
                    trans.Commit()
                End If
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Loops until the user accepts a window. Escape at either corner sets exitFlag and returns.
    ''' Enter at the first corner keeps the current rectangle. Two corners are accepted only if the
    ''' new window contains the old one in X and Y. For example, with an old rectangle of
    ''' (0,0)-(10,5), corners (-2,-1) and (12,6) are accepted, while (1,-1) fails because the
    ''' minimum X stays 0. On success the rectangle is redrawn, PurpleMin and PurpleMax are updated
    ''' in UCS, and customiseBlockBounds is set for MoveAndArrayObject.
    ''' </summary>
    Public Sub ChangePurpleSizes(ByRef PurpleMin As Point3d, ByRef PurpleMax As Point3d, ByRef exitFlag As Boolean, ByRef PurpleId As ObjectId)
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim completeFlag As Boolean = False
        Dim PurpleMinwp As Point3d = PurpleMin
        Dim PurpleMaxwp As Point3d = PurpleMax
        Dim SecPt As Point3d
        Do
            Dim ppo As New PromptPointOptions("")
            ppo.Message = vbNewLine & FromZRX.LoadRes(333, "Specify the first corner <magenta rectang>: ")
            ppo.AllowNone = True
            Dim ppr As PromptPointResult = ZcDoc.Editor.GetPoint(ppo)
            If ppr.Status = PromptStatus.Cancel Then
                exitFlag = True
                Return
            ElseIf ppr.Status = PromptStatus.OK Then
                exitFlag = False
                Dim fstPt As Point3d = ppr.Value
                ZcDoc.Editor.WriteMessage(" " & FromZRX.LoadRes(334, "Other corner:") & vbNewLine)
                Dim tempTt As New UCSGetCornerHelper(fstPt)
                Dim fDrag As PromptResult = ZcDoc.Editor.Drag(tempTt)
                If fDrag.Status = PromptStatus.Cancel Then
                    exitFlag = True
                    Return
                ElseIf fDrag.Status = PromptStatus.OK Then
                    ' The drag point is converted with the inverse UCS so it is in the same UCS
                    ' frame as fstPt from GetPoint.
                    SecPt = tempTt._curPt.TransformBy(Application.DocumentManager.MdiActiveDocument.Editor.CurrentUserCoordinateSystem.Inverse)
                End If
                ' If the drag ends with a status other than OK or Cancel, SecPt keeps its previous
                ' value, which is the default origin on the first pass.
                Dim minPoint As New Point3d(Math.Min(fstPt.X, SecPt.X), Math.Min(fstPt.Y, SecPt.Y), Math.Min(fstPt.Z, SecPt.Z))
                Dim maxPoint As New Point3d(Math.Max(fstPt.X, SecPt.X), Math.Max(fstPt.Y, SecPt.Y), Math.Max(fstPt.Z, SecPt.Z))
                Dim inMinx As Double = Math.Min(minPoint.X, PurpleMinwp.X)
                Dim inMiny As Double = Math.Min(minPoint.Y, PurpleMinwp.Y)
                Dim inMaxx As Double = Math.Max(maxPoint.X, PurpleMaxwp.X)
                Dim inMaxy As Double = Math.Max(maxPoint.Y, PurpleMaxwp.Y)
                Dim flagForminPt As Boolean = False
                Dim flagFormaxPt As Boolean = False
                ' Math.Min and Math.Max return one of their inputs, so exact Double equality
                ' works. Each test passes only when the new corner is at or beyond the old one on
                ' both axes.
                If (inMinx = minPoint.X And inMiny = minPoint.Y) Then
                    flagForminPt = True
                End If
                If (inMaxx = maxPoint.X And inMaxy = maxPoint.Y) Then
                    flagFormaxPt = True
                End If
                If flagForminPt And flagFormaxPt Then
                    DeleteLastObject(PurpleId)
                    Dim dbs As Database = ZcDoc.Database
                    ' The two missing corners are built in UCS and all four are moved to WCS. Only
                    ' their X and Y go into the polyline.
                    Dim pt3 As New Point3d(SecPt.X, fstPt.Y, 0)
                    Dim pt4 As New Point3d(fstPt.X, SecPt.Y, 0)
                    Dim tPt1 = fstPt.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem)
                    Dim tPt2 = pt3.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem)
                    Dim tPt3 = SecPt.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem)
                    Dim tPt4 = pt4.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem)
                    Using ZcDoc.LockDocument
                        Using trans As Transaction = dbs.TransactionManager.StartTransaction
                            Dim blkTblRcd As BlockTableRecord = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                            Dim pline As New Polyline
                            pline.SetDatabaseDefaults()
                            PurpleId = blkTblRcd.AppendEntity(pline)
                            trans.AddNewlyCreatedDBObject(pline, True)
                            pline.AddVertexAt(0, New Point2d(tPt1.X, tPt1.Y), 0, 0, 0)
                            pline.AddVertexAt(1, New Point2d(tPt2.X, tPt2.Y), 0, 0, 0)
                            pline.AddVertexAt(2, New Point2d(tPt3.X, tPt3.Y), 0, 0, 0)
                            pline.AddVertexAt(3, New Point2d(tPt4.X, tPt4.Y), 0, 0, 0)
                            pline.Closed = True
                            pline.ColorIndex = 6
                            ' These extents are in UCS. MoveAndArrayObject takes only their width
                            ' and height, and ComOpara converts PurpleMin and PurpleMax back to
                            ' WCS itself.
                            Dim bounderyExts As New Extents3d(minPoint, maxPoint)
                            PurpleMin = bounderyExts.MinPoint
                            PurpleMax = bounderyExts.MaxPoint
                            customiseBlockBounds = bounderyExts
                            trans.Commit()
                        End Using
                    End Using
                    completeFlag = True
                Else
                    completeFlag = False
                    ZcDoc.Editor.WriteMessage(vbNewLine & FromZRX.LoadRes(335, "*Invalid* Window must fully contain the block.") & vbNewLine)
                End If
            ElseIf ppr.Status = PromptStatus.None Then
                exitFlag = False
                completeFlag = True
            End If
        Loop Until completeFlag = True
    End Sub
    ''' <summary>
    ''' Draws a closed magenta rectangle through the four corners of entOrgBounds, each rotated
    ''' about InsertPoint by entRotationAng so it follows the rotated sample. It returns, as Object,
    ''' a two-element array of the rotated min and max corners in WCS. For example, bounds
    ''' (0,0)-(4,2) with insertion at the origin and 90° give pt1 (0,0) and pt3 (-2,4).
    ''' </summary>
    Public Function DrawPurpleObject(ByRef PurpleId As ObjectId)
        Dim minPt As Point3d = entOrgBounds.MinPoint
        Dim vertPt1 As New Point3d(minPt.X, entOrgBounds.MinPoint.Y, entOrgBounds.MinPoint.Z)
        Dim vertPt3 As New Point3d(entOrgBounds.MaxPoint.X, entOrgBounds.MaxPoint.Y, entOrgBounds.MaxPoint.Z)
        ' pt2 and pt4 get Z = 0 while pt1 and pt3 keep the bounds' Z. Only X and Y go into the
        ' polyline, so the Z values have no effect.
        Dim vertPt2 As New Point3d(vertPt3.X, vertPt1.Y, 0)
        Dim vertPt4 As New Point3d(vertPt1.X, vertPt3.Y, 0)
        Dim pt1 As Point3d = vertPt1.TransformBy(Matrix3d.Rotation(entRotationAng, Vector3d.ZAxis, InsertPoint))
        Dim pt2 As Point3d = vertPt2.TransformBy(Matrix3d.Rotation(entRotationAng, Vector3d.ZAxis, InsertPoint))
        Dim pt3 As Point3d = vertPt3.TransformBy(Matrix3d.Rotation(entRotationAng, Vector3d.ZAxis, InsertPoint))
        Dim pt4 As Point3d = vertPt4.TransformBy(Matrix3d.Rotation(entRotationAng, Vector3d.ZAxis, InsertPoint))
        Dim plPts(1) As Point3d
        plPts(0) = pt1
        plPts(1) = pt3
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcDB As Database = ZcDoc.Database
        Using ZcDoc.LockDocument
            Using trans As Transaction = ZcDB.TransactionManager.StartTransaction
                Dim blkTblRcd As BlockTableRecord = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                Dim purplerect As New Polyline()
                purplerect.AddVertexAt(0, New Point2d(pt1.X, pt1.Y), 0, 0, 0)
                purplerect.AddVertexAt(1, New Point2d(pt2.X, pt2.Y), 0, 0, 0)
                purplerect.AddVertexAt(2, New Point2d(pt3.X, pt3.Y), 0, 0, 0)
                purplerect.AddVertexAt(3, New Point2d(pt4.X, pt4.Y), 0, 0, 0)
                purplerect.Closed = True
                purplerect.ColorIndex = 6
                PurpleId = blkTblRcd.AppendEntity(purplerect)
                trans.AddNewlyCreatedDBObject(purplerect, True)
                trans.Commit()
            End Using
        End Using
        Return plPts
    End Function
    ''' <summary>
    ''' Looks up the block table record by name through the indexer and returns its id as Object.
    ''' The transaction only reads and is not committed.
    ''' </summary>
    Private Function GetExistedEntID(ByVal EntName As String) As Object
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDb.TransactionManager.StartTransaction
                Dim blockTable As BlockTable = trans.GetObject(ZcCurDb.BlockTableId, OpenMode.ForRead)
                Dim blockTblId As BlockTableRecord = trans.GetObject(blockTable.Item(EntName), OpenMode.ForRead)
                Dim blockId As ObjectId = blockTblId.Id
                Return blockId
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Reads the DWG into a database built without a default drawing or document, then inserts it
    ''' into the current drawing as the block definition BlockName. It returns that record's id.
    ''' Passing True keeps the source database intact, and Using disposes it afterwards.
    ''' </summary>
    Private Function DefineDWGBlock(ByVal BlockPath As String, ByVal BlockName As String) As Object
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        Using Db As New Database(False, True)
            Db.ReadDwgFile(BlockPath, IO.FileShare.Read, True, "")
            Using ZcDoc.LockDocument()
                Dim id As ObjectId = ZcCurDb.Insert(BlockName, Db, True)
                Return id
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Builds the path stored in the xref from the path-type combo, then attaches or overlays the
    ''' file under XrefName. If neither radio button is checked, or the call throws, objID stays
    ''' null and the caller inserts nothing. Any exception is reported as the name being a standard
    ''' block already.
    ''' </summary>
    Private Function DefineDWGXref(ByVal XrefName As String) As Object
        Dim index As Integer
        Dim objID As New ObjectId
        Dim path As String = ""
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        index = xref_path_value.SelectedIndex
        If index = 0 Then
            path = tempXrefPath
        ElseIf index = 2 Then
            path = System.IO.Path.GetFileName(tempXrefPath)
        Else

            ' A relative path needs a saved drawing. If the database file name differs from
            ' DWGPREFIX plus DWGNAME, compared in upper case, the user is warned and the full path
            ' is used instead.
            If ZcCurDb.Filename.ToUpper <> System.IO.Path.Combine(Application.GetSystemVariable("DWGPREFIX"), Application.GetSystemVariable("DWGNAME")).ToUpper Then
                MsgBox(FromZRX.LoadRes(364, "Current drawing must be saved before attacthing an Xref with a relative path. The Xref will be assigned a Full path."), , FromZRX.LoadRes(370, "Super Hatch"))
                path = tempXrefPath

            Else
                Dim strAbs As String = ZcCurDb.Filename.ToUpper
                Dim strRel As String = tempXrefPath
                Dim uriAbs As Uri = New Uri(strAbs)
                Dim uriRel As Uri = New Uri(strRel)
                ' For a drawing at C:\P\A.DWG and an xref at C:\P\x\B.dwg, MakeRelativeUri gives
                ' "x/B.dwg", which becomes "x\B.dwg". A file in the same folder gives "B.dwg",
                ' which has no separator and becomes ".\B.dwg".
                path = uriAbs.MakeRelativeUri(uriRel).ToString.Replace("/", "\")
                If Not path.Contains("\") Then
                    path = ".\" + path
                End If

            End If
        End If
        Using ZcDoc.LockDocument()
            Try
                If attachement.IsChecked Then
                    objID = ZcCurDb.AttachXref(path, XrefName)
                ElseIf overlay.IsChecked Then
                    objID = ZcCurDb.OverlayXref(path, XrefName)
                End If
            Catch ex As System.Exception
                Dim errMsg As String = String.Format(FromZRX.LoadRes(369, "Error: {0} is already a standard block in the current drawing."), XrefName)
                MsgBox(errMsg, , FromZRX.LoadRes(370, "Super Hatch"))
            End Try
        End Using
        Return objID
    End Function
    ''' <summary>
    ''' Repeats while EntToDoc reports "No". A parameter list without exactly five entries means a
    ''' warning or a cancelled prompt, and YorN is set to "Yes" just to leave the loop.
    ''' InsertedXrefID stays null unless a placement was accepted.
    ''' </summary>
    Private Sub InsertXrefToDocument(ByRef InsertedXrefID As ObjectId, ByVal objID As ObjectId, ByVal mtx As Matrix3d)
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim xrefParam As List(Of Object)
        Do
            xrefParam = New List(Of Object)
            GetXrefParameters(ZcDoc.Editor, xrefParam, objID, mtx)
            If xrefParam.Count = 5 Then
                InsertedXrefID = EntToDoc(ZcDoc, objID, xrefParam, mtx)
            Else
                YorN = "Yes"
                Exit Do
            End If
        Loop While YorN = "No"
    End Sub
    ''' <summary>
    ''' Uses the same loop as the xref path. With the on-screen option the dialog closes first so
    ''' the user can drag in the drawing; otherwise the dialog fields are read. insertedBlockID is
    ''' reset on every pass, so a declined placement never leaks an erased id to ComOpara.
    ''' </summary>
    Private Function InsertBlockToDocument(ByVal objID As ObjectId) As ObjectId
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim insertedBlockID As New ObjectId
        Dim blkParam As List(Of Object)
        Do
            insertedBlockID = Nothing
            blkParam = New List(Of Object)
            If Block_Parameters_value.IsChecked Then
                Me.Close()
                '假如是在桌面操作
                GetBlockParameterFromCom(ZcDoc.Editor, blkParam, objID)
            Else
                GetBlockParameterFromDlg(ZcDoc.Editor, blkParam)
            End If
            If blkParam.Count = 5 Then
                insertedBlockID = EntToDoc(ZcDoc, objID, blkParam, Matrix3d.Identity)
            Else
                YorN = "Yes"
                Exit Do
            End If
        Loop While YorN = "No"
        Return insertedBlockID
    End Function
    ''' <summary>
    ''' entParam holds the point in UCS, the X, Y and Z scales, and the rotation in radians. The
    ''' reference is created at the point converted to WCS. Its bounds are captured before rotation
    ''' for DrawPurpleObject, and it is committed so the user can judge it. The result depends on
    ''' the answer: OK with "No" erases it, returns Nothing and lets the caller loop. Any other OK
    ''' answer keeps it, including free text, which AllowArbitraryInput permits. A status other than
    ''' OK sets YorN to "Cancel", erases the reference and returns Nothing, which ends the caller's
    ''' loop.
    ''' </summary>
    Private Function EntToDoc(ByVal ZcDoc As Document, ByVal objID As ObjectId, ByVal entParam As List(Of Object), ByVal mtx As Matrix3d)
        Dim objintId As ObjectId = Nothing
        Using ZcDoc.LockDocument
            Using trans As Transaction = ZcDoc.Database.TransactionManager.StartTransaction
                Dim blkTblRcd As BlockTableRecord = trans.GetObject(HostApplicationServices.WorkingDatabase.CurrentSpaceId, OpenMode.ForWrite)
                Dim ort As Point3d = entParam(0)
                ort = ort.TransformBy(ZcDoc.Editor.CurrentUserCoordinateSystem)
                Dim blkRef As New BlockReference(ort, objID)
                blkRef.ScaleFactors = New Scale3d(CDbl(entParam(1)), CDbl(entParam(2)), CDbl(entParam(3)))
                entOrgBounds = blkRef.Bounds.GetValueOrDefault()
                blkRef.Rotation = CDbl(entParam(4))
                objintId = blkTblRcd.AppendEntity(blkRef)
                trans.AddNewlyCreatedDBObject(blkRef, True)
                trans.Commit()
                entRotationAng = blkRef.Rotation
                InsertPoint = blkRef.Position
                'Prompt for keyword input, Yes, No 
                Dim keywOptions2 As New PromptKeywordOptions("")
                keywOptions2.Message = vbNewLine + FromZRX.LoadRes(314, "Is the placement acceptable? ")
                keywOptions2.Keywords.Add("Yes", FromZRX.LoadRes(315, "Yes"))
                keywOptions2.Keywords.Add("No", FromZRX.LoadRes(316, "No"))
                keywOptions2.Keywords.Default = "Yes"
                keywOptions2.AllowArbitraryInput = True
                keywOptions2.AppendKeywordsToMessage = True
                keywOptions2.AllowNone = True
                Dim result2 As PromptResult = ZcDoc.Editor.GetKeywords(keywOptions2)
                ' The enum is compared through its name, so this is the same as testing for
                ' PromptStatus.OK.
                If result2.Status.ToString = "OK" Then
                    YorN = result2.StringResult
                    If YorN = "No" Then
                        '删除刚才插入的块
                        DeleteBlock(objintId)
                        Return Nothing
                    End If
                Else
                    YorN = "Cancel"
                    DeleteBlock(objintId)
                    Return Nothing
                End If
            End Using
        End Using
        Return objintId
    End Function
    ''' <summary>
    ''' Fills blockParam step by step: the dragged point in UCS, the same scale three times, then
    ''' the angle. A cancel at any prompt stops early, leaving 1 or 4 entries, which
    ''' InsertBlockToDocument treats as failure. The drag runs inside a transaction that
    ''' BlockPreviewHelper receives to draw the preview.
    ''' </summary>
    Private Sub GetBlockParameterFromCom(ByVal ZcEd As Editor, ByRef blockParam As List(Of Object), ByVal objID As ObjectId)
        Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ZcCurDb As Database = ZcDoc.Database
        Using ZcDoc.LockDocument()
            Using trans As Transaction = ZcCurDb.TransactionManager.StartTransaction
                ZcEd.WriteMessage(vbNewLine & FromZRX.LoadRes(322, "Specify insertion point:"))
                Dim bphj As New BlockPreviewHelper(objID, Matrix3d.Identity, trans)
                Dim pj = ZcEd.Drag(bphj)
                trans.Commit()
                If pj.Status = PromptStatus.OK Then
                    ' The drag helper's point is converted to UCS because EntToDoc converts
                    ' entParam(0) from UCS back to WCS.
                    blockParam.Add(bphj._curPt.TransformBy(ZcEd.CurrentUserCoordinateSystem.Inverse))
                Else
                    Exit Sub
                End If
            End Using
        End Using
        Dim pdo As New PromptDoubleOptions(vbNewLine & FromZRX.LoadRes(361, "Specify scale factor:"))
        pdo.DefaultValue = 1
        pdo.AllowZero = False
        Dim pdr As PromptDoubleResult = ZcEd.GetDouble(pdo)
        If pdr.Status = PromptStatus.OK Then
            blockParam.Add(pdr.Value)
            blockParam.Add(pdr.Value)
            blockParam.Add(pdr.Value)
            Dim pao As New PromptAngleOptions(vbNewLine & FromZRX.LoadRes(336, "Rotation angle for block:"))
            pao.DefaultValue = 0
            Dim par As PromptDoubleResult = ZcEd.GetAngle(pao)
            If par.Status = PromptStatus.OK Then
                blockParam.Add(par.Value)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows Message with only an OK button, owned by the dialog, which stays open so the user can
    ''' correct the field.
    ''' </summary>
    Private Sub WarningBox(ByVal Message As String)
        Dim btn As Windows.Forms.MessageBoxButtons = Windows.Forms.MessageBoxButtons.OK
        Dim dr As Windows.Forms.DialogResult
        dr = MessageBox.Show(Me, Message, "ZALDELIX", btn)
        If dr = Windows.Forms.DialogResult.Yes Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Checks the fields in order and shows only the first failure, leaving the list empty.
    ''' IsNumeric runs before the zero test, so CDbl never sees invalid text. On success it adds the
    ''' point, the X scale text three times and the angle in radians, then closes the dialog. Y and
    ''' Z scale fields are never read, matching their permanently disabled state.
    ''' </summary>
    Private Sub GetBlockParameterFromDlg(ByVal ZcEd As Editor, ByRef blockParam As List(Of Object))
        '获取块插入参数
        If (Not IsNumeric(x_block_value.Text)) Then
            Dim warningMess As String = FromZRX.LoadRes(317, "Invalid X-coordinate value.")
            WarningBox(warningMess)
        ElseIf (Not IsNumeric(y_block_value.Text)) Then
            Dim warningMess As String = FromZRX.LoadRes(318, "Invalid Y-coordinate value.")
            WarningBox(warningMess)
        ElseIf (Not IsNumeric(z_block_value.Text)) Then
            Dim warningMess As String = FromZRX.LoadRes(319, "Invalid Z-coordinate value.")
            WarningBox(warningMess)
        ElseIf (Not IsNumeric(x_block_scale_value.Text)) Then
            Dim warningMess As String = FromZRX.LoadRes(320, "Invalid scale value.")
            WarningBox(warningMess)
        ElseIf (Not IsNumeric(block_angle_value.Text)) Then
            Dim warningMess As String = FromZRX.LoadRes(321, "Invalid rotation value.")
            WarningBox(warningMess)
        ElseIf CDbl(x_block_scale_value.Text) = 0 Then
            Dim warningMess As String = FromZRX.LoadRes(320, "Invalid scale value.")
            WarningBox(warningMess)
        Else
            blockParam.Add(New Point3d(x_block_value.Text, y_block_value.Text, z_block_value.Text))
            ' The scale goes in as text; EntToDoc converts it with CDbl when it builds Scale3d.
            blockParam.Add(x_block_scale_value.Text)
            blockParam.Add(x_block_scale_value.Text)
            blockParam.Add(x_block_scale_value.Text)
            Dim blkAng As Double = block_angle_value.Text
            blockParam.Add(Math.PI * blkAng / 180.0)
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Uses the same counter scheme as GetImageParameters: typed values must all validate before
    ''' the dialog closes and prompts start. Results are added only at the end, in the order point,
    ''' X scale, Y scale, Z scale, angle in radians, so any failure leaves the list empty. On
    ''' screen, X is prompted, Y is prompted with X as its default value, and Z is fixed at 1.0.
    ''' </summary>
    Private Sub GetXrefParameters(ByVal ZcEd As Editor, ByRef xrefParam As List(Of Object), ByVal objID As ObjectId, ByVal mtx As Matrix3d)
        Dim pt As Point3d = New Point3d()
        Dim ang As Double
        Dim Scales As New List(Of Double)
        Dim counter1 As Int16 = 0
        Dim counter2 As Int16 = 0
        If xref_point_onScreen.IsChecked = False Then
            'check Insert point value
            counter1 += 1
            If (Not IsNumeric(x_xref_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(317, "Invalid X-coordinate value.")
                WarningBox(warningMess)
            ElseIf (Not IsNumeric(y_xref_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(318, "Invalid Y-coordinate value.")
                WarningBox(warningMess)
            ElseIf (Not IsNumeric(z_xref_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(319, "Invalid Z-coordinate value.")
                WarningBox(warningMess)
            Else
                pt = New Point3d(x_xref_value.Text, y_xref_value.Text, z_xref_value.Text)
                counter2 += 1
            End If
        End If
        If xref_scale_onScreen.IsChecked = False Then
            'check scale value
            counter1 += 1
            ' Or evaluates every operand, which is harmless since IsNumeric does not throw. CDbl
            ' on the next condition runs only after all three texts are numeric.
            If Not IsNumeric(x_xref_scale_value.Text) Or Not IsNumeric(y_xref_scale_value.Text) Or Not IsNumeric(z_xref_scale_value.Text) Then
                Dim warningMess As String = FromZRX.LoadRes(320, "Invalid scale value.")
                WarningBox(warningMess)
            ElseIf CDbl(x_xref_scale_value.Text) = 0 Or CDbl(y_xref_scale_value.Text) = 0 Or CDbl(z_xref_scale_value.Text) = 0 Then
                Dim warningMess As String = FromZRX.LoadRes(320, "Invalid scale value.")
                WarningBox(warningMess)
            Else
                Scales.Add(CDbl(x_xref_scale_value.Text))
                Scales.Add(CDbl(y_xref_scale_value.Text))
                Scales.Add(CDbl(z_xref_scale_value.Text))
                counter2 += 1
            End If
        End If
        If xref_angle_onScreen.IsChecked = False Then
            'check angle value
            counter1 += 1
            If (Not IsNumeric(xref_angle_value.Text)) Then
                Dim warningMess As String = FromZRX.LoadRes(321, "Invalid rotation value.")
                WarningBox(warningMess)
            Else
                ang = xref_angle_value.Text
                ang = Math.PI * ang / 180.0
                counter2 += 1
            End If
        End If
        If counter1 = counter2 Then
            '明白此处需要使用用户坐标系
            Me.Close()
            If xref_point_onScreen.IsChecked Then
                'prompt for point
                Dim ZcDoc As Document = Application.DocumentManager.MdiActiveDocument
                Dim ZcCurDb As Database = ZcDoc.Database
                Using ZcDoc.LockDocument()
                    Using trans As Transaction = ZcCurDb.TransactionManager.StartTransaction
                        ZcEd.WriteMessage(vbNewLine & FromZRX.LoadRes(322, "Specify insertion point:"))
                        ' The preview receives mtx, computed from the xref file, and the open
                        ' transaction; the picked point is then converted to UCS for EntToDoc.
                        Dim bphj As New BlockPreviewHelper(objID, mtx, trans)
                        Dim pj = ZcEd.Drag(bphj)
                        trans.Commit()
                        If pj.Status = PromptStatus.OK Then
                            pt = bphj._curPt.TransformBy(ZcEd.CurrentUserCoordinateSystem.Inverse)
                        Else
                            Exit Sub
                        End If
                    End Using
                End Using
            End If
            If xref_scale_onScreen.IsChecked Then
                'prompt for scale factors
                Dim pdo As New PromptDoubleOptions(vbNewLine & FromZRX.LoadRes(323, "Specify X scale factor:"))
                pdo.DefaultValue = 1.0
                pdo.AllowZero = False
                Dim pdr As PromptDoubleResult = ZcEd.GetDouble(pdo)
                If pdr.Status = PromptStatus.OK Then
                    Scales.Add(pdr.Value)
                Else
                    Exit Sub
                End If
                Dim pdo1 As New PromptDoubleOptions(vbNewLine & FromZRX.LoadRes(337, "Specify Y scale factor<use X scale factor>:"))
                pdo1.DefaultValue = Scales(0)
                pdo1.AllowZero = False
                Dim pdr1 As PromptDoubleResult = ZcEd.GetDouble(pdo1)
                If pdr1.Status = PromptStatus.OK Then
                    Scales.Add(pdr1.Value)
                Else
                    Exit Sub
                End If
                Scales.Add(1.0)

            End If
            If xref_angle_onScreen.IsChecked Then
                Dim pao As New PromptAngleOptions(vbNewLine & FromZRX.LoadRes(338, "Rotation angle for xref:"))
                pao.DefaultValue = 0
                Dim par As PromptDoubleResult = ZcEd.GetAngle(pao)
                If par.Status = PromptStatus.OK Then
                    ang = par.Value
                Else
                    Exit Sub
                End If
            End If
            xrefParam.Add(pt)
            xrefParam.Add(Scales.Item(0))
            xrefParam.Add(Scales.Item(1))
            xrefParam.Add(Scales.Item(2))
            xrefParam.Add(ang)
        End If
    End Sub
    ''' <summary>
    ''' Starts the block tab in on-screen mode with the fields disabled. Assigning 0 or 1 to Text
    ''' stores "0" or "1". These values apply only after the user unticks the option.
    ''' </summary>
    Private Sub InitControlBlock()
        Block_Parameters_value.IsChecked = True
        x_block_value.IsEnabled = False
        y_block_value.IsEnabled = False
        z_block_value.IsEnabled = False
        x_block_scale_value.IsEnabled = False
        y_block_scale_value.IsEnabled = False
        z_block_scale_value.IsEnabled = False
        block_angle_value.IsEnabled = False
        x_block_value.Text = 0
        y_block_value.Text = 0
        z_block_value.Text = 0
        x_block_scale_value.Text = 1
        block_angle_value.Text = 0
    End Sub
    ''' <summary>
    ''' Defaults: every xref value on screen, attach mode and full path. Assigning 0.0 and 1.0 to
    ''' Text stores "0" and "1".
    ''' </summary>
    Private Sub InitControlXref()
        xref_angle_onScreen.IsChecked = True
        xref_angle_value.IsEnabled = False
        xref_angle_value.Text = 0
        xref_point_onScreen.IsChecked = True
        x_xref_value.IsEnabled = False
        y_xref_value.IsEnabled = False
        z_xref_value.IsEnabled = False
        x_xref_value.Text = 0.0
        y_xref_value.Text = 0.0
        z_xref_value.Text = 0.0
        xref_scale_onScreen.IsChecked = True
        x_xref_scale_value.IsEnabled = False
        y_xref_scale_value.IsEnabled = False
        z_xref_scale_value.IsEnabled = False
        x_xref_scale_value.Text = 1.0
        y_xref_scale_value.Text = 1.0
        z_xref_scale_value.Text = 1.0
        attachement.IsChecked = True
        xref_path_value.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Defaults: every image value on screen, with a single scale field because images take one
    ''' uniform scale.
    ''' </summary>
    Private Sub InitControlImage()
        image_angle_onScreen.IsChecked = True
        image_angle_value.IsEnabled = False
        image_angle_value.Text = 0
        image_point_onScreen.IsChecked = True
        x_image_value.IsEnabled = False
        y_image_value.IsEnabled = False
        z_image_value.IsEnabled = False
        x_image_value.Text = 0.0
        y_image_value.Text = 0.0
        z_image_value.Text = 0.0
        image_scale_onScreen.IsChecked = True
        x_image_scale_value.IsEnabled = False
        x_image_scale_value.Text = 1.0
        image_path_value.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Y and Z scale stay disabled in both states because GetBlockParameterFromDlg applies the X
    ''' scale to all three axes.
    ''' </summary>
    Private Sub Block_Parameters_value_Click(sender As Object, e As RoutedEventArgs) Handles Block_Parameters_value.Click
        If Block_Parameters_value.IsChecked Then
            x_block_value.IsEnabled = False
            y_block_value.IsEnabled = False
            z_block_value.IsEnabled = False
            x_block_scale_value.IsEnabled = False
            y_block_scale_value.IsEnabled = False
            z_block_scale_value.IsEnabled = False
            block_angle_value.IsEnabled = False
        Else
            x_block_value.IsEnabled = True
            y_block_value.IsEnabled = True
            z_block_value.IsEnabled = True
            x_block_scale_value.IsEnabled = True
            y_block_scale_value.IsEnabled = False
            z_block_scale_value.IsEnabled = False
            block_angle_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Fields are enabled only when the on-screen option is cleared, the same condition under which
    ''' GetXrefParameters reads them.
    ''' </summary>
    Private Sub xref_point_onScreen_Click(sender As Object, e As RoutedEventArgs) Handles xref_point_onScreen.Click
        If xref_point_onScreen.IsChecked Then
            x_xref_value.IsEnabled = False
            y_xref_value.IsEnabled = False
            z_xref_value.IsEnabled = False
        Else
            x_xref_value.IsEnabled = True
            y_xref_value.IsEnabled = True
            z_xref_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' All three scale boxes follow the option, since the xref path reads separate X, Y and Z
    ''' scales.
    ''' </summary>
    Private Sub xref_scale_onScreen_Click(sender As Object, e As RoutedEventArgs) Handles xref_scale_onScreen.Click
        If xref_scale_onScreen.IsChecked Then
            x_xref_scale_value.IsEnabled = False
            y_xref_scale_value.IsEnabled = False
            z_xref_scale_value.IsEnabled = False
        Else
            x_xref_scale_value.IsEnabled = True
            y_xref_scale_value.IsEnabled = True
            z_xref_scale_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' The typed angle is in degrees; GetXrefParameters converts it to radians.
    ''' </summary>
    Private Sub xref_angle_onScreen_Click(sender As Object, e As RoutedEventArgs) Handles xref_angle_onScreen.Click
        If xref_angle_onScreen.IsChecked Then
            xref_angle_value.IsEnabled = False
        Else
            xref_angle_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Fills the path label only while the selected name equals the last browsed block name.
    ''' OkMainBlockFunc reads that label, so this choice decides whether the block is defined from
    ''' the file or taken from the drawing. A -1 index, such as while the list is being changed,
    ''' leaves the label as it is.
    ''' </summary>
    Private Sub SelectedItemChanged(ByVal sender As Object, ByVal e As Controls.SelectionChangedEventArgs) Handles block_name_value.SelectionChanged
        '块插入文件路径在combobox的值发生变化时，与tempBlockPath进行对比，变化不同则路径框清空
        If Not block_name_value.SelectedIndex = -1 Then
            If block_name_value.SelectedItem.BlockName = tempBlockName Then
                block_path_string.Content = tempBlockPath
            Else
                block_path_string.Content = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Escape closes the dialog from any control without running the insertion.
    ''' </summary>
    Private Sub MainDlg_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        'Close the window if the escape key is pressed
        If e.Key = System.Windows.Input.Key.Escape Then
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' Closes without setting LASTTAB; only ok_Click records the tab.
    ''' </summary>
    Private Sub cancelBtn_Click(sender As Object, e As RoutedEventArgs) Handles cancelBtn.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' A single scale box matches GetImageParameters, which reads only x_image_scale_value.
    ''' </summary>
    Private Sub image_scale_onScreen_Click(sender As Object, e As RoutedEventArgs) Handles image_scale_onScreen.Click
        If image_scale_onScreen.IsChecked = True Then
            x_image_scale_value.IsEnabled = False
        Else
            x_image_scale_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Coordinates are read only when this option is cleared.
    ''' </summary>
    Private Sub image_point_onScreen_Click(sender As Object, e As RoutedEventArgs) Handles image_point_onScreen.Click
        If image_point_onScreen.IsChecked = True Then
            x_image_value.IsEnabled = False
            y_image_value.IsEnabled = False
            z_image_value.IsEnabled = False
        Else
            x_image_value.IsEnabled = True
            y_image_value.IsEnabled = True
            z_image_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' The typed angle is in degrees and is converted to radians before use.
    ''' </summary>
    Private Sub image_angle_onScreen_Click(sender As Object, e As RoutedEventArgs) Handles image_angle_onScreen.Click
        If image_angle_onScreen.IsChecked = True Then
            image_angle_value.IsEnabled = False
        Else
            image_angle_value.IsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Passes the help file name, the topic and 0 to FromZRX.zcedHelp.
    ''' </summary>
    Private Sub help_Click(sender As Object, e As RoutedEventArgs)
        Dim strHelpFile As String = "zaldelix.chm"
        Dim strTopic As String = "SUPERHATCH"
        FromZRX.zcedHelp(strHelpFile, strTopic, 0)
    End Sub

    ''' <summary>
    ''' Shows the bitmap stored on the newly selected image entry. The type check skips any added
    ''' item that is not an ImageObjectDatas.
    ''' </summary>
    Private Sub image_name_value_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        If e.AddedItems.Count > 0 AndAlso TypeOf e.AddedItems.Item(0) Is ImageObjectDatas Then
            Dim selectedItem As ImageObjectDatas = e.AddedItems.Item(0)
            Image_preview.Source = selectedItem.BitMap()
        End If
    End Sub

    ''' <summary>
    ''' Shows the preview that getXrefPreview stored on the selected entry; an item whose BitMap is
    ''' empty shows nothing.
    ''' </summary>
    Private Sub xref_name_value_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        If e.AddedItems.Count > 0 AndAlso TypeOf e.AddedItems.Item(0) Is XrefObjectDatas Then
            Dim selectedItem As XrefObjectDatas = e.AddedItems.Item(0)
            xref_preview.Source = selectedItem.BitMap()
        End If
    End Sub
End Class
