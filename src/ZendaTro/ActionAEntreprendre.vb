Option Compare Text

Imports System.Text.RegularExpressions
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Classe représentant une Action à entreprendre
''' </summary>
Public Class ActionAEntreprendre

    ''' <summary>
    ''' Scenario code, at most 10 characters once trimmed. Together with the client, study, fiche,
    ''' fiche type, parent scenario and origin scenario, it forms the seven-column key that Update
    ''' and Delete match on.
    ''' </summary>
    Private _codeScenario As String
    Private _codeScenarioPere As String
    Private _codeClient As String
    Private _numeroEtude As Integer
    Private _codeFiche As String
    ''' <summary>
    ''' Fiche type, stored in ac_typeFiche as its integer value. A zero value given to the setter is
    ''' replaced by Aucun.
    ''' </summary>
    Private _typeFiche As Fiche.eTypeFiche
    Private _commentaire As String
    Private _dateCreation As DateTime
    Private _utilisateurCreation As String
    ' -- 13/10/11 --
    Private _planification As Integer
    ' -- 18/10/11 --
    Private _codeScenarioOrigine As String
    ''' <summary>
    ''' Whether the comment is printed. Update rewrites this column together with the comment and
    ''' the planification.
    ''' </summary>
    Private _imprimeCommentaire As Boolean
    ' -- 09/04/13 --
    Private _planifiable As Boolean

    ' -- 06/09/16 --
    Private _bdd As GestionBD

    ' -- 29/04/19 Les validations sont déclenchées par SL --
    Private _validationScAuto As Boolean


    Public Property CodeScenario() As String
        Get
            Return _codeScenario
        End Get

        Set(ByVal Value As String)
            ' A Nothing value becomes an empty string, so the getter never returns Nothing once
            ' the setter has run. Every instance runs it through the constructor.
            If (Value Is Nothing) Then
                _codeScenario = String.Empty
            Else
                ' The value is trimmed before its length is checked, so surrounding spaces don't
                ' count toward the limit. For example, "  ABCDEFGHIJKL " trims to 12 characters
                ' and is cut to "ABCDEFGHIJ".
                If (Value.Trim.Length <= 10) Then
                    _codeScenario = Value.Trim
                Else
                    _codeScenario = Value.Trim.Substring(0, 10)
                End If
            End If
        End Set
    End Property

    Public Property CodeScenarioPere() As String
        Get
            Return _codeScenarioPere
        End Get
        Set(ByVal Value As String)
            ' The parent scenario follows the same Nothing-to-empty, trim and 10-character rule as
            ' CodeScenario. It is also part of the key used by Update and Delete.
            If (Value Is Nothing) Then
                _codeScenarioPere = String.Empty
            Else
                If (Value.Trim.Length <= 10) Then
                    _codeScenarioPere = Value.Trim
                Else
                    _codeScenarioPere = Value.Trim.Substring(0, 10)
                End If
            End If
        End Set
    End Property
    Public Property CodeClient() As String
        Get
            Return _codeClient
        End Get
        Set(ByVal Value As String)
            If (Value Is Nothing) Then
                _codeClient = String.Empty
            Else
                ' Client codes keep up to 20 trimmed characters. The same value filters by client
                ' in SelectAction and keys the Etudes join.
                If (Value.Trim.Length <= 20) Then
                    _codeClient = Value.Trim
                Else
                    _codeClient = Value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property
    Public Property NumeroEtude() As Integer
        Get
            Return _numeroEtude
        End Get
        Set(ByVal Value As Integer)
            _numeroEtude = Value
        End Set
    End Property
    Public Property CodeFiche() As String
        Get
            Return _codeFiche
        End Get
        Set(ByVal Value As String)
            If (Value Is Nothing) Then
                _codeFiche = String.Empty
            Else
                ' Fiche codes are limited to 20 trimmed characters. Insert also uses this value to
                ' look up the fiche that decides ac_planifiable.
                If (Value.Trim.Length <= 20) Then
                    _codeFiche = Value.Trim
                Else
                    _codeFiche = Value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property
    Public Property TypeFiche() As Fiche.eTypeFiche
        Get
            Return _typeFiche
        End Get
        Set(ByVal Value As Fiche.eTypeFiche)
            ' An enum value of zero is mapped to Aucun. This is how the constructors' 0 argument
            ' and an unset type become a named member.
            If (Value = 0) Then
                _typeFiche = Fiche.eTypeFiche.Aucun
            Else
                _typeFiche = Value
            End If
        End Set
    End Property
    Public Property Commentaire() As String
        Get
            Return _commentaire
        End Get
        Set(ByVal Value As String)
            If (Value Is Nothing) Then
                _commentaire = String.Empty
            Else
                ' The comment is trimmed but has no length limit, unlike the code fields.
                _commentaire = Value.Trim
            End If
        End Set
    End Property
    Public Property DateCreation() As DateTime
        Get
            Dim intTick As Long = _dateCreation.Ticks
            Dim dteDate As DateTime = _dateCreation
            Return dteDate
        End Get
        Set(ByVal Value As DateTime)
            ' #12:00:00 AM# is the VB literal for the zero-tick date, so the stored value is
            ' DateTime with 0 ticks. ListeAction only overwrites it when ac_dateCreation is not
            ' DBNull.
            If (Value = #12:00:00 AM#) Then
                _dateCreation = New DateTime(0)
            Else
                _dateCreation = Value
            End If
        End Set
    End Property
    Public Property UtilisateurCreation() As String
        Get
            Return _utilisateurCreation
        End Get
        Set(ByVal Value As String)
            If (Value Is Nothing) Then
                _utilisateurCreation = String.Empty
            Else
                ' The creating user is trimmed and cut to 20 characters. Insert writes it to
                ' ac_utilCreation.
                If (Value.Trim.Length <= 20) Then
                    _utilisateurCreation = Value.Trim
                Else
                    _utilisateurCreation = Value.Trim.Substring(0, 20)
                End If
            End If
        End Set
    End Property
    ' -- 13/10/11 --
    Public Property Planification() As Integer
        Get
            ' Plain integer with no range check. Update rewrites it, and it is the second sort key
            ' in SelectAction.
            Return _planification
        End Get
        Set(ByVal Value As Integer)
            _planification = Value
        End Set
    End Property
    ' -- 18/10/11 --
    Public Property CodeScenarioOrigine() As String
        Get
            Return _codeScenarioOrigine
        End Get
        Set(ByVal Value As String)
            If (Value Is Nothing) Then
                _codeScenarioOrigine = String.Empty
            Else
                ' The origin scenario uses the same 10-character trim rule and is the last column
                ' of the Update and Delete key.
                If (Value.Trim.Length <= 10) Then
                    _codeScenarioOrigine = Value.Trim
                Else
                    _codeScenarioOrigine = Value.Trim.Substring(0, 10)
                End If
            End If
        End Set
    End Property
    Public Property ImprimeCommentaire() As Boolean
        Get
            Return _imprimeCommentaire
        End Get
        Set(ByVal Value As Boolean)
            _imprimeCommentaire = Value
        End Set
    End Property

    Public Property Bdd() As GestionBD
        Get
            ' May be Nothing. The CRUD methods then use ObjGestionBDClient for execution.
            Return _bdd
        End Get
        Set(ByVal Value As GestionBD)
            _bdd = Value
        End Set
    End Property

    Public ReadOnly Property Planifiable() As Boolean
        Get
            ' Read-only from outside: only Insert, the constructor and ListeAction assign the
            ' backing field.
            Return _planifiable
        End Get
    End Property

    Public Property ValidationScAuto() As Boolean
        Get
            Return _validationScAuto
        End Get
        Set(ByVal Value As Boolean)
            _validationScAuto = Value
        End Set
    End Property


    ''' <summary>
    ''' Constructeur de la classe <c>ActionAEntreprendre</c>
    ''' </summary>
    ''' <param name="codeScenario">code scénario de l'action à entreprendre</param>
    ''' <param name="codeClient">client de l'action à entreprendre</param>
    ''' <param name="numeroEtude">numéro de l'étude de l'action à entreprendre</param>
    ''' <param name="codeFiche">code de la fiche de l'action à entreprendre</param>
    ''' <param name="typeFiche">type de la fiche de l'action à entreprendre</param>
    ''' <param name="commentaire">commentaire saisi lors de la création de l'action à entreprendre</param>
    ''' <param name="dateCreation">date de création de l'action à entreprendre</param>
    ''' <param name="utilisateurCreation">utilisateur ayant créé l'action à entreprendre</param>
    Public Sub New(ByVal codeScenario As String, ByVal codeClient As String, ByVal numeroEtude As Integer, ByVal codeFiche As String, _
        ByVal typeFiche As Fiche.eTypeFiche, ByVal commentaire As String, ByVal dateCreation As Date, ByVal utilisateurCreation As String, _
        ByVal codeScenarioPere As String, ByVal planification As Integer, ByVal codeScenarioOrigine As String, _
        ByVal imprimeCommentaire As Boolean, Optional ByVal validationScAuto As Boolean = False, Optional ByVal bdd As GestionBD = Nothing)
        ' Every value goes through its property setter, so the trimming, truncation, zero-type and
        ' zero-date rules also apply to constructor arguments.
        Me.CodeScenario = codeScenario
        Me.CodeClient = codeClient
        Me.NumeroEtude = numeroEtude
        Me.CodeFiche = codeFiche
        Me.TypeFiche = typeFiche
        Me.Commentaire = commentaire
        Me.DateCreation = dateCreation
        Me.UtilisateurCreation = utilisateurCreation
        Me.CodeScenarioPere = codeScenarioPere
        ' -- 13/10/11 --
        Me.Planification = planification
        ' -- 18/10/11 --
        Me.CodeScenarioOrigine = codeScenarioOrigine
        Me.ImprimeCommentaire = imprimeCommentaire
        ' Planifiable has no setter, so the field is written directly. It stays False until Insert
        ' or ListeAction computes it.
        Me._planifiable = False

        Me.ValidationScAuto = validationScAuto

        ' -- 06/09/16 --
        If (bdd IsNot Nothing) Then
            Me.Bdd = bdd
        Else
            Me.Bdd = ObjGestionBDClient
        End If
    End Sub

    Public Sub New()
        ' Every field is empty, zero or False, and the type is 0, which the TypeFiche setter turns
        ' into Aucun.
        Me.New(Nothing, Nothing, 0, Nothing, 0, Nothing, #12:00:00 AM#, Nothing, Nothing, 0, Nothing, False)
    End Sub

    Public Sub New(ByVal bdd As GestionBD)
        ' Same empty state as the parameterless constructor, but bound to the given database (or
        ' ObjGestionBDClient if it is Nothing). ListeAction builds each row's object from this
        ' constructor.
        Me.New(Nothing, Nothing, 0, Nothing, 0, Nothing, #12:00:00 AM#, Nothing, Nothing, 0, Nothing, False, False, bdd)
    End Sub


    ''' <summary>
    ''' Ajout d'une action à entreprendre dans la base de données 
    ''' </summary>
    ''' <returns>-1 si erreur lors de l'insert sinon nombre de lignes affectées</returns>
    Public Function Insert() As Integer
        Dim strRequete As String = String.Empty
        Dim result As Object
        Dim objGestionBDUtilisee As GestionBD

        ' Execution goes through this object. The SQL fragments below are still formatted with
        ' Bdd's own helpers.
        If (Bdd IsNot Nothing) Then
            objGestionBDUtilisee = Bdd
        Else
            objGestionBDUtilisee = ObjGestionBDClient
        End If

        ' Everything in the Try, including the fiche lookup, is caught below. Any exception is
        ' logged with the SQL built so far and returns -1.
        Try

            '-- si la validation se fait en automatique via SL, pas de gestion du workflow. Par conséquent le champ ac_planifiable sera à false --'
            If Not _validationScAuto Then
                ' Takes Planifiable from the first entry that Fiche.ListeFiche returns for this
                ' fiche code with type Action. The result is also kept in _planifiable, so the
                ' object reflects what was inserted.
                _planifiable = CType(Fiche.ListeFiche(_codeFiche, Fiche.eTypeFiche.Action, Nothing)(0), Fiche).Planifiable
            Else
                _planifiable = False
            End If

            ' -- Ajout d'une action --
            strRequete = String.Empty
            ' The columns listed here must stay in the same order as the values appended after
            ' VALUES.
            strRequete += "INSERT INTO Actions ("
            strRequete += " ac_codeScenario,"
            strRequete += " ac_codeScenarioPere,"
            strRequete += " ac_codeClient,"
            strRequete += " ac_numeroEtude,"
            strRequete += " ac_codeFiche,"
            strRequete += " ac_typeFiche,"
            strRequete += " ac_commentaire,"
            strRequete += " ac_dateCreation,"
            strRequete += " ac_utilCreation,"
            ' -- 13/10/11 --
            strRequete += " ac_planification,"
            ' -- 18/10/11 --
            strRequete += " ac_codeScenarioOrigine,"
            ' -- 09/04/13 --
            strRequete += " ac_imprimeCommentaire,"
            strRequete += " ac_planifiable"
            strRequete += ") VALUES ("
            ' String values go through DoubleLesQuotes; integers and the enum are appended as
            ' numbers.
            strRequete += Bdd.DoubleLesQuotes(_codeScenario) + ", "
            strRequete += Bdd.DoubleLesQuotes(_codeScenarioPere) + ", "
            strRequete += Bdd.DoubleLesQuotes(_codeClient) + ", "
            strRequete += _numeroEtude & ", "
            strRequete += Bdd.DoubleLesQuotes(_codeFiche) + ", "
            strRequete += CInt(_typeFiche) & ", "
            strRequete += Bdd.DoubleLesQuotes(_commentaire) + ", "
            ' The stored creation date is the current time (Now) with date and time formatting.
            ' The DateCreation property is not written.
            strRequete += Bdd.FormatDate(Now, GestionBD.eFormatageDate.LES_DEUX) + ", "
            strRequete += Bdd.DoubleLesQuotes(_utilisateurCreation) + ", "
            ' -- 13/10/11 --
            strRequete += _planification & ", "
            ' -- 18/10/11 --
            strRequete += Bdd.DoubleLesQuotes(_codeScenarioOrigine) + ", "
            ' -- 09/04/13 --
            strRequete += Bdd.RenvoiBoolean(_imprimeCommentaire) + ", "
            strRequete += Bdd.RenvoiBoolean(_planifiable)
            strRequete += ")"
            ' ExecuteRequete's result is returned through CInt. A Nothing result is reported as
            ' -1, the same as an exception.
            result = objGestionBDUtilisee.ExecuteRequete(strRequete, "", 30, True)

            If (result IsNot Nothing) Then
                Return CInt(result)
            Else
                Return -1
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "ActionAEntreprendre.Insert : " + strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Mise à jour d'une action à entreprendre dans la base de données 
    ''' </summary>
    ''' <returns>
    ''' -1            Erreur lors de l'update 
    ''' </returns>
    Public Function Update() As Integer
        Dim strRequete As String
        Dim result As Integer
        Dim objGestionBDUtilisee As GestionBD

        If (Bdd IsNot Nothing) Then
            objGestionBDUtilisee = Bdd
        Else
            objGestionBDUtilisee = ObjGestionBDClient
        End If

        ' Only the comment, the planification and the print flag are changed. Editing any key
        ' field before calling Update makes the WHERE target a different row, or none.
        strRequete = "UPDATE Actions"
        strRequete += " SET"
        ' Here DoubleLesQuotes and RenvoiBoolean are called unqualified, not through Bdd as in
        ' Insert.
        strRequete += " ac_commentaire = " & DoubleLesQuotes(_commentaire) & ", "
        ' -- 13/10/11 --
        strRequete += " ac_planification = " & _planification & ", "
        ' -- 09/04/13 --
        strRequete += " ac_imprimeCommentaire = " & RenvoiBoolean(_imprimeCommentaire)
        ' The row is identified by seven columns: scenario, client, study, fiche code, fiche type,
        ' parent scenario and origin scenario. Their values come from the trimmed, truncated
        ' fields, so they match values written by Insert through the same setters.
        strRequete += " WHERE ac_codeScenario = " & DoubleLesQuotes(_codeScenario) & _
            " AND ac_codeClient = " & DoubleLesQuotes(_codeClient) & _
            " AND ac_numeroEtude = " & _numeroEtude & _
            " AND ac_codeFiche = " & DoubleLesQuotes(_codeFiche) & _
            " AND ac_typeFiche = " & CInt(_typeFiche) & _
            " AND ac_codeScenarioPere = " & DoubleLesQuotes(_codeScenarioPere) & _
            " AND ac_codeScenarioOrigine = " & DoubleLesQuotes(_codeScenarioOrigine)

        ' The statement is built outside the Try. Only execution errors are logged and turned into
        ' -1.
        Try
            result = objGestionBDUtilisee.ExecuteRequete(strRequete, "", 30, True)
            ' The Object returned by ExecuteRequete is converted to the Integer result on
            ' assignment.
            Return result
        Catch ex As Exception
            LoggingManager.LogException(ex, "ActionAEntreprendre.Update : " + strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function


    ''' <summary>
    ''' Suppression d'une action à entreprendre dans la base de données 
    ''' </summary>
    ''' <returns>
    ''' -1            Erreur lors de la suppression 
    ''' </returns>
    Public Function Delete() As Integer
        Dim strRequete As String
        Dim result As Integer
        Dim objGestionBDUtilisee As GestionBD

        If (Bdd IsNot Nothing) Then
            objGestionBDUtilisee = Bdd
        Else
            objGestionBDUtilisee = ObjGestionBDClient
        End If

        ' Deletes using the same seven-column key as Update. With empty key fields, only rows
        ' whose codes are empty and whose numbers are 0 match.
        strRequete = "DELETE FROM Actions WHERE ac_codeScenario = " & DoubleLesQuotes(_codeScenario) & _
            " AND ac_codeClient = " & DoubleLesQuotes(_codeClient) & _
            " AND ac_numeroEtude = " & _numeroEtude & _
            " AND ac_codeFiche = " & DoubleLesQuotes(_codeFiche) & _
            " AND ac_typeFiche = " & CInt(_typeFiche) & _
            " AND ac_codeScenarioPere = " & DoubleLesQuotes(_codeScenarioPere) & _
            " AND ac_codeScenarioOrigine = " & DoubleLesQuotes(_codeScenarioOrigine)

        Try
            ' Failures are logged with the full statement and reported as -1.
            result = objGestionBDUtilisee.ExecuteRequete(strRequete, "", 30, True)
            Return result
        Catch ex As Exception
            LoggingManager.LogException(ex, "ActionAEntreprendre.Delete : " + strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Renvoi le dataset d'actions de la table Actions en fonction de différents critères
    ''' </summary>
    ''' <param name="codeScenario">code scénario de l'action à entreprendre</param>
    ''' <param name="codeClient">client de l'action à entreprendre</param>
    ''' <param name="numeroEtude">numéro de l'étude de l'action à entreprendre</param>
    ''' <param name="codeFiche">code de la fiche de l'action à entreprendre</param>
    ''' <param name="typeFiche">type de la fiche de l'action à entreprendre</param>
    ''' <param name="champRecherche">Code du champ de recherche</param>
    ''' <param name="strRecherche">Texte à rechercher</param>
    ''' <param name="numeroEtudeMAX">Numéro d'étude maximum</param>
    ''' <returns>Dataset d'actions à entreprendre</returns>
    Public Shared Function SelectAction(Optional ByVal codeScenario As String = Nothing, Optional ByVal codeClient As String = Nothing, _
                                     Optional ByVal numeroEtude As Integer = 0, Optional ByVal codeFiche As String = Nothing, _
                                     Optional ByVal typeFiche As Fiche.eTypeFiche = Fiche.eTypeFiche.Résumé, Optional ByVal champRecherche As String = Nothing, _
                                     Optional ByVal strRecherche As String = Nothing, Optional ByVal numeroEtudeMAX As Boolean = False, _
        Optional ByVal codeScenarioPere As String = Nothing, Optional ByVal etudesFinies As Boolean = False, _
        Optional ByVal exclureScPreliminaire As Boolean = False, Optional ByVal codeScenarioOrigine As String = Nothing, _
        Optional ByVal planifiable As VariablesConstantesOnyx.eValeurBoolean = VariablesConstantesOnyx.eValeurBoolean.LES_DEUX, _
        Optional ByVal bdd As GestionBD = Nothing) As DataSet

        Dim strRequete As String = String.Empty
        Dim result As DataSet = Nothing
        Dim objGestionBDUtilisee As GestionBD

        ' Shared method, so the connection comes only from the bdd argument, falling back to
        ' ObjGestionBDClient.
        If (bdd IsNot Nothing) Then
            objGestionBDUtilisee = bdd
        Else
            objGestionBDUtilisee = ObjGestionBDClient
        End If

        strRequete += "SELECT *"
        ' The LEFT JOIN keeps actions that have no matching study, with null Etudes columns. The
        ' base condition drops actions whose scenario code is empty.
        strRequete += " FROM Actions LEFT JOIN Etudes ON (Actions.ac_numeroEtude = Etudes.et_numero AND Actions.ac_codeClient = Etudes.et_codeClient) WHERE Actions.ac_codeScenario <> " & DoubleLesQuotes("")
        ' In VB, comparing a string with Nothing treats Nothing as an empty string, so both
        ' Nothing and "" skip this filter. The same holds for the other string filters.
        If (codeScenario <> Nothing) Then
            strRequete += " AND Actions.ac_codeScenario = " & DoubleLesQuotes(codeScenario)
        End If
        If (codeClient <> Nothing) Then
            strRequete += " AND Actions.ac_codeClient = " & DoubleLesQuotes(codeClient)
        End If
        ' Zero means no study filter, so study number 0 itself can't be selected this way.
        If (numeroEtude <> 0) Then
            strRequete += " AND Actions.ac_numeroEtude = " & numeroEtude
        End If
        If (codeFiche <> Nothing) Then
            strRequete += " AND Actions.ac_codeFiche = " & DoubleLesQuotes(codeFiche)
        End If
        ' The default argument is Résumé, so omitting typeFiche still filters on Résumé. Only an
        ' explicit zero type removes this condition.
        If (typeFiche <> 0) Then
            strRequete += " AND Actions.ac_typeFiche = " & CInt(typeFiche)
        End If
        ' And is not short-circuiting here; both sides are evaluated. The search applies only when
        ' both the column and the text are non-empty.
        If (champRecherche <> Nothing And strRecherche <> Nothing) Then
            ' -- le champ de recherche doit être un nom de colonne --
            If Regex.IsMatch(champRecherche, "^[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?$") Then
                ' The text is wrapped in % on both sides. For example, "abc" matches any value
                ' containing abc; the comparison is done by the database, not by Option Compare.
                strRequete += " AND " & champRecherche & " LIKE " & DoubleLesQuotes("%" & strRecherche & "%")
            End If
        End If
        ' Needs codeClient as well. The subquery keeps only the client's highest study number
        ' across all its actions. For example, with studies 3 and 5, only the actions of study 5
        ' are returned.
        If (numeroEtudeMAX And codeClient <> Nothing) Then
            strRequete += " AND Actions.ac_numeroEtude = (SELECT MAX(Actions.ac_numeroEtude) FROM Actions WHERE Actions.ac_codeClient = " & DoubleLesQuotes(codeClient) & ")"
        End If

        If (codeScenarioPere <> Nothing) Then
            strRequete += " AND Actions.ac_codeScenarioPere = " & DoubleLesQuotes(codeScenarioPere)
        End If
        ' et_enCours compares as unknown for actions with no joined study, so this condition also
        ' removes those LEFT JOIN rows.
        If (etudesFinies = True) Then
            strRequete += " AND Etudes.et_enCours = " & RenvoiBoolean(False)
        End If

        If exclureScPreliminaire Then
            ' The scenario code 'Z999' is excluded literally, without quote doubling.
            strRequete += " AND Actions.ac_codeScenario <> 'Z999'"
        End If

        If (codeScenarioOrigine <> Nothing) Then
            strRequete += " AND Actions.ac_codeScenarioOrigine = " & DoubleLesQuotes(codeScenarioOrigine)
        End If

        ' -- 09/04/13 --
        If (planifiable = VariablesConstantesOnyx.eValeurBoolean.FAUX) Then
            strRequete += " AND Actions.ac_planifiable = " & RenvoiBoolean(False)
        ElseIf (planifiable = VariablesConstantesOnyx.eValeurBoolean.VRAI) Then
            strRequete += " AND Actions.ac_planifiable = " & RenvoiBoolean(True)
        End If

        ' Sorts with the most recent study first, then by planification, then by scenario code.
        strRequete += " ORDER BY Actions.ac_numeroEtude DESC, ac_planification, ac_codeScenario ASC"
        Try
            ' The rows are loaded into a table named "Actions", which ListeAction reads by that
            ' name. When ExecuteSelect reports failure, an empty DataSet with no tables is
            ' returned instead.
            If objGestionBDUtilisee.ExecuteSelect(strRequete, result, "Actions", "", 30) Then
                Return result
            Else
                Return New DataSet
            End If

        Catch ex As Exception
            ' Exceptions are logged with the query text and produce the same empty DataSet as a
            ' failed select.
            LoggingManager.LogException(ex, "ActionAEntreprendre.SelectAction : " + strRequete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet
        End Try

    End Function


    ''' <summary>
    ''' Renvoi la liste des actions en fonction de différents critères
    ''' </summary>
    ''' <param name="codeScenario">code scénario de l'action à entreprendre</param>
    ''' <param name="codeClient">client de l'action à entreprendre</param>
    ''' <param name="numeroEtude">numéro de l'étude de l'action à entreprendre</param>
    ''' <param name="codeFiche">code de la fiche de l'action à entreprendre</param>
    ''' <param name="typeFiche">type de la fiche de l'action à entreprendre</param>
    ''' <param name="champRecherche">Code du champ de recherche</param>
    ''' <param name="strRecherche">Texte à rechercher</param>
    ''' <param name="numeroEtudeMAX">Numéro d'étude maximum</param>
    ''' <returns>Liste d'actions à entreprendre</returns>
    Public Shared Function ListeAction(Optional ByVal codeScenario As String = Nothing, Optional ByVal codeClient As String = Nothing, _
                                    Optional ByVal numeroEtude As Integer = 0, Optional ByVal codeFiche As String = Nothing, _
                                    Optional ByVal typeFiche As Fiche.eTypeFiche = Fiche.eTypeFiche.Résumé, Optional ByVal champRecherche As String = Nothing, _
                                    Optional ByVal strRecherche As String = Nothing, Optional ByVal numeroEtudeMAX As Boolean = False, _
        Optional ByVal codeScenarioPere As String = Nothing, Optional ByVal etudesFinies As Boolean = False, _
        Optional ByVal exclureScPreliminaire As Boolean = False, Optional ByVal codeScenarioOrigine As String = Nothing, _
        Optional ByVal planifiable As VariablesConstantesOnyx.eValeurBoolean = VariablesConstantesOnyx.eValeurBoolean.LES_DEUX, _
        Optional ByVal bdd As GestionBD = Nothing) As ArrayList


        Dim listeActions As New ArrayList
        Dim rows As DataSet
        Dim intCpt As Integer
        Dim objAction As ActionAEntreprendre

        Try
            ' All arguments are passed through unchanged, so the filters and defaults are exactly
            ' those of SelectAction.
            rows = SelectAction(codeScenario, codeClient, numeroEtude, codeFiche, typeFiche, champRecherche, strRecherche, numeroEtudeMAX, codeScenarioPere, etudesFinies, exclureScPreliminaire, codeScenarioOrigine, planifiable, bdd)

            ' When SelectAction returns an empty DataSet, Tables("Actions") is Nothing. The
            ' resulting exception ends in the Catch, which returns an empty list.
            For intCpt = 0 To rows.Tables("Actions").Rows.Count - 1
                ' Built with the bdd passed here, so each object's Bdd is that database, or
                ' ObjGestionBDClient when bdd is Nothing.
                objAction = New ActionAEntreprendre(bdd)
                ' Nullable columns are read only when not DBNull, so absent values keep the
                ' constructor defaults: the zero-tick date, 0 or False.
                If (IsDBNull(rows.Tables(0).Rows(intCpt)("ac_dateCreation")) = False) Then
                    objAction.DateCreation = Convert.ToDateTime(rows.Tables(0).Rows(intCpt)("ac_dateCreation"))
                End If
                ' ToString turns DBNull into an empty string. The setters then re-apply their
                ' trimming and length limits to the database values.
                objAction.UtilisateurCreation = rows.Tables(0).Rows(intCpt)("ac_utilCreation").ToString
                objAction.CodeScenario = rows.Tables(0).Rows(intCpt)("ac_codeScenario").ToString
                objAction.CodeClient = rows.Tables(0).Rows(intCpt)("ac_codeClient").ToString
                If (IsDBNull(rows.Tables(0).Rows(intCpt)("ac_numeroEtude")) = False) Then
                    objAction.NumeroEtude = CInt(rows.Tables(0).Rows(intCpt)("ac_numeroEtude"))
                End If
                objAction.CodeFiche = rows.Tables(0).Rows(intCpt)("ac_codeFiche").ToString
                ' The stored integer is cast back to the enum. A zero is replaced by Aucun through
                ' the setter.
                objAction.TypeFiche = CType(CInt(rows.Tables(0).Rows(intCpt)("ac_typeFiche")), Fiche.eTypeFiche)
                objAction.Commentaire = rows.Tables(0).Rows(intCpt)("ac_commentaire").ToString
                objAction.CodeScenarioPere = rows.Tables(0).Rows(intCpt)("ac_codeScenarioPere").ToString
                ' -- 13/10/11 --
                If (IsDBNull(rows.Tables(0).Rows(intCpt)("ac_planification")) = False) Then
                    objAction.Planification = CInt(rows.Tables(0).Rows(intCpt)("ac_planification"))
                End If
                ' -- 18/10/11 --
                objAction.CodeScenarioOrigine = rows.Tables(0).Rows(intCpt)("ac_codeScenarioOrigine").ToString
                ' -- 30/01/13 --
                If (IsDBNull(rows.Tables(0).Rows(intCpt)("ac_imprimeCommentaire")) = False) Then
                    objAction.ImprimeCommentaire = CBool(rows.Tables(0).Rows(intCpt)("ac_imprimeCommentaire"))
                End If
                ' -- 09/04/13 --
                If (IsDBNull(rows.Tables(0).Rows(intCpt)("ac_planifiable")) = False) Then
                    ' Planifiable has no setter, so the field is assigned directly, which this
                    ' Shared method can do within its own class.
                    objAction._planifiable = CBool(rows.Tables(0).Rows(intCpt)("ac_planifiable"))
                End If

                ' Rows are added in the order given by SelectAction's ORDER BY.
                listeActions.Add(objAction)

            Next

            Return listeActions
        Catch ex As Exception
            ' Any error while reading the rows loses the whole list: it is logged without SQL, and
            ' an empty ArrayList is returned.
            LoggingManager.LogException(ex, "ActionAEntreprendre.ListeAction", LoggingManager.eTypeLogApplication.Log_Seul)
            Return New ArrayList
        End Try

    End Function
End Class
