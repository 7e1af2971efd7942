<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGraphPensionsRetraite
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ucGraphWPF_Histo_PR = New Dordabex.ucGraphWPF_Histo_PensionsRetraite()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbFlecheGrise = New System.Windows.Forms.PictureBox()
        Me.btnAge = New System.Windows.Forms.Button()
        CType(Me.pbFlecheGrise, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.ucGraphWPF_Histo_PR.Controls.Add(Me.pbFlecheGrise)
        '
        'ucGraphWPF_Histo_PR
        '
        Me.ucGraphWPF_Histo_PR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucGraphWPF_Histo_PR.Location = New System.Drawing.Point(0, 0)
        Me.ucGraphWPF_Histo_PR.Name = "ucGraphWPF_Histo_PR"
        Me.ucGraphWPF_Histo_PR.Size = New System.Drawing.Size(762, 400)
        Me.ucGraphWPF_Histo_PR.TabIndex = 3
        '
        'pbFlecheGrise
        '
        Me.pbFlecheGrise.BackColor = System.Drawing.Color.Transparent
        Me.pbFlecheGrise.Image = My.Resources.FlecheGrise50
        Me.pbFlecheGrise.Location = New System.Drawing.Point(73, 42)
        Me.pbFlecheGrise.Name = "pbFlecheGrise"
        Me.pbFlecheGrise.Size = New System.Drawing.Size(50, 50)
        Me.pbFlecheGrise.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbFlecheGrise.TabIndex = 5
        Me.pbFlecheGrise.TabStop = False
        Me.pbFlecheGrise.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 3000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 200
        '
        'btnAge
        '
        Me.btnAge.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAge.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAge.ForeColor = System.Drawing.Color.White
        Me.btnAge.Image = My.Resources.bt_gris
        Me.btnAge.Location = New System.Drawing.Point(73, 406)
        Me.btnAge.Name = "btnAge"
        Me.btnAge.Size = New System.Drawing.Size(80, 23)
        Me.btnAge.TabIndex = 4
        Me.btnAge.Text = "N"
        Me.ToolTip1.SetToolTip(Me.btnAge, "Cliquez pour choisir une nouvelle année de départ à la retraite.")
        Me.btnAge.UseVisualStyleBackColor = True
        Me.btnAge.Visible = False
        '
        'ucGraphPensionsRetraite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnAge)
        Me.Controls.Add(Me.ucGraphWPF_Histo_PR)
        Me.DoubleBuffered = True
        Me.Name = "ucGraphPensionsRetraite"
        Me.Size = New System.Drawing.Size(765, 460)
        Me.ucGraphWPF_Histo_PR.ResumeLayout(False)
        Me.ucGraphWPF_Histo_PR.PerformLayout()
        CType(Me.pbFlecheGrise, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ucGraphWPF_Histo_PR As Dordabex.ucGraphWPF_Histo_PensionsRetraite
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnAge As System.Windows.Forms.Button
    Friend WithEvents pbFlecheGrise As System.Windows.Forms.PictureBox

End Class
