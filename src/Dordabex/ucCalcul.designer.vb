Partial Class ucCalcul
    Inherits System.Windows.Forms.UserControl


    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCalcul))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlCalculBonus = New System.Windows.Forms.Panel()
        Me.pb8 = New System.Windows.Forms.PictureBox()
        Me.lbl8 = New System.Windows.Forms.Label()
        Me.pb2 = New System.Windows.Forms.PictureBox()
        Me.pb6 = New System.Windows.Forms.PictureBox()
        Me.pb3 = New System.Windows.Forms.PictureBox()
        Me.pb4 = New System.Windows.Forms.PictureBox()
        Me.pb7 = New System.Windows.Forms.PictureBox()
        Me.pb5 = New System.Windows.Forms.PictureBox()
        Me.lbl7 = New System.Windows.Forms.Label()
        Me.lbl6 = New System.Windows.Forms.Label()
        Me.lbl5 = New System.Windows.Forms.Label()
        Me.lbl4 = New System.Windows.Forms.Label()
        Me.lbl3 = New System.Windows.Forms.Label()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.pb1 = New System.Windows.Forms.PictureBox()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.CycleBandeau = New System.Windows.Forms.Timer(Me.components)
        Me.pbBandeauCalculs = New System.Windows.Forms.PictureBox()
        Me.bLancerCalcul = New System.Windows.Forms.Button()
        Me.pbarTorveren = New ZendaTro.ProgressTorveren()
        Me.pnlDebugBonus = New System.Windows.Forms.Panel()
        Me.tbDebugBonusNomFichierResultatsForceBrute = New System.Windows.Forms.TextBox()
        Me.lblDebugBonusNomFichierResultatsForceBrute = New System.Windows.Forms.Label()
        Me.tbDebugBonusNomFichierResultats = New System.Windows.Forms.TextBox()
        Me.lblDebugBonusNomFichierResultats = New System.Windows.Forms.Label()
        Me.tbDebugBonusForceBrutePas = New System.Windows.Forms.TextBox()
        Me.lblDebugBonusForceBrutePas = New System.Windows.Forms.Label()
        Me.lblDebugBonusForceBrute = New System.Windows.Forms.Label()
        Me.ckbDebugBonusForceBrute = New System.Windows.Forms.CheckBox()
        Me.ckbDebugBonusExporterResultats = New System.Windows.Forms.CheckBox()
        Me.lblDebugBonusTitre = New System.Windows.Forms.Label()
        Me.pnlCalculBonus.SuspendLayout()
        CType(Me.pb8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbBandeauCalculs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDebugBonus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(178, 446)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(509, 43)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Calculs en cours... Veuillez patienter..."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(165, 527)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(478, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Vérification des données"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label2.Visible = False
        '
        'pnlCalculBonus
        '
        Me.pnlCalculBonus.Controls.Add(Me.pb8)
        Me.pnlCalculBonus.Controls.Add(Me.lbl8)
        Me.pnlCalculBonus.Controls.Add(Me.pb2)
        Me.pnlCalculBonus.Controls.Add(Me.pb6)
        Me.pnlCalculBonus.Controls.Add(Me.pb3)
        Me.pnlCalculBonus.Controls.Add(Me.pb4)
        Me.pnlCalculBonus.Controls.Add(Me.pb7)
        Me.pnlCalculBonus.Controls.Add(Me.pb5)
        Me.pnlCalculBonus.Controls.Add(Me.lbl7)
        Me.pnlCalculBonus.Controls.Add(Me.lbl6)
        Me.pnlCalculBonus.Controls.Add(Me.lbl5)
        Me.pnlCalculBonus.Controls.Add(Me.lbl4)
        Me.pnlCalculBonus.Controls.Add(Me.lbl3)
        Me.pnlCalculBonus.Controls.Add(Me.lbl2)
        Me.pnlCalculBonus.Controls.Add(Me.pb1)
        Me.pnlCalculBonus.Controls.Add(Me.lbl1)
        Me.pnlCalculBonus.ForeColor = System.Drawing.Color.Silver
        Me.pnlCalculBonus.Location = New System.Drawing.Point(615, 137)
        Me.pnlCalculBonus.Name = "pnlCalculBonus"
        Me.pnlCalculBonus.Size = New System.Drawing.Size(320, 291)
        Me.pnlCalculBonus.TabIndex = 6
        Me.pnlCalculBonus.Visible = False
        '
        'pb8
        '
        Me.pb8.Image = My.Resources.Resources.Valider_petit
        Me.pb8.Location = New System.Drawing.Point(287, 253)
        Me.pb8.Name = "pb8"
        Me.pb8.Size = New System.Drawing.Size(30, 30)
        Me.pb8.TabIndex = 16
        Me.pb8.TabStop = False
        Me.pb8.Visible = False
        '
        'lbl8
        '
        Me.lbl8.AutoSize = True
        Me.lbl8.BackColor = System.Drawing.Color.Transparent
        Me.lbl8.Enabled = False
        Me.lbl8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl8.ForeColor = System.Drawing.Color.Silver
        Me.lbl8.Location = New System.Drawing.Point(13, 270)
        Me.lbl8.Name = "lbl8"
        Me.lbl8.Size = New System.Drawing.Size(164, 15)
        Me.lbl8.TabIndex = 15
        Me.lbl8.Text = "Préparation des résultats ..."
        '
        'pb2
        '
        Me.pb2.Image = My.Resources.Resources.Valider_petit
        Me.pb2.Location = New System.Drawing.Point(287, 39)
        Me.pb2.Name = "pb2"
        Me.pb2.Size = New System.Drawing.Size(30, 30)
        Me.pb2.TabIndex = 14
        Me.pb2.TabStop = False
        Me.pb2.Visible = False
        '
        'pb6
        '
        Me.pb6.Image = My.Resources.Resources.Valider_petit
        Me.pb6.Location = New System.Drawing.Point(287, 182)
        Me.pb6.Name = "pb6"
        Me.pb6.Size = New System.Drawing.Size(30, 30)
        Me.pb6.TabIndex = 13
        Me.pb6.TabStop = False
        Me.pb6.Visible = False
        '
        'pb3
        '
        Me.pb3.Image = My.Resources.Resources.Valider_petit
        Me.pb3.Location = New System.Drawing.Point(287, 75)
        Me.pb3.Name = "pb3"
        Me.pb3.Size = New System.Drawing.Size(30, 30)
        Me.pb3.TabIndex = 12
        Me.pb3.TabStop = False
        Me.pb3.Visible = False
        '
        'pb4
        '
        Me.pb4.Image = My.Resources.Resources.Valider_petit
        Me.pb4.Location = New System.Drawing.Point(287, 110)
        Me.pb4.Name = "pb4"
        Me.pb4.Size = New System.Drawing.Size(30, 30)
        Me.pb4.TabIndex = 11
        Me.pb4.TabStop = False
        Me.pb4.Visible = False
        '
        'pb7
        '
        Me.pb7.Image = My.Resources.Resources.Valider_petit
        Me.pb7.Location = New System.Drawing.Point(287, 217)
        Me.pb7.Name = "pb7"
        Me.pb7.Size = New System.Drawing.Size(30, 30)
        Me.pb7.TabIndex = 10
        Me.pb7.TabStop = False
        Me.pb7.Visible = False
        '
        'pb5
        '
        Me.pb5.Image = My.Resources.Resources.Valider_petit
        Me.pb5.Location = New System.Drawing.Point(287, 146)
        Me.pb5.Name = "pb5"
        Me.pb5.Size = New System.Drawing.Size(30, 30)
        Me.pb5.TabIndex = 9
        Me.pb5.TabStop = False
        Me.pb5.Visible = False
        '
        'lbl7
        '
        Me.lbl7.AutoSize = True
        Me.lbl7.BackColor = System.Drawing.Color.Transparent
        Me.lbl7.Enabled = False
        Me.lbl7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl7.Location = New System.Drawing.Point(13, 234)
        Me.lbl7.Name = "lbl7"
        Me.lbl7.Size = New System.Drawing.Size(176, 15)
        Me.lbl7.TabIndex = 7
        Me.lbl7.Text = "Affinage du Bonus Optimisé ..."
        '
        'lbl6
        '
        Me.lbl6.AutoSize = True
        Me.lbl6.BackColor = System.Drawing.Color.Transparent
        Me.lbl6.Enabled = False
        Me.lbl6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl6.Location = New System.Drawing.Point(13, 199)
        Me.lbl6.Name = "lbl6"
        Me.lbl6.Size = New System.Drawing.Size(147, 15)
        Me.lbl6.TabIndex = 6
        Me.lbl6.Text = "Optimisation du Bonus ..."
        '
        'lbl5
        '
        Me.lbl5.AutoSize = True
        Me.lbl5.BackColor = System.Drawing.Color.Transparent
        Me.lbl5.Enabled = False
        Me.lbl5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl5.Location = New System.Drawing.Point(13, 163)
        Me.lbl5.Name = "lbl5"
        Me.lbl5.Size = New System.Drawing.Size(222, 15)
        Me.lbl5.TabIndex = 5
        Me.lbl5.Text = "Affinage du Bonus en Rémunération ..."
        '
        'lbl4
        '
        Me.lbl4.AutoSize = True
        Me.lbl4.BackColor = System.Drawing.Color.Transparent
        Me.lbl4.Enabled = False
        Me.lbl4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl4.Location = New System.Drawing.Point(13, 127)
        Me.lbl4.Name = "lbl4"
        Me.lbl4.Size = New System.Drawing.Size(210, 15)
        Me.lbl4.TabIndex = 4
        Me.lbl4.Text = "Calcul du Bonus en Rémunération ..."
        '
        'lbl3
        '
        Me.lbl3.AutoSize = True
        Me.lbl3.BackColor = System.Drawing.Color.Transparent
        Me.lbl3.Enabled = False
        Me.lbl3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl3.Location = New System.Drawing.Point(13, 92)
        Me.lbl3.Name = "lbl3"
        Me.lbl3.Size = New System.Drawing.Size(204, 15)
        Me.lbl3.TabIndex = 3
        Me.lbl3.Text = "Affinage du Bonus en Dividendes ..."
        '
        'lbl2
        '
        Me.lbl2.AutoSize = True
        Me.lbl2.BackColor = System.Drawing.Color.Transparent
        Me.lbl2.Enabled = False
        Me.lbl2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl2.Location = New System.Drawing.Point(13, 56)
        Me.lbl2.Name = "lbl2"
        Me.lbl2.Size = New System.Drawing.Size(192, 15)
        Me.lbl2.TabIndex = 2
        Me.lbl2.Text = "Calcul du Bonus en Dividendes ..."
        '
        'pb1
        '
        Me.pb1.Image = My.Resources.Resources.Valider_petit
        Me.pb1.Location = New System.Drawing.Point(287, 3)
        Me.pb1.Name = "pb1"
        Me.pb1.Size = New System.Drawing.Size(30, 30)
        Me.pb1.TabIndex = 1
        Me.pb1.TabStop = False
        Me.pb1.Visible = False
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.BackColor = System.Drawing.Color.Transparent
        Me.lbl1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lbl1.Location = New System.Drawing.Point(13, 20)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(151, 15)
        Me.lbl1.TabIndex = 0
        Me.lbl1.Text = "Préparation des calculs..."
        '
        'CycleBandeau
        '
        Me.CycleBandeau.Interval = 2000
        '
        'pbBandeauCalculs
        '
        Me.pbBandeauCalculs.Image = My.Resources.Resources.bandeauCalculs01
        Me.pbBandeauCalculs.Location = New System.Drawing.Point(0, 0)
        Me.pbBandeauCalculs.Name = "pbBandeauCalculs"
        Me.pbBandeauCalculs.Size = New System.Drawing.Size(850, 112)
        Me.pbBandeauCalculs.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbBandeauCalculs.TabIndex = 12
        Me.pbBandeauCalculs.TabStop = False
        '
        'bLancerCalcul
        '
        Me.bLancerCalcul.BackColor = System.Drawing.Color.Transparent
        Me.bLancerCalcul.FlatAppearance.BorderSize = 0
        Me.bLancerCalcul.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.bLancerCalcul.Image = My.Resources.Resources.bt_lancer_les_calculs
        Me.bLancerCalcul.Location = New System.Drawing.Point(332, 490)
        Me.bLancerCalcul.Name = "bLancerCalcul"
        Me.bLancerCalcul.Size = New System.Drawing.Size(144, 33)
        Me.bLancerCalcul.TabIndex = 4
        Me.bLancerCalcul.UseVisualStyleBackColor = False
        '
        'pbarTorveren
        '
        Me.pbarTorveren.BackColor = System.Drawing.Color.Transparent
        Me.pbarTorveren.BackgroundImage = CType(resources.GetObject("pbarTorveren.BackgroundImage"), System.Drawing.Image)
        Me.pbarTorveren.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pbarTorveren.CycleSpeed = 100
        Me.pbarTorveren.Enabled = False
        Me.pbarTorveren.IndexImageDepart = 2
        Me.pbarTorveren.Location = New System.Drawing.Point(373, 190)
        Me.pbarTorveren.Margin = New System.Windows.Forms.Padding(0)
        Me.pbarTorveren.Name = "pbarTorveren"
        Me.pbarTorveren.Size = New System.Drawing.Size(136, 258)
        Me.pbarTorveren.TabIndex = 11
        '
        'pnlDebugBonus
        '
        Me.pnlDebugBonus.Controls.Add(Me.tbDebugBonusNomFichierResultatsForceBrute)
        Me.pnlDebugBonus.Controls.Add(Me.lblDebugBonusNomFichierResultatsForceBrute)
        Me.pnlDebugBonus.Controls.Add(Me.tbDebugBonusNomFichierResultats)
        Me.pnlDebugBonus.Controls.Add(Me.lblDebugBonusNomFichierResultats)
        Me.pnlDebugBonus.Controls.Add(Me.tbDebugBonusForceBrutePas)
        Me.pnlDebugBonus.Controls.Add(Me.lblDebugBonusForceBrutePas)
        Me.pnlDebugBonus.Controls.Add(Me.lblDebugBonusForceBrute)
        Me.pnlDebugBonus.Controls.Add(Me.ckbDebugBonusForceBrute)
        Me.pnlDebugBonus.Controls.Add(Me.ckbDebugBonusExporterResultats)
        Me.pnlDebugBonus.Controls.Add(Me.lblDebugBonusTitre)
        Me.pnlDebugBonus.Location = New System.Drawing.Point(13, 140)
        Me.pnlDebugBonus.Name = "pnlDebugBonus"
        Me.pnlDebugBonus.Size = New System.Drawing.Size(278, 308)
        Me.pnlDebugBonus.TabIndex = 13
        Me.pnlDebugBonus.Visible = False
        '
        'tbDebugBonusNomFichierResultatsForceBrute
        '
        Me.tbDebugBonusNomFichierResultatsForceBrute.Location = New System.Drawing.Point(49, 232)
        Me.tbDebugBonusNomFichierResultatsForceBrute.Name = "tbDebugBonusNomFichierResultatsForceBrute"
        Me.tbDebugBonusNomFichierResultatsForceBrute.Size = New System.Drawing.Size(212, 20)
        Me.tbDebugBonusNomFichierResultatsForceBrute.TabIndex = 11
        Me.tbDebugBonusNomFichierResultatsForceBrute.Text = "resultatsDebugBonusForceBrute"
        '
        'lblDebugBonusNomFichierResultatsForceBrute
        '
        Me.lblDebugBonusNomFichierResultatsForceBrute.AutoSize = True
        Me.lblDebugBonusNomFichierResultatsForceBrute.ForeColor = System.Drawing.Color.DimGray
        Me.lblDebugBonusNomFichierResultatsForceBrute.Location = New System.Drawing.Point(46, 216)
        Me.lblDebugBonusNomFichierResultatsForceBrute.Name = "lblDebugBonusNomFichierResultatsForceBrute"
        Me.lblDebugBonusNomFichierResultatsForceBrute.Size = New System.Drawing.Size(215, 13)
        Me.lblDebugBonusNomFichierResultatsForceBrute.TabIndex = 10
        Me.lblDebugBonusNomFichierResultatsForceBrute.Text = "Nom du fichier pour les résultats de l'algo FB"
        '
        'tbDebugBonusNomFichierResultats
        '
        Me.tbDebugBonusNomFichierResultats.Location = New System.Drawing.Point(27, 91)
        Me.tbDebugBonusNomFichierResultats.Name = "tbDebugBonusNomFichierResultats"
        Me.tbDebugBonusNomFichierResultats.Size = New System.Drawing.Size(236, 20)
        Me.tbDebugBonusNomFichierResultats.TabIndex = 9
        Me.tbDebugBonusNomFichierResultats.Text = "resultatsDebugBonus"
        '
        'lblDebugBonusNomFichierResultats
        '
        Me.lblDebugBonusNomFichierResultats.AutoSize = True
        Me.lblDebugBonusNomFichierResultats.ForeColor = System.Drawing.Color.DimGray
        Me.lblDebugBonusNomFichierResultats.Location = New System.Drawing.Point(24, 75)
        Me.lblDebugBonusNomFichierResultats.Name = "lblDebugBonusNomFichierResultats"
        Me.lblDebugBonusNomFichierResultats.Size = New System.Drawing.Size(157, 13)
        Me.lblDebugBonusNomFichierResultats.TabIndex = 8
        Me.lblDebugBonusNomFichierResultats.Text = "Nom du fichier pour les résultats"
        '
        'tbDebugBonusForceBrutePas
        '
        Me.tbDebugBonusForceBrutePas.Location = New System.Drawing.Point(77, 193)
        Me.tbDebugBonusForceBrutePas.Name = "tbDebugBonusForceBrutePas"
        Me.tbDebugBonusForceBrutePas.Size = New System.Drawing.Size(56, 20)
        Me.tbDebugBonusForceBrutePas.TabIndex = 7
        Me.tbDebugBonusForceBrutePas.Text = "100"
        '
        'lblDebugBonusForceBrutePas
        '
        Me.lblDebugBonusForceBrutePas.AutoSize = True
        Me.lblDebugBonusForceBrutePas.ForeColor = System.Drawing.Color.DimGray
        Me.lblDebugBonusForceBrutePas.Location = New System.Drawing.Point(46, 196)
        Me.lblDebugBonusForceBrutePas.Name = "lblDebugBonusForceBrutePas"
        Me.lblDebugBonusForceBrutePas.Size = New System.Drawing.Size(25, 13)
        Me.lblDebugBonusForceBrutePas.TabIndex = 6
        Me.lblDebugBonusForceBrutePas.Text = "Pas"
        '
        'lblDebugBonusForceBrute
        '
        Me.lblDebugBonusForceBrute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDebugBonusForceBrute.ForeColor = System.Drawing.Color.DimGray
        Me.lblDebugBonusForceBrute.Location = New System.Drawing.Point(46, 137)
        Me.lblDebugBonusForceBrute.Name = "lblDebugBonusForceBrute"
        Me.lblDebugBonusForceBrute.Size = New System.Drawing.Size(229, 59)
        Me.lblDebugBonusForceBrute.TabIndex = 5
        Me.lblDebugBonusForceBrute.Text = "ATTENTION, cet algorithme peut prendre beaucoup de temps en fonction des paramètr" &
    "es choissis. (ex: 10 minutes pour un pas de 10 pour 50000 € de Bonus)"
        '
        'ckbDebugBonusForceBrute
        '
        Me.ckbDebugBonusForceBrute.AutoSize = True
        Me.ckbDebugBonusForceBrute.ForeColor = System.Drawing.Color.DimGray
        Me.ckbDebugBonusForceBrute.Location = New System.Drawing.Point(27, 120)
        Me.ckbDebugBonusForceBrute.Name = "ckbDebugBonusForceBrute"
        Me.ckbDebugBonusForceBrute.Size = New System.Drawing.Size(150, 17)
        Me.ckbDebugBonusForceBrute.TabIndex = 4
        Me.ckbDebugBonusForceBrute.Text = "Lancer algo ""Force Brute"""
        Me.ckbDebugBonusForceBrute.UseVisualStyleBackColor = True
        '
        'ckbDebugBonusExporterResultats
        '
        Me.ckbDebugBonusExporterResultats.AutoSize = True
        Me.ckbDebugBonusExporterResultats.ForeColor = System.Drawing.Color.DimGray
        Me.ckbDebugBonusExporterResultats.Location = New System.Drawing.Point(27, 49)
        Me.ckbDebugBonusExporterResultats.Name = "ckbDebugBonusExporterResultats"
        Me.ckbDebugBonusExporterResultats.Size = New System.Drawing.Size(195, 17)
        Me.ckbDebugBonusExporterResultats.TabIndex = 3
        Me.ckbDebugBonusExporterResultats.Text = "Exporter les résultats dans un fichier"
        Me.ckbDebugBonusExporterResultats.UseVisualStyleBackColor = True
        '
        'lblDebugBonusTitre
        '
        Me.lblDebugBonusTitre.AutoSize = True
        Me.lblDebugBonusTitre.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDebugBonusTitre.ForeColor = System.Drawing.Color.DimGray
        Me.lblDebugBonusTitre.Location = New System.Drawing.Point(12, 18)
        Me.lblDebugBonusTitre.Name = "lblDebugBonusTitre"
        Me.lblDebugBonusTitre.Size = New System.Drawing.Size(193, 13)
        Me.lblDebugBonusTitre.TabIndex = 2
        Me.lblDebugBonusTitre.Text = "Options de débogage du BONUS"
        '
        'ucCalcul
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlDebugBonus)
        Me.Controls.Add(Me.pbBandeauCalculs)
        Me.Controls.Add(Me.pbarTorveren)
        Me.Controls.Add(Me.pnlCalculBonus)
        Me.Controls.Add(Me.bLancerCalcul)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Name = "ucCalcul"
        Me.Size = New System.Drawing.Size(809, 563)
        Me.pnlCalculBonus.ResumeLayout(False)
        Me.pnlCalculBonus.PerformLayout()
        CType(Me.pb8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbBandeauCalculs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDebugBonus.ResumeLayout(False)
        Me.pnlDebugBonus.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents bLancerCalcul As System.Windows.Forms.Button
    Friend WithEvents pnlCalculBonus As System.Windows.Forms.Panel
    Friend WithEvents pb8 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl8 As System.Windows.Forms.Label
    Friend WithEvents pb2 As System.Windows.Forms.PictureBox
    Friend WithEvents pb6 As System.Windows.Forms.PictureBox
    Friend WithEvents pb3 As System.Windows.Forms.PictureBox
    Friend WithEvents pb4 As System.Windows.Forms.PictureBox
    Friend WithEvents pb7 As System.Windows.Forms.PictureBox
    Friend WithEvents pb5 As System.Windows.Forms.PictureBox
End Class
