' Holds one scenario record and maps it to the Scenarii table and to the ScenarioSousTranches link
' table, which holds the integer sub-tranche codes. That record covers the Visio file name, audit
' users and dates, flags, short label and the list of sub-tranche codes. Property setters trim and
' cap string lengths, and both constructors route every value through those setters. Instance
' methods write the main row first and its link rows after, reporting -1 on failure and logging
' exceptions instead of throwing them. Shared methods build SELECT queries and turn DataSet rows
' back into objects or code lists, returning an empty DataSet or ArrayList rather than Nothing
' when something fails. Option Compare Text makes the = and <> string tests below
' case-insensitive.
Option Compare Text
Imports ZendaTro.Welvovo.Core

Public Class Condition
    Inherits ObjetGraphique

#Region "Déclaration des variables globales"
    Private _fichierVisio As String
    Private _dateCreation As Date
    Private _dateModification As Date
    Private _utilisateurCreation As String
    Private _utilisateurModification As String
    Private _actif As Boolean
    ''' <summary>
    ''' Elements are read back as Integer codes by the insert and update loops; their order is the
    ''' order the link rows are written.
    ''' </summary>
    Private _sousTranches As ArrayList
    ''' <summary>
    ''' Principal and Sortie are not written by InsertScenario or UpdateScenario, nor read by the
    ''' list builders, so they live only in memory.
    ''' </summary>
    Private _principal As Boolean
    Private _sortie As Boolean
    Private _libelleCourt As String
#End Region

#Region "Proriétés publiques"
    Public Property FichierVisio() As String
        Get
            Return _fichierVisio
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string, so after construction this field never holds
            ' Nothing.
            If Value Is Nothing Then
                _fichierVisio = String.Empty
            Else
                ' Trims first, then keeps at most 200 characters: a 210-character path with two
                ' leading spaces is 208 characters once trimmed, then cut to its first 200.
                If Value.Trim.Length <= 200 Then
                    _fichierVisio = Value.Trim
                Else
                    _fichierVisio = Value.Trim.Substring(0, 200)
                End If
            End If
        End Set
    End Property

    Public Property DateCreation() As Date
        Get
            Dim ticks As Long = _dateCreation.Ticks
            Return _dateCreation
        End Get
        Set(ByVal Value As Date)
            ' Every value, MinValue included, ends up stored as given; MinValue is what the
            ' parameterless constructor passes and what stays when a list builder finds a null
            ' date column.
            If Value <> System.DateTime.MinValue Then
                _dateCreation = Value
            Else
                _dateCreation = System.DateTime.MinValue
            End If
        End Set
    End Property

    Public Property DateModification() As Date
        Get
            Dim ticks As Long = _dateModification.Ticks
            Return _dateModification
        End Get
        Set(ByVal Value As Date)
            If Value <> System.DateTime.MinValue Then
                _dateModification = Value
            Else
                _dateModification = System.DateTime.MinValue
            End If
        End Set
    End Property

    Public Property UtilisateurCreation() As String
        Get
            Return _utilisateurCreation
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _utilisateurCreation = String.Empty
            Else
                ' Same rule as FichierVisio with a 20-character cap, applied after trimming.
                If Value.Trim.Length <= 20 Then
                    _utilisateurCreation = Value.Trim
                Else
                    _utilisateurCreation = Value.Trim.Substring(0, 20)
                End If

            End If
        End Set
    End Property

    Public Property UtilisateurModification() As String
        Get
            Return _utilisateurModification
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _utilisateurModification = String.Empty
            Else
                ' 20-character cap after trimming, as for the creation user.
                If Value.Trim.Length <= 20 Then
                    _utilisateurModification = Value.Trim
                Else
                    _utilisateurModification = Value.Trim.Substring(0, 20)

                End If
            End If
        End Set
    End Property

    Public Property Actif() As Boolean
        Get
            Return _actif
        End Get
        Set(ByVal Value As Boolean)
            _actif = Value
        End Set
    End Property

    Public Property SousTranches() As ArrayList
        Get
            ' Returns the stored list itself, so codes a caller adds to it are the ones
            ' InsertScenario and UpdateScenario write.
            Return _sousTranches
        End Get
        Set(ByVal Value As ArrayList)
            _sousTranches = Value
        End Set
    End Property

    Public Property Principal() As Boolean
        Get
            Return _principal
        End Get
        Set(ByVal value As Boolean)
            _principal = value
        End Set
    End Property

    Public Property Sortie() As Boolean
        Get
            Return _sortie
        End Get
        Set(ByVal value As Boolean)
            _sortie = value
        End Set
    End Property

    Public Property LibelleCourt() As String
        Get
            Return _libelleCourt
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _libelleCourt = String.Empty
            Else
                ' 25-character cap after trimming; a 30-character label keeps its first 25
                ' characters.
                If Value.Trim.Length <= 25 Then
                    _libelleCourt = Value.Trim
                Else
                    _libelleCourt = Value.Trim.Substring(0, 25)

                End If
            End If
        End Set
    End Property

#End Region

#Region "Constructeur de la classe"
    ''' <summary>
    ''' Passes fixed empty strings, Nothing and False to the base for the arguments this class does
    ''' not take, then assigns each own field through its property so trimming and caps apply from
    ''' the start.
    ''' </summary>
    Public Sub New(ByVal code As Integer, ByVal codeScenario As String, ByVal texte As String, ByVal type As String, ByVal texteResume As String, ByVal codeFiches As String, ByVal fichierVisio As String, ByVal dateCreation As Date, ByVal dateModification As Date, ByVal utilisateurCreation As String, ByVal utilisateurModification As String, ByVal noteInterne As String, ByVal codeSousScenario As String, ByVal actif As Boolean, ByVal principal As Boolean, ByVal sortie As Boolean, ByVal libelleCourt As String, Optional ByVal bdd As GestionBD = Nothing)
        MyBase.New(code, codeScenario, "", texte, type, Nothing, Nothing, False, texteResume, codeFiches, "", False, noteInterne, codeSousScenario, bdd)
        Me.FichierVisio = fichierVisio
        Me.DateCreation = dateCreation
        Me.DateModification = dateModification
        Me.UtilisateurCreation = utilisateurCreation
        Me.UtilisateurModification = utilisateurModification
        Me.Actif = actif
        Me.Principal = principal
        Me.Sortie = sortie
        ' Always starts with an empty list, so the insert and update loops write no link rows
        ' unless the caller adds codes.
        Me.SousTranches = New ArrayList
        Me.LibelleCourt = libelleCourt
    End Sub

    Public Sub New()
        ' Nothing strings turn into empty strings through the setters; dates are MinValue and all
        ' three flags False.
        Me.New(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing)
    End Sub

#End Region

#Region "Méthodes de la classe"


    Public Function InsertScenario() As Integer
        Dim sqlQuery As String = String.Empty

        Try
            sqlQuery = String.Empty
            sqlQuery += "INSERT INTO Scenarii ("
            sqlQuery += " sc_code,"
            sqlQuery += " sc_fichierVisio,"
            sqlQuery += " sc_dateCreation,"
            sqlQuery += " sc_utilCreation,"
            sqlQuery += " sc_dateModif,"
            sqlQuery += " sc_utilModif,"
            sqlQuery += " sc_actif,"
            sqlQuery += " sc_libelleCourt"
            sqlQuery += ") VALUES ("
            sqlQuery += Bdd.DoubleLesQuotes(Me.CodeScenario) & ", "
            sqlQuery += Bdd.DoubleLesQuotes(_fichierVisio) & ", "
            ' Both audit dates take the current time; the DateCreation and DateModification
            ' properties are not used here.
            sqlQuery += Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            sqlQuery += Bdd.DoubleLesQuotes(_utilisateurCreation) & ", "
            sqlQuery += Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "
            sqlQuery += Bdd.DoubleLesQuotes(_utilisateurModification) & ", "
            sqlQuery += Bdd.RenvoiBoolean(_actif) & ", "
            sqlQuery += Bdd.DoubleLesQuotes(_libelleCourt)
            sqlQuery += ")"

            ' Only -1 counts as failure at this point; any other result is carried into the total
            ' checked after the loop.
            Dim ret As Integer = Bdd.ExecuteRequete(sqlQuery)
            If ret <> -1 Then
                ' One link row per code, each statement's result added to ret.
                For Each iSousTranche As Integer In _sousTranches
                    sqlQuery = "INSERT INTO ScenarioSousTranches(ss_codeScenario, ss_codeSousTranche) VALUES ("
                    sqlQuery += Bdd.DoubleLesQuotes(Me.CodeScenario) & ", "
                    sqlQuery += CStr(iSousTranche)
                    sqlQuery += ")"
                    ret += Bdd.ExecuteRequete(sqlQuery)
                Next
                ' The sum must equal one per statement: 3 codes returning 1 each plus the main
                ' row's 1 gives 4 = 3 + 1, so 1 is returned; if one link insert returns 0 the sum
                ' is 3 and -1 is returned, with the rows already written left in place.
                If ret = (_sousTranches.Count + 1) Then
                    InsertScenario = 1
                Else
                    InsertScenario = -1
                End If
            Else
                InsertScenario = -1
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.InsertScenario : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
            InsertScenario = -1
        End Try


    End Function

    Public Function UpdateScenario() As Integer
        Dim sqlQuery As String = String.Empty

        ' Only the Visio file, modification date and user, active flag and short label are
        ' rewritten; creation fields keep their stored values.
        sqlQuery = "UPDATE Scenarii"
        sqlQuery += " SET"
        sqlQuery += " sc_fichierVisio = " & DoubleLesQuotes(_fichierVisio) & ","
        sqlQuery += " sc_dateModif = " & FormatDate(Now) & ","
        sqlQuery += " sc_utilModif = " & DoubleLesQuotes(_utilisateurModification) & ","
        sqlQuery += " sc_actif = " & RenvoiBoolean(_actif) & ","
        sqlQuery += " sc_libelleCourt = " & DoubleLesQuotes(_libelleCourt)
        ' The row is matched on CodeScenario, so that value must be set before calling.
        sqlQuery += " WHERE sc_code = " & DoubleLesQuotes(Me.CodeScenario)

        Try
            Dim ret As Integer = ObjGestionBD.ExecuteRequete(sqlQuery)
            If ret <> -1 Then
                ' All existing link rows are removed and rebuilt from _sousTranches, so the list
                ' is the complete replacement set; the DELETE is checked for -1 but its result is
                ' not added to ret.
                sqlQuery = "DELETE FROM ScenarioSousTranches WHERE ss_codeScenario = " & Bdd.DoubleLesQuotes(Me.CodeScenario)

                If ObjGestionBD.ExecuteRequete(sqlQuery) <> -1 Then
                    For Each iSousTranche As Integer In _sousTranches
                        sqlQuery = "INSERT INTO ScenarioSousTranches(ss_codeScenario, ss_codeSousTranche) VALUES ("
                        sqlQuery += Bdd.DoubleLesQuotes(Me.CodeScenario) & ", "
                        sqlQuery += CStr(iSousTranche)
                        sqlQuery += ")"
                        ret += Bdd.ExecuteRequete(sqlQuery)
                    Next
                    ' ret began with the UPDATE's result: with 2 codes the check passes when the
                    ' update and both inserts give 1 each (1 + 1 + 1 = 3), while an UPDATE
                    ' matching no row gives 0 and fails it.
                    If ret = (_sousTranches.Count + 1) Then
                        UpdateScenario = 1
                    Else
                        UpdateScenario = -1
                    End If
                Else
                    UpdateScenario = -1
                End If
            Else
                UpdateScenario = -1
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.UpdateScenario : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
            UpdateScenario = -1
        End Try
    End Function

    Public Function DeleteScenario() As Integer
        ' Dependents go first: the graphic objects for this code, then link rows, then the
        ' Scenarii row; a -1 at any step stops the chain.
        If ObjetsGraphiquesListe.Delete(Me.CodeScenario) <> -1 Then
            Dim sqlQuery As String = "DELETE FROM ScenarioSousTranches WHERE ss_codeScenario = " & Communs.DoubleLesQuotes(Me.CodeScenario)
            Try
                If ObjGestionBD.ExecuteRequete(sqlQuery) <> -1 Then
                    sqlQuery = "DELETE FROM Scenarii WHERE sc_code = " & Communs.DoubleLesQuotes(Me.CodeScenario)
                    ' Returns the final DELETE's own result rather than 1.
                    DeleteScenario = ObjGestionBD.ExecuteRequete(sqlQuery)
                Else
                    DeleteScenario = -1
                End If
            Catch ex As Exception
                LoggingManager.LogException(ex, "Scenario.DeleteScenario : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
                DeleteScenario = -1
            End Try
        Else
            DeleteScenario = -1
        End If
    End Function

    ''' <summary>
    ''' Builds one SELECT over Scenarii and names the DataSet table Scenarii. With avecNomLong it
    ''' joins ObjGraphiques rows whose og_codeScenario and og_codeSousScenario both equal sc_code
    ''' and whose og_type is 'Scenario', which adds og_texte to each row.
    ''' </summary>
    Public Shared Function SelectScenario(Optional ByVal codeScenario As String = Nothing, Optional ByVal champRecherche As String = Nothing, Optional ByVal strRecherche As String = Nothing, Optional ByVal avecNomLong As Boolean = False, Optional ByVal actif As Boolean = False) As DataSet
        Dim sqlQuery As String = String.Empty
        Dim dst As DataSet = Nothing

        sqlQuery += " SELECT *"
        sqlQuery += " FROM Scenarii"
        If avecNomLong Then
            ' Comparing a string with Nothing treats Nothing as an empty string, so an empty code
            ' is skipped exactly like Nothing.
            If codeScenario <> Nothing Then
                sqlQuery += ", ObjGraphiques WHERE sc_code = " & Communs.DoubleLesQuotes(codeScenario) & " AND sc_code = og_codeScenario AND sc_code = og_codeSousScenario AND og_type = 'Scenario'"
            Else
                sqlQuery += ", ObjGraphiques WHERE sc_code = og_codeScenario AND sc_code = og_codeSousScenario AND og_type = 'Scenario'"
            End If
            If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
                ' champRecherche goes into the SQL as a column name as given, and strRecherche is
                ' wrapped in % so it matches anywhere: 'ab' gives LIKE on %ab%.
                sqlQuery += " AND " & champRecherche & " LIKE " & DoubleLesQuotes("%" & strRecherche & "%")
            End If
        Else
            If codeScenario <> Nothing Then
                sqlQuery += " WHERE sc_code = " & Communs.DoubleLesQuotes(codeScenario)
                If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
                    sqlQuery += " AND " & champRecherche & " LIKE " & DoubleLesQuotes("%" & strRecherche & "%")
                End If
            Else
                If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
                    sqlQuery += " WHERE " & champRecherche & " LIKE " & DoubleLesQuotes("%" & strRecherche & "%")
                End If
            End If
        End If
        ' actif = False adds no filter at all, so this method never selects inactive rows on their
        ' own.
        If actif Then
            ' Picks AND or WHERE depending on earlier filters: with only actif = True the text
            ' becomes FROM Scenarii WHERE sc_actif = ... ORDER BY sc_code.
            If sqlQuery.Contains(" WHERE ") Then
                sqlQuery += " AND sc_actif = " & RenvoiBoolean(actif)
            Else
                sqlQuery += " WHERE sc_actif = " & RenvoiBoolean(actif)
            End If
        End If

        sqlQuery += " ORDER BY sc_code"

        Try
            ' An unsuccessful select yields a new DataSet with no tables, never Nothing; callers
            ' that index Tables("Scenarii") then raise inside their own Try.
            If ObjGestionBD.ExecuteSelect(sqlQuery, dst, "Scenarii") Then
                SelectScenario = dst
            Else
                SelectScenario = New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.SelectScenario : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
            SelectScenario = New DataSet
        End Try
    End Function

    Public Shared Function ListeScenario(Optional ByVal codeScenario As String = Nothing) As System.Collections.ArrayList
        ' Turns each returned row into a Scenario object; null dates and a null sc_actif keep the
        ' parameterless constructor's defaults (MinValue, False).
        ListeScenario = New ArrayList

        Dim obj As Scenario
        Dim dst As DataSet

        Try
            dst = Scenario.SelectScenario(codeScenario, Nothing, Nothing, False, False, Scenario.eTypeScenario.Xpeo, Nothing, Nothing, Nothing, Nothing)
            For i As Integer = 0 To dst.Tables("Scenarii").Rows.Count - 1
                obj = New Scenario

                If Not IsDBNull(dst.Tables(0).Rows(i).Item("sc_dateCreation")) Then
                    obj.DateCreation = Convert.ToDateTime(dst.Tables(0).Rows(i).Item("sc_dateCreation"))
                End If
                If Not IsDBNull(dst.Tables(0).Rows(i).Item("sc_dateModif")) Then
                    obj.DateModification = Convert.ToDateTime(dst.Tables(0).Rows(i).Item("sc_dateModif"))
                End If
                ' ToString on a DBNull column gives an empty string, which the setters keep as
                ' empty.
                obj.UtilisateurCreation = dst.Tables(0).Rows(i).Item("sc_utilCreation").ToString
                obj.UtilisateurModification = dst.Tables(0).Rows(i).Item("sc_utilModif").ToString
                obj.CodeScenario = dst.Tables(0).Rows(i).Item("sc_code").ToString
                obj.FichierVisio = dst.Tables(0).Rows(i).Item("sc_fichierVisio").ToString
                If Not IsDBNull(dst.Tables(0).Rows(i).Item("sc_actif")) Then
                    obj.Actif = CBool(dst.Tables(0).Rows(i).Item("sc_actif"))
                End If
                obj.LibelleCourt = dst.Tables(0).Rows(i).Item("sc_libelleCourt").ToString

                ListeScenario.Add(obj)
            Next
        Catch ex As Exception
            ' Any exception discards the objects already built and returns an empty list.
            LoggingManager.LogException(ex, "Scenario.ListeScenario", LoggingManager.eTypeLogApplication.Log_Seul)
            ListeScenario = New ArrayList
        End Try
    End Function

    Public Shared Function SelectScenariiOfSousTranche(ByVal codeSousTranche As Integer, Optional ByVal actif As Boolean = False, Optional ByVal regimeSocial As Integer = 0, Optional ByVal codeClient As String = Nothing) As DataSet
        Dim sqlQuery As String = String.Empty
        Dim dst As DataSet = Nothing

        sqlQuery += " SELECT sc_code,og_texte,sc_libelleCourt,sc_actif"
        sqlQuery += " FROM ((ScenarioSousTranches "
        ' 'Z999' is excluded both in this join condition and again in the WHERE below.
        sqlQuery += "left join Scenarii on (ScenarioSousTranches.ss_codeScenario = Scenarii.sc_code AND Scenarii.sc_code <> 'Z999') )"
        sqlQuery += "left join ObjGraphiques on (ScenarioSousTranches.ss_codeScenario = ObjGraphiques.og_codeScenario ) )"
        ' These WHERE tests on ObjGraphiques drop rows where the left join found no graphic
        ' object, so only codes with a matching 'Scenario' object come back.
        sqlQuery += " WHERE ScenarioSousTranches.ss_codeScenario = ObjGraphiques.og_codeSousScenario AND ObjGraphiques.og_type = 'Scenario'"
        sqlQuery += " AND ScenarioSousTranches.ss_codeScenario <> 'Z999'"
        ' codeSousTranche is an Integer and is appended as a bare number.
        sqlQuery += " AND ScenarioSousTranches.ss_codeSousTranche = " & codeSousTranche
        If actif Then
            sqlQuery += " AND Scenarii.sc_actif = " & Communs.RenvoiBoolean(True)
        End If
        If regimeSocial <> 0 Then
            ' LIKE _ matches exactly one character, so regimeSocial = 5 gives __5_, keeping
            ' four-character codes whose third character is 5, plus any four-character code
            ' starting with B or C; a two-digit value such as 12 gives the five-character pattern
            ' __12_.
            sqlQuery += " AND (Scenarii.sc_code like '__" & regimeSocial & "_' OR Scenarii.sc_code like 'B___' OR Scenarii.sc_code like 'C___')"
        End If
        sqlQuery += " ORDER BY sc_code"

        Try
            If ObjGestionBD.ExecuteSelect(sqlQuery, dst, "Scenarii") Then
                SelectScenariiOfSousTranche = dst
            Else
                SelectScenariiOfSousTranche = New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.SelectScenariiOfSousTranche : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
            SelectScenariiOfSousTranche = New DataSet
        End Try
    End Function

    Public Shared Function ListeScenarioOfSousTranche(ByVal codeSousTranche As Integer, Optional ByVal actif As Boolean = False, Optional ByVal regimeSocial As Integer = 0) As System.Collections.ArrayList
        ' Same row-to-object mapping as ListeScenario, fed by SelectScenariiOfSousTranche; an
        ' exception returns an empty list.
        ListeScenarioOfSousTranche = New ArrayList

        Dim obj As Scenario
        Dim dst As DataSet

        Try
            dst = Scenario.SelectScenariiOfSousTranche(codeSousTranche, actif, regimeSocial, Nothing)
            For i As Integer = 0 To dst.Tables("Scenarii").Rows.Count - 1
                obj = New Scenario

                If Not IsDBNull(dst.Tables(0).Rows(i).Item("sc_dateCreation")) Then
                    obj.DateCreation = Convert.ToDateTime(dst.Tables(0).Rows(i).Item("sc_dateCreation"))
                End If
                If Not IsDBNull(dst.Tables(0).Rows(i).Item("sc_dateModif")) Then
                    obj.DateModification = Convert.ToDateTime(dst.Tables(0).Rows(i).Item("sc_dateModif"))
                End If
                obj.UtilisateurCreation = dst.Tables(0).Rows(i).Item("sc_utilCreation").ToString
                obj.UtilisateurModification = dst.Tables(0).Rows(i).Item("sc_utilModif").ToString
                obj.CodeScenario = dst.Tables(0).Rows(i).Item("sc_code").ToString
                obj.FichierVisio = dst.Tables(0).Rows(i).Item("sc_fichierVisio").ToString
                If Not IsDBNull(dst.Tables(0).Rows(i).Item("sc_actif")) Then
                    obj.Actif = CBool(dst.Tables(0).Rows(i).Item("sc_actif"))
                End If
                obj.LibelleCourt = dst.Tables(0).Rows(i).Item("sc_libelleCourt").ToString

                ListeScenarioOfSousTranche.Add(obj)
            Next
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.ListeScenarioOfSousTranche", LoggingManager.eTypeLogApplication.Log_Seul)
            ListeScenarioOfSousTranche = New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer codes linked to one scenario in whatever order the database returns
    ''' them, since the query has no ORDER BY.
    ''' </summary>
    Public Shared Function ListeSousTrancheOfScenario(ByVal codeScenario As String) As System.Collections.ArrayList
        Dim sqlQuery As String = String.Empty
        Dim dst As DataSet = Nothing
        Dim lstBordereaux As ArrayList = New ArrayList
        sqlQuery += " SELECT *"
        sqlQuery += " FROM ScenarioSousTranches"
        sqlQuery += " WHERE ss_codeScenario = " & Communs.DoubleLesQuotes(codeScenario)

        Try
            If ObjGestionBD.ExecuteSelect(sqlQuery, dst, "SousTranches") Then
                For i As Integer = 0 To dst.Tables("SousTranches").Rows.Count - 1
                    ' Each code is converted with CInt, giving the same element shape the
                    ' SousTranches list holds for a later update.
                    lstBordereaux.Add(CInt(dst.Tables(0).Rows(i).Item("ss_codeSousTranche")))
                Next

                ListeSousTrancheOfScenario = lstBordereaux
            Else
                ' A failed select gives an empty list, the same result as a scenario with no
                ' links.
                ListeSousTrancheOfScenario = New ArrayList
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.ListeSousTrancheOfScenario : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
            ListeSousTrancheOfScenario = New ArrayList
        End Try
    End Function

    Public Shared Function ActiveScenarii(ByVal codesScenarii As ArrayList, ByVal actif As Boolean) As Integer
        Dim nb As Integer = 0
        ' Builds a single UPDATE covering every kept code, so all of them change in one statement.
        Dim sqlQuery As String = "UPDATE Scenarii SET sc_actif = "
        If actif Then
            sqlQuery += RenvoiBoolean(True)
        Else
            sqlQuery += RenvoiBoolean(False)
        End If
        sqlQuery += " WHERE"
        For Each codeScenario As String In codesScenarii
            ' A code enters the IN list only when SelectScenario returns a DataSet holding at
            ' least one table.
            If SelectScenario(codeScenario).Tables.Count <> 0 Then
                nb += 1
                ' The first kept code opens the IN list and later ones follow after a comma: codes
                ' A and B give WHERE sc_code IN (A, B), each value as DoubleLesQuotes returns it.
                If nb = 1 Then
                    sqlQuery += " sc_code IN (" & DoubleLesQuotes(codeScenario)
                Else
                    sqlQuery += ", " & DoubleLesQuotes(codeScenario)
                End If
            End If
        Next
        sqlQuery += ")"
        ' When no code was kept the text ends in WHERE), so the method returns 0 without running
        ' anything.
        If sqlQuery.EndsWith("WHERE)") Then
            ActiveScenarii = 0
            Exit Function
        End If

        Try
            ' Returns ExecuteRequete's result directly, or -1 after logging an exception.
            ActiveScenarii = ObjGestionBD.ExecuteRequete(sqlQuery)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.UpdateScenario : " & sqlQuery, LoggingManager.eTypeLogApplication.Log_Seul)
            ActiveScenarii = -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed og_texte of the joined graphic object when exactly one row matches; zero
    ''' or several rows give the literal Erreur and an exception gives Exception, both plain strings
    ''' a caller must test for.
    ''' </summary>
    Public Shared Function Nom(ByVal codeScenario As String) As String
        Try
            Dim dst As DataSet
            dst = Scenario.SelectScenario(codeScenario, Nothing, Nothing, True, False, Scenario.eTypeScenario.Xpeo, Nothing, Nothing, Nothing, Nothing)
            If dst.Tables("Scenarii").Rows.Count = 1 Then
                Nom = dst.Tables(0).Rows(0).Item("og_texte").ToString.Trim
            Else
                Nom = "Erreur"
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Scenario.Nom : ", LoggingManager.eTypeLogApplication.Log_Seul)
            Nom = "Exception"
        End Try
    End Function

#End Region

#Region "Enumération"
    ''' <summary>
    ''' Members start at 1, so an eTri variable left at its default 0 matches neither.
    ''' </summary>
    Public Enum eTri
        LibelleScenario = 1
        CodeScenario = 2
    End Enum
#End Region

End Class
