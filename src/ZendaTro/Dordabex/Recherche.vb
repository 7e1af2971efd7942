Option Compare Text
Imports System.Globalization
Imports System.Windows.Forms
Imports ZendaTro.Welvovo.Core
Namespace Dordabex
''' <summary>
''' Loads the search headers and every search value into two in-memory tables when built with a
''' calculator, and rewrites numeric cells as fixed-width strings so that text comparison follows
''' numeric order. rechercheValeur asks creeWhereValeur to build one filter per header position
''' through obtientValeurReference. That function pulls the current value from the calculator,
''' applies per-code clamping and formats the value the same fixed-width way; rechercheValeur then
''' picks the last matching row after sorting. codeRecherche is the shared state linking these calls
''' and must hold the right code before any filter is built. The other constructor and the valeur
''' fields describe a single database row for the insert, delete and update methods, while the
''' shared functions query tables directly, return mortality figures and fill a combo box.
''' </summary>
Public Class Recherche
    Inherits ObjetGraphique


    ''' <summary>
    ''' Calculator consulted for reference values and their types. It is set only by the calculator
    ''' constructor or the soncalculateur setter, and both the constructor's loop and
    ''' obtientValeurReference need it.
    ''' </summary>
    Private _soncalculateur As Calculateur
    ''' <summary>
    ''' Filled only by the calculator constructor: every header row, and every value row reshaped
    ''' into the columns code, val1 to val10 and valeur. All of these columns are strings, since
    ''' Columns.Add with only a name creates string columns.
    ''' </summary>
    Private _rechercheEntete, _rechercheValeurs As DataTable
    ''' <summary>
    ''' Indexes 1 to 10 match the header's reference positions. The constructor fills a slot only
    ''' for a question whose answer type is not numeric, storing its label; slot 0 is never written
    ''' here.
    ''' </summary>
    Private _nomEntete(10) As String
    ''' <summary>
    ''' Search code being resolved. creeWhereValeur and rechercheValeur set it, and
    ''' obtientValeurReference reads it to choose which clamping rules apply, so it must hold the
    ''' right code before a filter is built.
    ''' </summary>
    Public codeRecherche As String

    Public libelleRecherche As String

    ''' <summary>
    ''' Lets a caller attach a calculator after construction; the tables are not reloaded.
    ''' </summary>
    Public WriteOnly Property soncalculateur() As Calculateur
        Set(ByVal Value As Calculateur)
            _soncalculateur = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the table held by the instance, a reference type, so rows a caller adds or removes
    ''' affect later calls to rechercheValeur.
    ''' </summary>
    Public ReadOnly Property Valeurs() As DataTable
        Get
            Return _rechercheValeurs
        End Get
    End Property
    Public ReadOnly Property Entete() As DataTable
        Get
            Return _rechercheEntete
        End Get
    End Property
    ''' <summary>
    ''' Returns the array itself, so a caller's writes change what this instance holds.
    ''' </summary>
    Public ReadOnly Property nomEntete() As String()
        Get
            Return _nomEntete
        End Get
    End Property
    Private _TypeValeurEntete As RechercheEntete.eTypeChoix
    Public Property TypeValeurEntete As RechercheEntete.eTypeChoix
        Get
            Return _TypeValeurEntete
        End Get
        Set(value As RechercheEntete.eTypeChoix)
            _TypeValeurEntete = value
        End Set
    End Property
    ''' <summary>
    ''' Describes one RechercheValeurs row (code, label, ten criteria, result) for
    ''' InsertRechercheValeurs and DeleteRechercheValeurs. It loads no tables and sets no
    ''' calculator.
    ''' </summary>
    Public Sub New(ByVal uncode As String, ByVal v1 As String, ByVal v2 As String, Optional ByVal libe As String = Nothing, Optional ByVal v3 As String = Nothing, Optional ByVal v4 As String = Nothing, Optional ByVal v5 As String = Nothing, Optional ByVal v6 As String = Nothing, Optional ByVal v7 As String = Nothing, Optional ByVal v8 As String = Nothing, Optional ByVal v9 As String = Nothing, Optional ByVal v10 As String = Nothing, Optional ByVal v As String = Nothing)
        _codere = uncode
        _libelle = libe
        _valeur1 = v1
        _valeur2 = v2
        _valeur3 = v3
        _valeur4 = v4
        _valeur5 = v5
        _valeur6 = v6
        _valeur7 = v7
        _valeur8 = v8
        _valeur9 = v9
        _valeur10 = v10
        _valeur = v
    End Sub


    Public Sub New(Optional ByVal lelibelle As String = Nothing, Optional ByRef uncalculateur As Calculateur = Nothing)

    End Sub

    ''' <summary>
    ''' Headers are loaded first because each value row is read through the header of its code.
    ''' Every value row is then converted into _rechercheValeurs.
    ''' </summary>
    Public Sub New(ByRef uncalculateur As Calculateur)
        _soncalculateur = uncalculateur


        ' No filter is passed, so every search code's header is in memory.
        _rechercheEntete = listeRechercheEnteteCode()
        _rechercheValeurs = New DataTable()
        _rechercheValeurs.Columns.Add("code")
        _rechercheValeurs.Columns.Add("val1")
        _rechercheValeurs.Columns.Add("val2")
        _rechercheValeurs.Columns.Add("val3")
        _rechercheValeurs.Columns.Add("val4")
        _rechercheValeurs.Columns.Add("val5")
        _rechercheValeurs.Columns.Add("val6")
        _rechercheValeurs.Columns.Add("val7")
        _rechercheValeurs.Columns.Add("val8")
        _rechercheValeurs.Columns.Add("val9")
        _rechercheValeurs.Columns.Add("val10")
        _rechercheValeurs.Columns.Add("valeur")
        ' Each row has its own Try. A failure on one row, such as a value row whose code has no
        ' header (Select returns an empty array and indexing it throws), is logged and only that
        ' row is skipped.
        Try

            Dim datalistevaleur As DataTable = listeValeurs()
            For Each unval As DataRow In datalistevaleur.Rows
                Try
                Dim idrecherche As Integer = unval("RV_code")
                Dim leentete As DataRow = _rechercheEntete.Select("re_code='" & idrecherche & "'")(0)
                Dim nouvelleligne As DataRow = _rechercheValeurs.NewRow

                nouvelleligne("code") = idrecherche

                ' For each of the ten positions, the header's typeref says whether the reference
                ' is a data item, a question or a rubric. That item's nature decides whether the
                ' cell is kept as text or normalised as a number.
                For f As Integer = 1 To 10
                    Dim value
                    Dim estunstring As Boolean
                    If Not IsDBNull(leentete("RE_typeref" & f.ToString)) Then
                        Dim letype As DonneesRubriques.eTypeChoix = leentete("RE_typeref" & f.ToString)
                        Dim leref As String = String.Empty, lavar As String = String.Empty
                        ' DecryptReference splits the stored header reference into leref and
                        ' lavar; only leref is used below.
                        Dordabex.RechercheEntete.DecryptReference(leentete("RE_ref" & f.ToString), leref, lavar)
                        Select Case letype
                            Case DonneesRubriques.eTypeChoix.Donnee
                                Dim uneDonnee As DonneesReferences = _soncalculateur.renvoiDonnee(Trim(leref))
                                If uneDonnee IsNot Nothing Then
                                    Select Case uneDonnee.nature
                                        Case DonneesReferences.eNatureDonnee.[float], DonneesReferences.eNatureDonnee.Entier, DonneesReferences.eNatureDonnee.Euros, DonneesReferences.eNatureDonnee.Pourcentage
                                            estunstring = False
                                        Case Else
                                            estunstring = True
                                    End Select
                                End If
                            Case DonneesRubriques.eTypeChoix.Question
                                Dim laQuestion As Question = _soncalculateur.renvoiQuestion(Trim(leref))

                                If Not laQuestion Is Nothing Then
                                    Select Case laQuestion.TypeReponse
                                        Case Question.eTypeReponse.Montant, Question.eTypeReponse.Nombre, Question.eTypeReponse.Pourcentage
                                            estunstring = False
                                        Case Else
                                            estunstring = True
                                            _nomEntete(f) = laQuestion.Libelle
                                    End Select
                                End If
                            Case DonneesRubriques.eTypeChoix.Rubrique
                                If _soncalculateur.renvoiRubrique(leref) IsNot Nothing Then
                                    Select Case _soncalculateur.renvoiRubrique(leref).typeresultat
                                        Case DonneesReferences.eNatureDonnee.[float], DonneesReferences.eNatureDonnee.Entier, DonneesReferences.eNatureDonnee.Euros, DonneesReferences.eNatureDonnee.Pourcentage
                                            estunstring = False
                                        Case Else
                                            estunstring = True
                                    End Select
                                End If
                        End Select
                        ' The raw cell is read only when the header defines a type for this
                        ' position; otherwise the position counts as empty.
                        value = unval("RV_Valeur" & f.ToString)

                    Else
                        value = Nothing
                    End If
                    ' Nothing, DBNull and empty cells all become the text "NULL", which the
                    ' filters from obtientValeurReference accept as a wildcard for any input.
                    If Not value Is Nothing AndAlso Not IsDBNull(value) AndAlso Not String.IsNullOrEmpty(value) Then
                        If estunstring Then
                            nouvelleligne("val" & f.ToString) = CStr(value)
                        Else
                            ' Either separator is turned into the current culture's one so CDbl
                            ' can parse it. For example, "3.5" under a comma culture becomes "3,5"
                            ' and parses as 3.5.
                            If NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                                value = value.Replace(".", ",")
                            Else
                                value = value.Replace(",", ".")
                            End If

                            ' Pads to twelve integer and five decimal digits so string comparison
                            ' matches numeric order. For example, 3.5 becomes 000000000003.50000
                            ' and sorts before 12 as 000000000012.00000. The dot in the format
                            ' prints as the culture's separator, matching obtientValeurReference.
                            nouvelleligne("val" & f.ToString) = CDbl(value).ToString("000000000000.00000")
                        End If

                    Else
                        nouvelleligne("val" & f.ToString) = "NULL"
                    End If
                Next
                ' The result column is copied as read, without normalisation.
                nouvelleligne("valeur") = unval("RV_Valeur")
                _rechercheValeurs.Rows.Add(nouvelleligne)
                Catch exLigne As Exception
                    LoggingManager.LogException(exLigne, "Recherche --> new()", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
            Next
        Catch ex As Exception
            LoggingManager.LogException(ex, "Recherche --> new()", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub

    ''' <summary>
    ''' This code and the criterion fields below form the row key used by InsertRechercheValeurs and
    ''' DeleteRechercheValeurs; DeleteRechercheValeurs overwrites _codere when given a code.
    ''' </summary>
    Private _codere As String
    Public Property Codere() As String
        Get
            Return _codere
        End Get
        Set(ByVal Value As String)
            _codere = Value
        End Set
    End Property
    Private _libelle As String
    Public Property libelle() As String
        Get
            Return _libelle
        End Get
        Set(ByVal Value As String)
            _libelle = Value
        End Set
    End Property
    Private _valeur1 As String
    Public Property valeur1() As String
        Get
            Return _valeur1
        End Get
        Set(ByVal Value As String)
            _valeur1 = Value
        End Set
    End Property
    Private _valeur2 As String
    Public Property valeur2() As String
        Get
            Return _valeur2
        End Get
        Set(ByVal Value As String)
            _valeur2 = Value
        End Set
    End Property
    Private _valeur3 As String
    Public Property valeur3() As String
        Get
            Return _valeur3
        End Get
        Set(ByVal Value As String)
            _valeur3 = Value
        End Set
    End Property
    Private _valeur4 As String
    Public Property valeur4() As String
        Get
            Return _valeur4
        End Get
        Set(ByVal Value As String)
            _valeur4 = Value
        End Set
    End Property
    Private _valeur5 As String
    Public Property valeur5() As String
        Get
            Return _valeur5
        End Get
        Set(ByVal Value As String)
            _valeur5 = Value
        End Set
    End Property
    Private _valeur6 As String
    Public Property valeur6() As String
        Get
            Return _valeur6
        End Get
        Set(ByVal Value As String)
            _valeur6 = Value
        End Set
    End Property
    Private _valeur7 As String
    Public Property valeur7() As String
        Get
            Return _valeur7
        End Get
        Set(ByVal Value As String)
            _valeur7 = Value
        End Set
    End Property
    Private _valeur8 As String
    Public Property valeur8() As String
        Get
            Return _valeur8
        End Get
        Set(ByVal Value As String)
            _valeur8 = Value
        End Set
    End Property
    Private _valeur9 As String
    Public Property valeur9() As String
        Get
            Return _valeur9
        End Get
        Set(ByVal Value As String)
            _valeur9 = Value
        End Set
    End Property
    Private _valeur10 As String
    Public Property valeur10() As String
        Get
            Return _valeur10
        End Get
        Set(ByVal Value As String)
            _valeur10 = Value
        End Set
    End Property

    ''' <summary>
    ''' Result of the row, written by the insert but never used as a delete criterion.
    ''' </summary>
    Private _valeur As String
    Public Property valeur() As String
        Get
            Return _valeur
        End Get
        Set(ByVal Value As String)
            _valeur = Value
        End Set
    End Property

    ''' <summary>
    ''' Turns one header reference into a DataTable filter on column champs. The reference may start
    ''' with an operator, and the calculator supplies the current value. Some search codes clamp
    ''' that value, which is then quoted as text or in the constructor's fixed-width numeric form,
    ''' and 'NULL' is always accepted as well.
    ''' </summary>
    Private Function obtientValeurReference(ByVal typeref As DonneesRubriques.eTypeChoix, ByVal ref As String, ByVal champs As String) As String
        Dim valeurref As String = String.Empty
        Dim operateur As String = String.Empty
        Dim estunstring As Boolean
        Dim laValeurFormatee As String = String.Empty
        ' ref needs at least two characters or Substring throws; the exception reaches the Try in
        ' rechercheValeur.
        Dim firstchar As String = ref.Substring(0, 2)

        ' Two-character operators are tested first so ">=" is not read as ">". For example,
        ' ">=710" gives operator ">=" and ref "710", while "710" alone gets the default "=".
        If firstchar = ">=" OrElse firstchar = "<>" OrElse firstchar = "<=" Then
            operateur = ref.Substring(0, 2)
            ref = ref.Substring(2)
        Else
            firstchar = ref.Substring(0, 1)
            If firstchar = ">" OrElse firstchar = "<" OrElse firstchar = "=" Then
                operateur = ref.Substring(0, 1)
                ref = ref.Substring(1)
            Else
                operateur = "="
            End If
        End If


        ' Fetches the current value of the reference, operator already stripped, into valeurref.
        _soncalculateur.RenvoiValeur(Trim(ref), typeref, valeurref, 0)
        ' For the listed codes only, the value is clamped against the range of RV_Valeur1 in the
        ' stored rows of the same code before the filter is built.
        If codeRecherche = "33" OrElse codeRecherche = "32" OrElse codeRecherche = "83" OrElse codeRecherche = "84" OrElse codeRecherche = "85" OrElse codeRecherche = "86" OrElse codeRecherche = "87" OrElse codeRecherche = "89" OrElse codeRecherche = "20" OrElse codeRecherche = "19" OrElse codeRecherche = "48" Then
            Dim listeVal As DataTable = listeValeurs(codeRecherche, Nothing, Nothing)
            Dim dateMoinsVieilleEntreprise As Integer

            If listeVal.Rows.Count > 0 Then
                ' Largest RV_Valeur1 among this code's rows, or 1956 when the code has no rows.
                dateMoinsVieilleEntreprise = listeVal.Compute("MAX(RV_Valeur1)", "")
            Else
                dateMoinsVieilleEntreprise = 1956
            End If
            If codeRecherche = "33" OrElse codeRecherche = "32" OrElse codeRecherche = "20" OrElse codeRecherche = "19" OrElse codeRecherche = "48" OrElse codeRecherche = "85" Then
                ' A numeric value at or above the maximum is replaced by it. With a maximum of
                ' 2015, an input of 2020 searches as 2015.
                If ref = "711" Then
                    If IsNumeric(valeurref) AndAlso CInt(valeurref) >= dateMoinsVieilleEntreprise Then
                        valeurref = dateMoinsVieilleEntreprise
                    End If

                End If

            End If

            If codeRecherche = "33" OrElse codeRecherche = "32" OrElse codeRecherche = "20" OrElse codeRecherche = "19" OrElse codeRecherche = "48" Then
                ' For reference 710 the value is forced to "0" in two cases. One is when the
                ' answer to question 711 equals a row's RV_Valeur1 and that row's RV_Valeur2 is 0;
                ' the other is when the answer is numeric and at or above the maximum.
                If ref = "710" Then
                    Dim varQuestionOuiNon As String = String.Empty
                    _soncalculateur.RenvoiValeur(Trim("711"), DonneesRubriques.eTypeChoix.Question, varQuestionOuiNon, 0)
                    If (Not IsDBNull(listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'")) AndAlso listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'").Length > 0 AndAlso Not IsDBNull(listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'")(0)("RV_Valeur2")) AndAlso CInt(listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'")(0)("RV_Valeur2")) = 0) OrElse (IsNumeric(varQuestionOuiNon) AndAlso CInt(varQuestionOuiNon) >= dateMoinsVieilleEntreprise) Then
                        valeurref = "0"
                    End If
                End If
            End If

            ' Same rule for code 85, checking RV_Valeur8 of the matching row instead of
            ' RV_Valeur2.
            If codeRecherche = "85" AndAlso ref = "710" Then
                Dim varQuestionOuiNon As String = String.Empty
                _soncalculateur.RenvoiValeur(Trim("711"), DonneesRubriques.eTypeChoix.Question, varQuestionOuiNon, 0)

                ' AndAlso binds tighter than OrElse, so the unbracketed tail groups as (numeric
                ' AndAlso at least the maximum), like the bracketed form above.
                If (Not IsDBNull(listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'")) AndAlso listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'").Length > 0 AndAlso Not IsDBNull(listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'")(0)("RV_Valeur8")) AndAlso CInt(listeVal.Select("RV_Valeur1 = '" & varQuestionOuiNon & "'")(0)("RV_Valeur8")) = 0) OrElse IsNumeric(varQuestionOuiNon) AndAlso CInt(varQuestionOuiNon) >= dateMoinsVieilleEntreprise Then
                    valeurref = "0"
                End If
            ElseIf codeRecherche = "83" OrElse codeRecherche = "84" OrElse codeRecherche = "86" OrElse codeRecherche = "87" OrElse codeRecherche = "89" Then
                ' For reference 149331 a numeric value is clamped into the stored range: strictly
                ' above the maximum it becomes the maximum, and below the minimum it becomes the
                ' minimum. With stored values 1960 to 2010, 1950 searches as 1960 and 2012 as
                ' 2010.
                If ref = "149331" Then
                    If IsNumeric(valeurref) AndAlso CInt(valeurref) > dateMoinsVieilleEntreprise Then
                        valeurref = dateMoinsVieilleEntreprise
                    Else
                        Dim dateplusjeune As Integer
                        If listeVal.Rows.Count > 0 Then
                            ' Smallest RV_Valeur1 among this code's rows, or 1959 when there are
                            ' none.
                            dateplusjeune = listeVal.Compute("MIN(RV_Valeur1)", "")
                        Else
                            dateplusjeune = 1959
                        End If
                        If IsNumeric(valeurref) AndAlso CInt(valeurref) < dateplusjeune Then
                            valeurref = dateplusjeune
                        End If
                    End If

                End If
            End If

        End If
        ' When the calculator gave no value, the filter accepts only rows storing "NULL" in this
        ' column.
        If Not valeurref Is Nothing Then
            Select Case typeref
                Case DonneesRubriques.eTypeChoix.Donnee
                    ' A reference the calculator cannot resolve raises an exception here, which
                    ' rechercheValeur logs before returning Nothing.
                    Dim uneDonnee As DonneesReferences = _soncalculateur.renvoiDonnee(Trim(ref))
                    Select Case uneDonnee.nature
                        Case DonneesReferences.eNatureDonnee.[float], DonneesReferences.eNatureDonnee.Entier, DonneesReferences.eNatureDonnee.Euros, DonneesReferences.eNatureDonnee.Pourcentage
                            estunstring = False
                        Case Else
                            estunstring = True
                    End Select
                Case DonneesRubriques.eTypeChoix.Question
                    Dim laQuestion As Question = _soncalculateur.renvoiQuestion(Trim(ref))
                    Select Case laQuestion.TypeReponse
                        Case Question.eTypeReponse.Montant, Question.eTypeReponse.Nombre, Question.eTypeReponse.Pourcentage
                            estunstring = False
                        Case Question.eTypeReponse.Liste
                            ' A list answer of "-1" is searched as an empty string, so only rows
                            ' with an empty or "NULL" criterion match.
                            If valeurref = "-1" Then
                                valeurref = String.Empty
                            End If
                            estunstring = True
                        Case Else
                            estunstring = True
                    End Select
                Case DonneesRubriques.eTypeChoix.Rubrique
                    Select Case _soncalculateur.renvoiRubrique(ref).typeresultat
                        Case DonneesReferences.eNatureDonnee.[float], DonneesReferences.eNatureDonnee.Entier, DonneesReferences.eNatureDonnee.Euros, DonneesReferences.eNatureDonnee.Pourcentage
                            estunstring = False
                        Case Else
                            estunstring = True
                    End Select
            End Select
            ' Text values and the literal "NULL" are compared as quoted strings, such as
            ' val2='ABC'.
            If estunstring OrElse valeurref = "NULL" Then
                laValeurFormatee = champs & operateur & "'" & valeurref.Replace("'", "''") & "'"
            Else
                ' An empty numeric value leaves laValeurFormatee empty, which falls through to the
                ' NULL-only filter below.
                If Not String.IsNullOrEmpty(valeurref) Then

                    If NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                        valeurref = valeurref.Replace(".", ",")
                    Else
                        valeurref = valeurref.Replace(",", ".")
                    End If
                    ' Uses the constructor's fixed-width form, so "<=" on 12.5 becomes
                    ' val3<='000000000012.50000' and compares correctly as text with the stored
                    ' cells.
                    laValeurFormatee = champs & operateur & "'" & CDbl(valeurref).ToString("000000000000.00000") & "'"
                End If
            End If
            If Not String.IsNullOrEmpty(laValeurFormatee) Then
                ' Adds the wildcard, so rows storing "NULL" here match any input, giving
                ' (val3<='000000000012.50000' OR val3='NULL' ).
                laValeurFormatee = "(" & laValeurFormatee & " OR " & champs & "='NULL' )"
            Else
                laValeurFormatee = "(" & champs & " = 'NULL')"
            End If
        Else
            laValeurFormatee = champs & "= 'NULL' "
        End If


        Return laValeurFormatee
    End Function


    ''' <summary>
    ''' Inserts the row described by the instance's fields. It returns the ExecuteRequete result,
    ''' which UpdateRechercheValeurs expects to be 1, or -1 after logging an exception.
    ''' </summary>
    Public Function InsertRechercheValeurs() As Integer
        Dim requete As String = String.Empty
        Dim ret As Integer

        Try
            requete = "INSERT INTO RechercheValeurs ("
            requete += " RV_Code, "
            requete += " RV_Libelle, "
            requete += " RV_Valeur1, "
            requete += " RV_Valeur2, "
            requete += " RV_Valeur3, "
            requete += " RV_Valeur4, "
            requete += " RV_Valeur5, "
            requete += " RV_Valeur6, "
            requete += " RV_Valeur7, "
            requete += " RV_Valeur8, "
            requete += " RV_Valeur9, "
            requete += " RV_Valeur10, "
            requete += " RV_Valeur "
            requete += ") VALUES ("
            ' Every value passes through Communs.DoubleLesQuotes before being concatenated into
            ' the statement.
            requete += Communs.DoubleLesQuotes(_codere)
            requete += "," & Communs.DoubleLesQuotes(_libelle)
            requete += "," & Communs.DoubleLesQuotes(_valeur1)
            requete += "," & Communs.DoubleLesQuotes(_valeur2)
            requete += "," & Communs.DoubleLesQuotes(_valeur3)
            requete += "," & Communs.DoubleLesQuotes(_valeur4)
            requete += "," & Communs.DoubleLesQuotes(_valeur5)
            requete += "," & Communs.DoubleLesQuotes(_valeur6)
            requete += "," & Communs.DoubleLesQuotes(_valeur7)
            requete += "," & Communs.DoubleLesQuotes(_valeur8)
            requete += "," & Communs.DoubleLesQuotes(_valeur9)
            requete += "," & Communs.DoubleLesQuotes(_valeur10)
            requete += "," & Communs.DoubleLesQuotes(_valeur)
            requete += ")"
            ret = Bdd.ExecuteRequete(requete, "", 30, True)

        Catch ex As Exception
            LoggingManager.LogException(ex, "Rechercheentete.insertrecherche : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            ret = -1
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Replaces a row in one transaction: it deletes the row keyed by code and c1 to c10, then
    ''' inserts the instance's current fields. It commits only when both calls return 1 and rolls
    ''' back otherwise.
    ''' </summary>
    Public Function UpdateRechercheValeurs(ByVal code As String, ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal c4 As String, ByVal c5 As String, ByVal c6 As String, ByVal c7 As String, ByVal c8 As String, ByVal c9 As String, ByVal c10 As String) As Boolean
        Dim retour As Integer
        Dim resultok As Boolean
        Bdd.DebutTransaction()
        ' False keeps DeleteRechercheValeurs from opening a transaction of its own inside this
        ' one. Passing code also sets _codere, so the insert that follows uses that code.
        If DeleteRechercheValeurs(code, c1, c2, c3, c4, c5, c6, c7, c8, c9, c10, False) = 1 Then
            If InsertRechercheValeurs() = 1 Then
                Bdd.ValideTransaction()
                retour = 1
            Else
                Bdd.AnnuleTransaction()
                retour = -1
            End If
        Else
            Bdd.AnnuleTransaction()
            retour = -1
        End If
        If retour = 1 Then
            resultok = True
        Else
            resultok = False
        End If

        Return resultok
    End Function
    ''' <summary>
    ''' Deletes the row matching a code and all ten criteria. A criterion left as Nothing falls back
    ''' to the instance's own field, and a given code replaces _codere for later calls.
    ''' </summary>
    Public Function DeleteRechercheValeurs(Optional ByVal Code As String = Nothing, Optional ByVal c1 As String = Nothing, Optional ByVal c2 As String = Nothing, Optional ByVal c3 As String = Nothing, Optional ByVal c4 As String = Nothing, Optional ByVal c5 As String = Nothing, Optional ByVal c6 As String = Nothing, Optional ByVal c7 As String = Nothing, Optional ByVal c8 As String = Nothing, Optional ByVal c9 As String = Nothing, Optional ByVal c10 As String = Nothing, Optional Transaction As Boolean = True) As Integer
        Dim requete As String
        Dim ret As Integer
        Dim transactionOuverte As Boolean = False

        Try
            If Code IsNot Nothing Then
                _codere = Code
            End If


            Dim laValeur1, laValeur2, laValeur3, laValeur4, laValeur5, laValeur6, laValeur7, laValeur8, laValeur9, laValeur10 As String
            If c1 IsNot Nothing Then
                laValeur1 = c1
            Else
                laValeur1 = _valeur1
            End If
            If c2 IsNot Nothing Then
                laValeur2 = c2
            Else
                laValeur2 = _valeur2
            End If
            If c3 IsNot Nothing Then
                laValeur3 = c3
            Else
                laValeur3 = _valeur3
            End If
            If c4 IsNot Nothing Then
                laValeur4 = c4
            Else
                laValeur4 = _valeur4
            End If
            If c5 IsNot Nothing Then
                laValeur5 = c5
            Else
                laValeur5 = _valeur5
            End If
            If c6 IsNot Nothing Then
                laValeur6 = c6
            Else
                laValeur6 = _valeur6
            End If
            If c7 IsNot Nothing Then
                laValeur7 = c7
            Else
                laValeur7 = _valeur7
            End If
            If c8 IsNot Nothing Then
                laValeur8 = c8
            Else
                laValeur8 = _valeur8
            End If
            If c9 IsNot Nothing Then
                laValeur9 = c9
            Else
                laValeur9 = _valeur9
            End If
            If c10 IsNot Nothing Then
                laValeur10 = c10
            Else
                laValeur10 = _valeur10
            End If

            requete = "DELETE FROM RechercheValeurs WHERE "
            requete += "RV_Code = " & Communs.DoubleLesQuotes(_codere)
            requete += " AND RV_Valeur1 = " & Communs.DoubleLesQuotes(laValeur1)
            requete += " AND RV_Valeur2 = " & Communs.DoubleLesQuotes(laValeur2)
            requete += " AND RV_Valeur3 = " & Communs.DoubleLesQuotes(laValeur3)
            requete += " AND RV_Valeur4 = " & Communs.DoubleLesQuotes(laValeur4)
            requete += " AND RV_Valeur5 = " & Communs.DoubleLesQuotes(laValeur5)
            requete += " AND RV_Valeur6 = " & Communs.DoubleLesQuotes(laValeur6)
            requete += " AND RV_Valeur7 = " & Communs.DoubleLesQuotes(laValeur7)
            requete += " AND RV_Valeur8 = " & Communs.DoubleLesQuotes(laValeur8)
            requete += " AND RV_Valeur9 = " & Communs.DoubleLesQuotes(laValeur9)
            requete += " AND RV_Valeur10 = " & Communs.DoubleLesQuotes(laValeur10)
            ' Transaction is False when the caller already holds one, as in
            ' UpdateRechercheValeurs.
            If Transaction Then
                Bdd.DebutTransaction()
                transactionOuverte = True
            End If
            Dim resultat As Integer = Bdd.ExecuteRequete(requete, "", 30, True)
            ' Commits only when ExecuteRequete returns 1; any other result rolls back.
            If resultat = 1 Then
                If Transaction Then
                    Bdd.ValideTransaction()
                End If
            Else
                If Transaction Then
                    Bdd.AnnuleTransaction()
                End If

            End If
            ' After an exception ret keeps its default of 0, not the -1 the other methods use.
            ret = resultat
        Catch ex As Exception
            LoggingManager.LogException(ex, "Recherche.DeleteRechercheValeurs", LoggingManager.eTypeLogApplication.Log_Seul)
            If transactionOuverte Then
                Bdd.AnnuleTransaction()
            End If
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Deletes every value row of one search code whatever its criteria. It returns the
    ''' ExecuteRequete result, or -1 on exception without logging.
    ''' </summary>
    Public Shared Function SupprimerValeurs(ByVal code As String) As Integer
        Dim sqlCmd As String
        Dim Result As Integer
        Try
            sqlCmd = "DELETE From RechercheValeurs WHERE RV_Code=" & Communs.DoubleLesQuotes(code)

            Result = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequete(sqlCmd, "", 30, True)

        Catch ex As Exception
            Result = -1
        End Try
        Return Result
    End Function


    ''' <summary>
    ''' Filters headers by the string code when given, otherwise by the numeric code when it is not
    ''' 0, otherwise reads them all. Returns Nothing when the select fails or yields no table.
    ''' </summary>
    Public Shared Function listeRechercheEnteteCode(Optional ByVal codeRecherche As String = "", Optional ByVal unlibelle As String = Nothing, Optional ByVal uncode As Integer = 0) As DataTable
        Dim sqlStr As String
        Dim whereAjoute As Boolean = False
        Dim dts As DataSet = Nothing
        sqlStr = "SELECT * FROM RechercheEnTete"
        If Not String.IsNullOrEmpty(codeRecherche) Then
            If Not whereAjoute Then
                sqlStr &= " WHERE "
            End If
            sqlStr &= "RE_code" + "=" & Communs.DoubleLesQuotes(codeRecherche)
            whereAjoute = True


        ElseIf uncode <> 0 Then
            If Not whereAjoute Then
                sqlStr &= " WHERE "
            End If
            sqlStr &= "RE_code" + "=" & uncode.ToString
            whereAjoute = True
        End If
        If unlibelle IsNot Nothing Then
            If Not whereAjoute Then
                sqlStr &= " WHERE "
            Else
                sqlStr &= " AND "
            End If
            sqlStr &= "RE_libelle=" & Communs.DoubleLesQuotes(unlibelle)
        End If

        Try

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(sqlStr, dts, "RechercheEnTete", "", 30) Then
                If dts.Tables.Count <> 0 Then
                    Return dts.Tables(0)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "RechercheEnTete--> " & sqlStr, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads value rows, optionally narrowed to one code and to exact RV_Valeur1 and RV_Valeur2
    ''' values. Returns Nothing on failure.
    ''' </summary>
    Public Shared Function listeValeurs(Optional ByVal uncode As String = "", Optional ByVal recherche1 As String = Nothing, Optional ByVal recherche2 As String = Nothing) As DataTable
        Dim sqlStr As String
        Dim dts As New DataSet

        ' The always-true IS NOT NULL condition lets every optional filter be appended with AND.
        sqlStr = "SELECT * FROM RechercheValeurs" & " WHERE " & "rv_code" & " IS NOT NULL "
        ' For a String, Nothing compares equal to "", so an empty code adds no filter and every
        ' code is read.
        If uncode <> Nothing Then
            sqlStr += " AND RV_code=" & Communs.DoubleLesQuotes(uncode)
        End If

        If Not String.IsNullOrEmpty(recherche1) Then
            sqlStr += " AND rv_valeur1 = " & Communs.DoubleLesQuotes(recherche1)
        End If
        If Not String.IsNullOrEmpty(recherche2) Then
            sqlStr += " AND rv_valeur2 = " & Communs.DoubleLesQuotes(recherche2)
        End If
        Try

            If VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect(sqlStr, dts, "RechercheValeurs", "", 30) Then
                If dts.Tables.Count <> 0 Then
                    Return dts.Tables(0)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "RechercheValeurs--> " & sqlStr, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins with AND one filter per header position that has both a type and a reference, such as
    ''' (val1&gt;='...' OR val1='NULL' ) AND (val2='...' OR val2='NULL' ).
    ''' </summary>
    Private Function creeWhereValeur(ByVal code As String) As String
        Dim where As String = String.Empty
        ' Set before the loop because obtientValeurReference reads codeRecherche to pick its
        ' clamping rules.
        codeRecherche = code
        For i As Integer = 1 To 10
            ' A code with no header row makes Select return an empty array, and indexing it
            ' throws.
            If Not IsDBNull(_rechercheEntete.Select("RE_code='" & code & "'")(0)("RE_typeref" & i.ToString())) AndAlso Not IsDBNull(_rechercheEntete.Select("RE_code='" & code & "'")(0)("RE_ref" & i.ToString())) Then
                Dim lelType As DonneesRubriques.eTypeChoix = _rechercheEntete.Select("RE_code='" & code & "'")(0)("RE_typeref" & i.ToString())
                Dim laref As String = _rechercheEntete.Select("RE_code='" & code & "'")(0)("RE_ref" & i.ToString())
                If Not String.IsNullOrEmpty(where) Then
                    where &= " AND "
                End If
                where &= obtientValeurReference(lelType, laref, "val" & i.ToString())
            End If
        Next
        Return where
    End Function

    ''' <summary>
    ''' Queries the database directly for rows of one code, with exact matches on each non-empty
    ''' criterion. It never returns Nothing, since failures give an empty DataSet.
    ''' </summary>
    Public Shared Function Selectvaleur(Optional ByVal coderech As String = "", Optional ByVal v1 As String = "", Optional ByVal v2 As String = "", Optional ByVal v3 As String = "", Optional ByVal v4 As String = "", Optional ByVal v5 As String = "", Optional ByVal v6 As String = "", Optional ByVal v7 As String = "", Optional ByVal v8 As String = "", Optional ByVal v9 As String = "", Optional ByVal v10 As String = "", Optional ByVal v As String = "") As DataSet
        'On sélectionne les critères en fonction du coderech de la recherche

        Dim laBase As GestionBD = VariablesConstantesOnyx.ObjGestionBD
        Dim strsql As String = String.Empty
        Dim dtsEntete As DataSet = Nothing

        strsql += "SELECT * FROM RechercheValeurs "

        ' RV_code is always filtered, so an empty coderech searches for an empty code, not for all
        ' codes.
        strsql &= " Where RV_code = " & Communs.DoubleLesQuotes(coderech)

        If Not String.IsNullOrEmpty(v1) Then
            strsql &= " AND RV_valeur1 = " & Communs.DoubleLesQuotes(v1)

        End If
        If Not String.IsNullOrEmpty(v2) Then
            strsql &= " AND RV_valeur2 = " & Communs.DoubleLesQuotes(v2)
        End If
        If Not String.IsNullOrEmpty(v3) Then
            strsql &= " AND RV_valeur3 = " & Communs.DoubleLesQuotes(v3)
        End If
        If Not String.IsNullOrEmpty(v4) Then
            strsql &= " AND RV_valeur4 = " & Communs.DoubleLesQuotes(v4)
        End If
        If Not String.IsNullOrEmpty(v5) Then
            strsql &= " AND RV_valeur5 = " & Communs.DoubleLesQuotes(v5)
        End If
        If Not String.IsNullOrEmpty(v6) Then
            strsql &= " AND RV_valeur6 = " & Communs.DoubleLesQuotes(v6)
        End If
        If Not String.IsNullOrEmpty(v7) Then
            strsql &= " AND RV_valeur7 = " & Communs.DoubleLesQuotes(v7)
        End If
        If Not String.IsNullOrEmpty(v8) Then
            strsql &= " AND RV_valeur8 = " & Communs.DoubleLesQuotes(v8)
        End If
        If Not String.IsNullOrEmpty(v9) Then
            strsql &= " AND RV_valeur9 = " & Communs.DoubleLesQuotes(v9)
        End If
        If Not String.IsNullOrEmpty(v10) Then
            strsql &= " AND RV_valeur10 = " & Communs.DoubleLesQuotes(v10)
        End If
        If Not String.IsNullOrEmpty(v) Then
            strsql &= " AND RV_valeur= " & Communs.DoubleLesQuotes(v)
        End If


        Try

            If laBase.ExecuteSelect(strsql, dtsEntete, "recherchevaleurs", "", 30) Then
                ' A DataSet left as Nothing by ExecuteSelect makes this line throw, and the
                ' handler then returns an empty DataSet.
                dtsEntete.DataSetName = "RechercheValeurs"
                Return dtsEntete
            Else
                Return New DataSet()
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Recherche.Selectvaleur : " & strsql, LoggingManager.eTypeLogApplication.Log_Seul)
            Return New DataSet()
        End Try
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing and converts anything else with CStr.
    ''' </summary>
    Public Shared Function castenstring(ByVal unitem As Object) As String
        If Not IsDBNull(unitem) Then
            Return CStr(unitem)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Nothing returned from an Integer function becomes 0, so callers cannot tell DBNull from a
    ''' stored 0.
    ''' </summary>
    Public Shared Function castenint(ByVal unitem As Object) As Integer
        If Not IsDBNull(unitem) Then
            Return CInt(unitem)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Finds the stored row for a code whose criteria match the calculator's current values.
    ''' Returns Nothing when none matches or on error.
    ''' </summary>
    Public Function rechercheValeur(ByVal code As String) As DataRow
        Dim where As String = String.Empty
        Dim result As DataRow
        Try
            ' With a code, the filter is code='...' plus the header-built criteria. Without one,
            ' the filter stays empty, codeRecherche keeps its previous value and every row is
            ' returned.
            If Not String.IsNullOrEmpty(code) Then
                where += "code=" & "'" & code & "'" & " AND " & creeWhereValeur(code)
                codeRecherche = code
            End If

            ' Sorting val1 to val10 ascending and taking the last row picks, among several
            ' matches, the one with the highest criteria. These are compared as text, val1 first,
            ' then val2 and so on.
            Dim uneligne() As DataRow = _rechercheValeurs.Select(where, "Val1 asc,Val2 asc,Val3 asc,Val4 asc,Val5 asc,Val6 asc,Val7 asc,Val8 asc,Val9 asc,Val10 asc")
            If uneligne.Length >= 1 Then
                result = uneligne(uneligne.Length - 1)
            Else
                ' For codes 80 and 81 a miss returns a detached row, never added to the table. Its
                ' valeur holds the marker "ERE_No_Way" and its other columns are DBNull. The
                ' string code is converted to a number for this comparison.
                If codeRecherche = 80 OrElse codeRecherche = 81 Then
                    Dim nouvelleligne As DataRow = _rechercheValeurs.NewRow
                    nouvelleligne(0) = codeRecherche
                    nouvelleligne("valeur") = "ERE_No_Way"
                    result = nouvelleligne
                Else
                    result = Nothing
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Recherche.retourneValeur --> " & ex.Message, LoggingManager.eTypeLogApplication.Log_Seul)
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the mortality table value for a birth year and age, or 0 when nothing is found or
    ''' the query fails, so a missing entry looks like a stored 0.
    ''' </summary>
    Public Function ObtenirValeurTableDeMortalité(ByVal AnnéeNaissance As Integer, ByVal Age As Integer) As Double
        Try
            Dim msg As String = String.Empty
            Dim valeurTable
            ' Ages above 120 are capped, so age 130 reads the age 120 row.
            If Age > 120 Then
                Age = 120
            End If

            Dim rqt As String = String.Format("SELECT tm_valeur FROM TableMortalite WHERE tm_age={0} AND tm_annee={1}", Age, AnnéeNaissance)
            valeurTable = VariablesConstantesOnyx.ObjGestionBD.ExecuteRequeteScalar(rqt.ToString, msg, 30)
            If Not valeurTable Is Nothing AndAlso Not IsDBNull(valeurTable) AndAlso Not String.IsNullOrEmpty(valeurTable) Then
                ' The scalar is converted to Double by the function's return type.
                Return valeurTable
            Else
                Return 0
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Recherche.ObtenirValeurTableDeMortalité --> " & ex.Message, LoggingManager.eTypeLogApplication.Log_Seul)
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Wraps a header row in an instance carrying only its label and code, with no calculator and
    ''' no loaded tables. A row lacking either column is logged and gives Nothing.
    ''' </summary>
    Public Shared Function retourneRecherche(ByVal uneligne As DataRow) As Recherche
        Try
            Return New Recherche() With {.libelleRecherche = uneligne("RE_libelle"), .codeRecherche = uneligne("RE_code")}

        Catch ex As Exception
            LoggingManager.LogException(ex, "Recherche.retourneRecherche --> " & ex.Message, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Matches labels containing the text anywhere. It needs an instance built with a calculator,
    ''' the only constructor that loads _rechercheEntete.
    ''' </summary>
    Public Function rechercheEntete(ByVal code As String) As DataRow()
        Return _rechercheEntete.Select("RE_Libelle like '%" & Replace(code, "'", "''") & "%'")
    End Function
    ''' <summary>
    ''' Adds one item per header: the label, padded with spaces to 1000 characters, then the code.
    ''' The code is pushed out of view but can be read back from index 1000.
    ''' </summary>
    Public Shared Sub rempliComboRecherche(ByRef combo As ComboBox, Optional ByVal niveau As Integer = 0, Optional ByVal codearbo As String = Nothing, Optional ByVal codearboparent As String = Nothing)
        Dim dtEntete As DataTable = listeRechercheEnteteCode()
        For i As Integer = 0 To dtEntete.Rows.Count - 1
            ' A 4-character label such as "Taux" gets 996 spaces, so the code starts at index
            ' 1000. A label longer than 1000 characters gives Space a negative count, which
            ' throws.
            combo.Items.Add(dtEntete.Rows(i)("RE_libelle").ToString & Space(NB_ESPACES_COMBOBOX - dtEntete.Rows(i)("RE_libelle").length) & dtEntete.Rows(i)("RE_code").ToString)
        Next
    End Sub
End Class
End Namespace
