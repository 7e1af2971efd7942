<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCRecherche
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UCRecherche))
        Me.cl_code = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cl_nom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cl_prenom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cl_codePostal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cl_ville = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cl_dateDerniereEtude = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblCP = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblVille = New System.Windows.Forms.Label()
        Me.lblNom = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ButtonImportExportClient = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlDupliquer = New System.Windows.Forms.Panel()
        Me.btDupliquer = New System.Windows.Forms.Button()
        Me.bnouveauClient = New System.Windows.Forms.Button()
        Me.bSupprimerClient = New System.Windows.Forms.Button()
        Me.bModifierClient = New System.Windows.Forms.Button()
        Me.btnRechercher = New System.Windows.Forms.Button()
        Me.txtCodePostal = New Dordabex.ucTextBox()
        Me.ucDateCreationSocieteFin = New Dordabex.ucDate()
        Me.ucDateCreationSocieteDebut = New Dordabex.ucDate()
        Me.ucDateFin = New Dordabex.ucDate()
        Me.ucDateDebut = New Dordabex.ucDate()
        Me.txtVille = New Dordabex.ucTextBox()
        Me.txtsociete = New Dordabex.ucTextBox()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.txtNom = New Dordabex.ucTextBox()
        Me.gridClients = New Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl()
        Me.Panel1.SuspendLayout()
        CType(Me.gridClients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cl_code
        '
        Me.cl_code.DataPropertyName = "cl_code"
        Me.cl_code.HeaderText = "Code"
        Me.cl_code.Name = "cl_code"
        Me.cl_code.ReadOnly = True
        Me.cl_code.Visible = False
        Me.cl_code.Width = 5
        '
        'cl_nom
        '
        Me.cl_nom.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cl_nom.DataPropertyName = "cl_nom"
        Me.cl_nom.HeaderText = "Nom"
        Me.cl_nom.Name = "cl_nom"
        Me.cl_nom.ReadOnly = True
        Me.cl_nom.Width = 250
        '
        'cl_prenom
        '
        Me.cl_prenom.DataPropertyName = "cl_prenom"
        Me.cl_prenom.HeaderText = "Prenom"
        Me.cl_prenom.Name = "cl_prenom"
        Me.cl_prenom.ReadOnly = True
        Me.cl_prenom.Width = 150
        '
        'cl_codePostal
        '
        Me.cl_codePostal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.cl_codePostal.DataPropertyName = "cl_codePostal"
        Me.cl_codePostal.HeaderText = "Code Postal"
        Me.cl_codePostal.Name = "cl_codePostal"
        Me.cl_codePostal.ReadOnly = True
        Me.cl_codePostal.Width = 90
        '
        'cl_ville
        '
        Me.cl_ville.DataPropertyName = "cl_ville"
        Me.cl_ville.HeaderText = "Ville"
        Me.cl_ville.Name = "cl_ville"
        Me.cl_ville.ReadOnly = True
        Me.cl_ville.Width = 150
        '
        'cl_dateDerniereEtude
        '
        Me.cl_dateDerniereEtude.DataPropertyName = "cl_dateDerniereEtude"
        Me.cl_dateDerniereEtude.HeaderText = "Dernière visite"
        Me.cl_dateDerniereEtude.Name = "cl_dateDerniereEtude"
        Me.cl_dateDerniereEtude.ReadOnly = True
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(440, 74)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 51)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Date de création de la société"
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.Color.Transparent
        Me.lblDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblDate.Location = New System.Drawing.Point(29, 128)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(85, 38)
        Me.lblDate.TabIndex = 4
        Me.lblDate.Text = "Date de la dernière étude"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(645, 79)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(14, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "A"
        '
        'lblCP
        '
        Me.lblCP.AutoSize = True
        Me.lblCP.BackColor = System.Drawing.Color.Transparent
        Me.lblCP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblCP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblCP.Location = New System.Drawing.Point(29, 72)
        Me.lblCP.Name = "lblCP"
        Me.lblCP.Size = New System.Drawing.Size(64, 13)
        Me.lblCP.TabIndex = 5
        Me.lblCP.Text = "Code Postal"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(532, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "De"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(238, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(14, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "A"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(440, 53)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Société"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(115, 135)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "De"
        '
        'lblVille
        '
        Me.lblVille.AutoSize = True
        Me.lblVille.BackColor = System.Drawing.Color.Transparent
        Me.lblVille.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblVille.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblVille.Location = New System.Drawing.Point(32, 99)
        Me.lblVille.Name = "lblVille"
        Me.lblVille.Size = New System.Drawing.Size(26, 13)
        Me.lblVille.TabIndex = 3
        Me.lblVille.Text = "Ville"
        '
        'lblNom
        '
        Me.lblNom.AutoSize = True
        Me.lblNom.BackColor = System.Drawing.Color.Transparent
        Me.lblNom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblNom.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblNom.Location = New System.Drawing.Point(29, 46)
        Me.lblNom.Name = "lblNom"
        Me.lblNom.Size = New System.Drawing.Size(29, 13)
        Me.lblNom.TabIndex = 1
        Me.lblNom.Text = "Nom"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label9.Location = New System.Drawing.Point(20, 181)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(184, 16)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Résultat de la recherche"
        '
        'ButtonImportExportClient
        '
        Me.ButtonImportExportClient.BackColor = System.Drawing.Color.Transparent
        Me.ButtonImportExportClient.BackgroundImage = My.Resources.Resources.bt_importexport_client
        Me.ButtonImportExportClient.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ButtonImportExportClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButtonImportExportClient.FlatAppearance.BorderSize = 0
        Me.ButtonImportExportClient.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonImportExportClient.ForeColor = System.Drawing.Color.Transparent
        Me.ButtonImportExportClient.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ButtonImportExportClient.Location = New System.Drawing.Point(400, 140)
        Me.ButtonImportExportClient.Name = "ButtonImportExportClient"
        Me.ButtonImportExportClient.Size = New System.Drawing.Size(176, 44)
        Me.ButtonImportExportClient.TabIndex = 14
        Me.ButtonImportExportClient.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BackgroundImage = My.Resources.Resources.bt_fondBouton3D
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(23, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(755, 30)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(5, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(746, 22)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Rechercher un client"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.UseCompatibleTextRendering = True
        '
        'pnlDupliquer
        '
        Me.pnlDupliquer.Controls.Add(Me.btDupliquer)
        Me.pnlDupliquer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDupliquer.Name = "pnlDupliquer"
        Me.pnlDupliquer.Size = New System.Drawing.Size(150, 45)
        Me.pnlDupliquer.TabIndex = 15
        Me.pnlDupliquer.Visible = False
        '
        'btDupliquer
        '
        Me.btDupliquer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btDupliquer.Name = "btDupliquer"
        Me.btDupliquer.TabIndex = 0
        Me.btDupliquer.BackgroundImage = My.Resources.Resources.btDuplicationDossier
        Me.btDupliquer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btDupliquer.UseVisualStyleBackColor = True
        '
        'bnouveauClient
        '
        Me.bnouveauClient.BackColor = System.Drawing.Color.Transparent
        Me.bnouveauClient.BackgroundImage = My.Resources.Resources.bt_nouveau
        Me.bnouveauClient.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.bnouveauClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bnouveauClient.FlatAppearance.BorderSize = 0
        Me.bnouveauClient.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bnouveauClient.ForeColor = System.Drawing.Color.Transparent
        Me.bnouveauClient.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bnouveauClient.Location = New System.Drawing.Point(226, 508)
        Me.bnouveauClient.Name = "bnouveauClient"
        Me.bnouveauClient.Size = New System.Drawing.Size(176, 36)
        Me.bnouveauClient.TabIndex = 11
        Me.bnouveauClient.UseVisualStyleBackColor = True
        '
        'bSupprimerClient
        '
        Me.bSupprimerClient.BackColor = System.Drawing.Color.Transparent
        Me.bSupprimerClient.BackgroundImage = My.Resources.Resources.bt_supprimer
        Me.bSupprimerClient.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.bSupprimerClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bSupprimerClient.FlatAppearance.BorderSize = 0
        Me.bSupprimerClient.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bSupprimerClient.ForeColor = System.Drawing.Color.Transparent
        Me.bSupprimerClient.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bSupprimerClient.Location = New System.Drawing.Point(406, 508)
        Me.bSupprimerClient.Name = "bSupprimerClient"
        Me.bSupprimerClient.Size = New System.Drawing.Size(176, 36)
        Me.bSupprimerClient.TabIndex = 12
        Me.bSupprimerClient.UseVisualStyleBackColor = True
        '
        'bModifierClient
        '
        Me.bModifierClient.BackColor = System.Drawing.Color.Transparent
        Me.bModifierClient.BackgroundImage = My.Resources.Resources.bt_modifier
        Me.bModifierClient.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.bModifierClient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bModifierClient.FlatAppearance.BorderSize = 0
        Me.bModifierClient.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bModifierClient.ForeColor = System.Drawing.Color.Transparent
        Me.bModifierClient.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.bModifierClient.Location = New System.Drawing.Point(586, 508)
        Me.bModifierClient.Name = "bModifierClient"
        Me.bModifierClient.Size = New System.Drawing.Size(176, 36)
        Me.bModifierClient.TabIndex = 13
        Me.bModifierClient.UseVisualStyleBackColor = True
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
        Me.btnRechercher.Location = New System.Drawing.Point(593, 143)
        Me.btnRechercher.Name = "btnRechercher"
        Me.btnRechercher.Size = New System.Drawing.Size(176, 36)
        Me.btnRechercher.TabIndex = 9
        Me.btnRechercher.UseVisualStyleBackColor = True
        '
        'txtCodePostal
        '
        Me.txtCodePostal.BackColor = System.Drawing.Color.White
        Me.txtCodePostal.enable = True
        Me.txtCodePostal.legende = ""
        Me.txtCodePostal.Location = New System.Drawing.Point(142, 72)
        Me.txtCodePostal.MasquerAide = True
        Me.txtCodePostal.Name = "txtCodePostal"
        Me.txtCodePostal.ResetOnPrompt = True
        Me.txtCodePostal.Size = New System.Drawing.Size(127, 26)
        Me.txtCodePostal.TabIndex = 2
        Me.txtCodePostal.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'ucDateCreationSocieteFin
        '
        Me.ucDateCreationSocieteFin.Location = New System.Drawing.Point(678, 72)
        Me.ucDateCreationSocieteFin.Name = "ucDateCreationSocieteFin"
        Me.ucDateCreationSocieteFin.Size = New System.Drawing.Size(70, 22)
        Me.ucDateCreationSocieteFin.TabIndex = 8
        Me.ucDateCreationSocieteFin.Value = CType(resources.GetObject("ucDateCreationSocieteFin.Value"), Object)
        '
        'ucDateCreationSocieteDebut
        '
        Me.ucDateCreationSocieteDebut.Location = New System.Drawing.Point(559, 72)
        Me.ucDateCreationSocieteDebut.Name = "ucDateCreationSocieteDebut"
        Me.ucDateCreationSocieteDebut.Size = New System.Drawing.Size(70, 22)
        Me.ucDateCreationSocieteDebut.TabIndex = 7
        Me.ucDateCreationSocieteDebut.Value = CType(resources.GetObject("ucDateCreationSocieteDebut.Value"), Object)
        '
        'ucDateFin
        '
        Me.ucDateFin.Location = New System.Drawing.Point(269, 129)
        Me.ucDateFin.Name = "ucDateFin"
        Me.ucDateFin.Size = New System.Drawing.Size(70, 22)
        Me.ucDateFin.TabIndex = 5
        Me.ucDateFin.Value = CType(resources.GetObject("ucDateFin.Value"), Object)
        '
        'ucDateDebut
        '
        Me.ucDateDebut.Location = New System.Drawing.Point(142, 129)
        Me.ucDateDebut.Name = "ucDateDebut"
        Me.ucDateDebut.Size = New System.Drawing.Size(70, 22)
        Me.ucDateDebut.TabIndex = 4
        Me.ucDateDebut.Value = CType(resources.GetObject("ucDateDebut.Value"), Object)
        '
        'txtVille
        '
        Me.txtVille.BackColor = System.Drawing.Color.White
        Me.txtVille.enable = True
        Me.txtVille.legende = ""
        Me.txtVille.Location = New System.Drawing.Point(142, 98)
        Me.txtVille.MasquerAide = True
        Me.txtVille.Name = "txtVille"
        Me.txtVille.ResetOnPrompt = True
        Me.txtVille.Size = New System.Drawing.Size(256, 27)
        Me.txtVille.TabIndex = 3
        Me.txtVille.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'txtsociete
        '
        Me.txtsociete.BackColor = System.Drawing.Color.White
        Me.txtsociete.enable = True
        Me.txtsociete.legende = ""
        Me.txtsociete.Location = New System.Drawing.Point(559, 46)
        Me.txtsociete.MasquerAide = True
        Me.txtsociete.Name = "txtsociete"
        Me.txtsociete.ResetOnPrompt = True
        Me.txtsociete.Size = New System.Drawing.Size(246, 27)
        Me.txtsociete.TabIndex = 6
        Me.txtsociete.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'txtNom
        '
        Me.txtNom.BackColor = System.Drawing.Color.White
        Me.txtNom.enable = True
        Me.txtNom.legende = ""
        Me.txtNom.Location = New System.Drawing.Point(142, 46)
        Me.txtNom.MasquerAide = True
        Me.txtNom.Name = "txtNom"
        Me.txtNom.ResetOnPrompt = True
        Me.txtNom.Size = New System.Drawing.Size(256, 27)
        Me.txtNom.TabIndex = 1
        Me.txtNom.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        '
        'gridClients
        '
        Me.gridClients.FreezeCaption = False
        Me.gridClients.Location = New System.Drawing.Point(23, 200)
        Me.gridClients.Name = "gridClients"
        Me.gridClients.Size = New System.Drawing.Size(752, 283)
        Me.gridClients.TabIndex = 16
        Me.gridClients.Text = "Clients"
        Me.gridClients.VersionInfo = "13.2460.0.34"
        '
        'UCRecherche
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.gridClients)
        Me.Controls.Add(Me.txtCodePostal)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ucDateCreationSocieteFin)
        Me.Controls.Add(Me.ucDateCreationSocieteDebut)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.ucDateFin)
        Me.Controls.Add(Me.lblNom)
        Me.Controls.Add(Me.ucDateDebut)
        Me.Controls.Add(Me.lblVille)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtVille)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtsociete)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNom)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.bnouveauClient)
        Me.Controls.Add(Me.lblCP)
        Me.Controls.Add(Me.bSupprimerClient)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.bModifierClient)
        Me.Controls.Add(Me.pnlDupliquer)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.btnRechercher)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ButtonImportExportClient)
        Me.DoubleBuffered = True
        Me.Name = "UCRecherche"
        Me.Size = New System.Drawing.Size(639, 393)
        Me.Panel1.ResumeLayout(False)
        CType(Me.gridClients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblCP As System.Windows.Forms.Label
    Friend WithEvents lblVille As System.Windows.Forms.Label
    Friend WithEvents lblNom As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnRechercher As System.Windows.Forms.Button
    Friend WithEvents bnouveauClient As System.Windows.Forms.Button
    Friend WithEvents bSupprimerClient As System.Windows.Forms.Button
    Friend WithEvents bModifierClient As System.Windows.Forms.Button
    Friend WithEvents txtNom As Dordabex.ucTextBox
    Friend WithEvents txtVille As Dordabex.ucTextBox
    Friend WithEvents txtsociete As Dordabex.ucTextBox
    Friend WithEvents ucDateCreationSocieteFin As Dordabex.ucDate
    Friend WithEvents ucDateCreationSocieteDebut As Dordabex.ucDate
    Friend WithEvents ucDateFin As Dordabex.ucDate
    Friend WithEvents ucDateDebut As Dordabex.ucDate
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cl_code As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cl_nom As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cl_prenom As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cl_codePostal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cl_ville As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cl_dateDerniereEtude As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtCodePostal As Dordabex.ucTextBox
    Friend WithEvents ButtonImportExportClient As System.Windows.Forms.Button
    Friend WithEvents pnlDupliquer As System.Windows.Forms.Panel
    Friend WithEvents btDupliquer As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents gridClients As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl

End Class
