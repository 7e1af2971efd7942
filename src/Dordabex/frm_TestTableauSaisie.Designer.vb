<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_TestTableauSaisie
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
        Me.UcQuestions1 = New Dordabex.ucQuestions()
        Me.SuspendLayout()
        '
        'UcQuestions1
        '
        Me.UcQuestions1.AvecBoutonsImpression = False
        Me.UcQuestions1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcQuestions1.Location = New System.Drawing.Point(0, 0)
        Me.UcQuestions1.Name = "UcQuestions1"
        Me.UcQuestions1.Size = New System.Drawing.Size(842, 616)
        Me.UcQuestions1.TabIndex = 0
        '
        'frm_TestTableauSaisie
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(842, 616)
        Me.Controls.Add(Me.UcQuestions1)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(850, 650)
        Me.MinimumSize = New System.Drawing.Size(850, 650)
        Me.Name = "frm_TestTableauSaisie"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Dordabex : Test d'affichage d'un tableau de saisie"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UcQuestions1 As ucQuestions
End Class
