<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcCarrieresReleves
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcCarrieresReleves))
        Me.pnlResultats = New System.Windows.Forms.Panel()
        Me.lblTotaux = New System.Windows.Forms.Label()
        Me.pnlImpressionSAM = New System.Windows.Forms.Panel()
        Me.lblImpressionSAM = New System.Windows.Forms.Label()
        Me.pnlImpressionNbAutresTrim = New System.Windows.Forms.Panel()
        Me.lblImpressionNbAutresTrim = New System.Windows.Forms.Label()
        Me.pnlImpressionNbTrim = New System.Windows.Forms.Panel()
        Me.lblImpressionNbTrim = New System.Windows.Forms.Label()
        Me.txtTotalAutresTrimestres = New System.Windows.Forms.TextBox()
        Me.tbSAM = New System.Windows.Forms.TextBox()
        Me.tbNbTrimestres = New System.Windows.Forms.TextBox()
        Me.lblAutresTrimestres = New System.Windows.Forms.Label()
        Me.lblSAM = New System.Windows.Forms.Label()
        Me.lblNbTrim = New System.Windows.Forms.Label()
        Me.DGTableau = New System.Windows.Forms.DataGridView()
        Me.CalculAuto = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Annee = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Salaire = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Devise = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SalaireReval = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TrimCotises = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TrimAssimiles = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TrimEquivalents = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TrimTotaux = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.StatutCadre = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PointsArrcoTA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PointsArrcoT2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PointsAgircTB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PointsAgircTC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TotalPointsArrco = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TotalPointsAgirc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlImpressionEnCours = New System.Windows.Forms.Panel()
        Me.lblImpressionEnCours = New System.Windows.Forms.Label()
        Me.lblExplicationTauxPlein = New System.Windows.Forms.Label()
        Me.lblTauxProjection = New System.Windows.Forms.Label()
        Me.tbTauxProjection = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.pnlTitre = New System.Windows.Forms.Panel()
        Me.btnImporterRIS = New System.Windows.Forms.Button()
        Me.btnImprimer = New System.Windows.Forms.Button()
        Me.lblTitre = New System.Windows.Forms.Label()
        Me.pnlResultats.SuspendLayout()
        Me.pnlImpressionSAM.SuspendLayout()
        Me.pnlImpressionNbAutresTrim.SuspendLayout()
        Me.pnlImpressionNbTrim.SuspendLayout()
        CType(Me.DGTableau, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlImpressionEnCours.SuspendLayout()
        Me.pnlTitre.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlResultats
        '
        Me.pnlResultats.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlResultats.BackColor = System.Drawing.Color.Transparent
        Me.pnlResultats.Controls.Add(Me.lblTotaux)
        Me.pnlResultats.Controls.Add(Me.pnlImpressionSAM)
        Me.pnlResultats.Controls.Add(Me.pnlImpressionNbAutresTrim)
        Me.pnlResultats.Controls.Add(Me.pnlImpressionNbTrim)
        Me.pnlResultats.Controls.Add(Me.txtTotalAutresTrimestres)
        Me.pnlResultats.Controls.Add(Me.tbSAM)
        Me.pnlResultats.Controls.Add(Me.tbNbTrimestres)
        Me.pnlResultats.Controls.Add(Me.lblAutresTrimestres)
        Me.pnlResultats.Controls.Add(Me.lblSAM)
        Me.pnlResultats.Controls.Add(Me.lblNbTrim)
        Me.pnlResultats.Location = New System.Drawing.Point(540, 518)
        Me.pnlResultats.Name = "pnlResultats"
        Me.pnlResultats.Size = New System.Drawing.Size(256, 106)
        Me.pnlResultats.TabIndex = 5
        '
        'lblTotaux
        '
        Me.lblTotaux.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotaux.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotaux.Location = New System.Drawing.Point(152, 6)
        Me.lblTotaux.Name = "lblTotaux"
        Me.lblTotaux.Size = New System.Drawing.Size(100, 15)
        Me.lblTotaux.TabIndex = 21
        Me.lblTotaux.Text = "Totaux"
        Me.lblTotaux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblTotaux.Visible = False
        '
        'pnlImpressionSAM
        '
        Me.pnlImpressionSAM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlImpressionSAM.Controls.Add(Me.lblImpressionSAM)
        Me.pnlImpressionSAM.Location = New System.Drawing.Point(152, 79)
        Me.pnlImpressionSAM.Name = "pnlImpressionSAM"
        Me.pnlImpressionSAM.Size = New System.Drawing.Size(100, 20)
        Me.pnlImpressionSAM.TabIndex = 20
        Me.pnlImpressionSAM.Visible = False
        '
        'lblImpressionSAM
        '
        Me.lblImpressionSAM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImpressionSAM.BackColor = System.Drawing.Color.White
        Me.lblImpressionSAM.Location = New System.Drawing.Point(1, 1)
        Me.lblImpressionSAM.Name = "lblImpressionSAM"
        Me.lblImpressionSAM.Size = New System.Drawing.Size(98, 18)
        Me.lblImpressionSAM.TabIndex = 18
        Me.lblImpressionSAM.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblImpressionSAM.Visible = False
        '
        'pnlImpressionNbAutresTrim
        '
        Me.pnlImpressionNbAutresTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlImpressionNbAutresTrim.Controls.Add(Me.lblImpressionNbAutresTrim)
        Me.pnlImpressionNbAutresTrim.Location = New System.Drawing.Point(152, 51)
        Me.pnlImpressionNbAutresTrim.Name = "pnlImpressionNbAutresTrim"
        Me.pnlImpressionNbAutresTrim.Size = New System.Drawing.Size(100, 20)
        Me.pnlImpressionNbAutresTrim.TabIndex = 19
        '
        'lblImpressionNbAutresTrim
        '
        Me.lblImpressionNbAutresTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImpressionNbAutresTrim.BackColor = System.Drawing.Color.White
        Me.lblImpressionNbAutresTrim.Location = New System.Drawing.Point(1, 1)
        Me.lblImpressionNbAutresTrim.Name = "lblImpressionNbAutresTrim"
        Me.lblImpressionNbAutresTrim.Size = New System.Drawing.Size(98, 18)
        Me.lblImpressionNbAutresTrim.TabIndex = 17
        Me.lblImpressionNbAutresTrim.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlImpressionNbTrim
        '
        Me.pnlImpressionNbTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlImpressionNbTrim.Controls.Add(Me.lblImpressionNbTrim)
        Me.pnlImpressionNbTrim.Location = New System.Drawing.Point(152, 23)
        Me.pnlImpressionNbTrim.Name = "pnlImpressionNbTrim"
        Me.pnlImpressionNbTrim.Size = New System.Drawing.Size(100, 20)
        Me.pnlImpressionNbTrim.TabIndex = 18
        '
        'lblImpressionNbTrim
        '
        Me.lblImpressionNbTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImpressionNbTrim.BackColor = System.Drawing.Color.White
        Me.lblImpressionNbTrim.Location = New System.Drawing.Point(1, 1)
        Me.lblImpressionNbTrim.Name = "lblImpressionNbTrim"
        Me.lblImpressionNbTrim.Size = New System.Drawing.Size(98, 18)
        Me.lblImpressionNbTrim.TabIndex = 16
        Me.lblImpressionNbTrim.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTotalAutresTrimestres
        '
        Me.txtTotalAutresTrimestres.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotalAutresTrimestres.Location = New System.Drawing.Point(152, 51)
        Me.txtTotalAutresTrimestres.Name = "txtTotalAutresTrimestres"
        Me.txtTotalAutresTrimestres.Size = New System.Drawing.Size(100, 20)
        Me.txtTotalAutresTrimestres.TabIndex = 14
        Me.txtTotalAutresTrimestres.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'tbSAM
        '
        Me.tbSAM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbSAM.Location = New System.Drawing.Point(152, 79)
        Me.tbSAM.Name = "tbSAM"
        Me.tbSAM.Size = New System.Drawing.Size(100, 20)
        Me.tbSAM.TabIndex = 12
        Me.tbSAM.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tbSAM.Visible = False
        '
        'tbNbTrimestres
        '
        Me.tbNbTrimestres.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbNbTrimestres.Location = New System.Drawing.Point(152, 23)
        Me.tbNbTrimestres.Name = "tbNbTrimestres"
        Me.tbNbTrimestres.Size = New System.Drawing.Size(100, 20)
        Me.tbNbTrimestres.TabIndex = 10
        Me.tbNbTrimestres.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblAutresTrimestres
        '
        Me.lblAutresTrimestres.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAutresTrimestres.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAutresTrimestres.Location = New System.Drawing.Point(5, 51)
        Me.lblAutresTrimestres.Name = "lblAutresTrimestres"
        Me.lblAutresTrimestres.Size = New System.Drawing.Size(130, 15)
        Me.lblAutresTrimestres.TabIndex = 13
        Me.lblAutresTrimestres.Text = "Total Autres Trim."
        Me.lblAutresTrimestres.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSAM
        '
        Me.lblSAM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSAM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSAM.Location = New System.Drawing.Point(5, 81)
        Me.lblSAM.Name = "lblSAM"
        Me.lblSAM.Size = New System.Drawing.Size(130, 15)
        Me.lblSAM.TabIndex = 11
        Me.lblSAM.Text = "SAM / RPM / RAMB"
        Me.lblSAM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSAM.Visible = False
        '
        'lblNbTrim
        '
        Me.lblNbTrim.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNbTrim.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNbTrim.Location = New System.Drawing.Point(5, 25)
        Me.lblNbTrim.Name = "lblNbTrim"
        Me.lblNbTrim.Size = New System.Drawing.Size(130, 15)
        Me.lblNbTrim.TabIndex = 9
        Me.lblNbTrim.Text = "Nombre de trimestres"
        Me.lblNbTrim.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DGTableau
        '
        Me.DGTableau.AllowUserToAddRows = False
        Me.DGTableau.AllowUserToDeleteRows = False
        Me.DGTableau.AllowUserToResizeRows = False
        Me.DGTableau.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGTableau.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGTableau.CausesValidation = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Quicksand Bold", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.Silver
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGTableau.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGTableau.ColumnHeadersHeight = 54
        Me.DGTableau.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGTableau.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CalculAuto, Me.Annee, Me.Salaire, Me.Devise, Me.SalaireReval, Me.TrimCotises, Me.TrimAssimiles, Me.TrimEquivalents, Me.TrimTotaux, Me.StatutCadre, Me.PointsArrcoTA, Me.PointsArrcoT2, Me.PointsAgircTB, Me.PointsAgircTC, Me.TotalPointsArrco, Me.TotalPointsAgirc})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGTableau.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGTableau.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGTableau.Location = New System.Drawing.Point(0, 47)
        Me.DGTableau.MultiSelect = False
        Me.DGTableau.Name = "DGTableau"
        Me.DGTableau.RowHeadersVisible = False
        Me.DGTableau.RowTemplate.Height = 20
        Me.DGTableau.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DGTableau.Size = New System.Drawing.Size(812, 474)
        Me.DGTableau.TabIndex = 7
        '
        'CalculAuto
        '
        Me.CalculAuto.FillWeight = 6.0!
        Me.CalculAuto.HeaderText = "Calcul points"
        Me.CalculAuto.Name = "CalculAuto"
        Me.CalculAuto.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'Annee
        '
        Me.Annee.FillWeight = 7.0!
        Me.Annee.HeaderText = "Année"
        Me.Annee.Name = "Annee"
        Me.Annee.ReadOnly = True
        Me.Annee.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Annee.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Salaire
        '
        Me.Salaire.FillWeight = 11.0!
        Me.Salaire.HeaderText = "Revenu Annuel"
        Me.Salaire.Name = "Salaire"
        Me.Salaire.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Salaire.ToolTipText = "Essai d'aide"
        '
        'Devise
        '
        Me.Devise.FillWeight = 5.0!
        Me.Devise.HeaderText = "F/€"
        Me.Devise.Name = "Devise"
        Me.Devise.ReadOnly = True
        '
        'SalaireReval
        '
        Me.SalaireReval.FillWeight = 11.0!
        Me.SalaireReval.HeaderText = "Revenu Revalorisé"
        Me.SalaireReval.Name = "SalaireReval"
        Me.SalaireReval.ReadOnly = True
        Me.SalaireReval.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TrimCotises
        '
        Me.TrimCotises.FillWeight = 6.0!
        Me.TrimCotises.HeaderText = "Trim. cot."
        Me.TrimCotises.Name = "TrimCotises"
        Me.TrimCotises.ReadOnly = True
        Me.TrimCotises.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TrimCotises.HeaderCell.Style.Font = New System.Drawing.Font("Quicksand Bold", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'TrimAssimiles
        '
        Me.TrimAssimiles.FillWeight = 6.0!
        Me.TrimAssimiles.HeaderText = "Trim. Ass."
        Me.TrimAssimiles.Name = "TrimAssimiles"
        Me.TrimAssimiles.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TrimAssimiles.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TrimAssimiles.HeaderCell.Style.Font = New System.Drawing.Font("Quicksand Bold", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'TrimEquivalents
        '
        Me.TrimEquivalents.FillWeight = 6.0!
        Me.TrimEquivalents.HeaderText = "Autres Trim. "
        Me.TrimEquivalents.Name = "TrimEquivalents"
        Me.TrimEquivalents.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TrimEquivalents.HeaderCell.Style.Font = New System.Drawing.Font("Quicksand Bold", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'TrimTotaux
        '
        Me.TrimTotaux.FillWeight = 6.0!
        Me.TrimTotaux.HeaderText = "Trim. Totaux"
        Me.TrimTotaux.Name = "TrimTotaux"
        Me.TrimTotaux.ReadOnly = True
        Me.TrimTotaux.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TrimTotaux.HeaderCell.Style.Font = New System.Drawing.Font("Quicksand Bold", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'StatutCadre
        '
        Me.StatutCadre.FillWeight = 8.0!
        Me.StatutCadre.HeaderText = "Statut cadre"
        Me.StatutCadre.Name = "StatutCadre"
        '
        'PointsArrcoTA
        '
        Me.PointsArrcoTA.FillWeight = 8.0!
        Me.PointsArrcoTA.HeaderText = "Points Arrco T1/TA"
        Me.PointsArrcoTA.Name = "PointsArrcoTA"
        Me.PointsArrcoTA.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PointsArrcoT2
        '
        Me.PointsArrcoT2.FillWeight = 8.0!
        Me.PointsArrcoT2.HeaderText = "Points Arrco T2"
        Me.PointsArrcoT2.Name = "PointsArrcoT2"
        Me.PointsArrcoT2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PointsAgircTB
        '
        Me.PointsAgircTB.FillWeight = 8.0!
        Me.PointsAgircTB.HeaderText = "Points Agirc TB"
        Me.PointsAgircTB.Name = "PointsAgircTB"
        Me.PointsAgircTB.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PointsAgircTC
        '
        Me.PointsAgircTC.FillWeight = 8.0!
        Me.PointsAgircTC.HeaderText = "Points Agirc TC"
        Me.PointsAgircTC.Name = "PointsAgircTC"
        Me.PointsAgircTC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TotalPointsArrco
        '
        Me.TotalPointsArrco.FillWeight = 8.0!
        Me.TotalPointsArrco.HeaderText = "Total Points Arrco"
        Me.TotalPointsArrco.Name = "TotalPointsArrco"
        Me.TotalPointsArrco.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'TotalPointsAgirc
        '
        Me.TotalPointsAgirc.FillWeight = 8.0!
        Me.TotalPointsAgirc.HeaderText = "Total Points Agirc"
        Me.TotalPointsAgirc.Name = "TotalPointsAgirc"
        Me.TotalPointsAgirc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'pnlImpressionEnCours
        '
        Me.pnlImpressionEnCours.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pnlImpressionEnCours.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(186, Byte), Integer))
        Me.pnlImpressionEnCours.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlImpressionEnCours.Controls.Add(Me.lblImpressionEnCours)
        Me.pnlImpressionEnCours.Font = New System.Drawing.Font("Tahoma", 14.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlImpressionEnCours.Location = New System.Drawing.Point(135, 260)
        Me.pnlImpressionEnCours.Name = "pnlImpressionEnCours"
        Me.pnlImpressionEnCours.Size = New System.Drawing.Size(560, 70)
        Me.pnlImpressionEnCours.TabIndex = 8
        Me.pnlImpressionEnCours.Visible = False
        '
        'lblImpressionEnCours
        '
        Me.lblImpressionEnCours.Font = New System.Drawing.Font("Tahoma", 14.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImpressionEnCours.Location = New System.Drawing.Point(0, 0)
        Me.lblImpressionEnCours.Name = "lblImpressionEnCours"
        Me.lblImpressionEnCours.Size = New System.Drawing.Size(560, 70)
        Me.lblImpressionEnCours.TabIndex = 0
        Me.lblImpressionEnCours.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblImpressionEnCours.Visible = False
        '
        'lblExplicationTauxPlein
        '
        Me.lblExplicationTauxPlein.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblExplicationTauxPlein.Location = New System.Drawing.Point(4, 544)
        Me.lblExplicationTauxPlein.Name = "lblExplicationTauxPlein"
        Me.lblExplicationTauxPlein.Size = New System.Drawing.Size(396, 58)
        Me.lblExplicationTauxPlein.TabIndex = 10
        Me.lblExplicationTauxPlein.Text = resources.GetString("lblExplicationTauxPlein.Text")
        '
        'lblTauxProjection
        '
        Me.lblTauxProjection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTauxProjection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTauxProjection.Location = New System.Drawing.Point(4, 604)
        Me.lblTauxProjection.Name = "lblTauxProjection"
        Me.lblTauxProjection.Size = New System.Drawing.Size(291, 15)
        Me.lblTauxProjection.TabIndex = 12
        Me.lblTauxProjection.Text = "Taux de projection pour les revenus futurs (en %)"
        Me.lblTauxProjection.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbTauxProjection
        '
        Me.tbTauxProjection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tbTauxProjection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbTauxProjection.Location = New System.Drawing.Point(301, 601)
        Me.tbTauxProjection.MaxLength = 3
        Me.tbTauxProjection.Name = "tbTauxProjection"
        Me.tbTauxProjection.Size = New System.Drawing.Size(38, 20)
        Me.tbTauxProjection.TabIndex = 28
        Me.tbTauxProjection.Text = "0"
        Me.tbTauxProjection.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Fichiers Pdf|*.pdf"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog2"
        '
        'pnlTitre
        '
        Me.pnlTitre.BackColor = System.Drawing.Color.Transparent
        Me.pnlTitre.BackgroundImage = My.Resources.Resources.bt_fondBouton3D
        Me.pnlTitre.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlTitre.Controls.Add(Me.btnImporterRIS)
        Me.pnlTitre.Controls.Add(Me.btnImprimer)
        Me.pnlTitre.Controls.Add(Me.lblTitre)
        Me.pnlTitre.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTitre.ForeColor = System.Drawing.Color.White
        Me.pnlTitre.Location = New System.Drawing.Point(0, 0)
        Me.pnlTitre.Name = "pnlTitre"
        Me.pnlTitre.Size = New System.Drawing.Size(812, 27)
        Me.pnlTitre.TabIndex = 6
        '
        'btnImporterRIS
        '
        Me.btnImporterRIS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImporterRIS.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnImporterRIS.BackColor = System.Drawing.Color.Transparent
        Me.btnImporterRIS.BackgroundImage = My.Resources.Resources.Importer_un_RIS
        Me.btnImporterRIS.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnImporterRIS.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnImporterRIS.Font = New System.Drawing.Font("Quicksand Bold", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImporterRIS.ForeColor = System.Drawing.Color.Black
        Me.btnImporterRIS.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImporterRIS.Location = New System.Drawing.Point(661, 1)
        Me.btnImporterRIS.Name = "btnImporterRIS"
        Me.btnImporterRIS.Size = New System.Drawing.Size(120, 25)
        Me.btnImporterRIS.TabIndex = 10
        Me.btnImporterRIS.UseVisualStyleBackColor = False
        '
        'btnImprimer
        '
        Me.btnImprimer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImprimer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnImprimer.Image = My.Resources.Resources.bouton_imprimer_vert
        Me.btnImprimer.Location = New System.Drawing.Point(787, 1)
        Me.btnImprimer.Name = "btnImprimer"
        Me.btnImprimer.Size = New System.Drawing.Size(24, 25)
        Me.btnImprimer.TabIndex = 9
        Me.btnImprimer.UseVisualStyleBackColor = True
        '
        'lblTitre
        '
        Me.lblTitre.AutoSize = True
        Me.lblTitre.BackColor = System.Drawing.Color.Transparent
        Me.lblTitre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.lblTitre.Location = New System.Drawing.Point(0, 0)
        Me.lblTitre.Name = "lblTitre"
        Me.lblTitre.Size = New System.Drawing.Size(39, 13)
        Me.lblTitre.TabIndex = 7
        Me.lblTitre.Text = "Label2"
        Me.lblTitre.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UcCarrieresReleves
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.CausesValidation = False
        Me.Controls.Add(Me.lblTauxProjection)
        Me.Controls.Add(Me.tbTauxProjection)
        Me.Controls.Add(Me.lblExplicationTauxPlein)
        Me.Controls.Add(Me.pnlImpressionEnCours)
        Me.Controls.Add(Me.DGTableau)
        Me.Controls.Add(Me.pnlTitre)
        Me.Controls.Add(Me.pnlResultats)
        Me.DoubleBuffered = True
        Me.Name = "UcCarrieresReleves"
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 20, 0)
        Me.Size = New System.Drawing.Size(832, 624)
        Me.pnlResultats.ResumeLayout(False)
        Me.pnlResultats.PerformLayout()
        Me.pnlImpressionSAM.ResumeLayout(False)
        Me.pnlImpressionNbAutresTrim.ResumeLayout(False)
        Me.pnlImpressionNbTrim.ResumeLayout(False)
        CType(Me.DGTableau, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlImpressionEnCours.ResumeLayout(False)
        Me.pnlTitre.ResumeLayout(False)
        Me.pnlTitre.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlResultats As System.Windows.Forms.Panel
    Friend WithEvents tbSAM As System.Windows.Forms.TextBox
    Friend WithEvents lblSAM As System.Windows.Forms.Label
    Friend WithEvents tbNbTrimestres As System.Windows.Forms.TextBox
    Friend WithEvents lblNbTrim As System.Windows.Forms.Label
    Friend WithEvents txtTotalAutresTrimestres As System.Windows.Forms.TextBox
    Friend WithEvents lblAutresTrimestres As System.Windows.Forms.Label
    Friend WithEvents pnlTitre As System.Windows.Forms.Panel
    Friend WithEvents lblTitre As System.Windows.Forms.Label
    Friend WithEvents DGTableau As System.Windows.Forms.DataGridView
    Friend WithEvents btnImprimer As System.Windows.Forms.Button
    Friend WithEvents pnlImpressionEnCours As System.Windows.Forms.Panel
    Friend WithEvents lblImpressionEnCours As System.Windows.Forms.Label
    Friend WithEvents pnlImpressionNbTrim As System.Windows.Forms.Panel
    Friend WithEvents pnlImpressionSAM As System.Windows.Forms.Panel
    Friend WithEvents pnlImpressionNbAutresTrim As System.Windows.Forms.Panel
    Friend WithEvents lblImpressionNbTrim As System.Windows.Forms.Label
    Friend WithEvents lblImpressionSAM As System.Windows.Forms.Label
    Friend WithEvents lblImpressionNbAutresTrim As System.Windows.Forms.Label
    Friend WithEvents lblTotaux As System.Windows.Forms.Label
    Friend WithEvents lblExplicationTauxPlein As System.Windows.Forms.Label
    Friend WithEvents lblTauxProjection As System.Windows.Forms.Label
    Friend WithEvents tbTauxProjection As System.Windows.Forms.TextBox
    Friend WithEvents CalculAuto As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Annee As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Salaire As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Devise As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SalaireReval As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TrimCotises As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TrimAssimiles As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TrimEquivalents As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TrimTotaux As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents StatutCadre As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents PointsArrcoTA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PointsArrcoT2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PointsAgircTB As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PointsAgircTC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TotalPointsArrco As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TotalPointsAgirc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnImporterRIS As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog

End Class
