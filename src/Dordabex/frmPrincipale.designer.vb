Partial Class frmPrincipale
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipale))
        Me.lblfiche = New System.Windows.Forms.Label()
        Me.lblrechercheclient = New System.Windows.Forms.Label()
        Me.lblChoixScenario = New System.Windows.Forms.Label()
        Me.lblcreationclient = New System.Windows.Forms.Label()
        Me.lblchoisirclient = New System.Windows.Forms.Label()
        Me.pnlMenu = New System.Windows.Forms.Panel()
        Me.pnlEcrans = New System.Windows.Forms.Panel()
        Me.lblQuitter = New System.Windows.Forms.Label()
        Me.pbQuitter = New System.Windows.Forms.PictureBox()
        Me.lblSignaletique = New System.Windows.Forms.Label()
        Me.lblPreparer = New System.Windows.Forms.Label()
        Me.lblQuestionPreliminaire = New System.Windows.Forms.Label()
        Me.lblGestionClient = New System.Windows.Forms.Label()
        Me.lbltitreZone = New System.Windows.Forms.Label()
        Me.pbChoixScenario = New System.Windows.Forms.PictureBox()
        Me.pbGestionClient = New System.Windows.Forms.PictureBox()
        Me.pbPreparer = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblClient = New System.Windows.Forms.Label()
        Me.lblsociete = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblNomLogiciel = New System.Windows.Forms.Label()
        Me.bretour = New System.Windows.Forms.Button()
        Me.bsuivant = New System.Windows.Forms.Button()
        Me.bquitter = New System.Windows.Forms.Button()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.pnlChargement = New System.Windows.Forms.Panel()
        Me.lblChargement = New System.Windows.Forms.Label()
        Me.pnlFinChargement = New System.Windows.Forms.Panel()
        Me.lblFinChargement = New System.Windows.Forms.Label()
        Me.UcSynthese1 = New Dordabex.ucSynthese()
        Me.UcSyntheseCS1 = New Dordabex.ucSyntheseCS()
        Me.ucSyntheseRetExp1 = New Dordabex.ucSyntheseRetExp()
        Me.ucSyntheseGraphAP1 = New Dordabex.ucSyntheseGraphAP()
        Me.ucSynthesePensionsRetraite1 = New Dordabex.ucSynthesePensionsRetraite()
        Me.UcCalcul1 = New Dordabex.ucCalcul()
        Me.UcQuestions1 = New Dordabex.ucQuestions()
        Me.UcFicheClient1 = New Dordabex.ucFicheClient()
        Me.UcChoixEtude1 = New Dordabex.ucChoixEtude()
        Me.UcChoixEtude2 = New Dordabex.ucChoixEtude()
        Me.UcRapports1 = New Dordabex.ucRapports()
        Me.UcTableaux1 = New Dordabex.ucTableaux()
        Me.UcRecherche1 = New Dordabex.UCRecherche()
        Me.lblVersionBuild = New System.Windows.Forms.Label()
        Me.pnlMenu.SuspendLayout()
        Me.pnlEcrans.SuspendLayout()
        CType(Me.pbQuitter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbChoixScenario, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbGestionClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbPreparer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlChargement.SuspendLayout()
        Me.pnlFinChargement.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblfiche
        '
        Me.lblfiche.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblfiche.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblfiche.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblfiche.ForeColor = System.Drawing.Color.White
        Me.lblfiche.Location = New System.Drawing.Point(21, 143)
        Me.lblfiche.Name = "lblfiche"
        Me.lblfiche.Size = New System.Drawing.Size(138, 23)
        Me.lblfiche.TabIndex = 1
        Me.lblfiche.Text = "- Fiche client"
        Me.lblfiche.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblrechercheclient
        '
        Me.lblrechercheclient.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblrechercheclient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblrechercheclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblrechercheclient.ForeColor = System.Drawing.Color.White
        Me.lblrechercheclient.Location = New System.Drawing.Point(22, 105)
        Me.lblrechercheclient.Name = "lblrechercheclient"
        Me.lblrechercheclient.Size = New System.Drawing.Size(165, 23)
        Me.lblrechercheclient.TabIndex = 1
        Me.lblrechercheclient.Text = "- Rechercher un client"
        Me.lblrechercheclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblChoixScenario
        '
        Me.lblChoixScenario.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblChoixScenario.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblChoixScenario.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChoixScenario.ForeColor = System.Drawing.Color.White
        Me.lblChoixScenario.Location = New System.Drawing.Point(15, 206)
        Me.lblChoixScenario.Name = "lblChoixScenario"
        Me.lblChoixScenario.Size = New System.Drawing.Size(193, 30)
        Me.lblChoixScenario.TabIndex = 1
        Me.lblChoixScenario.Text = "Selection d'une simulation"
        Me.lblChoixScenario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblcreationclient
        '
        Me.lblcreationclient.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblcreationclient.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblcreationclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcreationclient.ForeColor = System.Drawing.Color.White
        Me.lblcreationclient.Location = New System.Drawing.Point(21, 124)
        Me.lblcreationclient.Name = "lblcreationclient"
        Me.lblcreationclient.Size = New System.Drawing.Size(179, 23)
        Me.lblcreationclient.TabIndex = 1
        Me.lblcreationclient.Text = "- Création d'un client"
        Me.lblcreationclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblchoisirclient
        '
        Me.lblchoisirclient.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblchoisirclient.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.lblchoisirclient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblchoisirclient.ForeColor = System.Drawing.Color.White
        Me.lblchoisirclient.Location = New System.Drawing.Point(14, 89)
        Me.lblchoisirclient.Name = "lblchoisirclient"
        Me.lblchoisirclient.Size = New System.Drawing.Size(132, 23)
        Me.lblchoisirclient.TabIndex = 1
        Me.lblchoisirclient.Text = "Gestion des clients"
        Me.lblchoisirclient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlMenu
        '
        Me.pnlMenu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlMenu.AutoScroll = True
        Me.pnlMenu.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.pnlMenu.Controls.Add(Me.pnlEcrans)
        Me.pnlMenu.Controls.Add(Me.lblSignaletique)
        Me.pnlMenu.Controls.Add(Me.lblPreparer)
        Me.pnlMenu.Controls.Add(Me.lblQuestionPreliminaire)
        Me.pnlMenu.Controls.Add(Me.lblChoixScenario)
        Me.pnlMenu.Controls.Add(Me.lblfiche)
        Me.pnlMenu.Controls.Add(Me.lblrechercheclient)
        Me.pnlMenu.Controls.Add(Me.lblcreationclient)
        Me.pnlMenu.Controls.Add(Me.lblGestionClient)
        Me.pnlMenu.Controls.Add(Me.lblchoisirclient)
        Me.pnlMenu.Controls.Add(Me.lbltitreZone)
        Me.pnlMenu.Controls.Add(Me.pbChoixScenario)
        Me.pnlMenu.Controls.Add(Me.pbGestionClient)
        Me.pnlMenu.Controls.Add(Me.pbPreparer)
        Me.pnlMenu.Location = New System.Drawing.Point(0, 75)
        Me.pnlMenu.Name = "pnlMenu"
        Me.pnlMenu.Size = New System.Drawing.Size(218, 564)
        Me.pnlMenu.TabIndex = 12
        '
        'pnlEcrans
        '
        Me.pnlEcrans.Controls.Add(Me.lblQuitter)
        Me.pnlEcrans.Controls.Add(Me.pbQuitter)
        Me.pnlEcrans.Location = New System.Drawing.Point(0, 240)
        Me.pnlEcrans.Name = "pnlEcrans"
        Me.pnlEcrans.Size = New System.Drawing.Size(218, 276)
        Me.pnlEcrans.TabIndex = 41
        '
        'lblQuitter
        '
        Me.lblQuitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblQuitter.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblQuitter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblQuitter.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuitter.ForeColor = System.Drawing.Color.White
        Me.lblQuitter.Location = New System.Drawing.Point(15, 253)
        Me.lblQuitter.Name = "lblQuitter"
        Me.lblQuitter.Size = New System.Drawing.Size(165, 23)
        Me.lblQuitter.TabIndex = 0
        Me.lblQuitter.Text = "Quitter"
        Me.lblQuitter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbQuitter
        '
        Me.pbQuitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbQuitter.BackColor = System.Drawing.Color.Transparent
        Me.pbQuitter.Image = My.Resources.Resources.puce_menu_jaune
        Me.pbQuitter.Location = New System.Drawing.Point(0, 253)
        Me.pbQuitter.Name = "pbQuitter"
        Me.pbQuitter.Size = New System.Drawing.Size(10, 22)
        Me.pbQuitter.TabIndex = 1
        Me.pbQuitter.TabStop = False
        '
        'lblSignaletique
        '
        Me.lblSignaletique.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblSignaletique.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSignaletique.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSignaletique.ForeColor = System.Drawing.Color.White
        Me.lblSignaletique.Location = New System.Drawing.Point(42, 162)
        Me.lblSignaletique.Name = "lblSignaletique"
        Me.lblSignaletique.Size = New System.Drawing.Size(173, 23)
        Me.lblSignaletique.TabIndex = 43
        Me.lblSignaletique.Text = "Données Signalétiques"
        Me.lblSignaletique.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPreparer
        '
        Me.lblPreparer.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblPreparer.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblPreparer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreparer.ForeColor = System.Drawing.Color.White
        Me.lblPreparer.Location = New System.Drawing.Point(15, 65)
        Me.lblPreparer.Name = "lblPreparer"
        Me.lblPreparer.Size = New System.Drawing.Size(132, 23)
        Me.lblPreparer.TabIndex = 42
        Me.lblPreparer.Text = "Préparer Etude"
        Me.lblPreparer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblQuestionPreliminaire
        '
        Me.lblQuestionPreliminaire.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblQuestionPreliminaire.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblQuestionPreliminaire.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuestionPreliminaire.ForeColor = System.Drawing.Color.White
        Me.lblQuestionPreliminaire.Location = New System.Drawing.Point(41, 180)
        Me.lblQuestionPreliminaire.Name = "lblQuestionPreliminaire"
        Me.lblQuestionPreliminaire.Size = New System.Drawing.Size(170, 23)
        Me.lblQuestionPreliminaire.TabIndex = 34
        Me.lblQuestionPreliminaire.Text = "Données Complémentaires"
        Me.lblQuestionPreliminaire.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGestionClient
        '
        Me.lblGestionClient.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblGestionClient.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.lblGestionClient.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGestionClient.ForeColor = System.Drawing.Color.White
        Me.lblGestionClient.Location = New System.Drawing.Point(15, 86)
        Me.lblGestionClient.Name = "lblGestionClient"
        Me.lblGestionClient.Size = New System.Drawing.Size(132, 23)
        Me.lblGestionClient.TabIndex = 1
        Me.lblGestionClient.Text = "Gestion des clients"
        Me.lblGestionClient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbltitreZone
        '
        Me.lbltitreZone.BackColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lbltitreZone.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltitreZone.ForeColor = System.Drawing.Color.White
        Me.lbltitreZone.Location = New System.Drawing.Point(15, 14)
        Me.lbltitreZone.Name = "lbltitreZone"
        Me.lbltitreZone.Size = New System.Drawing.Size(193, 37)
        Me.lbltitreZone.TabIndex = 0
        Me.lbltitreZone.Text = "NOM NOM NOM DU DU DU LOGICIEL"
        Me.lbltitreZone.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbChoixScenario
        '
        Me.pbChoixScenario.BackColor = System.Drawing.Color.Transparent
        Me.pbChoixScenario.Image = My.Resources.Resources.puce_menu_orange
        Me.pbChoixScenario.Location = New System.Drawing.Point(0, 206)
        Me.pbChoixScenario.Name = "pbChoixScenario"
        Me.pbChoixScenario.Size = New System.Drawing.Size(10, 22)
        Me.pbChoixScenario.TabIndex = 44
        Me.pbChoixScenario.TabStop = False
        '
        'pbGestionClient
        '
        Me.pbGestionClient.BackColor = System.Drawing.Color.Transparent
        Me.pbGestionClient.Image = My.Resources.Resources.puce_menu_vert_clair
        Me.pbGestionClient.Location = New System.Drawing.Point(0, 86)
        Me.pbGestionClient.Name = "pbGestionClient"
        Me.pbGestionClient.Size = New System.Drawing.Size(10, 22)
        Me.pbGestionClient.TabIndex = 45
        Me.pbGestionClient.TabStop = False
        '
        'pbPreparer
        '
        Me.pbPreparer.BackColor = System.Drawing.Color.Transparent
        Me.pbPreparer.Image = My.Resources.Resources.puce_menu_vert_fonce
        Me.pbPreparer.Location = New System.Drawing.Point(0, 65)
        Me.pbPreparer.Name = "pbPreparer"
        Me.pbPreparer.Size = New System.Drawing.Size(10, 22)
        Me.pbPreparer.TabIndex = 46
        Me.pbPreparer.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.PictureBox3)
        Me.Panel2.Controls.Add(Me.lblClient)
        Me.Panel2.Controls.Add(Me.lblsociete)
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Location = New System.Drawing.Point(-4, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1069, 76)
        Me.Panel2.TabIndex = 27
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox3.BackColor = System.Drawing.Color.White
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(0, 66)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(1074, 10)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 20
        Me.PictureBox3.TabStop = False
        '
        'lblClient
        '
        Me.lblClient.BackColor = System.Drawing.Color.White
        Me.lblClient.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClient.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblClient.Location = New System.Drawing.Point(239, 29)
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Size = New System.Drawing.Size(788, 34)
        Me.lblClient.TabIndex = 15
        Me.lblClient.Text = "Diagnostic retraite >> Rechercher un client"
        Me.lblClient.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblsociete
        '
        Me.lblsociete.BackColor = System.Drawing.Color.White
        Me.lblsociete.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsociete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblsociete.Location = New System.Drawing.Point(240, 12)
        Me.lblsociete.Name = "lblsociete"
        Me.lblsociete.Size = New System.Drawing.Size(407, 18)
        Me.lblsociete.TabIndex = 16
        Me.lblsociete.Text = "SOCIETE EXEMPLE > Jean Dupont"
        Me.lblsociete.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = My.Resources.Resources.logo_welvovo_2022_200px
        Me.PictureBox1.Location = New System.Drawing.Point(10, 20)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 17
        Me.PictureBox1.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.Controls.Add(Me.lblVersionBuild)
        Me.Panel3.Controls.Add(Me.lblNomLogiciel)
        Me.Panel3.Controls.Add(Me.bretour)
        Me.Panel3.Controls.Add(Me.bsuivant)
        Me.Panel3.Controls.Add(Me.bquitter)
        Me.Panel3.Controls.Add(Me.PictureBox4)
        Me.Panel3.Location = New System.Drawing.Point(-4, 648)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(1069, 70)
        Me.Panel3.TabIndex = 28
        '
        'lblNomLogiciel
        '
        Me.lblNomLogiciel.AutoSize = True
        Me.lblNomLogiciel.Font = New System.Drawing.Font("Arial", 32.0!)
        Me.lblNomLogiciel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblNomLogiciel.Location = New System.Drawing.Point(76, 12)
        Me.lblNomLogiciel.Name = "lblNomLogiciel"
        Me.lblNomLogiciel.Size = New System.Drawing.Size(477, 49)
        Me.lblNomLogiciel.TabIndex = 101
        Me.lblNomLogiciel.Text = "Stratégie de l'entreprise"
        '
        'bretour
        '
        Me.bretour.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bretour.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.bretour.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bretour.Enabled = False
        Me.bretour.FlatAppearance.BorderSize = 0
        Me.bretour.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.bretour.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bretour.ForeColor = System.Drawing.Color.White
        Me.bretour.Image = CType(resources.GetObject("bretour.Image"), System.Drawing.Image)
        Me.bretour.Location = New System.Drawing.Point(918, 18)
        Me.bretour.Name = "bretour"
        Me.bretour.Size = New System.Drawing.Size(37, 37)
        Me.bretour.TabIndex = 40
        Me.bretour.TabStop = False
        Me.bretour.UseVisualStyleBackColor = False
        '
        'bsuivant
        '
        Me.bsuivant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bsuivant.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bsuivant.Enabled = False
        Me.bsuivant.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bsuivant.ForeColor = System.Drawing.Color.Transparent
        Me.bsuivant.Image = CType(resources.GetObject("bsuivant.Image"), System.Drawing.Image)
        Me.bsuivant.Location = New System.Drawing.Point(956, 18)
        Me.bsuivant.Name = "bsuivant"
        Me.bsuivant.Size = New System.Drawing.Size(37, 37)
        Me.bsuivant.TabIndex = 50
        Me.bsuivant.UseVisualStyleBackColor = True
        '
        'bquitter
        '
        Me.bquitter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bquitter.Cursor = System.Windows.Forms.Cursors.Hand
        Me.bquitter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bquitter.ForeColor = System.Drawing.Color.Transparent
        Me.bquitter.Image = CType(resources.GetObject("bquitter.Image"), System.Drawing.Image)
        Me.bquitter.Location = New System.Drawing.Point(1008, 18)
        Me.bquitter.Name = "bquitter"
        Me.bquitter.Size = New System.Drawing.Size(37, 37)
        Me.bquitter.TabIndex = 100
        Me.bquitter.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox4.BackColor = System.Drawing.Color.White
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(-3, 0)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(1074, 70)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 30
        Me.PictureBox4.TabStop = False
        '
        'pnlChargement
        '
        Me.pnlChargement.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.pnlChargement.BackColor = System.Drawing.Color.FromArgb(CType(CType(176, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.pnlChargement.Controls.Add(Me.lblChargement)
        Me.pnlChargement.Location = New System.Drawing.Point(217, 74)
        Me.pnlChargement.Name = "pnlChargement"
        Me.pnlChargement.Size = New System.Drawing.Size(850, 574)
        Me.pnlChargement.TabIndex = 40
        Me.pnlChargement.Visible = False
        '
        'lblChargement
        '
        Me.lblChargement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblChargement.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChargement.ForeColor = System.Drawing.Color.White
        Me.lblChargement.Location = New System.Drawing.Point(0, 0)
        Me.lblChargement.Name = "lblChargement"
        Me.lblChargement.Size = New System.Drawing.Size(850, 580)
        Me.lblChargement.TabIndex = 0
        Me.lblChargement.Text = "Chargement de l'écran en cours..."
        Me.lblChargement.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFinChargement
        '
        Me.pnlFinChargement.BackColor = System.Drawing.Color.Transparent
        Me.pnlFinChargement.BackgroundImage = My.Resources.Resources.bt_fondBouton3D
        Me.pnlFinChargement.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlFinChargement.Controls.Add(Me.lblFinChargement)
        Me.pnlFinChargement.Location = New System.Drawing.Point(9, 231)
        Me.pnlFinChargement.Name = "pnlFinChargement"
        Me.pnlFinChargement.Size = New System.Drawing.Size(400, 200)
        Me.pnlFinChargement.TabIndex = 47
        Me.pnlFinChargement.Visible = False
        '
        'lblFinChargement
        '
        Me.lblFinChargement.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.lblFinChargement.BackColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(190, Byte), Integer))
        Me.lblFinChargement.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinChargement.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblFinChargement.Location = New System.Drawing.Point(20, 20)
        Me.lblFinChargement.Name = "lblFinChargement"
        Me.lblFinChargement.Size = New System.Drawing.Size(360, 160)
        Me.lblFinChargement.TabIndex = 0
        Me.lblFinChargement.Text = "Finalisation de la récupération des données nécessaires à l'étude ..."
        Me.lblFinChargement.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UcSynthese1
        '
        Me.UcSynthese1.AffichageGraphique = False
        Me.UcSynthese1.AffichageTabSynthese = False
        Me.UcSynthese1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcSynthese1.AutoScroll = True
        Me.UcSynthese1.BackColor = System.Drawing.Color.White
        Me.UcSynthese1.Location = New System.Drawing.Point(217, 74)
        Me.UcSynthese1.Name = "UcSynthese1"
        Me.UcSynthese1.Size = New System.Drawing.Size(850, 574)
        Me.UcSynthese1.TabIndex = 38
        Me.UcSynthese1.Visible = False
        '
        'UcSyntheseCS1
        '
        Me.UcSyntheseCS1.Affichage_DC1 = True
        Me.UcSyntheseCS1.Affichage_DC2 = True
        Me.UcSyntheseCS1.Affichage_DC21 = True
        Me.UcSyntheseCS1.Affichage_DC22 = True
        Me.UcSyntheseCS1.Affichage_IJ1 = True
        Me.UcSyntheseCS1.Affichage_IJ2 = True
        Me.UcSyntheseCS1.Affichage_Inval1 = True
        Me.UcSyntheseCS1.Affichage_Inval2 = True
        Me.UcSyntheseCS1.Affichage_Ret1 = True
        Me.UcSyntheseCS1.Affichage_Ret2 = True
        Me.UcSyntheseCS1.AffichageGraphique = False
        Me.UcSyntheseCS1.AffichageTabSynthese = False
        Me.UcSyntheseCS1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcSyntheseCS1.AutoScroll = True
        Me.UcSyntheseCS1.BackColor = System.Drawing.Color.White
        Me.UcSyntheseCS1.GraphiquePhase2 = False
        Me.UcSyntheseCS1.Location = New System.Drawing.Point(217, 74)
        Me.UcSyntheseCS1.Name = "UcSyntheseCS1"
        Me.UcSyntheseCS1.Size = New System.Drawing.Size(850, 574)
        Me.UcSyntheseCS1.TabIndex = 38
        Me.UcSyntheseCS1.Visible = False
        '
        'ucSyntheseRetExp1
        '
        Me.ucSyntheseRetExp1.Affichage_DC = True
        Me.ucSyntheseRetExp1.Affichage_Dep = True
        Me.ucSyntheseRetExp1.Affichage_RT = True
        Me.ucSyntheseRetExp1.Affichage_RV = True
        Me.ucSyntheseRetExp1.AffichageGraphique = False
        Me.ucSyntheseRetExp1.AffichageTabSynthese = False
        Me.ucSyntheseRetExp1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucSyntheseRetExp1.AutoScroll = True
        Me.ucSyntheseRetExp1.BackColor = System.Drawing.Color.White
        Me.ucSyntheseRetExp1.Location = New System.Drawing.Point(217, 74)
        Me.ucSyntheseRetExp1.Name = "ucSyntheseRetExp1"
        Me.ucSyntheseRetExp1.Size = New System.Drawing.Size(850, 574)
        Me.ucSyntheseRetExp1.TabIndex = 38
        Me.ucSyntheseRetExp1.Visible = False
        '
        'ucSyntheseGraphAP1
        '
        Me.ucSyntheseGraphAP1.Affichage_DC = True
        Me.ucSyntheseGraphAP1.Affichage_IJ = True
        Me.ucSyntheseGraphAP1.Affichage_Inval = True
        Me.ucSyntheseGraphAP1.Affichage_FG = True
        Me.ucSyntheseGraphAP1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucSyntheseGraphAP1.AutoScroll = True
        Me.ucSyntheseGraphAP1.BackColor = System.Drawing.Color.White
        Me.ucSyntheseGraphAP1.Location = New System.Drawing.Point(217, 74)
        Me.ucSyntheseGraphAP1.Name = "ucSyntheseGraphAP1"
        Me.ucSyntheseGraphAP1.Size = New System.Drawing.Size(850, 574)
        Me.ucSyntheseGraphAP1.TabIndex = 40
        Me.ucSyntheseGraphAP1.Visible = False
        '
        'ucSynthesePensionsRetraite1
        '
        Me.ucSynthesePensionsRetraite1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucSynthesePensionsRetraite1.AutoScroll = True
        Me.ucSynthesePensionsRetraite1.BackColor = System.Drawing.Color.White
        Me.ucSynthesePensionsRetraite1.Location = New System.Drawing.Point(217, 74)
        Me.ucSynthesePensionsRetraite1.Name = "ucSynthesePensionsRetraite1"
        Me.ucSynthesePensionsRetraite1.Size = New System.Drawing.Size(850, 574)
        Me.ucSynthesePensionsRetraite1.TabIndex = 41
        Me.ucSynthesePensionsRetraite1.Visible = False
        '
        'UcCalcul1
        '
        Me.UcCalcul1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcCalcul1.BackColor = System.Drawing.Color.Transparent
        Me.UcCalcul1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.UcCalcul1.IndexCourantUcCalculDansLeMenu = 0
        Me.UcCalcul1.Location = New System.Drawing.Point(217, 74)
        Me.UcCalcul1.Name = "UcCalcul1"
        Me.UcCalcul1.Size = New System.Drawing.Size(850, 574)
        Me.UcCalcul1.TabIndex = 37
        Me.UcCalcul1.Visible = False
        '
        'UcQuestions1
        '
        Me.UcQuestions1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcQuestions1.AutoScroll = True
        Me.UcQuestions1.AvecBoutonRecalculRetraite = False
        Me.UcQuestions1.AvecBoutonsImpression = False
        Me.UcQuestions1.BackColor = System.Drawing.Color.White
        Me.UcQuestions1.Location = New System.Drawing.Point(217, 74)
        Me.UcQuestions1.Name = "UcQuestions1"
        Me.UcQuestions1.Size = New System.Drawing.Size(850, 574)
        Me.UcQuestions1.TabIndex = 36
        Me.UcQuestions1.Visible = False
        '
        'UcFicheClient1
        '
        Me.UcFicheClient1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcFicheClient1.BackColor = System.Drawing.Color.White
        Me.UcFicheClient1.Location = New System.Drawing.Point(217, 74)
        Me.UcFicheClient1.Name = "UcFicheClient1"
        Me.UcFicheClient1.Size = New System.Drawing.Size(850, 574)
        Me.UcFicheClient1.TabIndex = 39
        Me.UcFicheClient1.Visible = False
        '
        'UcChoixEtude1
        '
        Me.UcChoixEtude1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcChoixEtude1.BackColor = System.Drawing.Color.Transparent
        Me.UcChoixEtude1.Location = New System.Drawing.Point(217, 74)
        Me.UcChoixEtude1.Name = "UcChoixEtude1"
        Me.UcChoixEtude1.Size = New System.Drawing.Size(850, 574)
        Me.UcChoixEtude1.TabIndex = 29
        Me.UcChoixEtude1.Visible = False
        '
        'UcChoixEtude2
        '
        Me.UcChoixEtude2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcChoixEtude2.BackColor = System.Drawing.Color.Transparent
        Me.UcChoixEtude2.Location = New System.Drawing.Point(217, 74)
        Me.UcChoixEtude2.Name = "UcChoixEtude2"
        Me.UcChoixEtude2.Size = New System.Drawing.Size(850, 574)
        Me.UcChoixEtude2.TabIndex = 29
        Me.UcChoixEtude2.Visible = False
        '
        'UcRapports1
        '
        Me.UcRapports1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcRapports1.AutoScroll = True
        Me.UcRapports1.BackColor = System.Drawing.Color.White
        Me.UcRapports1.Location = New System.Drawing.Point(217, 74)
        Me.UcRapports1.Name = "UcRapports1"
        Me.UcRapports1.Size = New System.Drawing.Size(850, 574)
        Me.UcRapports1.TabIndex = 31
        Me.UcRapports1.TabTexteConclusion = Nothing
        Me.UcRapports1.TypeProductivite = Nothing
        Me.UcRapports1.Visible = False
        '
        'UcTableaux1
        '
        Me.UcTableaux1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcTableaux1.BackColor = System.Drawing.Color.White
        Me.UcTableaux1.ColonnesAAfficher = Nothing
        Me.UcTableaux1.Location = New System.Drawing.Point(217, 74)
        Me.UcTableaux1.Name = "UcTableaux1"
        Me.UcTableaux1.Size = New System.Drawing.Size(850, 574)
        Me.UcTableaux1.TabIndex = 32
        Me.UcTableaux1.Visible = False
        '
        'UcRecherche1
        '
        Me.UcRecherche1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcRecherche1.AutoScroll = True
        Me.UcRecherche1.BackColor = System.Drawing.Color.White
        Me.UcRecherche1.Location = New System.Drawing.Point(217, 74)
        Me.UcRecherche1.Name = "UcRecherche1"
        Me.UcRecherche1.Size = New System.Drawing.Size(850, 574)
        Me.UcRecherche1.TabIndex = 34
        Me.UcRecherche1.Visible = False
        '
        'lblVersionBuild
        '
        Me.lblVersionBuild.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVersionBuild.AutoSize = True
        Me.lblVersionBuild.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblVersionBuild.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersionBuild.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblVersionBuild.Location = New System.Drawing.Point(10, 55)
        Me.lblVersionBuild.Name = "lblVersionBuild"
        Me.lblVersionBuild.Size = New System.Drawing.Size(34, 15)
        Me.lblVersionBuild.TabIndex = 102
        Me.lblVersionBuild.Text = "v3.4.2"
        '
        'frmPrincipale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1066, 718)
        Me.Controls.Add(Me.pnlFinChargement)
        Me.Controls.Add(Me.pnlMenu)
        Me.Controls.Add(Me.UcSynthese1)
        Me.Controls.Add(Me.UcSyntheseCS1)
        Me.Controls.Add(Me.ucSyntheseRetExp1)
        Me.Controls.Add(Me.ucSyntheseGraphAP1)
        Me.Controls.Add(Me.ucSynthesePensionsRetraite1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.UcCalcul1)
        Me.Controls.Add(Me.UcQuestions1)
        Me.Controls.Add(Me.UcFicheClient1)
        Me.Controls.Add(Me.UcChoixEtude1)
        Me.Controls.Add(Me.UcChoixEtude2)
        Me.Controls.Add(Me.UcRapports1)
        Me.Controls.Add(Me.UcTableaux1)
        Me.Controls.Add(Me.UcRecherche1)
        Me.Controls.Add(Me.pnlChargement)
        Me.DoubleBuffered = True
        Me.Icon = My.Resources.Resources.logo_welvovo_2022_carre_64x64
        Me.Name = "frmPrincipale"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NOM NOM NOM DU LOGICIEL V 1.0.0 (Version 3T 2007)"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnlMenu.ResumeLayout(False)
        Me.pnlEcrans.ResumeLayout(False)
        CType(Me.pbQuitter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbChoixScenario, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbGestionClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbPreparer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlChargement.ResumeLayout(False)
        Me.pnlFinChargement.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
