Imports ZendaTro

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCarrierePeriodes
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
        Me.pnlConteneur = New System.Windows.Forms.Panel
        Me.btnAjouterPeriode = New System.Windows.Forms.Button
        Me.pnlConteneur.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlConteneur
        '
        Me.pnlConteneur.BackColor = System.Drawing.Color.Transparent
        Me.pnlConteneur.Controls.Add(Me.btnAjouterPeriode)
        Me.pnlConteneur.Location = New System.Drawing.Point(1, 1)
        Me.pnlConteneur.Name = "pnlConteneur"
        Me.pnlConteneur.Size = New System.Drawing.Size(340, 500)
        Me.pnlConteneur.TabIndex = 1
        '
        'btnAjouterPeriode
        '
        Me.btnAjouterPeriode.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAjouterPeriode.FlatAppearance.BorderSize = 0
        Me.btnAjouterPeriode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAjouterPeriode.Image = Global.Dordabex.My.Resources.Resources.bt_ajouter_periode
        Me.btnAjouterPeriode.Location = New System.Drawing.Point(105, 465)
        Me.btnAjouterPeriode.Name = "btnAjouterPeriode"
        Me.btnAjouterPeriode.Size = New System.Drawing.Size(140, 33)
        Me.btnAjouterPeriode.TabIndex = 2
        Me.btnAjouterPeriode.UseVisualStyleBackColor = True
        '
        'ucCarrierePeriodes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlConteneur)
        Me.DoubleBuffered = True
        Me.Name = "ucCarrierePeriodes"
        Me.Size = New System.Drawing.Size(342, 502)
        Me.pnlConteneur.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlConteneur As System.Windows.Forms.Panel
    Friend WithEvents btnAjouterPeriode As System.Windows.Forms.Button

End Class
