<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcLienInternet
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
        Me.lnkLien = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'lnkLien
        '
        Me.lnkLien.AutoSize = True
        Me.lnkLien.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkLien.Location = New System.Drawing.Point(0, 0)
        Me.lnkLien.Name = "lnkLien"
        Me.lnkLien.Size = New System.Drawing.Size(59, 13)
        Me.lnkLien.TabIndex = 0
        Me.lnkLien.TabStop = True
        Me.lnkLien.Text = "LinkLabel1"
        '
        'UcLienInternet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lnkLien)
        Me.DoubleBuffered = True
        Me.Name = "UcLienInternet"
        Me.Size = New System.Drawing.Size(89, 16)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lnkLien As System.Windows.Forms.LinkLabel
End Class
