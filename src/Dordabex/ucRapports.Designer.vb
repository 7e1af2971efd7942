<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucRapports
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
        Me.panelRapports = New Dordabex.ucQuestions()
        Me.SuspendLayout()
        '
        'panelRapports
        '
        Me.panelRapports.AutoScroll = True
        Me.panelRapports.BackColor = System.Drawing.Color.White
        Me.panelRapports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelRapports.Name = "panelRapports"
        '
        'ucRapports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.panelRapports)
        Me.Name = "ucRapports"
        Me.Size = New System.Drawing.Size(850, 574)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panelRapports As Dordabex.ucQuestions
End Class
