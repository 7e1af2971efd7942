<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcSaisieCellule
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
        Me.pnlCellule = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'pnlCellule
        '
        Me.pnlCellule.BackColor = System.Drawing.Color.Fuchsia
        Me.pnlCellule.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCellule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCellule.Location = New System.Drawing.Point(0, 0)
        Me.pnlCellule.Name = "pnlCellule"
        Me.pnlCellule.Size = New System.Drawing.Size(150, 150)
        Me.pnlCellule.TabIndex = 0
        '
        'UcSaisieCellule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlCellule)
        Me.DoubleBuffered = True
        Me.Name = "UcSaisieCellule"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlCellule As System.Windows.Forms.Panel

End Class
