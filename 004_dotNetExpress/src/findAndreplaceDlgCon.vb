''' <summary>
''' Sets the form's caption from resource string 307 whenever it loads.
''' </summary>
Public Class findAndreplaceDlgCon

    Private Sub findAndreplaceDlgCon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Utils.FromZRX.LoadRes(307, "Find and Replace Selected Paths")
    End Sub
End Class
