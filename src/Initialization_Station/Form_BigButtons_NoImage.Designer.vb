Namespace Initialization_Station
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_BigButtons_NoImage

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnStation = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnStation
        '
        Me.btnStation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnStation.Font = New System.Drawing.Font("Segoe UI", 28.0!, System.Drawing.FontStyle.Bold)
        Me.btnStation.Name = "btnStation"
        Me.btnStation.TabIndex = 0
        Me.btnStation.Text = "Initialization Station"
        Me.btnStation.UseVisualStyleBackColor = True
        '
        'Form_BigButtons_NoImage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(640, 400)
        Me.Controls.Add(Me.btnStation)
        Me.Name = "Form_BigButtons_NoImage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Initialization Station"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnStation As System.Windows.Forms.Button

End Class
End Namespace
