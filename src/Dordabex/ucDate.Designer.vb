<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDate
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtdatenaissance = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit()
        Me.SuspendLayout()
        '
        'txtdatenaissance
        '
        Me.txtdatenaissance.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtdatenaissance.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.Date
        Me.txtdatenaissance.Location = New System.Drawing.Point(1, 1)
        Me.txtdatenaissance.Name = "txtdatenaissance"
        Me.txtdatenaissance.Size = New System.Drawing.Size(68, 20)
        Me.txtdatenaissance.TabIndex = 0
        Me.txtdatenaissance.Text = "//"
        '
        'ucDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.txtdatenaissance)
        Me.DoubleBuffered = True
        Me.Name = "ucDate"
        Me.Size = New System.Drawing.Size(70, 22)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtdatenaissance As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit

End Class
