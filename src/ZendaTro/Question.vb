' Represents a questionnaire question and stores it in the Questions table, built on the
' ObjetGraphique base, which receives the scenario, question code and database handle. An instance
' is filled either through the constructor or from a DataRow by creequestion, and both routes go
' through the property setters, which trim strings, cap some lengths and map an unset answer type
' to Aucune. The instance methods build INSERT, UPDATE and DELETE statements from those normalized
' fields and the current CodeQuestion, and return the driver's result or -1. Shared helpers read
' rows back through SelectQuestion and feed ListeQuestion, ObtenirQuestions and the code indexes.
' For questions with a positive CodeListe they also load per-answer display conditions from
' ObjGraphiquesReponseListes into a Hashtable. Option Compare Text makes every = and <> string
' comparison in the file case-insensitive, including the logiciel tests in traduireItemListe.
Option Compare Text

Imports ZendaTro.Welvovo.Core

Public Class Question
    Inherits ObjetGraphique
    ''' <summary>
    ''' Answer types are stored as their integer value in qu_typeReponse and read back with CType,
    ''' so changing a number changes how existing rows are read. Aucune (-1) marks an unset type;
    ''' the TypeReponse setter turns 0 into -1.
    ''' </summary>
    Public Enum eTypeReponse
        Oui_Non = 1
        Nombre = 2
        Texte = 3
        Montant = 4
        Jour = 5
        Liste = 6
        Test = 7
        Calcul = 8
        Pourcentage = 9
        CaseACocher = 10
        ''' <summary>
        ''' These multi-choice and later members have no case in selectindextype, so they get 0
        ''' there.
        ''' </summary>
        CHOIXMULTI_NUM = 11
        CHOIXMULTI_TEXTE = 12
        LIGNE_CREUSABLE = 13
        ListeCodePostal = 14
        ListeVille = 15
        Aucune = -1
    End Enum
#Region "Variables membres"
    Private _libelle As String
    Private _typeReponse As eTypeReponse
    Private _reponseObligatoire As Boolean
    Private _aide As String
    Private _codeListe As Integer
    Private _dateCreation As Date
    Private _dateModification As Date
    Private _utilisateurCreation As String
    Private _utilisateurModification As String
    Private _annulation As Boolean
    Private _operande1 As String
    Private _operande2 As String
    Private _signe As String
    Private _visible As Boolean
    ''' <summary>
    ''' Written to qu_famille through CStr and read back with CChar, so only the first character of
    ''' a stored family survives a round trip.
    ''' </summary>
    Private _famille As Char
    ''' <summary>
    ''' Unlike the other string fields it has no setter normalization, so it can stay Nothing, for
    ''' example after the parameterless constructor. CreerIndexCodeTorveren trims it itself.
    ''' </summary>
    Private _codewelvovo As String
    ''' <summary>
    ''' Keys are orl_codeReponseListe values and values are orl_conditionAffichage values. It is
    ''' only filled when CodeListe &gt; 0 and is otherwise left as passed to the constructor, often
    ''' Nothing.
    ''' </summary>
    Private _listeConditionsAffichages As Hashtable
#End Region

#Region "Accesseurs"

    Public Property Libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal value As String)
            ' A Nothing libellé becomes an empty string, so callers and the SQL builders never see
            ' Nothing here. Other text is trimmed, so "  Age " is stored as "Age".
            If value Is Nothing Then
                _libelle = String.Empty
            Else
                _libelle = value.Trim
            End If
        End Set
    End Property

    Public Property TypeReponse() As eTypeReponse
        Get
            Return _typeReponse
        End Get
        Set(ByVal value As eTypeReponse)
            ' The parameterless constructor passes Nothing for the enum, which arrives as 0.
            ' Mapping it to Aucune keeps the field on a declared member rather than an undefined
            ' 0.
            If value = 0 Then
                _typeReponse = eTypeReponse.Aucune
            Else
                _typeReponse = value
            End If
        End Set
    End Property

    Public Property ReponseObligatoire() As Boolean
        Get
            Return _reponseObligatoire
        End Get
        Set(ByVal value As Boolean)
            _reponseObligatoire = value
        End Set
    End Property

    Public Property Aide() As String
        Get
            Return _aide
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _aide = String.Empty
            Else
                _aide = value.Trim
            End If
        End Set
    End Property

    Public Property CodeListe() As Integer
        Get
            Return _codeListe
        End Get
        Set(ByVal value As Integer)
            _codeListe = value
        End Set
    End Property

    Public Property DateCreation() As Date
        Get
            Dim dTest As Long = _dateCreation.Ticks
            Return _dateCreation
        End Get
        Set(ByVal value As Date)
            ' For a Date, comparing with Nothing compares with Date.MinValue. Either branch leaves
            ' a zero-ticks date for an unset value, so the getter never returns anything earlier
            ' than Date.MinValue.
            If Not value = Nothing Then
                _dateCreation = value
            Else
                _dateCreation = New Date(0)
            End If
        End Set
    End Property

    Public Property DateModification() As Date
        Get
            Dim dTest As Long = _dateModification.Ticks
            Return _dateModification
        End Get
        Set(ByVal value As Date)
            If Not value = Nothing Then
                _dateModification = value
            Else
                _dateModification = New Date(0)
            End If
        End Set
    End Property

    Public Property UtilisateurCreation() As String
        Get
            Return _utilisateurCreation
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _utilisateurCreation = String.Empty
            Else
                ' The value is trimmed first and then cut to at most 20 characters. A 23-character
                ' name keeps its first 20 characters, while "  bob " becomes "bob".
                If value.Trim.Length <= 20 Then
                    _utilisateurCreation = value.Trim
                Else
                    _utilisateurCreation = value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property

    Public Property UtilisateurModification() As String
        Get
            Return _utilisateurModification
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _utilisateurModification = String.Empty
            Else
                ' The same 20-character rule as UtilisateurCreation applies, measured after
                ' trimming.
                If value.Trim.Length <= 20 Then
                    _utilisateurModification = value.Trim
                Else
                    _utilisateurModification = value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property

    Public Property Annulation() As Boolean
        Get
            Return _annulation
        End Get
        Set(ByVal value As Boolean)
            _annulation = value
        End Set
    End Property

    Public Property Operande1() As String
        Get
            Return _operande1
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _operande1 = String.Empty
            Else
                ' Operands are capped at 25 characters after trimming, so a 30-character
                ' expression is stored as its first 25 characters.
                If value.Trim.Length <= 25 Then
                    _operande1 = value.Trim
                Else
                    _operande1 = value.Trim.Substring(0, 25)
                End If
            End If
        End Set
    End Property

    Public Property Operande2() As String
        Get
            Return _operande2
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _operande2 = String.Empty
            Else
                If value.Trim.Length <= 25 Then
                    _operande2 = value.Trim
                Else
                    _operande2 = value.Trim.Substring(0, 25)
                End If
            End If
        End Set
    End Property

    Public Property Signe() As String
        Get
            Return _signe
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _signe = String.Empty
            Else
                ' The sign is capped at 10 characters after trimming.
                If value.Trim.Length <= 10 Then
                    _signe = value.Trim
                Else
                    _signe = value.Trim.Substring(0, 10)
                End If
            End If
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property

    Public Property famille() As Char
        Get
            Return _famille
        End Get
        Set(ByVal value As Char)
            _famille = value
        End Set
    End Property

    Public Property codewelvovo() As String
        Get
            Return _codewelvovo
        End Get
        Set(ByVal value As String)
            _codewelvovo = value
        End Set
    End Property

    Public Property ListeConditionsAffichages() As Hashtable
        Get
            Return _listeConditionsAffichages
        End Get
        Set(ByVal value As Hashtable)
            ' The reference is stored as given, not copied, so changes made through the caller's
            ' Hashtable are seen by this question.
            Me._listeConditionsAffichages = value
        End Set
    End Property

#End Region
#Region "Constructeurs"
    ''' <summary>
    ''' The optional trailing parameters let callers skip the database handle, family, code, display
    ''' conditions and internal note. The handle is passed to the base and is later used as Bdd by
    ''' InsertQuestion.
    ''' </summary>
    Public Sub New(ByVal code As Integer, ByVal codeScenario As String, ByVal codeQuestion As String, ByVal type As String, ByVal codeFiches As String, ByVal condition As String, ByVal libelle As String, ByVal typeReponse As eTypeReponse, ByVal reponseObligatoire As Boolean,
                   ByVal aide As String, ByVal codeListe As Integer, ByVal dateCreation As Date, ByVal dateModification As Date, ByVal utilisateurCreation As String,
                   ByVal utilisateurModification As String, annulation As Boolean, ByVal operande1 As String,
                   ByVal operande2 As String, ByVal signe As String, ByVal visible As Boolean, Optional bdd As GestionBD = Nothing, Optional ByVal mafamille As Char = Nothing, Optional ByVal moncodewelvovo As String = Nothing, Optional ByVal listeConditionsAffichages As Hashtable = Nothing, Optional noteInterne As String = "")

        ' The libellé goes to the base as its text as well as being set below. The base receives
        ' fixed defaults (Nothing, False, empty strings) for the arguments this class does not
        ' expose.
        MyBase.New(code, codeScenario, codeQuestion, libelle, type, Nothing, Nothing, False, "", codeFiches, condition, False, noteInterne, "", bdd)

        ' Each value is assigned through its property, not its field, so the trimming, truncation
        ' and Aucune mapping apply to constructor input in the same way as to later assignments.
        Me.Libelle = libelle
        Me.TypeReponse = typeReponse
        Me.ReponseObligatoire = reponseObligatoire
        Me.Aide = aide
        Me.CodeListe = codeListe
        Me.DateCreation = dateCreation
        Me.DateModification = dateModification
        Me.UtilisateurCreation = utilisateurCreation
        Me.UtilisateurModification = utilisateurModification
        Me.Annulation = annulation
        Me.Operande1 = operande1
        Me.Operande2 = operande2
        Me.Signe = signe
        Me.Visible = visible
        Me.famille = mafamille
        Me.codewelvovo = moncodewelvovo

        Me.ListeConditionsAffichages = listeConditionsAffichages
    End Sub
    Public Sub New()
        ' Every argument is Nothing, zero or False. Through the setters the trimmed strings become
        ' empty, TypeReponse becomes Aucune and the dates become Date.MinValue, while codewelvovo
        ' and ListeConditionsAffichages stay Nothing. creequestion relies on this blank object
        ' before copying a row into it.
        Me.New(0, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing)
    End Sub
#End Region
    ''' <summary>
    ''' Ajout d'une Question dans la base
    ''' Retour -1 en cas d'erreur
    ''' Cette méthode calcule le prochain code disponible
    ''' dans la table Questions
    ''' </summary>
    Public Function InsertQuestion() As Integer
        Dim sSQL As String = String.Empty
        Dim maxQuestion As Integer

        Dim R As New DataSet

        'renvoi du code question suivant valide
        Const requeteMax As String = "SELECT MAX(CONVERT(integer,qu_code)) FROM Questions"
        ' The next code is MAX of the numerically converted qu_code plus one. With codes "2", "10"
        ' and "41" the result is "42", and an empty table yields DBNull, giving "1". This lookup
        ' sits outside the Try, so an exception it raises reaches the caller instead of being
        ' logged.
        If Bdd.ExecuteSelect(requeteMax, R, "RMAX") Then
            If Not IsDBNull(R.Tables("RMAX").Rows(0)(0)) Then
                maxQuestion = Convert.ToInt32(R.Tables("RMAX").Rows(0)(0))
                ' CodeQuestion is changed on the object before the INSERT runs, so the object
                ' keeps the new code even if the INSERT then fails.
                CodeQuestion = CStr(maxQuestion + 1)
            Else
                CodeQuestion = "1"
            End If
        Else
            Return -1
        End If

        Try
            sSQL = String.Empty
            ' The column list and the values appended below are matched by position only, so a
            ' column added here needs its value appended at the same place below.
            sSQL &= "INSERT INTO Questions ("
            sSQL &= " qu_code,"
            sSQL &= " qu_libelle,"
            sSQL &= " qu_typeReponse,"
            sSQL &= " qu_aide,"
            sSQL &= " qu_codeListe,"
            sSQL &= " qu_reponseObligatoire,"
            sSQL &= " qu_dateCreation,"
            sSQL &= " qu_utilCreation,"
            sSQL &= " qu_dateModif,"
            sSQL &= " qu_utilModif,"
            sSQL &= " qu_annulation,"
            sSQL &= " qu_operande1,"
            sSQL &= " qu_operande2,"
            sSQL &= " qu_signe,"
            sSQL &= " qu_visible,"
            sSQL &= " qu_famille,"
            sSQL &= " qu_codeWelvovo"
            sSQL &= ", qu_noteInterne"
            sSQL &= ") VALUES ("
            sSQL &= Bdd.DoubleLesQuotes(CodeQuestion) & ", "
            sSQL &= Bdd.DoubleLesQuotes(_libelle) & ", "
            ' The enum goes in as its integer, for example Montant as 4, matching the CType
            ' conversion used when reading rows.
            sSQL &= CInt(_typeReponse) & ", "
            sSQL &= Bdd.DoubleLesQuotes(_aide) & ", "
            sSQL &= _codeListe & ", "

            sSQL &= Bdd.RenvoiBoolean(_reponseObligatoire) & ", "

            'Date création (formatée pour être insérée dans Access)
            sSQL &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "

            'Utilisateur création
            sSQL &= Bdd.DoubleLesQuotes(_utilisateurCreation) & ", "

            'Date modification (formatée pour être insérée dans Access)
            sSQL &= Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) & ", "

            'Utilisateur modification
            sSQL &= Bdd.DoubleLesQuotes(_utilisateurModification) & ", "

            'Annulation
            sSQL &= Bdd.RenvoiBoolean(_annulation) & ", "

            'Opérande 1
            sSQL &= Bdd.DoubleLesQuotes(_operande1) & ", "

            'Opérande 2
            sSQL &= Bdd.DoubleLesQuotes(_operande2) & ", "

            'Signe
            sSQL &= Bdd.DoubleLesQuotes(_signe) & ", "

            'visible
            sSQL &= Bdd.RenvoiBoolean(_visible) & ","

            'Famille
            sSQL &= Bdd.DoubleLesQuotes(CStr(_famille)) & ","

            'Code torveren
            sSQL &= Bdd.DoubleLesQuotes(_codewelvovo)

            sSQL &= "," & Bdd.DoubleLesQuotes(Me.NoteInterne)
            sSQL &= ")"

            ' The result of ExecuteRequete is returned unchanged, and -1 is returned when an
            ' exception is caught and logged together with the SQL built so far.
            Return Bdd.ExecuteRequete(sSQL)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.InsertQuestion : " & sSQL, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' mise à jour d'une question dans la base
    ''' </summary>
    ''' <returns></returns>
    Public Function UpdateQuestion() As Integer
        ' Every editable column is rewritten from the current fields, and the creation date and
        ' creation user are left untouched. The row is found through CodeQuestion, so that code
        ' must already match the stored qu_code.
        Dim requete As String
        requete = "UPDATE Questions"
        requete &= " SET"
        requete &= " qu_libelle = " & DoubleLesQuotes(_libelle) & ","
        requete &= " qu_typeReponse = " & CInt(_typeReponse) & ","
        requete &= " qu_aide = " & DoubleLesQuotes(_aide) & ","
        requete &= " qu_codeListe = " & _codeListe & ","
        requete &= " qu_reponseObligatoire = " & RenvoiBoolean(_reponseObligatoire) & ","
        'Date modification (formatée pour être insérée dans Access)
        requete &= " qu_dateModif = " & FormatDate(Now) & ","
        'Utilisateur modification
        requete &= " qu_utilModif = " & DoubleLesQuotes(_utilisateurModification) & ","
        'Annulation
        requete &= " qu_annulation = " & RenvoiBoolean(_annulation) & ","
        'Opérande 1
        requete &= " qu_operande1 = " & DoubleLesQuotes(_operande1) & ","
        'Opérande 2
        requete &= " qu_operande2 = " & DoubleLesQuotes(_operande2) & ","
        'Signe
        requete &= " qu_signe = " & DoubleLesQuotes(_signe) & ","
        'Visible
        requete &= " qu_visible = " & RenvoiBoolean(_visible) & ","

        requete &= " qu_famille = " & DoubleLesQuotes(CStr(_famille)) & ","

        requete &= " qu_codeWelvovo = " & DoubleLesQuotes(_codewelvovo)

        requete &= ", qu_noteInterne = " & Bdd.DoubleLesQuotes(Me.NoteInterne)

        requete &= " WHERE qu_code = " & DoubleLesQuotes(CodeQuestion)

        Try
            ' This runs through the shared VariablesConstantesOnyx.ObjGestionBD connection, not
            ' the Bdd handle used by InsertQuestion.
            Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.UpdateQuestion : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Supprimer une question dans la base
    ''' </summary>
    Public Function DeleteQuestion() As Integer
        Dim requete As String

        ' Answer rows that point at this question are removed before the question row itself.
        requete = "DELETE FROM Reponses WHERE rp_codeQuestion = " & DoubleLesQuotes(CodeQuestion)

        Try
            ' The question row is deleted only when the answer delete does not report -1.
            ' Otherwise -1 is returned and the question stays, so a question is not removed while
            ' its answers remain.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete) <> -1 Then
                requete = "DELETE FROM Questions WHERE qu_code = " & DoubleLesQuotes(CodeQuestion)
                Return VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(requete)
            End If
            Return -1

        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.DeleteQuestion : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Recherche de question dans la base
    ''' </summary>
    ''' <param name="codeQuestion"></param>
    ''' <param name="champRecherche"></param>
    ''' <param name="strRecherche"></param>
    ''' <param name="annulation"></param>
    ''' <returns></returns>
    Public Shared Function SelectQuestion(Optional ByVal codeQuestion As String = Nothing,
                                          Optional ByVal champRecherche As String = Nothing,
                                          Optional ByVal strRecherche As String = Nothing,
                                          Optional ByVal annulation As Boolean = False, Optional ByVal mafamille As String = Nothing) As DataSet
        Dim requete As String = String.Empty
        Dim R As DataSet = Nothing

        'select questions
        requete &= "SELECT *"
        ' The always-present qu_code condition gives a WHERE clause that each optional filter
        ' below can extend with " AND ...".
        requete &= " FROM Questions WHERE qu_code <> " & DoubleLesQuotes("")

        'Annulation
        If Not annulation Then
            ' Unless cancelled rows are asked for, rows whose qu_annulation is false or NULL are
            ' kept. Passing annulation = True adds no filter at all, so it returns cancelled and
            ' active rows together.
            requete &= " AND (qu_annulation = " & RenvoiBoolean(False) & " OR qu_annulation" & VariablesConstantesOnyx.ObjGestionBD.REQ_NULL & ")"
        End If

        'Code question 
        If codeQuestion <> Nothing Then requete &= " AND qu_code = " & DoubleLesQuotes(codeQuestion)

        ''famille --------------------------------------------------------------------------
        If mafamille <> Nothing Then

            ' Several families may be given separated by "|". For "A||B" the pieces are "A", ""
            ' and "B", and the empty piece is skipped, giving (qu_famille = A OR qu_famille = B).
            ' If every piece is empty, no family condition is added.
            Dim familles As String() = mafamille.Split(New Char() {"|"c})
            If familles.Length > 0 Then
                Dim conditionFamille As String = String.Empty
                For i As Integer = 0 To familles.Length - 1
                    'ne pas tenir compte des chaines vides
                    If familles(i) <> Nothing Then
                        If conditionFamille <> String.Empty Then conditionFamille &= " OR "
                        conditionFamille &= "qu_famille = " & DoubleLesQuotes(familles(i))
                    End If
                Next
                If conditionFamille <> String.Empty Then requete &= " AND (" & conditionFamille & ") "
            End If

        End If
        '------------------------------------------------------------------------------------------------

        'Champ de recherche 
        If champRecherche <> Nothing AndAlso strRecherche <> Nothing Then
            ' The search text is wrapped in % on both sides, so it matches anywhere in the named
            ' column. For example "age" matches a value containing "Page". The column name is
            ' inserted as given.
            requete &= " AND " & champRecherche & " LIKE " & DoubleLesQuotes("%" & strRecherche & "%")
        End If

        'trier par ordre 
        If VariablesConstantesOnyx.ObjGestionBD.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER Then
            ' SQL Server sorts on the integer value of the code and other engines use VAL. Either
            ' way "2" comes before "10".
            requete &= " ORDER BY CONVERT(integer,qu_code)"
        Else
            requete &= " ORDER BY VAL(qu_code)" ' pas  de conversion en numérique donc les chiffres comme textes 
            '1
            '10 
            '11 
            '2
            '3

        End If

        Try
            'élément trouvée
            'Le résultat de la recherche sera déposé dans R
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, R, "Questions") Then
                ' When the select fails, an empty DataSet with no tables is returned instead of
                ' Nothing, so callers test Tables.Count rather than checking for null.
                Return R
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.SelectQuestion : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function
    ''' <summary>
    ''' Recupere la liste des questions passés en parametre sous Forme de List
    ''' </summary>
    ''' [QUESTIONS LIBRES] Gestion des questions libres dans les modèles
    ''' <param name="codeQuestion"></param>
    ''' <returns></returns>
    Public Shared Function ListeQuestion(Optional ByVal codeQuestion As String = Nothing) As List(Of Question)
        Dim ListeQuestions As New List(Of Question)
        Try
            Dim maQuestion As Question

            ' annulation is True here, so cancelled questions are included in the list and in
            ' everything built from it.
            Dim retour As DataSet = SelectQuestion(codeQuestion, Nothing, Nothing, True)

            ' A failed select gives a DataSet with no tables, and the result is then an empty
            ' list, not Nothing.
            If retour.Tables.Count > 0 Then

                For i As Integer = 0 To retour.Tables("Questions").Rows.Count - 1
                    maQuestion = New Question
                    ' Each row is copied into a fresh default Question, so fields missing from the
                    ' row keep the parameterless-constructor defaults.
                    creequestion(maQuestion, retour.Tables(0).Rows(i))
                    'ajouter la question à la liste
                    ListeQuestions.Add(maQuestion)
                Next


            End If

            ListeQuestion = ListeQuestions
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "Question.ListeQuestion", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            ' Any exception makes the function return Nothing. ObtenirQuestions then fails when it
            ' iterates and returns Nothing itself.
            ListeQuestion = Nothing
        End Try
    End Function
    ''' <summary>
    ''' creer une question à partir d'une dataRow
    ''' </summary>
    ''' <param name="myQuestion"></param>
    ''' <param name="marow"></param>
    Public Shared Sub creequestion(ByRef myQuestion As Question, ByVal marow As DataRow)
        ' Values go through the property setters, so trimming and length caps apply to data read
        ' from the database. Columns that are not tested for DBNull (qu_typeReponse,
        ' qu_reponseObligatoire) throw when NULL. The Catch then logs and leaves the object with
        ' only the fields set before the failing column.
        Try
            'Date création 
            If Not IsDBNull(marow("qu_dateCreation")) Then myQuestion.DateCreation = Convert.ToDateTime(marow("qu_dateCreation"))
            'Date modification
            If Not IsDBNull(marow("qu_dateModif")) Then myQuestion.DateModification = Convert.ToDateTime(marow("qu_dateModif"))
            'Utilisateur création
            myQuestion.UtilisateurCreation = marow("qu_utilCreation").ToString
            'Utilisateur modification
            myQuestion.UtilisateurModification = marow("qu_utilModif").ToString
            'Code question
            myQuestion.CodeQuestion = marow("qu_code").ToString
            'Libellé 
            myQuestion.Libelle = marow("qu_libelle").ToString
            ' The libellé is also copied into the base Texte property, keeping both in step for
            ' code that reads either one.
            myQuestion.Texte = marow("qu_libelle").ToString
            'Type réponse
            myQuestion.TypeReponse = CType(CInt(marow("qu_typeReponse")), eTypeReponse)
            'Aide
            myQuestion.Aide = marow("qu_aide").ToString
            'Code liste
            If Not IsDBNull(marow("qu_codeListe")) Then myQuestion.CodeListe = CInt(marow("qu_codeListe"))
            'Réponse obligatoire 
            myQuestion.ReponseObligatoire = CBool(marow("qu_reponseObligatoire"))
            'Annulation ?
            If Not IsDBNull(marow("qu_annulation")) Then myQuestion.Annulation = CBool(marow("qu_annulation"))
            'Operande 1
            myQuestion.Operande1 = marow("qu_operande1").ToString
            'Operande 2
            myQuestion.Operande2 = marow("qu_operande2").ToString
            'Signe
            myQuestion.Signe = marow("qu_signe").ToString
            'Visible
            If Not IsDBNull(marow("qu_visible")) Then myQuestion.Visible = CBool(marow("qu_visible"))


            'Famille
            If Not IsDBNull(marow("qu_famille")) Then myQuestion.famille = CChar(marow("qu_famille"))


            'codewelvovo
            If Not IsDBNull(marow("qu_codewelvovo")) Then myQuestion.codewelvovo = CStr(marow("qu_codewelvovo"))


            myQuestion.NoteInterne = marow("qu_noteInterne").ToString

            'Condition d'affichage : désormais dans la table ObjGraphiquesReponse (liste)
            'Création de la hashTable des conditions d'affichages
            'ici, on s'occupe que des questions qui sont des Listes déroulantes
            If myQuestion.CodeListe > 0 Then
                Dim objetHT As New Hashtable
                Dim retour As DataSet
                retour = Question.SelectObjGraphiquesReponseListes(myQuestion.Code.ToString(), myQuestion.CodeScenario, myQuestion.CodeListe)
                For i As Integer = 0 To retour.Tables("ObjGraphiquesReponseListes").Rows.Count - 1
                    'ce test évite d'avoir certains plantage lié aux pbs de transposition de données
                    'si on a plusieurs dans la table ObjGraphiquesReponseListes
                    'avec le même couple codeObjGraphique et codeLIsteREponse
                    'si bien que cette hashtable a 1 seul cas de null
                    If Not IsDBNull(retour.Tables(0).Rows(i)("orl_codeReponseListe")) AndAlso Not IsDBNull(retour.Tables(0).Rows(i)("orl_conditionAffichage")) Then
                        ' Hashtable.Add throws on a duplicate key, so two usable rows with the
                        ' same orl_codeReponseListe end in the outer Catch. In that case
                        ' ListeConditionsAffichages is not assigned for this question.
                        objetHT.Add(retour.Tables(0).Rows(i)("orl_codeReponseListe"), retour.Tables(0).Rows(i)("orl_conditionAffichage"))
                    End If

                Next
                ' The table is only attached after every row has been added, so a failure part-way
                ' leaves the previous value in place rather than a partial table.
                myQuestion.ListeConditionsAffichages = objetHT
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.creequestion", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub
    ''' <summary>
    ''' Recuperer une dictionary de questions par ordre de apparition dans l'onglet recherche 
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function ObtenirQuestions() As Dictionary(Of Integer, Question)
        Try
            'récupérer à partir de la table 
            Dim listeQuestion As List(Of Question) = Question.ListeQuestion()

            'creer lhahtable 
            Dim listeQuestionHT As New Dictionary(Of Integer, Question)
            For Each uneQuestion As Question In listeQuestion
                ' The key is the question code parsed as an integer. A non-numeric or repeated
                ' code throws, and the Catch then discards the whole dictionary and returns
                ' Nothing.
                listeQuestionHT.Add(CInt(uneQuestion.CodeQuestion), uneQuestion)
            Next

            Return listeQuestionHT
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.listeQuestionHT", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a reverse index from the trimmed codewelvovo to the integer question code. For
    ''' example a question with code "12" and codewelvovo " X1 " gives the entry "X1" -&gt; 12.
    ''' </summary>
    Public Shared Function CreerIndexCodeTorveren(dico As Dictionary(Of Integer, Question)) As Dictionary(Of String, Integer)
        Dim toreturn As New Dictionary(Of String, Integer)
        For Each quest As Question In dico.Values
            Try
                ' Blank or Nothing codes are left out of the index.
                If Not quest.codewelvovo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(quest.codewelvovo.Trim) Then
                    ' Each entry has its own Try, so a duplicate trimmed code or a non-numeric
                    ' question code drops only that entry. When two questions share a code, the
                    ' first one met keeps it.
                    toreturn.Add(quest.codewelvovo.Trim, CInt(quest.CodeQuestion))
                End If
            Catch ex As Exception

            End Try
        Next
        Return toreturn
    End Function


    ''' <summary>
    ''' fonction qui indique l'index du listbox selon le type de la question
    ''' </summary>
    ''' <param name="Reponse"></param>
    ''' <returns></returns>
    Public Shared Function selectindextype(Reponse As eTypeReponse) As Integer
        ' The first nine answer types map to their own enum value, for example Jour to 5. Every
        ' other type, including Aucune and types 10 to 15, falls through the Select and returns
        ' the Integer default 0.
        Select Case Reponse
            Case eTypeReponse.Oui_Non : Return 1
            Case eTypeReponse.Nombre : Return 2
            Case eTypeReponse.Texte : Return 3
            Case eTypeReponse.Montant : Return 4
            Case eTypeReponse.Jour : Return 5
            Case eTypeReponse.Liste : Return 6
            Case eTypeReponse.Test : Return 7
            Case eTypeReponse.Calcul : Return 8
            Case eTypeReponse.Pourcentage : Return 9
        End Select
    End Function

    ''' <summary>
    ''' fonction qui indique le type de reponse à partir d'une code question passé en parametre
    ''' </summary>
    ''' <param name="codequestion"></param>
    ''' <returns></returns>
    Public Shared Function SelectTypeReponse(Optional ByVal codequestion As String = Nothing) As eTypeReponse
        Dim requete As String = String.Empty
        Dim R As DataSet = Nothing

        Try
            'select questions
            requete = " select qu_typeReponse from questions where qu_code = '" & Replace(codequestion, "'", "''")
            requete &= "'"

            'élément trouvée
            'Le résultat de la recherche sera déposé dans R
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, R, "Questions") Then
                ' Only the first row is read. If no question has this code, Rows(0) throws and the
                ' Catch returns Aucune, the same answer given for a failed select.
                Return CType(R.Tables("Questions").Rows(0)("qu_typereponse"), eTypeReponse)
            Else
                Return eTypeReponse.Aucune
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.SelectTypeReponse : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return eTypeReponse.Aucune
        End Try

    End Function

    ''' <summary>
    ''' fonction qui indique la liste à laquelle est associé une question
    ''' </summary>
    ''' <param name="codequestion"></param>
    ''' <returns></returns>
    Public Shared Function Selectcodeliste(Optional ByVal codequestion As String = Nothing) As String
        Dim requete As String = String.Empty
        Dim R As DataSet = Nothing

        Try
            'select questions
            requete = " select qu_codeliste from questions where qu_code = '" & Replace(codequestion, "'", "''")
            requete &= "'"

            'élément trouvée
            'Le résultat de la recherche sera déposé dans R
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, R, "Questions") Then
                ' The integer list code comes back as a string, for example 6 as "6". A failed
                ' select, or a missing row that throws, gives an empty string.
                Return CType(R.Tables("Questions").Rows(0)("qu_codeliste"), String)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.SelectTypeReponse : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return String.Empty
        End Try

    End Function


    ''' <summary>
    ''' Traduit la valeur d'un élément de liste en libellé
    ''' </summary>
    ''' <param name="pCodeListe"></param>
    ''' <param name="pValeurActuelle"></param>
    ''' <param name="logiciel"></param>
    ''' <returns></returns>
    Public Shared Function traduireItemListe(ByVal pCodeListe As Integer, ByVal pValeurActuelle As String, Optional logiciel As String = "") As String
        ' Turns a stored list value into its display label, using the list number and sometimes
        ' the logiciel argument. A list number not handled here returns the value unchanged.
        ' Inside a handled list an unknown value returns an empty string, except list 2, which
        ' also returns it unchanged.
        Select Case pCodeListe

            Case 2 'SituationFamiliale
                Select Case pValeurActuelle
                    Case "1" : Return "Célibataire"
                    Case "2" : Return "Divorcé(e)"
                    Case "3" : Return "Marié(e)"
                    ' Value "4" depends on logiciel: each of the two recognized logiciel strings
                    ' gives a different label, and any other logiciel gives an empty string.
                    ' Because of Option Compare Text these string tests ignore case.
                    Case "4"
                        If logiciel = "Dordabex1" Then
                            Return "Veuf(ve)"
                        ElseIf logiciel = "Dordabex3" Then
                            Return "Divorcé(e)"
                        Else
                            Return String.Empty
                        End If
                    Case "5"
                        If logiciel = "Dordabex3" Then
                            Return "Veuf(ve)"
                        Else
                            Return String.Empty
                        End If
                    Case Else : Return pValeurActuelle
                End Select

            Case 4 'Caisse de retraite
                Select Case pValeurActuelle
                    Case "1" : Return "RSI groupe Artisanal"
                    Case "2" : Return "RSI groupe Commercial"
                    ' For value "3" one logiciel string selects one label and every other
                    ' logiciel, including the default empty string, selects the other.
                    Case "3"
                        If logiciel = "Dordabex1" Then
                            Return "CAVEC"
                        Else
                            Return "CIPAV"
                        End If
                    Case "4" : Return "CARPIMKO"
                    Case "5" : Return "CARCDSF"
                    Case "6" : Return "CAVEC"
                    Case "7" : Return "CARMF"
                    Case "8" : Return "CPRN"
                    Case "9" : Return "CAVP"
                    Case "10" : Return "CARPV"
                    Case Else : Return String.Empty
                End Select

            Case 8 'Civilité
                ' The two recognized logiciel values map "1" and "2" in opposite order, so the
                ' same stored value shows a different label depending on the caller. Any other
                ' logiciel gives an empty string for every value.
                If logiciel = "Dordabex1" Then
                    Select Case pValeurActuelle
                        Case "1" : Return "Un Homme"
                        Case "2" : Return "Une Femme"
                        Case Else : Return String.Empty
                    End Select
                ElseIf logiciel = "Dordabex3" Then
                    Select Case pValeurActuelle
                        Case "1" : Return "Une Femme"
                        Case "2" : Return "Un Homme"
                        Case Else : Return String.Empty
                    End Select
                Else
                    Return String.Empty
                End If
            Case 13 'Alsace Moselle
                Select Case pValeurActuelle
                    Case "1" : Return "Guyane"
                    Case "2" : Return "Autres DOM"
                    Case Else : Return String.Empty
                End Select

            Case 14 'Exoneration pour les collectivités Madelin(frais deductible)
                Select Case pValeurActuelle
                    Case "1" : Return "Aucune exonération"
                    Case "2" : Return "Exonération de 33,33 %"
                    Case "3" : Return "Autre taux d'exonération"
                    Case Else : Return String.Empty
                End Select

            Case 16 'Classe Madelin (frais deductible)
                Select Case pValeurActuelle
                    Case "1" : Return "Classe A"
                    Case "2" : Return "Classe B"
                    Case "3" : Return "Classe C"
                    Case Else : Return String.Empty
                End Select

            Case 18 'Classe madelin pour les collectivités (frais deductible)
                Select Case pValeurActuelle
                    Case "1" : Return "Classe 1 (Cot. Oblig.)"
                    Case "2" : Return "Classe 3 (Cot. Option.)"
                    Case "3" : Return "Classe 5 (Cot. Option.)"
                    Case "4" : Return "Classe 7 (Cot. Option.)"
                    Case "5" : Return "Classe 9 (Cot. Option.)"
                    Case "6" : Return "Classe 11 (Cot. Option.)"
                    Case "7" : Return "Classe 13 (Cot. Option.)"
                    Case Else : Return String.Empty
                End Select

            Case 20 'Classe Madelin (assurance Décès)
                Select Case pValeurActuelle
                    Case "1" : Return "Classe A"
                    Case "2" : Return "Classe B"
                    Case "3" : Return "Classe C"
                    Case Else : Return String.Empty
                End Select

            Case 22 'Classe Madelin (assurance Décès récente)
                Select Case pValeurActuelle
                    Case "1" : Return "Classe 0"
                    Case "2" : Return "Classe 1"
                    Case "3" : Return "Classe 2"
                    Case "4" : Return "Classe 3"
                    Case "5" : Return "Classe 4"
                    Case "6" : Return "Classe 6"
                    Case "7" : Return "Classe 8"
                    Case Else : Return String.Empty
                End Select
            Case Else : Return pValeurActuelle
        End Select

    End Function
    ''' <summary>
    ''' fonction qui renvoi un DataSet des reponses d'une liste
    ''' </summary>
    ''' <param name="codeObjGraphique"></param>
    ''' <param name="codeScenario"></param>
    ''' <param name="codeListe"></param>
    ''' <returns></returns>
    Public Shared Function SelectObjGraphiquesReponseListes(ByVal codeObjGraphique As String, ByVal codeScenario As String, ByVal codeListe As Integer) As DataSet
        ' Returns the display-condition rows for one graphic object in one scenario and one list.
        ' The list code is appended as a bare number, and the two text keys are passed through
        ' DoubleLesQuotes.
        Dim requete As String = String.Empty
        Dim R As DataSet = Nothing

        requete &= "SELECT *"
        ' As in SelectQuestion, this always-present condition lets the real filters be appended
        ' with AND.
        requete &= " FROM ObjGraphiquesReponseListes WHERE orl_codeObjGraphique <> " & DoubleLesQuotes("")
        requete &= " AND orl_codeObjGraphique = " & DoubleLesQuotes(codeObjGraphique)
        requete &= " AND orl_codeScenario = " & DoubleLesQuotes(codeScenario)
        requete &= " AND orl_codeListe = " & codeListe

        ' The sort is numeric on SQL Server (CONVERT) and through VAL on other engines, matching
        ' the choice made in SelectQuestion.
        If VariablesConstantesOnyx.ObjGestionBD.TypeBaseDeDonnees = VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER Then
            requete &= " ORDER BY CONVERT(integer,orl_codeObjGraphique)"
        Else
            requete &= " ORDER BY VAL(orl_codeObjGraphique)"
        End If

        Try
            ' On failure an empty DataSet is returned. Callers then find no
            ' ObjGraphiquesReponseListes table and fail on .Rows, which their own Try blocks
            ' absorb.
            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(requete, R, "ObjGraphiquesReponseListes") Then
                Return R
            Else
                Return New DataSet
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.SelectObjGraphiquesReponseListes : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function
    ''' <summary>
    ''' fonction qui remplie une hashtable avec des conditionsd'affichages d'une question
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Shared Function RempliListeConditionDAffichages(ByVal obj As Question) As Hashtable
        ' This builds the same table that creequestion attaches to a question, but returns it
        ' rather than assigning it, and it never returns Nothing.
        Try
            ' A question without a positive list code gets an empty table with no query run.
            If obj.CodeListe > 0 Then
                Dim objetHT As New Hashtable
                Dim retour As DataSet
                retour = SelectObjGraphiquesReponseListes(obj.Code.ToString(), obj.CodeScenario, obj.CodeListe)
                For i As Integer = 0 To retour.Tables("ObjGraphiquesReponseListes").Rows.Count - 1
                    'ce test évite d'avoir certains plantage lié aux pbs de transposition de données
                    'si on a plusieurs dans la table ObjGraphiquesReponseListes
                    'avec le même couple codeObjGraphique et codeLIsteREponse
                    'si bien que cette hashtable a 1 seul cas de null
                    If Not IsDBNull(retour.Tables(0).Rows(i)("orl_codeReponseListe")) AndAlso Not IsDBNull(retour.Tables(0).Rows(i)("orl_conditionAffichage")) Then
                        ' A duplicate usable orl_codeReponseListe makes Add throw, and the Catch
                        ' then replaces the whole result with an empty Hashtable.
                        objetHT.Add(retour.Tables(0).Rows(i)("orl_codeReponseListe"), retour.Tables(0).Rows(i)("orl_conditionAffichage"))
                    End If
                Next
                Return objetHT
            Else
                Return New Hashtable
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Question.RempliListeConditionDAffichages", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New Hashtable
        End Try
    End Function
    ''' <summary>
    ''' fonction qui renvoie une liste des codes questions d'un ecran ou d'un questionnaire.
    ''' </summary>
    ''' <param name="codeEcran"></param>
    ''' <returns></returns>
    Public Shared Function ObtenirQuestionsEcran(ByVal codeEcran As String) As List(Of Integer)
        'Récupèrer toutes les questions de nouveau 
        Dim myQuestion As Question = Nothing

        ' The result stays Nothing when the scenario lookup gives nothing or no tables. A scenario
        ' with tables but no rows gives an empty list, so callers must handle both.
        Dim toReturn As List(Of Integer) = Nothing

        'récupérer la liste des question de l'écran 
        Dim myQuestions As DataSet = ObjetGraphique.QuestionsOfScenario(codeEcran)
        If Not myQuestions Is Nothing AndAlso myQuestions.Tables.Count > 0 Then
            toReturn = New List(Of Integer)
            ' A full Question is built for every row only to read its code. For list questions
            ' creequestion also runs the display-condition query each time.
            For Each maRow As DataRow In myQuestions.Tables(0).Rows
                'Creer notre objet question
                myQuestion = New Question
                'Initialiser l'objet question 
                creequestion(myQuestion, maRow)
                'Ajouter l'objet à la liste 
                toReturn.Add(CInt(myQuestion.CodeQuestion))


            Next
        End If
        ' CInt on a non-numeric CodeQuestion is not caught in this method, so that exception
        ' reaches the caller.
        Return toReturn

    End Function

End Class
