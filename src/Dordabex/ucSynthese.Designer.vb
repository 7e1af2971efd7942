<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSynthese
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
        Me.UcGraphOptimum1 = New Dordabex.ucGraphOptimum()
        Me.UcGraphWPF_Histo1 = New Dordabex.ucGraphWPF_Histo()
        Me.uctabSynthese = New Dordabex.ucTableaux()
        Me.SuspendLayout()
        '
        'UcGraphOptimum1
        '
        Me.UcGraphOptimum1.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphOptimum1.Name = "UcGraphOptimum1"
        Me.UcGraphOptimum1.Size = New System.Drawing.Size(779, 400)
        Me.UcGraphOptimum1.Visible = False
        '
        'UcGraphWPF_Histo1
        '
        Me.UcGraphWPF_Histo1.Location = New System.Drawing.Point(8, 8)
        Me.UcGraphWPF_Histo1.Name = "UcGraphWPF_Histo1"
        Me.UcGraphWPF_Histo1.Size = New System.Drawing.Size(779, 500)
        Me.UcGraphWPF_Histo1.Visible = False
        '
        'uctabSynthese
        '
        Me.uctabSynthese.Location = New System.Drawing.Point(8, 516)
        Me.uctabSynthese.Name = "uctabSynthese"
        Me.uctabSynthese.Size = New System.Drawing.Size(779, 470)
        Me.uctabSynthese.Visible = False
        '
        'ucSynthese
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.UcGraphOptimum1)
        Me.Controls.Add(Me.UcGraphWPF_Histo1)
        Me.Controls.Add(Me.uctabSynthese)
        Me.Name = "ucSynthese"
        Me.Size = New System.Drawing.Size(850, 574)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcGraphOptimum1 As Dordabex.ucGraphOptimum
    Friend WithEvents UcGraphWPF_Histo1 As Dordabex.ucGraphWPF_Histo
    Friend WithEvents uctabSynthese As Dordabex.ucTableaux
End Class
