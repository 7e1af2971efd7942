<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcImpressionCarrieres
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
        Me.pnlGeneral = New System.Windows.Forms.Panel()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.lblTrimTotaux = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.lblTrimEquivalents = New System.Windows.Forms.Label()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.lblTrimAssimiles = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.lblTrimCotises = New System.Windows.Forms.Label()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.lblAnneeFin = New System.Windows.Forms.Label()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.lblAnneeDebut = New System.Windows.Forms.Label()
        Me.lblTitreA = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.lblTitreTrimTotaux = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblTitreTrimEquivalents = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblTitreTrimAssimiles = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblTitreTrimCotises = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitrePeriode = New System.Windows.Forms.Label()
        Me.pnlGeneral.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.Panel10.SuspendLayout()
        Me.Panel12.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlGeneral
        '
        Me.pnlGeneral.BackColor = System.Drawing.Color.Black
        Me.pnlGeneral.Controls.Add(Me.Panel13)
        Me.pnlGeneral.Controls.Add(Me.Panel6)
        Me.pnlGeneral.Controls.Add(Me.Panel7)
        Me.pnlGeneral.Controls.Add(Me.Panel8)
        Me.pnlGeneral.Controls.Add(Me.Panel9)
        Me.pnlGeneral.Controls.Add(Me.Panel10)
        Me.pnlGeneral.Controls.Add(Me.Panel5)
        Me.pnlGeneral.Controls.Add(Me.Panel4)
        Me.pnlGeneral.Controls.Add(Me.Panel3)
        Me.pnlGeneral.Controls.Add(Me.Panel2)
        Me.pnlGeneral.Controls.Add(Me.Panel1)
        Me.pnlGeneral.Location = New System.Drawing.Point(4, 4)
        Me.pnlGeneral.Name = "pnlGeneral"
        Me.pnlGeneral.Size = New System.Drawing.Size(603, 150)
        Me.pnlGeneral.TabIndex = 0
        '
        'Panel13
        '
        Me.Panel13.BackColor = System.Drawing.Color.White
        Me.Panel13.Location = New System.Drawing.Point(0, 132)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(603, 20)
        Me.Panel13.TabIndex = 10
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.White
        Me.Panel6.Controls.Add(Me.lblTrimTotaux)
        Me.Panel6.Location = New System.Drawing.Point(202, 106)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(400, 25)
        Me.Panel6.TabIndex = 9
        '
        'lblTrimTotaux
        '
        Me.lblTrimTotaux.BackColor = System.Drawing.Color.White
        Me.lblTrimTotaux.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTrimTotaux.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrimTotaux.Location = New System.Drawing.Point(0, 0)
        Me.lblTrimTotaux.Name = "lblTrimTotaux"
        Me.lblTrimTotaux.Size = New System.Drawing.Size(400, 25)
        Me.lblTrimTotaux.TabIndex = 2
        Me.lblTrimTotaux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.White
        Me.Panel7.Controls.Add(Me.lblTrimEquivalents)
        Me.Panel7.Location = New System.Drawing.Point(202, 80)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(400, 25)
        Me.Panel7.TabIndex = 8
        '
        'lblTrimEquivalents
        '
        Me.lblTrimEquivalents.BackColor = System.Drawing.Color.White
        Me.lblTrimEquivalents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTrimEquivalents.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrimEquivalents.Location = New System.Drawing.Point(0, 0)
        Me.lblTrimEquivalents.Name = "lblTrimEquivalents"
        Me.lblTrimEquivalents.Size = New System.Drawing.Size(400, 25)
        Me.lblTrimEquivalents.TabIndex = 2
        Me.lblTrimEquivalents.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.White
        Me.Panel8.Controls.Add(Me.lblTrimAssimiles)
        Me.Panel8.Location = New System.Drawing.Point(202, 54)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(400, 25)
        Me.Panel8.TabIndex = 7
        '
        'lblTrimAssimiles
        '
        Me.lblTrimAssimiles.BackColor = System.Drawing.Color.White
        Me.lblTrimAssimiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTrimAssimiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrimAssimiles.Location = New System.Drawing.Point(0, 0)
        Me.lblTrimAssimiles.Name = "lblTrimAssimiles"
        Me.lblTrimAssimiles.Size = New System.Drawing.Size(400, 25)
        Me.lblTrimAssimiles.TabIndex = 2
        Me.lblTrimAssimiles.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.White
        Me.Panel9.Controls.Add(Me.lblTrimCotises)
        Me.Panel9.Location = New System.Drawing.Point(202, 28)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(400, 25)
        Me.Panel9.TabIndex = 6
        '
        'lblTrimCotises
        '
        Me.lblTrimCotises.BackColor = System.Drawing.Color.White
        Me.lblTrimCotises.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTrimCotises.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrimCotises.Location = New System.Drawing.Point(0, 0)
        Me.lblTrimCotises.Name = "lblTrimCotises"
        Me.lblTrimCotises.Size = New System.Drawing.Size(400, 25)
        Me.lblTrimCotises.TabIndex = 2
        Me.lblTrimCotises.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.Black
        Me.Panel10.Controls.Add(Me.Panel12)
        Me.Panel10.Controls.Add(Me.Panel11)
        Me.Panel10.Controls.Add(Me.lblTitreA)
        Me.Panel10.Location = New System.Drawing.Point(202, 2)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(400, 25)
        Me.Panel10.TabIndex = 5
        '
        'Panel12
        '
        Me.Panel12.BackColor = System.Drawing.Color.White
        Me.Panel12.Controls.Add(Me.lblAnneeFin)
        Me.Panel12.Location = New System.Drawing.Point(220, 0)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(180, 25)
        Me.Panel12.TabIndex = 7
        '
        'lblAnneeFin
        '
        Me.lblAnneeFin.BackColor = System.Drawing.Color.White
        Me.lblAnneeFin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAnneeFin.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnneeFin.Location = New System.Drawing.Point(0, 0)
        Me.lblAnneeFin.Name = "lblAnneeFin"
        Me.lblAnneeFin.Size = New System.Drawing.Size(180, 25)
        Me.lblAnneeFin.TabIndex = 2
        Me.lblAnneeFin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel11
        '
        Me.Panel11.BackColor = System.Drawing.Color.White
        Me.Panel11.Controls.Add(Me.lblAnneeDebut)
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(180, 25)
        Me.Panel11.TabIndex = 6
        '
        'lblAnneeDebut
        '
        Me.lblAnneeDebut.BackColor = System.Drawing.Color.White
        Me.lblAnneeDebut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAnneeDebut.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnneeDebut.Location = New System.Drawing.Point(0, 0)
        Me.lblAnneeDebut.Name = "lblAnneeDebut"
        Me.lblAnneeDebut.Size = New System.Drawing.Size(180, 25)
        Me.lblAnneeDebut.TabIndex = 1
        Me.lblAnneeDebut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitreA
        '
        Me.lblTitreA.BackColor = System.Drawing.Color.White
        Me.lblTitreA.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreA.Location = New System.Drawing.Point(181, 0)
        Me.lblTitreA.Name = "lblTitreA"
        Me.lblTitreA.Size = New System.Drawing.Size(38, 25)
        Me.lblTitreA.TabIndex = 8
        Me.lblTitreA.Text = "à"
        Me.lblTitreA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.White
        Me.Panel5.Controls.Add(Me.lblTitreTrimTotaux)
        Me.Panel5.Location = New System.Drawing.Point(1, 106)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(200, 25)
        Me.Panel5.TabIndex = 4
        '
        'lblTitreTrimTotaux
        '
        Me.lblTitreTrimTotaux.BackColor = System.Drawing.Color.White
        Me.lblTitreTrimTotaux.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitreTrimTotaux.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreTrimTotaux.Location = New System.Drawing.Point(0, 0)
        Me.lblTitreTrimTotaux.Name = "lblTitreTrimTotaux"
        Me.lblTitreTrimTotaux.Size = New System.Drawing.Size(200, 25)
        Me.lblTitreTrimTotaux.TabIndex = 1
        Me.lblTitreTrimTotaux.Text = "Total périodes"
        Me.lblTitreTrimTotaux.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.White
        Me.Panel4.Controls.Add(Me.lblTitreTrimEquivalents)
        Me.Panel4.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.Panel4.Location = New System.Drawing.Point(1, 80)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(200, 25)
        Me.Panel4.TabIndex = 3
        '
        'lblTitreTrimEquivalents
        '
        Me.lblTitreTrimEquivalents.BackColor = System.Drawing.Color.White
        Me.lblTitreTrimEquivalents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitreTrimEquivalents.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreTrimEquivalents.Location = New System.Drawing.Point(0, 0)
        Me.lblTitreTrimEquivalents.Name = "lblTitreTrimEquivalents"
        Me.lblTitreTrimEquivalents.Size = New System.Drawing.Size(200, 25)
        Me.lblTitreTrimEquivalents.TabIndex = 1
        Me.lblTitreTrimEquivalents.Text = "Trimestres Equivalents"
        Me.lblTitreTrimEquivalents.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.Controls.Add(Me.lblTitreTrimAssimiles)
        Me.Panel3.Location = New System.Drawing.Point(1, 54)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(200, 25)
        Me.Panel3.TabIndex = 2
        '
        'lblTitreTrimAssimiles
        '
        Me.lblTitreTrimAssimiles.BackColor = System.Drawing.Color.White
        Me.lblTitreTrimAssimiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitreTrimAssimiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreTrimAssimiles.Location = New System.Drawing.Point(0, 0)
        Me.lblTitreTrimAssimiles.Name = "lblTitreTrimAssimiles"
        Me.lblTitreTrimAssimiles.Size = New System.Drawing.Size(200, 25)
        Me.lblTitreTrimAssimiles.TabIndex = 1
        Me.lblTitreTrimAssimiles.Text = "Trimestres Assimilés"
        Me.lblTitreTrimAssimiles.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.lblTitreTrimCotises)
        Me.Panel2.Location = New System.Drawing.Point(1, 28)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(200, 25)
        Me.Panel2.TabIndex = 1
        '
        'lblTitreTrimCotises
        '
        Me.lblTitreTrimCotises.BackColor = System.Drawing.Color.White
        Me.lblTitreTrimCotises.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitreTrimCotises.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreTrimCotises.Location = New System.Drawing.Point(0, 0)
        Me.lblTitreTrimCotises.Name = "lblTitreTrimCotises"
        Me.lblTitreTrimCotises.Size = New System.Drawing.Size(200, 25)
        Me.lblTitreTrimCotises.TabIndex = 1
        Me.lblTitreTrimCotises.Text = "Trimestres cotisés"
        Me.lblTitreTrimCotises.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblTitrePeriode)
        Me.Panel1.Location = New System.Drawing.Point(1, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(200, 25)
        Me.Panel1.TabIndex = 0
        '
        'lblTitrePeriode
        '
        Me.lblTitrePeriode.BackColor = System.Drawing.Color.White
        Me.lblTitrePeriode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitrePeriode.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitrePeriode.Location = New System.Drawing.Point(0, 0)
        Me.lblTitrePeriode.Name = "lblTitrePeriode"
        Me.lblTitrePeriode.Size = New System.Drawing.Size(200, 25)
        Me.lblTitrePeriode.TabIndex = 0
        Me.lblTitrePeriode.Text = "Période de"
        Me.lblTitrePeriode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UcImpressionCarrieres
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pnlGeneral)
        Me.DoubleBuffered = True
        Me.Name = "UcImpressionCarrieres"
        Me.Size = New System.Drawing.Size(609, 160)
        Me.pnlGeneral.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.Panel12.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlGeneral As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblTitrePeriode As System.Windows.Forms.Label
    Friend WithEvents lblTrimTotaux As System.Windows.Forms.Label
    Friend WithEvents lblTrimEquivalents As System.Windows.Forms.Label
    Friend WithEvents lblTrimAssimiles As System.Windows.Forms.Label
    Friend WithEvents lblTrimCotises As System.Windows.Forms.Label
    Friend WithEvents lblAnneeFin As System.Windows.Forms.Label
    Friend WithEvents lblAnneeDebut As System.Windows.Forms.Label
    Friend WithEvents lblTitreTrimTotaux As Label
    Friend WithEvents lblTitreTrimEquivalents As Label
    Friend WithEvents lblTitreTrimAssimiles As Label
    Friend WithEvents lblTitreTrimCotises As Label
    Friend WithEvents lblTitreA As Label
    Friend WithEvents Panel13 As Panel
End Class
