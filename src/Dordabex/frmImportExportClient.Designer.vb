<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportExportClient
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
        Me.UcImportExportClient1 = New Dordabex.ucImportExportClient()
        Me.SuspendLayout()
        '
        'UcImportExportClient1
        '
        Me.UcImportExportClient1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UcImportExportClient1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcImportExportClient1.ForeColor = System.Drawing.Color.Gray
        Me.UcImportExportClient1.Location = New System.Drawing.Point(0, 0)
        Me.UcImportExportClient1.Name = "UcImportExportClient1"
        Me.UcImportExportClient1.Size = New System.Drawing.Size(764, 541)
        Me.UcImportExportClient1.TabIndex = 0
        '
        'frmImportExportClient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(764, 541)
        Me.Controls.Add(Me.UcImportExportClient1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmImportExportClient"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import/Export de Client"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcImportExportClient1 As Dordabex.ucImportExportClient
End Class
