<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcVOD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcVOD))
        Me.scConteneur = New System.Windows.Forms.SplitContainer()
        Me.pbLecture = New System.Windows.Forms.PictureBox()
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.scConteneur.Panel1.SuspendLayout()
        Me.scConteneur.Panel2.SuspendLayout()
        Me.scConteneur.SuspendLayout()
        CType(Me.pbLecture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'scConteneur
        '
        Me.scConteneur.BackColor = System.Drawing.Color.Transparent
        Me.scConteneur.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scConteneur.IsSplitterFixed = True
        Me.scConteneur.Location = New System.Drawing.Point(0, 0)
        Me.scConteneur.Margin = New System.Windows.Forms.Padding(0)
        Me.scConteneur.Name = "scConteneur"
        '
        'scConteneur.Panel1
        '
        Me.scConteneur.Panel1.Controls.Add(Me.pbLecture)
        '
        'scConteneur.Panel2
        '
        Me.scConteneur.Panel2.Controls.Add(Me.lblTitre)
        Me.scConteneur.Size = New System.Drawing.Size(325, 40)
        Me.scConteneur.SplitterDistance = 40
        Me.scConteneur.TabIndex = 0
        '
        'pbLecture
        '
        Me.pbLecture.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbLecture.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbLecture.Image = CType(resources.GetObject("pbLecture.Image"), System.Drawing.Image)
        Me.pbLecture.Location = New System.Drawing.Point(0, 0)
        Me.pbLecture.Margin = New System.Windows.Forms.Padding(0)
        Me.pbLecture.Name = "pbLecture"
        Me.pbLecture.Size = New System.Drawing.Size(40, 40)
        Me.pbLecture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbLecture.TabIndex = 7
        Me.pbLecture.TabStop = False
        '
        'lblTitre
        '
        Me.lblTitre.BackColor = System.Drawing.Color.Transparent
        Me.lblTitre.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblTitre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitre.Font = New System.Drawing.Font("Verdana", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(0, 0)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(281, 40)
        Me.lblTitre.TabIndex = 5
        '
        'UcVOD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.scConteneur)
        Me.DoubleBuffered = True
        Me.Name = "UcVOD"
        Me.Size = New System.Drawing.Size(325, 40)
        Me.scConteneur.Panel1.ResumeLayout(False)
        Me.scConteneur.Panel2.ResumeLayout(False)
        Me.scConteneur.ResumeLayout(False)
        CType(Me.pbLecture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scConteneur As System.Windows.Forms.SplitContainer
    Friend WithEvents pbLecture As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitre As System.Windows.Forms.Label
End Class
