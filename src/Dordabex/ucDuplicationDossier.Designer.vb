<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucDuplicationDossier
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblEtudesSelectionnees = New System.Windows.Forms.Label()
        Me.btDupliquer = New System.Windows.Forms.Button()
        Me.lblNomClient = New System.Windows.Forms.Label()
        Me.lblNomEtudeDupliquer = New System.Windows.Forms.Label()
        Me.txtNomEtudeDupliquer = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblEtudesSelectionnees
        '
        Me.lblEtudesSelectionnees.AutoSize = True
        Me.lblEtudesSelectionnees.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEtudesSelectionnees.Location = New System.Drawing.Point(4, 44)
        Me.lblEtudesSelectionnees.Name = "lblEtudesSelectionnees"
        Me.lblEtudesSelectionnees.Size = New System.Drawing.Size(196, 16)
        Me.lblEtudesSelectionnees.TabIndex = 2
        Me.lblEtudesSelectionnees.Text = "> Pas d'étude sélectionnée"
        '
        'btDupliquer
        '
        Me.btDupliquer.BackgroundImage = My.Resources.Resources.btDupliquer
        Me.btDupliquer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btDupliquer.Location = New System.Drawing.Point(133, 118)
        Me.btDupliquer.Name = "btDupliquer"
        Me.btDupliquer.Size = New System.Drawing.Size(164, 44)
        Me.btDupliquer.TabIndex = 3
        Me.btDupliquer.UseVisualStyleBackColor = True
        '
        'lblNomClient
        '
        Me.lblNomClient.AutoSize = True
        Me.lblNomClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNomClient.Location = New System.Drawing.Point(4, 12)
        Me.lblNomClient.Name = "lblNomClient"
        Me.lblNomClient.Size = New System.Drawing.Size(194, 16)
        Me.lblNomClient.TabIndex = 4
        Me.lblNomClient.Text = "> Pas de client sélectionné"
        '
        'lblNomEtudeDupliquer
        '
        Me.lblNomEtudeDupliquer.AutoSize = True
        Me.lblNomEtudeDupliquer.Location = New System.Drawing.Point(4, 76)
        Me.lblNomEtudeDupliquer.Name = "lblNomEtudeDupliquer"
        Me.lblNomEtudeDupliquer.Size = New System.Drawing.Size(278, 13)
        Me.lblNomEtudeDupliquer.TabIndex = 5
        Me.lblNomEtudeDupliquer.Text = "Entrer un nom pour la nouvelle étude/le nouveau dossier "
        '
        'txtNomEtudeDupliquer
        '
        Me.txtNomEtudeDupliquer.Location = New System.Drawing.Point(7, 92)
        Me.txtNomEtudeDupliquer.Name = "txtNomEtudeDupliquer"
        Me.txtNomEtudeDupliquer.Size = New System.Drawing.Size(340, 20)
        Me.txtNomEtudeDupliquer.TabIndex = 6
        '
        'ucDuplicationDossier
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtNomEtudeDupliquer)
        Me.Controls.Add(Me.lblNomEtudeDupliquer)
        Me.Controls.Add(Me.lblNomClient)
        Me.Controls.Add(Me.btDupliquer)
        Me.Controls.Add(Me.lblEtudesSelectionnees)
        Me.ForeColor = System.Drawing.Color.Gray
        Me.Name = "ucDuplicationDossier"
        Me.Size = New System.Drawing.Size(420, 167)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblEtudesSelectionnees As Label
    Friend WithEvents btDupliquer As Button
    Friend WithEvents lblNomClient As Label
    Friend WithEvents lblNomEtudeDupliquer As Label
    Friend WithEvents txtNomEtudeDupliquer As TextBox
End Class
