''' <summary>
''' Modal form that hosts the GEViewer control in Host1 and, while open, installs itself as an
''' application-wide message filter. The filter forwards wheel messages to the viewer's render
''' window, swallows title-bar double-click commands, and turns U and N key releases into calls to
''' setUp and setNorth. The filter is registered on Load and removed on FormClosing, just before the
''' render is released.
''' </summary>
Public Class GeContainer
    Implements System.Windows.Forms.IMessageFilter

    Private Const WM_MouseWheel As Int32 = &H20A
    Private Const WM_SYSCOMMAND As Int32 = &H112
    Private Const SC_DOUBLECLICK As Int32 = &HF122
    Private Const WM_KEYUP As Int32 = &H101

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Utils.FromZRX.LoadRes(AppRes.IDS_GE_ImportToZALDELIX, "Import to ZALDELIX+")
        Application.AddMessageFilter(Me)
    End Sub

    Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage

        Dim ge As GEViewer = CType(Me.Host1.Child, GEViewer)
        If (m.Msg = WM_MouseWheel And ge.isGeStarted) Then
            ' Sign-extends the low 32 bits of WParam so CInt cannot overflow: 0x00000000FF880000
            ' becomes -7864320.
            Utils.NativeMethods.PostMessage(ge.GEHrender, WM_MouseWheel, CInt((m.WParam.ToInt64() << 32) >> 32), CInt(m.LParam))

        ElseIf (m.Msg = WM_SYSCOMMAND AndAlso CInt(m.WParam) = SC_DOUBLECLICK) Then
            Return True
        ElseIf (m.Msg = WM_KEYUP) Then
            If (CInt(m.WParam) = Keys.U) Then
                ge.setUp()
            ElseIf (CInt(m.WParam) = Keys.N) Then
                ge.setNorth()
            End If

        End If

        Return False
    End Function


    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Application.RemoveMessageFilter(Me)
        Dim ge As GEViewer = CType(Me.Host1.Child, GEViewer)
        ge.releaseGERender()
    End Sub


    Private Sub GeContainer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub
End Class
