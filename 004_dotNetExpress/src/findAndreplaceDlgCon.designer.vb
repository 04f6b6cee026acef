<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class findAndreplaceDlgCon
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ReplaceHost = New System.Windows.Forms.Integration.ElementHost()
        Me.SuspendLayout()
        '
        'ReplaceHost
        '
        Me.ReplaceHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReplaceHost.Location = New System.Drawing.Point(0, 0)
        Me.ReplaceHost.Name = "ReplaceHost"
        Me.ReplaceHost.Size = New System.Drawing.Size(360, 150)
        Me.ReplaceHost.TabIndex = 0
        Me.ReplaceHost.Text = "ElementHost1"
        Me.ReplaceHost.Child = Nothing
        '
        'findAndreplaceDlgCon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(360, 150)
        Me.Controls.Add(Me.ReplaceHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "findAndreplaceDlgCon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find and Replace Selected Paths"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ReplaceHost As System.Windows.Forms.Integration.ElementHost
End Class
