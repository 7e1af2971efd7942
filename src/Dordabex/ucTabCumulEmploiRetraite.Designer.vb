<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTabCumulEmploiRetraite
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlEntete = New System.Windows.Forms.Panel()
        Me.lblEntete4 = New System.Windows.Forms.Label()
        Me.lblEntete3 = New System.Windows.Forms.Label()
        Me.lblEntete2 = New System.Windows.Forms.Label()
        Me.lblEntete1 = New System.Windows.Forms.Label()
        Me.pnlPréconisation = New System.Windows.Forms.Panel()
        Me.BtnCalculer = New System.Windows.Forms.Button()
        Me.lblLimites = New System.Windows.Forms.Label()
        Me.lblTitreLimites = New System.Windows.Forms.Label()
        Me.lblTitrePréco = New System.Windows.Forms.Label()
        Me.lblPreconisation = New System.Windows.Forms.Label()
        Me.pnlCases = New System.Windows.Forms.Panel()
        Me.pnlEntete.SuspendLayout()
        Me.pnlPréconisation.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlEntete
        '
        Me.pnlEntete.Controls.Add(Me.lblEntete4)
        Me.pnlEntete.Controls.Add(Me.lblEntete3)
        Me.pnlEntete.Controls.Add(Me.lblEntete2)
        Me.pnlEntete.Controls.Add(Me.lblEntete1)
        Me.pnlEntete.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlEntete.Location = New System.Drawing.Point(0, 0)
        Me.pnlEntete.Name = "pnlEntete"
        Me.pnlEntete.Size = New System.Drawing.Size(680, 60)
        Me.pnlEntete.TabIndex = 0
        '
        'lblEntete4
        '
        Me.lblEntete4.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblEntete4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEntete4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEntete4.ForeColor = System.Drawing.Color.White
        Me.lblEntete4.Location = New System.Drawing.Point(526, 0)
        Me.lblEntete4.Name = "lblEntete4"
        Me.lblEntete4.Padding = New System.Windows.Forms.Padding(5)
        Me.lblEntete4.Size = New System.Drawing.Size(150, 60)
        Me.lblEntete4.TabIndex = 3
        Me.lblEntete4.Text = "Souhaitez vous reprendre ou poursuivre dans ce régime ?"
        Me.lblEntete4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEntete3
        '
        Me.lblEntete3.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblEntete3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEntete3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEntete3.ForeColor = System.Drawing.Color.White
        Me.lblEntete3.Location = New System.Drawing.Point(340, 0)
        Me.lblEntete3.Name = "lblEntete3"
        Me.lblEntete3.Padding = New System.Windows.Forms.Padding(5)
        Me.lblEntete3.Size = New System.Drawing.Size(150, 60)
        Me.lblEntete3.TabIndex = 2
        Me.lblEntete3.Text = "Le régime complémentaire a t'il été liquidé ?"
        Me.lblEntete3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEntete2
        '
        Me.lblEntete2.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblEntete2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEntete2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEntete2.ForeColor = System.Drawing.Color.White
        Me.lblEntete2.Location = New System.Drawing.Point(173, 0)
        Me.lblEntete2.Name = "lblEntete2"
        Me.lblEntete2.Padding = New System.Windows.Forms.Padding(5)
        Me.lblEntete2.Size = New System.Drawing.Size(150, 60)
        Me.lblEntete2.TabIndex = 1
        Me.lblEntete2.Text = "Le régime de base a été liquidé"
        Me.lblEntete2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblEntete1
        '
        Me.lblEntete1.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblEntete1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEntete1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEntete1.ForeColor = System.Drawing.Color.White
        Me.lblEntete1.Location = New System.Drawing.Point(0, 0)
        Me.lblEntete1.Name = "lblEntete1"
        Me.lblEntete1.Padding = New System.Windows.Forms.Padding(5)
        Me.lblEntete1.Size = New System.Drawing.Size(150, 60)
        Me.lblEntete1.TabIndex = 0
        Me.lblEntete1.Text = "Régimes dans lesquels l'utilisateur a cotisé"
        Me.lblEntete1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlPréconisation
        '
        Me.pnlPréconisation.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.pnlPréconisation.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPréconisation.Controls.Add(Me.BtnCalculer)
        Me.pnlPréconisation.Controls.Add(Me.lblLimites)
        Me.pnlPréconisation.Controls.Add(Me.lblTitreLimites)
        Me.pnlPréconisation.Controls.Add(Me.lblTitrePréco)
        Me.pnlPréconisation.Controls.Add(Me.lblPreconisation)
        Me.pnlPréconisation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPréconisation.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.pnlPréconisation.Location = New System.Drawing.Point(0, 133)
        Me.pnlPréconisation.Name = "pnlPréconisation"
        Me.pnlPréconisation.Size = New System.Drawing.Size(680, 260)
        Me.pnlPréconisation.TabIndex = 2
        '
        'BtnCalculer
        '
        Me.BtnCalculer.BackColor = System.Drawing.Color.Transparent
        Me.BtnCalculer.BackgroundImage = My.Resources.Resources.bt_fondBouton3D
        Me.BtnCalculer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BtnCalculer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnCalculer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnCalculer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCalculer.ForeColor = System.Drawing.Color.White
        Me.BtnCalculer.Location = New System.Drawing.Point(3, 3)
        Me.BtnCalculer.Margin = New System.Windows.Forms.Padding(1)
        Me.BtnCalculer.Name = "BtnCalculer"
        Me.BtnCalculer.Size = New System.Drawing.Size(672, 28)
        Me.BtnCalculer.TabIndex = 7
        Me.BtnCalculer.Text = "Calculer"
        Me.BtnCalculer.UseVisualStyleBackColor = False
        '
        'lblLimites
        '
        Me.lblLimites.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblLimites.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimites.ForeColor = System.Drawing.Color.Black
        Me.lblLimites.Location = New System.Drawing.Point(66, 236)
        Me.lblLimites.Name = "lblLimites"
        Me.lblLimites.Size = New System.Drawing.Size(608, 22)
        Me.lblLimites.TabIndex = 6
        Me.lblLimites.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTitreLimites
        '
        Me.lblTitreLimites.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblTitreLimites.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitreLimites.ForeColor = System.Drawing.Color.Black
        Me.lblTitreLimites.Location = New System.Drawing.Point(6, 236)
        Me.lblTitreLimites.Name = "lblTitreLimites"
        Me.lblTitreLimites.Size = New System.Drawing.Size(62, 22)
        Me.lblTitreLimites.TabIndex = 5
        Me.lblTitreLimites.Text = "Limites :"
        Me.lblTitreLimites.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitrePréco
        '
        Me.lblTitrePréco.AutoSize = True
        Me.lblTitrePréco.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblTitrePréco.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitrePréco.ForeColor = System.Drawing.Color.Black
        Me.lblTitrePréco.Location = New System.Drawing.Point(6, 32)
        Me.lblTitrePréco.Name = "lblTitrePréco"
        Me.lblTitrePréco.Size = New System.Drawing.Size(103, 15)
        Me.lblTitrePréco.TabIndex = 2
        Me.lblTitrePréco.Text = "Préconisation :"
        '
        'lblPreconisation
        '
        Me.lblPreconisation.BackColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(217, Byte), Integer), CType(CType(92, Byte), Integer))
        Me.lblPreconisation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreconisation.ForeColor = System.Drawing.Color.Black
        Me.lblPreconisation.Location = New System.Drawing.Point(4, 50)
        Me.lblPreconisation.Name = "lblPreconisation"
        Me.lblPreconisation.Size = New System.Drawing.Size(670, 186)
        Me.lblPreconisation.TabIndex = 1
        '
        'pnlCases
        '
        Me.pnlCases.BackColor = System.Drawing.Color.Transparent
        Me.pnlCases.Location = New System.Drawing.Point(0, 59)
        Me.pnlCases.Name = "pnlCases"
        Me.pnlCases.Size = New System.Drawing.Size(679, 84)
        Me.pnlCases.TabIndex = 3
        '
        'ucTabCumulEmploiRetraite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlCases)
        Me.Controls.Add(Me.pnlPréconisation)
        Me.Controls.Add(Me.pnlEntete)
        Me.DoubleBuffered = True
        Me.Name = "ucTabCumulEmploiRetraite"
        Me.Size = New System.Drawing.Size(680, 393)
        Me.pnlEntete.ResumeLayout(False)
        Me.pnlPréconisation.ResumeLayout(False)
        Me.pnlPréconisation.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlEntete As System.Windows.Forms.Panel
    Friend WithEvents lblEntete1 As System.Windows.Forms.Label
    Friend WithEvents pnlPréconisation As System.Windows.Forms.Panel
    Friend WithEvents pnlCases As System.Windows.Forms.Panel
    Friend WithEvents lblEntete3 As System.Windows.Forms.Label
    Friend WithEvents lblEntete2 As System.Windows.Forms.Label
    Friend WithEvents lblEntete4 As System.Windows.Forms.Label
    Friend WithEvents lblPreconisation As System.Windows.Forms.Label
    Friend WithEvents lblTitrePréco As System.Windows.Forms.Label
    Friend WithEvents lblLimites As System.Windows.Forms.Label
    Friend WithEvents lblTitreLimites As System.Windows.Forms.Label
    Friend WithEvents BtnCalculer As System.Windows.Forms.Button

End Class
