' Stand-in for the earth viewer's COM library: one viewer with a camera over the globe; it renders
' nothing, its screenshots are blank placeholder pictures.
Imports System.Drawing
Imports System.Runtime.InteropServices

Public Enum AltitudeModeGE
    RelativeToGroundAltitudeGE = 1
End Enum

''' <summary>Where the camera looks: focus point in degrees, range in metres, tilt and azimuth in degrees.</summary>
Public Class CameraInfoGE
    Public Property FocusPointLatitude As Double
    Public Property FocusPointLongitude As Double
    Public Property FocusPointAltitudeMode As AltitudeModeGE = AltitudeModeGE.RelativeToGroundAltitudeGE
    Public Property Range As Double = 10000000.0
    Public Property Tilt As Double
    Public Property Azimuth As Double

    Friend Function Copy() As CameraInfoGE
        Return DirectCast(MemberwiseClone(), CameraInfoGE)
    End Function
End Class

''' <summary>The box of latitudes and longitudes the view shows, in degrees.</summary>
Public Class ViewExtentsGE
    Public Property North As Double
    Public Property South As Double
    Public Property West As Double
End Class

<ProgId("GoogleEarth.ApplicationGE")>
Public Class ApplicationGE
    ' The view is VIEW_WIDTH by VIEW_HEIGHT pixels seen through a vertical field of FIELD_OF_VIEW degrees.
    Private Const VIEW_WIDTH As Integer = 640
    Private Const VIEW_HEIGHT As Integer = 480
    Private Const FIELD_OF_VIEW As Double = 60.0
    Private Const EARTH_RADIUS_M As Double = 6371000.0

    Private m_camera As New CameraInfoGE()

    Public Function GetMainHwnd() As Integer
        Return 0
    End Function

    Public Function GetRenderHwnd() As Integer
        Return 0
    End Function

    Public Function IsOnline() As Integer
        Return 1
    End Function

    Public Function GetCamera(ByVal considerTerrain As Integer) As CameraInfoGE
        Return m_camera.Copy()
    End Function

    Public Sub SetCamera(ByVal camera As CameraInfoGE, ByVal speed As Double)
        m_camera = camera.Copy()
    End Sub

    ''' <summary>The ground seen from the camera looking straight down, as a latitude/longitude box.</summary>
    Public ReadOnly Property ViewExtents As ViewExtentsGE
        Get
            Dim halfHeight As Double = m_camera.Range * Math.Tan(FIELD_OF_VIEW / 2 * Math.PI / 180)
            Dim halfLat As Double = halfHeight / EARTH_RADIUS_M * 180 / Math.PI
            Dim cosLat As Double = Math.Max(0.000001, Math.Cos(m_camera.FocusPointLatitude * Math.PI / 180))
            Dim halfLon As Double = halfLat * VIEW_WIDTH / VIEW_HEIGHT / cosLat
            Dim ext As New ViewExtentsGE()
            ext.North = m_camera.FocusPointLatitude + halfLat
            ext.South = m_camera.FocusPointLatitude - halfLat
            ext.West = m_camera.FocusPointLongitude - halfLon
            Return ext
        End Get
    End Property

    ''' <summary>Writes a blank grey picture of the view's size (JPEG) in place of a rendering.</summary>
    Public Sub SaveScreenShot(ByVal fileName As String, ByVal quality As Integer)
        Using bmp As New Bitmap(VIEW_WIDTH, VIEW_HEIGHT)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Gray)
            End Using
            bmp.Save(fileName, Imaging.ImageFormat.Jpeg)
        End Using
    End Sub
End Class
