<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEdition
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
        Me.chkEdition = New System.Windows.Forms.CheckBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.pbEdition = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'chkEdition
        '
        Me.chkEdition.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkEdition.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.chkEdition.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.chkEdition.Name = "chkEdition"
        Me.chkEdition.Size = New System.Drawing.Size(300, 22)
        '
        'lblInfo
        '
        Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(300, 15)
        Me.lblInfo.Visible = False
        '
        'pbEdition
        '
        Me.pbEdition.Dock = System.Windows.Forms.DockStyle.Top
        Me.pbEdition.Name = "pbEdition"
        Me.pbEdition.Size = New System.Drawing.Size(300, 8)
        Me.pbEdition.Visible = False
        '
        'ucEdition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.pbEdition)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.chkEdition)
        Me.Name = "ucEdition"
        Me.Size = New System.Drawing.Size(300, 45)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkEdition As System.Windows.Forms.CheckBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents pbEdition As System.Windows.Forms.ProgressBar
End Class
