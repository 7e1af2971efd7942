<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAffichageVOD
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.wbVideo = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'wbVideo
        '
        Me.wbVideo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbVideo.Name = "wbVideo"
        Me.wbVideo.ScrollBarsEnabled = False
        '
        'frmAffichageVOD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.wbVideo)
        Me.Name = "frmAffichageVOD"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vidéo"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents wbVideo As System.Windows.Forms.WebBrowser
End Class
