<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcGraphDroitsRetraite
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlBulle = New System.Windows.Forms.Panel
        Me.lblManque = New System.Windows.Forms.Label
        Me.pbFlecheHaut = New System.Windows.Forms.PictureBox
        Me.pnlBulle.SuspendLayout()
        CType(Me.pbFlecheHaut, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBulle
        '
        Me.pnlBulle.BackgroundImage = My.Resources.bulle
        Me.pnlBulle.Controls.Add(Me.lblManque)
        Me.pnlBulle.Location = New System.Drawing.Point(563, 19)
        Me.pnlBulle.Name = "pnlBulle"
        Me.pnlBulle.Size = New System.Drawing.Size(150, 120)
        Me.pnlBulle.TabIndex = 1
        Me.pnlBulle.Visible = False
        '
        'lblManque
        '
        Me.lblManque.BackColor = System.Drawing.Color.Transparent
        Me.lblManque.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblManque.ForeColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.lblManque.Location = New System.Drawing.Point(0, 0)
        Me.lblManque.Name = "lblManque"
        Me.lblManque.Size = New System.Drawing.Size(150, 120)
        Me.lblManque.TabIndex = 0
        Me.lblManque.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbFlecheHaut
        '
        Me.pbFlecheHaut.ErrorImage = Nothing
        Me.pbFlecheHaut.Image = My.Resources.Fleche
        Me.pbFlecheHaut.Location = New System.Drawing.Point(376, 294)
        Me.pbFlecheHaut.Name = "pbFlecheHaut"
        Me.pbFlecheHaut.Size = New System.Drawing.Size(12, 12)
        Me.pbFlecheHaut.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbFlecheHaut.TabIndex = 3
        Me.pbFlecheHaut.TabStop = False
        Me.pbFlecheHaut.Visible = False
        '
        'UcGraphDroitsRetraite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pbFlecheHaut)
        Me.Controls.Add(Me.pnlBulle)
        Me.DoubleBuffered = True
        Me.Name = "UcGraphDroitsRetraite"
        Me.Size = New System.Drawing.Size(765, 600)
        Me.pnlBulle.ResumeLayout(False)
        CType(Me.pbFlecheHaut, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBulle As System.Windows.Forms.Panel
    Friend WithEvents lblManque As System.Windows.Forms.Label
    Friend WithEvents pbFlecheHaut As System.Windows.Forms.PictureBox

End Class
