<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMenu
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlEcrans = New System.Windows.Forms.Panel()
        Me.lblQuitter = New System.Windows.Forms.Label()
        Me.lblQuestionPreliminaire = New System.Windows.Forms.Label()
        Me.lblChoixScenario = New System.Windows.Forms.Label()
        Me.lblficheclient = New System.Windows.Forms.Label()
        Me.lblrechercheclient = New System.Windows.Forms.Label()
        Me.lblcreationclient = New System.Windows.Forms.Label()
        Me.lblchoisirclient = New System.Windows.Forms.Label()
        Me.lbltitreZone = New System.Windows.Forms.Label()
        Me.pnlEcrans.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlEcrans
        '
        Me.pnlEcrans.Controls.Add(Me.lblQuitter)
        Me.pnlEcrans.Location = New System.Drawing.Point(8, 201)
        Me.pnlEcrans.Name = "pnlEcrans"
        Me.pnlEcrans.Size = New System.Drawing.Size(203, 119)
        Me.pnlEcrans.TabIndex = 49
        '
        'lblQuitter
        '
        Me.lblQuitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblQuitter.BackColor = System.Drawing.Color.Black
        Me.lblQuitter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblQuitter.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuitter.ForeColor = System.Drawing.Color.White
        Me.lblQuitter.Location = New System.Drawing.Point(0, 96)
        Me.lblQuitter.Name = "lblQuitter"
        Me.lblQuitter.Size = New System.Drawing.Size(165, 23)
        Me.lblQuitter.TabIndex = 19
        Me.lblQuitter.Text = "Quitter"
        Me.lblQuitter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblQuestionPreliminaire
        '
        Me.lblQuestionPreliminaire.BackColor = System.Drawing.Color.Black
        Me.lblQuestionPreliminaire.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblQuestionPreliminaire.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuestionPreliminaire.ForeColor = System.Drawing.Color.White
        Me.lblQuestionPreliminaire.Location = New System.Drawing.Point(26, 143)
        Me.lblQuestionPreliminaire.Name = "lblQuestionPreliminaire"
        Me.lblQuestionPreliminaire.Size = New System.Drawing.Size(187, 23)
        Me.lblQuestionPreliminaire.TabIndex = 48
        Me.lblQuestionPreliminaire.Text = "Données Complémentaires"
        Me.lblQuestionPreliminaire.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblChoixScenario
        '
        Me.lblChoixScenario.BackColor = System.Drawing.Color.Black
        Me.lblChoixScenario.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblChoixScenario.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChoixScenario.ForeColor = System.Drawing.Color.White
        Me.lblChoixScenario.Location = New System.Drawing.Point(8, 175)
        Me.lblChoixScenario.Name = "lblChoixScenario"
        Me.lblChoixScenario.Size = New System.Drawing.Size(165, 23)
        Me.lblChoixScenario.TabIndex = 46
        Me.lblChoixScenario.Text = "Selection des études"
        Me.lblChoixScenario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblficheclient
        '
        Me.lblficheclient.BackColor = System.Drawing.Color.Black
        Me.lblficheclient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblficheclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblficheclient.ForeColor = System.Drawing.Color.White
        Me.lblficheclient.Location = New System.Drawing.Point(14, 120)
        Me.lblficheclient.Name = "lblficheclient"
        Me.lblficheclient.Size = New System.Drawing.Size(138, 23)
        Me.lblficheclient.TabIndex = 47
        Me.lblficheclient.Text = "Fiche client"
        Me.lblficheclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblrechercheclient
        '
        Me.lblrechercheclient.BackColor = System.Drawing.Color.Black
        Me.lblrechercheclient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblrechercheclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblrechercheclient.ForeColor = System.Drawing.Color.White
        Me.lblrechercheclient.Location = New System.Drawing.Point(15, 77)
        Me.lblrechercheclient.Name = "lblrechercheclient"
        Me.lblrechercheclient.Size = New System.Drawing.Size(165, 23)
        Me.lblrechercheclient.TabIndex = 43
        Me.lblrechercheclient.Text = "Rechercher un client"
        Me.lblrechercheclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblcreationclient
        '
        Me.lblcreationclient.BackColor = System.Drawing.Color.Black
        Me.lblcreationclient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblcreationclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcreationclient.ForeColor = System.Drawing.Color.White
        Me.lblcreationclient.Location = New System.Drawing.Point(14, 99)
        Me.lblcreationclient.Name = "lblcreationclient"
        Me.lblcreationclient.Size = New System.Drawing.Size(138, 23)
        Me.lblcreationclient.TabIndex = 44
        Me.lblcreationclient.Text = "Création d'un client"
        Me.lblcreationclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblchoisirclient
        '
        Me.lblchoisirclient.BackColor = System.Drawing.Color.Black
        Me.lblchoisirclient.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.lblchoisirclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblchoisirclient.ForeColor = System.Drawing.Color.White
        Me.lblchoisirclient.Location = New System.Drawing.Point(8, 54)
        Me.lblchoisirclient.Name = "lblchoisirclient"
        Me.lblchoisirclient.Size = New System.Drawing.Size(132, 23)
        Me.lblchoisirclient.TabIndex = 45
        Me.lblchoisirclient.Text = "Gestion des clients"
        Me.lblchoisirclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbltitreZone
        '
        Me.lbltitreZone.BackColor = System.Drawing.Color.Gray
        Me.lbltitreZone.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltitreZone.ForeColor = System.Drawing.Color.White
        Me.lbltitreZone.Location = New System.Drawing.Point(8, 5)
        Me.lbltitreZone.Name = "lbltitreZone"
        Me.lbltitreZone.Size = New System.Drawing.Size(193, 37)
        Me.lbltitreZone.TabIndex = 42
        Me.lbltitreZone.Text = "NOM NOM NOM DU DU DU LOGICIEL"
        Me.lbltitreZone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ucMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlEcrans)
        Me.Controls.Add(Me.lblQuestionPreliminaire)
        Me.Controls.Add(Me.lblChoixScenario)
        Me.Controls.Add(Me.lblficheclient)
        Me.Controls.Add(Me.lblrechercheclient)
        Me.Controls.Add(Me.lblcreationclient)
        Me.Controls.Add(Me.lblchoisirclient)
        Me.Controls.Add(Me.lbltitreZone)
        Me.DoubleBuffered = True
        Me.Name = "ucMenu"
        Me.Size = New System.Drawing.Size(210, 500)
        Me.pnlEcrans.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlEcrans As Panel
    Friend WithEvents lblQuitter As Label
    Friend WithEvents lblQuestionPreliminaire As Label
    Friend WithEvents lblChoixScenario As Label
    Friend WithEvents lblficheclient As Label
    Friend WithEvents lblrechercheclient As Label
    Friend WithEvents lblcreationclient As Label
    Friend WithEvents lblchoisirclient As Label
    Friend WithEvents lbltitreZone As Label
End Class
