Option Compare Text

Imports ZendaTro.DorvoTor
Imports ZendaTro.Welvovo.Core
Imports Rebex.Net
Imports System.Windows.Forms
Imports System.IO
Imports System.Threading

''' <summary>
''' Holds one advice sheet row of the Fiches table, identified by the pair of code and type,
''' together with instance methods that write it back and shared methods that read sheets or their
''' links to screen objects. The instance methods work on the fields as they stand, so a sheet is
''' usually loaded through one of the list methods, changed through its properties and then passed
''' to UpdateFiche or DeleteFiche.
''' </summary>
Public Class Fiche

#Region "Enum"

	''' <summary>
	''' Kind of sheet; the numeric value is what fi_type, of_typeFiche and ac_typeFiche store, so
	''' renumbering a member breaks the match with existing rows.
	''' </summary>
	Enum eTypeFiche
		''' <summary>
		''' Aucun is the "no type" value: the Type setter maps 0 to it, and SelectFiche,
		''' ListeObjGraphiqueFiches and ListeFichesOfScenario treat it as "do not filter on type".
		''' </summary>
		Aucun = -1
		Technique = 1
		Action = 2
		Résumé = 3
		TableauDordabex = 4
		RapportDordabex = 5
		SousRapportDordabex = 6
		DonneesSaisies = 9
		EditionsFusionnees = 10
	End Enum

	''' <summary>
	''' Icon shown for a sheet linked to a screen object; the number is read from of_typeIcone in
	''' ListeObjGraphiqueFiches, where a missing or non-numeric value falls back to Aucun.
	''' </summary>
	Enum eTypeIcone
		Aucun = 0
		old_Word_2007 = 1
		old_Word = 2
		old_Excel_2007 = 3
		old_Excel = 4
		old_PowerPoint_2007 = 5
		old_PowerPoint = 6
		old_Tableau_XL = 7
		old_Tableau = 8
		old_Calculatrice = 9
		picto_AccueilRond = 10
		picto_AccueilCarre = 11
		bt_edition_blanc_jaune = 12
		bt_edition_blanc_orange = 13
		bt_edition_blanc_vert = 14
		bt_edition_gris = 15
		bt_edition_jaune = 16
		bt_edition_orange = 17
		bt_edition_vert_clair = 18
		bt_edition_vert_fonce = 19
		bt_editions_archi = 20
		bt_editions_arco = 21
		bt_editions_artisan = 22
		bt_editions_assurance = 23
		bt_editions_aux = 24
		bt_editions_avocat = 25
		bt_editions_bebe = 26
		bt_editions_bonus_jaune = 27
		bt_editions_bonus_orange = 28
		bt_editions_bonus_vert_clair = 29
		bt_editions_bonus_vert_fonce = 30
		bt_editions_calc = 31
		bt_editions_calc_gris = 32
		bt_editions_calc_vert = 33
		bt_editions_calc_vert_fonce = 34
		bt_editions_calc_orange = 35
		bt_editions_courrier = 36
		bt_editions_courrier_2 = 37
		bt_editions_dirigeant = 38
		bt_editions_euros = 39
		bt_editions_grille = 40
		bt_editions_ir = 41
		bt_editions_is = 42
		bt_editions_lettre = 43
		bt_editions_medecin = 44
		bt_editions_net = 45
		bt_editions_notaire = 46
		bt_editions_note = 47
		bt_editions_note_2 = 48
		bt_editions_note_etude = 49
		bt_editions_oeil = 50
		bt_editions_office_excel = 51
		bt_editions_office_pdf = 52
		bt_editions_office_powerpoint = 53
		bt_editions_office_word = 54
		bt_editions_officier = 55
		bt_editions_perso_vert_orange = 56
		bt_editions_perso_gris = 57
		bt_editions_perso_jaune = 58
		bt_editions_perso_orange = 59
		bt_editions_perso_vert_clair = 60
		bt_editions_perso_vert_fonce = 61
		bt_editions_pharma = 62
		bt_editions_pourcentage = 63
		bt_editions_PS = 64
		bt_editions_rap = 65
		bt_editions_rap_vert = 66
		bt_editions_rapport_generique = 67
		bt_editions_regimes = 68
		bt_editions_retraite = 69
		bt_editions_reversion = 70
		bt_editions_saisie = 71
		bt_editions_somme = 72
		bt_editions_sous = 73
		bt_editions_tableau_jaune = 74
		bt_editions_tableau_orange = 75
		bt_editions_tableau_vert_clair = 76
		bt_editions_tableau_vert_fonce = 77
		bt_editions_tableau_orange_noir = 78
		bt_editions_taux = 79
		bt_editions_veto = 80
		bt_editions_calc_jaune = 81
	End Enum

#End Region

#Region "Variables Membres"

	Private _code As String
	''' <summary>
	''' Current sheet type; UpdateFiche writes it into fi_type, while the row is still located
	''' through _typePrecedent.
	''' </summary>
	Private _type As eTypeFiche
	Private _codeScenario As String
	Private _nom As String
	Private _description As String

	''' <summary>
	''' File name of the Word document, relative to a folder the Word methods receive as a separate
	''' argument and prepend as is.
	''' </summary>
	Private _fichierWord As String
	Private _fichierWordResume As String

	Private _dateCreation As DateTime
	Private _dateModification As DateTime
	Private _utilisateurCreation As String
	Private _utilisateurModification As String
	Private _annulation As Boolean
	Private _planifiable As Boolean
	''' <summary>
	''' Sheet body; genereRTFfromFiche and ImportWordBDD fill it with the RTF text of a RichTextBox.
	''' </summary>
	Private _contenu As String
	Private _contenuHTML As String

	Private _typeIcone As eTypeIcone
	''' <summary>
	''' Type under which the row is currently stored, used only in the WHERE clause of UpdateFiche
	''' so that a sheet can change type in one update.
	''' </summary>
	Private _typePrecedent As eTypeFiche

	''' <summary>
	''' Connection used by InsertFiche; the constructor falls back to the shared connection when
	''' none is given.
	''' </summary>
	Private _bdd As GestionBD

#End Region

#Region "Getters/Setters"

	''' <summary>
	''' Code is trimmed, then cut to 20 characters, so "  AB12  " is stored as "AB12" and a
	''' 25-character code keeps its first 20; Nothing becomes an empty string.
	''' </summary>
	Public Property Code() As String
		Get
			Return _code
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_code = String.Empty
			ElseIf pValue.Trim.Length <= 20 Then
				_code = pValue.Trim
			Else
				_code = pValue.Trim.Substring(0, 20)
			End If
		End Set
	End Property

	Public Property Type() As eTypeFiche
		Get
			Return _type
		End Get
		Set(ByVal pValue As eTypeFiche)
			' A zero value, which is also what Nothing becomes for this enum, is stored as Aucun
			' so that "unset" always reads as -1.
			If pValue <> 0 Then
				_type = pValue
			Else
				_type = eTypeFiche.Aucun
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as Code, with a limit of 10 characters.
	''' </summary>
	Public Property CodeScenario() As String
		Get
			Return _codeScenario
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_codeScenario = String.Empty
			ElseIf pValue.Trim.Length <= 10 Then
				_codeScenario = pValue.Trim
			Else
				_codeScenario = pValue.Trim.Substring(0, 10)
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as Code, with a limit of 100 characters.
	''' </summary>
	Public Property Nom() As String
		Get
			Return _nom
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_nom = String.Empty
			ElseIf pValue.Trim.Length <= 100 Then
				_nom = pValue.Trim
			Else
				_nom = pValue.Trim.Substring(0, 100)
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as Code, with a limit of 2500 characters.
	''' </summary>
	Public Property Description() As String
		Get
			Return _description
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_description = String.Empty
			ElseIf pValue.Trim.Length <= 2500 Then
				_description = pValue.Trim
			Else
				_description = pValue.Trim.Substring(0, 2500)
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as Code, with a limit of 200 characters; the value is
	''' concatenated after a folder path by the Word methods.
	''' </summary>
	Public Property FichierWord() As String
		Get
			Return _fichierWord
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_fichierWord = String.Empty
			ElseIf pValue.Trim.Length <= 200 Then
				_fichierWord = pValue.Trim
			Else
				_fichierWord = pValue.Trim.Substring(0, 200)
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as FichierWord, with the same 200-character limit.
	''' </summary>
	Public Property FichierWordResume() As String
		Get
			Return _fichierWordResume
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_fichierWordResume = String.Empty
			ElseIf pValue.Trim.Length <= 200 Then
				_fichierWordResume = pValue.Trim
			Else
				_fichierWordResume = pValue.Trim.Substring(0, 200)
			End If
		End Set
	End Property

	Public Property DateCreation As Date
		Get
			Dim dateCreCorrecte As Date

			Dim ticks As Long

			ticks = _dateCreation.Ticks
			dateCreCorrecte = _dateCreation

			Return dateCreCorrecte
		End Get
		Set(value As Date)
			' A Date compared with Nothing is compared with its default value, so an unset date is
			' stored as the date of tick 0.
			If value <> Nothing Then
				_dateCreation = value
			Else
				_dateCreation = New Date(0)
			End If
		End Set
	End Property

	Public Property DateModification As Date
		Get
			Dim dateModCorrecte As Date

			Dim ticks As Long

			ticks = _dateModification.Ticks
			dateModCorrecte = _dateModification

			Return dateModCorrecte
		End Get
		Set(value As Date)
			If value <> Nothing Then
				_dateModification = value
			Else
				_dateModification = New Date(0)
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as Code, with a limit of 20 characters.
	''' </summary>
	Public Property UtilisateurCreation() As String
		Get
			Return _utilisateurCreation
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_utilisateurCreation = String.Empty
			ElseIf pValue.Trim.Length <= 20 Then
				_utilisateurCreation = pValue.Trim
			Else
				_utilisateurCreation = pValue.Trim.Substring(0, 20)
			End If
		End Set
	End Property

	''' <summary>
	''' Same trim-and-truncate rule as UtilisateurCreation, with the same 20-character limit.
	''' </summary>
	Public Property UtilisateurModification() As String
		Get
			Return _utilisateurModification
		End Get
		Set(ByVal pValue As String)
			If pValue Is Nothing Then
				_utilisateurModification = String.Empty
			ElseIf pValue.Trim.Length <= 20 Then
				_utilisateurModification = pValue.Trim
			Else
				_utilisateurModification = pValue.Trim.Substring(0, 20)
			End If
		End Set
	End Property

	Public Property Annulation() As Boolean
		Get
			Return _annulation
		End Get
		Set(ByVal pValue As Boolean)
			_annulation = pValue
		End Set
	End Property

	Public Property Planifiable() As Boolean
		Get
			Return _planifiable
		End Get
		Set(ByVal pValue As Boolean)
			_planifiable = pValue
		End Set
	End Property

	Public Property Contenu() As String
		Get
			Return _contenu
		End Get
		Set(ByVal pValue As String)
			' Content is trimmed but has no length limit, since it holds a whole RTF document.
			If pValue Is Nothing Then
				_contenu = String.Empty
			Else
				_contenu = pValue.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Unlike the other text properties, the HTML content is stored untrimmed and may be Nothing,
	''' which genereHTMLfromFiche treats as "nothing to export".
	''' </summary>
	Public Property contenuHTML() As String
		Get
			Return _contenuHTML
		End Get
		Set(ByVal pValue As String)
			_contenuHTML = pValue
		End Set
	End Property

	Public Property Bdd() As GestionBD
		Get
			Return _bdd
		End Get
		Set(ByVal pValue As GestionBD)
			_bdd = pValue
		End Set
	End Property


	Public Property TypeIcone() As eTypeIcone
		Get
			Return _typeIcone
		End Get
		Set(value As eTypeIcone)
			_typeIcone = value
		End Set
	End Property

	Public Property TypePrecedent() As eTypeFiche
		Get
			Return _typePrecedent
		End Get
		Set(ByVal pValue As eTypeFiche)
			_typePrecedent = pValue
		End Set
	End Property

#End Region

#Region "Constructeurs"

	''' <summary>
	''' Every argument goes through its property setter, so the constructor applies the same
	''' trimming, truncation and defaulting as later assignments.
	''' </summary>
	Sub New(
	  ByVal code As String,
	  ByVal type As eTypeFiche,
	  ByVal codeScenario As String,
	  ByVal nom As String,
	  ByVal description As String,
	  ByVal fichierWord As String,
	  ByVal fichierWordResume As String,
	  ByVal dateCreation As Date,
	  ByVal dateModification As Date,
	  ByVal utilisateurCreation As String,
	  ByVal utilisateurModification As String,
	  ByVal annulation As Boolean,
	  ByVal planifiable As Boolean,
	  ByVal contenu As String,
	  Optional ByVal bdd As GestionBD = Nothing
	  )

		Me.Code = code
		Me.Type = type
		Me.CodeScenario = codeScenario
		Me.Nom = nom
		Me.Description = description
		Me.FichierWord = fichierWord
		Me.FichierWordResume = fichierWordResume
		Me.DateCreation = dateCreation
		Me.DateModification = dateModification
		Me.UtilisateurCreation = utilisateurCreation
		Me.UtilisateurModification = utilisateurModification
		Me.Annulation = annulation
		Me.Planifiable = planifiable
		Me.Contenu = contenu
		' HTML content always starts empty rather than Nothing, so genereHTMLfromFiche writes a
		' file for a new sheet unless the property is set to Nothing.
		Me.contenuHTML = String.Empty

		If bdd IsNot Nothing Then
			Me.Bdd = bdd
		Else
			Me.Bdd = VariablesConstantesOnyx.ObjGestionBD
		End If
	End Sub

	Sub New()
		' Passing Nothing everywhere yields empty strings, type Aucun, tick-0 dates, both flags
		' False and the shared connection.
		Me.New(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)
	End Sub

#End Region

#Region "Sauvegarde BDD"

	''' <summary>
	''' Inserts the sheet as a new row and returns the value ExecuteRequete gives back for the
	''' insert, or -1 on any failure, including a code already in use.
	''' </summary>
	Public Function InsertFiche() As Integer

		Dim requete As String = String.Empty
		Dim auto_id As Object

		Dim valcode As Integer
		Dim dataSet As DataSet
		Dim param_requete As String
		Dim param_nomtable As String
		Dim param_critere As String

		' Only technical sheets get a generated code: the largest numeric fi_code among type 1
		' plus one, so a maximum of 41 gives "42" and an empty table, where MAX is NULL, gives
		' "1". Other types keep the code set by the caller.
		If _type = eTypeFiche.Technique Then
			dataSet = New DataSet

			param_requete = "SELECT MAX(CONVERT(integer,fi_code)) FROM Fiches WHERE fi_type = 1"
			param_nomtable = "RMAX"
			param_critere = ""
			' If the MAX query itself fails, the insert stops with -1 before touching the table.
			If Bdd.ExecuteSelect(param_requete, dataSet, param_nomtable, param_critere, 30) Then
				If Not IsDBNull(dataSet.Tables(param_nomtable).Rows(0).Item(0)) Then
					valcode = Convert.ToInt32(dataSet.Tables(param_nomtable).Rows(0).Item(0))
					_code = CStr(valcode + 1)
				Else
					_code = "1"
				End If
			Else
				Return -1
			End If
		End If

		' Duplicate check on the code and type pair; SelectFiche with default arguments leaves out
		' cancelled sheets, so only a live sheet with the same code and type blocks the insert.
		Dim dsDoublon As DataSet = SelectFiche(_code, _type)
		If dsDoublon.Tables.Count = 0 Then
			Return -1
		End If
		If dsDoublon.Tables(0).Rows.Count <= 0 Then
			Try
				requete = String.Empty
				requete &= "INSERT INTO Fiches ("
				requete &= " fi_code,"
				requete &= " fi_type,"
				requete &= " fi_codeScenario,"
				requete &= " fi_nom,"
				requete &= " fi_description,"
				requete &= " fi_fichierWord,"
				requete &= " fi_fichierWordResume,"
				requete &= " fi_dateCreation,"
				requete &= " fi_utilCreation,"
				requete &= " fi_dateModif,"
				requete &= " fi_utilModif,"
				requete &= " fi_annulation,"
				requete &= " fi_planifiable,"
				requete &= " fi_contenu,"
				requete &= " fi_contenuHTML"
				requete &= ") VALUES ("
				requete &= Bdd.DoubleLesQuotes(_code) & ", "
				requete &= _type & ", "
				requete &= Bdd.DoubleLesQuotes(_codeScenario) & ", "
				requete &= Bdd.DoubleLesQuotes(_nom) & ", "
				requete &= Bdd.DoubleLesQuotes(_description) & ", "
				requete &= Bdd.DoubleLesQuotes(_fichierWord) & ", "
				requete &= Bdd.DoubleLesQuotes(_fichierWordResume) & ", "
				' Creation and modification dates are both taken from the clock at insert time,
				' whatever DateCreation and DateModification hold.
				requete &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
				requete &= Bdd.DoubleLesQuotes(_utilisateurCreation) & ", "
				requete &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
				requete &= Bdd.DoubleLesQuotes(_utilisateurModification) & ", "
				requete &= Bdd.RenvoiBoolean(_annulation) & ", "
				requete &= Bdd.RenvoiBoolean(_planifiable) & ", "
				requete &= Bdd.DoubleLesQuotes(_contenu) & ", "
				requete &= Bdd.DoubleLesQuotes(_contenuHTML)

				requete &= ")"
				auto_id = Bdd.ExecuteRequete(requete, "", 30, True)
				If auto_id IsNot Nothing Then
					Return CInt(auto_id)
				Else
					Return -1
				End If
			Catch ex As Exception
				LoggingManager.LogException(ex, "Fiche.InsertFiche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
				Return -1
			End Try
		Else
			' The duplicate case is reported to the user in a message box as well as by the -1
			' return value.
			Communs.MessageBoxONYX("Ce code est déja utilisé !", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
			Return -1
		End If

	End Function

	''' <summary>
	''' Writes every editable column back and returns the value from ExecuteRequete, or -1 if the
	''' statement throws; ImportWordBDD and genereRTFfromFiche treat -1 as failure and roll back.
	''' </summary>
	Public Function UpdateFiche() As Integer

		' Aucun and the 0 an untouched field holds both fall back to the current type; any other
		' value is used as it stands to locate the row.
		If _typePrecedent = eTypeFiche.Aucun OrElse _typePrecedent = 0 Then
			_typePrecedent = _type
		End If

		Dim nb As Integer

		Dim requete As String

		requete = "UPDATE Fiches"
		requete &= " SET"
		requete &= " fi_codeScenario = " & DoubleLesQuotes(_codeScenario) & ","
		requete &= " fi_nom = " & DoubleLesQuotes(_nom) & ","
		requete &= " fi_description = " & DoubleLesQuotes(_description) & ","
		requete &= " fi_fichierWord = " & DoubleLesQuotes(_fichierWord) & ","
		requete &= " fi_fichierWordResume = " & DoubleLesQuotes(_fichierWordResume) & ","
		requete &= " fi_dateModif = " & FormatDate(Now) & ","
		requete &= " fi_utilModif = " & DoubleLesQuotes(_utilisateurModification) & ","
		requete &= " fi_annulation = " & RenvoiBoolean(_annulation) & ","
		requete &= " fi_planifiable = " & RenvoiBoolean(_planifiable) & ","
		requete &= " fi_contenu = " & DoubleLesQuotes(_contenu) & ","
		requete &= " fi_contenuHTML = " & DoubleLesQuotes(_contenuHTML)
		' The new type is written while the WHERE clause still matches the previous one, so
		' setting TypePrecedent to the stored type and Type to a new one moves the sheet to the
		' new type in one statement.
		requete &= ", fi_type = " & CInt(_type)
		requete &= " WHERE fi_code = " & Communs.DoubleLesQuotes(_code) & " AND fi_type = " & CInt(_typePrecedent)

		Try

			nb = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.UpdateFiche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return -1
		End Try

		Return nb

	End Function


	''' <summary>
	''' Removes the sheet and its rows in Actions, returning the result of the second delete or -1
	''' as soon as either step fails.
	''' </summary>
	Public Function DeleteFiche() As Integer

		Dim nb As Integer

		Dim requete As String

		' Dependent Actions rows are removed first, keyed on the same code and type, so that no
		' action is left pointing at a missing sheet.
		requete = "DELETE FROM Actions WHERE ac_codeFiche = " & DoubleLesQuotes(_code) & " AND ac_typeFiche = " & CInt(_type)
		Try
			nb = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.DeleteFiche (Delete Action): " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return -1
		End Try
		' A -1 from the first delete stops the method before the sheet row is removed.
		If nb <> -1 Then
			requete = "DELETE FROM Fiches WHERE fi_code = " & DoubleLesQuotes(_code) & " AND fi_type = " & CInt(_type)
		Else
			Return -1
		End If

		Try
			nb = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.DeleteFiche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return -1
		End Try

		Return nb

	End Function

	''' <summary>
	''' Builds a filtered SELECT on Fiches and returns its DataSet, or a new DataSet with no tables
	''' when the query fails or throws; every filter argument left at its default is simply not
	''' added to the query.
	''' </summary>
	Public Shared Function SelectFiche(Optional ByVal codeFiche As String = Nothing, Optional ByVal typeFiche As eTypeFiche = eTypeFiche.Aucun, Optional ByVal codeScenario As String = Nothing, Optional ByVal annulation As Boolean = False, Optional ByVal autretypefiche As eTypeFiche = Nothing, Optional ByVal autretypefiche2 As eTypeFiche = Nothing, Optional ByVal autretypefiche3 As eTypeFiche = Nothing) As DataSet

		Dim requete As String = String.Empty
		Dim dataSet As DataSet = Nothing

		requete &= "SELECT *"
		requete &= " FROM Fiches"

		' With annulation True only cancelled sheets are returned; with False, sheets whose flag
		' is false or NULL are returned, so cancelled sheets are never mixed with live ones.
		If annulation Then
			requete &= " WHERE fi_annulation = " & Communs.RenvoiBoolean(annulation)
		Else
			requete &= " WHERE (fi_annulation = " & Communs.RenvoiBoolean(False) & " OR fi_annulation " + VariablesConstantesOnyx.ObjGestionBD.REQ_NULL & ")"
		End If

		' Under Option Compare Text a Nothing string compares equal to "", so both Nothing and an
		' empty code leave the code filter out.
		If codeFiche <> Nothing Then
			requete &= " AND fi_code = " & Communs.DoubleLesQuotes(codeFiche)
		End If

		' Type filtering needs typeFiche to be neither 0 nor Aucun; the extra types are ignored
		' otherwise, even when they are set.
		If typeFiche <> Nothing AndAlso typeFiche <> eTypeFiche.Aucun Then
			' When any extra type is set the types are grouped in one OR clause, so Action with
			' Résumé as extra gives "AND ( fi_type = 2 OR fi_type=3 )".
			If (autretypefiche <> Nothing AndAlso autretypefiche <> eTypeFiche.Aucun) OrElse
			 (autretypefiche2 <> Nothing AndAlso autretypefiche2 <> eTypeFiche.Aucun) OrElse
			 (autretypefiche3 <> Nothing AndAlso autretypefiche3 <> eTypeFiche.Aucun) Then
				requete &= " AND ( fi_type = " & typeFiche
				If autretypefiche <> Nothing AndAlso autretypefiche <> eTypeFiche.Aucun Then
					requete &= " OR fi_type=" & autretypefiche
				End If
				If autretypefiche2 <> Nothing AndAlso autretypefiche2 <> eTypeFiche.Aucun Then
					requete &= " OR fi_type=" & autretypefiche2
				End If
				If autretypefiche3 <> Nothing AndAlso autretypefiche3 <> eTypeFiche.Aucun Then
					requete &= " OR fi_type=" & autretypefiche3
				End If
				requete &= " ) "
			Else
				requete &= " AND fi_type = " & typeFiche
			End If
		End If

		If codeScenario <> Nothing Then
			requete &= " AND fi_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
		End If
		' Sorting by type groups the sheets by kind in the returned table.
		requete &= " ORDER BY fi_type"

		Try
			If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, dataSet, "Fiches", "", 30) Then
				Return dataSet
			Else
				Return New DataSet
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.SelectFiche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return New DataSet
		End Try

	End Function

	''' <summary>
	''' Turns the rows of SelectFiche into Fiche objects; the default type of 0 reaches SelectFiche
	''' as "no type filter", and any failure, including a select that returned no table, ends in an
	''' empty list.
	''' </summary>
	Public Shared Function ListeFiche(Optional ByVal codeFiche As String = Nothing, Optional ByVal typeFiche As eTypeFiche = Nothing, Optional ByVal codeScenario As String = Nothing) As ArrayList

		Dim listeFiches As New ArrayList
		Dim ds As DataSet
		Dim fiche As Fiche
		Dim I As Integer

		Try
			ds = SelectFiche(codeFiche, typeFiche, codeScenario)

			For I = 0 To ds.Tables("Fiches").Rows.Count - 1

				fiche = New Fiche

				' NULL dates are skipped, leaving the tick-0 date from the constructor.
				If Not IsDBNull(ds.Tables(0).Rows(I).Item("fi_dateCreation")) Then
					fiche.DateCreation = Convert.ToDateTime(ds.Tables(0).Rows(I).Item("fi_dateCreation"))
				End If
				If Not IsDBNull(ds.Tables(0).Rows(I).Item("fi_dateModif")) Then
					fiche.DateModification = Convert.ToDateTime(ds.Tables(0).Rows(I).Item("fi_dateModif"))
				End If
				fiche.UtilisateurCreation = ds.Tables(0).Rows(I).Item("fi_utilCreation").ToString
				fiche.UtilisateurModification = ds.Tables(0).Rows(I).Item("fi_utilModif").ToString

				' The code is assigned to the field directly, so the stored value is kept exactly
				' as read, without the trim and 20-character cut of the Code property.
				fiche._code = ds.Tables(0).Rows(I).Item("fi_code").ToString
				fiche.Type = CType(ds.Tables(0).Rows(I).Item("fi_type"), eTypeFiche)
				fiche.CodeScenario = ds.Tables(0).Rows(I).Item("fi_codeScenario").ToString
				fiche.Nom = ds.Tables(0).Rows(I).Item("fi_nom").ToString
				fiche.Description = ds.Tables(0).Rows(I).Item("fi_description").ToString
				fiche.FichierWord = ds.Tables(0).Rows(I).Item("fi_fichierWord").ToString
				fiche.FichierWordResume = ds.Tables(0).Rows(I).Item("fi_fichierWordResume").ToString
				' NULL flags are skipped and stay False, matching SelectFiche's treatment of a
				' NULL fi_annulation as not cancelled.
				If Not IsDBNull(ds.Tables(0).Rows(I).Item("fi_annulation")) Then
					fiche.Annulation = CType(ds.Tables(0).Rows(I).Item("fi_annulation"), Boolean)
				End If
				If Not IsDBNull(ds.Tables(0).Rows(I).Item("fi_planifiable")) Then
					fiche.Planifiable = CType(ds.Tables(0).Rows(I).Item("fi_planifiable"), Boolean)
				End If

				fiche.Contenu = ds.Tables(0).Rows(I).Item("fi_contenu").ToString
				fiche.contenuHTML = ds.Tables(0).Rows(I).Item("fi_contenuHTML").ToString

				listeFiches.Add(fiche)
			Next

			Return listeFiches
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.ListeFiche", LoggingManager.eTypeLogApplication.Log_Seul)
			Return New ArrayList
		End Try

	End Function

	''' <summary>
	''' Lists the sheets linked to one screen object in one scenario, joined on both code and type
	''' and sorted by sheet name; heavy content columns are read only when AvecContenuFiche is True.
	''' </summary>
	Public Shared Function ListeObjGraphiqueFiches(codeObjet As Integer, codeScenario As String, AvecContenuFiche As Boolean, Optional typeFiche As eTypeFiche = eTypeFiche.Aucun) As ArrayList

		Dim requete As String = String.Empty
		Dim datasetTMP As DataSet = Nothing
		Dim fiche As Fiche
		Dim listeObjetGraphiqueFiches As ArrayList
		Dim I As Integer

		requete &= " SELECT      ObjGraphiqueFiches.of_codeObjetGraphique , ObjGraphiqueFiches.of_codeScenario , ObjGraphiqueFiches.of_codeFiche ,ObjGraphiqueFiches.of_typeIcone , "
		requete &= " ObjGraphiqueFiches.of_typeFiche , Fiches.fi_code , Fiches.fi_type , Fiches.fi_codeScenario , "
		requete &= " Fiches.fi_nom ,  Fiches.fi_fichierWord , Fiches.fi_fichierWordResume , "
		requete &= " Fiches.fi_dateCreation , Fiches.fi_utilCreation , Fiches.fi_dateModif , Fiches.fi_utilModif , "
		requete &= " Fiches.fi_annulation , Fiches.fi_planifiable, Fiches.fi_description"
		' Without content columns the returned sheets keep the empty Contenu and contenuHTML set
		' by the constructor, so they must not be passed to UpdateFiche or those columns would be
		' overwritten with empty text.
		If AvecContenuFiche = True Then
			requete &= " , Fiches.fi_contenu , Fiches.fi_contenuHTML"
		End If
		requete &= " FROM (ObjGraphiqueFiches INNER JOIN"
		requete &= " Fiches ON ObjGraphiqueFiches.of_codeFiche = Fiches.fi_code AND ObjGraphiqueFiches.of_typeFiche = Fiches.fi_type)"
		requete &= " WHERE of_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
		' The numeric object code goes through DoubleLesQuotes like the text values, so it is
		' compared as a quoted literal.
		requete &= " AND of_codeObjetGraphique = " & Communs.DoubleLesQuotes(codeObjet)
		If typeFiche <> eTypeFiche.Aucun Then
			requete &= " AND of_typeFiche = " & typeFiche
		End If
		requete &= " ORDER BY fi_nom ASC "
		Try
			If Not VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, datasetTMP, "Fiches", "", 30) Then
				Return New ArrayList
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.ListeObjGraphiqueFiches : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return New ArrayList
		End Try

		listeObjetGraphiqueFiches = New ArrayList
		Try
			For I = 0 To datasetTMP.Tables("Fiches").Rows.Count - 1

				fiche = New Fiche

				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_dateCreation")) Then
					fiche.DateCreation = Convert.ToDateTime(datasetTMP.Tables(0).Rows(I).Item("fi_dateCreation"))
				End If
				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_dateModif")) Then
					' The field is set directly here, skipping the DateModification setter, which
					' would otherwise change only a default date.
					fiche._dateModification = Convert.ToDateTime(datasetTMP.Tables(0).Rows(I).Item("fi_dateModif"))
				End If
				fiche.UtilisateurCreation = datasetTMP.Tables(0).Rows(I).Item("fi_utilCreation").ToString
				fiche.UtilisateurModification = datasetTMP.Tables(0).Rows(I).Item("fi_utilModif").ToString

				fiche.Code = datasetTMP.Tables(0).Rows(I).Item("fi_code").ToString
				fiche.Type = CType(datasetTMP.Tables(0).Rows(I).Item("fi_type"), eTypeFiche)
				fiche.CodeScenario = datasetTMP.Tables(0).Rows(I).Item("fi_codeScenario").ToString
				fiche.Nom = datasetTMP.Tables(0).Rows(I).Item("fi_nom").ToString
				fiche.FichierWord = datasetTMP.Tables(0).Rows(I).Item("fi_fichierWord").ToString
				fiche.FichierWordResume = datasetTMP.Tables(0).Rows(I).Item("fi_fichierWordResume").ToString
				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_annulation")) Then
					fiche.Annulation = CType(datasetTMP.Tables(0).Rows(I).Item("fi_annulation"), Boolean)
				End If
				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_planifiable")) Then
					fiche.Planifiable = CType(datasetTMP.Tables(0).Rows(I).Item("fi_planifiable"), Boolean)
				End If

				fiche.Description = datasetTMP.Tables(0).Rows(I).Item("fi_description").ToString

				' The icon type comes from the link row, not the sheet, so one sheet can show a
				' different icon on each screen object; a NULL or non-numeric value gives Aucun.
				If IsNumeric(datasetTMP.Tables(0).Rows(I).Item("of_typeIcone")) Then
					fiche.TypeIcone = CType(datasetTMP.Tables(0).Rows(I).Item("of_typeIcone").ToString, eTypeIcone)
				Else
					fiche.TypeIcone = eTypeIcone.Aucun
				End If

				If AvecContenuFiche = True Then
					fiche.Contenu = datasetTMP.Tables(0).Rows(I).Item("fi_contenu").ToString
					fiche.contenuHTML = datasetTMP.Tables(0).Rows(I).Item("fi_contenuHTML").ToString
				End If

				listeObjetGraphiqueFiches.Add(fiche)
			Next

			Return listeObjetGraphiqueFiches
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.ListeObjGraphiqueFiches", LoggingManager.eTypeLogApplication.Log_Seul)
			Return New ArrayList
		End Try

	End Function

	''' <summary>
	''' Lists sheets through their screen-object links, optionally limited to one scenario and one
	''' sheet type; every column is selected, so content is always loaded.
	''' </summary>
	Public Shared Function ListeFichesOfScenario(Optional ByVal codeScenario As String = Nothing, Optional ByVal typeFiche As eTypeFiche = eTypeFiche.Aucun) As ArrayList

		Dim requete As String = String.Empty
		Dim datasetTMP As DataSet = Nothing
		Dim fiche As Fiche
		Dim listeObjetGraphiqueFiches As ArrayList
		Dim I As Integer

		requete &= " SELECT *"
		' The join matches on code alone, so a code used by sheets of several types yields one row
		' per matching sheet, and links whose scenario is empty are always left out.
		requete &= " FROM (ObjGraphiqueFiches LEFT JOIN Fiches ON ObjGraphiqueFiches.of_codeFiche = Fiches.fi_code ) WHERE ObjGraphiqueFiches.of_codeScenario <> " & Communs.DoubleLesQuotes("")
		' Here Nothing, not an empty string, is what skips the scenario filter, because the test
		' uses IsNot.
		If codeScenario IsNot Nothing Then
			requete &= " AND of_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
		End If
		If typeFiche <> eTypeFiche.Aucun Then
			requete &= " AND of_typeFiche = " & typeFiche
		End If
		Try
			If Not VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, datasetTMP, "Fiches", "", 30) Then
				Return New ArrayList
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.ListeObjGraphiqueFiches : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return New ArrayList
		End Try

		listeObjetGraphiqueFiches = New ArrayList
		Try
			For I = 0 To datasetTMP.Tables("Fiches").Rows.Count - 1

				fiche = New Fiche

				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_dateCreation")) Then
					fiche.DateCreation = Convert.ToDateTime(datasetTMP.Tables(0).Rows(I).Item("fi_dateCreation"))
				End If
				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_dateModif")) Then
					fiche.DateModification = Convert.ToDateTime(datasetTMP.Tables(0).Rows(I).Item("fi_dateModif"))
				End If
				fiche.UtilisateurCreation = datasetTMP.Tables(0).Rows(I).Item("fi_utilCreation").ToString
				fiche.UtilisateurModification = datasetTMP.Tables(0).Rows(I).Item("fi_utilModif").ToString

				fiche.Code = datasetTMP.Tables(0).Rows(I).Item("fi_code").ToString
				fiche.Type = CType(datasetTMP.Tables(0).Rows(I).Item("fi_type"), eTypeFiche)
				fiche.CodeScenario = datasetTMP.Tables(0).Rows(I).Item("fi_codeScenario").ToString
				fiche.Nom = datasetTMP.Tables(0).Rows(I).Item("fi_nom").ToString
				fiche.Description = datasetTMP.Tables(0).Rows(I).Item("fi_description").ToString
				fiche.FichierWord = datasetTMP.Tables(0).Rows(I).Item("fi_fichierWord").ToString
				fiche.FichierWordResume = datasetTMP.Tables(0).Rows(I).Item("fi_fichierWordResume").ToString
				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_annulation")) Then
					fiche.Annulation = CType(datasetTMP.Tables(0).Rows(I).Item("fi_annulation"), Boolean)
				End If
				If Not IsDBNull(datasetTMP.Tables(0).Rows(I).Item("fi_planifiable")) Then
					fiche.Planifiable = CType(datasetTMP.Tables(0).Rows(I).Item("fi_planifiable"), Boolean)
				End If

				fiche.Contenu = datasetTMP.Tables(0).Rows(I).Item("fi_contenu").ToString
				fiche.contenuHTML = datasetTMP.Tables(0).Rows(I).Item("fi_contenuHTML").ToString

				listeObjetGraphiqueFiches.Add(fiche)
			Next

			Return listeObjetGraphiqueFiches
		Catch ex As Exception
			LoggingManager.LogException(ex, "Fiche.ListeFichesOfScenario", LoggingManager.eTypeLogApplication.Log_Seul)
			Return New ArrayList
		End Try

	End Function

	''' <summary>
	''' Rewrites every action sheet's Word document so that its bookmarks become $NAME$ markers,
	''' writing a per-file result to a text report in the same folder and showing progress when
	''' pBarVisible is True.
	''' </summary>
	Public Shared Function TransformeAnciennesFA(repFichesActions As String, Optional pBarVisible As Boolean = False) As Integer

		Dim ObjWordAction As GestionEditionsWord = Nothing
		Dim lstFiche As ArrayList = Nothing
		Dim rapport As StreamWriter = Nothing

		Dim pBar As frmProgression = Nothing

		Dim nbFA As Integer = 0
		Dim iFA As Integer = 0

		Try
			If pBarVisible Then
				pBar = New frmProgression
				pBar.Titre = "Transformation des anciennes fiches Actions"
				pBar.Etat = "Création du fichier rapport."
				pBar.Avancement = 0
				pBar.Show()
			End If

			' Paths are built by plain concatenation, so repFichesActions must end with a
			' separator; an existing report is kept as the .old copy, replacing any earlier .old,
			' and a fresh empty report is created.
			If File.Exists(repFichesActions & "Rapport de Transformations.txt") Then
				If File.Exists(repFichesActions & "Rapport de Transformations.old") Then
					File.Delete(repFichesActions & "Rapport de Transformations.old")
				End If
				File.Move(repFichesActions & "Rapport de Transformations.txt", repFichesActions & "Rapport de Transformations.old")
				File.Create(repFichesActions & "Rapport de Transformations.txt").Close()
			Else
				File.Create(repFichesActions & "Rapport de Transformations.txt").Close()
			End If

			rapport = New StreamWriter(repFichesActions & "Rapport de Transformations.txt")

			If pBarVisible Then
				pBar.Avancement = 2
				pBar.Etat = "Création des répertoires nécessaires."
			End If

			'-- créer (si necessaire) le repertoire ou seront copiées les fiches Actions
			If Not Directory.Exists(repFichesActions) Then
				Directory.CreateDirectory(repFichesActions)
			End If

			If pBarVisible Then
				pBar.Avancement = 3
				pBar.Etat = "Création de la liste des fiches Actions."
			End If

			' Only sheets of type Action that are not cancelled are processed, since ListeFiche
			' goes through SelectFiche's default cancellation filter.
			lstFiche = Fiche.ListeFiche(Nothing, Fiche.eTypeFiche.Action)
			nbFA = lstFiche.Count

			If pBarVisible Then
				pBar.Avancement = 5
				pBar.Etat = "Transformation de la fiche 1/" & nbFA
			End If

			iFA = 0
			' Each document is handled in its own Try, so one failing file is logged to the report
			' and the log and the loop moves on to the next sheet.
			For Each fic As Fiche In lstFiche
				Try
					ObjWordAction = New GestionEditionsWord

					' A document that cannot be opened is skipped; the report writer is handed to
					' CreerDocument, and this loop adds no line of its own for that file.
					If ObjWordAction.CreerDocument(repFichesActions & fic.FichierWord, rapport) Then

						ObjWordAction.LireSignets()

						'-- remplacer les Signets par des Champs
						ObjWordAction.InsererTexte("$NOM$", "Nom", False)
						ObjWordAction.InsererTexte("$PRENOM$", "Prenom", False)
						ObjWordAction.InsererTexte("$JOUR$", "Jour", False)
						ObjWordAction.InsererTexte("$CIVILITE$", "Civilite", False)
						ObjWordAction.InsererTexte("$ADRESSE$", "Adresse", False)
						ObjWordAction.InsererTexte("$ADRESSE2$", "Adresse2", False)
						ObjWordAction.InsererTexte("$CODEPOSTAL$", "CodePostal", False)
						ObjWordAction.InsererTexte("$VILLE$", "Ville", False)
						ObjWordAction.InsererTexte("$EMAIL$", "Email", False)
						ObjWordAction.InsererTexte("$WEB$", "Web", False)
						ObjWordAction.InsererTexte("$FAX$", "Fax", False)
						ObjWordAction.InsererTexte("$TELEPHONE$", "Telephone", False)
						ObjWordAction.InsererTexte("$PORTABLE$", "Portable", False)
						ObjWordAction.InsererTexte("$PAYS$", "Pays", False)
						ObjWordAction.InsererTexte("$LIEUNAISSANCE$", "LieuNaissance", False)
						ObjWordAction.InsererTexte("$DATENAISSANCE$", "DateNaissance", False)
						ObjWordAction.InsererTexte("$SOCIETE$", "Societe", False)
						ObjWordAction.InsererTexte("$DATECREATIONSOCIETE$", "DateCreationSociete", False)
						ObjWordAction.InsererTexte("$DATEDERNIEREETUDE$", "DateDerniereEtude", False)
						ObjWordAction.InsererTexte("$NUMEROSECU$", "NumeroSecu", False)
						ObjWordAction.InsererTexte("$PLANIFICATION$", "Planification", False)

						' Question bookmarks are recognised by shape: four characters, a leading Q
						' and three digits, so "Q012" gets "$Q012$" while "Q12" or "QA12" are left
						' alone.
						For Each st As String In ObjWordAction.Bookmarks.Keys

							If st.Length = 4 AndAlso st.Substring(0, 1) = "Q" AndAlso IsNumeric(st.Substring(1, 3)) Then
								ObjWordAction.InsererTexte("$" & st & "$", st, False)
								ObjWordAction.DeleteSignets(st)
							End If
						Next

						' The fixed bookmarks are removed only after every marker has been
						' inserted.
						ObjWordAction.DeleteSignets("Nom")
						ObjWordAction.DeleteSignets("Prenom")
						ObjWordAction.DeleteSignets("Jour")
						ObjWordAction.DeleteSignets("Civilite")
						ObjWordAction.DeleteSignets("Adresse")
						ObjWordAction.DeleteSignets("Adresse2")
						ObjWordAction.DeleteSignets("CodePostal")
						ObjWordAction.DeleteSignets("Ville")
						ObjWordAction.DeleteSignets("Email")
						ObjWordAction.DeleteSignets("Web")
						ObjWordAction.DeleteSignets("Fax")
						ObjWordAction.DeleteSignets("Telephone")
						ObjWordAction.DeleteSignets("Portable")
						ObjWordAction.DeleteSignets("Pays")
						ObjWordAction.DeleteSignets("LieuNaissance")
						ObjWordAction.DeleteSignets("DateNaissance")
						ObjWordAction.DeleteSignets("Societe")
						ObjWordAction.DeleteSignets("DateCreationSociete")
						ObjWordAction.DeleteSignets("DateDerniereEtude")
						ObjWordAction.DeleteSignets("NumeroSecu")
						ObjWordAction.DeleteSignets("Planification")

						' The converted document is saved over the file it was read from.
						ObjWordAction.SauverDocument(repFichesActions & fic.FichierWord, rapport, Nothing)

						ObjWordAction.FermerWord(False)
						ObjWordAction = Nothing

						rapport.WriteLine(fic.FichierWord & " : Transformation de la fiche Action OK.")

					Else
						ObjWordAction = Nothing
					End If
				Catch ex As Exception
					rapport.WriteLine()
					rapport.WriteLine(fic.FichierWord & " : Erreur lors de la transformation de la fiche Action : " & ex.Message)
					rapport.WriteLine()

					LoggingManager.LogException(ex, "Erreur lors de la transformation de la fiche Action : ", LoggingManager.eTypeLogApplication.Log_Seul)

					ObjWordAction.FermerWord(False)
					ObjWordAction = Nothing

				End Try

				iFA += 1
				If pBarVisible Then
					' Progress runs from 5 to 95 in equal steps, so with 3 sheets it shows 35, 65
					' and then 95; with no sheets the loop body never runs and no division by zero
					' occurs.
					pBar.Avancement = 5 + CInt((90 / nbFA) * iFA)
					pBar.Etat = "Transformation de la fiche " & iFA + 1 & "/" & nbFA
				End If

			Next

			If pBarVisible Then
				pBar.Avancement = 95
				pBar.Etat = "Génération du rapport"
			End If

			rapport.WriteLine()
			rapport.WriteLine("Fin de la transformation des fiches Actions.")
			rapport.Close()

			' The finished report is opened with the program Windows associates with .txt files.
			Process.Start(repFichesActions & "Rapport de Transformations.txt")

			If pBarVisible Then
				pBar.Avancement = 100
				pBar.Etat = "Traitement terminé."
				pBar.EnabledFermer = True
			End If

		Catch ex As Exception

			' On an outer failure the partial report is still closed and opened so the user sees
			' how far the run went.
			If rapport IsNot Nothing Then
				rapport.Close()
				Process.Start(repFichesActions & "Rapport de Transformations.txt")
			End If

			If pBarVisible Then
				pBar.EnabledFermer = True
				pBar.Etat = "Exception : " + ex.Message + ControlChars.CrLf + ex.StackTrace
			End If

			LoggingManager.LogException(ex, "Fiche.TransformeAncienneFA", LoggingManager.eTypeLogApplication.Log_Seul)
		End Try
	End Function

#Region "IMPORT WORD BDD"

	''' <summary>
	''' Copies the text between the Debut and Fin bookmarks of each Word document of the given type
	''' into the sheet's Contenu as RTF and saves each sheet in its own transaction, returning the
	''' number of sheets saved.
	''' </summary>
	Public Shared Function ImportWordBDD(repFiches As String, typeFiche As eTypeFiche, Optional pBarVisible As Boolean = False, Optional fermetureAuto As Boolean = False) As Integer

		Dim ObjWord As GestionEditionsWord = Nothing
		Dim lstFiche As ArrayList = Nothing
		Dim nbFichiers As Integer
		Dim nbFichOK As Integer
		Dim nbFichKO As Integer
		Dim richTextBoxImport As RichTextBox
		Dim pBar As frmProgression = Nothing
		Dim nbFiche As Integer = 0

		Try
			If pBarVisible Then
				pBar = New frmProgression
				pBar.Titre = "Mise en base des fiches"
				pBar.Etat = "Création de la liste des fiches."
				pBar.Avancement = 0
				pBar.Show()
			End If
			' Only non-cancelled sheets of typeFiche are imported; a sheet whose update fails
			' counts neither as OK nor as badly set up, so the two counts can add up to less than
			' the total.
			lstFiche = ListeFiche(Nothing, typeFiche)
			nbFichiers = lstFiche.Count
			nbFichOK = 0
			nbFichKO = 0
			If pBarVisible Then
				pBar.Avancement = 3
				pBar.Etat = "Traitement de la fiche 1/" & nbFichiers
			End If
			nbFiche = 0

			For Each fic As Fiche In lstFiche
				ObjWord = New GestionEditionsWord
				richTextBoxImport = New RichTextBox

				ObjWord.CreerDocument(repFiches & fic.FichierWord, Nothing)
				ObjWord.LireSignets()
				ObjWord.CopierRTF("Debut", "Fin", False)
				' A sheet whose copy leaves WordSelection unset is counted as badly set up and
				' reported to the user in a message box, one per file.
				If WordSelection IsNot Nothing Then
					' RichTextBox.Paste reads the clipboard, so the RTF captured here is whatever
					' the preceding copy left there.
					richTextBoxImport.Paste()
					fic.Contenu = richTextBoxImport.Rtf
					' Each sheet gets its own transaction, so a failed update rolls back only that
					' sheet and the ones already saved stay committed.
					VariablesConstantesOnyx.ObjGestionBD.DebutTransaction()
					Try
						If fic.UpdateFiche <> -1 Then
							VariablesConstantesOnyx.ObjGestionBD.ValideTransaction()
							nbFichOK = nbFichOK + 1
						Else
							VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
						End If
					Catch ex As Exception
						VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
					End Try
				Else
					Communs.MessageBoxONYX("La fiche " & fic.FichierWord & " est mal paramétrée.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					nbFichKO = nbFichKO + 1
				End If

				ObjWord.FermerWord(False)
				nbFiche += 1
				If pBarVisible Then
					' Progress runs from 3 to 98 in equal steps, so 4 sheets give 27, 51, 74 and
					' 98 before the final 100; with no sheets the loop never divides by zero.
					pBar.Avancement = 3 + CInt((95 / nbFichiers) * nbFiche)
					pBar.Etat = "Traitement de la fiche " & nbFiche + 1 & "/" & nbFichiers
				End If

			Next

			If pBarVisible Then
				pBar.Avancement = 100
				pBar.Etat = "Traitement réussi de " & nbFichOK & " fiches  sur " & nbFichiers & ". " & vbCrLf & nbFichKO & " fiches sont mal paramétrées. (il manque sans doute les signets Debut et Fin.)"
				pBar.EnabledFermer = True
			End If

			' Thread.Sleep blocks the calling thread for five seconds so the final message stays
			' readable before the form closes.
			If fermetureAuto = True AndAlso pBar IsNot Nothing Then
				Thread.Sleep(5000)
				pBar.Close()
			End If

			Return nbFichOK
		Catch ex As Exception
			If pBarVisible Then
				pBar.Etat = "Exception : " + ex.Message + ControlChars.CrLf + ex.StackTrace
				pBar.EnabledFermer = True
			End If
			If fermetureAuto = True AndAlso pBar IsNot Nothing Then
				Thread.Sleep(5000)
				pBar.Close()
			End If

			LoggingManager.LogException(ex, "Fiche.ImportWordBDD", LoggingManager.eTypeLogApplication.Log_Seul)
			' Word is closed on the failure path too, so a document opened before the exception
			' does not stay open.
			If ObjWord IsNot Nothing Then
				ObjWord.FermerWord(False)
			End If
		End Try
	End Function

#End Region

	''' <summary>
	''' Writes contenuHTML to destination plus nomfichier, replacing any existing file, and returns
	''' False when the content is Nothing or writing fails; destination must end with a separator
	''' because the two parts are joined as is.
	''' </summary>
	Public Function genereHTMLfromFiche(destination As String, nomfichier As String) As Boolean

		' Only Nothing is refused; an empty string still produces an empty file.
		If _contenuHTML IsNot Nothing Then

			Try

				If Not Directory.Exists(destination) Then
					Directory.CreateDirectory(destination)
				End If

				If File.Exists(destination & nomfichier) Then
					File.Delete(destination & nomfichier)
				End If
				Dim sw As StreamWriter
				' The file is written as UTF-16 through Encoding.Unicode, and the content is
				' trimmed of leading and trailing spaces before writing.
				sw = New StreamWriter(destination & nomfichier, False, System.Text.Encoding.Unicode)
				If sw IsNot Nothing Then
					sw.Write(Trim(_contenuHTML))
					sw.Flush()
					sw.Close()
				End If

			Catch ex As Exception
				LoggingManager.LogException(ex, "Fiche->genereHTMLfromFiche->erreur creation fichier html", LoggingManager.eTypeLogApplication.Log_Seul)
				Return False
			End Try

			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Reloads this sheet's Contenu from the Debut to Fin range of its Word document as RTF, and
	''' saves it in a transaction unless sauverDirectement is False, in which case the caller must
	''' call UpdateFiche later.
	''' </summary>
	Public Sub genereRTFfromFiche(repFiches As String, Optional sauverDirectement As Boolean = True)
		Dim LObjWord As New GestionEditionsWord
		Dim richTextBoxImport As New RichTextBox

		LObjWord.CreerDocument(repFiches & Me.FichierWord, Nothing)
		LObjWord.LireSignets()
		LObjWord.CopierRTF("Debut", "Fin", True)
		If WordSelection IsNot Nothing Then
			' Paste takes the clipboard contents, so Contenu ends up with the RTF left there by
			' the copy, trimmed by the Contenu setter.
			richTextBoxImport.Paste()
			Me.Contenu = richTextBoxImport.Rtf
			If sauverDirectement = True Then
				' The save follows the same one-sheet transaction pattern as ImportWordBDD: commit
				' when UpdateFiche does not return -1, roll back otherwise or on an exception.
				VariablesConstantesOnyx.ObjGestionBD.DebutTransaction()
				Try
					If Me.UpdateFiche <> -1 Then
						VariablesConstantesOnyx.ObjGestionBD.ValideTransaction()
					Else
						VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
					End If
				Catch ex As Exception
					VariablesConstantesOnyx.ObjGestionBD.AnnuleTransaction()
				End Try
			End If
		Else
			Communs.MessageBoxONYX("La fiche " & Me.FichierWord & " est mal paramétrée.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End If
		' Word is closed whether or not the range could be copied.
		LObjWord.FermerWord(False)

	End Sub

	''' <summary>
	''' Exports this sheet's Word document to a temporary file named tempWord with the given
	''' extension and returns that file's text, or Nothing when the export does not succeed.
	''' </summary>
	Public Function genereTextfromFicheWord(repFiches As String, formatdesortie As String) As String
		Dim LObjWord As New GestionEditionsWord
		Dim texteSortie As String = Nothing
		Dim richTextBoxImport As New RichTextBox

		LObjWord.CreerDocument(repFiches & Me.FichierWord, Nothing)
		If LObjWord.genereFichierSortie(DorvoTor.PathRepertoireTemp, "tempWord." & formatdesortie, formatdesortie) = True Then
			LObjWord.FermerWord(False)
			Dim fic As StreamReader
			' The file is read as ISO-8859-1 unless a byte order mark says otherwise, since
			' detectEncodingFromByteOrderMarks is True; the same temporary name is reused on every
			' call, so each export overwrites the previous one.
			fic = New StreamReader(File.OpenRead(DorvoTor.PathRepertoireTemp & "tempWord." & formatdesortie), System.Text.Encoding.GetEncoding("ISO-8859-1"), True)
			texteSortie = fic.ReadToEnd
			fic.Close()
		Else
			LObjWord.FermerWord(False)
		End If
		Return texteSortie
	End Function

#End Region

End Class
