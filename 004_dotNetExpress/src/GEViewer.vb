' Embeds the 3D render window of a Google Earth instance into this WPF control, lets the user
' capture the current view as an image, and places that image into the active drawing at
' real-world size. The constructor attaches to a running Google Earth or starts a hidden one, then
' reparents its render window into Picture1 and sizes it to fit. OK_Click then runs getPicture,
' which squares the camera and writes a temp image file, and InsertImage, which sizes the image
' from the view's latitude span and the chosen unit. isNew decides whether the Google Earth
' instance is killed on unload or has its render window handed back to its first parent.
Imports System
Imports System.Runtime.InteropServices
Imports dotNetExpress.Utils
Imports EARTHLib
Imports System.Threading
Imports EvnoTec.ZaldeLix.ApplicationServices
Imports EvnoTec.ZaldeLix.DatabaseServices
Imports EvnoTec.ZaldeLix.EditorInput
Imports EvnoTec.ZaldeLix.Geometry

Partial Public Class GEViewer
    Inherits System.Windows.Controls.UserControl

#Region "Declaration"
    ''' <summary>
    ''' Owner window; OK and Cancel both close it.
    ''' </summary>
    Public m_Container As GeContainer

    ''' <summary>
    ''' Google Earth main window; it receives the resize and paint messages.
    ''' </summary>
    Private GEHWnd As IntPtr
    Public GEHrender As IntPtr
    ''' <summary>
    ''' Parent of the render window before it was moved into Picture1, kept so releaseGERender can
    ''' put it back.
    ''' </summary>
    Private GEParentHrender As IntPtr
    Private fname As String
    ''' <summary>
    ''' Latitude/longitude extents read at insert time; they give the image height and are stored in
    ''' the image's XData.
    ''' </summary>
    Private GEExt As ViewExtentsGE

    ' Radius of the earth in kilometers
    Private Const EARTH_RADIUS As Integer = 6371
    Dim ge As ApplicationGE = Nothing
    Public isGeStarted As Boolean = False
    ''' <summary>
    ''' True only when this control created the Google Earth instance: it is hidden, its camera is
    ''' restored from config, and all its processes are killed on unload.
    ''' </summary>
    Dim isNew As Boolean = False
#End Region

    Sub initRes()

        tbUnit.Text = LoadRes(250, "Picture units:")
        OK.Content = LoadRes(142, "OK")
        Cancel.Content = LoadRes(143, "Cancel")
        Combo1.Items.Add(LoadRes(253, "Inches"))
        Combo1.Items.Add(LoadRes(254, "Feet"))
        Combo1.Items.Add(LoadRes(255, "Yards"))
        Combo1.Items.Add(LoadRes(256, "Miles"))
        Combo1.Items.Add(LoadRes(257, "Millimeters"))
        Combo1.Items.Add(LoadRes(258, "Centimeters"))
        Combo1.Items.Add(LoadRes(259, "Meters"))
        Combo1.Items.Add(LoadRes(260, "Kilometers"))
        chkBW.Content = LoadRes(264, "Import black and white picture")

    End Sub

    Sub New()

        ' This call is required by the designer.
        '这个方法只能首次调用。
        InitializeComponent()
        initRes()
        ' Add any initialization after the InitializeComponent() call.
        Dim strB As String
        Dim strC As String
        ' A missing or empty unit setting falls back to index 6 (Meters) and is written back.
        ' Setting SelectedIndex also fires Combo1_SelectionChanged, which saves it again.
        strC = GetString(-2147483647, getConfigPath(), "ZW_GE_UNIT")
        If strC Is Nothing Or strC = "" Then
            Combo1.SelectedIndex = 6
            SetString(-2147483647, getConfigPath(), "ZW_GE_UNIT", "6")
        Else
            Combo1.SelectedIndex = CInt(strC)
        End If
        strB = GetString(-2147483647, getConfigPath(), "ZW_GE_BWPic")
        ' Only a missing value or "0" leaves black-and-white off, so any other stored text turns
        ' it on.
        If strB Is Nothing Or strB = "0" Then
            chkBW.IsChecked = False
        Else
            chkBW.IsChecked = True
        End If
        If isGeStarted Then
            Exit Sub
        End If

        Try
            Dim proc As Process() = Nothing
            If getProc(proc) Then
                ' Attaches through GetObject to the executable of the first running "googleearth"
                ' process. If none is found, a new instance is created and marked as owned.
                ge = GetObject(proc(0).MainModule.FileName)
            Else
                isNew = True
                ge = New ApplicationGE
            End If
        Catch ex As Exception
            ' If attaching fails, a new instance is tried without setting isNew. If that also
            ' fails, the constructor returns with ge still Nothing.
            Try
                ge = New ApplicationGE
            Catch
                System.Windows.Forms.MessageBox.Show(LoadRes(263, "Error occured when starting Google Earth. Please start Google Earth Manually and try again."))
                Exit Sub
            End Try
        End Try

        'Get the Handle of 3D viewer window
        GEHWnd = ge.GetMainHwnd()
        If isNew Then
            NativeMethods.ShowWindowAsync(GEHWnd, 0) '隐藏
        End If

        'Wait for the ge engine to connect to the server and get the data
        Dim sta As Int32
        ' With a connection, spins until Google Earth reports it is online. Without one, it only
        ' waits a second.
        If InternetGetConnectedState(sta, 0) Then '检测网络状况
            While ge.IsOnline() = 0
            End While
        Else
            Thread.Sleep(1000)     'Wait 1 seconds app loading.
        End If
        isGeStarted = True
        'Get the render handle of 3D view
        GEHrender = ge.GetRenderHwnd()
        GEParentHrender = NativeMethods.GetParent(GEHrender)
        ' Moves the render window into Picture1's window, so Google Earth draws inside this
        ' control from then on.
        NativeMethods.SetParent(GEHrender, New IntPtr(Picture1.Handle.ToInt32()))
        ResizeGoogleControl()

        If isNew Then
            Dim lat, lon, alt As Double
            lat = CDbl(GetString(-2147483647, getConfigPath(), "FocusPointLatitude"))
            lon = CDbl(GetString(-2147483647, getConfigPath(), "FocusPointLongitude"))
            alt = CDbl(GetString(-2147483647, getConfigPath(), "Range"))

            ' The saved camera is restored only when latitude, longitude and range are all
            ' nonzero. It is set north-up and flat so a later capture needs no adjustment.
            If lat <> 0 And lon <> 0 And alt <> 0 Then
                Dim copy As New CameraInfoGE
                copy = ge.GetCamera(1)
                copy.FocusPointLongitude = lon
                copy.FocusPointLatitude = lat
                copy.Range = alt
                copy.Azimuth = 0
                copy.Tilt = 0
                copy.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
                ge.SetCamera(copy, 1000)
            End If
        End If
    End Sub
#Region "Resize GE control"
    ''' <summary>
    ''' Sizes the Google Earth main window so that its render client area exactly fills Picture1.
    ''' The difference between the main window and the render client area is added back to
    ''' Picture1's size. Example: a 1000x800 window with a 980x700 render area gives dw=20, dh=100,
    ''' so a 640x480 Picture1 leads to 660x580.
    ''' </summary>
    Private Sub ResizeGoogleControl()
        ' post call is necessary, because send seems not enough, to initialize drawing properly in GE
        ' all this had to be done in proper sequence, otherwise it doesn't work
        NativeMethods.SendMessage(GEHWnd, NativeMethods.WM_COMMAND, NativeMethods.WM_PAINT, 0)
        NativeMethods.PostMessage(GEHWnd, NativeMethods.WM_QT_PAINT, 0, 0)

        Dim wndRect As New RECT
        NativeMethods.GetWindowRect(GEHWnd, wndRect)

        Dim clRect As New RECT
        NativeMethods.GetClientRect(GEHrender, clRect)

        Dim dw As Integer = wndRect.Width - clRect.Width
        Dim dh As Integer = wndRect.Height - clRect.Height

        Dim newWidth As Integer = Picture1.Width + dw
        Dim newHeight As Integer = Picture1.Height + dh

        'GE resize control is embedded so we need to resize with proper values
        NativeMethods.SetWindowPos(GEHWnd, NativeMethods.HWND_TOP, 0, 0, newWidth, newHeight, NativeMethods.SWP_FRAMECHANGED)

        NativeMethods.SendMessage(GEHWnd, NativeMethods.WM_COMMAND, NativeMethods.WM_SIZE, 0)
    End Sub
#End Region

    ''' <summary>
    ''' Returns True and fills proc with every process named "googleearth". When none exist, proc is
    ''' left as passed.
    ''' </summary>
    Private Function getProc(ByRef proc As Process()) As Boolean
        Dim result As Boolean = False
        If System.Diagnostics.Process.GetProcessesByName("googleearth").Length > 0 Then
            proc = System.Diagnostics.Process.GetProcessesByName("googleearth")
            result = True
        End If

        Return result
    End Function

    ''' <summary>
    ''' Kills every "googleearth" process, not only the one this control started.
    ''' </summary>
    Private Sub killPro()
        Dim proc As Process() = Nothing
        If getProc(proc) Then
            For i As Integer = 0 To proc.Length - 1
                proc(i).Kill()
            Next
        End If
        proc = Nothing
    End Sub
    ''' <summary>
    ''' Hands the render window back to its first parent only when attached to a pre-existing
    ''' instance. An owned instance is killed instead on unload.
    ''' </summary>
    Public Sub releaseGERender()
        If Not isNew Then
            NativeMethods.SetParent(GEHrender, GEParentHrender)
        End If
    End Sub
#Region "Events"

    Private Sub UserControl_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        If isNew Then
            killPro()
        End If

    End Sub

    Private Sub UserControl_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

        ResizeGoogleControl()

    End Sub

    Private Sub OK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles OK.Click
        Dim bwPic As String
        Dim expfname As String = ""
        ' The picture is captured first, while the render window is still embedded. The container
        ' is closed before InsertImage prompts in the editor for a point.
        Call getPicture(expfname)
        If chkBW.IsChecked Then
            bwPic = "1"
        Else
            bwPic = "0"
        End If

        SetString(-2147483647, getConfigPath(), "ZW_GE_BWPic", bwPic)
        m_Container.Close()

        InsertImage(expfname)
    End Sub

    ''' <summary>
    ''' Copies Picture1's width by height from the top-left of the render window's device context
    ''' into a compatible bitmap, then saves it to expFName. The DC, bitmap and window DC are freed
    ''' in Finally even if saving throws.
    ''' </summary>
    Private Sub getColorPic(ByRef expFName)

        Dim w As Integer = Picture1.Width
        Dim h As Integer = Picture1.Height
        Dim absPt As System.Drawing.Point = Picture1.PointToScreen(Picture1.Location)
        Dim absX As Integer = absPt.X
        Dim absY As Integer = absPt.Y

        If GEHrender <> System.IntPtr.Zero Then
            Dim hDDC As IntPtr = NativeMethods.GetWindowDC(GEHrender)
            Dim hBMP As IntPtr = NativeMethods.CreateCompatibleBitmap(hDDC, w, h)
            Dim hCDC As IntPtr = NativeMethods.CreateCompatibleDC(hDDC)

            Try
                NativeMethods.SelectObject(hCDC, hBMP)
                NativeMethods.BitBlt(hCDC, 0, 0, w, h, hDDC, 0, 0, 13369376)

                Using bmp As System.Drawing.Bitmap = System.Drawing.Image.FromHbitmap(hBMP)
                    bmp.Save(expFName)
                End Using
            Finally
                NativeMethods.DeleteDC(hCDC)
                NativeMethods.DeleteObject(hBMP)
                NativeMethods.ReleaseDC(GEHrender, hDDC)
            End Try

        End If
    End Sub

    Private Sub getPicture(ByRef expFName As String)
        '将视图调正，方向朝北，窗口顶部指向北
        Dim cam As CameraInfoGE
        cam = ge.GetCamera(1)
        ' Any azimuth beyond 0.00001 in either direction, or tilt beyond 0.00001, counts as not
        ' north-up and flat. The user may decline the reset, and the capture then goes ahead as
        ' is.
        If (Math.Abs(cam.Azimuth) > 0.00001 Or cam.Tilt > 0.00001) Then
            If vbYes = MsgBox(LoadRes(261, "Your view in Google Earth is not regular. The result will be unexpected. Do you want to adjust?"), vbYesNo, LoadRes(262, "ZW_GE_Tool")) Then
                cam.Azimuth = 0
                cam.Tilt = 0
                cam.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
                ge.SetCamera(cam, 1000)
            End If
        End If

        ' The focus point and range are saved so the constructor can restore this view when it
        ' next starts its own instance.
        SetString(-2147483647, getConfigPath(), "FocusPointLatitude", cam.FocusPointLatitude)
        SetString(-2147483647, getConfigPath(), "FocusPointLongitude", cam.FocusPointLongitude)
        SetString(-2147483647, getConfigPath(), "Range", cam.Range)
        '生成临时文件名
        Dim fileExt As String
        Dim temp As String
        Dim num As Integer
        temp = System.IO.Path.GetTempPath()

        num = 0
        If chkBW.IsChecked Then
            fileExt = ".jpg"
        Else
            fileExt = ".png"
        End If
        ' Picks the first free temp name in sequence: ZW_GE_0, ZW_GE_1 and so on, with .jpg for
        ' black-and-white and .png for colour.
        fname = temp & "ZW_GE_" & num
        While Dir(fname & fileExt, FileAttribute.Normal) <> ""
            num = num + 1
            fname = temp & "ZW_GE_" & num
        End While

        ' Brief pause before capturing, after any camera change above.
        Thread.Sleep(100)
        expFName = fname & fileExt
        If chkBW.IsChecked Then
            ' Black-and-white uses Google Earth's own screenshot at quality 100. Colour reads
            ' pixels straight from the embedded render window.
            ge.SaveScreenShot(expFName, 100)
        Else
            getColorPic(expFName)
        End If

    End Sub

    Private Sub Combo1_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combo1.SelectionChanged
        SetString(-2147483647, getConfigPath(), "ZW_GE_UNIT", Combo1.SelectedIndex)
    End Sub

    Private Sub InsertImage(ByVal expFName As String)
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ept, hypt As Vector3d
        Dim pt As Point3d
        Dim pt1, pt2 As Double()

        Using doc.LockDocument
            Using trans As Transaction = db.TransactionManager.StartTransaction()
                ' Creates the image dictionary when the drawing has none. The image definition is
                ' then stored under the temp file's base name, for example "ZW_GE_0".
                Dim dict As ObjectId = RasterImageDef.GetImageDictionary(db)
                If dict.IsNull Then
                    dict = RasterImageDef.CreateImageDictionary(db)
                End If

                Dim dictObj As DBDictionary = trans.GetObject(dict, OpenMode.ForRead)

                Dim imgDef As New RasterImageDef()
                imgDef.SourceFileName = expFName
                imgDef.Load()

                dictObj.UpgradeOpen()
                Dim imgDefId As ObjectId = dictObj.SetAt(System.IO.Path.GetFileNameWithoutExtension(expFName), imgDef)
                trans.AddNewlyCreatedDBObject(imgDef, True)

                Dim img As New RasterImage()
                img.ImageDefId = imgDefId

                Dim ppo As New PromptPointOptions(vbLf & "Specify the insert point:")
                Dim ppr As PromptPointResult = doc.Editor.GetPoint(ppo)

                ' Cancelling the point prompt leaves without committing, so neither the definition
                ' nor the image is kept.
                If Not ppr.Status = PromptStatus.OK Then
                    Exit Sub
                End If

                pt = ppr.Value
                GEExt = ge.ViewExtents
                Dim dimh As Double
                Dim dimv As Double
                ' Kilometres per degree of latitude on a 6371 km sphere, about 111.19. Example: a
                ' view spanning 0.01 degrees north to south gives dimv of about 1.112 km.
                Dim onDegree As Double = 2 * EARTH_RADIUS * Math.PI / 360.0
                dimv = (GEExt.North - GEExt.South) * onDegree
                ' Converts kilometres to the unit chosen by Combo1's index, in its list order.
                ' Kilometers (index 7) has no case, so dimv stays in km. Example: with Meters,
                ' 1.112 km becomes 1112 units.
                Select Case Combo1.SelectedIndex
                    Case 0
                        dimv = dimv * 39370.0787
                    Case 1
                        dimv = dimv * 3280.8399
                    Case 2
                        dimv = dimv * 1093.6133
                    Case 3
                        dimv = dimv * 0.621371192
                    Case 4
                        dimv = dimv * 1000.0 * 1000.0
                    Case 5
                        dimv = dimv * 10000.0 * 10.0
                    Case 6
                        dimv = dimv * 1000.0
                End Select
                ' Width comes from the height times the image's aspect ratio. With a 4:3 image and
                ' dimv 1112, dimh is about 1482.
                Dim ratio As Double = img.ImageWidth / img.ImageHeight
                dimh = dimv * ratio
                hypt = New Vector3d(dimh, 0, 0) ' a direction vector parallel to the width of the image
                ept = New Vector3d(0, dimv, 0) ' a direction vector parallel to the height of the image

                ' The insert point is the image's lower-left corner, and the two vectors set its
                ' full width and height in drawing units.
                img.Orientation = New CoordinateSystem3d(pt, hypt, ept)

                Dim bt As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim btr As BlockTableRecord = trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                btr.AppendEntity(img)
                trans.AddNewlyCreatedDBObject(img, True)
                Dim tab As RegAppTable = trans.GetObject(db.RegAppTableId, OpenMode.ForWrite)
                Dim regappname As String = "ZW_GE_DATA"
                Dim rat As New RegAppTableRecord
                rat.Name = regappname
                ' Registers the application name only once per drawing; XData needs a registered
                ' application name.
                If Not tab.Has(regappname) Then
                    tab.Add(rat)
                    trans.AddNewlyCreatedDBObject(rat, True)
                End If
                ' Tags the image with the view's south and west edges and the unit index, so the
                ' image's geographic origin and scale can be recovered from it.
                img.XData = New ResultBuffer(New TypedValue(1001, regappname), New TypedValue(1040, GEExt.South), New TypedValue(1040, GEExt.West), New TypedValue(1070, Combo1.SelectedIndex))
                trans.Commit()
            End Using
        End Using

        Dim ZCAD As Object = Application.ZcadApplication
        pt1 = {pt.X, pt.Y, 0.0}
        ' Zooms to the window from the insert point to the image's opposite corner.
        pt2 = {pt.X + hypt.X, pt.Y + ept.Y, 0.0}
        ZCAD.ZoomWindow(pt1, pt2)

    End Sub

    Private Sub Cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Cancel.Click
        m_Container.Close()
    End Sub

    ''' <summary>
    ''' Flattens the view (tilt 0) but keeps the heading.
    ''' </summary>
    Public Sub setUp()
        Dim cam As CameraInfoGE
        cam = ge.GetCamera(1)
        cam.Tilt = 0
        cam.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
        ge.SetCamera(cam, 1000)
    End Sub
    ''' <summary>
    ''' Turns the view to face north but keeps the tilt.
    ''' </summary>
    Public Sub setNorth()
        Dim cam As CameraInfoGE
        cam = ge.GetCamera(1)
        cam.Azimuth = 0
        cam.FocusPointAltitudeMode = AltitudeModeGE.RelativeToGroundAltitudeGE
        ge.SetCamera(cam, 1000)
    End Sub
#End Region

End Class
