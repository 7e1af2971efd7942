Imports ZendaTro.Welvovo.Core

Public Class RegimesGroupes

    ''' <summary>
    ''' Group code, used as the key in every WHERE clause; the property setter keeps at most its
    ''' first 10 characters, so "ABCDEFGHIJKL" is stored as "ABCDEFGHIJ".
    ''' </summary>
    Private _code As String
    Public Property Code() As String
        Get
            Code = _code
        End Get
        Set(ByVal Value As String)
            ' Truncation happens here on every assignment, including when RetourneRegimesGroupes
            ' reads a row back, but not through the constructor, which writes the field directly.
            If Value.Length > 10 Then
                _code = Value.Substring(0, 10)
            Else
                _code = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Label, cut to its first 250 characters by the setter; SelectRegimesGroupes sorts its results
    ''' on this column.
    ''' </summary>
    Private _libelle As String
    Public Property Libelle() As String
        Get
            Libelle = _libelle
        End Get
        Set(ByVal Value As String)
            If Value.Length > 250 Then
                _libelle = Value.Substring(0, 250)
            Else
                _libelle = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Free description with no length limit in this class; searched by substring in
    ''' SelectRegimesGroupes.
    ''' </summary>
    Private _description As String
    Public Property Description() As String
        Get
            Description = _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property

    ''' <summary>
    ''' Question for quarters earned; only its CodeQuestion is persisted, in column
    ''' rg_QTrimAcquisSynthese.
    ''' </summary>
    Private _questionTrimAcquisSynthese As Question
    Public Property QuestionTrimAcquisSynthese() As Question
        Get
            QuestionTrimAcquisSynthese = _questionTrimAcquisSynthese
        End Get
        Set(ByVal value As Question)
            _questionTrimAcquisSynthese = value
        End Set
    End Property

    ''' <summary>
    ''' Question for quarters still to earn; persisted by CodeQuestion in rg_QTrimAAcquerirSynthese.
    ''' </summary>
    Private _questionTrimAAcquerirSynthese As Question
    Public Property QuestionTrimAAcquerirSynthese() As Question
        Get
            QuestionTrimAAcquerirSynthese = _questionTrimAAcquerirSynthese
        End Get
        Set(ByVal value As Question)
            _questionTrimAAcquerirSynthese = value
        End Set
    End Property

    ''' <summary>
    ''' Question for equivalent quarters; persisted by CodeQuestion in rg_QTrimEquivalents.
    ''' </summary>
    Private _questionTrimEquivalents As Question
    Public Property QuestionTrimEquivalents() As Question
        Get
            QuestionTrimEquivalents = _questionTrimEquivalents
        End Get
        Set(ByVal value As Question)
            _questionTrimEquivalents = value
        End Set
    End Property

    ''' <summary>
    ''' Every argument is optional, so New() gives an empty group that RetourneRegimesGroupes then
    ''' fills field by field; values passed here bypass the setter truncation.
    ''' </summary>
    Public Sub New(Optional ByVal monCode As String = "", Optional ByVal monLibelle As String = "", Optional ByVal maDescription As String = "", Optional ByVal MaQuestionTrimAcquisSynthese As Question = Nothing, Optional ByVal MaQuestionTrimAAcquerirSynthese As Question = Nothing, Optional ByVal MaQuestionTrimEquivalents As Question = Nothing)
        _code = monCode
        _libelle = monLibelle
        _description = maDescription

        _questionTrimAcquisSynthese = MaQuestionTrimAcquisSynthese
        _questionTrimAAcquerirSynthese = MaQuestionTrimAAcquerirSynthese
        _questionTrimEquivalents = MaQuestionTrimEquivalents
    End Sub
    ''' <summary>
    ''' Returns -2 when a group with the same code already exists, -1 when any exception is raised
    ''' and logged, otherwise the value returned by ObjGestionBD.ExecuteRequete.
    ''' </summary>
    Public Function InsertRegimesGroupes() As Integer
        Try
            Dim QueryStr As String
            Dim res As Integer
            Dim ds As DataSet
            '------------------------------------------------------------------------------
            '   Test si le groupe de régimes est déjà en base auquel cas sortie de la fonction
            '------------------------------------------------------------------------------
            ds = SelectRegimesGroupes(_code)
            ' The duplicate test runs before the INSERT is built; a Nothing dataset from the
            ' search skips the test and the insert is still attempted.
            If Not ds Is Nothing Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return -2
                End If
            End If
            '-----------------------------------------------
            '   Création de la requête SQL
            '-----------------------------------------------
            QueryStr = "INSERT INTO RegimesGroupes("
            QueryStr += " rg_code"
            QueryStr += ", rg_libelle"
            QueryStr += ", rg_description"
            'si je mets des questions dès la creation d'un groupe , il faut les ajouter dans la condition du test de la fermeture du form , sinon une joli erreur va se produire
            '"Ce code n'existe pas.Veuillez le créer d'abord," veut dire qu’on respecte la condition de l’existence de la question avant d’enregistrer dans la table regimegroupe.
            QueryStr += ", rg_QTrimAcquisSynthese"
            QueryStr += ", rg_QTrimAAcquerirSynthese"
            QueryStr += ", rg_QTrimEquivalents"
            QueryStr += ") VALUES ("
            QueryStr += ObjGestionBD.DoubleLesQuotes(_code)
            QueryStr += ", " & ObjGestionBD.DoubleLesQuotes(_libelle)
            QueryStr += ", " & ObjGestionBD.DoubleLesQuotes(_description)

            ' Each question slot writes either its CodeQuestion or a quoted empty value, so the
            ' column list and the value list always keep the same six entries in the same order.
            If _questionTrimAcquisSynthese IsNot Nothing Then
                QueryStr += ", " & ObjGestionBD.DoubleLesQuotes(_questionTrimAcquisSynthese.CodeQuestion)
            Else
                QueryStr += ", " & ObjGestionBD.DoubleLesQuotes("")
            End If

            If _questionTrimAAcquerirSynthese IsNot Nothing Then
                QueryStr += ", " & ObjGestionBD.DoubleLesQuotes(_questionTrimAAcquerirSynthese.CodeQuestion)
            Else
                QueryStr += ", " & ObjGestionBD.DoubleLesQuotes("")
            End If

            If _questionTrimEquivalents IsNot Nothing Then
                QueryStr += ", " & ObjGestionBD.DoubleLesQuotes(_questionTrimEquivalents.CodeQuestion)
            Else
                QueryStr += ", " & ObjGestionBD.DoubleLesQuotes("")
            End If

            QueryStr += ")"

            '-----------------------------------------------
            '   Lancement de la requete
            '-----------------------------------------------
            res = ObjGestionBD.ExecuteRequete(QueryStr, "", 30, True)
            Return res
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesGroupes.InsertRegimesGroupes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Returns -2 when at least one scheme still refers to this group, -1 on a logged exception,
    ''' otherwise the result of ExecuteRequete.
    ''' </summary>
    Public Function DeleteRegimesGroupes() As Integer
        Try
            Dim QueryStr As String
            Dim res As Integer
            Dim ds As DataSet

            '------------------------------------------------------------------------------
            '   Test si le groupe de régime participe à un ou plusieurs régimes regimesgroupes
            '------------------------------------------------------------------------------
            ds = Regimes.SelectRegimes("", "", _code, "", "", -1)
            ' When the scheme search gives Nothing, the usage test is skipped and the DELETE runs
            ' anyway.
            If Not ds Is Nothing Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return -2
                End If
            End If
            '-----------------------------------------------
            '   Création de la requete SQL 'supprimer de la table regimesgroupes
            '-----------------------------------------------
            QueryStr = "DELETE FROM RegimesGroupes "
            QueryStr += " WHERE rg_code = " & ObjGestionBD.DoubleLesQuotes(_code)

            '-----------------------------------------------
            '   Lancement de la requete
            '-----------------------------------------------
            res = ObjGestionBD.ExecuteRequete(QueryStr, "", 30, True)
            Return res

        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesGroupes.DeleteRegimesGroupes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Rewrites label, description and the three question codes for the row whose rg_code equals
    ''' _code; the code itself is never changed, and unlike the insert no existence test is made
    ''' first.
    ''' </summary>
    Function UpdateRegimesGroupes() As Integer
        Try

            Dim QueryStr As String
            Dim res As Integer

            '-----------------------------------------------
            '   Création de la requete SQL.
            '-----------------------------------------------
            QueryStr = "UPDATE RegimesGroupes"
            QueryStr += " SET"
            QueryStr += " rg_libelle = " & ObjGestionBD.DoubleLesQuotes(_libelle)
            QueryStr += ", rg_description = " & ObjGestionBD.DoubleLesQuotes(_description)
            ' A question left as Nothing overwrites the stored code with a quoted empty value, so
            ' clearing a property and updating also clears the column.
            If Not _questionTrimAcquisSynthese Is Nothing Then
                QueryStr += ", rg_QTrimAcquisSynthese = " & ObjGestionBD.DoubleLesQuotes(_questionTrimAcquisSynthese.CodeQuestion)
            Else
                QueryStr += ", rg_QTrimAcquisSynthese = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If Not _questionTrimAAcquerirSynthese Is Nothing Then
                QueryStr += ", rg_QTrimAAcquerirSynthese = " & ObjGestionBD.DoubleLesQuotes(_questionTrimAAcquerirSynthese.CodeQuestion)
            Else
                QueryStr += ", rg_QTrimAAcquerirSynthese = " & ObjGestionBD.DoubleLesQuotes("")
            End If

            If Not _questionTrimEquivalents Is Nothing Then
                QueryStr += ", rg_QTrimEquivalents = " & ObjGestionBD.DoubleLesQuotes(_questionTrimEquivalents.CodeQuestion)
            Else
                QueryStr += ", rg_QTrimEquivalents = " & ObjGestionBD.DoubleLesQuotes("")
            End If


            ' The WHERE clause is appended last, after all SET pairs, so every assignment above
            ' applies only to this group.
            QueryStr += " WHERE rg_code = " & ObjGestionBD.DoubleLesQuotes(_code)

            '-----------------------------------------------
            '   Lancement de la requete
            '-----------------------------------------------
            res = ObjGestionBD.ExecuteRequete(QueryStr, "", 30, True)

            Return res

        Catch ex As Exception
            ' Logs the exception and returns -1, the same failure code as insert and delete.
            LoggingManager.LogException(ex, "Regimes.UpdateRegimesGroupes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row found as a group, or Nothing when the search fails or finds nothing;
    ''' with an empty codeGroupe there is no code filter, so the group with the alphabetically first
    ''' label is returned.
    ''' </summary>
    Public Shared Function ObtenirRegimesGroupes(ByVal codeGroupe As String) As RegimesGroupes
        Dim ds As DataSet
        ds = SelectRegimesGroupes(codeGroupe, "", "")
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Return RetourneRegimesGroupes(ds.Tables(0).Rows(0))
                End If
            End If
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Builds one SELECT over RegimesGroupes: an empty or Nothing argument adds no condition, a
    ''' code must match exactly, and label and description match anywhere in the text, e.g.
    ''' monLibelle "agri" becomes LIKE '%agri%'.
    ''' </summary>
    Public Shared Function SelectRegimesGroupes(Optional ByVal monCode As String = "", Optional ByVal monLibelle As String = "", Optional ByVal monDescriptif As String = "") As DataSet
        Dim QueryStr As String
        Dim ds As DataSet = Nothing

        '---------------------------------------------------------
        '   Création de la requete SQL
        '---------------------------------------------------------
        QueryStr = String.Empty
        '---------------------------------------------
        '   Champs
        '---------------------------------------------
        QueryStr += "SELECT *"

        '---------------------------------------------
        '   Tables
        '---------------------------------------------
        QueryStr += " FROM RegimesGroupes WHERE rg_code <> " + DoubleLesQuotes("")

        '---------------------------------------------
        '   Conditions
        '---------------------------------------------
        If Not String.IsNullOrEmpty(monCode) Then
            ' The fixed base condition on rg_code lets each optional filter simply begin with AND,
            ' whichever of them are present.
            QueryStr += " AND rg_code = " + DoubleLesQuotes(monCode)
        End If
        If Not String.IsNullOrEmpty(monLibelle) Then
            QueryStr += " AND rg_libelle LIKE " + DoubleLesQuotes("%" + monLibelle + "%")
        End If
        If Not String.IsNullOrEmpty(monDescriptif) Then
            QueryStr += " AND rg_description LIKE " + DoubleLesQuotes("%" + monDescriptif + "%")
        End If

        ' Ordering by label decides which row ObtenirRegimesGroupes picks when more than one
        ' matches.
        QueryStr += " ORDER BY rg_libelle;"
        Try
            '---------------------------------------------------------
            '   Lancement de la requete
            '---------------------------------------------------------

            If ObjGestionBD.ExecuteSelect(QueryStr, ds, "RegimesGroupes", "", 30) Then
                Return ds
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' The full query text is written to the log so the failing filters can be seen.
            LoggingManager.LogException(ex, "Regimes.SelectRegimesGroupes : " + QueryStr, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    '----------------------------------------------------------------------------------
    '  Renvoie la liste des régimes.groupes satisfaisant les conditions :
    '  - leur code  (tous si vide ou Null)
    '  - leur libellé  (tous si vide ou Null)
    '----------------------------------------------------------------------------------
    Public Shared Function ListeRegimesGroupes(Optional codeRegime As String = Nothing, Optional LibelleRegime As String = Nothing) As ArrayList
        ' Always returns a list, never Nothing: an empty one when nothing matches or when an
        ' exception is raised.
        Dim lstRes As New ArrayList
        Dim i As Integer
        Dim dsReg As DataSet
        Dim reg As RegimesGroupes

        Try
            '----------------------------------------------
            '   Récupération des régimes à comparer
            '----------------------------------------------
            dsReg = SelectRegimesGroupes(codeRegime, LibelleRegime)

            '----------------------------------------------
            '   Remplissage des données communes
            '----------------------------------------------
            For i = 0 To dsReg.Tables("RegimesGroupes").Rows.Count - 1
                reg = New RegimesGroupes()
                ' Rows that RetourneRegimesGroupes cannot convert come back as Nothing and are
                ' still added, so callers may meet Nothing entries in the list.
                reg = RetourneRegimesGroupes(dsReg.Tables(0).Rows(i))
                lstRes.Add(reg)

            Next

            Return lstRes

        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesGroupes.ListeRegimesGroupes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Converts one RegimesGroupes row into an object; a row without a code gives Nothing, and any
    ''' exception, including one raised by a question lookup, is logged and also gives Nothing
    ''' rather than a partly filled group.
    ''' </summary>
    Public Shared Function RetourneRegimesGroupes(marow As DataRow) As RegimesGroupes
        Dim RegimesGroupes As New RegimesGroupes
        Try
            If Not IsDBNull(marow("rg_code")) Then
                ' Assigning through the Code property applies the 10-character truncation to
                ' values read back from the database.
                RegimesGroupes.Code = marow("rg_code")
            Else
                Return Nothing
            End If
            ' Label and description stay unset when their columns are DBNull.
            If Not IsDBNull(marow("rg_Libelle")) Then RegimesGroupes.Libelle = marow("rg_Libelle")
            If Not IsDBNull(marow("rg_Description")) Then RegimesGroupes.Description = marow("rg_Description")

            ' A question is looked up only when the stored code is numeric; any other stored value
            ' leaves the property Nothing, and the first element of Question.ListeQuestion is
            ' taken as the match.
            If Not IsDBNull(marow("rg_QTrimAcquisSynthese")) Then
                If IsNumeric(marow("rg_QTrimAcquisSynthese")) Then
                    RegimesGroupes.QuestionTrimAcquisSynthese = Question.ListeQuestion(marow("rg_QTrimAcquisSynthese"))(0)
                End If
            End If

            If Not IsDBNull(marow("rg_QTrimAAcquerirSynthese")) Then
                If IsNumeric(marow("rg_QTrimAAcquerirSynthese")) Then
                    RegimesGroupes.QuestionTrimAAcquerirSynthese = Question.ListeQuestion(marow("rg_QTrimAAcquerirSynthese"))(0)
                End If
            End If


            If Not IsDBNull(marow("rg_QTrimEquivalents")) Then
                If IsNumeric(marow("rg_QTrimEquivalents")) Then
                    RegimesGroupes.QuestionTrimEquivalents = Question.ListeQuestion(marow("rg_QTrimEquivalents"))(0)
                End If
            End If


            ' Reached only when the code was present and all three question lookups succeeded or
            ' were skipped.
            Return RegimesGroupes
        Catch ex As Exception
            LoggingManager.LogException(ex, "RegimesGroupes.RetourneRegimesGroupes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try

    End Function

End Class
