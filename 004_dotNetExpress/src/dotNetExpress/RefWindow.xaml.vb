Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports dotNetExpress.Utils


Namespace dotNetExpress
''' <summary>
''' Tree nodes live in a flat list linked by ID and ParentID, which ShowTreeView turns into the
''' hierarchy. AllList holds one ObjectDatas row per reference in every added drawing. AddedFiles
''' holds the upper-cased paths of drawings already read.
''' </summary>
Public Class RefWindow

    Public m_Container As FormContainer
    Public AllList As New ObservableCollection(Of ObjectDatas)
    Private TreeViewItems As New ObservableCollection(Of PropertyNodeItem)
    Private AddedFiles As New ObservableCollection(Of String)

    Private n As Integer = 1

    Private Sub initRes()
        Me.AddDrawing.Content = FromZRX.LoadRes(285, "Add Drawing")
        Me.editPaths.Content = FromZRX.LoadRes(286, "Edit Selected Paths")
        Me.findAndreplace.Content = FromZRX.LoadRes(287, "Find and Replace")
        Me.applyChanges.Content = FromZRX.LoadRes(288, "Apply Changes")

        Me.colType.Header = FromZRX.LoadRes(289, "Type")
        Me.colStatus.Header = FromZRX.LoadRes(290, "Status")
        Me.colFName.Header = FromZRX.LoadRes(291, "File Name")
        Me.colRName.Header = FromZRX.LoadRes(292, "Reference Name")
        Me.colSPath.Header = FromZRX.LoadRes(293, "Saved Path")
        Me.colFPath.Header = FromZRX.LoadRes(294, "Found Path")
        Me.colHDwg.Header = FromZRX.LoadRes(295, "Host Drawing")
        Me.colHVer.Header = FromZRX.LoadRes(296, "Host Version")

    End Sub

    Public Sub New()
        InitializeComponent()
        initRes()

        ' Edit waits for a selected row, Find and Replace for rows in AllList, and Apply for a
        ' changed path.
        Me.editPaths.IsEnabled = False
        Me.findAndreplace.IsEnabled = False
        Me.applyChanges.IsEnabled = False
        ' Must run before ShowTreeView, which reads TreeViewItems(0).
        InitTreeView()
        ShowTreeView()

    End Sub

    Public Sub InitTreeView()

        Dim node As New PropertyNodeItem()
        node.DisplayName = FromZRX.LoadRes(265, "All Drawings")
        Dim t_n As Integer = n

        node.ID = t_n
        node.ParentID = 0
        TreeViewItems.Add(node)
        n = n + 1

        Dim node2 As New PropertyNodeItem()
        node2.DisplayName = (FromZRX.LoadRes(266, "No drawings added"))
        ' n is not advanced after the placeholder, so the first drawing node also takes ID 2. This
        ' only works because ProcessRefManager removes the placeholder before merging its own
        ' nodes.
        Dim t_n2 As Integer = n
        node2.ID = t_n2
        node2.ParentID = 1
        TreeViewItems.Add(node2)

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''Shows the items in the treeview
    Public Sub ShowTreeView()
        ' The whole hierarchy is rebuilt from the flat list with fresh node objects, so expansion
        ' state in the view resets. TreeViewItems(0) is always the root added by InitTreeView.
        Dim oc As New ObservableCollection(Of PropertyNodeItem)()
        Dim pnode As New PropertyNodeItem()
        pnode.DisplayName = TreeViewItems(0).DisplayName
        pnode.ID = TreeViewItems(0).ID
        pnode.ParentID = TreeViewItems(0).ParentID
        pnode.IsExpanded = True
        ForeachPropertyNode(pnode, TreeViewItems(0).ID)
        oc.Add(pnode)
        tvProperties.ItemsSource = oc
    End Sub
    Private Sub ForeachPropertyNode(node As PropertyNodeItem, id As Integer)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''Considering the object has child and parent
        Dim pnode As PropertyNodeItem
        If TreeViewItems.Count > 0 Then
            ' Each level scans the whole flat list, so one rebuild costs roughly nodes squared.
            For i As Integer = 0 To TreeViewItems.Count - 1
                If TreeViewItems(i).ParentID = id Then
                    pnode = New PropertyNodeItem()
                    pnode.DisplayName = TreeViewItems(i).DisplayName
                    pnode.ID = TreeViewItems(i).ID
                    pnode.ParentID = TreeViewItems(i).ParentID
                    pnode.IsExpanded = False
                    ' Comparing with Nothing in VB also treats "" as Nothing, so empty paths are
                    ' skipped as well.
                    If TreeViewItems(i).FullPathStr <> Nothing Then
                        pnode.FullPathStr = TreeViewItems(i).FullPathStr
                    End If
                    ForeachPropertyNode(pnode, TreeViewItems(i).ID)
                    node.Children.Add(pnode)
                End If
            Next
        End If
    End Sub

    Private Sub AddDrawing_Click(sender As Object, e As RoutedEventArgs) Handles AddDrawing.Click
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''using openfiledialog to select drawing
        ''Value of "FD.DialogResult.ToString" can be "OK","Cancel"
        Dim FD As New EvnoTec.ZaldeLix.Windows.OpenFileDialog(FromZRX.LoadRes(306, "Reference Manager"), Nothing, _
                                                          "dwg", "", EvnoTec.ZaldeLix.Windows.OpenFileDialog.OpenFileDialogFlags.AllowMultiple)

        Dim FDResult As Windows.Forms.DialogResult = FD.ShowDialog()
        If FDResult.ToString() = "OK" Then
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''set cursor to wait
            Me.Cursor = System.Windows.Input.Cursors.Wait
            Dim AddNext As Boolean = False

            ' Asked once for the whole batch of selected files.
            Dim result2 As Windows.Forms.DialogResult = System.Windows.MessageBox.Show(FromZRX.LoadRes(267, "Would you like to add all xrefs automatically regardless of nesting level?"), _
                                                FromZRX.LoadRes(306, "Reference Manager"), Windows.Forms.MessageBoxButtons.YesNo)
            If result2 = Windows.Forms.DialogResult.Yes Then
                AddNext = True
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''FD.GetFilenames returns an array: selected drawings
            ''ProcessRefManager: receives the selected drawings, reads that drawing and finds the 5 main types of references
            ''5 main type: Image, PlotConfiguration, Shape, Font, and Xref 
            ''Puts each in an ObjectDatas object (each ObjectDatas only has one file)
            ''ObjectDatas is added to either ObservableCollection(Of ObjectDatas)

            Dim SelectedFiles() As String = FD.GetFilenames()
            ' j = 1 is the root's ID. ProcessRefManager takes j ByVal, so every selected drawing,
            ' and every nested one reached through nestedSub, becomes a child of the root.
            Dim j As Integer = 1
            For Each s As String In SelectedFiles
                If s <> "" Then
                    If s.LastIndexOf(".dwg", StringComparison.CurrentCultureIgnoreCase) = (s.Length - 4) Then
                        ' AddedFiles stores upper-cased paths, so the lookup must be upper-cased
                        ' too. ProcessRefManager repeats this check for nested drawings.
                        If AddedFiles.Contains(s.ToUpper) = False Then
                            Dim subCol As New ObservableCollection(Of ObjectDatas)
                            ProcessRefManager(s, j, subCol)
                            ''AddNext will be true if user want to add all xrefs regardless of nesting level
                            ''Everytime an xref is added that has more xrefs within it, it returns an Observable Collection of noted datas
                            ''nestedSub finds more nested xrefs within the added xref, adds, and returns the ObservableCollection(Of ObjectDatas)
                            If AddNext Then
                                nestedSub(subCol, j, s)
                            End If
                        End If


                    End If
                End If
            Next
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''set cursor to idle
            Me.Cursor = System.Windows.Input.Cursors.Arrow
            ''this enables the find and replace button
            If AllList.Count <> 0 Then
                Me.findAndreplace.IsEnabled = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds "\" between folder and name unless the folder already ends with one. "C:\dwg" and
    ''' "C:\dwg\" both give "C:\dwg\a.dwg". An empty folder gives LastIndexOf = -1 = Length - 1, so
    ''' the bare name comes back with no leading backslash.
    ''' </summary>
    Private Function getFullPath(ByVal path As String, ByVal name As String) As String
        'if no filepath ends with a "\", we need to add one
        If path.LastIndexOf("\") <> (path.Length - 1) Then
            Return path + "\" + name
        Else
            Return path + name
        End If

    End Function

    ''' <summary>
    ''' Depth-first walk over xref rows. Each xref drawing is read like a top-level drawing, and its
    ''' own xref rows are walked next. It stops where ProcessRefManager returns an empty list:
    ''' drawings already read, or drawings that fail to open.
    ''' </summary>
    Public Sub nestedSub(ByVal SubXrefList As ObservableCollection(Of ObjectDatas), ByRef j As Integer, ByVal hostName As String)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''if SubXrefList is not empty:
        Dim savedPath As String
        ''Runs through each sub- read it, find it's references of 5 type of references, add, and return sub's reference datas
        ''ProcessRefManager is called again
        ''if a reference is an xref, it returns the datas and it's datas are added to the tempSubXrefList
        If SubXrefList.Count <> 0 Then
            For Each sub1 As ObjectDatas In SubXrefList
                ''Xref has been found
                sub1.IsLoaded = True

                'if this is a nested xref, we need to find the full path (savedpath) as savedpath is not always full path
                savedPath = sub1.SavedPath
                ' Xrefs saved with no folder have an empty SavedPath and are not followed.
                If savedPath <> "" Then
                    Dim newName As String = getFullPath(sub1.SavedPath, sub1.FileName)
                    ' Relative saved paths are resolved against the host drawing's folder. For
                    ' example, host "C:\p\main.dwg" and "..\x\a.dwg" give "C:\x\a.dwg". Rooted
                    ' paths pass through unchanged.
                    Dim baseDir As New Uri(hostName)
                    Dim combinedUri As Uri = Nothing
                    If Uri.TryCreate(baseDir, newName, combinedUri) AndAlso combinedUri.IsAbsoluteUri Then
                        newName = combinedUri.LocalPath.Replace("/", "\")
                    End If
                    ' With an empty FoundPath this yields the bare file name. The read then fails
                    ' and reports the failure.
                    If Not File.Exists(newName) Then
                        newName = getFullPath(sub1.FoundPath, sub1.FileName)
                    End If
                    ''add the sub's references to the tempsubXrefList
                    Dim tempSubXrefList As New ObservableCollection(Of ObjectDatas)()
                    ProcessRefManager(newName, j, tempSubXrefList)
                    If (tempSubXrefList.Count <> 0) Then
                        nestedSub(tempSubXrefList, j, newName)
                    End If
                End If


            Next
        End If
    End Sub

    ''' <summary>
    ''' Drawing nodes show the full path, so they never match here. The matches are xref nodes whose
    ''' block name is the drawing's file name without extension and whose found path is this
    ''' drawing. For example, block "floor" points at "C:\p\floor.dwg". Callers hang duplicate
    ''' category nodes under each match so the tree shows them under every host.
    ''' </summary>
    Private Function connectTreeItems(ByVal DrawingName As String) As List(Of Integer)

        Dim tempParentList As New List(Of Integer)
        Dim tempParentID As Integer
        Dim DrawingPath As String = Path.GetFileNameWithoutExtension(DrawingName)
        For Each objContainer In TreeViewItems
            If objContainer.DisplayName = DrawingPath Then
                If objContainer.FullPathStr.ToUpper = DrawingName.ToUpper Then
                    tempParentID = objContainer.ID
                    tempParentList.Add(tempParentID)
                End If
            End If
        Next

        Return tempParentList

    End Function

    Public Sub ProcessRefManager(ByVal DrawingName As String, ByVal j As Integer, ByRef SubXrefList As ObservableCollection(Of ObjectDatas))
        ' A drawing already read adds no nodes and no rows, and leaves SubXrefList empty. That
        ' empty list is what ends nestedSub on repeated or circular xrefs.
        If AddedFiles.Contains(DrawingName.ToUpper) Then
            Exit Sub
        End If
        Dim oldXrefId As Integer
        Dim tempItems As New ObservableCollection(Of PropertyNodeItem)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''create datas
        Dim Datas As New ObservableCollection(Of ObjectDatas)
        Dim tempSubXrefList As New ObservableCollection(Of ObjectDatas)()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''Treeview creating, the first one is drawing name
        Dim pnode1 As New PropertyNodeItem()
        ' The drawing node uses the full path as its text. j is then pointed at it so the category
        ' nodes below hang under it; the caller's j is unaffected.
        pnode1.DisplayName = DrawingName
        pnode1.ID = n
        pnode1.ParentID = j
        pnode1.FullPathStr = DrawingName
        tempItems.Add(pnode1)
        j = n
        n = n + 1

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''The second one is Xref
        ''----openfiledialog A main drawing
        Dim newdb As New Database(False, True)
        Try
            newdb.ReadDwgFile(DrawingName, FileOpenMode.OpenForReadAndReadShare, True, "")
            Dim manager As TransactionManager = newdb.TransactionManager
            Dim orgName As String = newdb.OriginalFileName
            Dim orgVer As String = CStr(TranVersion(newdb.OriginalFileVersion))
            Dim orgFlag As DwgVersion = newdb.OriginalFileVersion


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''PART 1: reading images and adding image datas to the datas observable collection (AllList)

            ''Start transaction
            Using ZcTran As Transaction = manager.StartTransaction()

                ''Access NamedObjectsDictionary, check to see if there are any images
                Dim Dict As DBDictionary = CType(ZcTran.GetObject(newdb.NamedObjectsDictionaryId, OpenMode.ForRead, False), DBDictionary)

                ''if there are images, create tree items, find the xref information (new ObjectDatas) and add to the lists
                If Dict.Contains("ACAD_IMAGE_DICT") Then

                    ''Getting images datas
                    ''''''''''''''''''''''''''''''''
                    ''this image is in the main drawing
                    Dim pnode5 As New PropertyNodeItem()
                    pnode5.DisplayName = FromZRX.LoadRes(268, "Images")
                    pnode5.ID = n
                    pnode5.ParentID = j
                    tempItems.Add(pnode5)
                    n = n + 1


                    ''Getting tree items and images datas for images that the main drawing has xref
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Dim tempParentList As List(Of Integer) = connectTreeItems(DrawingName)
                    If tempParentList.Count <> 0 Then
                        For k As Integer = 0 To tempParentList.Count - 1
                            Dim tempParentID As Integer = tempParentList(k)
                            Dim pnode6 As New PropertyNodeItem()
                            pnode6.DisplayName = FromZRX.LoadRes(268, "Images")
                            pnode6.ID = n
                            pnode6.ParentID = tempParentID
                            tempItems.Add(pnode6)
                            n = n + 1

                        Next
                    End If

                    getImage(ZcTran, Dict, orgVer, orgName, Datas)

                End If



                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''PART 2: Reading full path filename and referencename for plot configurations
                ''data type = plot configuration
                ''Whole drawing only has one tree item

                ''accessing block table record
                Dim pbtr As BlockTable = CType(ZcTran.GetObject(newdb.BlockTableId, OpenMode.ForRead), BlockTable)
                ' Shared by the layout loop and the page-setup loop, so only one Plot
                ' Configurations node is made.
                Dim notFirst As Boolean = False
                Dim str As String = Nothing
                For Each btrId As ObjectId In pbtr
                    Dim pbtrBlock As BlockTableRecord = CType(ZcTran.GetObject(btrId, OpenMode.ForRead), BlockTableRecord)
                    ' The prefix test also takes numbered paper spaces such as "*PAPER_SPACE0".
                    If pbtrBlock.Name.ToUpper = "*MODEL_SPACE" Or Mid(pbtrBlock.Name, 1, 12).ToUpper = "*PAPER_SPACE" Then

                        ''access layout
                        Dim LayId = pbtrBlock.LayoutId
                        If LayId.IsValid Then
                            Dim pLayout As Layout = CType(ZcTran.GetObject(pbtrBlock.LayoutId, OpenMode.ForRead), Layout)
                            ''get plotconfig name
                            Dim name As String = pLayout.PlotConfigurationName

                            ''name here: test.pc5-modelType or back.pc5-BlueprintB
                            If name.Length > 4 Then
                                Dim PCConfig As String = name.Substring(name.Length - 3)
                                ''check if it's a pc5 type file
                                If PCConfig.ToUpper = "PC5" Then
                                    If notFirst = False Then
                                        ''only adds the type to tree item once
                                        Dim pnodePC1 As New PropertyNodeItem()
                                        pnodePC1.DisplayName = FromZRX.LoadRes(269, "Plot Configurations")
                                        pnodePC1.ID = n
                                        pnodePC1.ParentID = j
                                        tempItems.Add(pnodePC1)
                                        n = n + 1
                                        notFirst = True
                                    End If
                                    ''get layoutName
                                    Dim LayoutName As String = pLayout.LayoutName


                                    ''records plot config in datas
                                    getPlotConfig(name, LayoutName, newdb, orgVer, orgName, Datas)

                                End If
                            End If

                        End If
                    End If
                Next


                'access dictionary to get named plot settings
                If Dict.Contains("ACAD_PLOTSETTINGS") Then

                    ' Named page setups give rows too. The same file can therefore appear once for
                    ' a layout and again for a page setup.
                    Dim entry As DBObject = ZcTran.GetObject(Dict.GetAt("ACAD_PLOTSETTINGS"), OpenMode.ForRead)
                    Dim Temp As DBDictionary = CType(entry, DBDictionary)
                    Dim pcType As String = FromZRX.LoadRes(270, "Plot Configuration")
                    Dim pcName As String
                    'iterate through the dictionary
                    For Each aRec As DBDictionaryEntry In Temp
                        Dim pcId As ObjectId = aRec.Value
                        Dim plotSetObj As PlotSettings = CType(ZcTran.GetObject(pcId, OpenMode.ForRead), PlotSettings)
                        pcName = plotSetObj.PlotConfigurationName
                        Dim pageName As String = plotSetObj.PlotSettingsName

                        ''name here: test.pc5-modelType or "" 
                        If pcName.Length > 4 Then
                            Dim PCConfig As String = pcName.Substring(pcName.Length - 3)
                            If PCConfig.ToUpper = "PC5" Then
                                If notFirst = False Then
                                    Dim pnodePC4 As New PropertyNodeItem()
                                    pnodePC4.DisplayName = FromZRX.LoadRes(269, "Plot Configurations")
                                    pnodePC4.ID = n
                                    pnodePC4.ParentID = j
                                    tempItems.Add(pnodePC4)
                                    n = n + 1
                                    notFirst = True
                                End If


                                getPlotConfig(pcName, pageName, newdb, orgVer, orgName, Datas)
                            End If

                        End If


                    Next

                End If


                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''PART 3: Reading font/Shape full path filename and reference name.
                ''accessing the text style table
                Dim TextStyleTbl As TextStyleTable = CType(ZcTran.GetObject(newdb.TextStyleTableId, OpenMode.ForRead), EvnoTec.ZaldeLix.DatabaseServices.TextStyleTable)


                If (TextStyleTbl IsNot Nothing) Then
                    Dim pnode7 As New PropertyNodeItem()
                    pnode7.DisplayName = FromZRX.LoadRes(271, "Fonts")
                    pnode7.ID = n
                    pnode7.ParentID = j
                    tempItems.Add(pnode7)
                    n = n + 1

                    ''Getting tree items for fonts that the main drawing has xref
                    Dim tempParentList As List(Of Integer) = connectTreeItems(DrawingName)
                    If tempParentList.Count <> 0 Then
                        For k As Integer = 0 To tempParentList.Count - 1
                            Dim tempParentID As Integer = tempParentList(k)
                            Dim pnode6 As New PropertyNodeItem()
                            pnode6.DisplayName = FromZRX.LoadRes(271, "Fonts")
                            pnode6.ID = n
                            pnode6.ParentID = tempParentID
                            tempItems.Add(pnode6)
                            n = n + 1
                        Next
                    End If

                    ' True until the first shape style, so only one Shapes node is made. Unlike
                    ' fonts and images, it is not duplicated under other xref nodes.
                    Dim shapesCount As Boolean = True

                    ''iterate through the TextStyleTable
                    For Each tsPtr As ObjectId In TextStyleTbl
                        Dim textStyleR As TextStyleTableRecord = CType(ZcTran.GetObject(tsPtr, OpenMode.ForRead), TextStyleTableRecord)
                        If textStyleR.IsShapeFile = True Then
                            If (shapesCount = True) Then
                                Dim pnode9 As New PropertyNodeItem()
                                pnode9.DisplayName = FromZRX.LoadRes(272, "Shapes")
                                pnode9.ID = n
                                pnode9.ParentID = j
                                tempItems.Add(pnode9)
                                n = n + 1
                                shapesCount = False
                            End If
                            getShape(orgVer, orgName, newdb, textStyleR, Datas)

                        Else
                            ' Every non-shape style gives a font row. A style with a big font
                            ' gives a second row flagged IsBigFont.
                            getFont(textStyleR.FileName, orgVer, newdb, orgName, textStyleR, Datas, False)
                            ''For bigfont, font in the same format for textStyleR.FileName
                            Dim bigFontFileName As String = textStyleR.BigFontFileName
                            If bigFontFileName.Length > 0 Then
                                getFont(bigFontFileName, orgVer, newdb, orgName, textStyleR, Datas, True)
                            End If
                        End If
                    Next
                End If


                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''PART 4: Reading full path filename and reference name for each xref (-> only the first layer)
                Dim xGraph As XrefGraph = newdb.GetHostDwgXrefGraph(True)
                ''just avoiding black space
                If xGraph.NumNodes > 1 Then

                    ''adding xref to treeitems
                    Dim pnode2 As New PropertyNodeItem()
                    pnode2.DisplayName = FromZRX.LoadRes(273, "Xrefs")
                    pnode2.ID = n
                    pnode2.ParentID = j
                    tempItems.Add(pnode2)
                    ' From here j is the Xrefs node, so getXref hangs each xref node under it.
                    j = n
                    n = n + 1

                    ''checks to see if the xref is referenced elsewhere in the drawing
                    Dim tempParentList As List(Of Integer) = connectTreeItems(DrawingName)

                    ''adding additional tree xref item for xrefs referenced across the drawing
                    If tempParentList.Count <> 0 Then

                        For k As Integer = 0 To tempParentList.Count - 1

                            Dim tempParentID As Integer = tempParentList(k)
                            Dim pnode3 As New PropertyNodeItem()
                            pnode3.DisplayName = FromZRX.LoadRes(273, "Xrefs")
                            pnode3.ID = n
                            pnode3.ParentID = tempParentID
                            tempItems.Add(pnode3)
                            ' When several duplicate Xrefs nodes are made, only the last ID is
                            ' kept and passed to getXref as k. With none, it stays 0.
                            oldXrefId = n
                            n = n + 1

                        Next
                    End If


                End If

                For i As Integer = 0 To xGraph.NumNodes - 1
                    Dim xNode As XrefGraphNode = xGraph.GetXrefNode(i)

                    ''writing info about found path and saved path of each xref into our data types and adding to list
                    ''if statement: for example, block xxref, never put in database, database = nothing
                    If (xNode.Database Is Nothing) AndAlso (Not xNode.IsNested) Then
                        Dim btRecord As BlockTableRecord = CType(ZcTran.GetObject(xNode.BlockTableRecordId, OpenMode.ForRead), BlockTableRecord)
                        Dim SavedPath As String = btRecord.PathName
                        Dim ReferName As String = btRecord.Name

                        'getXref returns the xref datas to the lists
                        ''j is: previous xref tree id
                        getXref(SavedPath, newdb, orgVer, orgName, tempSubXrefList, j, ReferName, oldXrefId, tempItems, Datas)
                    End If

                Next


                '''''''''''''''''''''''''''
                '''''''''''''''''''''''''''
                ''commit the tran
                ZcTran.Commit()

            End Using

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''put the data in the treeview and AllList
            ''Once all the datas are populated, TreeViewItems and AllList are updated
            If TreeViewItems(1).DisplayName = FromZRX.LoadRes(266, "No drawings added") Then
                ' Index 1 holds the placeholder only until the first drawing is merged. After that
                ' it is a drawing node, so the text check keeps the removal from repeating.
                TreeViewItems.RemoveAt(1)
            End If
            For Each ids In tempItems
                TreeViewItems.Add(ids)
            Next

            For Each item1 As ObjectDatas In Datas
                AllList.Add(item1)
            Next

            For Each item2 As ObjectDatas In tempSubXrefList
                SubXrefList.Add(item2)
            Next

            'Files added to ObservableCollection so the users are unable to add the same file to the treeview twice
            AddedFiles.Add(DrawingName.ToUpper)

            ShowTreeView()

        Catch e As EvnoTec.ZaldeLix.Runtime.Exception
            ' Nodes in tempItems and rows in Datas are dropped on failure, but the IDs already
            ' taken from n stay used.
            MsgBox(DrawingName + FromZRX.LoadRes(274, " is failed to open!") + vbNewLine + FromZRX.LoadRes(275, " It might be using."), , FromZRX.LoadRes(306, "Reference Manager"))
        Finally
            newdb.Dispose()
        End Try

    End Sub

    Private Sub getPlotConfig(ByVal FileName As String, ByVal ReferenceName As String, ByVal NewDB As Database, ByVal HostVersion As String, ByVal HostDrawing As String, ByVal newDatas As ObservableCollection(Of ObjectDatas))
        Dim status As String = ""
        Dim foundPath As String = ""

        Dim HostService As HostApplicationServices = HostApplicationServices.Current
        Try
            ''Converts the file name to its directory (exp. drawings\acad-B.pc5)
            foundPath = Path.GetDirectoryName(HostService.FindFile(FileName, NewDB, FindFileHint.FontFile))
        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
        End Try

        If foundPath = "" Then
            status = FromZRX.LoadRes(276, "Not Found")
        Else
            status = FromZRX.LoadRes(277, "Resolved")
        End If
        Dim EachSum As New ObjectDatas()
        EachSum.Type = FromZRX.LoadRes(270, "Plot Configuration")
        EachSum.status = status
        EachSum.FileName = FileName
        EachSum.ReferenceName = ReferenceName
        EachSum.FoundPath = foundPath
        EachSum.HostDrawing = HostDrawing
        EachSum.HostVersion = HostVersion

        newDatas.Add(EachSum)

    End Sub

    Private Sub getShape(ByVal HostVersion As String, ByVal HostDrawing As String, ByVal NewDB As Database, ByVal textStyleR As TextStyleTableRecord, ByVal newDatas As ObservableCollection(Of ObjectDatas))
        Dim FullFileName As String = textStyleR.FileName
        Dim FileName As String = Path.GetFileName(FullFileName)
        Dim savedPath As String = Path.GetDirectoryName(FullFileName)
        Dim status As String
        Dim foundPath As String

        Dim HostService As HostApplicationServices = HostApplicationServices.Current

        ''first run: shape: testfor1
        ''second run: shape: ltypeshp.shx
        foundPath = ""
        Try
            ''testfor1.shx = c:\...
            ''ltypeshp.shx = c;\texture1.shx (only for the second run)...
            foundPath = Path.GetDirectoryName(HostService.FindFile(FullFileName, NewDB, FindFileHint.Default))


        Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
        End Try

        status = ""
        If foundPath = "" Then
            status = FromZRX.LoadRes(276, "Not Found")

        Else
            Dim fullpath As String = getFullPath(foundPath, FileName)
            ' Resolved only when the found folder plus the name equals the saved full name,
            ' ignoring case. A shape saved without a folder that is found anywhere counts as found
            ' in a different location.
            If fullpath.ToUpper = FullFileName.ToUpper Then
                status = FromZRX.LoadRes(277, "Resolved")
            Else
                status = FromZRX.LoadRes(278, "Found in different location")
            End If
        End If


        ''testfor1: Return "testfor1"
        ''ltypeshp: Return "ltypeshp.shx" 
        Dim refName As String = Path.GetFileNameWithoutExtension(FileName)
        Dim EachSum2 As New ObjectDatas()
        EachSum2.Type = FromZRX.LoadRes(272, "Shapes")
        EachSum2.status = status
        EachSum2.FileName = FileName
        EachSum2.ReferenceName = refName
        EachSum2.SavedPath = savedPath
        EachSum2.FoundPath = foundPath
        EachSum2.HostDrawing = HostDrawing
        EachSum2.HostVersion = HostVersion
        newDatas.Add(EachSum2)
    End Sub

    Public Sub getFont(ByVal FullFileName As String, ByVal HostVersion As String, ByVal NewDB As Database, ByVal HostDrawing As String, _
                       ByVal textStyleR As TextStyleTableRecord, ByVal newDatas As ObservableCollection(Of ObjectDatas), ByVal isBigFont As Boolean)
        Dim SavedPath As String = ""
        Dim FileName As String = ""
        ' An empty file name is a typeface-only style. A big font with no file gives no row, and a
        ' regular one is looked up through FontHelper.
        If FullFileName = "" Then
            If isBigFont Then
                Exit Sub
            End If
            ''FontHelper Module only checks non-bigfont fonts
            FullFileName = FontHelper.getFontFileName(textStyleR.Font.TypeFace)
        End If

        ' With no file name at all, the typeface is listed as the file name and SavedPath stays
        ' "".
        If FullFileName = "" Then
            FileName = textStyleR.Font.TypeFace
        Else
            SavedPath = Path.GetDirectoryName(FullFileName)
            FileName = Path.GetFileName(FullFileName)
        End If

        Dim status As String = ""
        Dim foundPath As String = ""

        Dim HostService As HostApplicationServices = HostApplicationServices.Current

        'find the font file
        Try
            ' The search order is full saved name, then bare file name, then the fonts folder.
            ' Only a hit on the first attempt counts as Resolved, and the folder is not compared.
            foundPath = System.IO.Path.GetDirectoryName((HostService.FindFile(FullFileName, NewDB, FindFileHint.FontFile)))
            status = FromZRX.LoadRes(277, "Resolved")
        Catch e As EvnoTec.ZaldeLix.Runtime.Exception
            'if the file cannot be found, search for the file name only
            Try
                foundPath = System.IO.Path.GetDirectoryName((HostService.FindFile(FileName, NewDB, FindFileHint.FontFile)))
                status = FromZRX.LoadRes(278, "Found in different location")
            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                If (System.IO.File.Exists((getFullPath(FontHelper.getFontDir, FileName)))) Then
                    foundPath = FontHelper.getFontDir
                    status = FromZRX.LoadRes(278, "Found in different location")
                End If

            End Try
        End Try

        If foundPath = "" Then
            status = FromZRX.LoadRes(276, "Not Found")

        End If

        Dim refName As String = textStyleR.Name
        Dim EachSum3 As New ObjectDatas()
        EachSum3.Type = FromZRX.LoadRes(271, "Fonts")
        EachSum3.status = status
        EachSum3.FileName = FileName
        EachSum3.ReferenceName = refName
        EachSum3.SavedPath = SavedPath
        EachSum3.FoundPath = foundPath
        EachSum3.HostDrawing = HostDrawing
        EachSum3.HostVersion = HostVersion
        EachSum3.IsBigFont = isBigFont

        newDatas.Add(EachSum3)
    End Sub

    Private Sub getXref(ByVal FullPathName As String, ByVal NewDB As Database, ByVal HostVersion As String, _
                        ByVal HostDrawing As String, ByRef SubXrefList As ObservableCollection(Of ObjectDatas), ByRef j As Integer, ByVal ReferenceName As String, _
                        ByVal k As Integer, ByRef newItems As ObservableCollection(Of PropertyNodeItem), ByRef newDatas As ObservableCollection(Of ObjectDatas))


        Dim FileName As String = Path.GetFileName(FullPathName)  ''helloworld3.dwg
        Dim FoundPath As String
        Dim SavedPath As String = Path.GetDirectoryName(FullPathName)
        Dim status As String
        Dim xrefType As String = FromZRX.LoadRes(273, "Xrefs")
        Dim HostService As HostApplicationServices = HostApplicationServices.Current

        status = Nothing

        Dim newEachSum As New ObjectDatas
        FoundPath = ""
        Try
            FoundPath = Path.GetDirectoryName((HostService.FindFile(FullPathName, NewDB, FindFileHint.Default)))
            ' A relative or bare saved path counts as resolved whenever the file is found at all.
            ' A rooted one counts only if the found folder is the same.
            If SavedPath.ToUpper = FoundPath.ToUpper OrElse IO.Path.IsPathRooted(FullPathName) = False Then
                'the Saved Path and the Found Path are the same
                status = FromZRX.LoadRes(277, "Resolved")
            Else
                'Saved Path and Found Path are different
                status = FromZRX.LoadRes(278, "Found in different location")
            End If

        Catch e As EvnoTec.ZaldeLix.Runtime.Exception
            ''FoundPath is not found
            status = FromZRX.LoadRes(276, "Not Found")
        End Try

        Dim newParentItem As New PropertyNodeItem()
        newParentItem.DisplayName = ReferenceName
        newParentItem.ID = n
        newParentItem.ParentID = j
        ' FullPathStr is the found file, or just the file name when nothing was found.
        ' connectTreeItems, findList and the AddedFiles lookup all compare against it.
        newParentItem.FullPathStr = getFullPath(FoundPath, FileName)
        newItems.Add(newParentItem)
        n = n + 1

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If AddedFiles.Contains(newParentItem.FullPathStr.ToUpper) Then
            newEachSum.IsLoaded = True

            ''find tree item id for the drawing as parent
            Dim parentID As Double = -1
            For Each TreeItem As PropertyNodeItem In TreeViewItems
                ' ParentID 1 is what marks a top-level drawing node.
                If TreeItem.ParentID = 1 AndAlso TreeItem.FullPathStr.ToUpper = newParentItem.FullPathStr.ToUpper Then
                    parentID = TreeItem.ID
                    Exit For
                End If
            Next

            ''find all children in Tree View
            Dim children As New List(Of PropertyNodeItem)
            For Each TreeItem As PropertyNodeItem In TreeViewItems
                If TreeItem.ParentID = parentID Then
                    children.Add(TreeItem)
                End If
            Next

            ''create duplicate nodes for children
            For Each TreeItem As PropertyNodeItem In children
                Dim childNode As New PropertyNodeItem
                childNode.CopyFrom(TreeItem)
                childNode.ParentID = newParentItem.ID
                childNode.ID = n
                n = n + 1

                ''add nodes to TreeView
                TreeViewItems.Add(childNode)
            Next
        End If

        Dim tempParentList As List(Of Integer) = connectTreeItems(HostDrawing)

        ''adding additional tree xref item for xrefs found in other place in the drawing
        If tempParentList.Count <> 0 Then
            For m As Integer = 0 To tempParentList.Count - 1
                Dim tempParentID As Integer = tempParentList(m)
                Dim tempParentItem As New PropertyNodeItem()
                tempParentItem.DisplayName = ReferenceName
                tempParentItem.ID = n
                tempParentItem.ParentID = k
                tempParentItem.FullPathStr = getFullPath(FoundPath, FileName)
                newItems.Add(tempParentItem)
                n = n + 1
            Next
        End If

        newEachSum.Type = xrefType
        newEachSum.status = status
        newEachSum.FileName = FileName
        newEachSum.ReferenceName = ReferenceName
        newEachSum.SavedPath = SavedPath
        newEachSum.FoundPath = FoundPath
        newEachSum.HostDrawing = HostDrawing
        newEachSum.HostVersion = HostVersion
        ''the lists return the full path name and reference name of the references
        SubXrefList.Add(newEachSum)
        newDatas.Add(newEachSum)
    End Sub

    ''PART 1: reading images and adding data to the datas observable collection (AllList)
    Public Sub getImage(ByVal ZcTran As Transaction, ByVal Dict As DBDictionary, ByVal HostVersion As String, ByVal HostDrawing As String, ByVal newDatas As ObservableCollection(Of ObjectDatas))

        ''Access ACAD_IMAGE_DICT
        Dim image As DBObject = ZcTran.GetObject(Dict.GetAt("ACAD_IMAGE_DICT"), OpenMode.ForRead)
        Dim Temp As DBDictionary = CType(image, DBDictionary)
        Dim imgType As String = FromZRX.LoadRes(268, "Images")

        ''iterate through the dictionary
        For Each aRec As DBDictionaryEntry In Temp
            ''checks to see if the file is a RasterImageDef
            Dim imageDefId As ObjectId = aRec.Value
            Dim imageDef As DBObject = ZcTran.GetObject(imageDefId, OpenMode.ForRead)
            If TypeOf imageDef Is RasterImageDef Then
                ''reading data from and adding data to ObservableCollection(Of ObjectDatas)
                Dim imageDefCast As RasterImageDef = CType(imageDef, RasterImageDef)
                Dim FullFileName As String = imageDefCast.SourceFileName
                Dim resolved As String = imageDefCast.ActiveFileName
                Dim refName As String = Path.GetFileName(FullFileName)
                Dim savedPath As String = Path.GetDirectoryName(FullFileName)
                ' In this method foundPath holds the status text and foundPath2 holds the folder
                ' shown as Found Path.
                Dim foundPath As String = Nothing

                Dim foundPath2 As String = ""
                ' ActiveFileName is where the image was resolved. "Error" is left only when that
                ' name has no folder and the saved path is rooted.
                If resolved <> "" Then
                    foundPath2 = Path.GetDirectoryName(resolved)

                    If (savedPath.ToUpper = foundPath2.ToUpper OrElse Path.IsPathRooted(savedPath) = False) Then
                        foundPath = FromZRX.LoadRes(277, "Resolved")
                    ElseIf foundPath2 <> "" AndAlso savedPath.ToUpper <> foundPath2.ToUpper Then
                        foundPath = FromZRX.LoadRes(278, "Found in different location")
                    Else
                        foundPath = FromZRX.LoadRes(279, "Error")
                    End If
                Else
                    Dim HostService As HostApplicationServices = HostApplicationServices.Current

                    ''searches for local file
                    Try
                        ' A hit here sets only the status. FoundPath stays "" because the returned
                        ' path is not kept.
                        Using searchDb As New Database()
                            HostService.FindFile(refName, searchDb, FindFileHint.EmbeddedImageFile)
                        End Using
                        ''file  is in search paths
                        foundPath = FromZRX.LoadRes(278, "Found in different location")
                    Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                        foundPath = FromZRX.LoadRes(276, "Not Found")

                    End Try


                End If


                Dim refName2 As String = Path.GetFileNameWithoutExtension(refName)

                Dim EachSum4 As New ObjectDatas()
                EachSum4.Type = imgType
                EachSum4.status = foundPath
                EachSum4.FileName = refName
                EachSum4.ReferenceName = refName2
                EachSum4.SavedPath = savedPath
                EachSum4.FoundPath = foundPath2

                EachSum4.HostDrawing = HostDrawing
                EachSum4.HostVersion = HostVersion
                ''process images
                newDatas.Add(EachSum4)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Any version not listed, older or newer, gets the last label. The return type is Object, so
    ''' callers convert with CStr.
    ''' </summary>
    Public Function TranVersion(ByVal flag As DwgVersion)

        Dim result2 As String
        Select Case flag
            Case DwgVersion.AC1027
                result2 = "AutoCAD 2013"
            Case DwgVersion.AC1024
                result2 = "AutoCAD 2010"
            Case DwgVersion.AC1021
                result2 = "AutoCAD 2007"
            Case DwgVersion.AC1800
                result2 = "AutoCAD 2004"
            Case DwgVersion.AC1015
                result2 = "AutoCAD 2000"
            Case Else
                result2 = "Below AutoCAD 2000"
        End Select
        Return result2
    End Function

    ''' <summary>
    ''' Requires ObjectDatas to be comparable, since List.Sort uses the default comparer. The new
    ''' collection holds the same row objects as the source, so edits made through the list view
    ''' reach AllList. Rows added to AllList later do not appear until the view is rebuilt.
    ''' </summary>
    Private Function SortList(ByVal lst As ObservableCollection(Of ObjectDatas)) As ObservableCollection(Of ObjectDatas)

        Dim sortList1 As New List(Of ObjectDatas)(lst.ToList())
        sortList1.Sort()
        Return New ObservableCollection(Of ObjectDatas)(sortList1)

    End Function

    Private Sub tvProperties_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles tvProperties.SelectedItemChanged
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''Find what lies in the node and return the selected category

        ''The list of datas to be displayed in the listView
        Dim tempXrefList As New ObservableCollection(Of ObjectDatas)
        Dim parentID As Integer
        If TypeOf e.NewValue Is PropertyNodeItem Then
            ' e.NewValue is the copy built by ShowTreeView, but its ID and ParentID match the
            ' TreeViewItems entry. ParentID 0 is the root, 1 is a drawing node, and anything else
            ' is a deeper node.
            parentID = CInt(e.NewValue.ParentID)
            Dim selectText As String = CType(e.NewValue, PropertyNodeItem).DisplayName
            Dim xrefchanged As Boolean = False
            If parentID = 0 Then
                ''top layer-all drawings
                BlankListView.ItemsSource = SortList(AllList)

            ElseIf parentID = 1 Then
                ''Second layer-individual drawings
                findList(selectText, tempXrefList)
                BlankListView.ItemsSource = SortList(tempXrefList)

            Else
                ''Greater than second layer-sublayers
                'xrefname, fullpath of the xref
                Dim selectedXref As String
                'boolean if the selected top layer is an xref
                Dim isFlag As Boolean = False
                'tree id of the host drawing
                Dim hostDrawingID As Integer = 1
                'the datas of the selected xref
                Dim tempData As ObjectDatas = Nothing
                'Goes through every item and tests to see if it is an xref
                For Each item As PropertyNodeItem In TreeViewItems
                    ' The selected node counts as an xref when its parent is an Xrefs category.
                    ' The grandparent's FullPathStr is then the host used to find the xref's row.
                    If item.ID = parentID AndAlso item.DisplayName = FromZRX.LoadRes(273, "Xrefs") Then
                        'flags that the node is an xref
                        isFlag = True
                        For Each item2 As PropertyNodeItem In TreeViewItems
                            If item2.ID = item.ParentID Then
                                'for each item in AllList
                                For i As Integer = 0 To AllList.Count - 1
                                    If AllList(i).HostDrawing.ToUpper = item2.FullPathStr.ToUpper And AllList(i).ReferenceName.ToUpper = selectText.ToUpper Then
                                        'returns the datas of the selected xref
                                        tempData = AllList(i)
                                        Exit For
                                    End If
                                Next
                                Exit For
                            End If
                        Next
                    End If

                Next

                ''top layer is an xref
                If tempData IsNot Nothing Then
                    If tempData.FoundPath <> "" Then
                        If tempData.IsLoaded = False Then
                            ''Checks to see if the current file was added in the same instance
                            If AddedFiles.Contains(getFullPath(tempData.FoundPath, tempData.FileName).ToUpper) Then
                                tempData.IsLoaded = True
                            End If
                        End If

                        ''adds xref to tree view
                        If tempData.IsLoaded = False Then
                            Dim msg As String = FromZRX.LoadRes(280, "The xref you selected has not yet been added to the tree view.") + vbNewLine + _
                                               FromZRX.LoadRes(281, "Would you like to add this xref now?")
                            Dim buttons As Windows.Forms.MessageBoxButtons = Windows.Forms.MessageBoxButtons.OKCancel
                            Dim result As Windows.Forms.DialogResult
                            result = MessageBox.Show(msg, FromZRX.LoadRes(306, "Reference Manager"), buttons)


                            If result = System.Windows.Forms.DialogResult.OK Then
                                ''asks the user if he/she wants to add nested xrefs
                                Dim addNested As Boolean = False
                                Dim msg2 As String = FromZRX.LoadRes(267, "Would you like to add all xrefs automatically regardless of nesting level?")
                                Dim buttons2 As Windows.Forms.MessageBoxButtons = Windows.Forms.MessageBoxButtons.YesNo
                                Dim result2 As Windows.Forms.DialogResult

                                result2 = MessageBox.Show(msg2, FromZRX.LoadRes(306, "Reference Manager"), buttons2)
                                If result2 = Windows.Forms.DialogResult.Yes Then
                                    addNested = True
                                End If

                                Dim fullpath As String = getFullPath(tempData.FoundPath, tempData.FileName)
                                Dim subCol As New ObservableCollection(Of ObjectDatas)
                                ' hostDrawingID is 1, so the xref drawing is added as another
                                ' top-level drawing, not under its host.
                                ProcessRefManager(fullpath, hostDrawingID, subCol)
                                If addNested Then
                                    nestedSub(subCol, hostDrawingID, fullpath)
                                End If
                                tempData.IsLoaded = True

                            End If
                        End If

                    End If
                End If

                ''if the selected item is not an xref
                If isFlag = False Then
                    For Each item As PropertyNodeItem In TreeViewItems
                        If item.ID = parentID Then

                            selectedXref = item.FullPathStr

                            If selectedXref <> "" Then
                                Dim TempList As New ObservableCollection(Of ObjectDatas)
                                ''finds items selected item references another drawing
                                findList(selectedXref, TempList)
                                If TempList.Count <> 0 Then
                                    For Each objContainer In TempList
                                        ''Find the xref and update the xrefDatas to the parentList
                                        If objContainer.Type = selectText Then
                                            tempXrefList.Add(objContainer)
                                        End If
                                    Next
                                End If

                            Else
                                findSubXrefList(selectText, tempXrefList, parentID)

                            End If
                            Exit For
                        End If

                    Next
                    BlankListView.ItemsSource = SortList(tempXrefList)
                    isFlag = False
                Else
                    ' An xref node's FullPathStr is the xref drawing, so its rows list only once
                    ' that drawing has been added.
                    Dim compareText As String = e.NewValue.FullPathStr
                    findList(compareText, tempXrefList)
                    BlankListView.ItemsSource = SortList(tempXrefList)
                End If

            End If
        End If


    End Sub

    Private Sub findSubXrefList(ByVal selectText As String, ByRef TempList As ObservableCollection(Of ObjectDatas), ByVal ParentID As Integer)
        ' Drops the last character of the category label to get the row Type. The default texts
        ' turn "Plot Configurations" into "Plot Configuration". Rows match when their HostDrawing
        ' equals the parent node's DisplayName.
        Dim newString As String = Mid(selectText, 1, selectText.Length - 1)
        For i As Integer = 0 To AllList.Count - 1
            For Each vr In TreeViewItems
                If vr.ID = ParentID Then
                    If (AllList(i).HostDrawing.ToUpper = vr.DisplayName.ToUpper) And (AllList(i).Type = newString) Then
                        TempList.Add(AllList(i))
                    End If
                End If
            Next
        Next
    End Sub

    Private Sub findList(ByVal selectText As String, ByRef TempList As ObservableCollection(Of ObjectDatas))
        For i As Integer = 0 To AllList.Count - 1
            ' Host names are compared without case. Each xref row also pulls in the rows of the
            ' drawing it resolved to.
            If (AllList(i).HostDrawing.ToUpper = selectText.ToUpper) AndAlso Not TempList.Any(Function(d) d Is AllList(i)) Then
                ''finds datas to be added to the blankListView
                TempList.Add(AllList(i))
                If AllList(i).Type = FromZRX.LoadRes(273, "Xrefs") Then
                    Dim fullPath As String = getFullPath(AllList(i).FoundPath, AllList(i).FileName)
                    ''finds all nested references in drawing ( to be added to blankListView)
                    findList(fullPath, TempList)
                End If
            End If
        Next
    End Sub

    Private Sub BlankListView_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles BlankListView.MouseDown
        Dim lb As ListView = CType(sender, ListView)
        ' Clearing the selection also disables Edit until SelectionChanged sees a selected row
        ' again.
        lb.SelectedIndex = -1
        editPaths.IsEnabled = False
        lb.Focus()
    End Sub

    Private Sub BlankListView_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles BlankListView.SelectionChanged
        Dim sitem As ObjectDatas = TryCast(BlankListView.SelectedItem, ObjectDatas)
        ' This handler only enables Edit. Disabling is left to the mouse-down handler.
        If sitem IsNot Nothing Then
            editPaths.IsEnabled = True
        End If
    End Sub

    Private Sub editPaths_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles editPaths.Click
        EditPathFunction()
    End Sub

    Private Function findAndReplacePath(ByVal findPath As String, ByVal repPath As String, ByRef oldPath As String) As Boolean
        Dim changedFlag As Boolean = False
        If oldPath.IndexOf(findPath, StringComparison.CurrentCultureIgnoreCase) <> -1 Then
            changedFlag = True
            ' The match ignores case, but the whole result is lower-cased, not just the replaced
            ' part. For example, "C:\Old\Sub" with find "c:\old" and replace "D:\New" becomes
            ' "d:\new\sub". Every occurrence is replaced.
            oldPath = oldPath.ToLower.Replace(findPath.ToLower, repPath.ToLower)
        End If
        Return changedFlag
    End Function

    Private Sub findAndreplace_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles findAndreplace.Click


        Dim FandR As New findAndreplaceDlg

        ' With exactly one row selected, its saved path prefills the find box.
        If BlankListView.SelectedItems.Count = 1 Then
            Dim oneSitem As ObjectDatas = CType(BlankListView.SelectedItem, ObjectDatas)
            FandR.FindPath.Text = oneSitem.SavedPath

        End If
        Dim FAndRCon As New findAndreplaceDlgCon
        FandR.Replace_Container = FAndRCon
        FAndRCon.ReplaceHost.Child = FandR
        FAndRCon.ShowInTaskbar = False

        If FAndRCon.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Apply is enabled on OK even when no path matched.
            If applyChanges.IsEnabled = False Then
                applyChanges.IsEnabled = True
            End If
            ''AllList gets matched with the changed datas when changes are applied to the files


            '''''''current path to find
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim rFolderPath As String = FandR.RfolderPath
            Dim oFolderPath As String = FandR.OfolderPath
            ' Counts rows whose saved path changed.
            Dim countDrawings As Integer = 0
            Dim SItemList As New ObservableCollection(Of ObjectDatas)
            If TypeOf BlankListView.ItemsSource Is ObservableCollection(Of ObjectDatas) Then
                If BlankListView.SelectedItems.Count > 0 Then
                    ''only the selected items are changed
                    SItemList = New ObservableCollection(Of ObjectDatas)
                    For Each item As ObjectDatas In BlankListView.SelectedItems
                        SItemList.Add(item)
                    Next
                Else
                    ' With no selection, the visible rows are used. ItemsSource is the sorted copy
                    ' from SortList, and it holds the same objects as AllList.
                    SItemList = CType(BlankListView.ItemsSource, ObservableCollection(Of ObjectDatas))
                End If
            Else
                ' Before any tree node is selected, ItemsSource is still Nothing, so the whole
                ' AllList is searched.
                SItemList = AllList
            End If

            For Each sItem In SItemList
                ' SavedPath is a property passed ByRef, so VB copies the changed string back into
                ' the row when findAndReplacePath returns. The row's SavedPath changes only when a
                ' match was found.
                If findAndReplacePath(oFolderPath, rFolderPath, sItem.SavedPath) Then
                    countDrawings += 1
                    'status is updated everytime the saved path is changed
                    sItem.status = getStatus(sItem)
                    sItem.CFlag = True

                End If

            Next
            ''creates messagebox to say the total number of paths changed
            MsgBox(CStr(countDrawings) + " " + FromZRX.LoadRes(363, "paths have been replaced"), , FromZRX.LoadRes(306, "Reference Manager"))
        End If
        FandR = Nothing


    End Sub

    Private Sub applyChanges_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles applyChanges.Click
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''Pass all sitem that have CFlag true into new ObservableCollection(ObjectDatas)
        Dim FlagList As New ObservableCollection(Of ObjectDatas)
        'creates list of strings to hold the host drawings
        Dim strList As New List(Of String)
        'finds all sitems with CFlag true (means the paths have been changed) and adds these datas to a new list
        findChanges(FlagList, strList)
        If FlagList.Count <> 0 Then
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''Rewrite the paths which is included in the List<String>
            applyAllChanges(FlagList, strList)

        End If
        ''sets the button to Grayed out as the datas no longer have CFlag
        applyChanges.IsEnabled = False

    End Sub

    Public Sub findChanges(ByRef tempFlagList As ObservableCollection(Of ObjectDatas), ByRef strList As List(Of String))
        ''get tempList of ObjectDatas that have the Cflag true
        ''puts the tempList into tempFlagList and adds to string list
        For Each sitem In AllList
            ' Plot configuration rows are never written back, and their CFlag stays set.
            If sitem.CFlag = True AndAlso sitem.Type <> FromZRX.LoadRes(270, "Plot Configuration") Then
                tempFlagList.Add(sitem)

                If (inList(sitem.HostDrawing, strList) = False) Then
                    strList.Add(sitem.HostDrawing)
                End If

            End If
        Next
    End Sub

    Public Sub applyAllChanges(ByRef tempFlagList As ObservableCollection(Of ObjectDatas), ByRef strList As List(Of String))

        Dim filename As String
        'changes the cursor to the waiting symbol because of the load
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim saveSuccess As Integer = 0
        Dim updateRef As Integer = 0
        'goes through each filename (fullpath) in the host drawings list
        For Each filename In strList
            'creates a new database (unattached)
            Dim newdb As New Database(False, True)
            Try
                Dim cbefore As Integer = updateRef


                'reads each host drawing
                newdb.ReadDwgFile(filename, FileShare.ReadWrite, True, "")
                Dim manager As TransactionManager = newdb.TransactionManager

                Using ZcTran As Transaction = manager.StartTransaction()
                    'goes through each changed flag object in the tempflag list and checks if the full path (hostdrawing) is
                    'the same as the given string in the HostDrawing datatypes objectlist
                    For Each sitem In tempFlagList

                        'continues the for loop until the value "filename" is equal to the hostdrawing fullpath
                        If sitem.HostDrawing <> filename Then
                            Continue For
                        End If
                        'changes the found path to the saved path and changes the status in the ObjectDatas object
                        If sitem.status <> FromZRX.LoadRes(276, "Not Found") Then
                            sitem.FoundPath = sitem.SavedPath
                            sitem.status = FromZRX.LoadRes(277, "Resolved")
                        End If


                        ' Type holds the label text set when the row was built. These cases match
                        ' only while LoadRes returns the same texts as during reading.
                        Select Case sitem.Type
                            Case (FromZRX.LoadRes(268, "Images"))
                                Dim Dict2 As DBDictionary = CType(ZcTran.GetObject(newdb.NamedObjectsDictionaryId, OpenMode.ForRead, False), DBDictionary)
                                Dim image As DBObject = ZcTran.GetObject(Dict2.GetAt("ACAD_IMAGE_DICT"), OpenMode.ForWrite)
                                Dim Temp As DBDictionary = CType(image, DBDictionary)
                                For Each aRec As DBDictionaryEntry In Temp

                                    Dim imageDefId As ObjectId = aRec.Value
                                    Dim imageDef As DBObject = ZcTran.GetObject(imageDefId, OpenMode.ForWrite)
                                    If TypeOf imageDef Is RasterImageDef Then
                                        Dim imageDefCast As RasterImageDef = CType(imageDef, RasterImageDef)

                                        Dim tempFileName As String = Path.GetFileName(imageDefCast.SourceFileName)
                                        If tempFileName.ToUpper = sitem.FileName.ToUpper Then
                                            Try
                                                imageDefCast.ActiveFileName = getFullPath(sitem.SavedPath, sitem.FileName)
                                            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                                            End Try

                                            ''the datatype object sourcefilename = the SavedPath + imagefilename
                                            Try
                                                imageDefCast.SourceFileName = getFullPath(sitem.SavedPath, sitem.FileName)
                                            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                                            End Try

                                            ' For a file that is still missing, the active name
                                            ' goes back to the old found location. Only the source
                                            ' name keeps the edited path.
                                            If sitem.status = FromZRX.LoadRes(276, "Not Found") Then
                                                Try
                                                    imageDefCast.ActiveFileName = getFullPath(sitem.FoundPath, sitem.FileName)
                                                Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                                                End Try
                                            End If

                                            ' Load is not wrapped. A ZaldeLix exception here skips
                                            ' SaveAs for this whole drawing and goes to the
                                            ' failure message.
                                            imageDefCast.Load()
                                            updateRef += 1
                                            ' Leaves the inner loop and the Select, and goes on
                                            ' with the next row. Only the first image definition
                                            ' with this file name is updated for each row.
                                            GoTo nextSitem

                                        End If


                                    End If
                                Next

                            Case (FromZRX.LoadRes(273, "Xrefs"))
                                'For all xrefs, checks to see if the item was loaded
                                sitem.IsLoaded = AddedFiles.Contains(getFullPath(sitem.FoundPath, sitem.FileName).ToUpper)

                                Dim pbtr As BlockTable = CType(ZcTran.GetObject(newdb.BlockTableId, OpenMode.ForWrite), BlockTable)
                                For Each btrId As ObjectId In pbtr

                                    Dim pbtrBlock2 As BlockTableRecord = CType(ZcTran.GetObject(btrId, OpenMode.ForWrite), BlockTableRecord)

                                    If pbtrBlock2.IsFromExternalReference AndAlso Path.GetFileName(pbtrBlock2.PathName) = sitem.FileName Then
                                        pbtrBlock2.PathName = getFullPath(sitem.SavedPath, sitem.FileName)
                                        updateRef += 1
                                        ' Only the first external-reference block whose path has
                                        ' this file name is updated for each row.
                                        GoTo nextSitem
                                    End If

                                Next

                            Case Else

                                Dim tstbl As TextStyleTable = CType(ZcTran.GetObject(newdb.TextStyleTableId, OpenMode.ForWrite), TextStyleTable)
                                For Each btrId As ObjectId In tstbl


                                    Dim pTSTblRec As TextStyleTableRecord = CType(ZcTran.GetObject(btrId, OpenMode.ForWrite), TextStyleTableRecord)

                                    ' Unlike images and xrefs, fonts and shapes update every
                                    ' matching text style. One row can raise updateRef more than
                                    ' once.
                                    If sitem.Type = FromZRX.LoadRes(271, "Fonts") Then
                                        ''Check to see if this is a bigFont text style:
                                        If sitem.IsBigFont Then
                                            ' Big fonts are matched by style name and big-font
                                            ' file name together.
                                            If pTSTblRec.BigFontFileName <> "" AndAlso pTSTblRec.Name = sitem.ReferenceName AndAlso Path.GetFileName(pTSTblRec.BigFontFileName) = sitem.FileName Then
                                                pTSTblRec.BigFontFileName = getFullPath(sitem.SavedPath, sitem.FileName)
                                                updateRef += 1
                                            End If
                                        Else
                                            Dim shxOrTtfOrHasFontMap As String = pTSTblRec.FileName
                                            ' An empty FileName means the style names a typeface
                                            ' only. FontHelper maps it to a file the same way
                                            ' getFont did, so the name can match the row's
                                            ' FileName.
                                            If shxOrTtfOrHasFontMap.Length = 0 Then
                                                ''a TextStyleTableRecord in ZALDELIX 15 API may be:
                                                ''1. has font map
                                                ''2. TrueType font
                                                ''3. SHX font
                                                ''4. other font
                                                ''but ZALDELIX API cannot tell whether it is a TrueType or other font, so it is converted here
                                                Dim tmpFontDesc As EvnoTec.ZaldeLix.GraphicsInterface.FontDescriptor = pTSTblRec.Font
                                                shxOrTtfOrHasFontMap = FontHelper.getFontFileName(tmpFontDesc.TypeFace)
                                            End If
                                            If Path.GetFileName(shxOrTtfOrHasFontMap) = sitem.FileName And pTSTblRec.Name = sitem.ReferenceName Then
                                                pTSTblRec.FileName = getFullPath(sitem.SavedPath, sitem.FileName)
                                                updateRef += 1
                                            End If
                                        End If

                                    ElseIf sitem.Type = FromZRX.LoadRes(272, "Shapes") Then
                                        ' Shapes are matched by file name and shape flag only, not
                                        ' by style name.
                                        If Path.GetFileName(pTSTblRec.FileName) = sitem.FileName And pTSTblRec.IsShapeFile Then
                                            pTSTblRec.FileName = getFullPath(sitem.SavedPath, sitem.FileName)
                                            updateRef += 1
                                        End If

                                    End If
                                Next

                        End Select
nextSitem:
                        ' CFlag is cleared per row as it is processed. Rows handled before a
                        ' failure in this drawing lose the flag even though the drawing was not
                        ' saved.
                        sitem.CFlag = False
                    Next
                    ''''''''''''''''''''''''''''''''''''
                    'commit the transaction
                    ZcTran.Commit()

                End Using

                ''saves the references to the hostdrawing
                newdb.SaveAs(filename, newdb.OriginalFileVersion)


                ''''''If the number of updated references is larger than before this drawing
                ''''''Then saveSuccess is incremented
                If updateRef > cbefore Then
                    saveSuccess += 1
                End If

            Catch ex As EvnoTec.ZaldeLix.Runtime.Exception
                ''''If any of the saves failed
                ''''''cursor is reset to Arrow and msgbox is created with the name of the drawing that was not saved properly
                ''''''sets the cursor to wait and continues to save other drawings
                Me.Cursor = System.Windows.Input.Cursors.Arrow
                MsgBox(filename + FromZRX.LoadRes(282, " is failed to save!"), , FromZRX.LoadRes(306, "Reference Manager"))
                Me.Cursor = System.Windows.Input.Cursors.Wait
            Finally
                newdb.Dispose()
            End Try
        Next

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''On load completion
        ''''''Cursor set to arrow
        ''''''msgbox created to display information regarding changes
        Me.Cursor = System.Windows.Input.Cursors.Arrow
        Dim result As String = CStr(saveSuccess) + FromZRX.LoadRes(283, " host drawings updated successfully.") + vbNewLine + _
                                   CStr(updateRef) + FromZRX.LoadRes(284, " reference updated successfully.")

        MessageBox.Show(result, FromZRX.LoadRes(306, "Reference Manager"), MessageBoxButton.OK)

    End Sub
    ''' <summary>
    ''' Exact, case-sensitive comparison, so paths that differ only in case count as different
    ''' hosts.
    ''' </summary>
    Private Function inList(ByVal sList As String, ByVal strList As List(Of String)) As Boolean
        Dim flag As Boolean = False
        For Each item As String In strList
            If sList = item Then
                flag = True
                Exit For
            End If
        Next
        Return flag
    End Function

    Private Sub BlankListView_MouseDoubleClick(ByVal sender As Object, ByVal e As Windows.Input.MouseButtonEventArgs) Handles BlankListView.MouseDoubleClick
        If BlankListView.SelectedItems.Count > 0 Then
            EditPathFunction()
        End If

    End Sub


    Private Function getStatus(ByVal Sitem As ObjectDatas) As String
        Dim Status As String
        ' A fresh database only serves as the search context for FindFile.
        Dim newdb As New Database()
        Dim HostService As HostApplicationServices = HostApplicationServices.Current


        Status = ""
        ' Comparing with Nothing in VB also treats "" as Nothing, so an empty FoundPath goes to
        ' the search branch.
        If Sitem.FoundPath <> Nothing AndAlso Sitem.SavedPath.ToUpper = Sitem.FoundPath.ToUpper Then
            Status = FromZRX.LoadRes(277, "Resolved")
        Else
            Try
                Dim tempPath As String = getFullPath(Sitem.SavedPath, Sitem.FileName)
                ' The new saved full path is searched. If the search returns exactly that path,
                ' the file exists there while FoundPath still shows the old folder. Any other
                ' result, or an exception, means Not Found.
                If tempPath.ToUpper = HostService.FindFile(tempPath, newdb, FindFileHint.Default).ToUpper Then
                    ''file is found in different location
                    Status = FromZRX.LoadRes(278, "Found in different location")
                Else
                    Status = FromZRX.LoadRes(276, "Not Found")
                End If


            Catch e As EvnoTec.ZaldeLix.Runtime.Exception
                ''Foundpath is not found
                Status = FromZRX.LoadRes(276, "Not Found")
            End Try
        End If

        newdb.Dispose()
        Return Status

    End Function

    Private Sub EditPathFunction()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim changePathDlg2 As New editPathsDlg
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''a single selected item shows its saved path
        If BlankListView.SelectedItems.Count = 1 Then
            Dim oneSitem As ObjectDatas = CType(BlankListView.SelectedItem, ObjectDatas)
            changePathDlg2.TarPath.Text = oneSitem.SavedPath
        End If

        Dim changePathDlgCon2 As New editPathsDlgCon
        changePathDlg2.Edit_Container = changePathDlgCon2
        changePathDlgCon2.EditHost.Child = changePathDlg2
        changePathDlgCon2.ShowInTaskbar = False

        If changePathDlgCon2.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Apply is enabled on OK even if nothing ends up changed.
            If applyChanges.IsEnabled = False Then
                applyChanges.IsEnabled = True
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim TarPath As String = changePathDlg2.folderPath
            For t As Integer = 0 To BlankListView.SelectedItems.Count - 1

                Dim sitem As ObjectDatas = CType(BlankListView.SelectedItems(t), ObjectDatas)

                ' Either copies each row's own found folder into its saved path, or gives every
                ' selected row the same folder.
                If changePathDlg2.bAppFromFoundPath Then
                    sitem.SavedPath = sitem.FoundPath
                Else
                    sitem.SavedPath = TarPath
                End If

                ' Status follows the new saved path. CFlag marks the row for applyAllChanges.
                sitem.status = getStatus(sitem)
                sitem.CFlag = True


            Next
        End If
        changePathDlg2 = Nothing
    End Sub

    ''opens help file for refmanager
    Private Sub UserControl_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.F1 Then
            ' Wired through the KeyUp attribute in the XAML, not through Handles.
            FromZRX.zcedHelp("zaldelix.chm", "REFMANAGER", 0)
        End If
    End Sub

End Class
End Namespace
