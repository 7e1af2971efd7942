Imports ZendaTro.Welvovo.Core

''' <summary>
''' One entry of an answer list, identified by the pair CodeListe and Code, with instance
''' methods that write it to TypeReponseListes and shared methods that read the table back as
''' DataSets, objects, dictionaries or ComboBox items.
''' </summary>
Public Class TypeReponseListe

#Region "Variables private"
	Private _codeListe As Integer
	Private _code As Integer
	Private _libelleListe As String
	Private _libelle As String
	Private _ordre As Integer
	Private _annulation As Boolean
	''' <summary>
	''' Connection used by Insert only; the other queries go through
	''' VariablesConstantesOnyx.ObjGestionBD.
	''' </summary>
	Private _bdd As GestionBD
#End Region

#Region "Accesseurs"
	Public Property CodeListe As Integer
		Get
			Return _codeListe
		End Get

		Set(value As Integer)
			_codeListe = value
		End Set
	End Property

	Public Property Code As Integer
		Get
			Return _code
		End Get

		Set(value As Integer)
			_code = value
		End Set
	End Property

	Public Property LibelleListe As String
		Get
			Return _libelleListe
		End Get

		Set(value As String)
			' Nothing becomes an empty string; otherwise the value is trimmed and cut to 50
			' characters, so "  Oui  " is stored as "Oui" and a 55-character text keeps its
			' first 50.
			If value Is Nothing Then
				_libelleListe = String.Empty
			ElseIf value.Trim.Length <= 50 Then
				_libelleListe = value.Trim
			Else
				_libelleListe = value.Trim.Substring(0, 50)
			End If
		End Set
	End Property

	Public Property Libelle As String
		Get
			Return _libelle
		End Get

		Set(value As String)
			' Same rule as LibelleListe but with a 60-character limit.
			If value Is Nothing Then
				_libelle = String.Empty
			ElseIf value.Trim.Length <= 60 Then
				_libelle = value.Trim
			Else
				_libelle = value.Trim.Substring(0, 60)
			End If
		End Set
	End Property

	Public Property Ordre As Integer
		Get
			Return _ordre
		End Get

		Set(value As Integer)
			_ordre = value
		End Set
	End Property

	Public Property Annulation As Boolean
		Get
			Return _annulation
		End Get

		Set(value As Boolean)
			_annulation = value
		End Set
	End Property

	Public Property Bdd As GestionBD
		Get
			Return _bdd
		End Get

		Set(value As GestionBD)
			_bdd = value
		End Set
	End Property
#End Region

#Region "Constructeur"
	''' <summary>
	''' Labels are stored as given, without the trimming and truncation the property setters
	''' apply. When bdd is Nothing, the shared VariablesConstantesOnyx.ObjGestionBD connection
	''' is used instead.
	''' </summary>
	Public Sub New(codeListe As Integer, code As Integer, libelleListe As String, libelle As String, ordre As Integer, annulation As Boolean, Optional bdd As GestionBD = Nothing)
		_codeListe = codeListe
		_code = code
		_libelleListe = libelleListe
		_libelle = libelle
		_ordre = ordre
		_annulation = annulation
		If bdd IsNot Nothing Then
			_bdd = bdd
		Else
			_bdd = VariablesConstantesOnyx.ObjGestionBD
		End If
	End Sub

	Public Sub New()
		' Zero codes and order, not cancelled, and Nothing labels, which stay Nothing until
		' the properties are set.
		MyClass.New(0, 0, Nothing, Nothing, 0, False, Nothing)
	End Sub
#End Region

#Region "Methodes Shared"
	Public Function Insert() As Integer
		Dim requete As String = String.Empty
		Dim retSelect As Object
		Dim retour As Integer
		Dim ds As DataSet
		Dim req As String

		'Récupération d'un code si pas de code
		If Me.CodeListe = 0 Then
			ds = New DataSet
			req = "SELECT MAX(rl_codeListe) FROM TypeReponseListes"
			If Bdd.ExecuteSelect(req, ds, "RMAX", "", 30) Then
				If Not IsDBNull(ds.Tables("RMAX").Rows(0).Item(0)) Then
					retour = Convert.ToInt32(ds.Tables("RMAX").Rows(0).Item(0))
					_codeListe = retour + 1
				Else
					_codeListe = 1
				End If
			Else
				' If the MAX query fails, nothing is inserted and -1 is returned.
				Return -1
			End If
		End If

		Try
			requete = String.Empty
			requete += "INSERT INTO TypeReponseListes ("
			requete += " rl_codeListe,"
			requete += " rl_code,"
			requete += " rl_libelleListe,"
			requete += " rl_libelle,"
			requete += " rl_ordre,"
			requete += " rl_annulation"
			requete += ") VALUES ("
			requete += CStr(Me._codeListe) + ", "
			requete += CStr(Me._code) + ", "
			requete += Bdd.DoubleLesQuotes(Me._libelleListe) + ", "
			requete += Bdd.DoubleLesQuotes(Me._libelle) + ", "
			requete += CStr(Me._ordre) + ", "
			requete += Bdd.RenvoiBoolean(Me._annulation)
			requete += ")"

			retSelect = Bdd.ExecuteRequete(requete, "", 30, True)

			' The result of ExecuteRequete is returned cast to Integer; Nothing, like any
			' caught exception, gives -1.
			If retSelect IsNot Nothing Then
				Return CType(retSelect, Integer)
			Else
				Return -1
			End If
		Catch ex As Exception
			'Log et trace de l'erreur
			LoggingManager.LogException(ex, "TypeReponseListes.Insert : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Rewrites the labels, order and cancelled flag of the row matching both CodeListe and
	''' Code; the two codes themselves are never changed.
	''' </summary>
	Public Function Update() As Integer
		Dim requete As String = String.Empty
		Dim retour As Integer

		requete = "UPDATE TypeReponseListes"
		requete += " SET"
		requete += " rl_libelleListe = " + Communs.DoubleLesQuotes(Me._libelleListe) + ","
		requete += " rl_libelle = " + Communs.DoubleLesQuotes(Me._libelle) + ","
		requete += " rl_ordre = " + CStr(Me._ordre) + ","
		requete += " rl_annulation = " + Communs.RenvoiBoolean(Me._annulation)
		requete += " WHERE rl_codeListe = " & CStr(_codeListe) & " AND rl_code = " & CStr(_code)

		Try
			' Runs on the shared VariablesConstantesOnyx.ObjGestionBD rather than the
			' instance's Bdd. Any exception is logged and turned into -1.
			retour = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.Update : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			retour = -1
		End Try
		Return retour
	End Function

	''' <summary>
	''' Copies this object's Annulation onto every row of its list, ignoring Code. Set
	''' Annulation to True before the call to cancel the whole list, or to False to restore it.
	''' </summary>
	Public Function AnnuleListeEntiere() As Integer
		Dim requete As String = "UPDATE TypeReponseListes"
		Dim retour As Integer

		requete += " SET"
		requete += " rl_annulation = " + Communs.RenvoiBoolean(Me._annulation)
		requete += " WHERE rl_codeListe = " & CStr(_codeListe)

		Try
			retour = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.AnnuleListeEntiere : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			retour = -1
		End Try
		Return retour
	End Function

	Public Function Delete() As Integer
		' Removes only the single entry matching both codes; DeleteListeEntiere removes every
		' entry of the list.
		Dim requete As String = "DELETE FROM TypeReponseListes WHERE rl_codeListe = " & CStr(_codeListe) & " AND rl_code = " & CStr(_code)
		Dim retour As Integer

		Try
			retour = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.Delete : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			retour = -1
		End Try
		Return retour
	End Function

	Public Function DeleteListeEntiere() As Integer
		Dim requete As String = "DELETE FROM TypeReponseListes WHERE rl_codeListe = " & CStr(_codeListe)
		Dim retour As Integer

		Try
			retour = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.DeleteListeEntiere : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			retour = -1
		End Try
		Return retour
	End Function

	''' <summary>
	''' Returns one row per list code and label. With annulation False, rows flagged cancelled
	''' are left out while null flags still count as active; with True, every row is kept. A
	''' codeListe of 0 means all lists. A failed or thrown query gives an empty DataSet.
	''' </summary>
	Public Shared Function SelectDistinct(Optional codeListe As Integer = 0, Optional annulation As Boolean = False) As DataSet
		Dim requete As String = String.Empty
		Dim retour As DataSet = Nothing

		requete += "SELECT DISTINCT rl_codeListe, rl_libelleListe"
		requete += " FROM TypeReponseListes"
		If annulation = False Then
			requete += " WHERE (rl_annulation = " & Communs.RenvoiBoolean(False) & " OR rl_annulation" & VariablesConstantesOnyx.ObjGestionBD.REQ_NULL & ")"
			If codeListe <> 0 Then
				requete += " AND rl_codeListe = " & CStr(codeListe)
			End If
		Else
			If codeListe <> 0 Then
				requete += " WHERE rl_codeListe = " & CStr(codeListe)
			End If
		End If

		Try
			If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, retour, "TypeReponseListes", "", 30) Then
				Return retour
			Else
				Return New DataSet
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.SelectDistinct : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return New DataSet
		End Try
	End Function

	''' <summary>
	''' Same filters as SelectDistinct, plus code, where 0 also means no filter. For example,
	''' (0, 5, True) builds "WHERE rl_code = 5", while (3, 0, False) keeps the non-cancelled
	''' rows of list 3. Results are always sorted by rl_ordre.
	''' </summary>
	Public Shared Function SelectTypeReponseListe(Optional codeListe As Integer = 0, Optional code As Integer = 0, Optional annulation As Boolean = False) As DataSet
		Dim requete As String = String.Empty
		Dim retour As DataSet = Nothing

		requete += "SELECT *"
		requete += " FROM TypeReponseListes"
		If annulation = False Then
			requete += " WHERE (rl_annulation = " & Communs.RenvoiBoolean(False) & " OR rl_annulation" & VariablesConstantesOnyx.ObjGestionBD.REQ_NULL & ")"
			If codeListe <> 0 Then
				requete += " AND rl_codeListe = " & CStr(codeListe)
			End If
			If code <> 0 Then
				requete += " AND rl_code = " & CStr(code)
			End If
		Else
			If codeListe <> 0 Then
				requete += " WHERE rl_codeListe = " & CStr(codeListe)
				If code <> 0 Then
					requete += " AND rl_code = " & CStr(code)
				End If
			Else
				If code <> 0 Then
					requete += " WHERE rl_code = " & CStr(code)
				End If
			End If
		End If
		requete += " ORDER BY rl_ordre"

		Try
			If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, retour, "TypeReponseListes", "", 30) Then
				Return retour
			Else
				Return New DataSet
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.SelectTypeReponseListe : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return New DataSet
		End Try
	End Function

	''' <summary>
	''' Retourne un DataTable à utiliser lors de la création d'une ComboBox
	''' </summary>
	''' <param name="codeListe"></param>
	''' <returns>DataTable contenant les libellés et les codes des types de réponse de la liste demandée en paramètre</returns>
	Public Shared Function ObtenirDatatablePourCombobox(codeListe As Integer) As DataTable
		Dim requete As String = String.Empty
		Dim retour As DataSet = Nothing

		' rl_code is converted to text, so the code column of the returned table holds
		' strings. Cancelled rows are always excluded, and only the first table is returned;
		' failure gives Nothing rather than an empty table.
		requete += "SELECT CONVERT(VARCHAR(10),rl_code) as rl_code, rl_libelle"
		requete += " FROM TypeReponseListes"
		requete += " WHERE (rl_annulation = " & Communs.RenvoiBoolean(False) & " OR rl_annulation" & VariablesConstantesOnyx.ObjGestionBD.REQ_NULL & ")"
		requete += " AND rl_codeListe = " & CStr(codeListe)

		requete += " ORDER BY rl_ordre"

		Try
			If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, retour, "TypeReponseListes", "", 30) Then
				Return retour.Tables(0)
			Else
				Return Nothing
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.SelectTypeReponseListe : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Converts each row of SelectTypeReponseListe into an object, keeping rl_ordre order. No
	''' table gives an empty list; an exception, such as a null code in a row, is logged and
	''' gives Nothing.
	''' </summary>
	Public Shared Function Liste(Optional codeListe As Integer = 0, Optional code As Integer = 0, Optional annulation As Boolean = False) As List(Of TypeReponseListe)
		Dim retour As List(Of TypeReponseListe) = New List(Of TypeReponseListe)
		Dim dt As DataSet
		Try
			dt = SelectTypeReponseListe(codeListe, code, annulation)
			If dt.Tables.Count > 0 Then
				For i As Integer = 0 To dt.Tables("TypeReponseListes").Rows.Count - 1
					retour.Add(renvoiTypeReponseListe(dt.Tables(0).Rows(i)))
				Next
			End If
			Return retour
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.Liste", LoggingManager.eTypeLogApplication.Log_Seul)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Labels go through the property setters, so they come back trimmed and cut to 50 or 60
	''' characters. A null rl_annulation or rl_ordre leaves False or 0, but rl_codeListe and
	''' rl_code must be non-null or the CType conversion throws.
	''' </summary>
	Public Shared Function renvoiTypeReponseListe(pDatarow As DataRow) As TypeReponseListe
		Dim retour As New TypeReponseListe
		retour.CodeListe = CType(pDatarow("rl_codeListe"), Integer)
		retour.Code = CType(pDatarow("rl_code"), Integer)
		retour.LibelleListe = pDatarow("rl_libelleListe").ToString
		retour.Libelle = pDatarow("rl_libelle").ToString
		If Not IsDBNull(pDatarow("rl_annulation")) Then retour.Annulation = CType(pDatarow("rl_annulation"), Boolean)
		If Not IsDBNull(pDatarow("rl_ordre")) Then retour.Ordre = CType(pDatarow("rl_ordre"), Integer)
		Return retour
	End Function

	''' <summary>
	''' Returns the Questions rows whose qu_codeListe equals the given list code, or an empty
	''' DataSet on failure.
	''' </summary>
	Public Shared Function SelectQuestionOfListe(codeListe As Integer) As DataSet
		Dim requete As String = String.Empty
		Dim retour As DataSet = Nothing

		requete = "SELECT * FROM Questions WHERE qu_codeListe = " + CStr(codeListe)
		Try
			If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, retour, "Questions", "", 30) Then
				Return retour
			Else
				Return New DataSet
			End If
		Catch ex As Exception
			LoggingManager.LogException(ex, "TypeReponseListe.SelectQuestionOfListe : " + requete, LoggingManager.eTypeLogApplication.Log_Seul)
			Return New DataSet
		End Try
	End Function

	''' <summary>
	''' Groups the non-cancelled entries by list code, then by label. Two entries of the same
	''' list with the same Libelle make Dictionary.Add throw, and nothing here catches it.
	''' </summary>
	Public Shared Function ListeHT() As Dictionary(Of Integer, Dictionary(Of String, TypeReponseListe))
		Dim lstType As List(Of TypeReponseListe) = Liste()
		Dim retour As Dictionary(Of Integer, Dictionary(Of String, TypeReponseListe)) = New Dictionary(Of Integer, Dictionary(Of String, TypeReponseListe))
		For Each obj As TypeReponseListe In lstType
			If Not retour.ContainsKey(obj.CodeListe) Then
				retour.Add(obj.CodeListe, New Dictionary(Of String, TypeReponseListe))
			End If
			retour(obj.CodeListe).Add(obj.Libelle, obj)
		Next
		Return retour
	End Function

	Public Shared Function ListeHTinverse() As Hashtable
		Dim lstType As List(Of TypeReponseListe) = Liste()
		Dim retour As Hashtable = New Hashtable
		For Each obj As TypeReponseListe In lstType
			' The key joins the list code and the entry code with a hyphen, so list 3, code 12
			' gives "3-12"; a repeated pair makes Hashtable.Add throw.
			retour.Add(obj.CodeListe.ToString + "-" + CStr(obj.Code), obj)
		Next
		Return retour
	End Function

	''' <summary>
	''' Permet de remplir une ComboBox avec les libellés de la Liste dont il est donné le code
	''' </summary>
	''' <param name="cb">ComboBox à remplir</param>
	''' <param name="codelist">Code Liste</param>
	Public Shared Sub RempliComboListes(cb As ComboBox, codelist As Integer)
		' Existing items are cleared first, and only the non-cancelled entries of the list are
		' added, in rl_ordre order.
		cb.Items.Clear()
		Dim ds As DataSet
		ds = SelectTypeReponseListe(codelist)
		If ds.Tables.Count = 0 Then Exit Sub
		For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
			' Each item is the label padded with spaces to 1000 characters, followed by the
			' code, so "Oui" with code 2 becomes "Oui", 997 spaces, then "2". The code always
			' starts at character index 1000 and stays out of sight in the box.
			cb.Items.Add(ds.Tables(0).Rows(i)("rl_libelle").ToString & Space(NB_ESPACES_COMBOBOX - ds.Tables(0).Rows(i)("rl_libelle").ToString.Length) & CStr(CInt(ds.Tables(0).Rows(i)("rl_code"))))
		Next
	End Sub
#End Region

#Region "Methodes"
#End Region
End Class
