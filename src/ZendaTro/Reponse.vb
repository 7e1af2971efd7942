Option Compare Text

Imports ZendaTro.Welvovo.Core

''' <summary>
''' .NET BusinessClass (Company Logic) class for Reponses table and view
''' </summary>
Public Class Reponse

    ''' <summary>
    ''' Only Commentaire and UtilisateurCreation go through their property setters here, so they are
    ''' trimmed and turned from Nothing into an empty string, while the other arguments are stored
    ''' as given. When no connection is passed, the instance falls back to ObjGestionBDClient.
    ''' </summary>
    Public Sub New(ByVal codeQuestion As String, ByVal codeClient As String, ByVal numeroEtude As Integer, _
                   ByVal libelle As String, ByVal commentaire As String, ByVal dateCreation As Date, Optional ByVal utilisateurCreation As String = "", _
                   Optional ByVal imprimeCommentaire As Boolean = False, Optional ByVal bdd As GestionBD = Nothing)
        MyBase.New()
        _codeQuestion = codeQuestion
        _codeClient = codeClient
        _numeroEtude = numeroEtude
        _libelle = libelle
        Me.Commentaire = commentaire
        _dateCreation = dateCreation
        Me.UtilisateurCreation = utilisateurCreation
        _imprimeCommentaire = imprimeCommentaire

        If Not bdd Is Nothing Then
            _bdd = bdd
        Else
            _bdd = ObjGestionBDClient
        End If


    End Sub
    ''' <summary>
    ''' Builds an empty answer on the default client connection. The Nothing passed for the date
    ''' becomes Date.MinValue, and the Nothing passed for the Boolean becomes False.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing, 0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Builds an empty answer bound to the given connection, which Insert, Update and Delete will
    ''' then use instead of ObjGestionBDClient.
    ''' </summary>
    Public Sub New(bdd As GestionBD)
        Me.New(Nothing, Nothing, 0, Nothing, Nothing, Nothing, Nothing, Nothing, bdd)
    End Sub
    ''' <summary>
    ''' Copies only the question code, client code, study number, answer text and comment, and runs
    ''' them back through the setters. The date, user, print flag and modifie stay at their
    ''' defaults, and Bdd stays Nothing, so database calls on the copy go to ObjGestionBDClient.
    ''' </summary>
    Public Sub New(ByVal reponseParent As Reponse)
        CodeQuestion = reponseParent.CodeQuestion
        CodeClient = reponseParent.CodeClient
        NumeroEtude = reponseParent.NumeroEtude
        Libelle = reponseParent.Libelle
        Commentaire = reponseParent.Commentaire
    End Sub

    ''' <summary>
    ''' Insert a new Reponse in the database
    ''' </summary>
    ''' <returns>Returns the value returned by the insert query, -1 on error</returns>
    Public Function Insert() As Integer

        ' The query text is declared outside the Try so that the Catch can write the exact SQL
        ' into the log.
        Dim requete As String = String.Empty

        Dim toRetour As Object
        Dim bddCourante As GestionBD
        ' Uses the instance connection when one is set, and otherwise the shared client
        ' connection. Update, Delete and the shared methods choose their connection the same way.
        If Not (Bdd Is Nothing) Then
            bddCourante = Bdd
        Else
            bddCourante = ObjGestionBDClient
        End If

        ' Each value is quoted by the connection's own helpers, so text, date and Boolean literals
        ' take the form that connection expects.
        Try
            requete = String.Empty
            requete += "INSERT INTO Reponses ("
            requete += " rp_codeQuestion,"
            requete += " rp_codeClient,"
            requete += " rp_numeroEtude,"
            requete += " rp_reponse,"
            requete += " rp_commentaire,"
            requete += " rp_dateCreation,"
            requete += " rp_utilCreation,"
            requete += " rp_imprimeCommentaire"
            requete += ") VALUES ("
            requete += bddCourante.DoubleLesQuotes(_codeQuestion) & ", "
            requete += bddCourante.DoubleLesQuotes(_codeClient) & ", "
            requete += _numeroEtude & ", "
            requete += bddCourante.DoubleLesQuotes(_libelle) & ", "
            requete += bddCourante.DoubleLesQuotes(_commentaire) & ", "
            ' The creation column is stamped with the current time, not with the DateCreation
            ' property, so a DateCreation value set before Insert never reaches the row.
            requete += bddCourante.FormatDate(Now(), GestionBD.eFormatageDate.LES_DEUX) & ", "
            requete += bddCourante.DoubleLesQuotes(_utilisateurCreation) & ", "
            requete += bddCourante.RenvoiBoolean(_imprimeCommentaire)
            requete += ")"
            ' The scalar returned by ExecuteRequete becomes the result. mettreAjour counts an
            ' insert as successful only when this value is 1.
            toRetour = bddCourante.ExecuteRequete(requete, "", 30, True)
            ' A Nothing result is reported as -1, the same value an exception gives, so callers
            ' cannot tell the two cases apart.
            If Not toRetour Is Nothing Then
                Return CInt(toRetour)
            Else
                Return -1
            End If
        Catch ex As Exception
            ' Exceptions are logged with the SQL and never rethrown; the caller only sees -1.
            LoggingManager.LogException(ex, "Reponse.Insert : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Update the current Reponse in the database
    ''' </summary>
    ''' <returns>Returns the number of updated rows</returns>
    Public Function Update() As Integer

        ' The query is built outside the Try, so an exception thrown while quoting the values is
        ' not caught here.
        Dim requete As String = String.Empty

        Dim bddCourante As GestionBD
        If Not (Bdd Is Nothing) Then
            bddCourante = Bdd
        Else
            bddCourante = ObjGestionBDClient
        End If

        ' Only the answer text, the comment and the print flag are rewritten. The row is found by
        ' the question, client and study triple, which works as the row's key throughout this
        ' class.
        requete = "UPDATE Reponses"
        requete += " SET"
        requete += " rp_reponse = " & DoubleLesQuotes(_libelle) & ","
        requete += " rp_commentaire = " & DoubleLesQuotes(_commentaire) & ","
        requete += " rp_imprimeCommentaire = " & RenvoiBoolean(_imprimeCommentaire)
        requete += " WHERE rp_codeQuestion = " & DoubleLesQuotes(_codeQuestion) _
                    & " AND rp_codeClient = " & DoubleLesQuotes(_codeClient) _
                    & " AND rp_numeroEtude = " & _numeroEtude

        Try
            ' Returns the number of affected rows. A result of 0 means no row matched, and
            ' mettreAjour then falls back to Insert.
            Return bddCourante.ExecuteRequete(requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Reponse.Update : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Delete the current Reponse in the database
    ''' </summary>
    ''' <returns>Retourne le nombre de lignes supprimées</returns>
    Public Function Delete() As Integer

        Dim requete As String

        Dim bddCourante As GestionBD
        If Not (Bdd Is Nothing) Then
            bddCourante = Bdd
        Else
            bddCourante = ObjGestionBDClient
        End If

        ' Removes only the row matching this instance's question, client and study. Rows of other
        ' studies, including the preliminary study -1, are left in place.
        requete = "DELETE FROM Reponses WHERE rp_codeQuestion = " & DoubleLesQuotes(_codeQuestion) _
                    & " AND rp_codeClient = " & DoubleLesQuotes(_codeClient) _
                    & " AND rp_numeroEtude = " & _numeroEtude

        Try
            ' Returns the number of deleted rows, or -1 after logging an exception.
            Return bddCourante.ExecuteRequete(requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Reponse.Delete : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Permet de supprimer toutes les réponses de l'étude 
    ''' </summary>
    Public Shared Function SuppressionReponsesEtude(ByVal codeClient As String, ByVal numeroEtude As Integer, Optional bdd As GestionBD = Nothing) As Integer

        ' Deletes every answer of one client for one study number. Preliminary answers stored
        ' under -1 are removed only when -1 itself is passed.
        Dim requete As String

        Dim bddCourante As GestionBD
        If Not (bdd Is Nothing) Then
            bddCourante = bdd
        Else
            bddCourante = ObjGestionBDClient
        End If

        requete = "DELETE FROM Reponses WHERE rp_codeClient = " & DoubleLesQuotes(codeClient) _
                    & " AND rp_numeroEtude = " & numeroEtude

        Try
            Return bddCourante.ExecuteRequete(requete, "", 30, True)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Reponse.SuppressionReponsesEtude : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Builds a dynamic SELECT in which every filter is optional. Because comparing a String with
    ''' Nothing in VB also matches an empty string, an empty code is treated as if no code were
    ''' given. Option Compare Text makes these comparisons case-insensitive.
    ''' </summary>
    Public Shared Function SelectReponse(Optional ByVal codeQuestion As String = Nothing, _
                                         Optional ByVal codeClient As String = Nothing, _
                                         Optional ByVal numeroEtude As Integer = 0, _
                                         Optional ByVal champRecherche As String = Nothing, _
                                         Optional ByVal strRecherche As String = Nothing, _
                                         Optional ByVal numeroEtudeMAX As Boolean = False, _
                                         Optional ByVal bdd As GestionBD = Nothing, _
                                         Optional ByVal avecReponsePreliminaire As Boolean = False, _
                                         Optional ByVal AvecEtudePrecedente As Boolean = False) As DataSet
        Dim requete As String = String.Empty
        Dim dsRetour As DataSet = Nothing

        Dim bddCourante As GestionBD
        If Not (bdd Is Nothing) Then
            bddCourante = bdd
        Else
            bddCourante = ObjGestionBDClient
        End If

        requete += "SELECT *"
        ' The always-present predicate lets every later filter start with AND. It also leaves out
        ' rows whose question code is empty.
        requete += " FROM Reponses WHERE rp_codeQuestion <> " & DoubleLesQuotes("")

        If codeQuestion <> Nothing Then
            requete += " AND rp_codeQuestion = " & DoubleLesQuotes(codeQuestion)
        End If
        If codeClient <> Nothing Then
            requete += " AND rp_codeClient = " & DoubleLesQuotes(codeClient)
        End If

        ' An opening parenthesis groups the study alternatives, and the branches below must close
        ' it. For example, study 5 with both flags set gives "AND ( rp_numeroEtude = 5 OR
        ' rp_numeroEtude=4 OR rp_numeroEtude= -1 )".
        If numeroEtude <> 0 Then
            requete += " AND ( rp_numeroEtude = " & numeroEtude
        End If
        If numeroEtude <> 0 Then
            If AvecEtudePrecedente = True Then
                requete += " OR rp_numeroEtude=" & numeroEtude - 1
            End If
        End If

        ' With no study number, asking for preliminary answers gives a self-contained "AND
        ' (rp_numeroEtude= -1)". With a study number, this branch closes the group opened above.
        If avecReponsePreliminaire = True Then
            If numeroEtude <> 0 Then
                requete += " OR rp_numeroEtude= -1 )"
            Else
                requete += " AND (rp_numeroEtude= -1)"
            End If
        ElseIf numeroEtude <> 0 Then
            requete += " )"
        End If


        ' The search column is put into the SQL as raw text, so it is first checked against
        ' _colonnesReponses without regard to case. An unknown name is logged and returns an empty
        ' DataSet without any query being run.
        If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
            Dim champ As String = champRecherche.Trim()
            If Not Array.Exists(_colonnesReponses, Function(c) String.Equals(c, champ, StringComparison.OrdinalIgnoreCase)) Then
                LoggingManager.LogException(Nothing, "Reponse.SelectReponse : champ de recherche inconnu " & champRecherche, LoggingManager.eTypeLogApplication.Log_Seul)
                Return New DataSet()
            End If
            requete += " AND " & champ & " LIKE " & DoubleLesQuotes("%" & strRecherche & "%")
        End If

        ' Restricts results to the client's highest study number, found with a subquery over all
        ' of that client's rows, or to the preliminary study -1. This filter is ignored when no
        ' client code is given.
        If numeroEtudeMAX AndAlso codeClient <> Nothing Then
            requete += " AND ( rp_numeroEtude = (SELECT MAX(rp_numeroEtude) FROM Reponses WHERE rp_codeClient = " & DoubleLesQuotes(codeClient) & ")" _
                        & " OR rp_numeroEtude = -1 )"
        End If

        ' Results come back newest study first, so preliminary rows with -1 come last.
        requete += " ORDER BY rp_numeroEtude DESC"

        Try
            ' ExecuteSelect fills dsRetour through its argument. When it reports failure, an empty
            ' DataSet is returned in place of Nothing.
            If bddCourante.ExecuteSelect(requete, dsRetour, "Reponses", "", 30) Then
                Return dsRetour
            Else
                'Retour vable car aucune donnée est sensé être réernvoyée par cette fonction
                Return New DataSet()
            End If
        Catch ex As Exception
            ' Any exception is logged with the SQL, and the caller gets an empty DataSet.
            LoggingManager.LogException(ex, "Reponse.SelectReponse : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet()
        End Try

    End Function

    ''' <summary>
    ''' Get a collection of Reponses from the DB
    ''' </summary>
    Public Shared Function ListeReponse(Optional ByVal codeQuestion As String = Nothing, _
                                         Optional ByVal codeClient As String = Nothing, _
                                         Optional ByVal numeroEtude As Integer = 0, _
                                         Optional ByVal champRecherche As String = Nothing, _
                                         Optional ByVal strRecherche As String = Nothing, _
                                         Optional ByVal numeroEtudeMAX As Boolean = False, _
                                         Optional ByVal bdd As GestionBD = Nothing, _
                                         Optional ByVal avecEtudePrelim As Boolean = False, _
                                         Optional ByVal AvecEtudePrecedente As Boolean = False) As ArrayList

        ' Turns each row from SelectReponse into a Reponse object, keeping the descending study
        ' order.
        Dim dataset As DataSet
        Dim reponse As Reponse
        Dim liste As ArrayList = New ArrayList

        Try

            dataset = SelectReponse(codeQuestion, codeClient, numeroEtude, champRecherche, strRecherche, numeroEtudeMAX, bdd, avecEtudePrelim, AvecEtudePrecedente)
            Dim i As Integer
            ' When SelectReponse returns a DataSet with no Reponses table, the exception that
            ' follows lands in the Catch, which also returns an empty list.
            For i = 0 To dataset.Tables("Reponses").Rows.Count - 1

                ' Each answer gets the bdd used to read the rows, or ObjGestionBDClient when it is
                ' Nothing.
                reponse = New Reponse(bdd)

                ' A null date, study number or print flag leaves the property at its default:
                ' MinValue, 0 or False. The text columns go through ToString, so a null becomes an
                ' empty string.
                If Not IsDBNull(dataset.Tables(0).Rows(i).Item("rp_dateCreation")) Then
                    reponse.DateCreation = Convert.ToDateTime(dataset.Tables(0).Rows(i).Item("rp_dateCreation"))
                End If
                reponse.UtilisateurCreation = dataset.Tables(0).Rows(i).Item("rp_utilCreation").ToString()
                reponse.CodeQuestion = dataset.Tables(0).Rows(i).Item("rp_codeQuestion").ToString()
                reponse.CodeClient = dataset.Tables(0).Rows(i).Item("rp_codeClient").ToString()
                If Not IsDBNull(dataset.Tables(0).Rows(i).Item("rp_numeroEtude")) Then
                    reponse.NumeroEtude = CInt(dataset.Tables(0).Rows(i).Item("rp_numeroEtude"))
                End If
                reponse.Libelle = dataset.Tables(0).Rows(i).Item("rp_reponse").ToString()
                reponse.Commentaire = dataset.Tables(0).Rows(i).Item("rp_commentaire").ToString()
                If Not IsDBNull(dataset.Tables(0).Rows(i).Item("rp_imprimeCommentaire")) Then
                    reponse.ImprimeCommentaire = CBool(dataset.Tables(0).Rows(i).Item("rp_imprimeCommentaire"))
                End If
                liste.Add(reponse)

            Next

            Return liste
        Catch ex As Exception
            LoggingManager.LogException(ex, "Reponse.ListeReponse", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList()
        End Try
    End Function

    ''' <summary>
    ''' Reduces a client's answers to one per question, keyed by the question code converted to an
    ''' Integer. When several studies answered the same question, the rule below picks which one is
    ''' kept.
    ''' </summary>
    Public Shared Function ListeReponseHT(Optional ByVal codeClient As String = Nothing, _
                                         Optional ByVal numeroEtude As Integer = 0, _
                                         Optional ByVal bdd As GestionBD = Nothing, _
                                         Optional ByVal avecEtudePrelim As Boolean = False, _
                                         Optional ByVal AvecEtudePrecedente As Boolean = False) As Generic.Dictionary(Of Integer, Reponse)

        ' The search arguments are passed as Nothing, and numeroEtudeMAX is given Nothing, which
        ' becomes False, so only the client, study, preliminary and previous-study filters apply.
        Dim liste As ArrayList = ListeReponse(Nothing, codeClient, numeroEtude, Nothing, Nothing, Nothing, bdd, avecEtudePrelim, AvecEtudePrecedente)
        Dim dicoReponse As Generic.Dictionary(Of Integer, Reponse) = New Generic.Dictionary(Of Integer, Reponse)

        For Each reponse As Reponse In liste
            If dicoReponse.ContainsKey(reponse.CodeQuestion) Then
                ' Once a preliminary answer (-1) is kept it is never replaced; otherwise a higher
                ' study or a preliminary answer takes its place. Example: rows arrive for studies
                ' 5, 4 and -1. Study 5 is kept, study 4 does not replace it, and -1 then replaces
                ' it.
                If dicoReponse(reponse.CodeQuestion).NumeroEtude <> -1 AndAlso (dicoReponse(reponse.CodeQuestion).NumeroEtude < reponse.NumeroEtude OrElse reponse.NumeroEtude = -1) Then
                    dicoReponse(reponse.CodeQuestion) = reponse
                End If
            Else
                dicoReponse.Add(reponse.CodeQuestion, reponse)
            End If
        Next

        Return dicoReponse

    End Function

    ''' <summary>
    ''' Saves the flagged answers in one transaction on ObjGestionBDClient. The value -2 for
    ''' numeroEtudeCourant and Nothing for numeroClientCourant switch the two consistency checks
    ''' off. The method returns True only when the transaction is committed.
    ''' </summary>
    Public Shared Function mettreAjour(ByVal dicoReponses As Generic.Dictionary(Of Integer, Reponse), _
                                Optional ByVal numeroEtudeCourant As Integer = -2, _
                                Optional ByVal numeroClientCourant As String = Nothing) As Boolean

        Dim ok As Boolean = True
        ' Once either check fails, this flag is never reset, so the failing entry and every later
        ' entry are skipped. The skipped entries still leave ok True, and the rest is committed.
        Dim bClientDifferent = False

        Try

            ' The transaction has to be open before any Update or Insert, so that a failure
            ' part-way through can undo every earlier write in the loop.
            ObjGestionBDClient.DebutTransaction()

            For Each idx As Integer In dicoReponses.Keys

                If numeroEtudeCourant <> -2 Then
                    ' An answer from a study later than the current one is logged and stops
                    ' further saving.
                    If dicoReponses(idx).NumeroEtude > numeroEtudeCourant Then
                        LoggingManager.LogException(Nothing, "Code Etude Courant < NumeroEtude de la question " & idx, LoggingManager.eTypeLogApplication.Log_Seul)
                        bClientDifferent = True
                    End If
                End If

                If Not numeroClientCourant Is Nothing Then
                    If dicoReponses(idx).CodeClient <> numeroClientCourant Then
                        LoggingManager.LogException(Nothing, "Code Client Courant <> codeClient de la question " & idx, LoggingManager.eTypeLogApplication.Log_Seul)
                        bClientDifferent = True

                    End If
                End If

                ' Unmodified answers are skipped, because ok stays True from the previous entry. A
                ' modified answer is updated first; if Update does not touch exactly one row, it
                ' is inserted instead.
                If Not bClientDifferent Then
                    If dicoReponses(idx).modifie Then
                        ok = dicoReponses(idx).Update = 1
                    End If
                    If Not ok Then
                        ok = dicoReponses(idx).Insert = 1
                    End If
                    ' The first answer that can be neither updated nor inserted stops the loop,
                    ' and the whole transaction is rolled back below.
                    If Not ok Then
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any exception, including one from DebutTransaction, leads to a rollback.
            ok = False
        End Try

        If ok Then
            ObjGestionBDClient.ValideTransaction()
            Return True
        Else
            ObjGestionBDClient.AnnuleTransaction()
            Return False
        End If

    End Function

    ''' <summary>
    ''' Fills HTReponsesCopie with detached copies of the answers. The value -2 for etude copies
    ''' every study; any other value copies only that study and the preliminary answers (-1).
    ''' Because the argument is ByRef, a Nothing target is replaced by a new dictionary that the
    ''' caller receives.
    ''' </summary>
    Public Shared Sub RecopierDico(ByVal HTReponses As Generic.Dictionary(Of Integer, Reponse), _
                                            ByRef HTReponsesCopie As Generic.Dictionary(Of Integer, Reponse), _
                                            Optional ByVal etude As Integer = -2)

        Try

            If HTReponsesCopie Is Nothing Then
                HTReponsesCopie = New Generic.Dictionary(Of Integer, Reponse)
            End If

            ' The target is emptied first, so entries left from an earlier copy never survive.
            If HTReponsesCopie.Keys.Count > 0 Then
                HTReponsesCopie.Clear()
            End If

            If Not HTReponses Is Nothing Then
                For Each oReponse As Reponse In HTReponses.Values
                    Dim oReponseCopie As Reponse = New Reponse(oReponse)
                    ' Copies are made through the copy constructor, so they carry modifie = False
                    ' and no connection, and changes to them do not touch the source objects.
                    If etude = -2 OrElse oReponseCopie.NumeroEtude = etude OrElse oReponseCopie.NumeroEtude = -1 Then
                        ' When two sources share a question code, the first one met in the source
                        ' order is kept.
                        If Not HTReponsesCopie.ContainsKey(oReponseCopie.CodeQuestion) Then
                            HTReponsesCopie.Add(oReponseCopie.CodeQuestion, oReponseCopie)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' A failure is logged and swallowed, and the target keeps whatever was copied before
            ' the error.
            LoggingManager.LogException(ex, "Reponses.recopieHT", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub


    Private _codeQuestion As String
    Private _codeClient As String
    Private _numeroEtude As Integer
    Private _libelle As String
    Private _commentaire As String
    Private _dateCreation As Date
    Private _utilisateurCreation As String
    Private _imprimeCommentaire As Boolean
    ''' <summary>
    ''' Set by callers to mark an answer for saving. mettreAjour only writes answers whose flag is
    ''' True.
    ''' </summary>
    Public modifie As Boolean = False

    ''' <summary>
    ''' List of the allowed search columns. SelectReponse checks champRecherche against it before
    ''' putting that name directly into the SQL.
    ''' </summary>
    Private Shared ReadOnly _colonnesReponses As String() = {"rp_codeQuestion", "rp_codeClient", "rp_numeroEtude", "rp_reponse", _
                                                             "rp_commentaire", "rp_dateCreation", "rp_utilCreation", "rp_imprimeCommentaire"}

    ''' <summary>
    ''' Per-instance connection. When it is Nothing, Insert, Update and Delete use
    ''' ObjGestionBDClient.
    ''' </summary>
    Private _bdd As GestionBD

    ''' <summary>
    ''' Question's code
    ''' </summary>
    ''' <value>Use CodeQuestion property to get or set a value for the column CodeQuestion</value>
    ''' <returns>CodeQuestion property returns value of the column CodeQuestion</returns>
    Public Property CodeQuestion() As String
        Get
            Return _codeQuestion
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string. Other values are trimmed and cut to 10 characters:
            ' for example, "  ABCDEFGHIJKL " becomes "ABCDEFGHIJ".
            If value Is Nothing Then
                _codeQuestion = String.Empty
            ElseIf value.Trim().Length <= 10 Then
                _codeQuestion = value.Trim
            Else
                _codeQuestion = value.Trim().Substring(0, 10)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Client's code
    ''' </summary>
    ''' <value>Use CodeClient property to get or set a value for the column CodeClient</value>
    ''' <returns>CodeClient property returns value of the column CodeClient</returns>
    Public Property CodeClient() As String
        Get
            Return _codeClient
        End Get
        Set(ByVal value As String)
            ' Same rule as CodeQuestion but with a 20-character limit, so a client code longer
            ' than that is silently truncated before it is used in the WHERE clauses.
            If value Is Nothing Then
                _codeClient = String.Empty
            ElseIf value.Trim().Length <= 20 Then
                _codeClient = value.Trim
            Else
                _codeClient = value.Trim().Substring(0, 20)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Study's number
    ''' </summary>
    ''' <value>Use NumeroEtude property to get or set a value for the column NumeroEtude</value>
    ''' <returns>NumeroEtude property returns value of the column NumeroEtude</returns>
    Public Property NumeroEtude() As Integer
        Get
            Return _numeroEtude
        End Get
        Set(ByVal value As Integer)
            _numeroEtude = value
        End Set
    End Property
    ''' <summary>
    ''' Answer value
    ''' </summary>
    ''' <value>Use Libelle property to get or set a value for the column Libelle</value>
    ''' <returns>Libelle property returns value of the column Libelle</returns>
    Public Property Libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal value As String)
            ' The answer text is trimmed and never left as Nothing. It has no length limit, unlike
            ' the codes.
            If value Is Nothing Then
                _libelle = String.Empty
            Else
                _libelle = value.Trim
            End If

        End Set
    End Property
    ''' <summary>
    ''' Comment for the question of a client
    ''' </summary>
    ''' <value>Use Commentaire property to get or set a value for the column Commentaire</value>
    ''' <returns>Commentaire property returns value of the column Commentaire</returns>
    Public Property Commentaire() As String
        Get
            Return _commentaire
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _commentaire = String.Empty
            Else
                _commentaire = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Creation's date of the line
    ''' </summary>
    ''' <value>Use DateCreation property to get or set a value for the column DateCreation</value>
    ''' <returns>DateCreation property returns value of the column DateCreation</returns>
    Public Property DateCreation() As Date
        Get
            Dim pasUtil As Long = _dateCreation.Ticks
            Return _dateCreation
        End Get
        Set(ByVal value As Date)
            ' A Date assigned Nothing equals MinValue, and New DateTime(0) is that same value, so
            ' both branches end up storing MinValue for an empty date.
            If value <> Nothing Then
                _dateCreation = value
            Else
                _dateCreation = New DateTime(0)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Creating's user
    ''' </summary>
    ''' <value>Use UtilisateurCreation property to get or set a value for the column UtilisateurCreation</value>
    ''' <returns>UtilisateurCreation property returns value of the column UtilisateurCreation</returns>
    Public Property UtilisateurCreation() As String
        Get
            Return _utilisateurCreation
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string; other values are trimmed and limited to 20
            ' characters, like CodeClient.
            If value Is Nothing Then
                _utilisateurCreation = String.Empty
            ElseIf value.Trim().Length <= 20 Then
                _utilisateurCreation = value.Trim
            Else
                _utilisateurCreation = value.Trim().Substring(0, 20)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Précise si les commentaires doivent être imprimés dans la masque de saisie
    ''' </summary>
    ''' <value>Use ImprimeCommentaire property to get or set a value for the column ImprimeCommentaire</value>
    ''' <returns>ImprimeCommentaire property returns value of the column ImprimeCommentaire</returns>
    Public Property ImprimeCommentaire() As Boolean
        Get
            Return _imprimeCommentaire
        End Get
        Set(ByVal value As Boolean)
            _imprimeCommentaire = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this after construction redirects later Insert, Update and Delete calls. Setting it
    ''' to Nothing makes them fall back to ObjGestionBDClient.
    ''' </summary>
    Public Property Bdd() As GestionBD
        Get
            Return _bdd
        End Get
        Set(ByVal value As GestionBD)
            _bdd = value
        End Set
    End Property


End Class
