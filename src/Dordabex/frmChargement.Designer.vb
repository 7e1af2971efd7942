<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChargement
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
        Me.lblTexte = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblTexte
        '
        Me.lblTexte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTexte.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.lblTexte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblTexte.Name = "lblTexte"
        Me.lblTexte.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmChargement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(400, 120)
        Me.Controls.Add(Me.lblTexte)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmChargement"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Chargement"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTexte As System.Windows.Forms.Label
End Class
