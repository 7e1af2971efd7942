<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCarrieresPeriodesElement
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
		Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCarrieresPeriodesElement))
		Me.pnlCadre = New System.Windows.Forms.Panel()
		Me.pnlElement = New System.Windows.Forms.Panel()
		Me.pbAideOption3 = New System.Windows.Forms.PictureBox()
		Me.pbAideOption2 = New System.Windows.Forms.PictureBox()
		Me.pbAideOption1 = New System.Windows.Forms.PictureBox()
		Me.pbAideRevenus = New System.Windows.Forms.PictureBox()
		Me.pbAideTotaux = New System.Windows.Forms.PictureBox()
		Me.pbAideEquivalents = New System.Windows.Forms.PictureBox()
		Me.pbAideAssimiles = New System.Windows.Forms.PictureBox()
		Me.pbAideCotises = New System.Windows.Forms.PictureBox()
		Me.txtTrimCotises = New System.Windows.Forms.TextBox()
		Me.lblTrimCotises = New System.Windows.Forms.Label()
		Me.txtTrimAssimilés = New System.Windows.Forms.TextBox()
		Me.lblTrimAssimilés = New System.Windows.Forms.Label()
		Me.txtTrimEquivalents = New System.Windows.Forms.TextBox()
		Me.lblTrimEquivalents = New System.Windows.Forms.Label()
		Me.tbRevenus = New System.Windows.Forms.MaskedTextBox()
		Me.pnlOption3 = New System.Windows.Forms.Panel()
		Me.mtbOption3 = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit()
		Me.tbOption3 = New System.Windows.Forms.TextBox()
		Me.chkOption3 = New System.Windows.Forms.CheckBox()
		Me.pnlOption2 = New System.Windows.Forms.Panel()
		Me.mtbOption2 = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit()
		Me.tbOption2 = New System.Windows.Forms.TextBox()
		Me.chkOption2 = New System.Windows.Forms.CheckBox()
		Me.pnlOption1 = New System.Windows.Forms.Panel()
		Me.mtbOption1 = New Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit()
		Me.tbOption1 = New System.Windows.Forms.TextBox()
		Me.chkOption1 = New System.Windows.Forms.CheckBox()
		Me.lblEuros = New System.Windows.Forms.Label()
		Me.imgSupprimer = New System.Windows.Forms.PictureBox()
		Me.lblOption3 = New System.Windows.Forms.Label()
		Me.lblOption2 = New System.Windows.Forms.Label()
		Me.lblOption1 = New System.Windows.Forms.Label()
		Me.lblRevenusAnnuels = New System.Windows.Forms.Label()
		Me.tbTrimestres = New System.Windows.Forms.TextBox()
		Me.lblNbTrimestres = New System.Windows.Forms.Label()
		Me.tbDate2 = New System.Windows.Forms.MaskedTextBox()
		Me.lblPeriode2 = New System.Windows.Forms.Label()
		Me.tbDate1 = New System.Windows.Forms.MaskedTextBox()
		Me.lblPeriode1 = New System.Windows.Forms.Label()
		Me.pnlCadre.SuspendLayout()
		Me.pnlElement.SuspendLayout()
		CType(Me.pbAideOption3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideOption2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideOption1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideRevenus, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideTotaux, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideEquivalents, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideAssimiles, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pbAideCotises, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlOption3.SuspendLayout()
		Me.pnlOption2.SuspendLayout()
		Me.pnlOption1.SuspendLayout()
		CType(Me.imgSupprimer, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'pnlCadre
		'
		Me.pnlCadre.Controls.Add(Me.pnlElement)
		Me.pnlCadre.Location = New System.Drawing.Point(9, 7)
		Me.pnlCadre.Name = "pnlCadre"
		Me.pnlCadre.Size = New System.Drawing.Size(322, 267)
		Me.pnlCadre.TabIndex = 0
		'
		'pnlElement
		'
		Me.pnlElement.BackColor = System.Drawing.Color.White
		Me.pnlElement.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlElement.Controls.Add(Me.pbAideOption3)
		Me.pnlElement.Controls.Add(Me.pbAideOption2)
		Me.pnlElement.Controls.Add(Me.pbAideOption1)
		Me.pnlElement.Controls.Add(Me.pbAideRevenus)
		Me.pnlElement.Controls.Add(Me.pbAideTotaux)
		Me.pnlElement.Controls.Add(Me.pbAideEquivalents)
		Me.pnlElement.Controls.Add(Me.pbAideAssimiles)
		Me.pnlElement.Controls.Add(Me.pbAideCotises)
		Me.pnlElement.Controls.Add(Me.txtTrimCotises)
		Me.pnlElement.Controls.Add(Me.lblTrimCotises)
		Me.pnlElement.Controls.Add(Me.txtTrimAssimilés)
		Me.pnlElement.Controls.Add(Me.lblTrimAssimilés)
		Me.pnlElement.Controls.Add(Me.txtTrimEquivalents)
		Me.pnlElement.Controls.Add(Me.lblTrimEquivalents)
		Me.pnlElement.Controls.Add(Me.tbRevenus)
		Me.pnlElement.Controls.Add(Me.pnlOption3)
		Me.pnlElement.Controls.Add(Me.pnlOption2)
		Me.pnlElement.Controls.Add(Me.pnlOption1)
		Me.pnlElement.Controls.Add(Me.lblEuros)
		Me.pnlElement.Controls.Add(Me.imgSupprimer)
		Me.pnlElement.Controls.Add(Me.lblOption3)
		Me.pnlElement.Controls.Add(Me.lblOption2)
		Me.pnlElement.Controls.Add(Me.lblOption1)
		Me.pnlElement.Controls.Add(Me.lblRevenusAnnuels)
		Me.pnlElement.Controls.Add(Me.tbTrimestres)
		Me.pnlElement.Controls.Add(Me.lblNbTrimestres)
		Me.pnlElement.Controls.Add(Me.tbDate2)
		Me.pnlElement.Controls.Add(Me.lblPeriode2)
		Me.pnlElement.Controls.Add(Me.tbDate1)
		Me.pnlElement.Controls.Add(Me.lblPeriode1)
		Me.pnlElement.ForeColor = System.Drawing.Color.Black
		Me.pnlElement.Location = New System.Drawing.Point(1, 1)
		Me.pnlElement.Name = "pnlElement"
		Me.pnlElement.Size = New System.Drawing.Size(320, 265)
		Me.pnlElement.TabIndex = 20
		'
		'pbAideOption3
		'
		Me.pbAideOption3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideOption3.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideOption3.Image = My.Resources.Resources.picto_question
		Me.pbAideOption3.Location = New System.Drawing.Point(280, 224)
		Me.pbAideOption3.Name = "pbAideOption3"
		Me.pbAideOption3.Size = New System.Drawing.Size(20, 20)
		Me.pbAideOption3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideOption3.TabIndex = 51
		Me.pbAideOption3.TabStop = False
		Me.pbAideOption3.Visible = False
		'
		'pbAideOption2
		'
		Me.pbAideOption2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideOption2.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideOption2.Image = My.Resources.Resources.picto_question
		Me.pbAideOption2.Location = New System.Drawing.Point(280, 197)
		Me.pbAideOption2.Name = "pbAideOption2"
		Me.pbAideOption2.Size = New System.Drawing.Size(20, 20)
		Me.pbAideOption2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideOption2.TabIndex = 50
		Me.pbAideOption2.TabStop = False
		Me.pbAideOption2.Visible = False
		'
		'pbAideOption1
		'
		Me.pbAideOption1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideOption1.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideOption1.Image = My.Resources.Resources.picto_question
		Me.pbAideOption1.Location = New System.Drawing.Point(280, 172)
		Me.pbAideOption1.Name = "pbAideOption1"
		Me.pbAideOption1.Size = New System.Drawing.Size(20, 20)
		Me.pbAideOption1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideOption1.TabIndex = 49
		Me.pbAideOption1.TabStop = False
		Me.pbAideOption1.Visible = False
		'
		'pbAideRevenus
		'
		Me.pbAideRevenus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideRevenus.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideRevenus.Image = My.Resources.Resources.picto_question
		Me.pbAideRevenus.Location = New System.Drawing.Point(280, 147)
		Me.pbAideRevenus.Name = "pbAideRevenus"
		Me.pbAideRevenus.Size = New System.Drawing.Size(20, 20)
		Me.pbAideRevenus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideRevenus.TabIndex = 48
		Me.pbAideRevenus.TabStop = False
		Me.pbAideRevenus.Visible = False
		'
		'pbAideTotaux
		'
		Me.pbAideTotaux.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideTotaux.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideTotaux.Image = My.Resources.Resources.picto_question
		Me.pbAideTotaux.Location = New System.Drawing.Point(280, 121)
		Me.pbAideTotaux.Name = "pbAideTotaux"
		Me.pbAideTotaux.Size = New System.Drawing.Size(20, 20)
		Me.pbAideTotaux.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideTotaux.TabIndex = 47
		Me.pbAideTotaux.TabStop = False
		Me.pbAideTotaux.Visible = False
		'
		'pbAideEquivalents
		'
		Me.pbAideEquivalents.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideEquivalents.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideEquivalents.Image = My.Resources.Resources.picto_question
		Me.pbAideEquivalents.Location = New System.Drawing.Point(280, 95)
		Me.pbAideEquivalents.Name = "pbAideEquivalents"
		Me.pbAideEquivalents.Size = New System.Drawing.Size(20, 20)
		Me.pbAideEquivalents.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideEquivalents.TabIndex = 46
		Me.pbAideEquivalents.TabStop = False
		Me.pbAideEquivalents.Visible = False
		'
		'pbAideAssimiles
		'
		Me.pbAideAssimiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideAssimiles.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideAssimiles.Image = My.Resources.Resources.picto_question
		Me.pbAideAssimiles.Location = New System.Drawing.Point(280, 69)
		Me.pbAideAssimiles.Name = "pbAideAssimiles"
		Me.pbAideAssimiles.Size = New System.Drawing.Size(20, 20)
		Me.pbAideAssimiles.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideAssimiles.TabIndex = 45
		Me.pbAideAssimiles.TabStop = False
		Me.pbAideAssimiles.Visible = False
		'
		'pbAideCotises
		'
		Me.pbAideCotises.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
		Me.pbAideCotises.Cursor = System.Windows.Forms.Cursors.Hand
		Me.pbAideCotises.Image = My.Resources.Resources.picto_question
		Me.pbAideCotises.Location = New System.Drawing.Point(280, 43)
		Me.pbAideCotises.Name = "pbAideCotises"
		Me.pbAideCotises.Size = New System.Drawing.Size(20, 20)
		Me.pbAideCotises.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.pbAideCotises.TabIndex = 44
		Me.pbAideCotises.TabStop = False
		Me.pbAideCotises.Visible = False
		'
		'txtTrimCotises
		'
		Me.txtTrimCotises.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtTrimCotises.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.txtTrimCotises.Location = New System.Drawing.Point(157, 43)
		Me.txtTrimCotises.Name = "txtTrimCotises"
		Me.txtTrimCotises.Size = New System.Drawing.Size(112, 20)
		Me.txtTrimCotises.TabIndex = 5
		Me.txtTrimCotises.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'lblTrimCotises
		'
		Me.lblTrimCotises.AutoSize = True
		Me.lblTrimCotises.BackColor = System.Drawing.Color.Transparent
		Me.lblTrimCotises.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblTrimCotises.Location = New System.Drawing.Point(35, 46)
		Me.lblTrimCotises.Name = "lblTrimCotises"
		Me.lblTrimCotises.Size = New System.Drawing.Size(91, 13)
		Me.lblTrimCotises.TabIndex = 42
		Me.lblTrimCotises.Text = "Trimestres cotisés"
		'
		'txtTrimAssimilés
		'
		Me.txtTrimAssimilés.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtTrimAssimilés.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.txtTrimAssimilés.Location = New System.Drawing.Point(157, 69)
		Me.txtTrimAssimilés.Name = "txtTrimAssimilés"
		Me.txtTrimAssimilés.Size = New System.Drawing.Size(112, 20)
		Me.txtTrimAssimilés.TabIndex = 6
		Me.txtTrimAssimilés.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'lblTrimAssimilés
		'
		Me.lblTrimAssimilés.AutoSize = True
		Me.lblTrimAssimilés.BackColor = System.Drawing.Color.Transparent
		Me.lblTrimAssimilés.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblTrimAssimilés.Location = New System.Drawing.Point(35, 72)
		Me.lblTrimAssimilés.Name = "lblTrimAssimilés"
		Me.lblTrimAssimilés.Size = New System.Drawing.Size(99, 13)
		Me.lblTrimAssimilés.TabIndex = 40
		Me.lblTrimAssimilés.Text = "Trimestres assimilés"
		'
		'txtTrimEquivalents
		'
		Me.txtTrimEquivalents.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtTrimEquivalents.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.txtTrimEquivalents.Location = New System.Drawing.Point(157, 95)
		Me.txtTrimEquivalents.Name = "txtTrimEquivalents"
		Me.txtTrimEquivalents.Size = New System.Drawing.Size(112, 20)
		Me.txtTrimEquivalents.TabIndex = 7
		Me.txtTrimEquivalents.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'lblTrimEquivalents
		'
		Me.lblTrimEquivalents.AutoSize = True
		Me.lblTrimEquivalents.BackColor = System.Drawing.Color.Transparent
		Me.lblTrimEquivalents.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblTrimEquivalents.Location = New System.Drawing.Point(35, 98)
		Me.lblTrimEquivalents.Name = "lblTrimEquivalents"
		Me.lblTrimEquivalents.Size = New System.Drawing.Size(112, 13)
		Me.lblTrimEquivalents.TabIndex = 38
		Me.lblTrimEquivalents.Text = "Trimestres équivalents"
		'
		'tbRevenus
		'
		Me.tbRevenus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbRevenus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.tbRevenus.Location = New System.Drawing.Point(157, 147)
		Me.tbRevenus.Name = "tbRevenus"
		Me.tbRevenus.Size = New System.Drawing.Size(112, 20)
		Me.tbRevenus.TabIndex = 8
		Me.tbRevenus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'pnlOption3
		'
		Me.pnlOption3.Controls.Add(Me.mtbOption3)
		Me.pnlOption3.Controls.Add(Me.tbOption3)
		Me.pnlOption3.Controls.Add(Me.chkOption3)
		Me.pnlOption3.Location = New System.Drawing.Point(156, 223)
		Me.pnlOption3.Name = "pnlOption3"
		Me.pnlOption3.Size = New System.Drawing.Size(114, 21)
		Me.pnlOption3.TabIndex = 37
		'
		'mtbOption3
		'
		Me.mtbOption3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
		Appearance1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.mtbOption3.Appearance = Appearance1
		Me.mtbOption3.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
		Me.mtbOption3.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.TimeSpan
		Me.mtbOption3.Location = New System.Drawing.Point(1, 0)
		Me.mtbOption3.Name = "mtbOption3"
		Me.mtbOption3.Size = New System.Drawing.Size(112, 20)
		Me.mtbOption3.TabIndex = 11
		Me.mtbOption3.Text = "//"
		'
		'tbOption3
		'
		Me.tbOption3.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.tbOption3.Location = New System.Drawing.Point(1, 0)
		Me.tbOption3.Name = "tbOption3"
		Me.tbOption3.Size = New System.Drawing.Size(112, 13)
		Me.tbOption3.TabIndex = 2
		Me.tbOption3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'chkOption3
		'
		Me.chkOption3.AutoSize = True
		Me.chkOption3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.chkOption3.Location = New System.Drawing.Point(1, 0)
		Me.chkOption3.Name = "chkOption3"
		Me.chkOption3.Size = New System.Drawing.Size(15, 14)
		Me.chkOption3.TabIndex = 21
		Me.chkOption3.UseVisualStyleBackColor = True
		'
		'pnlOption2
		'
		Me.pnlOption2.Controls.Add(Me.mtbOption2)
		Me.pnlOption2.Controls.Add(Me.tbOption2)
		Me.pnlOption2.Controls.Add(Me.chkOption2)
		Me.pnlOption2.Location = New System.Drawing.Point(156, 197)
		Me.pnlOption2.Name = "pnlOption2"
		Me.pnlOption2.Size = New System.Drawing.Size(114, 21)
		Me.pnlOption2.TabIndex = 36
		'
		'mtbOption2
		'
		Me.mtbOption2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
		Appearance2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.mtbOption2.Appearance = Appearance2
		Me.mtbOption2.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
		Me.mtbOption2.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.TimeSpan
		Me.mtbOption2.Location = New System.Drawing.Point(1, 0)
		Me.mtbOption2.Name = "mtbOption2"
		Me.mtbOption2.Size = New System.Drawing.Size(112, 20)
		Me.mtbOption2.TabIndex = 10
		Me.mtbOption2.Text = "//"
		'
		'tbOption2
		'
		Me.tbOption2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbOption2.Location = New System.Drawing.Point(1, 0)
		Me.tbOption2.Name = "tbOption2"
		Me.tbOption2.Size = New System.Drawing.Size(112, 20)
		Me.tbOption2.TabIndex = 17
		Me.tbOption2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'chkOption2
		'
		Me.chkOption2.AutoSize = True
		Me.chkOption2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.chkOption2.Location = New System.Drawing.Point(1, 0)
		Me.chkOption2.Name = "chkOption2"
		Me.chkOption2.Size = New System.Drawing.Size(15, 14)
		Me.chkOption2.TabIndex = 16
		Me.chkOption2.UseVisualStyleBackColor = True
		'
		'pnlOption1
		'
		Me.pnlOption1.Controls.Add(Me.mtbOption1)
		Me.pnlOption1.Controls.Add(Me.tbOption1)
		Me.pnlOption1.Controls.Add(Me.chkOption1)
		Me.pnlOption1.Location = New System.Drawing.Point(156, 172)
		Me.pnlOption1.Margin = New System.Windows.Forms.Padding(0)
		Me.pnlOption1.Name = "pnlOption1"
		Me.pnlOption1.Size = New System.Drawing.Size(114, 21)
		Me.pnlOption1.TabIndex = 35
		'
		'mtbOption1
		'
		Me.mtbOption1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
		Appearance4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.mtbOption1.Appearance = Appearance4
		Me.mtbOption1.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
		Me.mtbOption1.EditAs = Infragistics.Win.UltraWinMaskedEdit.EditAsType.TimeSpan
		Me.mtbOption1.Location = New System.Drawing.Point(1, 0)
		Me.mtbOption1.Name = "mtbOption1"
		Me.mtbOption1.Size = New System.Drawing.Size(112, 20)
		Me.mtbOption1.TabIndex = 9
		Me.mtbOption1.Text = "//"
		'
		'tbOption1
		'
		Me.tbOption1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbOption1.Location = New System.Drawing.Point(1, 0)
		Me.tbOption1.Name = "tbOption1"
		Me.tbOption1.Size = New System.Drawing.Size(112, 20)
		Me.tbOption1.TabIndex = 12
		Me.tbOption1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'chkOption1
		'
		Me.chkOption1.AutoSize = True
		Me.chkOption1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.chkOption1.Location = New System.Drawing.Point(1, 0)
		Me.chkOption1.Name = "chkOption1"
		Me.chkOption1.Size = New System.Drawing.Size(15, 14)
		Me.chkOption1.TabIndex = 13
		Me.chkOption1.UseVisualStyleBackColor = True
		'
		'lblEuros
		'
		Me.lblEuros.AutoSize = True
		Me.lblEuros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblEuros.Location = New System.Drawing.Point(271, 151)
		Me.lblEuros.Name = "lblEuros"
		Me.lblEuros.Size = New System.Drawing.Size(13, 13)
		Me.lblEuros.TabIndex = 9
		Me.lblEuros.Text = "€"
		'
		'imgSupprimer
		'
		Me.imgSupprimer.Cursor = System.Windows.Forms.Cursors.Hand
		Me.imgSupprimer.Image = CType(resources.GetObject("imgSupprimer.Image"),System.Drawing.Image)
		Me.imgSupprimer.InitialImage = CType(resources.GetObject("imgSupprimer.InitialImage"),System.Drawing.Image)
		Me.imgSupprimer.Location = New System.Drawing.Point(302, 3)
		Me.imgSupprimer.MaximumSize = New System.Drawing.Size(15, 15)
		Me.imgSupprimer.MinimumSize = New System.Drawing.Size(15, 15)
		Me.imgSupprimer.Name = "imgSupprimer"
		Me.imgSupprimer.Size = New System.Drawing.Size(15, 15)
		Me.imgSupprimer.TabIndex = 33
		Me.imgSupprimer.TabStop = False
		Me.imgSupprimer.Tag = "Supprimer cette carrière"
		'
		'lblOption3
		'
		Me.lblOption3.AutoSize = True
		Me.lblOption3.BackColor = System.Drawing.Color.Transparent
		Me.lblOption3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblOption3.Location = New System.Drawing.Point(36, 226)
		Me.lblOption3.Name = "lblOption3"
		Me.lblOption3.Size = New System.Drawing.Size(44, 13)
		Me.lblOption3.TabIndex = 18
		Me.lblOption3.Text = "Option3"
		'
		'lblOption2
		'
		Me.lblOption2.AutoSize = True
		Me.lblOption2.BackColor = System.Drawing.Color.Transparent
		Me.lblOption2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblOption2.Location = New System.Drawing.Point(36, 202)
		Me.lblOption2.Name = "lblOption2"
		Me.lblOption2.Size = New System.Drawing.Size(44, 13)
		Me.lblOption2.TabIndex = 14
		Me.lblOption2.Text = "Option2"
		'
		'lblOption1
		'
		Me.lblOption1.AutoSize = True
		Me.lblOption1.BackColor = System.Drawing.Color.Transparent
		Me.lblOption1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblOption1.Location = New System.Drawing.Point(36, 177)
		Me.lblOption1.Name = "lblOption1"
		Me.lblOption1.Size = New System.Drawing.Size(44, 13)
		Me.lblOption1.TabIndex = 10
		Me.lblOption1.Text = "Option1"
		'
		'lblRevenusAnnuels
		'
		Me.lblRevenusAnnuels.AutoSize = True
		Me.lblRevenusAnnuels.BackColor = System.Drawing.Color.Transparent
		Me.lblRevenusAnnuels.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblRevenusAnnuels.Location = New System.Drawing.Point(36, 151)
		Me.lblRevenusAnnuels.Name = "lblRevenusAnnuels"
		Me.lblRevenusAnnuels.Size = New System.Drawing.Size(94, 13)
		Me.lblRevenusAnnuels.TabIndex = 7
		Me.lblRevenusAnnuels.Text = "Revenus annuels*"
		'
		'tbTrimestres
		'
		Me.tbTrimestres.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbTrimestres.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.tbTrimestres.Location = New System.Drawing.Point(157, 121)
		Me.tbTrimestres.Name = "tbTrimestres"
		Me.tbTrimestres.ReadOnly = True
		Me.tbTrimestres.Size = New System.Drawing.Size(112, 20)
		Me.tbTrimestres.TabIndex = 6
		Me.tbTrimestres.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'lblNbTrimestres
		'
		Me.lblNbTrimestres.AutoSize = True
		Me.lblNbTrimestres.BackColor = System.Drawing.Color.Transparent
		Me.lblNbTrimestres.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblNbTrimestres.Location = New System.Drawing.Point(36, 124)
		Me.lblNbTrimestres.Name = "lblNbTrimestres"
		Me.lblNbTrimestres.Size = New System.Drawing.Size(74, 13)
		Me.lblNbTrimestres.TabIndex = 5
		Me.lblNbTrimestres.Text = "Total périodes"
		'
		'tbDate2
		'
		Me.tbDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbDate2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.tbDate2.Location = New System.Drawing.Point(180, 16)
		Me.tbDate2.Mask = "0000"
		Me.tbDate2.Name = "tbDate2"
		Me.tbDate2.Size = New System.Drawing.Size(44, 20)
		Me.tbDate2.TabIndex = 4
		Me.tbDate2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.tbDate2.ValidatingType = GetType(Date)
		'
		'lblPeriode2
		'
		Me.lblPeriode2.AutoSize = True
		Me.lblPeriode2.BackColor = System.Drawing.Color.Transparent
		Me.lblPeriode2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblPeriode2.Location = New System.Drawing.Point(154, 23)
		Me.lblPeriode2.Name = "lblPeriode2"
		Me.lblPeriode2.Size = New System.Drawing.Size(13, 13)
		Me.lblPeriode2.TabIndex = 3
		Me.lblPeriode2.Text = "à"
		'
		'tbDate1
		'
		Me.tbDate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbDate1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.tbDate1.Location = New System.Drawing.Point(102, 16)
		Me.tbDate1.Mask = "0000"
		Me.tbDate1.Name = "tbDate1"
		Me.tbDate1.Size = New System.Drawing.Size(46, 20)
		Me.tbDate1.TabIndex = 2
		Me.tbDate1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		Me.tbDate1.ValidatingType = GetType(Date)
		'
		'lblPeriode1
		'
		Me.lblPeriode1.AutoSize = True
		Me.lblPeriode1.BackColor = System.Drawing.Color.Transparent
		Me.lblPeriode1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(135,Byte),Integer), CType(CType(136,Byte),Integer), CType(CType(138,Byte),Integer))
		Me.lblPeriode1.Location = New System.Drawing.Point(36, 23)
		Me.lblPeriode1.Name = "lblPeriode1"
		Me.lblPeriode1.Size = New System.Drawing.Size(58, 13)
		Me.lblPeriode1.TabIndex = 1
		Me.lblPeriode1.Text = "Période de"
		'
		'ucCarrieresPeriodesElement
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.Transparent
		Me.Controls.Add(Me.pnlCadre)
		Me.DoubleBuffered = True
		Me.Name = "ucCarrieresPeriodesElement"
		Me.Size = New System.Drawing.Size(340, 280)
		Me.pnlCadre.ResumeLayout(false)
		Me.pnlElement.ResumeLayout(false)
		Me.pnlElement.PerformLayout
		CType(Me.pbAideOption3, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideOption2, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideOption1, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideRevenus, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideTotaux, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideEquivalents, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideAssimiles, System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.pbAideCotises, System.ComponentModel.ISupportInitialize).EndInit
		Me.pnlOption3.ResumeLayout(false)
		Me.pnlOption3.PerformLayout
		Me.pnlOption2.ResumeLayout(false)
		Me.pnlOption2.PerformLayout
		Me.pnlOption1.ResumeLayout(false)
		Me.pnlOption1.PerformLayout
		CType(Me.imgSupprimer, System.ComponentModel.ISupportInitialize).EndInit
		Me.ResumeLayout(false)

End Sub
	Friend WithEvents pnlCadre As System.Windows.Forms.Panel
	Friend WithEvents pnlElement As System.Windows.Forms.Panel
	Friend WithEvents imgSupprimer As System.Windows.Forms.PictureBox
	Friend WithEvents lblOption3 As System.Windows.Forms.Label
	Friend WithEvents lblOption2 As System.Windows.Forms.Label
	Friend WithEvents lblOption1 As System.Windows.Forms.Label
	Friend WithEvents lblRevenusAnnuels As System.Windows.Forms.Label
	Friend WithEvents tbTrimestres As System.Windows.Forms.TextBox
	Friend WithEvents lblNbTrimestres As System.Windows.Forms.Label
	Friend WithEvents tbDate2 As System.Windows.Forms.MaskedTextBox
	Friend WithEvents lblPeriode2 As System.Windows.Forms.Label
	Friend WithEvents tbDate1 As System.Windows.Forms.MaskedTextBox
	Friend WithEvents lblPeriode1 As System.Windows.Forms.Label
	Friend WithEvents lblEuros As System.Windows.Forms.Label
	Friend WithEvents pnlOption1 As System.Windows.Forms.Panel
	Friend WithEvents pnlOption2 As System.Windows.Forms.Panel
	Friend WithEvents pnlOption3 As System.Windows.Forms.Panel
	Friend WithEvents chkOption3 As System.Windows.Forms.CheckBox
	Friend WithEvents chkOption2 As System.Windows.Forms.CheckBox
	Friend WithEvents chkOption1 As System.Windows.Forms.CheckBox
	Friend WithEvents tbOption1 As System.Windows.Forms.TextBox
	Friend WithEvents tbOption3 As System.Windows.Forms.TextBox
	Friend WithEvents tbOption2 As System.Windows.Forms.TextBox
	Friend WithEvents mtbOption1 As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit
	Friend WithEvents mtbOption3 As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit
	Friend WithEvents mtbOption2 As Infragistics.Win.UltraWinMaskedEdit.UltraMaskedEdit
	Friend WithEvents tbRevenus As System.Windows.Forms.MaskedTextBox
	Friend WithEvents txtTrimCotises As TextBox
	Friend WithEvents lblTrimCotises As Label
	Friend WithEvents txtTrimAssimilés As TextBox
	Friend WithEvents lblTrimAssimilés As Label
	Friend WithEvents txtTrimEquivalents As TextBox
	Friend WithEvents lblTrimEquivalents As Label
	Friend WithEvents pbAideOption3 As PictureBox
	Friend WithEvents pbAideOption2 As PictureBox
	Friend WithEvents pbAideOption1 As PictureBox
	Friend WithEvents pbAideRevenus As PictureBox
	Friend WithEvents pbAideTotaux As PictureBox
	Friend WithEvents pbAideEquivalents As PictureBox
	Friend WithEvents pbAideAssimiles As PictureBox
	Friend WithEvents pbAideCotises As PictureBox
End Class
