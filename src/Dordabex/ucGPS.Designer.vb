<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGPS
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
        Me.pbImageGPS = New System.Windows.Forms.PictureBox()
        Me.lblTitre = New System.Windows.Forms.Label()
        CType(Me.pbImageGPS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbImageGPS
        '
        Me.pbImageGPS.Dock = System.Windows.Forms.DockStyle.Left
        Me.pbImageGPS.Image = My.Resources.Resources.bt_gps
        Me.pbImageGPS.Location = New System.Drawing.Point(0, 0)
        Me.pbImageGPS.Name = "pbImageGPS"
        Me.pbImageGPS.Size = New System.Drawing.Size(50, 52)
        Me.pbImageGPS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbImageGPS.TabIndex = 0
        Me.pbImageGPS.TabStop = False
        '
        'lblTitre
        '
        Me.lblTitre.BackColor = System.Drawing.Color.Transparent
        Me.lblTitre.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblTitre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitre.Font = New System.Drawing.Font("Verdana", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(50, 0)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(238, 52)
        Me.lblTitre.TabIndex = 6
        Me.lblTitre.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucGPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblTitre)
        Me.Controls.Add(Me.pbImageGPS)
        Me.DoubleBuffered = True
        Me.Name = "ucGPS"
        Me.Size = New System.Drawing.Size(288, 52)
        CType(Me.pbImageGPS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pbImageGPS As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitre As System.Windows.Forms.Label

End Class
