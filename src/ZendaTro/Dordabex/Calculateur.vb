Option Compare Text

Imports System.Globalization
Imports System.Windows.Forms
Imports ZendaTro.Welvovo.Core
Imports System.Collections.Generic

Namespace Dordabex
''' <summary>
''' Evaluates calculation items recursively from loaded reference data, questions and answer lists
''' against a working set of the client's or spouse's answers. CalculRubrique drives each item. It
''' either reuses a stored result or fetches two operands through RenvoiValeur, which may recurse
''' into other items, data, answers or a Recherche lookup, and combines them in Calcul. Conditional
''' and Resultat items go to CalculRubriqueComplexe, which tries their children. Results, states and
''' messages live on the shared item objects, so resets must come before a new pass. Callers load
''' data, fill the working answers with preparerCalculateur or preparerCalculateurConjoint, then run
''' items; derived classes implement LancerCalcul.
''' </summary>
Public MustInherit Class Calculateur
    ''' <summary>
    ''' When True, CalculRubrique ignores stored results and RenvoiValeur recomputes every
    ''' referenced item even when it already holds a result, so a whole tree is re-evaluated from
    ''' its leaves.
    ''' </summary>
    Public forcerrecalcul As Boolean = False
    Public verbose As Boolean = False
    Public Tp1 As DateTime
    Public Tp2 As DateTime
    Public Tp3 As DateTime
    Public Tp4 As DateTime
    Public Tp5 As DateTime
    Public Tp6 As DateTime
    Public Tp7 As DateTime
    Public Tp8 As DateTime
    Public Tp9 As DateTime
#Region "Enum"
    ''' <summary>
    ''' Kind of calculation a derived calculator was built for; it is assigned only by the
    ''' constructor that also takes a status label.
    ''' </summary>
    Public Enum eTypeCalcul
        Rubrique = 1
        Calcul = 2
        Scenario = 3
        Prejudice_Financier = 4
        Calcul_Fiscaux = 5
    End Enum
    ''' <summary>
    ''' State kept in each item's etat and returned by CalculRubrique. Vide means not computed since
    ''' the last reset, and EnCours is set when evaluation starts. OK and Erreur end arithmetic,
    ''' while Vrai and Faux end comparisons and decide whether a branch's children run. Terminé ends
    ''' a Resultat item reached outside the normal path, and EnCoursDeuxieme marks a Resultat item
    ''' whose children still have to run.
    ''' </summary>
    Public Enum eEtatResultatCalcul
        Vide = 0
        EnCours = 1
        OK = 2
        Erreur = 3
        Faux = 4
        Vrai = 5
        Terminé = 6
        EnCoursDeuxieme = 7
    End Enum

    Public Enum eTypeParametre
        Variable = 1
        Cible = 2
        Sortie = 3
    End Enum

#End Region
#Region "Propriétés"
    Private _TypeCalcul As eTypeCalcul
    Protected Property TypeCalcul() As eTypeCalcul
        '*** PROPRIETE Calcul
        Get
            Return _TypeCalcul
        End Get
        Set(ByVal value As eTypeCalcul)
            _TypeCalcul = value
        End Set
    End Property
    Private _CodeCalcul As Integer = 0
    Protected Property CodeCalcul() As Integer
        '*** PROPRIETE CodeCalcul
        Get
            Return _CodeCalcul
        End Get
        Set(ByVal value As Integer)
            _CodeCalcul = value
        End Set
    End Property

    Public Property AppliquerSurcote() As Boolean
        Get
            Return _AppliquerSurcote
        End Get
        Set(ByVal value As Boolean)
            _AppliquerSurcote = value
        End Set
    End Property

    Protected Property LabelCalculSituationActuelle() As String
        Get
            Return _LabelCalculSituationActuelle
        End Get
        Set(ByVal value As String)
            _LabelCalculSituationActuelle = value
        End Set
    End Property

    Protected Property StatutActuel() As String
        Get
            Return _StatutActuel
        End Get
        Set(ByVal value As String)
            _StatutActuel = value
        End Set
    End Property

    Private Property CodeOutil() As String
        Get
            Return _CodeOutil
        End Get
        Set(ByVal value As String)
            _CodeOutil = value
        End Set
    End Property

#End Region

    'Data Central
    Private _htDonnees As Dictionary(Of Integer, DonneesReferences)
    ''' <summary>
    ''' Item objects keyed by item code; each carries its operator, operands and mutable calculation
    ''' state (etat, resultat, commentaire), shared by every pass until one of the reset methods
    ''' clears it.
    ''' </summary>
    Private _htRubriques As Dictionary(Of Integer, DonneesRubriqueCalcul)
    ''' <summary>
    ''' Children of an item. The outer key is the parent item code, the inner key the formula code
    ''' under which the parent is being evaluated, and the value the child item codes in the order
    ''' CalculRubriqueComplexe tries them.
    ''' </summary>
    Private _htRubriquesListe As Dictionary(Of Integer, Dictionary(Of Integer, List(Of Integer)))
    ''' <summary>
    ''' Saved answers; calculations read _TempReponsesAuxQuestions instead, which
    ''' preparerCalculateur fills from this set.
    ''' </summary>
    Private _ReponsesAuxQuestions As Dictionary(Of Integer, Reponse)
    Private _ReponsesAuxQuestionsConjoint As Dictionary(Of Integer, Reponse)
    Private _resultatDuCalcul As eEtatResultatCalcul
    ''' <summary>
    ''' Answer-list entries by list code and then by label, used by RenvoiValeur to turn a list
    ''' answer's label into the entry's numeric code.
    ''' </summary>
    Private _htTypeReponseListe As Dictionary(Of Integer, Dictionary(Of String, TypeReponseListe))
    Private _htQuestions As Dictionary(Of Integer, Question)
    ''' <summary>
    ''' Career periods loaded in ChargeDonnees with empty filters; nothing in this class's
    ''' calculation path reads them.
    ''' </summary>
    Private _htCarrieres As Hashtable
    Private _strListeCodeRegimes() As String
    Private _htListeImpressionsReleves As Hashtable
    Private _htListeRegimes As Hashtable
    Private _arrayListeRegimes As ArrayList

    Private _htListeGroupesRegimes As Hashtable
    Private _arrayEnchainementRubriques As List(Of String)
    Private _recherche As Recherche
    ''' <summary>
    ''' Code-torveren indexes built at the end of ChargeDonnees. The string overloads of renvoiDonnee,
    ''' renvoiRubrique, RenvoiReponse and renvoiQuestion resolve through them, and
    ''' IndexRubriquesCode supplies the items LancerTousLesCalculs runs; until loading succeeds they
    ''' are Nothing.
    ''' </summary>
    Private IndexDonneesCodeTorveren As Dictionary(Of String, Integer)
    Private IndexRubriquesCode As Dictionary(Of Integer, DonneesRubriquesSimplifiees)
    Private IndexRubriquesCodeTorveren As Dictionary(Of String, DonneesRubriquesSimplifiees)
    Private IndexQuestionsCodeTorveren As Dictionary(Of String, Integer)
    Public tableIndexCarrieres As DataTable
    Public tableIndexCarrieresConjoint As DataTable

    Public ReadOnly Property HtDonnees() As Dictionary(Of Integer, DonneesReferences)
        Get
            Return _htDonnees
        End Get
    End Property

    Public ReadOnly Property HtRubriques() As Dictionary(Of Integer, DonneesRubriqueCalcul)
        Get
            Return _htRubriques
        End Get
    End Property
    Public ReadOnly Property htRubriquesListe() As Dictionary(Of Integer, Dictionary(Of Integer, List(Of Integer)))
        Get
            Return _htRubriquesListe
        End Get
    End Property
    ''' <summary>
    ''' True only while ChargeDonnees runs; its Finally block resets it even when loading fails.
    ''' </summary>
    Private _chargementEnCours As Boolean
    Public ReadOnly Property ChargementEnCours() As Boolean
        Get
            Return _chargementEnCours
        End Get
    End Property

#Region "Propriétés"
    ''' <summary>
    ''' Assigning a non-null answer set also loads the answer-list and question tables when they are
    ''' missing or empty, because RenvoiValeur indexes both when it reads a question; assigning
    ''' Nothing skips that loading.
    ''' </summary>
    Public Property ReponsesAuxQuestions() As Dictionary(Of Integer, Reponse)
        Get
            Return _ReponsesAuxQuestions
        End Get
        Set(ByVal value As Dictionary(Of Integer, Reponse))
            If value IsNot Nothing Then
                If _htTypeReponseListe Is Nothing OrElse _htTypeReponseListe.Count = 0 Then
                    _htTypeReponseListe = TypeReponseListe.ListeHT()
                End If
                If _htQuestions Is Nothing OrElse _htQuestions.Count = 0 Then
                    _htQuestions = Question.ObtenirQuestions()
                End If
            End If
            _ReponsesAuxQuestions = value
        End Set
    End Property

    ''' <summary>
    ''' Working answer set read by RenvoiValeur. The client and spouse preparations both write here,
    ''' so it holds whichever set was prepared last.
    ''' </summary>
    Public Property TempReponsesAuxQuestions() As Dictionary(Of Integer, Reponse)
        Get
            Return _TempReponsesAuxQuestions
        End Get
        Set(ByVal Value As Dictionary(Of Integer, Reponse))
            _TempReponsesAuxQuestions = Value
        End Set
    End Property
    ''' <summary>
    ''' Same lazy loading of the answer-list and question tables as ReponsesAuxQuestions, so a
    ''' calculator can be fed spouse answers first.
    ''' </summary>
    Public Property ReponsesAuxQuestionsConjoint() As Dictionary(Of Integer, Reponse)
        Get
            Return _ReponsesAuxQuestionsConjoint
        End Get
        Set(ByVal value As Dictionary(Of Integer, Reponse))

            If value IsNot Nothing Then
                If _htTypeReponseListe Is Nothing OrElse _htTypeReponseListe.Count = 0 Then
                    _htTypeReponseListe = TypeReponseListe.ListeHT()
                End If
                If _htQuestions Is Nothing OrElse _htQuestions.Count = 0 Then
                    _htQuestions = Question.ObtenirQuestions()
                End If
            End If
            _ReponsesAuxQuestionsConjoint = value
        End Set
    End Property

    Public ReadOnly Property HTQuestions() As Dictionary(Of Integer, Question)
        Get
            Return _htQuestions
        End Get
    End Property
    Property htCarrieres() As Hashtable
        '*** PROPRIETE carrieres

        Get
            Return _htCarrieres
        End Get
        Set(ByVal value As Hashtable)
            _htCarrieres = value
        End Set
    End Property
    Public Property ResultatDuCalcul() As eEtatResultatCalcul
        '*** Propriété étatresultatduCalcul
        Get
            Return _resultatDuCalcul
        End Get
        Protected Set(ByVal value As eEtatResultatCalcul)
            _resultatDuCalcul = value
        End Set
    End Property
    Public Property HtListeImpressionsReleves() As Hashtable
        '*** PROPRIETE HtListeImpressionsReleves
        Get
            Return _htListeImpressionsReleves
        End Get
        Set(ByVal value As Hashtable)
            _htListeImpressionsReleves = value
        End Set
    End Property
    Public Property HtListeRegimes() As Hashtable
        '*** PROPRIETE HtListeRegimes
        Get
            Return _htListeRegimes
        End Get
        Set(ByVal value As Hashtable)
            _htListeRegimes = value
        End Set
    End Property
    Public Property ArrayListeRegimes() As ArrayList
        '*** PROPRIETE ArrayListeRegimes
        Get
            Return _arrayListeRegimes
        End Get
        Set(ByVal value As ArrayList)
            _arrayListeRegimes = value
        End Set
    End Property
    Public Property HtListeGroupesRegimes() As Hashtable
        '*** PROPRIETE HtListeGroupesRegimes
        Get
            Return _htListeGroupesRegimes
        End Get
        Set(ByVal value As Hashtable)
            _htListeGroupesRegimes = value
        End Set
    End Property

    ''' <summary>
    ''' Lookup helper bound to this calculator; rebuilt at the end of every successful load and by
    ''' ReInitialiserRecherche.
    ''' </summary>
    Public ReadOnly Property recherche() As Recherche
        Get
            Return _recherche
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Passing False leaves every dictionary and index Nothing, so ChargeDonnees must run before
    ''' any lookup or calculation. codeOutil is stored before loading because ChargeDonnees hands
    ''' CodeOutil to the item index builder.
    ''' </summary>
    Public Sub New(Optional ByVal ChargementDesDonnees As Boolean = True, Optional ByVal codeOutil As String = "")
        _CodeOutil = codeOutil
        If ChargementDesDonnees = True Then
            ChargeDonnees()
        End If
    End Sub

    Private _labelInfo As Label

    ''' <summary>
    ''' Data are loaded by the chained constructor before the label is stored, so AfficheInfos shows
    ''' nothing during this first load because _labelInfo is still Nothing at that point.
    ''' </summary>
    Public Sub New(ByVal CodeCalcul As Integer, ByVal typeCalcul As eTypeCalcul, ByVal label As Label, Optional ByVal codeOutil As String = "")
        Me.New(True, codeOutil)
        _labelInfo = label
        _CodeCalcul = CodeCalcul
        _TypeCalcul = typeCalcul

    End Sub

    ''' <summary>
    ''' Replaces the Recherche instance with a fresh one bound to this calculator, dropping state
    ''' the previous one held, such as the TypeValeurEntete set by RenvoiValeur.
    ''' </summary>
    Protected Sub ReInitialiserRecherche()
        _recherche = New Recherche(Me)
    End Sub

    ''' <summary>
    ''' Permet de réinitialiser les résultats du hashtable rubrique et de relancer le recalcul
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReInitialiserResultatsHtRubriques()
        ' Clears every item's results, including the resultats collection, resets states to Vide
        ' and builds a new Recherche. ReinitDatatableRubrique instead also clears
        ' commentaireCalcul but keeps resultats and the current Recherche.
        If HtRubriques IsNot Nothing Then
            For Each d As DonneesRubriqueCalcul In HtRubriques.Values
                d.resultat = Nothing
                d.resultats = Nothing
                d.etat = eEtatResultatCalcul.Vide
                d.commentaire = Nothing
            Next
        End If
        ReInitialiserRecherche()

    End Sub


    ''' <summary>
    ''' Refresh repaints the label at once so progress text appears during a long synchronous load
    ''' on the UI thread; without a label the call does nothing.
    ''' </summary>
    Protected Sub AfficheInfos(ByVal Info As String)
        If _labelInfo IsNot Nothing Then
            _labelInfo.Text = Info
            _labelInfo.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Loads every table the calculator needs, then builds the code-torveren indexes and the lookup
    ''' helper. The order matters: the indexes are derived from the dictionaries loaded first, and
    ''' the Recherche is created last so it is bound to a fully loaded calculator. It can be called
    ''' again to reload; regimes and regime groups are kept if already present.
    ''' </summary>
    Public Sub ChargeDonnees()
        Try


            _chargementEnCours = True
            AfficheInfos("Chargement des données")
            _htDonnees = DonneesReferences.ObtenirDonnees()
            'Charge la structure de calcul ('formules de calcul')
            AfficheInfos("Chargement des formules de calcul")
            _htRubriquesListe = DonneesRubriques.hashtableEnfantRubrique()

            _htRubriques = DonneesRubriqueCalcul.ObtenirRubriques()
            _htTypeReponseListe = TypeReponseListe.ListeHT()
            _htQuestions = Question.ObtenirQuestions()
            _htCarrieres = CarrieresPeriodes.ListeCarrieresPeriodesHT("", Nothing, -1, -1, -1)


            _strListeCodeRegimes = New String(-1) {}

            ' Regimes and regime groups are loaded only when not already present, so a reload
            ' keeps the existing tables. A duplicate regime code makes Hashtable.Add throw, which
            ' ends the whole load in the Catch below with the indexes unbuilt.
            If HtListeRegimes Is Nothing OrElse HtListeRegimes.Count < 1 Then
                _arrayListeRegimes = Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
                Me.HtListeRegimes = New Hashtable

                For Each r As Regimes In _arrayListeRegimes
                    Me.HtListeRegimes.Add(r.Code, r)
                Next
            End If

            If HtListeGroupesRegimes Is Nothing OrElse HtListeGroupesRegimes.Count < 1 Then
                Dim ptList As ArrayList = RegimesGroupes.ListeRegimesGroupes(Nothing, Nothing)

                Me.HtListeGroupesRegimes = New Hashtable

                For Each ptr As RegimesGroupes In ptList
                    Me.HtListeGroupesRegimes.Add(ptr.Code, ptr)
                Next
            End If

            ' CreerIndexRubriques fills both item indexes through its arguments and receives
            ' CodeOutil, which is why the constructor stores the tool code before loading.
            IndexDonneesCodeTorveren = DonneesReferences.CreerIndexCodeTorveren(Me._htDonnees)
            DonneesRubriqueCalcul.CreerIndexRubriques(Me._htRubriques, Me.IndexRubriquesCode, Me.IndexRubriquesCodeTorveren, CodeOutil)
            IndexQuestionsCodeTorveren = Question.CreerIndexCodeTorveren(Me._htQuestions)

            ' If anything above throws, this line is not reached and the previous Recherche, or
            ' Nothing on a first load, stays in place.
            _recherche = New Recherche(Me)

        Catch ex As Exception
            ' Errors are only logged, so the calculator may be left partly loaded, with later
            ' dictionaries and indexes still Nothing or holding values from an earlier load.
            LoggingManager.LogException(ex, "Probleme dans ChargeDonnees", LoggingManager.eTypeLogApplication.Log_Seul)
        Finally
            _chargementEnCours = False
        End Try

    End Sub

    ''' <summary>
    ''' Codes of zero or below return Nothing without touching the dictionary; the dictionary must
    ''' be loaded, or the lookup throws.
    ''' </summary>
    Public Function renvoiRubrique(ByVal code As Integer) As DonneesRubriqueCalcul
        '*** Determine si le code existe

        '*** Remonte la donnée à partir de son code
        If code > 0 AndAlso HtRubriques.ContainsKey(code) Then
            Return HtRubriques(code)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Resolves the code-torveren through IndexRubriquesCodeTorveren to a numeric code and then reuses
    ''' the numeric overload; a null, empty or unknown code-torveren returns Nothing.
    ''' </summary>
    Public Function renvoiRubrique(ByVal codefacto As String) As DonneesRubriqueCalcul
        '*** Determine si le code existe
        If Not String.IsNullOrEmpty(codefacto) AndAlso IndexRubriquesCodeTorveren.ContainsKey(codefacto) Then
            '*** Remonte la donnée à partir de son code
            Return renvoiRubrique(IndexRubriquesCodeTorveren(codefacto).Code)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Reads the saved answers held in ReponsesAuxQuestions, not the working set RenvoiValeur uses
    ''' during calculation.
    ''' </summary>
    Public Function RenvoiReponse(ByVal code As Integer) As Reponse
        '*** Determine si le code existe
        If _ReponsesAuxQuestions.ContainsKey(code) Then
            '*** Remonte la donnée à partir de son code
            Return CType(_ReponsesAuxQuestions.Item(code), Reponse)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Maps a code-torveren to a question code through IndexQuestionsCodeTorveren, then looks the saved
    ''' answer up by that code.
    ''' </summary>
    Public Function RenvoiReponse(ByVal codefacto As String) As Reponse
        '*** Determine si le code existe
        If Not String.IsNullOrEmpty(codefacto) AndAlso IndexQuestionsCodeTorveren.ContainsKey(codefacto) Then
            '*** Remonte la donnée à partir de son code
            Return RenvoiReponse(IndexQuestionsCodeTorveren(codefacto))
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' An unknown or empty code-torveren returns Nothing; the numeric overload also returns Nothing
    ''' when the data table was never loaded.
    ''' </summary>
    Public Function renvoiDonnee(ByVal codefacto As String) As DonneesReferences
        If Not String.IsNullOrEmpty(codefacto) AndAlso IndexDonneesCodeTorveren.ContainsKey(codefacto) Then Return renvoiDonnee(IndexDonneesCodeTorveren(codefacto))
        Return Nothing
    End Function
    Public Function renvoiDonnee(ByVal code As Integer) As DonneesReferences
        '*** Determine si le code existe
        If _htDonnees IsNot Nothing AndAlso _htDonnees.ContainsKey(code) Then

            '*** Remonte la donnée à partir de son code
            Return _htDonnees(code)
        End If

        Return Nothing
    End Function
    Public Function renvoiQuestion(ByVal codefacto As String) As Question
        '*** Determine si le code existe
        If Not String.IsNullOrEmpty(codefacto) AndAlso IndexQuestionsCodeTorveren.ContainsKey(codefacto) Then
            '*** Remonte la donnée à partir de son code
            Return renvoiQuestion(IndexQuestionsCodeTorveren(codefacto))
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Keyed by the numeric question code; the question table must have been loaded, by
    ''' ChargeDonnees or by assigning an answer set.
    ''' </summary>
    Public Function renvoiQuestion(ByVal code As Integer) As Question
        '*** Determine si le code existe
        If _htQuestions.ContainsKey(code) Then

            '*** Remonte la donnée à partir de son code
            Return CType(_htQuestions.Item(code), Question)
        Else
            Return Nothing
        End If

    End Function

#Region "Calcul Sinistre Unique/Couple"
#End Region

#Region "Calcul Rubrique"
    ''' <summary>
    ''' Resets working answers to neutral values by question type. Texte and unknown types become
    ''' empty, Oui_Non becomes "Non", Jour "01/01/1900", and the numeric kinds "0". Codes absent
    ''' from the working set are skipped, and the type lookup pads the code to three digits, so 5
    ''' becomes "005" while 1499 stays "1499".
    ''' </summary>
    Public Sub ReinitialiserReponsesQuestions(ByVal listeCodesQuestions As List(Of Integer))
        Dim maReponse As Reponse = Nothing

        If listeCodesQuestions IsNot Nothing Then

            For Each codeQuestion As Integer In listeCodesQuestions
                If TempReponsesAuxQuestions.ContainsKey(codeQuestion) Then
                    maReponse = TempReponsesAuxQuestions(codeQuestion)
                    Select Case Question.SelectTypeReponse(codeQuestion.ToString("000"))

                        Case Question.eTypeReponse.Texte
                            '/// type texte
                            maReponse.Libelle = String.Empty
                        Case Question.eTypeReponse.Oui_Non
                            '/// type Oui/non
                            maReponse.Libelle = "Non"

                        Case Question.eTypeReponse.Jour
                            '/// type date
                            maReponse.Libelle = "01/01/1900"
                        Case Question.eTypeReponse.Nombre, Question.eTypeReponse.Montant, Question.eTypeReponse.Test, Question.eTypeReponse.Calcul, Question.eTypeReponse.Pourcentage, Question.eTypeReponse.CaseACocher
                            '/// type nombre, montant
                            maReponse.Libelle = "0"

                        Case Else
                            maReponse.Libelle = String.Empty
                    End Select
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Lance le calcul d'une rubrique
    ''' </summary>
    ''' <param name="Code">Code à calculer</param>
    ''' <param name="Resultat">Resultat du calcul</param>
    ''' <param name="formule">Code de la formule de calcul utilisée</param>
    ''' <param name="hh">Valeur brute récupérée</param>
    ''' <returns>Retourne l'etat du calcul</returns>
    ''' <remarks></remarks>
    Public Function CalculRubrique(ByVal Code As Integer, ByRef Resultat As String, ByVal formule As Integer, Optional ByVal hh As String = "", _
                                   Optional ByVal estsinon As Boolean = False) As eEtatResultatCalcul
        ' Evaluates one item. A stored result is returned when allowed; otherwise the item is
        ' marked EnCours, and a plain operator item gets its two operands and the operator
        ' applied. si and Resultat items, and plain items that end Vrai or still open, are handed
        ' to CalculRubriqueComplexe. With estsinon True the item is evaluated as the else branch
        ' of a condition.
        CalculRubrique = eEtatResultatCalcul.Vide
        Dim strValeur1 As String = String.Empty
        Dim strValeur2 As String = String.Empty
        Dim strResultat As String = String.Empty
        Dim effectuerCalcul As Boolean
        Dim rubriqueencours As DonneesRubriqueCalcul = Nothing
        Dim EtatEnCours As eEtatResultatCalcul
        Dim Commentaire As String = String.Empty
        Dim tmpresultat As String = String.Empty
        effectuerCalcul = True
        Try
            Dim estcalculsimple As Boolean = False
            EtatEnCours = eEtatResultatCalcul.EnCours
            If _htRubriques IsNot Nothing AndAlso Code > 0 Then
                ' A code missing from the dictionary throws KeyNotFoundException here, which the
                ' Catch at the end turns into Erreur; the Nothing test below only handles codes of
                ' zero or below and a stored Nothing.
                rubriqueencours = _htRubriques(Code)
            ElseIf _htRubriques IsNot Nothing AndAlso Code > 0 Then
                rubriqueencours = _htRubriques(Code)
            End If
            If rubriqueencours Is Nothing Then
                '*** Rubrique non trouvée 
                Return eEtatResultatCalcul.Erreur
            End If
            ' Reuse rule: with forcerrecalcul off, an item whose state is no longer Vide and that
            ' holds a result returns them unchanged. This method stores a result only for
            ' arithmetic, operator-less and Resultat items, so comparison and si items reach this
            ' shortcut only if a result was set on them elsewhere.
            If forcerrecalcul = False AndAlso Not rubriqueencours.etat = eEtatResultatCalcul.Vide _
                AndAlso (Not rubriqueencours.etat = eEtatResultatCalcul.EnCours OrElse Not (rubriqueencours.etat = eEtatResultatCalcul.EnCoursDeuxieme) OrElse Not rubriqueencours.etat = eEtatResultatCalcul.Vide) _
                AndAlso rubriqueencours.resultat IsNot Nothing Then
                '*** Rubrique déja calculée,renvoi Resultat 
                Resultat = rubriqueencours.resultat
                Return rubriqueencours.etat
            End If

            ' Marked EnCours before any operand is fetched; a branch item whose children leave the
            ' state untouched keeps this value.
            rubriqueencours.etat = EtatEnCours
            '*** Il ne faut pas remplacer le code de la rubrique lors du calcul
            If rubriqueencours.typerubriqueDuCalcul = DonneesRubriques.eTypeRubrique.Calcul Then
                ' Items of type Calcul become the formula context for their own children, so the
                ' children list is looked up under the item's own code instead of the caller's
                ' formula.
                formule = rubriqueencours.codeRubrique
            End If

            ' si and Resultat items have no operands of their own and get their value from their
            ' children; operator 0 also skips operand evaluation.
            If rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.si _
                OrElse rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.Resultat Then
                estcalculsimple = False
            ElseIf rubriqueencours.operateurDuCalcul <> 0 Then

                If effectuerCalcul Then


                    '*** CHAMP 1
                    If rubriqueencours.typeChp1 = DonneesRubriques.eTypeChoix.Valeur Then
                        ' A literal first operand is taken as written in codeChp1, for example
                        ' "65".
                        strValeur1 = rubriqueencours.codeChp1
                    Else
                        Dim ii As Integer = 0
                        ' Other first-operand kinds store a numeric code in codeChp1; a code that
                        ' is not an integer fails the operand without calling RenvoiValeur.
                        If Integer.TryParse(rubriqueencours.codeChp1, ii) Then
                            effectuerCalcul = RenvoiValeur(ii, rubriqueencours.typeChp1, strValeur1, formule)
                        Else
                            effectuerCalcul = False
                        End If
                    End If
                    ' The diagnostic wording follows the kind of operand that failed; an unmatched
                    ' kind leaves Commentaire empty, and the fallback further down then uses the
                    ' operand text.
                    If effectuerCalcul = False Then
                        Select Case rubriqueencours.typeChp1
                            Case DonneesRubriques.eTypeChoix.Question
                                Commentaire = String.Format("Aucune réponse trouvée pour la question {0}", rubriqueencours.codeChp1)
                            Case DonneesRubriques.eTypeChoix.Donnee
                                Commentaire = String.Format("Aucune valeur enregistrée pour la donnée {0}", rubriqueencours.codeChp1)
                            Case DonneesRubriques.eTypeChoix.Rubrique
                                Commentaire = String.Format("La rubrique {0} n'a pas pu être calculée", rubriqueencours.codeChp1)
                            Case DonneesRubriques.eTypeChoix.Recherche
                                Commentaire = String.Format("Pas de valeur pour {0}", rubriqueencours.codeChp1)
                            Case Else
                        End Select
                    Else

                        '*** CHAMP 2
                        If rubriqueencours.typeChp2 = DonneesRubriques.eTypeChoix.Valeur OrElse rubriqueencours.typeChp2 = DonneesRubriques.eTypeChoix.valeurListe _
                            OrElse rubriqueencours.typeChp2 = 0 Then
                            ' A literal second operand comes from valeurbrute, not codeChp2, when
                            ' its kind is Valeur, valeurListe or unset (0).
                            strValeur2 = CStr(rubriqueencours.valeurbrute)

                        Else
                            Dim ii As Integer = 0

                            If Integer.TryParse(rubriqueencours.codeChp2, ii) Then
                                effectuerCalcul = RenvoiValeur(ii, rubriqueencours.typeChp2, strValeur2, formule)
                            Else
                                effectuerCalcul = False
                            End If

                        End If
                        If effectuerCalcul = False Then
                            Select Case rubriqueencours.typeChp2
                                Case DonneesRubriques.eTypeChoix.Question
                                    Commentaire = String.Format("Aucune réponse trouvée pour la question {0}", rubriqueencours.codeChp2)
                                Case DonneesRubriques.eTypeChoix.Donnee
                                    Commentaire = String.Format("Aucune valeur enregistrée pour la donnée {0}", rubriqueencours.codeChp2)
                                Case DonneesRubriques.eTypeChoix.Rubrique
                                    Commentaire = String.Format("La rubrique {0} n'a pas pu être calculée", rubriqueencours.codeChp2)
                                Case DonneesRubriques.eTypeChoix.Recherche
                                    Commentaire = String.Format("Pas de valeur pour {0}", rubriqueencours.codeChp2)
                                Case Else
                            End Select
                        Else

                            ' Reached only when both operands were obtained; Calcul returns OK,
                            ' Vrai, Faux or Erreur and writes the text result into tmpresultat.
                            EtatEnCours = Calcul(rubriqueencours, strValeur1, strValeur2, tmpresultat, Commentaire)
                        End If
                    End If

                End If
                ' effectuerCalcul is False here only when an operand could not be fetched.
                If effectuerCalcul = False Then
                    '*** Erreur lors de la recuperation des données
                    '*** Lancement du code erreur
                    If String.IsNullOrEmpty(Commentaire) Then
                        ' Falls back to the operand text, which RenvoiValeur may have filled with
                        ' a message. The second operand's text wins when both exist, for example
                        ' "Boucle dans le calcul : 2146" from an item that reads its own formula.
                        If Not String.IsNullOrEmpty(strValeur1) Then Commentaire = strValeur1
                        If Not String.IsNullOrEmpty(strValeur2) Then Commentaire = strValeur2
                    End If

                    EtatEnCours = eEtatResultatCalcul.Erreur
                End If
                ' Marks an operand item, so CalculRubriqueComplexe only accepts a single child for
                ' it.
                estcalculsimple = True
            End If

            ' A Resultat item reached normally becomes EnCoursDeuxieme, which the block below
            ' takes as the signal to run its children.
            If estsinon = False AndAlso rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.Resultat AndAlso EtatEnCours = eEtatResultatCalcul.EnCours Then
                EtatEnCours = eEtatResultatCalcul.EnCoursDeuxieme
            ElseIf estsinon = False AndAlso rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.Resultat Then
                tmpresultat = Resultat
                EtatEnCours = eEtatResultatCalcul.Terminé
                rubriqueencours.resultat = tmpresultat
            ElseIf estsinon Then
                If rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.si Then
                    EtatEnCours = CalculRubrique(Code, tmpresultat, formule,, False)
                Else
                    EtatEnCours = CalculRubrique(Code, tmpresultat, Code,, False)
                End If

            End If
            rubriqueencours.etat = EtatEnCours

            '*** Si le calcul n'a pas encore donné de résultat et que la rubrique est enfant d'une autre rubrique
            If (tmpresultat Is Nothing AndAlso EtatEnCours = eEtatResultatCalcul.OK) OrElse
                EtatEnCours = eEtatResultatCalcul.Vrai OrElse
                EtatEnCours = eEtatResultatCalcul.EnCours OrElse
                EtatEnCours = eEtatResultatCalcul.EnCoursDeuxieme Then
                CalculRubriqueComplexe(Code, formule, rubriqueencours, EtatEnCours, Commentaire, tmpresultat, estcalculsimple, CalculRubrique)
            End If
            If rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.div _
                OrElse rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.moins _
                OrElse rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.mult _
                OrElse rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.plus _
                OrElse rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.exposant _
                OrElse rubriqueencours.operateurDuCalcul = 0 _
                OrElse rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.Resultat Then
                ' Only arithmetic, operator-less and Resultat items keep their text on the item;
                ' comparisons hand their text back only through Resultat.
                rubriqueencours.resultat = tmpresultat

            End If
            rubriqueencours.etat = EtatEnCours
            ' commentaireCalcul receives the diagnostic text, while the separate commentaire field
            ' carries $MSG_ and $IMP_ messages set by data lookups and child items.
            rubriqueencours.commentaireCalcul = Commentaire
            Resultat = tmpresultat
            Return EtatEnCours
        Catch ex As Exception
            ' Any exception, including an unknown item code, is logged and reported as Erreur; the
            ' item's etat then keeps whatever was last assigned, often EnCours.
            LoggingManager.LogException(ex, "CalculRubrique", LoggingManager.eTypeLogApplication.Log_Seul)
            Return eEtatResultatCalcul.Erreur
        End Try

    End Function
    ''' <summary>
    ''' Evaluates the children of Code listed under formule. For si and Resultat items (CalculSimple
    ''' False) the children are tried in order as guarded branches. The first condition child ending
    ''' Vrai or OK supplies the result, Faux moves on, and Erreur or Terminé stops. Operand items
    ''' accept only a single child. TempEtatEnCours and Commentaire write straight back into
    ''' CalculRubrique's locals.
    ''' </summary>
    Private Sub CalculRubriqueComplexe(ByVal Code As Integer, ByVal formule As Integer, ByRef Rubriqueencours As DonneesRubriqueCalcul, ByRef TempEtatEnCours As eEtatResultatCalcul, ByRef Commentaire As String, ByRef TempResultat As String, ByVal CalculSimple As Boolean, ByRef EtatSortie As eEtatResultatCalcul)

        Dim ListeEnfants As List(Of Integer) = Nothing
        ' No entry for this code and formula, or an empty list, leaves the item with nothing to
        ' evaluate; the final Else sets Erreur with the "ni simple, ni enfants" message.
        If (_htRubriquesListe.ContainsKey(Code) AndAlso _htRubriquesListe(Code).ContainsKey(formule) AndAlso _htRubriquesListe(Code)(formule).Count > 0) Then
            ListeEnfants = _htRubriquesListe(Code)(formule)
            '*** Determine si la rubrique mère doit etre calculée
            If CalculSimple = False Then
                ' Fallback branches of an si, run only when the last evaluated child ended Faux.
                ' The child labelled "Sinon" goes into codessi, and a non-condition child goes
                ' into codesinon.
                Dim codessi As Integer = 0
                Dim codesinon As Integer = 0
                For Each le As Integer In ListeEnfants
                    ' The label test uses Option Compare Text, so "sinon" or "SINON" also match;
                    ' if several children carry the label, the last one is kept.
                    If Rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.si AndAlso _htRubriques(le).libelle = "Sinon" Then
                        codessi = le
                    ElseIf (Rubriqueencours.operateurDuCalcul = DonneesRubriques.eTypeOperateur.si) AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.egal _
                    AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.inf AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.et AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.infegal _
                    AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.ou AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.sup AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.supegal AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.valeurliste AndAlso _htRubriques(le).operateurDuCalcul <> DonneesRubriques.eTypeOperateur.exposant AndAlso Not _htRubriques(le).codeRubrique = formule Then
                        ' A child of an si whose operator is not a comparison, logical or list
                        ' test, and which is not the formula itself, is kept as a fallback instead
                        ' of being tried in order; the last such child wins.
                        codesinon = _htRubriques(le).codeRubrique
                    ElseIf _htRubriques(le).codeRubrique <> formule Then

                        ' Condition children, and every child of a Resultat item, share
                        ' TempResultat, so each evaluated child overwrites the text left by the
                        ' previous one.
                        EtatSortie = CalculRubrique(_htRubriques(le).codeRubrique, TempResultat, formule,, False)
                        Select Case EtatSortie
                            Case eEtatResultatCalcul.Erreur
                                Exit For
                            Case eEtatResultatCalcul.Faux
                                ' A false condition moves on; EtatSortie keeps Faux, which
                                ' triggers the fallback branches after the loop unless a later
                                ' child changes it.
                                Continue For
                            Case eEtatResultatCalcul.Terminé
                                Exit For
                            ' First matching branch wins. Only messages prefixed $MSG_ or $IMP_
                            ' are lifted onto the parent item, so the caller finds them there.
                            Case eEtatResultatCalcul.OK, eEtatResultatCalcul.Vrai
                                If (Not String.IsNullOrEmpty(_htRubriques(le).commentaire) AndAlso (_htRubriques(le).commentaire.StartsWith("$MSG_") OrElse _htRubriques(le).commentaire.StartsWith("$IMP_"))) Then
                                    Rubriqueencours.commentaire = _htRubriques(le).commentaire
                                End If
                                Exit For
                            Case Else
                                ' Any other state, such as EnCours from a child whose own children
                                ' did not resolve, clears the diagnostic and tries the next child.
                                Commentaire = String.Empty
                                Continue For
                        End Select
                    Else
                        ' A child equal to the current formula is not evaluated; it sets Erreur
                        ' and clears the text, but the loop carries on with the next child.
                        EtatSortie = eEtatResultatCalcul.Erreur
                        TempResultat = Nothing
                    End If
                Next
                ' Fallbacks run only when the last evaluated child ended Faux. A loop that stopped
                ' on Erreur, or that evaluated no child, leaves them unused; with no child
                ' evaluated, EtatSortie keeps the value passed in, Vide on a fresh call.
                If EtatSortie = eEtatResultatCalcul.Faux Then
                    If codessi > 0 OrElse codesinon > 0 Then
                        Dim r As DonneesRubriqueCalcul = Nothing
                        If codessi > 0 Then
                            EtatSortie = CalculRubrique(codessi, TempResultat, formule,, False)
                            r = _htRubriques(codessi)
                        End If
                        If codesinon > 0 Then
                            ' The else item runs with estsinon True, which evaluates it as a
                            ' normal item with its own code as formula. When both fallbacks exist
                            ' it runs second, and its text replaces the Sinon child's.
                            EtatSortie = CalculRubrique(codesinon, TempResultat, formule,, True)
                            r = _htRubriques(codesinon)
                        End If

                        If r IsNot Nothing AndAlso Not String.IsNullOrEmpty(r.commentaire) AndAlso (r.commentaire.StartsWith("$MSG_") OrElse r.commentaire.StartsWith("$IMP_")) Then
                            Rubriqueencours.commentaire = r.commentaire
                        End If

                    End If
                End If

                ' For branch items the final state depends only on having text. Any non-empty
                ' TempResultat gives OK, including "0" left by a false comparison child when no
                ' fallback ran.
                If Not String.IsNullOrEmpty(TempResultat) Then
                    TempEtatEnCours = eEtatResultatCalcul.OK
                Else
                    TempEtatEnCours = eEtatResultatCalcul.Erreur
                    Commentaire = "Erreur lors du calcul - Aucun résultat trouvé"
                End If

            Else
                ' Operand items take exactly one child, and it must not be the formula itself; two
                ' or more children end in Erreur.
                If ListeEnfants.Count = 1 AndAlso Not ListeEnfants(0) = formule Then
                    If _htRubriques(ListeEnfants(0)).typerubriqueDuCalcul = DonneesRubriques.eTypeRubrique.Elements Then
                        '*** Appel avec le code saisi
                        EtatSortie = CalculRubrique(ListeEnfants(0), TempResultat, formule,, False)
                    Else
                        '*** Appel avec le code de la rubrique
                        EtatSortie = CalculRubrique(ListeEnfants(0), TempResultat, ListeEnfants(0),, False)
                    End If
                    ' Only $MSG_ and $IMP_ messages are lifted. TempEtatEnCours is not updated on
                    ' this path, so the parent keeps the state it had on entry, for example Vrai,
                    ' while TempResultat carries the child's text.
                    If (Not String.IsNullOrEmpty(_htRubriques(ListeEnfants(0)).commentaire) AndAlso (_htRubriques(ListeEnfants(0)).commentaire.StartsWith("$MSG_") OrElse _htRubriques(ListeEnfants(0)).commentaire.StartsWith("$IMP_"))) Then
                        Rubriqueencours.commentaire = _htRubriques(ListeEnfants(0)).commentaire
                    End If

                Else
                    TempEtatEnCours = eEtatResultatCalcul.Erreur
                    Commentaire = "Aucun calcul possible; Rubrique ni simple, ni enfants"
                End If
            End If

        Else
                TempEtatEnCours = eEtatResultatCalcul.Erreur
                Commentaire = "Aucun calcul possible; Rubrique ni simple, ni enfants"
        End If

    End Sub

    ''' <summary>
    ''' Resolves one operand to text according to its kind: an answer from the working set, another
    ''' item's result (computed when needed), a reference datum, or a lookup-table value. It returns
    ''' True when a value was obtained. codeformuleencours is the formula being evaluated; it serves
    ''' to detect an item reading itself and to receive $MSG_ and $IMP_ messages.
    ''' </summary>
    Public Function RenvoiValeur(ByVal code As Integer, ByVal Type As DonneesRubriques.eTypeChoix, _
                                 ByRef ValeurRetour As String, Optional ByVal codeformuleencours As Integer = 0) As Boolean
        Dim ResultatOK As Boolean = False
        Dim AutresResultats As String = String.Empty
        ValeurRetour = String.Empty
        Try

            Select Case Type 'données issue des réponses aux questions
                'Question
                Case DonneesRubriques.eTypeChoix.Question
                    ' An empty working set makes every question read as "0"; a working set that
                    ' was never prepared throws, and the Catch below returns False.
                    If _TempReponsesAuxQuestions.Count > 0 Then
                        If _TempReponsesAuxQuestions.ContainsKey(code) Then
                            '***Question trouvée-renvoi libellé
                            ValeurRetour = _TempReponsesAuxQuestions(code).Libelle
                            ' The answer's CodeQuestion is converted to the question table key; a
                            ' question missing from the table throws KeyNotFoundException and the
                            ' operand fails with False.
                            Dim quest As Question = _htQuestions(CInt(_TempReponsesAuxQuestions(code).CodeQuestion))
                            If quest.TypeReponse = Question.eTypeReponse.Pourcentage Then
                                Dim db As Double
                                ' Percent answers are scaled down: "12.5" becomes 0.125. Text that
                                ' does not parse in the current culture is left as entered.
                                If Double.TryParse(ValeurRetour, db) Then ValeurRetour = CStr(db / 100)
                            ElseIf quest.TypeReponse = Question.eTypeReponse.Liste Then
                                'renvoyer le code !!!!!
                                Dim tpreponse As TypeReponseListe = Nothing
                                ' List answers are turned from label into the entry's code; a
                                ' label not found in the question's list gives "-1".
                                If _htTypeReponseListe.ContainsKey(quest.CodeListe) AndAlso _htTypeReponseListe(quest.CodeListe).ContainsKey(ValeurRetour) Then
                                    tpreponse = _htTypeReponseListe(quest.CodeListe)(ValeurRetour)
                                End If
                                If tpreponse IsNot Nothing Then
                                    ValeurRetour = _htTypeReponseListe(quest.CodeListe)(ValeurRetour).Code.ToString

                                Else
                                    ValeurRetour = "-1"
                                End If
                            End If
                        Else
                            ' An unanswered question reads as "0" and counts as found.
                            ValeurRetour = "0"
                            ResultatOK = True
                        End If
                        ' Under Option Compare Text this also matches "oui" or "OUI"; yes/no
                        ' answers become 1 and 0 so they can feed arithmetic and the et/ou
                        ' operators.
                        If ValeurRetour = "Oui" Then
                            ValeurRetour = "1"
                        ElseIf ValeurRetour = "Non" Then
                            ValeurRetour = "0"
                        End If
                        '*** Passe le result a True
                        ResultatOK = True

                    Else
                        ValeurRetour = "0"
                        ResultatOK = True
                    End If
                    'Rubrique
                Case DonneesRubriques.eTypeChoix.Rubrique
                    Dim rub As DonneesRubriqueCalcul = Nothing
                    If _htRubriques.ContainsKey(code) Then
                        rub = _htRubriques(code)
                    End If
                    If rub IsNot Nothing Then

                        ' A stored result is reused unless forcerrecalcul is set. An item that is
                        ' the current formula itself is not computed again: the loop message
                        ' becomes the returned text and the operand fails.
                        If forcerrecalcul OrElse String.IsNullOrEmpty(rub.resultat) Then

                            If Not code = codeformuleencours Then
                                ' si and arithmetic items are evaluated inside the current
                                ' formula, where Nothing compares as 0, so an si needs a non-zero
                                ' formula; other items use their own code as formula.
                                If rub.operateurDuCalcul = DonneesRubriques.eTypeOperateur.si AndAlso Not codeformuleencours = Nothing Then
                                    CalculRubrique(code, AutresResultats, codeformuleencours,, False)
                                ElseIf rub.operateurDuCalcul = DonneesRubriques.eTypeOperateur.moins OrElse rub.operateurDuCalcul = DonneesRubriques.eTypeOperateur.plus _
                                    OrElse rub.operateurDuCalcul = DonneesRubriques.eTypeOperateur.mult OrElse rub.operateurDuCalcul = DonneesRubriques.eTypeOperateur.div OrElse rub.operateurDuCalcul = DonneesRubriques.eTypeOperateur.exposant Then
                                    '*** Lancer le calcul de la rubrique sans retrouver toutes les rubriques enfants
                                    CalculRubrique(code, AutresResultats, codeformuleencours,, False)
                                ElseIf Not rub.natureresultat = 0 AndAlso rub.natureresultat = DonneesRubriques.eTypeChoix.Rubrique Then
                                    CalculRubrique(code, AutresResultats, code,, False)
                                Else

                                    CalculRubrique(code, AutresResultats, code,, False)
                                End If
                            Else
                                ValeurRetour = String.Format("Boucle dans le calcul : {0}", codeformuleencours)
                            End If
                        Else
                            AutresResultats = rub.resultat
                        End If
                    End If
                    If Not String.IsNullOrEmpty(AutresResultats) Then
                        ' Numbers are reformatted by the item's typeresultat. Entier uses
                        ' Math.Round, which rounds halves to even (2.5 becomes 2, 3.5 becomes 4),
                        ' and Tronc uses Math.Floor (2.7 becomes 2, -2.5 becomes -3). Other types
                        ' go through Double, so "12,50" is rendered "12,5" under a comma culture.
                        If IsNumeric(AutresResultats) Then
                            Select Case rub.typeresultat
                                Case DonneesReferences.eNatureDonnee.Entier
                                    ValeurRetour = Math.Round(CDbl(AutresResultats)).ToString

                                Case DonneesReferences.eNatureDonnee.Tronc
                                    ValeurRetour = Math.Floor(CDbl(AutresResultats)).ToString

                                Case Else
                                    ValeurRetour = CDbl(AutresResultats).ToString
                            End Select
                            ResultatOK = True
                        ElseIf IsDate(AutresResultats) Then
                            ValeurRetour = AutresResultats
                            ResultatOK = True
                        End If
                    End If

                    ' An item's $MSG_ message is copied onto its parent item (codeParent), so a
                    ' message climbs one level each time the item is read as an operand.
                    If HtRubriques.ContainsKey(code) AndAlso HtRubriques(code) IsNot Nothing AndAlso Not String.IsNullOrEmpty(HtRubriques(code).commentaire) _
                        AndAlso HtRubriques(code).commentaire.StartsWith("$MSG_") AndAlso HtRubriques.ContainsKey(HtRubriques(code).codeParent) AndAlso HtRubriques(HtRubriques(code).codeParent) IsNot Nothing Then
                        HtRubriques(HtRubriques(code).codeParent).commentaire = HtRubriques(code).commentaire
                    End If
                    'Donnée
                Case DonneesRubriques.eTypeChoix.Donnee
                    ' A code missing from the data table throws KeyNotFoundException, caught
                    ' below, so the operand fails with False.
                    Dim Donnee As DonneesReferences = _htDonnees(code)

                    If Donnee IsNot Nothing Then

                        Select Case Donnee.nature
                            ' Texte data still contribute their numeric value; their text becomes
                            ' a $MSG_ message on the formula item when that code is a known item.
                            Case DonneesReferences.eNatureDonnee.Texte
                                '*** Aucune calcul
                                ValeurRetour = Donnee.valeurNumerique.ToString
                                If _htRubriques.ContainsKey(codeformuleencours) Then _htRubriques(codeformuleencours).commentaire = String.Format("$MSG_{0}", Donnee.valeurText)

                            ' FinImpossible data work the same way with an $IMP_ prefix, but only
                            ' when text is present; this assignment does not check that the
                            ' formula code is a known item.
                            Case DonneesReferences.eNatureDonnee.FinImpossible
                                '*** Aucune calcul
                                ValeurRetour = Donnee.valeurNumerique.ToString
                                If Not String.IsNullOrEmpty(Donnee.valeurText) Then
                                    _htRubriques(codeformuleencours).commentaire = String.Format("$IMP_{0}", Donnee.valeurText)
                                End If
                            ' Percent data are stored as whole percentages, so 5.5 becomes 0.055.
                            Case DonneesReferences.eNatureDonnee.Pourcentage
                                '***pc
                                ValeurRetour = (Donnee.valeurNumerique / 100).ToString


                            Case Else
                                '*** Aucune calcul
                                ValeurRetour = Donnee.valeurNumerique.ToString
                        End Select
                        ResultatOK = True

                    End If
                Case DonneesRubriques.eTypeChoix.Recherche

                    ' Starts False but is set True after the lookup below, so a lookup fails only
                    ' when it throws.
                    ResultatOK = False
                    ' Lookup 82 reads the answers to questions 1499 and 711 and passes them, as
                    ' integers, to the mortality-table lookup, with the 711 answer first. An empty
                    ' or non-numeric answer makes CInt throw and the operand fails.
                    If code = 82 Then
                        '*** Recherche pour les personnes Handicapées
                        Dim cs_a As String = String.Empty
                        Dim cs_s As String = String.Empty

                        RenvoiValeur(1499, DonneesRubriques.eTypeChoix.Question, cs_a)

                        RenvoiValeur(711, DonneesRubriques.eTypeChoix.Question, cs_s)

                        ValeurRetour = _recherche.ObtenirValeurTableDeMortalité(CInt(cs_s), CInt(cs_a)).ToString

                    Else
                        ' Other lookups fetch a row by code, and the header row with the same
                        ' RE_code says how to read its "valeur" column. When the header's
                        ' RE_typeValeur is null, TypeValeurEntete keeps the type left by an
                        ' earlier lookup on this Recherche instance.
                        Dim ligne As DataRow = _recherche.rechercheValeur(code.ToString)
                        If ligne IsNot Nothing Then
                            If Not IsDBNull(_recherche.Entete.Select("RE_code='" & code & "'")(0).Item("RE_typeValeur")) Then
                                _recherche.TypeValeurEntete = CType(_recherche.Entete.Select("RE_code='" & code & "'")(0).Item("RE_typeValeur"), RechercheEntete.eTypeChoix)
                            End If
                            Select Case _recherche.TypeValeurEntete
                                Case RechercheEntete.eTypeChoix.Rubrique
                                    ' A Rubrique-typed value holds an item code. That item is
                                    ' resolved as an operand, and its $MSG_ message is copied onto
                                    ' the formula item.
                                    Dim rub As DonneesRubriqueCalcul = renvoiRubrique(CType(ligne.Item("valeur"), Integer))
                                    RenvoiValeur(rub.codeRubrique, DonneesRubriques.eTypeChoix.Rubrique, ValeurRetour, codeformuleencours)
                                    If rub IsNot Nothing AndAlso Not String.IsNullOrEmpty(rub.commentaire) AndAlso rub.commentaire.StartsWith("$MSG_") AndAlso HtRubriques.ContainsKey(codeformuleencours) AndAlso HtRubriques(codeformuleencours) IsNot Nothing Then
                                        HtRubriques(codeformuleencours).commentaire = rub.commentaire
                                    End If
                                Case RechercheEntete.eTypeChoix.Donnee
                                    ' A Donnee-typed value holds a data code-torveren; an unknown
                                    ' code-torveren yields Nothing here, and the resulting exception
                                    ' ends the operand with False.
                                    RenvoiValeur(renvoiDonnee(CStr(ligne.Item("valeur"))).codeDonnee, DonneesRubriques.eTypeChoix.Donnee, ValeurRetour, codeformuleencours)
                                Case Else
                                    ' Any other header type returns the cell text as it is.
                                    ValeurRetour = CType(ligne.Item("valeur"), String)
                            End Select
                        End If
                    End If


                    ' A lookup counts as found even when no row matched, in which case
                    ' ValeurRetour stays empty.
                    ResultatOK = True
            End Select
            Return ResultatOK
        Catch so As StackOverflowException
            LoggingManager.LogException(so, String.Format("RenvoiValeur - BOUCLE !!! {0} {1}", code, codeformuleencours), LoggingManager.eTypeLogApplication.Log_Seul)
        Catch ex As Exception
            LoggingManager.LogException(ex, String.Format("Calculateur.RenvoiValeur code:{0} formule:{1}", code, codeformuleencours), LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Lance le calcul avec deux valeurs
    ''' </summary>
    ''' <param name="strValeur1">Première valeur</param>
    ''' <param name="strValeur2">Seconde valeur</param>
    ''' <param name="strResultat">Résultat du calcul</param>
    ''' <returns>Etat du calcul</returns>
    ''' <remarks></remarks>
    Private Function Calcul(ByVal maRubrique As DonneesRubriques, ByVal strValeur1 As String, ByVal strValeur2 As String, ByRef strResultat As String, ByRef Commentaire As String) As eEtatResultatCalcul

        ' Applies the item's operator to two operand texts. Two numbers give arithmetic or a
        ' comparison, two dates a comparison or a month difference, and a date with a number year
        ' arithmetic on the date (avecentier). Any other mix returns Erreur with empty text.
        ' Comparisons and logical operators return Vrai or Faux, and arithmetic returns OK.
        Dim val1 As Double, val2 As Double, resultat As Double
        Dim datetrt1 As Date, datetrt2 As Date
        Dim en_date As Boolean = False
        Dim avecentier As Boolean = False
        Dim message As String = String.Empty
        Calcul = eEtatResultatCalcul.Erreur
        strResultat = String.Empty

        ' Chr(160) is the non-breaking space, which can appear as a digit-group separator in
        ' formatted numbers; removing it lets IsNumeric accept them.
        strValeur1 = strValeur1.Replace(Chr(160), String.Empty)
        strValeur2 = strValeur2.Replace(Chr(160), String.Empty)

        ' Decimal separators are unified to the current culture; under a comma culture "1.5"
        ' becomes "1,5" before parsing.
        If NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            strValeur1 = strValeur1.Replace(".", ",")
            strValeur2 = strValeur2.Replace(".", ",")
        Else
            strValeur1 = strValeur1.Replace(",", ".")
            strValeur2 = strValeur2.Replace(",", ".")
        End If

        '*** Affectation par defaut aux variables numériques
        If IsNumeric(strValeur1) AndAlso IsNumeric(strValeur2) Then
            ' Numbers are tested before dates, so "2020" is treated as a number, not a date.
            val1 = CDbl(strValeur1)
            val2 = CDbl(strValeur2)
        ElseIf IsDate(strValeur1) AndAlso IsDate(strValeur2) Then
            datetrt2 = CDate(strValeur2)
            datetrt1 = CDate(strValeur1)
            en_date = True
        ElseIf IsDate(strValeur2) Then
            ' When only the second operand is a date, the number goes to val1 and datetrt1 stays
            ' at Date's default value, which the date branches below test with "<> Nothing".
            datetrt2 = CDate(strValeur2)
            If IsNumeric(strValeur1) Then
                val1 = CDbl(strValeur1)
            Else
                Return eEtatResultatCalcul.Erreur
            End If
            avecentier = True
        ElseIf IsDate(strValeur1) Then
            datetrt1 = CDate(strValeur1)
            If IsNumeric(strValeur2) Then
                val2 = CDbl(strValeur2)
            Else
                Return eEtatResultatCalcul.Erreur
            End If
            avecentier = True
        Else
            Return eEtatResultatCalcul.Erreur
        End If

        '*** Lancement du bon calcul
        Try
            Select Case maRubrique.operateur
                Case DonneesRubriques.eTypeOperateur.plus
                    If en_date = False AndAlso avecentier = False Then
                        resultat = val1 + val2
                        Calcul = eEtatResultatCalcul.OK
                    ElseIf avecentier = True Then
                        ' An unset Date equals Nothing, which tells which side held the date.
                        ' Years are added to it: 15/03/1980 plus 65 gives 15/03/2045, and CInt
                        ' rounds halves to even, so 0.5 adds no year.
                        If datetrt1 <> Nothing Then
                            datetrt1 = datetrt1.AddYears(CInt(val2))
                            strResultat = datetrt1.ToShortDateString
                        Else
                            datetrt2 = datetrt2.AddYears(CInt(val1))
                            strResultat = datetrt2.ToShortDateString
                        End If
                        Calcul = eEtatResultatCalcul.OK
                    Else
                        Return eEtatResultatCalcul.Erreur
                    End If

                Case DonneesRubriques.eTypeOperateur.moins
                    If en_date Then
                        ' Difference of two dates in whole months: 01/01/2020 minus 01/01/2010 is
                        ' 3653 days, and 3653 / 365.24 × 12 ≈ 120.02, which CInt rounds to 120. It
                        ' is negative when the first date is earlier.
                        resultat = CInt((datetrt1 - datetrt2).Days / 365.24 * 12)
                        Calcul = eEtatResultatCalcul.OK
                    ElseIf avecentier Then
                        ' With a date and a number, the years are subtracted from the date
                        ' whichever side the number came from. The result is a date when
                        ' typeresultat is Dat and otherwise only the year, so 15/03/2045 minus 2
                        ' gives "2043".
                        If datetrt1 <> Nothing Then
                            datetrt1 = datetrt1.AddYears(-CInt(val2))
                            If maRubrique.typeresultat = DonneesReferences.eNatureDonnee.Dat Then
                                strResultat = datetrt1.ToShortDateString
                            Else
                                resultat = datetrt1.Year
                                strResultat = datetrt1.Year.ToString
                            End If

                        Else
                            datetrt2 = datetrt2.AddYears(-CInt(val1))
                            If maRubrique.typeresultat = DonneesReferences.eNatureDonnee.Dat Then
                                strResultat = datetrt2.ToShortDateString
                            Else
                                resultat = datetrt2.Year
                                strResultat = datetrt2.Year.ToString
                            End If

                        End If
                        Calcul = eEtatResultatCalcul.OK
                    Else
                        resultat = val1 - val2
                        Calcul = eEtatResultatCalcul.OK
                    End If

                Case DonneesRubriques.eTypeOperateur.mult
                    If en_date = False AndAlso avecentier = False Then
                        resultat = val1 * val2
                        Calcul = eEtatResultatCalcul.OK
                    ElseIf avecentier = True Then
                        ' A date multiplied by a number returns the date unchanged.
                        If datetrt1 <> Nothing Then

                            strResultat = datetrt1.ToShortDateString
                        Else

                            strResultat = datetrt2.ToShortDateString
                        End If
                        Calcul = eEtatResultatCalcul.OK
                    Else
                        Return eEtatResultatCalcul.Erreur
                    End If

                Case DonneesRubriques.eTypeOperateur.div
                    If en_date = False AndAlso avecentier = False Then
                        ' A zero divisor gives Erreur with a message instead of an infinite or NaN
                        ' value.
                        If val2 <> 0 Then
                            resultat = val1 / val2

                            Calcul = eEtatResultatCalcul.OK
                        Else

                            Calcul = eEtatResultatCalcul.Erreur
                            Commentaire = "Division par Zero impossible"
                        End If
                    Else
                        Return eEtatResultatCalcul.Erreur
                    End If

                Case DonneesRubriques.eTypeOperateur.exposant
                    If en_date = False AndAlso avecentier = False Then
                        ' Math.Pow takes fractional exponents too, so 1.02 to the power 10 gives
                        ' about 1.219.
                        resultat = Math.Pow(val1, val2)
                        Calcul = eEtatResultatCalcul.OK
                    Else
                        Return eEtatResultatCalcul.Erreur
                    End If

                Case DonneesRubriques.eTypeOperateur.inf
                    If en_date = False AndAlso avecentier = False Then
                        If val1 < val2 Then
                            ' A true comparison yields 1 for data- or item-valued results, the
                            ' item's valeurbrute when its result is a literal Valeur, and 1
                            ' otherwise. A false one leaves resultat at 0, so the returned text is
                            ' "0".
                            If maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Donnee _
                                OrElse maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Rubrique Then
                                resultat = 1
                            ElseIf maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Valeur Then
                                resultat = maRubrique.valeurbrute
                            Else
                                resultat = 1
                            End If
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    Else
                        ' Date comparisons yield 1 when true and leave 0 when false.
                        If datetrt1 < datetrt2 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    End If

                Case DonneesRubriques.eTypeOperateur.sup
                    If en_date = False AndAlso avecentier = False Then
                        If val1 > val2 Then
                            If maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Donnee OrElse maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Rubrique Then
                                resultat = 1
                            ElseIf maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Valeur Then
                                resultat = maRubrique.valeurbrute
                            Else
                                resultat = 1
                            End If
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    Else
                        If datetrt1 > datetrt2 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    End If

                Case DonneesRubriques.eTypeOperateur.infegal
                    If en_date = False AndAlso avecentier = False Then
                        If val1 <= val2 Then
                            If maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Donnee OrElse maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Rubrique Then
                                resultat = 1
                            ElseIf maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Valeur Then
                                resultat = maRubrique.valeurbrute
                            Else
                                resultat = 1
                            End If
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    Else
                        If datetrt1 <= datetrt2 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    End If

                Case DonneesRubriques.eTypeOperateur.supegal
                    If en_date = False AndAlso avecentier = False Then
                        If val1 >= val2 Then
                            If maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Donnee OrElse maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Rubrique Then
                                resultat = 1
                            ElseIf maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Valeur Then
                                resultat = maRubrique.valeurbrute
                            Else
                                resultat = 1
                            End If
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    Else
                        If datetrt1 >= datetrt2 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    End If

                Case DonneesRubriques.eTypeOperateur.egal
                    If en_date = False AndAlso avecentier = False Then
                        ' Equality on Doubles is exact, so values that differ only by rounding
                        ' error, like 0.1 + 0.2 and 0.3, compare as different.
                        If val1 = val2 Then
                            If maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Donnee OrElse maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Rubrique Then
                                resultat = 1
                            ElseIf maRubrique.natureresultat = 0 Then
                                resultat = 1
                            ElseIf maRubrique.natureresultat = DonneesRubriques.eTypeChoix.Valeur Then
                                resultat = maRubrique.valeurbrute
                            End If
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    Else
                        If datetrt1 = datetrt2 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    End If

                Case DonneesRubriques.eTypeOperateur.et
                    If en_date = False AndAlso avecentier = False Then

                        ' A logical operand counts as true only when CInt rounds it to exactly 1:
                        ' 1 and 1.4 qualify, while 2 and 0.5 do not (CInt(0.5) is 0).
                        If CInt(val1) = 1 AndAlso CInt(val2) = 1 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            resultat = 0
                            Calcul = eEtatResultatCalcul.Faux

                        End If
                    Else
                        Return eEtatResultatCalcul.Erreur
                    End If

                Case DonneesRubriques.eTypeOperateur.ou
                    If en_date = False AndAlso avecentier = False Then
                        ' Same rounding rule as et: a single operand that rounds to 1 is enough.
                        If CInt(val1) = 1 OrElse CInt(val2) = 1 Then
                            resultat = 1
                            Calcul = eEtatResultatCalcul.Vrai
                        Else
                            resultat = 0
                            Calcul = eEtatResultatCalcul.Faux
                        End If
                    Else
                        Return eEtatResultatCalcul.Erreur
                    End If

                Case Else
                    Calcul = eEtatResultatCalcul.Erreur
                    Commentaire = "Opération non trouvée"
            End Select
            ' Only the non-date paths turn resultat into text, in the current culture. Date
            ' arithmetic has already set strResultat, and a comparison between a date and a number
            ' leaves it empty.
            If avecentier = False Then strResultat = resultat.ToString
            Return Calcul
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calcul", LoggingManager.eTypeLogApplication.Log_Seul)
            Return eEtatResultatCalcul.Erreur
        End Try
    End Function


    ''' <summary>
    ''' Réinitialise les resultats des calculs - _dtrubCalcul
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReinitDatatableRubrique()
        ' Clears stored results, states and both comment fields so that every item is recomputed
        ' on the next pass; the resultats collections and the Recherche instance are left as they
        ' are.
        Try
            If _htRubriques IsNot Nothing Then
                For Each dr As DonneesRubriqueCalcul In _htRubriques.Values
                    dr.resultat = Nothing
                    dr.etat = eEtatResultatCalcul.Vide
                    dr.commentaireCalcul = Nothing
                    dr.commentaire = Nothing
                Next
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.ReinitDatatableRubrique", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub
    ''' <summary>
    ''' Resets one item the same way; an unknown code or unloaded table is ignored.
    ''' ReCalculerRubriqueSpecifique uses it to force chosen items out of the reuse rule.
    ''' </summary>
    Public Sub ReinitRubriqueUnique(ByVal codeRubrique As Integer)
        Try
            If _htRubriques IsNot Nothing AndAlso _htRubriques.ContainsKey(codeRubrique) Then
                Dim dr As DonneesRubriqueCalcul = _htRubriques(codeRubrique)
                dr.resultat = Nothing
                dr.etat = eEtatResultatCalcul.Vide
                dr.commentaireCalcul = Nothing
                dr.commentaire = Nothing
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.ReinitDatatableRubrique", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub

#End Region

    Private _TempReponsesAuxQuestions As Dictionary(Of Integer, Reponse)

    ''' <summary>
    ''' Fills the working answer set that RenvoiValeur reads from the saved answers through
    ''' Reponse.RecopierDico, with the study code (-2 when none is given). Run it after the answers
    ''' are loaded and before any calculation.
    ''' </summary>
    Public Sub preparerCalculateur(Optional ByVal codeEtude As Integer = -2)
        'Obtenir les réponses
        Reponse.RecopierDico(_ReponsesAuxQuestions, _TempReponsesAuxQuestions, codeEtude)

    End Sub
    ''' <summary>
    ''' Spouse answers go into the same working set, so later calculations use them instead of the
    ''' client's until preparerCalculateur runs again.
    ''' </summary>
    Public Sub preparerCalculateurConjoint(Optional ByVal codeEtude As Integer = -2)
        'Obtenir les réponses
        Reponse.RecopierDico(_ReponsesAuxQuestionsConjoint, _TempReponsesAuxQuestions, codeEtude)

    End Sub

    ''' <summary>
    ''' Every indexed item is evaluated as its own formula. With forcerrecalcul off, items already
    ''' computed earlier in the pass, for example as operands, come back from their stored result.
    ''' </summary>
    Public Sub LancerTousLesCalculs()
        For Each c As Integer In IndexRubriquesCode.Keys
            Dim tmp As Integer = c
            Dim val As String = ""
            CalculRubrique(tmp, val, c)
        Next
    End Sub
    ''' <summary>
    ''' Limited to items whose code-torveren starts with the prefix; String.StartsWith is
    ''' case-sensitive and is not affected by Option Compare Text.
    ''' </summary>
    Public Sub LancerTousLesCalculs(ByVal prefixe As String)
        For Each c As DonneesRubriquesSimplifiees In IndexRubriquesCode.Values
            If c.CodeTorveren.StartsWith(prefixe) Then
                Dim tmp As Integer = c.Code
                Dim val As String = ""
                CalculRubrique(tmp, val, c.Code)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores item 2146's result into answer 479 only when the item ends OK; any other state,
    ''' Terminé included, returns False and stores nothing.
    ''' </summary>
    Protected Function CalculerEtMemoriserRAP(ByVal codeClient As String, ByVal numeroEtude As Integer) As Boolean
        Dim resultat As String = String.Empty

        Try
            If CalculRubrique(2146, resultat, 2146) = eEtatResultatCalcul.OK Then
                Fonctions.AffecterValeurAUneReponse(Me, 479, resultat, False, codeClient, numeroEtude, True)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculerEtMemoriserRAP", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' For each entry of the question's answer list, clears every item, sets the working answer to
    ''' that entry's label, recomputes all items and saves their values tagged with the label. The
    ''' question must already be in the working set, or the exception stops the loop and is logged.
    ''' The working answer is left at the last entry's label.
    ''' </summary>
    Public Sub CalculsListeReponses(ByVal question As Question)
        Try
            'lancer le calcul de toutes les rubriques pour toutes les réponses disponibles dans la question
            Dim listeRep As List(Of TypeReponseListe) = TypeReponseListe.Liste(question.CodeListe, 0, False)
            For Each rep As TypeReponseListe In listeRep
                '*** réinitialise toutes les rubriques
                ReinitDatatableRubrique()
                '*** sauvegarde temporaire de la reponse
                _TempReponsesAuxQuestions(CInt(question.CodeQuestion)).Libelle = rep.Libelle
                '*** lance le calcul de toutes les rubriques
                LancerTousLesCalculs()
                '*** sauvegarde du resultat pour chaque rubrique suivant le libelle
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, rep.Libelle, "", False)
            Next
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculsListeReponses", LoggingManager.eTypeLogApplication.Log_Seul)


        End Try
    End Sub

    ''' <summary>
    ''' Sets every tool-version question to "Non"; the three extra questions are included unless
    ''' only the main tool's version is wanted.
    ''' </summary>
    Private Sub InitialiserReponsesVersionLogiciel(ByVal numeroEtude As Integer, ByVal codeClient As String, ByVal uniquementVersionOutilPrincipal As Boolean)
        InitialiserReponseOuiNon(665, numeroEtude, codeClient)      'dordabex6
        InitialiserReponseOuiNon(687, numeroEtude, codeClient)      'dordabex1
        InitialiserReponseOuiNon(693, numeroEtude, codeClient)      'dordabex3
        InitialiserReponseOuiNon(1284, numeroEtude, codeClient)     'dordabex2

        If uniquementVersionOutilPrincipal = False Then
            InitialiserReponseOuiNon(1129, numeroEtude, codeClient)     'dordabex9
            InitialiserReponseOuiNon(1130, numeroEtude, codeClient)     'dordabex10
            InitialiserReponseOuiNon(1131, numeroEtude, codeClient)     'dordabex11
        End If

        InitialiserReponseOuiNon(1285, numeroEtude, codeClient)     'dordabex8
        InitialiserReponseOuiNon(1286, numeroEtude, codeClient)     'dordabex7
        InitialiserReponseOuiNon(1287, numeroEtude, codeClient)     'dordabex4
        InitialiserReponseOuiNon(1288, numeroEtude, codeClient)     'dordabex5
    End Sub


    ''' <summary>
    ''' Adds or replaces the answer with a new "Non" answer for this client and study; modifie is
    ''' left as the constructor set it.
    ''' </summary>
    Private Sub InitialiserReponseOuiNon(ByVal codeQuestion As Integer, ByVal numeroEtude As Integer, ByVal codeClient As String)
        If Me.ReponsesAuxQuestions.ContainsKey(codeQuestion) Then
            Me.ReponsesAuxQuestions(codeQuestion) = New Reponse(codeQuestion.ToString("000"), codeClient, _
            numeroEtude, "Non", "", Now, "Admin", False, Nothing)
        Else
            Me.ReponsesAuxQuestions.Add(codeQuestion, New Reponse(codeQuestion.ToString("000"), codeClient, _
                                        numeroEtude, "Non", "", Now, "Admin", False, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' The Dictionary indexer adds the entry when absent, so no ContainsKey test is needed here;
    ''' unlike InitialiserReponseOuiNon, modifie is set to True.
    ''' </summary>
    Public Sub RepondreOuiQuestion(ByVal codeQuestion As Integer, ByVal numeroEtude As Integer, ByVal codeClient As String)
        Me.ReponsesAuxQuestions(codeQuestion) = New Reponse(codeQuestion.ToString("000"), codeClient, _
            numeroEtude, "Oui", "", Now, "Admin", False, Nothing)
        Me.ReponsesAuxQuestions(codeQuestion).modifie = True
    End Sub

    ''' <summary>
    ''' Resets all version questions to "Non", then answers "Oui" to the one matching the tool code;
    ''' the reset must come first or it would overwrite the "Oui". Matching is case-insensitive
    ''' under Option Compare Text, and an unknown code leaves everything "Non". The answers land in
    ''' ReponsesAuxQuestions, while calculations read the working set filled by preparerCalculateur.
    ''' </summary>
    Public Sub DeterminerVersionOutilPrincipal(ByVal codeOutilEnCours As String, ByVal numeroEtude As Integer, ByVal codeClient As String, ByVal uniquementVersionOutilPrincipal As Boolean)
        InitialiserReponsesVersionLogiciel(numeroEtude, codeClient, uniquementVersionOutilPrincipal)

        Select Case codeOutilEnCours
            Case "Dordabex6"
                RepondreOuiQuestion(665, numeroEtude, codeClient)   'dordabex6
            Case "Dordabex1"
                RepondreOuiQuestion(687, numeroEtude, codeClient)   'dordabex1
            Case "Dordabex3"
                RepondreOuiQuestion(693, numeroEtude, codeClient)   'dordabex3
            Case "Dordabex2"
                RepondreOuiQuestion(1284, numeroEtude, codeClient)  'Dordabex2
            Case "Dordabex8"
                RepondreOuiQuestion(1285, numeroEtude, codeClient)  'Dordabex8
            Case "Dordabex7"
                RepondreOuiQuestion(1286, numeroEtude, codeClient)  'Dordabex7
            Case "Dordabex4"
                RepondreOuiQuestion(1287, numeroEtude, codeClient)  'Dordabex4
            Case "Dordabex5"
                RepondreOuiQuestion(1288, numeroEtude, codeClient)  'Dordabex5
        End Select
    End Sub

    Public Enum eCalculSpecifique
        NonDefini = 0
        Bonus_Dirigeant = 1
        Bonus_Entreprise = 2
    End Enum
    Public CalculSpecifique As eCalculSpecifique

    ''' <summary>
    ''' Each derived calculator implements the full calculation of a study for a client, given the
    ''' optional-benefit questions to take into account.
    ''' </summary>
    Public MustOverride Function LancerCalcul(ByVal codeClient As String, ByVal numeroEtude As Integer, ByVal CS_listeQuestionsPrestationsFacultatives As List(Of Integer)) As Boolean

    ''' <summary>
    ''' Relance le calcul des rubriques spécifiques ne se synchronisant pas bien sous prestation
    ''' </summary>
    ''' <param name="codeRubriqueARecalculer">Code rubrique à resynchroniser</param>
    ''' <param name="listeRubriquesAReinitialiser">Liste des rubriques à réinitialiser</param>
    ''' <returns>TRUE si Calcul OK</returns>
    ''' <remarks></remarks>
    Public Function ReCalculerRubriqueSpecifique(ByVal codeRubriqueARecalculer As Integer, ByVal listeRubriquesAReinitialiser As List(Of Integer)) As Boolean
        ' Rebuilds the working answers and clears the target and the listed items so that they are
        ' recomputed rather than reused. Success is reported only when the target ends OK. An
        ' unknown target code or a Nothing list throws, which is logged and gives False.
        Try

            preparerCalculateur()

            Dim tmpResultat As String = String.Empty
            ReinitRubriqueUnique(codeRubriqueARecalculer)

            For Each i As Integer In listeRubriquesAReinitialiser
                ReinitRubriqueUnique(i)
            Next

            CalculRubrique(codeRubriqueARecalculer, tmpResultat, codeRubriqueARecalculer)

            Return (HtRubriques(codeRubriqueARecalculer).etat = eEtatResultatCalcul.OK)

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.ReCalculerRubriqueSpecifique", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    Private _AppliquerSurcote As Boolean
    Private _LabelCalculSituationActuelle As String
    Private _StatutActuel As String
    Private _CodeOutil As String
End Class
End Namespace
