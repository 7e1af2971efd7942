<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucImportExportClient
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
        Me.components = New System.ComponentModel.Container()
        Me.lblChoixFichierImport = New System.Windows.Forms.Label()
        Me.pnlExport = New System.Windows.Forms.Panel()
        Me.grpExport = New System.Windows.Forms.GroupBox()
        Me.grpFormatSortie = New System.Windows.Forms.GroupBox()
        Me.rdbExcel = New System.Windows.Forms.RadioButton()
        Me.rdbXML = New System.Windows.Forms.RadioButton()
        Me.lblCptEtudesAExporter = New System.Windows.Forms.Label()
        Me.lblEtudesAExporter = New System.Windows.Forms.Label()
        Me.btExport = New System.Windows.Forms.Button()
        Me.ckhExporterTout = New System.Windows.Forms.CheckBox()
        Me.btVersEtudes = New System.Windows.Forms.Button()
        Me.btVersExport = New System.Windows.Forms.Button()
        Me.lbEtudeAExporter = New System.Windows.Forms.ListBox()
        Me.lblEtudes = New System.Windows.Forms.Label()
        Me.lbEtudes = New System.Windows.Forms.ListBox()
        Me.lblNomClient = New System.Windows.Forms.Label()
        Me.pnlImport = New System.Windows.Forms.Panel()
        Me.grpImport = New System.Windows.Forms.GroupBox()
        Me.lblFormatXML = New System.Windows.Forms.Label()
        Me.btImport = New System.Windows.Forms.Button()
        Me.lblNomFichier = New System.Windows.Forms.Label()
        Me.btnRechercher = New System.Windows.Forms.Button()
        Me.FrmImportExportClientBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.pnlExport.SuspendLayout()
        Me.grpExport.SuspendLayout()
        Me.grpFormatSortie.SuspendLayout()
        Me.pnlImport.SuspendLayout()
        Me.grpImport.SuspendLayout()
        CType(Me.FrmImportExportClientBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblChoixFichierImport
        '
        Me.lblChoixFichierImport.AutoSize = True
        Me.lblChoixFichierImport.Location = New System.Drawing.Point(6, 32)
        Me.lblChoixFichierImport.Name = "lblChoixFichierImport"
        Me.lblChoixFichierImport.Size = New System.Drawing.Size(302, 24)
        Me.lblChoixFichierImport.TabIndex = 0
        Me.lblChoixFichierImport.Text = "Sélectionner un fichier à importer  :"
        '
        'pnlExport
        '
        Me.pnlExport.Controls.Add(Me.grpExport)
        Me.pnlExport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlExport.Location = New System.Drawing.Point(0, 170)
        Me.pnlExport.Name = "pnlExport"
        Me.pnlExport.Size = New System.Drawing.Size(750, 410)
        Me.pnlExport.TabIndex = 3
        '
        'grpExport
        '
        Me.grpExport.Controls.Add(Me.grpFormatSortie)
        Me.grpExport.Controls.Add(Me.lblCptEtudesAExporter)
        Me.grpExport.Controls.Add(Me.lblEtudesAExporter)
        Me.grpExport.Controls.Add(Me.btExport)
        Me.grpExport.Controls.Add(Me.ckhExporterTout)
        Me.grpExport.Controls.Add(Me.btVersEtudes)
        Me.grpExport.Controls.Add(Me.btVersExport)
        Me.grpExport.Controls.Add(Me.lbEtudeAExporter)
        Me.grpExport.Controls.Add(Me.lblEtudes)
        Me.grpExport.Controls.Add(Me.lbEtudes)
        Me.grpExport.Controls.Add(Me.lblNomClient)
        Me.grpExport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpExport.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExport.Location = New System.Drawing.Point(0, 0)
        Me.grpExport.Name = "grpExport"
        Me.grpExport.Size = New System.Drawing.Size(750, 410)
        Me.grpExport.TabIndex = 0
        Me.grpExport.TabStop = False
        Me.grpExport.Text = "Exporter"
        '
        'grpFormatSortie
        '
        Me.grpFormatSortie.Controls.Add(Me.rdbExcel)
        Me.grpFormatSortie.Controls.Add(Me.rdbXML)
        Me.grpFormatSortie.Location = New System.Drawing.Point(268, 262)
        Me.grpFormatSortie.Name = "grpFormatSortie"
        Me.grpFormatSortie.Size = New System.Drawing.Size(233, 55)
        Me.grpFormatSortie.TabIndex = 15
        Me.grpFormatSortie.TabStop = False
        Me.grpFormatSortie.Text = "Format d'export :"
        '
        'rdbExcel
        '
        Me.rdbExcel.AutoSize = True
        Me.rdbExcel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbExcel.Location = New System.Drawing.Point(120, 28)
        Me.rdbExcel.Name = "rdbExcel"
        Me.rdbExcel.Size = New System.Drawing.Size(95, 20)
        Me.rdbExcel.TabIndex = 1
        Me.rdbExcel.Text = "Excel (.xlsx)"
        Me.rdbExcel.UseVisualStyleBackColor = True
        '
        'rdbXML
        '
        Me.rdbXML.AutoSize = True
        Me.rdbXML.Checked = True
        Me.rdbXML.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdbXML.Location = New System.Drawing.Point(36, 28)
        Me.rdbXML.Name = "rdbXML"
        Me.rdbXML.Size = New System.Drawing.Size(52, 20)
        Me.rdbXML.TabIndex = 0
        Me.rdbXML.TabStop = True
        Me.rdbXML.Text = "XML"
        Me.rdbXML.UseVisualStyleBackColor = True
        '
        'lblCptEtudesAExporter
        '
        Me.lblCptEtudesAExporter.AutoSize = True
        Me.lblCptEtudesAExporter.Location = New System.Drawing.Point(379, 224)
        Me.lblCptEtudesAExporter.Name = "lblCptEtudesAExporter"
        Me.lblCptEtudesAExporter.Size = New System.Drawing.Size(153, 24)
        Me.lblCptEtudesAExporter.TabIndex = 14
        Me.lblCptEtudesAExporter.Text = "> Nb d'études : 0"
        '
        'lblEtudesAExporter
        '
        Me.lblEtudesAExporter.AutoSize = True
        Me.lblEtudesAExporter.Location = New System.Drawing.Point(380, 58)
        Me.lblEtudesAExporter.Name = "lblEtudesAExporter"
        Me.lblEtudesAExporter.Size = New System.Drawing.Size(169, 24)
        Me.lblEtudesAExporter.TabIndex = 13
        Me.lblEtudesAExporter.Text = "Etudes à exporter :"
        '
        'btExport
        '
        Me.btExport.BackColor = System.Drawing.Color.Transparent
        Me.btExport.BackgroundImage = My.Resources.Resources.btExportClient
        Me.btExport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btExport.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btExport.FlatAppearance.BorderSize = 0
        Me.btExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btExport.ForeColor = System.Drawing.Color.Transparent
        Me.btExport.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btExport.Location = New System.Drawing.Point(291, 316)
        Me.btExport.Name = "btExport"
        Me.btExport.Size = New System.Drawing.Size(181, 48)
        Me.btExport.TabIndex = 12
        Me.btExport.UseVisualStyleBackColor = True
        '
        'ckhExporterTout
        '
        Me.ckhExporterTout.AutoSize = True
        Me.ckhExporterTout.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ckhExporterTout.Location = New System.Drawing.Point(10, 228)
        Me.ckhExporterTout.Name = "ckhExporterTout"
        Me.ckhExporterTout.Size = New System.Drawing.Size(250, 24)
        Me.ckhExporterTout.TabIndex = 6
        Me.ckhExporterTout.Text = "Exporter l'ensemble des études"
        Me.ckhExporterTout.UseVisualStyleBackColor = True
        '
        'btVersEtudes
        '
        Me.btVersEtudes.Location = New System.Drawing.Point(337, 156)
        Me.btVersEtudes.Name = "btVersEtudes"
        Me.btVersEtudes.Size = New System.Drawing.Size(81, 30)
        Me.btVersEtudes.TabIndex = 5
        Me.btVersEtudes.Text = "<<"
        Me.btVersEtudes.UseVisualStyleBackColor = True
        '
        'btVersExport
        '
        Me.btVersExport.Location = New System.Drawing.Point(337, 120)
        Me.btVersExport.Name = "btVersExport"
        Me.btVersExport.Size = New System.Drawing.Size(81, 30)
        Me.btVersExport.TabIndex = 4
        Me.btVersExport.Text = ">>"
        Me.btVersExport.UseVisualStyleBackColor = True
        '
        'lbEtudeAExporter
        '
        Me.lbEtudeAExporter.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbEtudeAExporter.FormattingEnabled = True
        Me.lbEtudeAExporter.ItemHeight = 18
        Me.lbEtudeAExporter.Location = New System.Drawing.Point(424, 91)
        Me.lbEtudeAExporter.Name = "lbEtudeAExporter"
        Me.lbEtudeAExporter.Size = New System.Drawing.Size(320, 130)
        Me.lbEtudeAExporter.TabIndex = 3
        '
        'lblEtudes
        '
        Me.lblEtudes.AutoSize = True
        Me.lblEtudes.Location = New System.Drawing.Point(7, 58)
        Me.lblEtudes.Name = "lblEtudes"
        Me.lblEtudes.Size = New System.Drawing.Size(164, 24)
        Me.lblEtudes.TabIndex = 2
        Me.lblEtudes.Text = "Etudes (par date) :"
        '
        'lbEtudes
        '
        Me.lbEtudes.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbEtudes.FormattingEnabled = True
        Me.lbEtudes.ItemHeight = 18
        Me.lbEtudes.Location = New System.Drawing.Point(11, 91)
        Me.lbEtudes.Name = "lbEtudes"
        Me.lbEtudes.Size = New System.Drawing.Size(320, 130)
        Me.lbEtudes.TabIndex = 1
        '
        'lblNomClient
        '
        Me.lblNomClient.AutoSize = True
        Me.lblNomClient.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNomClient.Location = New System.Drawing.Point(6, 32)
        Me.lblNomClient.Name = "lblNomClient"
        Me.lblNomClient.Size = New System.Drawing.Size(299, 26)
        Me.lblNomClient.TabIndex = 0
        Me.lblNomClient.Text = "> Pas de client sélectionné"
        '
        'pnlImport
        '
        Me.pnlImport.Controls.Add(Me.grpImport)
        Me.pnlImport.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlImport.Location = New System.Drawing.Point(0, 0)
        Me.pnlImport.Name = "pnlImport"
        Me.pnlImport.Size = New System.Drawing.Size(750, 170)
        Me.pnlImport.TabIndex = 2
        '
        'grpImport
        '
        Me.grpImport.Controls.Add(Me.lblFormatXML)
        Me.grpImport.Controls.Add(Me.btImport)
        Me.grpImport.Controls.Add(Me.lblNomFichier)
        Me.grpImport.Controls.Add(Me.lblChoixFichierImport)
        Me.grpImport.Controls.Add(Me.btnRechercher)
        Me.grpImport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpImport.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpImport.Location = New System.Drawing.Point(0, 0)
        Me.grpImport.Name = "grpImport"
        Me.grpImport.Size = New System.Drawing.Size(750, 170)
        Me.grpImport.TabIndex = 0
        Me.grpImport.TabStop = False
        Me.grpImport.Text = "Importer"
        '
        'lblFormatXML
        '
        Me.lblFormatXML.AutoSize = True
        Me.lblFormatXML.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormatXML.Location = New System.Drawing.Point(606, 71)
        Me.lblFormatXML.Name = "lblFormatXML"
        Me.lblFormatXML.Size = New System.Drawing.Size(98, 13)
        Me.lblFormatXML.TabIndex = 12
        Me.lblFormatXML.Text = "(format xml ou .xlsx)"
        '
        'btImport
        '
        Me.btImport.BackColor = System.Drawing.Color.Transparent
        Me.btImport.BackgroundImage = My.Resources.Resources.btImportClient
        Me.btImport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btImport.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btImport.FlatAppearance.BorderSize = 0
        Me.btImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btImport.ForeColor = System.Drawing.Color.Transparent
        Me.btImport.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btImport.Location = New System.Drawing.Point(291, 116)
        Me.btImport.Name = "btImport"
        Me.btImport.Size = New System.Drawing.Size(181, 48)
        Me.btImport.TabIndex = 11
        Me.btImport.UseVisualStyleBackColor = True
        '
        'lblNomFichier
        '
        Me.lblNomFichier.AutoSize = True
        Me.lblNomFichier.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNomFichier.Location = New System.Drawing.Point(6, 87)
        Me.lblNomFichier.Name = "lblNomFichier"
        Me.lblNomFichier.Size = New System.Drawing.Size(199, 16)
        Me.lblNomFichier.TabIndex = 10
        Me.lblNomFichier.Text = "> Pas de fichier selectionné"
        '
        'btnRechercher
        '
        Me.btnRechercher.BackColor = System.Drawing.Color.Transparent
        Me.btnRechercher.BackgroundImage = My.Resources.Resources.bt_rechercher
        Me.btnRechercher.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnRechercher.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRechercher.FlatAppearance.BorderSize = 0
        Me.btnRechercher.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRechercher.ForeColor = System.Drawing.Color.Transparent
        Me.btnRechercher.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnRechercher.Location = New System.Drawing.Point(568, 32)
        Me.btnRechercher.Name = "btnRechercher"
        Me.btnRechercher.Size = New System.Drawing.Size(176, 36)
        Me.btnRechercher.TabIndex = 9
        Me.btnRechercher.UseVisualStyleBackColor = True
        '
        'FrmImportExportClientBindingSource
        '
        Me.FrmImportExportClientBindingSource.DataSource = GetType(frmImportExportClient)
        '
        'ucImportExportClient
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlExport)
        Me.Controls.Add(Me.pnlImport)
        Me.ForeColor = System.Drawing.Color.Gray
        Me.Name = "ucImportExportClient"
        Me.Size = New System.Drawing.Size(750, 580)
        Me.pnlExport.ResumeLayout(False)
        Me.grpExport.ResumeLayout(False)
        Me.grpExport.PerformLayout()
        Me.grpFormatSortie.ResumeLayout(False)
        Me.grpFormatSortie.PerformLayout()
        Me.pnlImport.ResumeLayout(False)
        Me.grpImport.ResumeLayout(False)
        Me.grpImport.PerformLayout()
        CType(Me.FrmImportExportClientBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblChoixFichierImport As System.Windows.Forms.Label
    Friend WithEvents pnlExport As System.Windows.Forms.Panel
    Friend WithEvents grpExport As System.Windows.Forms.GroupBox
    Friend WithEvents pnlImport As System.Windows.Forms.Panel
    Friend WithEvents grpImport As System.Windows.Forms.GroupBox
    Friend WithEvents btnRechercher As System.Windows.Forms.Button
    Friend WithEvents lblNomFichier As System.Windows.Forms.Label
    Friend WithEvents btImport As System.Windows.Forms.Button
    Friend WithEvents ckhExporterTout As System.Windows.Forms.CheckBox
    Friend WithEvents btVersEtudes As System.Windows.Forms.Button
    Friend WithEvents btVersExport As System.Windows.Forms.Button
    Friend WithEvents lblEtudes As System.Windows.Forms.Label
    Friend WithEvents lblNomClient As System.Windows.Forms.Label
    Friend WithEvents lblFormatXML As System.Windows.Forms.Label
    Friend WithEvents btExport As System.Windows.Forms.Button
    Friend WithEvents FrmImportExportClientBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents lblEtudesAExporter As System.Windows.Forms.Label
    Friend WithEvents lblCptEtudesAExporter As System.Windows.Forms.Label
    Friend WithEvents grpFormatSortie As System.Windows.Forms.GroupBox
    Friend WithEvents rdbXML As System.Windows.Forms.RadioButton
    Friend WithEvents rdbExcel As System.Windows.Forms.RadioButton
    Friend WithEvents lbEtudeAExporter As System.Windows.Forms.ListBox
    Friend WithEvents lbEtudes As System.Windows.Forms.ListBox

End Class
