' Holds a scenario's own data on top of its inherited graphic-object data, and keeps it in step
' with the Scenarii table and the ScenarioSousTranches link table. Instance methods write the
' current object: insert, update, or delete it along with its links. Shared methods build SQL
' text, run it through the shared database manager, and map the rows back into Scenario objects or
' subclasses of it. String setters trim their input and cut it to the column's length, so values
' loaded from rows or passed to constructors follow the same limits. Option Compare Text makes
' string = and <> case-insensitive, and under it a Nothing string compares equal to an empty one.
Option Compare Text

Imports ZendaTro.Welvovo.Core

Public Class Scenario
    Inherits ObjetGraphique

    Private _fichierVisio As String
    Private _dateCreation As Date
    Private _dateModification As Date
    Private _utilisateurCreation As String
    Private _utilisateurModification As String
    Private _actif As Boolean
    ''' <summary>
    ''' Integer sous-tranche codes. Insert and update copy each one into ScenarioSousTranches, so
    ''' every element must convert to Integer.
    ''' </summary>
    Private _sousTranches As ArrayList
    Private _principal As Boolean
    Private _sortie As Boolean
    Private _libelleCourt As String
    Private _estDynamique As Boolean
    ''' <summary>
    ''' Stored in sc_typescenario as its numeric value.
    ''' </summary>
    Private _typescenario As eTypeScenario


    Public Property FichierVisio As String
        Get
            Return _fichierVisio
        End Get
        Set(value As String)
            ' Nothing becomes String.Empty, so the SQL builders never concatenate a null string.
            If value Is Nothing Then
                _fichierVisio = String.Empty
            Else
                ' The value is trimmed first, then cut to 200 characters: a 250-character value
                ' keeps only its first 200 trimmed characters.
                If value.Trim.Length <= 200 Then
                    _fichierVisio = value.Trim
                Else
                    _fichierVisio = value.Trim.Substring(0, 200)
                End If
            End If
        End Set
    End Property
    Public Property DateCreation As Date
        Get
            Return _dateCreation
        End Get
        Set(value As Date)
            ' A default Date, such as the one produced when the parameterless constructors pass
            ' Nothing, is kept as the default Date.
            If value <> New Date Then
                _dateCreation = value
            Else
                _dateCreation = New Date
            End If
        End Set
    End Property
    Public Property DateModification As Date
        Get
            Return _dateModification
        End Get
        Set(value As Date)
            ' Same handling as DateCreation: any value is kept, and the default Date stays the
            ' default Date.
            If value <> New Date Then
                _dateModification = value
            Else
                _dateModification = New Date
            End If
        End Set
    End Property
    Public Property UtilisateurCreation As String
        Get
            Return _utilisateurCreation
        End Get
        Set(value As String)
            ' Same rule as FichierVisio with a 20-character limit, so "  abc  " is stored as
            ' "abc".
            If value Is Nothing Then
                _utilisateurCreation = String.Empty
            Else
                If value.Trim.Length <= 20 Then
                    _utilisateurCreation = value.Trim
                Else
                    _utilisateurCreation = value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property
    Public Property UtilisateurModification As String
        Get
            Return _utilisateurModification
        End Get
        Set(value As String)
            ' Same 20-character trim-and-cut rule as UtilisateurCreation.
            If value Is Nothing Then
                _utilisateurModification = String.Empty
            Else
                If value.Trim.Length <= 20 Then
                    _utilisateurModification = value.Trim
                Else
                    _utilisateurModification = value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property
    Public Property Actif As Boolean
        Get
            Return _actif
        End Get
        Set(value As Boolean)
            _actif = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the caller's list itself and accepts Nothing. The constructor always
    ''' starts with an empty list.
    ''' </summary>
    Public Property SousTranches() As ArrayList
        Get
            Return _sousTranches
        End Get
        Set(value As ArrayList)
            _sousTranches = value
        End Set
    End Property
    Public Property Principal() As Boolean
        Get
            Return _principal
        End Get
        Set(value As Boolean)
            _principal = value
        End Set
    End Property
    Public Property Sortie() As Boolean
        Get
            Return _sortie
        End Get
        Set(value As Boolean)
            _sortie = value
        End Set
    End Property
    Public Property LibelleCourt As String
        Get
            Return _libelleCourt
        End Get
        Set(value As String)
            If value Is Nothing Then
                _libelleCourt = String.Empty
            Else
                ' A 40-character cap after trimming, applied both to values read from rows and to
                ' values from callers.
                If value.Trim.Length <= 40 Then
                    _libelleCourt = value.Trim
                Else
                    _libelleCourt = value.Trim.Substring(0, 40)
                End If
            End If
        End Set
    End Property

    Public Property TypeScenario As eTypeScenario
        Get
            Return _typescenario
        End Get
        Set(value As eTypeScenario)
            _typescenario = value
        End Set
    End Property
    ''' <summary>
    ''' Scénario dynamique.
    ''' </summary>
    Public Property EstDynamique As Boolean
        Get
            Return _estDynamique
        End Get
        Set(value As Boolean)
            _estDynamique = value
        End Set
    End Property

    Public Sub New(ByVal code As Integer, ByVal codeScenario As String,
                   ByVal texte As String,
                   ByVal type As String, ByVal texteResume As String, ByVal codeFiches As String,
                   fichierVisio As String, dateCreation As Date, dateModification As Date,
                   utilisateurCreation As String, utilisateurModification As String,
                   noteInterne As String, codeSousScenario As String,
                   actif As Boolean, principal As Boolean, sortie As Boolean,
                   libelleCourt As String,
                   Optional bdd As GestionBD = Nothing,
                   Optional tscenario As eTypeScenario = eTypeScenario.Xpeo)

        ' The base class receives the code, texts and optional database manager. The other base
        ' arguments are fixed to empty strings, Nothing or False.
        MyBase.New(code, codeScenario, String.Empty, texte, type, Nothing, Nothing, False,
                   texteResume, codeFiches, String.Empty, False, noteInterne, codeSousScenario, bdd)

        ' Each value is assigned through its property, so the Nothing, trimming and length rules
        ' apply to constructor arguments as well.
        Me.FichierVisio = fichierVisio
        Me.DateCreation = dateCreation
        Me.DateModification = dateModification
        Me.UtilisateurCreation = utilisateurCreation
        Me.UtilisateurModification = utilisateurModification
        Me.Actif = actif
        Me.Principal = principal
        Me.Sortie = sortie
        Me.SousTranches = New ArrayList
        Me.LibelleCourt = libelleCourt
        Me.TypeScenario = tscenario
        ' Every new object starts as not dynamic. ListeScenario overwrites this from the row.
        Me.EstDynamique = False 'valeur par défaut
    End Sub

    Public Sub New()
        ' Passing Nothing gives 0, False and the default Date to the value-type parameters, and
        ' gives Nothing to the strings, which their setters then turn into empty strings.
        Me.New(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, eTypeScenario.Xpeo)
    End Sub

    Public Sub New(montypescenario As eTypeScenario)
        Me.New(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, eTypeScenario.Xpeo)
        ' The chained call fixes the type to Xpeo, so the requested type is written to the field
        ' afterwards.
        Me._typescenario = montypescenario
    End Sub

    ''' <summary>
    ''' Returns 1 only when the Scenarii row and every link row were each counted as written, and -1
    ''' otherwise. Rows written before a failure are not removed.
    ''' </summary>
    Public Function InsertScenario() As Integer

        Dim requete As String = String.Empty
        Try
            requete = String.Empty
            requete = requete & "INSERT INTO Scenarii ("
            requete = requete & " sc_code,"
            requete = requete & " sc_fichierVisio,"
            requete = requete & " sc_dateCreation,"
            requete = requete & " sc_utilCreation,"
            requete = requete & " sc_dateModif,"
            requete = requete & " sc_utilModif,"
            requete = requete & " sc_actif,"
            requete = requete & " sc_libelleCourt,"
            requete = requete & " sc_typescenario"
            requete = requete & ", sc_estDynamique"
            requete = requete & ") VALUES ("
            requete = requete & Bdd.DoubleLesQuotes(Me.CodeScenario) & ", "
            requete = requete & Bdd.DoubleLesQuotes(_fichierVisio) & ", "
            ' Both date columns are stamped with the current time. The DateCreation and
            ' DateModification values are not written.
            requete = requete & Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            requete = requete & Bdd.DoubleLesQuotes(_utilisateurCreation) & ", "
            requete = requete & Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            requete = requete & Bdd.DoubleLesQuotes(_utilisateurModification) & ", "
            requete = requete & Bdd.RenvoiBoolean(_actif) & ", "
            requete = requete & Bdd.DoubleLesQuotes(_libelleCourt)
            ' CStr on the enum gives its number, so SolOutils is written as 3.
            requete = requete & "," & CStr(Me.TypeScenario)
            requete = requete & ", " & Bdd.RenvoiBoolean(Me.EstDynamique)
            requete = requete & ")"

            Dim nbAffected As Integer = Bdd.ExecuteRequete(requete, "", 30, True)

            ' ExecuteRequete is treated as returning -1 on failure, and otherwise the number of
            ' affected rows.
            If nbAffected <> -1 Then

                ' An element that cannot convert to Integer, or a list set to Nothing, throws here
                ' after the main row has been inserted. The Catch then returns -1.
                For Each CodeSousTranche As Integer In _sousTranches
                    requete = "INSERT INTO ScenarioSousTranches(ss_codeScenario, ss_codeSousTranche) VALUES ("
                    requete = requete & Bdd.DoubleLesQuotes(Me.CodeScenario) & ", "
                    requete = requete & CodeSousTranche
                    requete = requete & ")"

                    nbAffected += Bdd.ExecuteRequete(requete, "", 30, True)

                Next

                ' With 3 sous-tranches the expected total is 1 + 3 = 4. Any link insert returning
                ' -1 or 0 changes the sum, giving -1.
                If nbAffected = (_sousTranches.Count + 1) Then
                    Return 1
                Else
                    Return -1
                End If
            Else
                Return -1
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.InsertScenario : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the editable columns and replaces all link rows with the current SousTranches list.
    ''' Creation date and creation user are left unchanged.
    ''' </summary>
    Public Function UpdateScenario() As Integer

        Dim requete As String = String.Empty

        requete = "UPDATE Scenarii"
        requete = requete & " SET"
        requete = requete & " sc_fichierVisio = " & Communs.DoubleLesQuotes(_fichierVisio) & ","
        ' Only the modification date is set, and it takes the current time rather than the
        ' DateModification property.
        requete = requete & " sc_dateModif = " & Communs.FormatDate(Now()) & ","
        requete = requete & " sc_utilModif = " & Communs.DoubleLesQuotes(_utilisateurModification) & ","
        requete = requete & " sc_actif = " & Communs.RenvoiBoolean(_actif) & ","
        requete = requete & " sc_libelleCourt = " & Communs.DoubleLesQuotes(_libelleCourt)
        requete = requete & ", sc_typescenario = " & CStr(_typescenario)
        requete = requete & ", sc_estDynamique = " & Communs.RenvoiBoolean(Me.EstDynamique)
        requete = requete & " WHERE sc_code = " & Communs.DoubleLesQuotes(Me.CodeScenario)

        Try
            ' If no row has this sc_code, the count starts at 0. The final total then falls one
            ' short of Count + 1, so the method returns -1 even though the links were rewritten.
            Dim nbAffected As Integer = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)

            If nbAffected <> -1 Then
                ' The delete's own row count is not added, because a scenario may have had any
                ' number of links before.
                requete = "DELETE FROM ScenarioSousTranches WHERE ss_codeScenario = " & Bdd.DoubleLesQuotes(Me.CodeScenario)

                If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True) <> -1 Then
                    For Each codeSousTranche As Integer In _sousTranches
                        requete = "INSERT INTO ScenarioSousTranches(ss_codeScenario, ss_codeSousTranche) VALUES ("
                        requete = requete & Bdd.DoubleLesQuotes(Me.CodeScenario) & ", "
                        requete = requete & codeSousTranche
                        requete = requete & ")"

                        nbAffected += Bdd.ExecuteRequete(requete, "", 30, True)
                    Next

                    ' Expected total: 1 updated Scenarii row plus one for each inserted link, for
                    ' example 1 + 2 = 3 for two sous-tranches.
                    If nbAffected = (_sousTranches.Count + 1) Then
                        Return 1
                    Else
                        Return -1
                    End If
                Else
                    Return -1
                End If
            Else
                Return -1
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.UpdateScenario : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Removal runs in three steps: graphic objects for this code, then link rows, then the
    ''' Scenarii row. Each step runs only if the previous one did not return -1.
    ''' </summary>
    Public Function DeleteScenario() As Integer

        If ObjetsGraphiquesListe.Delete(Me.CodeScenario) <> -1 Then


            Dim requete As String = "DELETE FROM ScenarioSousTranches WHERE ss_codeScenario = " & Communs.DoubleLesQuotes(Me.CodeScenario)
            Try
                Dim nbAffected As Integer = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
                If nbAffected <> -1 Then
                    requete = "DELETE FROM Scenarii WHERE sc_code = " & Communs.DoubleLesQuotes(Me.CodeScenario)
                    ' Returns the row count of the final delete, so 0 means no Scenarii row had
                    ' this code.
                    Return (VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True))
                Else
                    Return -1
                End If
            Catch ex As Exception
                LoggingManager.LogException(ex, "Scenario.DeleteScenario : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
                Return -1
            End Try
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Builds and runs a SELECT on Scenarii. With avecNomLong it joins ObjGraphiques to expose
    ''' og_texte. A failed query returns a new DataSet with no tables, so callers that index
    ''' Tables("Scenarii") get Nothing.
    ''' </summary>
    Public Shared Function SelectScenario(Optional ByVal codeScenario As String = Nothing, Optional ByVal champRecherche As String = Nothing,
                                   Optional ByVal strRecherche As String = Nothing, Optional ByVal avecNomLong As Boolean = False,
                                   Optional ByVal actif As Boolean = False,
                                   Optional ByVal tscenario As eTypeScenario = eTypeScenario.Xpeo,
                                   Optional ByVal tscenario2 As eTypeScenario = Nothing,
                                   Optional ByVal tscenario3 As eTypeScenario = Nothing,
                                   Optional ByVal tscenario4 As eTypeScenario = Nothing,
                                   Optional ByVal tscenario5 As eTypeScenario = Nothing) As DataSet

        Dim requete As String = String.Empty
        ' Starts as True because both avecNomLong branches always write a WHERE clause. It becomes
        ' False only when the plain branch adds no condition.
        Dim precedentWhere As Boolean = True
        Dim ds As DataSet = Nothing

        requete = requete & " SELECT *"
        requete = requete & " FROM Scenarii"
        If avecNomLong Then
            ' Under Option Compare Text this is False for both Nothing and "", so an empty code
            ' means no code filter.
            If codeScenario <> Nothing Then
                ' The comma gives an inner join. A scenario is returned only when one of its
                ' ObjGraphiques rows has both codes equal to sc_code and has the og_type that
                ' matches the requested type.
                requete = requete & ", ObjGraphiques WHERE sc_code = " & Communs.DoubleLesQuotes(codeScenario) &
                        " AND sc_code = og_codeScenario AND sc_code = og_codeSousScenario " &
                        "AND og_type ="
                ' SolOutils maps to 'Logiciel', the four screen types map to 'Ecran', and every
                ' other type maps to 'Scenario'.
                Select Case tscenario
                    Case eTypeScenario.SolOutils
                        requete = requete & "'Logiciel'"

                    Case eTypeScenario.SolEcranPermanent,
                         eTypeScenario.SolEcranAnnuel,
                         eTypeScenario.SolEcranPreliminaire,
                         eTypeScenario.SolEcranOnglets
                        requete = requete & "'Ecran'"

                    Case Else
                        requete = requete & "'Scenario'"
                End Select
            Else
                requete = requete & ", ObjGraphiques WHERE sc_code = og_codeScenario AND sc_code = og_codeSousScenario AND og_type ="
                Select Case tscenario
                    Case eTypeScenario.SolEcranPermanent,
                         eTypeScenario.SolEcranAnnuel,
                         eTypeScenario.SolEcranPreliminaire,
                         eTypeScenario.SolEcranOnglets

                        requete = requete & "'Ecran'"

                    Case eTypeScenario.SolOutils
                        requete = requete & "'Logiciel'"

                    Case Else
                        requete = requete & "'Scenario'"
                End Select
            End If
            ' champRecherche is pasted in as a raw column name. Only strRecherche is wrapped in %
            ' signs and passed through DoubleLesQuotes.
            If Not String.IsNullOrEmpty(champRecherche) AndAlso Not String.IsNullOrEmpty(strRecherche) Then
                requete = requete & " AND " & champRecherche & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
            End If
        Else
            If codeScenario <> Nothing Then
                requete = requete & " WHERE sc_code = " & Communs.DoubleLesQuotes(codeScenario)
                If Not String.IsNullOrEmpty(champRecherche) AndAlso Not String.IsNullOrEmpty(strRecherche) Then
                    requete = requete & " AND " & champRecherche & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
                End If
            Else
                If Not String.IsNullOrEmpty(champRecherche) AndAlso Not String.IsNullOrEmpty(strRecherche) Then
                    requete = requete & " WHERE " & champRecherche & " LIKE " & Communs.DoubleLesQuotes("%" & strRecherche & "%")
                Else
                    precedentWhere = False
                End If
            End If
        End If

        ' Only True adds a filter. Passing False returns both active and inactive rows rather than
        ' only inactive ones.
        If actif Then
            If precedentWhere Then
                requete += " AND "
            Else
                requete += " WHERE "
            End If
            requete = requete & " sc_actif = " & Communs.RenvoiBoolean(actif)
            precedentWhere = True
        End If

        ' An enum parameter given Nothing becomes 0, which no member uses, so 0 means no type
        ' filter. Because the default is Xpeo, callers must pass 0 explicitly to get every type.
        If tscenario <> 0 Then
            If precedentWhere Then
                requete += " AND "
            Else
                requete += " WHERE "
            End If
            ' With tscenario = SolEcranPermanent and tscenario2 = SolEcranAnnuel, this produces
            ' "(sc_typescenario = 5 OR  sc_typescenario = 6)". The parentheses keep the OR terms
            ' from escaping the AND conditions.
            requete = requete & " (sc_typescenario = " & CStr(tscenario)
            If tscenario2 <> 0 Then
                requete += " OR "
                requete = requete & " sc_typescenario = " & CStr(tscenario2)
            End If
            If tscenario3 <> 0 Then
                requete += " OR "
                requete = requete & " sc_typescenario = " & CStr(tscenario3)
            End If
            If tscenario4 <> 0 Then
                requete += " OR "
                requete = requete & " sc_typescenario = " & CStr(tscenario4)
            End If
            If tscenario5 <> 0 Then
                requete += " OR "
                requete = requete & " sc_typescenario = " & CStr(tscenario5)
            End If
            requete += ")"
        End If

        requete = requete & " ORDER BY sc_code"

        Try
            ' ExecuteSelect fills ds by reference under the table name "Scenarii", which is the
            ' name the List methods read back.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "Scenarii", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.SelectScenario : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Maps each row of SelectScenario into a new object. Any exception, including one raised by a
    ''' failed select's table-less DataSet, gives an empty list instead of a partial one.
    ''' </summary>
    Public Shared Function ListeScenario(Optional ByVal codeScenario As String = Nothing, Optional typescenario As eTypeScenario = eTypeScenario.Xpeo,
                                  Optional ByVal typescenario2 As eTypeScenario = Nothing,
                                  Optional ByVal typescenario3 As eTypeScenario = Nothing,
                                  Optional ByVal typescenario4 As eTypeScenario = Nothing,
                                  Optional ByVal typescenario5 As eTypeScenario = Nothing) As ArrayList

        Dim ListeResultat As ArrayList = New ArrayList


        Try
            Dim DataSetTemp As DataSet = SelectScenario(codeScenario, , , , , typescenario, typescenario2, typescenario3, typescenario4, typescenario5)

            Dim Cpt As Integer
            Dim objScenario As Scenario


            For Cpt = 0 To DataSetTemp.Tables("Scenarii").Rows.Count - 1

                ' The class is chosen from the first type argument only, so every row gets the
                ' same class. With SolEcranPermanent and SolEcranOnglets passed together, all rows
                ' become EcranDordabexClient, and SolEcranRapports rows stay plain Scenario
                ' objects.
                Select Case typescenario
                    Case eTypeScenario.SolEcranPermanent,
                         eTypeScenario.SolEcranAnnuel,
                         eTypeScenario.SolEcranPreliminaire

                        objScenario = New Dordabex.EcranDordabexClient

                    Case eTypeScenario.SolEcranOnglets

                        objScenario = New Onglets
                    Case Else
                        objScenario = New Scenario

                End Select

                ' Null dates are skipped, leaving the default Date set by the constructor.
                If Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateCreation")) Then
                    objScenario.DateCreation = Convert.ToDateTime(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateCreation"))
                End If
                If Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateModif")) Then
                    objScenario.DateModification = Convert.ToDateTime(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateModif"))
                End If
                ' ToString turns DBNull into an empty string, and the setter then applies the
                ' 20-character cap.
                objScenario.UtilisateurCreation = DataSetTemp.Tables(0).Rows(Cpt)("sc_utilCreation").ToString
                objScenario.UtilisateurModification = DataSetTemp.Tables(0).Rows(Cpt)("sc_utilModif").ToString
                objScenario.CodeScenario = DataSetTemp.Tables(0).Rows(Cpt)("sc_code").ToString
                objScenario.FichierVisio = DataSetTemp.Tables(0).Rows(Cpt)("sc_fichierVisio").ToString
                If Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_actif")) Then
                    objScenario.Actif = DataSetTemp.Tables(0).Rows(Cpt)("sc_actif")
                End If

                objScenario.LibelleCourt = DataSetTemp.Tables(0).Rows(Cpt)("sc_libelleCourt").ToString

                ' There is no DBNull check here. A null type makes the conversion throw, which
                ' empties the whole result through the Catch.
                objScenario.TypeScenario = DataSetTemp.Tables(0).Rows(Cpt)("sc_typescenario")

                ' A missing flag is read as not dynamic.
                If Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_estDynamique")) Then
                    objScenario.EstDynamique = DataSetTemp.Tables(0).Rows(Cpt)("sc_estDynamique")
                Else
                    objScenario.EstDynamique = False
                End If

                ListeResultat.Add(objScenario)
            Next

            Return ListeResultat

        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.ListeScenario", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try

    End Function

    ''' <summary>
    ''' Returns the code, name, short label and active flag of the 'Scenario'-type scenarios linked
    ''' to one sous-tranche. The WHERE conditions on ObjGraphiques make the left joins behave like
    ''' inner joins.
    ''' </summary>
    Public Shared Function SelectScenariiOfSousTranche(ByVal codeSousTranche As Integer,
                                                       Optional ByVal actif As Boolean = False,
                                                       Optional ByVal regimeSocial As Integer = 0,
                                                       Optional ByVal codeClient As String = Nothing) As DataSet

        Dim requete As String = String.Empty
        Dim ds As DataSet = Nothing

        requete = requete & " SELECT sc_code,og_texte,sc_libelleCourt,sc_actif"
        requete = requete & " FROM ((ScenarioSousTranches "
        requete = requete & "left join Scenarii on (ScenarioSousTranches.ss_codeScenario = Scenarii.sc_code AND Scenarii.sc_code <> 'Z999') )"
        requete = requete & "left join ObjGraphiques on (ScenarioSousTranches.ss_codeScenario = ObjGraphiques.og_codeScenario ) )"

        ' Code 'Z999' is excluded both in the join and here, so it never appears even though the
        ' Scenarii join is a left join.
        requete = requete & " WHERE ScenarioSousTranches.ss_codeScenario = ObjGraphiques.og_codeSousScenario AND ObjGraphiques.og_type = 'Scenario'"
        requete = requete & " AND ScenarioSousTranches.ss_codeScenario <> 'Z999'"
        requete = requete & " AND ScenarioSousTranches.ss_codeSousTranche = " & codeSousTranche
        If actif Then
            requete = requete & " AND Scenarii.sc_actif = " & Communs.RenvoiBoolean(True)
        End If
        If regimeSocial <> 0 Then
            ' Underscore matches exactly one character. regimeSocial = 3 gives '__3_', matching
            ' four-character codes whose third character is 3. Any four-character code starting
            ' with B or C is kept regardless of the regime.
            requete = requete & " AND (Scenarii.sc_code like '__" & regimeSocial & "_'" &
                             " OR Scenarii.sc_code like 'B___'" &
                             " OR Scenarii.sc_code like 'C___')"
        End If
        requete = requete & " ORDER BY sc_code"

        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "Scenarii", "", 30) Then
                Return ds
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.SelectScenariiOfSousTranche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Builds lightweight Scenario objects from SelectScenariiOfSousTranche. Only code, active flag
    ''' and short label come from the row. og_texte is not mapped.
    ''' </summary>
    Public Shared Function ListeScenarioOfSousTranche(ByVal codeSousTranche As Integer,
                                                      Optional ByVal actif As Boolean = False,
                                                      Optional ByVal regimeSocial As Integer = 0) As ArrayList

        Dim ListeResultat As ArrayList = New ArrayList


        Try
            Dim DataSetTemp As DataSet = SelectScenariiOfSousTranche(codeSousTranche, actif, regimeSocial)

            Dim Cpt As Integer
            Dim objScenario As Scenario

            For Cpt = 0 To DataSetTemp.Tables("Scenarii").Rows.Count - 1
                objScenario = New Scenario
                ' The select returns only four columns, so these Contains checks skip the dates,
                ' users and Visio file. Those keep the constructor defaults.
                Dim colonnes As DataColumnCollection = DataSetTemp.Tables(0).Columns

                If colonnes.Contains("sc_dateCreation") AndAlso Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateCreation")) Then
                    objScenario.DateCreation = Convert.ToDateTime(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateCreation"))
                End If
                If colonnes.Contains("sc_dateModif") AndAlso Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateModif")) Then
                    objScenario.DateModification = Convert.ToDateTime(DataSetTemp.Tables(0).Rows(Cpt)("sc_dateModif"))
                End If
                If colonnes.Contains("sc_utilCreation") Then objScenario.UtilisateurCreation = DataSetTemp.Tables(0).Rows(Cpt)("sc_utilCreation").ToString
                If colonnes.Contains("sc_utilModif") Then objScenario.UtilisateurModification = DataSetTemp.Tables(0).Rows(Cpt)("sc_utilModif").ToString
                objScenario.CodeScenario = DataSetTemp.Tables(0).Rows(Cpt)("sc_code").ToString
                If colonnes.Contains("sc_fichierVisio") Then objScenario.FichierVisio = DataSetTemp.Tables(0).Rows(Cpt)("sc_fichierVisio").ToString
                ' sc_actif and sc_libelleCourt are read without a column check, because the select
                ' always lists them.
                If Not IsDBNull(DataSetTemp.Tables(0).Rows(Cpt)("sc_actif")) Then
                    objScenario.Actif = DataSetTemp.Tables(0).Rows(Cpt)("sc_actif")
                End If
                objScenario.LibelleCourt = DataSetTemp.Tables(0).Rows(Cpt)("sc_libelleCourt").ToString

                ListeResultat.Add(objScenario)
            Next

            Return ListeResultat

        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.ListeScenarioOfSousTranche", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try

    End Function

    ''' <summary>
    ''' Returns the Integer sous-tranche codes linked to a scenario, in the shape SousTranches
    ''' expects. Rows have no guaranteed order because there is no ORDER BY.
    ''' </summary>
    Public Shared Function ListeSousTrancheOfScenario(ByVal codeScenario As String) As ArrayList

        Dim requete As String = String.Empty
        Dim ds As DataSet = Nothing

        Dim ListeResultat As ArrayList = New ArrayList

        requete = requete & " SELECT *"
        requete = requete & " FROM ScenarioSousTranches"
        requete = requete & " WHERE ss_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)


        Try
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, ds, "SousTranches", "", 30) Then
                Dim cpt As Integer
                For cpt = 0 To ds.Tables("SousTranches").Rows.Count - 1
                    ' CInt on a null code throws, which the Catch turns into an empty list.
                    ListeResultat.Add(CInt(ds.Tables(0).Rows(cpt)("ss_codeSousTranche")))
                Next
                Return ListeResultat
            Else
                Return New ArrayList
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.ListeSousTrancheOfScenario : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try

    End Function

    ''' <summary>
    ''' Sets sc_actif for every listed code that SelectScenario answers with a DataSet holding at
    ''' least one table. It returns the database row count, 0 when no code qualified, or -1 on
    ''' error.
    ''' </summary>
    Public Shared Function ActiveScenarii(codesScenarii As ArrayList, actif As Boolean) As Integer
        Dim cpt As Integer = 0
        Dim requete As String = "UPDATE Scenarii SET sc_actif = "
        If actif Then
            requete += Communs.RenvoiBoolean(True)
        Else
            requete += Communs.RenvoiBoolean(False)
        End If
        requete += " WHERE"
        For Each codeScenario As String In codesScenarii
            ' The Integer table count is converted to Boolean. A failed select returns a DataSet
            ' with zero tables, so that code is left out. Because SelectScenario filters on Xpeo
            ' by default, a successful select for a code of another type still counts.
            If SelectScenario(codeScenario).Tables.Count Then
                cpt += 1
                ' The first qualifying code opens the IN list and later codes are appended with
                ' commas. Two codes give "WHERE sc_code IN (x, y)".
                If cpt = 1 Then
                    requete += " sc_code IN (" & Communs.DoubleLesQuotes(codeScenario)
                Else
                    requete += ", " & Communs.DoubleLesQuotes(codeScenario)
                End If
            End If
        Next
        requete += ")"
        ' With no qualifying code the text ends in " WHERE)", so the method returns 0 without
        ' running the statement.
        If requete.EndsWith("WHERE)") Then Return 0

        Try
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.UpdateScenario : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Reads og_texte through the avecNomLong join with the default Xpeo type filter, so only Xpeo
    ''' scenarios whose ObjGraphiques row has og_type 'Scenario' resolve. Zero or several rows give
    ''' "Erreur", and a failed select or other exception gives "Exception".
    ''' </summary>
    Public Shared Function Nom(codeScenario As String) As String
        Try
            Dim DataSet As DataSet = SelectScenario(codeScenario, avecNomLong:=True)
            If DataSet.Tables("Scenarii").Rows.Count = 1 Then
                Return DataSet.Tables(0).Rows(0)("og_texte").ToString.Trim
            Else
                Return "Erreur"
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.Nom : ", LoggingManager.eTypeLogApplication.Log_Seul)
            Return "Exception"
        End Try
    End Function

#Region "Déclaration des enums"

    Public Enum eTri
        LibelleScenario = 1
        CodeScenario = 2
    End Enum

    ''' <summary>
    ''' Values are stored as numbers in sc_typescenario. 0 is deliberately left undefined, because
    ''' SelectScenario and ListeScenario use it to mean no type filter.
    ''' </summary>
    Public Enum eTypeScenario
        Xpeo = 1
        SolFormule = 2
        SolOutils = 3
        SolEtude = 4
        SolEcranPermanent = 5
        SolEcranAnnuel = 6
        SolEcranPreliminaire = 7
        SolEcranRapports = 8
        SolEcranOnglets = 9
        OBJET = 10
        IMPORT_DONNEES = 11
        PAGECLIENT = 12
        WIDGET = 13
    End Enum

    ''' <summary>
    ''' No values are given, so members are numbered from 0 in declaration order: Aucun is 0.
    ''' Inserting or reordering members changes every later number.
    ''' </summary>
    Public Enum eTypePicto
        Aucun
        picto_accueil
        picto_arco
        picto_calc_gris
        picto_calc_jaune
        picto_calc_orange
        picto_calc_vert_clair
        picto_calc_vert_fonce
        picto_courrier
        picto_genererrapport
        picto_grille
        picto_ir
        picto_lettre
        picto_net
        picto_perso_6
        picto_perso_gris
        picto_perso_jaune
        picto_perso_orange
        picto_perso_vert_clair
        picto_perso_vert_fonce
        picto_ps
        picto_rap
        picto_retraite
        picto_tableau
        picto_salaire
        picto_edition_orange
        picto_note_etude
        picto_oeil
    End Enum

#End Region

End Class
