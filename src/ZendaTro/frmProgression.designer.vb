<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgression
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents lblEtat As System.Windows.Forms.Label
    Friend WithEvents lblAvancement As System.Windows.Forms.Label
    Friend WithEvents pbar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnFermer As System.Windows.Forms.Button

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProgression))
        Me.pbar1 = New System.Windows.Forms.ProgressBar()
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.lblEtat = New System.Windows.Forms.Label()
        Me.lblAvancement = New System.Windows.Forms.Label()
        Me.btnFermer = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'pbar1
        '
        Me.pbar1.Location = New System.Drawing.Point(16, 120)
        Me.pbar1.Name = "pbar1"
        Me.pbar1.Size = New System.Drawing.Size(464, 23)
        Me.pbar1.Step = 100
        Me.pbar1.TabIndex = 0
        '
        'lblTitre
        '
        Me.lblTitre.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(16, 16)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(504, 23)
        Me.lblTitre.TabIndex = 1
        '
        'lblEtat
        '
        Me.lblEtat.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEtat.Location = New System.Drawing.Point(16, 64)
        Me.lblEtat.Name = "lblEtat"
        Me.lblEtat.Size = New System.Drawing.Size(504, 48)
        Me.lblEtat.TabIndex = 2
        '
        'lblAvancement
        '
        Me.lblAvancement.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvancement.Location = New System.Drawing.Point(472, 120)
        Me.lblAvancement.Name = "lblAvancement"
        Me.lblAvancement.Size = New System.Drawing.Size(48, 23)
        Me.lblAvancement.TabIndex = 3
        Me.lblAvancement.Text = "100 %"
        Me.lblAvancement.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnFermer
        '
        Me.btnFermer.Enabled = False
        Me.btnFermer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFermer.Location = New System.Drawing.Point(448, 152)
        Me.btnFermer.Name = "btnFermer"
        Me.btnFermer.Size = New System.Drawing.Size(75, 23)
        Me.btnFermer.TabIndex = 4
        Me.btnFermer.Text = "Fermer"
        '
        'frmProgression
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(536, 184)
        Me.Controls.Add(Me.btnFermer)
        Me.Controls.Add(Me.pbar1)
        Me.Controls.Add(Me.lblAvancement)
        Me.Controls.Add(Me.lblEtat)
        Me.Controls.Add(Me.lblTitre)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgression"
        Me.Text = "frmProgression"
        Me.ResumeLayout(False)

    End Sub

End Class
