''' <summary>
''' Sets its caption from resource string 308 when the form loads.
''' </summary>
Public Class editPathsDlgCon

    Private Sub editPathsDlgCon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Utils.FromZRX.LoadRes(308, "Edit Selected Paths")
    End Sub
End Class
