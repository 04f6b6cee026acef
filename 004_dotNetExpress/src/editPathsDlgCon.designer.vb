<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class editPathsDlgCon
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
        Me.EditHost = New System.Windows.Forms.Integration.ElementHost()
        Me.SuspendLayout()
        '
        'EditHost
        '
        Me.EditHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditHost.Location = New System.Drawing.Point(0, 0)
        Me.EditHost.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.EditHost.Name = "EditHost"
        Me.EditHost.Size = New System.Drawing.Size(480, 155)
        Me.EditHost.TabIndex = 0
        Me.EditHost.Text = "ElementHost1"
        Me.EditHost.Child = Nothing
        '
        'editPathsDlgCon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(480, 155)
        Me.Controls.Add(Me.EditHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "editPathsDlgCon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Selected Paths"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents EditHost As System.Windows.Forms.Integration.ElementHost
End Class
