<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSaisieEntete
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
        Me.pnlEntete = New System.Windows.Forms.Panel()
        Me.chkCheckAll = New System.Windows.Forms.CheckBox()
        Me.imgAgrandissement = New System.Windows.Forms.PictureBox()
        Me.imgReduction = New System.Windows.Forms.PictureBox()
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.pnlEntete.SuspendLayout()
        CType(Me.imgAgrandissement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgReduction, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlEntete
        '
        Me.pnlEntete.BackColor = System.Drawing.Color.Lime
        Me.pnlEntete.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlEntete.Controls.Add(Me.chkCheckAll)
        Me.pnlEntete.Controls.Add(Me.imgAgrandissement)
        Me.pnlEntete.Controls.Add(Me.imgReduction)
        Me.pnlEntete.Controls.Add(Me.lblTitre)
        Me.pnlEntete.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEntete.Location = New System.Drawing.Point(0, 0)
        Me.pnlEntete.Name = "pnlEntete"
        Me.pnlEntete.Size = New System.Drawing.Size(150, 150)
        Me.pnlEntete.TabIndex = 0
        '
        'chkCheckAll
        '
        Me.chkCheckAll.AutoSize = True
        Me.chkCheckAll.BackColor = System.Drawing.Color.Transparent
        Me.chkCheckAll.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkCheckAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkCheckAll.Location = New System.Drawing.Point(0, 0)
        Me.chkCheckAll.Name = "chkCheckAll"
        Me.chkCheckAll.Size = New System.Drawing.Size(148, 148)
        Me.chkCheckAll.TabIndex = 4
        Me.chkCheckAll.UseVisualStyleBackColor = False
        '
        'imgAgrandissement
        '
        Me.imgAgrandissement.Image = Global.Dordabex.My.Resources.Resources.expand
        Me.imgAgrandissement.Location = New System.Drawing.Point(-1, -1)
        Me.imgAgrandissement.Name = "imgAgrandissement"
        Me.imgAgrandissement.Size = New System.Drawing.Size(14, 14)
        Me.imgAgrandissement.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgAgrandissement.TabIndex = 3
        Me.imgAgrandissement.TabStop = False
        '
        'imgReduction
        '
        Me.imgReduction.Image = Global.Dordabex.My.Resources.Resources.collapse
        Me.imgReduction.Location = New System.Drawing.Point(-1, -1)
        Me.imgReduction.Name = "imgReduction"
        Me.imgReduction.Size = New System.Drawing.Size(14, 14)
        Me.imgReduction.TabIndex = 2
        Me.imgReduction.TabStop = False
        '
        'lblTitre
        '
        Me.lblTitre.BackColor = System.Drawing.Color.Transparent
        Me.lblTitre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitre.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(0, 0)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(148, 148)
        Me.lblTitre.TabIndex = 0
        Me.lblTitre.Text = "aaa"
        Me.lblTitre.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UcSaisieEntete
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlEntete)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Name = "UcSaisieEntete"
        Me.pnlEntete.ResumeLayout(False)
        Me.pnlEntete.PerformLayout()
        CType(Me.imgAgrandissement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgReduction, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlEntete As System.Windows.Forms.Panel
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents imgReduction As System.Windows.Forms.PictureBox
    Friend WithEvents imgAgrandissement As System.Windows.Forms.PictureBox
    Friend WithEvents chkCheckAll As System.Windows.Forms.CheckBox
End Class
