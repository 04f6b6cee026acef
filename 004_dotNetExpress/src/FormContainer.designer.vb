<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormContainer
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
        Me.EHost = New System.Windows.Forms.Integration.ElementHost()
        Me.SuspendLayout()
        '
        'EHost
        '
        Me.EHost.AutoSize = True
        Me.EHost.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EHost.Location = New System.Drawing.Point(0, 0)
        Me.EHost.Name = "EHost"
        Me.EHost.Size = New System.Drawing.Size(784, 562)
        Me.EHost.TabIndex = 0
        Me.EHost.Text = "ElementHost1"
        Me.EHost.Child = Nothing
        '
        'FormContainer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.EHost)
        Me.Name = "FormContainer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FormContainer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EHost As System.Windows.Forms.Integration.ElementHost
End Class
