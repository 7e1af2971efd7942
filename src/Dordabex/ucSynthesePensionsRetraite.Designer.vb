<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSynthesePensionsRetraite
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UcGraphPensionsRetraite1 = New Dordabex.ucGraphPensionsRetraite()
        Me.SuspendLayout()
        '
        'UcGraphPensionsRetraite1
        '
        Me.UcGraphPensionsRetraite1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UcGraphPensionsRetraite1.Name = "UcGraphPensionsRetraite1"
        '
        'ucSynthesePensionsRetraite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.UcGraphPensionsRetraite1)
        Me.Name = "ucSynthesePensionsRetraite"
        Me.Size = New System.Drawing.Size(850, 574)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcGraphPensionsRetraite1 As Dordabex.ucGraphPensionsRetraite
End Class
