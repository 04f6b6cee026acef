<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeContainer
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
        Me.Host1 = New System.Windows.Forms.Integration.ElementHost()
        Me.SuspendLayout()
        '
        'Host1
        '
        Me.Host1.AutoSize = True
        Me.Host1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Host1.Location = New System.Drawing.Point(0, 0)
        Me.Host1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Host1.Name = "Host1"
        Me.Host1.Size = New System.Drawing.Size(792, 891)
        Me.Host1.TabIndex = 0
        Me.Host1.Text = "ElementHost1"
        Me.Host1.Child = Nothing
        '
        'GeContainer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 891)
        Me.Controls.Add(Me.Host1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.Name = "GeContainer"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import to ZALDELIX+"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Host1 As System.Windows.Forms.Integration.ElementHost
End Class
