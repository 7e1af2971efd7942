<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPreconisation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucPreconisation))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.RichTextBox()
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ilLogosEditions = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.Panel1.Controls.Add(Me.lblDescription)
        Me.Panel1.Controls.Add(Me.lblTitre)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(755, 358)
        Me.Panel1.TabIndex = 3
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.lblDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblDescription.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(1, 1)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.ReadOnly = True
        Me.lblDescription.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.lblDescription.Size = New System.Drawing.Size(753, 356)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = String.Empty
        '
        'lblTitre
        '
        Me.lblTitre.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitre.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.lblTitre.Font = New System.Drawing.Font("Verdana", 14.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitre.Location = New System.Drawing.Point(1, 1)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(753, 32)
        Me.lblTitre.TabIndex = 2
        Me.lblTitre.Visible = False
        '
        'ilLogosEditions
        '
        Me.ilLogosEditions.ImageStream = CType(resources.GetObject("ilLogosEditions.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilLogosEditions.TransparentColor = System.Drawing.Color.Transparent
        Me.ilLogosEditions.Images.SetKeyName(0, "fichiers_word.gif")
        Me.ilLogosEditions.Images.SetKeyName(1, "word.jpg")
        Me.ilLogosEditions.Images.SetKeyName(2, "fichiers_excel.gif")
        Me.ilLogosEditions.Images.SetKeyName(3, "icone-excel.jpg")
        Me.ilLogosEditions.Images.SetKeyName(4, "fichiers_powerpoint.gif")
        Me.ilLogosEditions.Images.SetKeyName(5, "powerpoint_icon.png")
        Me.ilLogosEditions.Images.SetKeyName(6, "xltab.gif")
        Me.ilLogosEditions.Images.SetKeyName(7, "TableIcon.jpg")
        Me.ilLogosEditions.Images.SetKeyName(8, "torveren_ico_calculette_06.png")
        Me.ilLogosEditions.Images.SetKeyName(9, "iconePwpt3NB.png")
        '
        'ucPreconisation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.Name = "ucPreconisation"
        Me.Size = New System.Drawing.Size(755, 358)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ilLogosEditions As System.Windows.Forms.ImageList
End Class
