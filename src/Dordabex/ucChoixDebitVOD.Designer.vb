<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChoixDebitVOD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChoixDebitVOD))
        Me.pnlHautDebit = New System.Windows.Forms.Panel()
        Me.lnkHautDebit = New System.Windows.Forms.LinkLabel()
        Me.imgfermer = New System.Windows.Forms.PictureBox()
        Me.pnlBasDebit = New System.Windows.Forms.Panel()
        Me.lnkBasDebit = New System.Windows.Forms.LinkLabel()
        Me.pnlHautDebit.SuspendLayout()
        CType(Me.imgfermer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBasDebit.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHautDebit
        '
        Me.pnlHautDebit.BackColor = System.Drawing.Color.White
        Me.pnlHautDebit.Controls.Add(Me.lnkHautDebit)
        Me.pnlHautDebit.Controls.Add(Me.imgfermer)
        Me.pnlHautDebit.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHautDebit.Location = New System.Drawing.Point(0, 0)
        Me.pnlHautDebit.Name = "pnlHautDebit"
        Me.pnlHautDebit.Size = New System.Drawing.Size(82, 20)
        Me.pnlHautDebit.TabIndex = 35
        '
        'lnkHautDebit
        '
        Me.lnkHautDebit.AutoSize = True
        Me.lnkHautDebit.BackColor = System.Drawing.Color.White
        Me.lnkHautDebit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkHautDebit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkHautDebit.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(113, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lnkHautDebit.Location = New System.Drawing.Point(0, 0)
        Me.lnkHautDebit.Name = "lnkHautDebit"
        Me.lnkHautDebit.Size = New System.Drawing.Size(66, 13)
        Me.lnkHautDebit.TabIndex = 37
        Me.lnkHautDebit.TabStop = True
        Me.lnkHautDebit.Text = "Haut débit"
        Me.lnkHautDebit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'imgfermer
        '
        Me.imgfermer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgfermer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgfermer.Image = CType(resources.GetObject("imgfermer.Image"), System.Drawing.Image)
        Me.imgfermer.InitialImage = CType(resources.GetObject("imgfermer.InitialImage"), System.Drawing.Image)
        Me.imgfermer.Location = New System.Drawing.Point(67, -1)
        Me.imgfermer.Margin = New System.Windows.Forms.Padding(0)
        Me.imgfermer.MaximumSize = New System.Drawing.Size(15, 15)
        Me.imgfermer.MinimumSize = New System.Drawing.Size(15, 15)
        Me.imgfermer.Name = "imgfermer"
        Me.imgfermer.Size = New System.Drawing.Size(15, 15)
        Me.imgfermer.TabIndex = 35
        Me.imgfermer.TabStop = False
        Me.imgfermer.Tag = "Supprimer cette carrière"
        '
        'pnlBasDebit
        '
        Me.pnlBasDebit.Controls.Add(Me.lnkBasDebit)
        Me.pnlBasDebit.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBasDebit.Location = New System.Drawing.Point(0, 21)
        Me.pnlBasDebit.Name = "pnlBasDebit"
        Me.pnlBasDebit.Size = New System.Drawing.Size(82, 19)
        Me.pnlBasDebit.TabIndex = 39
        '
        'lnkBasDebit
        '
        Me.lnkBasDebit.AutoSize = True
        Me.lnkBasDebit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lnkBasDebit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkBasDebit.LinkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(113, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.lnkBasDebit.Location = New System.Drawing.Point(0, 0)
        Me.lnkBasDebit.Name = "lnkBasDebit"
        Me.lnkBasDebit.Size = New System.Drawing.Size(60, 13)
        Me.lnkBasDebit.TabIndex = 38
        Me.lnkBasDebit.TabStop = True
        Me.lnkBasDebit.Text = "Bas débit"
        Me.lnkBasDebit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucChoixDebit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.pnlBasDebit)
        Me.Controls.Add(Me.pnlHautDebit)
        Me.DoubleBuffered = True
        Me.Name = "ucChoixDebitVOD"
        Me.Size = New System.Drawing.Size(82, 40)
        Me.pnlHautDebit.ResumeLayout(False)
        Me.pnlHautDebit.PerformLayout()
        CType(Me.imgfermer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBasDebit.ResumeLayout(False)
        Me.pnlBasDebit.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHautDebit As Panel
    Friend WithEvents imgfermer As PictureBox
    Friend WithEvents lnkHautDebit As LinkLabel
    Friend WithEvents pnlBasDebit As Panel
    Friend WithEvents lnkBasDebit As LinkLabel
End Class
