<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTextBoxDate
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
    'Elle peut être modifiée à l’aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l’aide de l’éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pbAide = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtdate = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit()
        CType(Me.pbAide, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbAide
        '
        Me.pbAide.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbAide.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbAide.Image = My.Resources.Resources.picto_question
        Me.pbAide.Location = New System.Drawing.Point(74, 1)
        Me.pbAide.Name = "pbAide"
        Me.pbAide.Size = New System.Drawing.Size(20, 20)
        Me.pbAide.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbAide.TabIndex = 1
        Me.pbAide.TabStop = False
        Me.pbAide.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.txtdate)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(70, 22)
        Me.Panel1.TabIndex = 3
        '
        'txtdate
        '
        Me.txtdate.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtdate.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.Date
        Me.txtdate.Location = New System.Drawing.Point(1, 1)
        Me.txtdate.Name = "txtdate"
        Me.txtdate.Size = New System.Drawing.Size(68, 20)
        Me.txtdate.TabIndex = 3
        Me.txtdate.Text = "//"
        '
        'ucTextBoxDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pbAide)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.Name = "ucTextBoxDate"
        Me.Size = New System.Drawing.Size(97, 23)
        CType(Me.pbAide, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pbAide As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtdate As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit

End Class
