<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAide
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
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.rtbAide = New System.Windows.Forms.RichTextBox()
        Me.bFermer = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblTitre
        '
        Me.lblTitre.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitre.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(484, 30)
        '
        'rtbAide
        '
        Me.rtbAide.BackColor = System.Drawing.Color.White
        Me.rtbAide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbAide.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbAide.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.rtbAide.Name = "rtbAide"
        Me.rtbAide.ReadOnly = True
        '
        'bFermer
        '
        Me.bFermer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.bFermer.Name = "bFermer"
        Me.bFermer.Size = New System.Drawing.Size(484, 30)
        Me.bFermer.Text = "Fermer"
        '
        'frmAide
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(484, 361)
        Me.Controls.Add(Me.rtbAide)
        Me.Controls.Add(Me.bFermer)
        Me.Controls.Add(Me.lblTitre)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAide"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Aide"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents rtbAide As System.Windows.Forms.RichTextBox
    Friend WithEvents bFermer As System.Windows.Forms.Button
End Class
