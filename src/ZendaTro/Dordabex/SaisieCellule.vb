Imports ZendaTro.Welvovo.Core

Namespace Dordabex
	
	Partial Public Class SaisieCellule
		Inherits ObjetGraphique

		''' <summary>
		''' Identifies the grid the cell belongs to; -1 is the constructor default and is also what
		''' RetourneSaisieCellules stores when sac_IDTableau is NULL, and InsertSaisieCellules
		''' replaces it with its own argument before writing.
		''' </summary>
		Private _IDTableau As Integer
		Public Property IDTableau As Integer
			Get
				Return _IDTableau
			End Get
			Set(value As Integer)
				_IDTableau = value
			End Set
		End Property

		''' <summary>
		''' Row position of the cell in its grid; -1 marks it as unset, the same value that
		''' DeleteSaisieCellules and listeSaisieCellules treat as "no row filter".
		''' </summary>
		Private _NoLigne As Integer
		Public Property NoLigne As Integer
			Get
				Return _NoLigne
			End Get
			Set(value As Integer)
				_NoLigne = value
			End Set
		End Property

		''' <summary>
		''' Column position of the cell; -1 marks it as unset and, as a filter argument elsewhere in
		''' the class, means every column.
		''' </summary>
		Private _NoColonne As Integer
		Public Property NoColonne As Integer
			Get
				Return _NoColonne
			End Get
			Set(value As Integer)
				_NoColonne = value
			End Set
		End Property

		''' <summary>
		''' Written to sac_TitreX through Communs.DoubleLesQuotes and read back as an empty string
		''' when the column is NULL.
		''' </summary>
		Private _TitreX As String
		Public Property TitreX As String
			Get
				Return _TitreX
			End Get
			Set(value As String)
				_TitreX = value
			End Set
		End Property

		Private _TitreY As String
		Public Property TitreY As String
			Get
				Return _TitreY
			End Get
			Set(value As String)
				_TitreY = value
			End Set
		End Property

		''' <summary>
		''' The constructor defaults this flag to True, but RetourneSaisieCellules sets it to False
		''' when the stored column is NULL, so a fresh object and a reloaded NULL row differ.
		''' </summary>
		Private _TitreXVisible As Boolean
		Public Property TitreXVisible As Boolean
			Get
				Return _TitreXVisible
			End Get
			Set(value As Boolean)
				_TitreXVisible = value
			End Set
		End Property

		Private _TitreYVisible As Boolean
		Public Property TitreYVisible As Boolean
			Get
				Return _TitreYVisible
			End Get
			Set(value As Boolean)
				_TitreYVisible = value
			End Set
		End Property

		''' <summary>
		''' Cell width; -1 is the unset value both in the constructor and when sac_TailleX is NULL,
		''' and it is written to the table as a plain integer.
		''' </summary>
		Private _TailleX As Integer
		Public Property TailleX As Integer
			Get
				Return _TailleX
			End Get
			Set(value As Integer)
				_TailleX = value
			End Set
		End Property

		Private _TailleY As Integer
		Public Property TailleY As Integer
			Get
				Return _TailleY
			End Get
			Set(value As Integer)
				_TailleY = value
			End Set
		End Property

		''' <summary>
		''' Stored in sac_Type as the enum's integer value and cast back on load, so the numeric
		''' values of eTypeChoix members must stay stable for saved rows to keep their meaning.
		''' </summary>
		Private _TypeCellule As DonneesRubriques.eTypeChoix
		Public Property TypeCellule As DonneesRubriques.eTypeChoix
			Get
				Return _TypeCellule
			End Get
			Set(value As DonneesRubriques.eTypeChoix)
				_TypeCellule = value
			End Set
		End Property

		''' <summary>
		''' Key of the linked data item; stored through DoubleLesQuotes and reloaded as an empty
		''' string when NULL.
		''' </summary>
		Private _IDDonnee As String
		Public Property IDDonnee As String
			Get
				Return _IDDonnee
			End Get
			Set(value As String)
				_IDDonnee = value
			End Set
		End Property

		Private _IDQuestion As String
		Public Property IDQuestion As String
			Get
				Return _IDQuestion
			End Get
			Set(value As String)
				_IDQuestion = value
			End Set
		End Property

		Private _AfficheLibelle As Boolean
		Public Property AfficheLibelle As Boolean
			Get
				Return _AfficheLibelle
			End Get
			Set(value As Boolean)
				_AfficheLibelle = value
			End Set
		End Property

		''' <summary>
		''' On load this flag is computed as CInt(column) &lt;&gt; 0 rather than assigned directly,
		''' so any nonzero stored number reads as True.
		''' </summary>
		Private _AfficheAide As Boolean
		Public Property AfficheAide As Boolean
			Get
				Return _AfficheAide
			End Get
			Set(value As Boolean)
				_AfficheAide = value
			End Set
		End Property

		''' <summary>
		''' Set from the constructor parameter ligneGroupe and stored in sac_estGroupe.
		''' </summary>
		Private _estGroupe As Boolean
		Public Property estGroupe As Boolean
			Get
				Return _estGroupe
			End Get
			Set(value As Boolean)
				_estGroupe = value
			End Set
		End Property

		' Méthode qui remplit l'objet SaisieCellule avec des valeurs par défaut
		Public Sub New(Optional ByVal monIDTableau As Integer = -1, Optional ByVal monNoLigne As Integer = -1, Optional ByVal monNoColonne As Integer = -1,
					 Optional ByVal monTitreX As String = "",
					 Optional ByVal monTitreY As String = "",
					 Optional ByVal monTitreXVisible As Boolean = True,
					 Optional ByVal monTitreYVisible As Boolean = True,
					 Optional ByVal maTailleX As Integer = -1,
					 Optional ByVal maTailleY As Integer = -1,
					 Optional ByVal monType As DonneesRubriques.eTypeChoix = DonneesRubriques.eTypeChoix.Vide,
					 Optional ByVal monIDDonnee As String = "",
					 Optional ByVal monIDQuestion As String = "",
					 Optional ByVal monAfficheLibelle As Boolean = False,
					 Optional ByVal monAfficheAide As Boolean = False,
					 Optional ByVal ligneGroupe As Boolean = False,
					 Optional ByVal maConditionAffichage As DonneesRubriques = Nothing)

			'Initialisations
			_IDTableau = monIDTableau
			_NoLigne = monNoLigne
			_NoColonne = monNoColonne
			_TitreX = monTitreX
			_TitreY = monTitreY
			_TitreXVisible = monTitreXVisible
			_TitreYVisible = monTitreYVisible
			_TailleX = maTailleX
			_TailleY = maTailleY
			_TypeCellule = monType
			_IDDonnee = monIDDonnee
			_IDQuestion = monIDQuestion
			_AfficheLibelle = monAfficheLibelle
			_AfficheAide = monAfficheAide
			_estGroupe = ligneGroupe
			' Nothing here means no display condition, which InsertSaisieCellules writes as SQL
			' NULL.
			conditionAffichage = maConditionAffichage

		End Sub

		' Fonction d'insertion d'un enregistrement dans la table SaisieCellule
		Public Function InsertSaisieCellules(NumeroTableau As Integer) As Integer

			' Receives the result of Bdd.ExecuteRequete unchanged, or -1 if any step of building
			' or running the statement throws.
			Dim Retour As Integer
			' Declared outside the Try so the Catch can log the statement as far as it had been
			' built when the exception occurred.
			Dim MaRequete As String = String.Empty

			Try

				' The argument overrides any IDTableau already set, so the object and the inserted
				' row always carry the same grid number.
				Me._IDTableau = NumeroTableau
				'La requete
				MaRequete = "INSERT INTO SaisieCellule ("

				' Sixteen columns, listed in exactly the order the VALUES part appends them from
				' the next block on; adding a column means adding its value at the same position.
				MaRequete &= "sac_IDTableau, "
				MaRequete &= "sac_NoLigne, "
				MaRequete &= "sac_NoColonne, "
				MaRequete &= "sac_TitreX, "
				MaRequete &= "sac_Titrey, "
				MaRequete &= "sac_TitreXVisible, "
				MaRequete &= "sac_TitreYVisible, "
				MaRequete &= "sac_TailleX, "
				MaRequete &= "sac_TailleY, "
				MaRequete &= "sac_Type, "
				MaRequete &= "sac_IDDonnee, "
				MaRequete &= "sac_IDQuestion, "
				MaRequete &= "sac_AfficheLibelle, "
				MaRequete &= "sac_AfficheAide, "
				MaRequete &= "sac_estGroupe, "
				MaRequete &= "sac_conditionAffichage"

				MaRequete &= ") VALUES ("

				' Integers are concatenated as they are, strings go through
				' Communs.DoubleLesQuotes and booleans through Communs.RenvoiBoolean, each value
				' preceded by a comma except the first.
				MaRequete &= Me._IDTableau
				MaRequete &= "," & Me._NoLigne
				MaRequete &= "," & Me._NoColonne
				MaRequete &= "," & Communs.DoubleLesQuotes(Me._TitreX)
				MaRequete &= "," & Communs.DoubleLesQuotes(Me._TitreY)
				MaRequete &= "," & Communs.RenvoiBoolean(Me._TitreXVisible)
				MaRequete &= "," & Communs.RenvoiBoolean(Me._TitreYVisible)
				MaRequete &= "," & Me._TailleX
				MaRequete &= "," & Me._TailleY
				' The enum is written as its integer so RetourneSaisieCellules can turn it back
				' with CType.
				MaRequete &= "," & CInt(Me._TypeCellule)
				MaRequete &= "," & Communs.DoubleLesQuotes(Me._IDDonnee)
				MaRequete &= "," & Communs.DoubleLesQuotes(Me._IDQuestion)
				MaRequete &= "," & Communs.RenvoiBoolean(Me._AfficheLibelle)
				MaRequete &= "," & Communs.RenvoiBoolean(Me._AfficheAide)
				MaRequete &= "," & Communs.RenvoiBoolean(Me._estGroupe)
				' The display condition is saved only as its codeRubrique; RetourneSaisieCellules
				' later reloads the full object by looking that code up again.
				If Me.conditionAffichage Is Nothing Then
					MaRequete &= ", NULL"
				Else
					MaRequete &= "," & Me.conditionAffichage.codeRubrique
				End If

				MaRequete &= ")"
				Retour = Bdd.ExecuteRequete(MaRequete, "", 30, True)

			Catch ex As Exception
				' Logs the exception together with the statement text, using the log-only mode.
				LoggingManager.LogException(ex, "SaisieCellule.insertSaisieCellule : " & MaRequete, LoggingManager.eTypeLogApplication.Log_Seul)
				Retour = -1
			End Try

			Return Retour
		End Function

		' Fonction de suppression d'un enregistrement dans la table SaisieCellule
		Public Shared Function DeleteSaisieCellules(ByVal MonIDTableau As Integer, Optional MonNoLigne As Integer = -1, Optional MonNoColonne As Integer = -1) As Integer

			' The grid number is always part of the filter, while row and column narrow it only
			' when greater than -1; for example (5) removes every cell of grid 5, (5, 2) only row
			' 2, and (5, -1, 3) only column 3.
			Try
				'La requete
				Dim MaRequete As String = "DELETE FROM SaisieCellule WHERE "
				MaRequete &= "sac_IDTableau = " & MonIDTableau

				If MonNoLigne > -1 Then
					MaRequete &= " AND sac_NoLigne = " & MonNoLigne
				End If

				If MonNoColonne > -1 Then
					MaRequete &= " AND sac_NoColonne = " & MonNoColonne
				End If

				' Returns whatever ObjGestionBD.ExecuteRequete reports for the delete.
				Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(MaRequete, "", 30, True)

			Catch ex As Exception
				LoggingManager.LogException(ex, "SaisieCellule.DeleteSaisieCellules", LoggingManager.eTypeLogApplication.Log_Seul)
				Return -1
			End Try

		End Function

		' Fonction qui renvoie la liste des SaisieCellule
		Public Shared Function listeSaisieCellules(Optional monIDTableau As Integer = -1, Optional monNoLigne As Integer = -1, Optional monNoColonne As Integer = -1) As DataTable

			' Filled by ExecuteSelect; only its first table is handed back.
			Dim ds As New DataSet()

			'La requete
			Dim MaRequete As String

			' Construction de la requete
			MaRequete = "SELECT * FROM SaisieCellule WHERE sac_IDTableau IS NOT NULL "

			' The always-true base condition lets each optional filter start with AND; (7, -1, 2)
			' gives "... IS NOT NULL  AND sac_IDTableau =7 AND sac_Nocolonne = 2". Unlike
			' DeleteSaisieCellules, any value other than exactly -1, including other negatives,
			' adds a filter.
			If monIDTableau <> -1 Then
				MaRequete &= " AND sac_IDTableau =" & monIDTableau
			End If

			If monNoLigne <> -1 Then
				MaRequete &= " AND sac_NoLigne = " & monNoLigne
			End If

			If monNoColonne <> -1 Then
				MaRequete &= " AND sac_Nocolonne = " & monNoColonne
			End If

			Try
				' ExecuteSelect fills ds under the table name "RechercheValeurs"; a False result
				' makes the function return Nothing.
				If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(MaRequete, ds, "RechercheValeurs", "", 30) = True Then

					' Callers get Nothing both when the query fails and when it produced no table,
					' so they must test for it before reading Rows.
					If ds.Tables.Count <> 0 Then
						Return ds.Tables(0)
					Else
						'Si pas de résultat, on revoie null
						Return Nothing
					End If

				Else
					Return Nothing
				End If
			Catch ex As Exception
				' The query text is logged with the exception before Nothing is returned.
				LoggingManager.LogException(ex, "listeSaisieCellules--> " & MaRequete, LoggingManager.eTypeLogApplication.Log_Seul)
				Return Nothing
			End Try

		End Function

		' Renvoie un objet SaisieCellule à partir de son Ligne dans la DB et de son ID
		Public Shared Function RetourneSaisieCellules(ByVal drSaisieCellule As DataRow) As SaisieCellule

			Dim MasaisieCelluleTemp As SaisieCellule

			Try
				' Starts from the constructor's defaults; every column below then overwrites its
				' property, with a fallback for NULL values.
				MasaisieCelluleTemp = New SaisieCellule(monIDTableau:=-1,
														monNoLigne:=-1,
														monNoColonne:=-1,
														monTitreX:="",
														monTitreY:="",
														monTitreXVisible:=True,
														monTitreYVisible:=True,
														maTailleX:=-1,
														maTailleY:=-1,
														monType:=DonneesRubriques.eTypeChoix.Vide,
														monIDDonnee:="",
														monIDQuestion:="",
														monAfficheLibelle:=False,
														monAfficheAide:=False,
														ligneGroupe:=False)

				' A missing row gives Nothing without logging anything.
				If Not (drSaisieCellule Is Nothing) Then

					If Not IsDBNull(drSaisieCellule("sac_IDTableau")) Then
						MasaisieCelluleTemp.IDTableau = drSaisieCellule("sac_IDTableau")
					Else
						MasaisieCelluleTemp.IDTableau = -1
					End If

					If Not IsDBNull(drSaisieCellule("sac_NoLigne")) Then
						MasaisieCelluleTemp.NoLigne = drSaisieCellule("sac_NoLigne")
					Else
						MasaisieCelluleTemp.NoLigne = -1
					End If

					If Not IsDBNull(drSaisieCellule("sac_NoColonne")) Then
						MasaisieCelluleTemp.NoColonne = drSaisieCellule("sac_NoColonne")
					Else
						MasaisieCelluleTemp.NoColonne = -1
					End If

					If Not IsDBNull(drSaisieCellule("sac_TitreX")) Then
						MasaisieCelluleTemp.TitreX = drSaisieCellule("sac_TitreX")
					Else
						MasaisieCelluleTemp.TitreX = String.Empty
					End If

					If Not IsDBNull(drSaisieCellule("sac_TitreY")) Then
						MasaisieCelluleTemp.TitreY = drSaisieCellule("sac_TitreY")
					Else
						MasaisieCelluleTemp.TitreY = String.Empty
					End If

					' Both title-visibility flags fall back to False on NULL, not to the
					' constructor's True.
					If Not IsDBNull(drSaisieCellule("sac_TitreXVisible")) Then
						MasaisieCelluleTemp.TitreXVisible = drSaisieCellule("sac_TitreXVisible")
					Else
						MasaisieCelluleTemp.TitreXVisible = False
					End If

					If Not IsDBNull(drSaisieCellule("sac_TitreYVisible")) Then
						MasaisieCelluleTemp.TitreYVisible = drSaisieCellule("sac_TitreYVisible")
					Else
						MasaisieCelluleTemp.TitreYVisible = False
					End If

					If Not IsDBNull(drSaisieCellule("sac_TailleX")) Then
						MasaisieCelluleTemp.TailleX = drSaisieCellule("sac_TailleX")
					Else
						MasaisieCelluleTemp.TailleX = -1
					End If

					If Not IsDBNull(drSaisieCellule("sac_TailleY")) Then
						MasaisieCelluleTemp.TailleY = drSaisieCellule("sac_TailleY")
					Else
						MasaisieCelluleTemp.TailleY = -1
					End If

					If Not IsDBNull(drSaisieCellule("sac_Type")) Then
						' The stored integer is cast to eTypeChoix without checking that it names
						' a defined member.
						MasaisieCelluleTemp.TypeCellule = CType(CInt(drSaisieCellule("sac_Type")), DonneesRubriques.eTypeChoix)
					Else
						MasaisieCelluleTemp.TypeCellule = DonneesRubriques.eTypeChoix.Vide
					End If

					If Not IsDBNull(drSaisieCellule("sac_IDDonnee")) Then
						MasaisieCelluleTemp.IDDonnee = drSaisieCellule("sac_IDDonnee")
					Else
						MasaisieCelluleTemp.IDDonnee = String.Empty
					End If

					If Not IsDBNull(drSaisieCellule("sac_IDQuestion")) Then
						MasaisieCelluleTemp.IDQuestion = drSaisieCellule("sac_IDQuestion")
					Else
						MasaisieCelluleTemp.IDQuestion = String.Empty
					End If

					If Not IsDBNull(drSaisieCellule("sac_AfficheLibelle")) Then
						MasaisieCelluleTemp.AfficheLibelle = drSaisieCellule("sac_AfficheLibelle")
					Else
						MasaisieCelluleTemp.AfficheLibelle = False
					End If

					If Not IsDBNull(drSaisieCellule("sac_AfficheAide")) Then
						MasaisieCelluleTemp.AfficheAide = (CInt(drSaisieCellule("sac_AfficheAide")) <> 0)
					Else
						MasaisieCelluleTemp.AfficheAide = False
					End If

					If Not IsDBNull(drSaisieCellule("sac_estGroupe")) Then
						MasaisieCelluleTemp.estGroupe = drSaisieCellule("sac_estGroupe")
					Else
						MasaisieCelluleTemp.estGroupe = False
					End If

					' The condition is reloaded only when the column holds a number;
					' CStr(CInt(...)) turns a stored 12 into the code "12", which ListeRubrique
					' searches with both type arguments set to Rubrique.
					If Not IsDBNull(drSaisieCellule("sac_conditionAffichage")) AndAlso IsNumeric(drSaisieCellule("sac_conditionAffichage")) Then
						Dim TabMaRubrique As ArrayList

						TabMaRubrique = DonneesRubriques.ListeRubrique(CStr(CInt(drSaisieCellule("sac_conditionAffichage"))), Nothing, Nothing, Nothing, 0, 0, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Rubrique, -1, DateTime.MinValue, False, Nothing)

						' Only the first match is used; no match leaves the cell without a
						' condition, just as a NULL column does.
						If TabMaRubrique IsNot Nothing AndAlso TabMaRubrique.Count > 0 Then
							MasaisieCelluleTemp.conditionAffichage = CType(TabMaRubrique(0), DonneesRubriques)
						Else
							MasaisieCelluleTemp.conditionAffichage = Nothing
						End If
					Else
						MasaisieCelluleTemp.conditionAffichage = Nothing
					End If

					Return MasaisieCelluleTemp
				Else
					Return Nothing
				End If

			Catch ex As Exception
				' A missing column or a value that cannot be converted to its property type ends
				' here, is logged, and the whole row yields Nothing.
				LoggingManager.LogException(ex, "RetourneSaisieCellules", LoggingManager.eTypeLogApplication.Log_Seul)
				Return Nothing
			End Try

		End Function

		' Fonction qui renvoie un tableau des saisieCellules pour un tableau donné ID sous forme de tableau
		Public Shared Function TableauSaisieCellules(ByVal monIDTableau As Integer) As ArrayList

			Dim TabSaisieCellules As ArrayList
			Dim drSaisieCellule As DataTable
			Dim MaSaisieCellule As SaisieCellule

			Try
				TabSaisieCellules = New ArrayList
				' Fetches every row of the grid with no row or column filter; passing -1 as the
				' grid number would therefore load cells of all grids.
				drSaisieCellule = listeSaisieCellules(monIDTableau, -1, -1)

				' A failed query returns Nothing, while a query that finds no rows returns an
				' empty ArrayList, so callers can tell the two apart.
				If drSaisieCellule IsNot Nothing Then
					If drSaisieCellule.Rows.Count > 0 Then

						For Each dongle As DataRow In drSaisieCellule.Rows
							MaSaisieCellule = RetourneSaisieCellules(dongle)
							' Rows that RetourneSaisieCellules could not convert are skipped, so
							' the list can hold fewer cells than the query returned.
							If MaSaisieCellule IsNot Nothing Then TabSaisieCellules.Add(MaSaisieCellule)
						Next

					End If
				Else
					Return Nothing
				End If

				Return TabSaisieCellules

			Catch ex As Exception
				' Any exception while building the list is logged and the caller receives Nothing
				' instead of a partial list.
				LoggingManager.LogException(ex, "TableauSaisieCellules", LoggingManager.eTypeLogApplication.Log_Seul)
				Return Nothing
			End Try

		End Function

	End Class

End Namespace
