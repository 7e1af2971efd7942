<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImportDonneesClients
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImportDonneesClients))
        Me.txtFichierSelectionne = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ok_rose = New System.Windows.Forms.PictureBox()
        Me.ok_violet = New System.Windows.Forms.PictureBox()
        Me.ok_vertfonce = New System.Windows.Forms.PictureBox()
        Me.ok_jaune = New System.Windows.Forms.PictureBox()
        Me.ok_vertclair = New System.Windows.Forms.PictureBox()
        Me.ok_orange = New System.Windows.Forms.PictureBox()
        Me.ok_bleu = New System.Windows.Forms.PictureBox()
        Me.txtDéroulement = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnAnnuler = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        CType(Me.ok_rose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ok_violet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ok_vertfonce, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ok_jaune, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ok_vertclair, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ok_orange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ok_bleu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtFichierSelectionne
        '
        Me.txtFichierSelectionne.Location = New System.Drawing.Point(3, 12)
        Me.txtFichierSelectionne.Name = "txtFichierSelectionne"
        Me.txtFichierSelectionne.Size = New System.Drawing.Size(271, 20)
        Me.txtFichierSelectionne.TabIndex = 5
        '
        'Button1
        '
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.ForeColor = System.Drawing.SystemColors.ActiveBorder
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.Location = New System.Drawing.Point(280, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(35, 32)
        Me.Button1.TabIndex = 6
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ok_rose
        '
        Me.ok_rose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_rose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_rose.Image = My.Resources.Resources.bt_ok_rose
        Me.ok_rose.Location = New System.Drawing.Point(323, 10)
        Me.ok_rose.Name = "ok_rose"
        Me.ok_rose.Size = New System.Drawing.Size(24, 24)
        Me.ok_rose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_rose.TabIndex = 13
        Me.ok_rose.TabStop = False
        '
        'ok_violet
        '
        Me.ok_violet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_violet.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_violet.Image = My.Resources.Resources.bt_ok_violet
        Me.ok_violet.Location = New System.Drawing.Point(354, 10)
        Me.ok_violet.Name = "ok_violet"
        Me.ok_violet.Size = New System.Drawing.Size(24, 24)
        Me.ok_violet.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_violet.TabIndex = 11
        Me.ok_violet.TabStop = False
        '
        'ok_vertfonce
        '
        Me.ok_vertfonce.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_vertfonce.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_vertfonce.Image = My.Resources.Resources.bt_ok_vertfonce
        Me.ok_vertfonce.Location = New System.Drawing.Point(384, 10)
        Me.ok_vertfonce.Name = "ok_vertfonce"
        Me.ok_vertfonce.Size = New System.Drawing.Size(24, 24)
        Me.ok_vertfonce.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_vertfonce.TabIndex = 12
        Me.ok_vertfonce.TabStop = False
        '
        'ok_jaune
        '
        Me.ok_jaune.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_jaune.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_jaune.Image = My.Resources.Resources.bt_ok_jaune
        Me.ok_jaune.Location = New System.Drawing.Point(414, 10)
        Me.ok_jaune.Name = "ok_jaune"
        Me.ok_jaune.Size = New System.Drawing.Size(24, 24)
        Me.ok_jaune.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_jaune.TabIndex = 10
        Me.ok_jaune.TabStop = False
        '
        'ok_vertclair
        '
        Me.ok_vertclair.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_vertclair.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_vertclair.Image = My.Resources.Resources.bt_ok_vertclair
        Me.ok_vertclair.Location = New System.Drawing.Point(444, 10)
        Me.ok_vertclair.Name = "ok_vertclair"
        Me.ok_vertclair.Size = New System.Drawing.Size(24, 24)
        Me.ok_vertclair.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_vertclair.TabIndex = 7
        Me.ok_vertclair.TabStop = False
        '
        'ok_orange
        '
        Me.ok_orange.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_orange.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_orange.Image = My.Resources.Resources.bt_ok_orange
        Me.ok_orange.Location = New System.Drawing.Point(474, 10)
        Me.ok_orange.Name = "ok_orange"
        Me.ok_orange.Size = New System.Drawing.Size(24, 24)
        Me.ok_orange.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_orange.TabIndex = 8
        Me.ok_orange.TabStop = False
        '
        'ok_bleu
        '
        Me.ok_bleu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ok_bleu.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ok_bleu.Image = My.Resources.Resources.bt_ok_bleu
        Me.ok_bleu.Location = New System.Drawing.Point(504, 10)
        Me.ok_bleu.Name = "ok_bleu"
        Me.ok_bleu.Size = New System.Drawing.Size(24, 24)
        Me.ok_bleu.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ok_bleu.TabIndex = 9
        Me.ok_bleu.TabStop = False
        '
        'txtDéroulement
        '
        Me.txtDéroulement.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDéroulement.BackColor = System.Drawing.Color.White
        Me.txtDéroulement.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDéroulement.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(113, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.txtDéroulement.Location = New System.Drawing.Point(15, 123)
        Me.txtDéroulement.Multiline = True
        Me.txtDéroulement.Name = "txtDéroulement"
        Me.txtDéroulement.ReadOnly = True
        Me.txtDéroulement.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDéroulement.Size = New System.Drawing.Size(558, 192)
        Me.txtDéroulement.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtFichierSelectionne)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.ok_rose)
        Me.Panel1.Controls.Add(Me.ok_bleu)
        Me.Panel1.Controls.Add(Me.ok_violet)
        Me.Panel1.Controls.Add(Me.ok_orange)
        Me.Panel1.Controls.Add(Me.ok_vertfonce)
        Me.Panel1.Controls.Add(Me.ok_vertclair)
        Me.Panel1.Controls.Add(Me.ok_jaune)
        Me.Panel1.Location = New System.Drawing.Point(12, 229)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(482, 37)
        Me.Panel1.TabIndex = 15
        Me.Panel1.Visible = False
        '
        'btnAnnuler
        '
        Me.btnAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAnnuler.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.btnAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnuler.Location = New System.Drawing.Point(498, 329)
        Me.btnAnnuler.Name = "btnAnnuler"
        Me.btnAnnuler.Size = New System.Drawing.Size(75, 23)
        Me.btnAnnuler.TabIndex = 1
        Me.btnAnnuler.Text = "Fermer"
        Me.btnAnnuler.UseVisualStyleBackColor = True
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 123)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(63, 74)
        Me.PictureBox2.TabIndex = 51
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 89)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(558, 19)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Informations sur le traitement"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.White
        Me.PictureBox3.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(203, 30)
        Me.PictureBox3.TabIndex = 49
        Me.PictureBox3.TabStop = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.White
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(-11, -14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(590, 81)
        Me.Label3.TabIndex = 48
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'FrmImportDonneesClients
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(585, 370)
        Me.Controls.Add(Me.txtDéroulement)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnAnnuler)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmImportDonneesClients"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Assistant de mise à jour des données"
        CType(Me.ok_rose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ok_violet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ok_vertfonce, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ok_jaune, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ok_vertclair, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ok_orange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ok_bleu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtFichierSelectionne As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ok_rose As System.Windows.Forms.PictureBox
    Friend WithEvents ok_violet As System.Windows.Forms.PictureBox
    Friend WithEvents ok_vertfonce As System.Windows.Forms.PictureBox
    Friend WithEvents ok_jaune As System.Windows.Forms.PictureBox
    Friend WithEvents ok_vertclair As System.Windows.Forms.PictureBox
    Friend WithEvents ok_orange As System.Windows.Forms.PictureBox
    Friend WithEvents ok_bleu As System.Windows.Forms.PictureBox
    Friend WithEvents txtDéroulement As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnAnnuler As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
