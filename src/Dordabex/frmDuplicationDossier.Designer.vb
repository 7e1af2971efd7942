<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDuplicationDossier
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
        Me.UcDuplicationDossier1 = New Dordabex.ucDuplicationDossier()
        Me.SuspendLayout()
        '
        'UcDuplicationDossier1
        '
        Me.UcDuplicationDossier1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcDuplicationDossier1.ForeColor = System.Drawing.Color.Gray
        Me.UcDuplicationDossier1.Location = New System.Drawing.Point(0, 0)
        Me.UcDuplicationDossier1.Name = "UcDuplicationDossier1"
        Me.UcDuplicationDossier1.Size = New System.Drawing.Size(416, 168)
        Me.UcDuplicationDossier1.TabIndex = 0
        '
        'frmDuplicationDossier
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 168)
        Me.Controls.Add(Me.UcDuplicationDossier1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmDuplicationDossier"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Duplication de dossier"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcDuplicationDossier1 As Dordabex.ucDuplicationDossier
End Class
