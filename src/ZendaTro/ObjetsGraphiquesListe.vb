' Holds the graphic objects of one scenario in a dictionary keyed by integer code, offers lookup
' and navigation along their links, and writes the whole set to the database. Objects are chained
' through ObjetSuivant and ObjetPrecedent with "Flèche" objects between the others, so the
' "HorsFleches" navigation crosses one arrow per step, and ObtenirSimulationMere repeats the
' backward step until it reaches a "Simulation" or "Logiciel" object. Insert and Update both send
' every object through its own Insert and then add rows for list-question display conditions,
' attached fiches and tab screens. Update first clears the scenario's rows through the shared
' Delete before rewriting them. Option Compare Text makes every string comparison here
' case-insensitive, including all the Type checks.
Option Compare Text

Imports ZendaTro.Welvovo.Core

''' ********************************************************************************************'
''' <summary>
''' Collection des objets graphiques d'un scénario (simulations, questions, onglets, flèches...)
''' </summary>
''' ********************************************************************************************'
Public Class ObjetsGraphiquesListe

#Region "Propriétés"
  ''' <summary>
  ''' Collection de tous les objets graphiques
  ''' </summary>
  ''' <returns></returns>
  Public ReadOnly Property Liste As Dictionary(Of Integer, ObjetGraphique)
    Get
      ' Returns the live dictionary rather than a copy, so entries added through it skip the
      ' duplicate-key message shown by Ajouter.
      Return _listeObjetsGraphiques
    End Get
  End Property
#End Region

#Region "Variables locales"
  ''' <summary>
  ''' Collection de tous les Objets graphiques
  ''' </summary>
  ''' <remarks></remarks>
  Private _listeObjetsGraphiques As Dictionary(Of Integer, ObjetGraphique)
#End Region

#Region "Constructeurs"

  ''' <summary>
  ''' Initialisation de la collection des tous les objets graphiques
  ''' </summary>
  Sub New()
    ' Created once here and only emptied by Clear afterwards, so every other member can use it
    ' without a null check.
    _listeObjetsGraphiques = New Dictionary(Of Integer, ObjetGraphique)
  End Sub

#End Region

#Region "Fonctions"

  ''' <summary>
  ''' Ajouter un objet graphique à la liste des objets graphiques.
  ''' </summary>
  ''' <param name="key">Index de SImulationBloc.</param>
  ''' <param name="obj">Objet de la classe ?.</param>
  ''' <returns>Retourne "True" si l'ajout a réussi, "False" sinon</returns>
  ''' <remarks></remarks>
  Public Function Ajouter(ByVal key As Integer, ByVal obj As ObjetGraphique) As Boolean
    ' Dictionary.Add throws ArgumentException when the key is already present; the object already
    ' stored is kept, a message box is shown and False is returned.
    Try
      _listeObjetsGraphiques.Add(key, obj)
      Return True
    Catch ex As ArgumentException
      Communs.MessageBoxONYX("ObjetsGraphiquesListe.Ajouter : clé existante !", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Supprime un objet graphique de la liste des objets graphiques.
  ''' </summary>
  ''' <param name="key">Index de SImulationBloc.</param>
  Public Sub Supprimer(ByVal key As Integer)
    Try
      ' Removing a code that is not in the dictionary just returns False from Remove, so an absent
      ' key is ignored without any message.
      _listeObjetsGraphiques.Remove(key)
    Catch ex As Exception
      Communs.MessageBoxONYX("ObjetsGraphiquesListe.Supprimer", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Try
  End Sub

  ''' <summary>
  ''' Retourne le nombre d'objets graphiques
  ''' </summary>
  ''' <returns>Integer</returns>
  ''' <remarks></remarks>
  Public Function Count() As Integer
    ' Counts entries of every type, arrows included; Insert and Update compare their totals
    ' against this count.
    Return _listeObjetsGraphiques.Count
  End Function

  ''' <summary>
  ''' Supprimer tous les objets graphiques
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Clear()
    ' Only empties the dictionary; database rows are untouched until Delete runs.
    _listeObjetsGraphiques.Clear()
  End Sub

  ''' <summary>
  ''' Vérifie si l'objet graphique spécifié existe dans la collection
  ''' </summary>
  ''' <param name="key">Index de ObjetGraphique.</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function Contient(Optional ByVal key As Integer = Nothing, Optional ByVal obj As ObjetGraphique = Nothing) As Boolean
    ' For an Integer parameter, Nothing is 0, so only a non-zero key is looked up; Contient(0,
    ' obj) falls through to the value search, and with neither argument given the result is False.
    If key <> Nothing Then
      Return _listeObjetsGraphiques.ContainsKey(key)
    ElseIf Not obj Is Nothing Then
      ' ContainsValue scans every stored object one by one, so this branch costs time in
      ' proportion to the collection size.
      Return _listeObjetsGraphiques.ContainsValue(obj)
    Else
      Return False
    End If
  End Function


  ''' <summary>
  ''' Retourne un objet grahique de la liste des objets graphiques.
  ''' </summary>
  ''' <param name="key">Index de ObjetGraphique.</param>
  ''' <returns>ObjetGraphique</returns>
  Public Function GetObjetGraphique(ByVal key As Integer) As ObjetGraphique
    ' Testing ContainsKey first avoids the KeyNotFoundException that Item throws; a missing code
    ' yields Nothing, which the navigation methods treat as the end of the chain.
    If _listeObjetsGraphiques.ContainsKey(key) Then
      Return _listeObjetsGraphiques.Item(key)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Retourne l'objet graphique suivant de la liste des objets graphiques.
  ''' </summary>
  ''' <param name="obj">ObjetGraphique</param>
  ''' <returns>ObjetGraphique</returns>
  Public Function ObtenirObjetGraphiqueSuivantHorsFleches(obj As ObjetGraphique) As ObjetGraphique
    ' For a non-arrow object, its successor is taken as an arrow and looked up by code in this
    ' dictionary, so the arrow must be stored here and not merely linked; the arrow's own
    ' successor is returned. Example: Question A, then Flèche F, then Question B gives B for A.
    If obj.Type <> "Flèche" AndAlso obj.ObjetSuivant IsNot Nothing Then
      Dim flecheSuivante = GetObjetGraphique(obj.ObjetSuivant.Code)
      If flecheSuivante IsNot Nothing Then
        Return flecheSuivante.ObjetSuivant
      Else
        Return Nothing
      End If
    ElseIf obj.Type = "Flèche" Then
      ' An arrow already points straight at the next real object, so one step is enough.
      Return obj.ObjetSuivant
    Else
      ' Reached only by a non-arrow object with no successor.
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' Retourne l'objet graphique précédent de la liste des objets graphiques.
  ''' </summary>
  ''' <param name="obj">ObjetGraphique</param>
  ''' <returns>ObjetGraphique</returns>
  Public Function ObtenirObjetGraphiquePrecedentHorsFleches(obj As ObjetGraphique) As ObjetGraphique
    ' Starts as Nothing so every branch that finds no predecessor returns Nothing.
    Dim objetGrapique As ObjetGraphique = Nothing
    If obj.Type <> "Flèche" Then
      Dim flechePrecedente As ObjetGraphique = Nothing
      ' Non-arrow objects are not followed through their own ObjetPrecedent; the arrow pointing at
      ' them is found by scanning the collection. Example: for B in A, F, B the scan finds F and
      ' F.ObjetPrecedent gives A.
      flechePrecedente = ObtenirFlechePrecedente(obj.Code)
      If flechePrecedente IsNot Nothing AndAlso flechePrecedente.ObjetPrecedent IsNot Nothing Then
        objetGrapique = flechePrecedente.ObjetPrecedent
      End If
    ElseIf obj.Type = "Flèche" Then
      ' An arrow's predecessor is the real object before it, so no search is needed.
      If obj.ObjetPrecedent IsNot Nothing Then
        objetGrapique = obj.ObjetPrecedent
      End If
    End If

    Return objetGrapique
  End Function

  ''' <summary>
  ''' Retourne la flèche ayant comme flèche suivante l'objet spécifié de la liste des objets graphiques.
  ''' </summary>
  ''' <param name="codeObjetSuivant">INteger</param>
  ''' <returns>ObjetGraphique</returns>
  Private Function ObtenirFlechePrecedente(ByVal codeObjetSuivant As Integer) As ObjetGraphique
    ' Linear scan in dictionary enumeration order; if several arrows point to the same code, only
    ' the first one met is returned.
    For Each itemObjGraph In Me.Liste.Values
      If itemObjGraph.Type = "Flèche" AndAlso itemObjGraph.ObjetSuivant IsNot Nothing AndAlso itemObjGraph.ObjetSuivant.Code = codeObjetSuivant Then
        Return itemObjGraph
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Retourne la simulation mère d'un objet graphique de la liste des objets graphiques.
  ''' </summary>
  ''' <param name="ObjetCourant">ObjetGraphique</param>
  ''' <returns>ObjetGraphique</returns>
  ''' <remarks></remarks>
  Public Function ObtenirSimulationMere(ByVal ObjetCourant As ObjetGraphique) As ObjetGraphique
    ' The walk begins at the predecessor, so the starting object itself is never returned, even
    ' when it is a Simulation.
    ObjetCourant = ObtenirObjetGraphiquePrecedentHorsFleches(ObjetCourant)
    If ObjetCourant IsNot Nothing Then
      ' Stops at the first Simulation or Logiciel met, or when a step finds no predecessor; there
      ' is no step limit, so the loop ends only through one of these conditions.
      Do Until ObjetCourant Is Nothing OrElse ObjetCourant.Type = "Simulation" OrElse ObjetCourant.Type = "Logiciel"
        ObjetCourant = ObtenirObjetGraphiquePrecedentHorsFleches(ObjetCourant)
      Loop
      ' Stopping on a "Logiciel" object counts as having no parent simulation, so Nothing is
      ' returned in that case.
      If ObjetCourant IsNot Nothing AndAlso ObjetCourant.Type = "Simulation" Then
        Return ObjetCourant
      Else
        Return Nothing
      End If
    Else
      Return Nothing
    End If

  End Function

  ''' <summary>
  ''' When codescenario is given, objects whose CodeScenario is empty or "-1" receive it before
  ''' being written, so their child rows carry the same code. The result is True only if the summed
  ''' results of the objects' own Insert calls equal the object count: three objects each returning
  ''' 1 give 3 = 3 and True.
  ''' </summary>
  Public Function Insert(Optional codescenario As String = Nothing) As Boolean
    Dim compteur As Integer = 0
    Dim dict As IDictionaryEnumerator
    Dim itemObjGraph As ObjetGraphique
    Dim itemListeCond As IDictionaryEnumerator
    Dim maRequete As String = String.Empty

    dict = Me._listeObjetsGraphiques.GetEnumerator

    ' An empty collection shows a message and counts as success without touching the database.
    If Me._listeObjetsGraphiques.Count = 0 Then
      Communs.MessageBoxONYX("La HashTable est vide", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
      Return True
    End If


    Try
      ' The dictionary is enumerated directly, so adding or removing objects during the loop would
      ' make MoveNext throw, which the outer catch turns into False.
      While dict.MoveNext
        itemObjGraph = dict.Value

        ' True when a scenario code was passed in.
        If codescenario Is Nothing = False Then
          If String.IsNullOrEmpty(itemObjGraph.CodeScenario) OrElse itemObjGraph.CodeScenario = "-1" Then
            itemObjGraph.CodeScenario = codescenario
          End If
        End If

        ' The object's own row is written first, then its dependent rows, all in one pass per
        ' object.
        compteur += itemObjGraph.Insert()

        ' Insertion des liens d'auto affichage des questions "liste"

        Try
          ' Only list questions with a positive CodeListe get condition rows; the cast assumes
          ' such objects are Question instances, and an InvalidCastException here is logged and
          ' returns False.
          If itemObjGraph.Type = "QuestionListe" AndAlso CType(itemObjGraph, Question).CodeListe > 0 Then
            itemListeCond = CType(itemObjGraph, Question).ListeConditionsAffichages.GetEnumerator()
            If CType(itemObjGraph, Question).ListeConditionsAffichages.Count <> 0 Then
              ' Each entry of ListeConditionsAffichages becomes one row: its key goes to
              ' orl_codeReponseListe and its value to orl_conditionAffichage, both converted with
              ' CInt.
              While itemListeCond.MoveNext()
                maRequete = String.Empty
                maRequete = maRequete & "INSERT INTO ObjGraphiquesReponseListes ("
                maRequete = maRequete & "orl_codeObjGraphique, "
                maRequete = maRequete & "orl_codeScenario, "
                maRequete = maRequete & "orl_codeListe, "
                maRequete = maRequete & "orl_codeReponseListe, "
                maRequete = maRequete & "orl_conditionAffichage "
                maRequete = maRequete & ") VALUES ("
                maRequete &= itemObjGraph.Code & ", "
                ' Numeric codes are concatenated as they are, while string codes go through
                ' Communs.DoubleLesQuotes before being placed in the statement text.
                maRequete = maRequete & Communs.DoubleLesQuotes(itemObjGraph.CodeScenario) & ", "
                maRequete = maRequete & CStr(CType(itemObjGraph, Question).CodeListe) & ", "
                maRequete = maRequete & CStr(CInt(itemListeCond.Key)) & ", "
                maRequete = maRequete & CStr(CInt(itemListeCond.Value))
                maRequete = maRequete & ")"
                ' A result of -1 from ExecuteRequete is treated as failure and ends the whole
                ' Insert at once; rows already written for earlier objects are not undone here.
                If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
                  Return (False)
                End If
              End While
            End If
          End If
        Catch ex As Exception
          ' The statement being built is included in the log so the failing row can be identified.
          LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Insert(ObjGraphiquesReponseListes) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
          Return False
        End Try


        ' Insertion ça concerne la liste des fiches
        For Each ficheCourante As Fiche In itemObjGraph.ListeFiches

          ' One ObjGraphiqueFiches row per fiche attached to the object; an empty ListeFiches
          ' writes nothing.
          maRequete = String.Empty

          Try


            maRequete = "INSERT INTO ObjGraphiqueFiches ("
            maRequete = maRequete & " of_codeObjetGraphique,"
            maRequete = maRequete & " of_codeFiche,"
            maRequete = maRequete & " of_typeFiche,"
            maRequete = maRequete & " of_codeScenario"
            maRequete = maRequete & ", of_typeIcone"
            maRequete = maRequete & ") VALUES ("

            maRequete &= itemObjGraph.Code & ", "
            maRequete = maRequete & Communs.DoubleLesQuotes(ficheCourante.Code) & ", "
            ' Fiche type and icon type are stored as integers through CInt.
            maRequete = maRequete & CInt(ficheCourante.Type) & ", "
            maRequete &= Communs.DoubleLesQuotes(itemObjGraph.CodeScenario)
            maRequete &= ", " & CInt(ficheCourante.TypeIcone)
            maRequete &= ")"

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
              Return False
            End If
          Catch ex As Exception
            LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Insert(ObjGraphiqueFiches) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
          End Try


        Next


        Try
          ' Screen order restarts at 0 for every tab; three screens in ListeEcrans get ogs_ordre
          ' 0, 1 and 2 in list order.
          Dim numOrdre As Integer = 0
          If itemObjGraph.Type = "Onglet" Then
            Dim Onglet As Onglets = CType(itemObjGraph, Onglets)
            For Each ecran As Scenario In Onglet.ListeEcrans
              maRequete = String.Empty
              maRequete += "INSERT INTO ObjGraphiquesScenario ("
              maRequete += "ogs_codeOnglet, "
              maRequete += "ogs_codeOngletScenario, "
              maRequete += "ogs_codeEcran, "
              maRequete += "ogs_ordre"
              maRequete += ") VALUES ("
              ' The tab code and the tab's own scenario code identify the tab, and the screen's
              ' CodeScenario identifies the linked screen.
              maRequete += Communs.DoubleLesQuotes(Onglet.Code) & ", "
              maRequete += Communs.DoubleLesQuotes(Onglet.CodeScenario) & ", "
              maRequete += Communs.DoubleLesQuotes(ecran.CodeScenario) & ", "
              maRequete += CStr(numOrdre)
              maRequete += ")"
              If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
                Return False
              End If
              numOrdre += 1
            Next

          End If
        Catch ex As Exception
          LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Insert(ObjGraphiquesReponseListes) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
          Return False
        End Try

      End While

      ' Compares the sum of the Insert results against the number of stored objects, not the
      ' number of rows written.
      If compteur = Me._listeObjetsGraphiques.Count Then
        ' Tout s'est bien passé
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      ' Catches anything outside the inner blocks, such as an object's own Insert throwing, and
      ' reports it as failure.
      LoggingManager.LogException(ex, "ObjetsGraphiquesListe.Insert", LoggingManager.eTypeLogApplication.Log_Seul)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Rewrites the scenario: the first object supplies the scenario code, Delete removes all of that
  ''' scenario's rows, then every object is written again the same way as in Insert, but without
  ''' filling missing scenario codes. The first object is handled separately so that the delete runs
  ''' once, after the code is known and before any row is written.
  ''' </summary>
  Public Function Update() As Boolean

    ' Starts at the Integer default of 0.
    Dim compteur As Integer
    Dim dict As IDictionaryEnumerator = Me._listeObjetsGraphiques.GetEnumerator
    Dim itemObjGraph As ObjetGraphique
    Dim maRequete As String = String.Empty
    Dim itemListeCond As IDictionaryEnumerator


    Try
      ' Moves the shared enumerator onto the first entry; the Do While loop further down continues
      ' from this position.
      dict.MoveNext()
      itemObjGraph = dict.Value
      Dim codescenario As String
      Try
        codescenario = itemObjGraph.CodeScenario
      Catch ex As Exception
        ' If reading CodeScenario throws, the object stored under key 1 is used instead and must
        ' be a Scenario; a missing key or a failed cast is caught by the outer handler and returns
        ' False.
        codescenario = CType(Me._listeObjetsGraphiques(1), Scenario).CodeScenario
      End Try
      ' Delete returns -1 if any of its four statements fails; any other value lets the rewrite go
      ' on.
      If Delete(codescenario) <> -1 Then
        compteur += itemObjGraph.Insert()
      Else
        Return False
      End If

      ' Insertion des liens d'auto affichage des questions "liste"


      Try
        ' Same condition rows as in Insert, written for the first object only.
        If itemObjGraph.Type = "QuestionListe" AndAlso CType(itemObjGraph, Question).CodeListe > 0 Then

          itemListeCond = CType(itemObjGraph, Question).ListeConditionsAffichages.GetEnumerator()
          If CType(itemObjGraph, Question).ListeConditionsAffichages.Count <> 0 Then
            While itemListeCond.MoveNext()
              maRequete = String.Empty
              maRequete = maRequete & "INSERT INTO ObjGraphiquesReponseListes ("
              maRequete = maRequete & "orl_codeObjGraphique, "
              maRequete = maRequete & "orl_codeScenario, "
              maRequete = maRequete & "orl_codeListe, "
              maRequete = maRequete & "orl_codeReponseListe, "
              maRequete = maRequete & "orl_conditionAffichage "
              maRequete = maRequete & ") VALUES ("
              maRequete &= itemObjGraph.Code & ", "
              maRequete = maRequete & Communs.DoubleLesQuotes(itemObjGraph.CodeScenario) & ", "
              maRequete = maRequete & CStr(CType(itemObjGraph, Question).CodeListe) & ", "
              maRequete = maRequete & CStr(CInt(itemListeCond.Key)) & ", "
              maRequete = maRequete & CStr(CInt(itemListeCond.Value))
              maRequete = maRequete & ")"
              If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
                Return False
              End If
            End While
          End If

        End If
      Catch ex As Exception
        LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Update(ObjGraphiquesReponseListes) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
        Return False
      End Try

      ' Insertion ça concerne la liste des fiches
      For Each ficheCourante As Fiche In itemObjGraph.ListeFiches
        maRequete = String.Empty
        Try
          maRequete = "INSERT INTO ObjGraphiqueFiches ("
          maRequete = maRequete & " of_codeObjetGraphique,"
          maRequete = maRequete & " of_codeFiche,"
          maRequete = maRequete & " of_typeFiche,"
          maRequete = maRequete & " of_codeScenario"
          maRequete = maRequete & ", of_typeIcone"
          maRequete = maRequete & ") VALUES ("
          maRequete &= itemObjGraph.Code & ", "
          maRequete = maRequete & Communs.DoubleLesQuotes(ficheCourante.Code) & ", "
          maRequete = maRequete & CInt(ficheCourante.Type) & ", "
          maRequete &= Communs.DoubleLesQuotes(itemObjGraph.CodeScenario)
          maRequete &= ", " & CInt(ficheCourante.TypeIcone)
          maRequete &= ")"

          If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
            Return False
          End If
        Catch ex As Exception
          LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Update(ObjGraphiqueFiches) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
          Return False
        End Try

      Next

      Try
        If itemObjGraph.Type = "Onglet" Then
          Dim Onglet As Onglets = CType(itemObjGraph, Onglets)
          ' Order numbering restarts at 0 for this tab, as in Insert.
          Dim numOrdre As Integer = 0
          For Each ecran As Scenario In Onglet.ListeEcrans
            maRequete = String.Empty
            maRequete += "INSERT INTO ObjGraphiquesScenario ("
            maRequete += "ogs_codeOnglet, "
            maRequete += "ogs_codeOngletScenario, "
            maRequete += "ogs_codeEcran, "
            maRequete += "ogs_ordre"
            maRequete += ") VALUES ("
            maRequete += Communs.DoubleLesQuotes(Onglet.Code) & ", "
            maRequete += Communs.DoubleLesQuotes(Onglet.CodeScenario) & ", "
            maRequete += Communs.DoubleLesQuotes(ecran.CodeScenario) & ", "
            maRequete += CStr(numOrdre)
            maRequete += ")"
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
              Return False
            End If
            numOrdre += 1
          Next
        End If
      Catch ex As Exception
        LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Update(ObjGraphiquesScenario) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
        Return False
      End Try

      ' Continues from the enumerator's current position, so the first object, already written
      ' above, is not written twice.
      Do While dict.MoveNext
        itemObjGraph = dict.Value
        ' No scenario code is filled in here, so each object keeps the CodeScenario it already
        ' has.
        compteur += itemObjGraph.Insert()

        ' Insertion des liens d'auto affichage des questions "liste"

        Try
          ' Same condition rows as for the first object.
          If itemObjGraph.Type = "QuestionListe" AndAlso CType(itemObjGraph, Question).CodeListe > 0 Then
            itemListeCond = CType(itemObjGraph, Question).ListeConditionsAffichages.GetEnumerator()
            If CType(itemObjGraph, Question).ListeConditionsAffichages.Count <> 0 Then
              While itemListeCond.MoveNext()
                maRequete = String.Empty
                maRequete = maRequete & "INSERT INTO ObjGraphiquesReponseListes ("
                maRequete = maRequete & "orl_codeObjGraphique, "
                maRequete = maRequete & "orl_codeScenario, "
                maRequete = maRequete & "orl_codeListe, "
                maRequete = maRequete & "orl_codeReponseListe, "
                maRequete = maRequete & "orl_conditionAffichage "
                maRequete = maRequete & ") VALUES ("
                maRequete &= itemObjGraph.Code & ", "
                maRequete = maRequete & Communs.DoubleLesQuotes(itemObjGraph.CodeScenario) & ", "
                maRequete = maRequete & CStr(CType(itemObjGraph, Question).CodeListe) & ", "
                maRequete = maRequete & CStr(CInt(itemListeCond.Key)) & ", "
                maRequete = maRequete & CStr(CInt(itemListeCond.Value))
                maRequete = maRequete & ")"
                If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
                  Return False
                End If
              End While
            End If
          End If
        Catch ex As Exception
          LoggingManager.LogException(ex, $"ObjetGraphiquesListe.update(ObjGraphiquesReponseListes) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
          Return False
        End Try

        ' Insertion ça concerne la liste des fiches
        For Each ficheCourante As Fiche In itemObjGraph.ListeFiches
          maRequete = String.Empty
          Try
            maRequete = "INSERT INTO ObjGraphiqueFiches ("
            maRequete = maRequete & " of_codeObjetGraphique,"
            maRequete = maRequete & " of_codeFiche,"
            maRequete = maRequete & " of_typeFiche,"
            maRequete = maRequete & " of_codeScenario"
            maRequete = maRequete & ", of_typeIcone"
            maRequete = maRequete & ") VALUES ("
            maRequete &= itemObjGraph.Code & ", "
            maRequete = maRequete & Communs.DoubleLesQuotes(ficheCourante.Code) & ", "
            maRequete = maRequete & CInt(ficheCourante.Type) & ", "
            maRequete &= Communs.DoubleLesQuotes(itemObjGraph.CodeScenario)
            maRequete &= ", " & CInt(ficheCourante.TypeIcone)
            maRequete &= ")"


            If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
              Return False
            End If
          Catch ex As Exception
            LoggingManager.LogException(ex, $"ObjetGraphiquesListe.update(ObjGraphiqueFiches) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
          End Try

        Next

        Try
          If itemObjGraph.Type = "Onglet" Then
            Dim Onglet As Onglets = CType(itemObjGraph, Onglets)
            ' Order numbering restarts at 0 for each tab.
            Dim numOrdre As Integer = 0
            For Each ecran As Scenario In Onglet.ListeEcrans
              maRequete = String.Empty
              maRequete += "INSERT INTO ObjGraphiquesScenario ("
              maRequete += "ogs_codeOnglet, "
              maRequete += "ogs_codeOngletScenario, "
              maRequete += "ogs_codeEcran, "
              maRequete += "ogs_ordre"
              maRequete += ") VALUES ("
              maRequete += Communs.DoubleLesQuotes(Onglet.Code) & ", "
              maRequete += Communs.DoubleLesQuotes(Onglet.CodeScenario) & ", "
              maRequete += Communs.DoubleLesQuotes(ecran.CodeScenario) & ", "
              maRequete += CStr(numOrdre)
              maRequete += ")"
              If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
                Return False
              End If
              numOrdre += 1
            Next

          End If
        Catch ex As Exception
          LoggingManager.LogException(ex, $"ObjetGraphiquesListe.Insert(ObjGraphiquesReponseListes) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
          Return False
        End Try

      Loop

      ' The first object's result is included in compteur, so the total covers every stored
      ' object.
      If compteur = Me._listeObjetsGraphiques.Count Then
        ' Tout s'est bien passé
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      LoggingManager.LogException(ex, "ObjetsGraphiquesListe.Update", LoggingManager.eTypeLogApplication.Log_Seul)
      Return False
    End Try

  End Function


  ''' <summary>
  ''' Removes the scenario's dependent rows before its ObjGraphiques rows: fiches, list-question
  ''' conditions, tab screens, then the objects. Any failure returns -1 at once and skips the later
  ''' deletes; otherwise the result of the final statement is returned.
  ''' </summary>
  Public Shared Function Delete(ByVal codeScenario As String) As Integer

    Dim maRequete As String

    maRequete = "DELETE FROM ObjGraphiqueFiches WHERE of_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
    Try
      If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
        Return -1
      End If
    Catch ex As Exception
      LoggingManager.LogException(ex, $"ObjetsGraphiquesListe.Delete(ObjGraphiqueFiches) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
      Return -1
    End Try


    Try
      maRequete = "DELETE FROM ObjGraphiquesReponseListes WHERE "
      maRequete &= " orl_codeScenario= " & Communs.DoubleLesQuotes(codeScenario)

      If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
        Return -1
      End If
    Catch ex As Exception
      LoggingManager.LogException(ex, $"ObjetsGraphiquesListe.Delete(ObjGraphiquesReponseListes) : {maRequete}", LoggingManager.eTypeLogApplication.Log_Seul)
      Return -1
    End Try

    ' Tab-screen links are matched on the tab's scenario code, so links from other scenarios that
    ' point to this scenario as a screen are kept.
    maRequete = "DELETE FROM ObjGraphiquesScenario WHERE ogs_codeOngletScenario = " & Communs.DoubleLesQuotes(codeScenario)
    Try
      If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True) = -1 Then
        Return -1
      End If
    Catch ex As Exception
      LoggingManager.LogException(ex, "ObjetsGraphiquesListe.Delete : " & maRequete, LoggingManager.eTypeLogApplication.Log_Seul)
      Return -1
    End Try


    maRequete = "DELETE FROM ObjGraphiques WHERE og_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)
    Try

      ' The raw result of ExecuteRequete is returned, so any value other than -1, zero included,
      ' counts as success in Update.
      Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(maRequete, "", 30, True)
    Catch ex As Exception
      LoggingManager.LogException(ex, "ObjetsGraphiquesListe.Delete : " & maRequete, LoggingManager.eTypeLogApplication.Log_Seul)
      Return -1
    End Try
  End Function

#End Region

End Class
