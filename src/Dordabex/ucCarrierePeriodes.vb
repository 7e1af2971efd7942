Imports ZendaTro
Imports ZendaTro.CarrieresPeriodes
Imports Dordabex.Communs
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing.Printing
Imports Welvovo.Shared.Utils
Imports ZendaTro.Dordabex

''' <summary>
''' Shows one scheme's career periods as a vertical stack of ucCarrieresPeriodesElement rows and
''' moves them between the screen and a shared Hashtable of CarrieresPeriodes keyed by client,
''' scheme, start year and study. The constructor fixes the year bounds and the career type.
''' Initialiser then fills the rows from the DataTable index and the Hashtable, or shows one sample
''' row in generator display mode. mettreAJourHT later writes the rows back, recomputes the totals
''' and rewrites the scheme and group answers in monCalculateur. Adding or removing a row goes
''' through ajouterPeriode or SupprimerPeriode, which restack the rows, resize the control and can
''' shift the controls below it on the host screen.
''' </summary>
Public Class ucCarrierePeriodes
    ''' <summary>
    ''' Scheme whose periods are shown. Its Code filters the DataTable rows and builds the Hashtable
    ''' keys, and its question properties decide which answers are rewritten, so it must be set
    ''' before Initialiser or mettreAJourHT run.
    ''' </summary>
    Private _leRegime As Regimes
    ''' <summary>
    ''' Lowest year a row accepts: the client's birth year plus 14, e.g. born 1970 gives 1984. It is
    ''' handed to every row.
    ''' </summary>
    Private _annneMiniCarriere As Integer

    ''' <summary>
    ''' Highest year a row accepts: the stored answer to question 765 when there is one, otherwise
    ''' birth year plus 90, e.g. born 1970 gives 2060. Loaded end years are clamped to it.
    ''' </summary>
    Private _annneMaxiCarriere As Integer

    ''' <summary>
    ''' Acquise shows periods starting before the current year and lets the user add rows. Avenir
    ''' shows those starting in or after it and is the only type whose income feeds the average.
    ''' </summary>
    Private _typeCarriere As DorvoTor.etypeCarriere
    ''' <summary>
    ''' Option labels and types are handed to each new row's constructor in ajouterPeriode, so
    ''' changing them only affects rows created afterwards.
    ''' </summary>
    Private _LibelleOption1 As String
    Private _typeOption1 As eTypeOption
    Private _LibelleOption2 As String
    Private _typeOption2 As eTypeOption
    Private _LibelleOption3 As String
    Private _typeOption3 As eTypeOption
    ''' <summary>
    ''' Both colours are passed unchanged to each new row; this control never applies them to
    ''' itself.
    ''' </summary>
    Private _couleurFond As Integer
    Private _couleurPolice As Integer
    ''' <summary>
    ''' Counter used only to give each new row a unique Name. It is never decremented, so names stay
    ''' unique after deletions: after Element0 and Element1, removing Element1 still leads to
    ''' Element2.
    ''' </summary>
    Private _NbElements As Integer
    ''' <summary>
    ''' Rows in display order. RedimmenssionnerCarrierePeriode stacks them in this order and
    ''' mettreAJourHT saves them in this order; the last item is always the most recently added row.
    ''' </summary>
    Private _ListeElements As ArrayList
    ''' <summary>
    ''' Set True when rows are added, removed or cleared, and reset to False after loading and after
    ''' a successful mettreAJourHT, so it marks edits not yet written back.
    ''' </summary>
    Private _Modifié As Boolean
    ''' <summary>
    ''' Host container whose other controls RedimmensionnerEcran moves when this control changes
    ''' height. When it is Nothing, nothing is shifted.
    ''' </summary>
    Private _monEcran As Control
    ''' <summary>
    ''' True once a future career without stored period has dropped the band kept below the rows
    ''' for the add button.
    ''' </summary>
    Private _sansBandeBouton As Boolean
    ''' <summary>
    ''' Equivalent quarters this control last loaded or wrote into the scheme's equivalent answer.
    ''' </summary>
    Private _trimEquivalentsEnregistres As Integer
    ''' <summary>
    ''' Help texts are copied into each row when it is created; rows already on screen keep the text
    ''' they were given.
    ''' </summary>
    Private _aideTrimCotises As String
    Private _aideTrimAssimiles As String
    Private _aideTrimEquivalents As String
    Private _aideTrimTotaux As String
    Private _aideRevenus As String
    Private _aideOption1 As String
    Private _aideOption2 As String
    Private _aideOption3 As String


    ''' <summary>
    ''' Totals filled by mettreAJourHT and reset to zero at the start of each call, so they describe
    ''' only the last write-back. Only the pair that matches TypeCarriere is ever non-zero.
    ''' </summary>
    Public Property ValeurTrimestresAcquis As Integer
    Public Property ValeurTrimestresAAcquerir As Integer
    Public Property ValeurTrimestresEquivalentsPasses As Integer
    Public Property ValeurTrimestresEquivalentsFuturs As Integer
    '-------------------------------------------------------------------------
    Property LeRegime() As Regimes
        '-------------------------------------------------------------------------
        Get
            LeRegime = _leRegime
        End Get

        Set(ByVal MaValeur As Regimes)
            ' Replaces the scheme without reloading anything. Rows already created were built with
            ' the previous scheme and are not rebuilt here.
            _leRegime = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property TypeCarriere() As DorvoTor.etypeCarriere
        '-------------------------------------------------------------------------
        Get
            TypeCarriere = _typeCarriere
        End Get


        Set(ByVal MaValeur As DorvoTor.etypeCarriere)
            ' Changing the type after construction does not change the add button's visibility,
            ' which the constructor decides once.
            _typeCarriere = MaValeur
        End Set
    End Property

    '-------------------------------------------------------------------------
    Property LibelleOption1() As String
        '-------------------------------------------------------------------------
        Get
            LibelleOption1 = _LibelleOption1
        End Get


        Set(ByVal MaValeur As String)
            _LibelleOption1 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property TypeOption1() As eTypeOption
        '-------------------------------------------------------------------------
        Get
            TypeOption1 = _typeOption1
        End Get

        Set(ByVal MaValeur As eTypeOption)
            _typeOption1 = MaValeur
        End Set
    End Property

    '-------------------------------------------------------------------------
    Property LibelleOption2() As String
        '-------------------------------------------------------------------------
        Get
            LibelleOption2 = _LibelleOption2
        End Get

        Set(ByVal MaValeur As String)
            _LibelleOption2 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property TypeOption2() As eTypeOption
        '-------------------------------------------------------------------------
        Get
            TypeOption2 = _typeOption2
        End Get


        Set(ByVal MaValeur As eTypeOption)
            _typeOption2 = MaValeur
        End Set
    End Property

    '-------------------------------------------------------------------------
    Property LibelleOption3() As String
        '-------------------------------------------------------------------------
        Get
            LibelleOption3 = _LibelleOption3
        End Get


        Set(ByVal MaValeur As String)
            _LibelleOption3 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property TypeOption3() As eTypeOption
        '-------------------------------------------------------------------------
        Get
            TypeOption3 = _typeOption3
        End Get

        Set(ByVal MaValeur As eTypeOption)
            _typeOption3 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property CouleurFond() As Integer
        '-------------------------------------------------------------------------
        Get
            CouleurFond = _couleurFond
        End Get
        Set(ByVal MaValeur As Integer)
            _couleurFond = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property CouleurPolice() As Integer
        '-------------------------------------------------------------------------
        Get
            CouleurPolice = _couleurPolice
        End Get
        Set(ByVal MaValeur As Integer)
            _couleurPolice = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property Modifié() As Boolean
        '-------------------------------------------------------------------------
        Get
            Modifié = _Modifié
        End Get
        Set(ByVal MaValeur As Boolean)
            ' Callers can set or clear the dirty flag directly; the control also sets it on every
            ' row change.
            _Modifié = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideTrimCotises() As String
        '-------------------------------------------------------------------------
        Get
            AideTrimCotises = _aideTrimCotises
        End Get
        Set(ByVal MaValeur As String)
            _aideTrimCotises = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideTrimAssimiles() As String
        '-------------------------------------------------------------------------
        Get
            AideTrimAssimiles = _aideTrimAssimiles
        End Get
        Set(ByVal MaValeur As String)
            _aideTrimAssimiles = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideTrimEquivalents() As String
        '-------------------------------------------------------------------------
        Get
            AideTrimEquivalents = _aideTrimEquivalents
        End Get
        Set(ByVal MaValeur As String)
            _aideTrimEquivalents = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideTrimTotaux() As String
        '-------------------------------------------------------------------------
        Get
            AideTrimTotaux = _aideTrimTotaux
        End Get
        Set(ByVal MaValeur As String)
            _aideTrimTotaux = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideRevenus() As String
        '-------------------------------------------------------------------------
        Get
            AideRevenus = _aideRevenus
        End Get
        Set(ByVal MaValeur As String)
            _aideRevenus = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideOption1() As String
        '-------------------------------------------------------------------------
        Get
            AideOption1 = _aideOption1
        End Get
        Set(ByVal MaValeur As String)
            _aideOption1 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideOption2() As String
        '-------------------------------------------------------------------------
        Get
            AideOption2 = _aideOption2
        End Get
        Set(ByVal MaValeur As String)
            _aideOption2 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property AideOption3() As String
        '-------------------------------------------------------------------------
        Get
            AideOption3 = _aideOption3
        End Get
        Set(ByVal MaValeur As String)
            _aideOption3 = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Property ListeElements() As ArrayList
        '-------------------------------------------------------------------------
        Get
            ListeElements = _ListeElements
        End Get
        Set(ByVal MaValeur As ArrayList)
            ' Replacing the list does not move row controls into or out of pnlConteneur. Layout
            ' and saving then work from the new list.
            _ListeElements = MaValeur
        End Set
    End Property
    '-------------------------------------------------------------------------
    Public Sub New(Optional ByVal monRegime As Regimes = Nothing,
                   Optional ByVal MonTypeCarrieres As DorvoTor.etypeCarriere = DorvoTor.etypeCarriere.Passée,
                   Optional ByVal monLibelleOption1 As String = "",
                    Optional ByVal monTypeReponse1 As eTypeOption = eTypeOption.Aucune,
                    Optional ByVal monLibelleOption2 As String = "",
                    Optional ByVal monTypeReponse2 As eTypeOption = eTypeOption.Aucune,
                    Optional ByVal monLibelleOption3 As String = "",
                    Optional ByVal monTypeReponse3 As eTypeOption = eTypeOption.Aucune,
                    Optional ByVal maCouleurFond As Integer = 0,
                    Optional ByVal maCouleurPolice As Integer = 0,
                    Optional ByRef monEcran As Control = Nothing)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()


        ' With no scheme given, _leRegime stays Nothing, and loading or saving then reads its
        ' Code. LeRegime must therefore be assigned before Initialiser.
        If Not monRegime Is Nothing Then
            _leRegime = monRegime

        End If

        ' The type is set before the add button's visibility is decided at the end of the
        ' constructor.
        Me.TypeCarriere = MonTypeCarrieres
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

        Me.BackColor = Drawing.Color.Transparent

        ' Stored for ajouterPeriode, which passes them to every row it creates.
        LibelleOption1 = monLibelleOption1
        LibelleOption2 = monLibelleOption2
        LibelleOption3 = monLibelleOption3
        TypeOption1 = monTypeReponse1
        TypeOption2 = monTypeReponse2
        TypeOption3 = monTypeReponse3

        _couleurFond = maCouleurFond
        _couleurPolice = maCouleurPolice

        ' Only the reference is kept. It is used later to shift sibling controls when this
        ' control's height changes.
        _monEcran = monEcran

        Me.BackColor = System.Drawing.Color.Transparent

        ' Example: a client born in 1975 gets 1989 as the first allowed career year.
        _annneMiniCarriere = CInt(Dordabex.Communs.ClientEnCours.DateNaissance.Year) + 14

        ' When answer 765 exists, its Libelle is converted implicitly to an Integer and used as
        ' the last career year; a non-numeric Libelle throws here.
        If monCalculateur.ReponsesAuxQuestions.ContainsKey(765) Then
            Dim response As Reponse = monCalculateur.ReponsesAuxQuestions(765)
            _annneMaxiCarriere = response.Libelle
        Else
            ' Fallback of birth year plus 90, e.g. 1975 gives 2065.
            _annneMaxiCarriere = CInt(Dordabex.Communs.ClientEnCours.DateNaissance.Year) + 90
        End If

        ' The control starts with no rows; Initialiser creates them.
        _NbElements = 0
        _ListeElements = New ArrayList

        ' Only acquired careers get the add button, so future careers cannot gain rows from the
        ' UI.
        btnAjouterPeriode.Visible = (_typeCarriere = DorvoTor.etypeCarriere.Passée)
    End Sub


    '-------------------------------------------------------------------------
    Public Sub Initialiser(ByVal maHashtable As Hashtable, ByVal maDataTable As DataTable)
        '-------------------------------------------------------------------------
        Me._Modifié = False
        ' In generator display mode no data is read, and one sample row is shown instead.
        If Dordabex.Communs.TypeLogiciel <> Communs.ETypeLogiciel.AffichageEcranDepuisGenerateur Then
            ' The False flag only reaches the single blank row created when no period matches.
            ' Loaded rows go through ajouterPeriode with its default and still shift the screen as
            ' each one is added.
            ChargerPeriodes(maHashtable, maDataTable, False)
        Else
            ChargerPeriodesAffichageEcranSeul()
        End If
        ' A final restack with False recomputes the control's size and the button position without
        ' moving the host screen's controls again.
        RedimmenssionnerCarrierePeriode(False)
    End Sub


    '-------------------------------------------------------------------------
    Private Sub ChargerPeriodes(ByVal maHashtable As Hashtable, ByVal maDataTable As DataTable, Optional RedimmensionneEcran As Boolean = True)
        '-------------------------------------------------------------------------
        Dim LesPeriodes As DataRow() = Nothing

        'charge uniquement les périodes dont l'année de début est inférieure à la l'année Actuelle 
        Select Case _typeCarriere
            Case DorvoTor.etypeCarriere.Passée
                ' Loads this client's periods for this scheme whose AnneeDebut is before the
                ' current year. In 2024, a period starting in 2023 is acquired and one starting in
                ' 2024 is not.
                LesPeriodes = maDataTable.Select("Client = '" & Dordabex.Communs.ClientEnCours.Code & "' AND Regime ='" & _leRegime.Code & "' AND AnneeDebut < " & Now.Year)
            Case DorvoTor.etypeCarriere.Future
                ' Takes the complementary set, AnneeDebut from the current year on, so the two
                ' career types never load the same stored period.
                LesPeriodes = maDataTable.Select("Client = '" & Dordabex.Communs.ClientEnCours.Code & "' AND Regime ='" & _leRegime.Code & "' AND AnneeDebut >= " & Now.Year)
        End Select

        Dim UneCarriere As CarrieresPeriodes
        Dim UnElement As ucCarrieresPeriodesElement = Nothing

        ' Rows are filled from data only when the filter found at least one period.
        If LesPeriodes IsNot Nothing AndAlso LesPeriodes.Length > 0 Then

            For Each dr As DataRow In LesPeriodes
                ' CleCarriere in the DataTable holds the period's Hashtable key, so the table
                ' serves as an index into the Hashtable.
                UneCarriere = maHashtable(dr("CleCarriere"))
                ' ajouterPeriode appends the new row to _ListeElements, so the last item is the
                ' row to fill.
                ajouterPeriode()
                UnElement = _ListeElements(_ListeElements.Count - 1)
                UnElement.AnneeMiniCarriere = _annneMiniCarriere
                UnElement.AnneeMaxiCarriere = _annneMaxiCarriere
                ' Only the year of each stored date is shown; the day and month are dropped.
                UnElement.DateDebut = UneCarriere.DateDebut.Year
                ' The end year is clamped to the maximum career year, e.g. a stored end of 2070
                ' with a maximum of 2065 shows 2065.
                UnElement.DateFin = Math.Min(UneCarriere.DateFin.Year, _annneMaxiCarriere)
                ' Runs the end-date box's focus-lost handler directly once both years are set. It
                ' runs before the stored income and quarter counts are assigned below.
                UnElement.tbDate2_LostFocus(Nothing, Nothing)
                UnElement.Revenus = UneCarriere.Revenus
                UnElement.TrimCotises = UneCarriere.TrimCotises
                UnElement.TrimAssimiles = UneCarriere.TrimAssimiles
                UnElement.TrimEquivalents = UneCarriere.TrimEquivalents
                _trimEquivalentsEnregistres += UneCarriere.TrimEquivalents
                ' The stored total is assigned as it is and is not recomputed here from the three
                ' quarter counts.
                UnElement.NbTrimestres = UneCarriere.NbTrimestres

                ' An option answer is copied only when present; otherwise the row keeps whatever
                ' it was created with.
                If Not UneCarriere.ReponseOption1 Is Nothing Then
                    UnElement.ReponseOption1 = UneCarriere.ReponseOption1
                End If

                If Not UneCarriere.ReponseOption2 Is Nothing Then
                    UnElement.ReponseOption2 = UneCarriere.ReponseOption2
                End If

                If Not UneCarriere.ReponseOption3 Is Nothing Then
                    UnElement.ReponseOption3 = UneCarriere.ReponseOption3
                End If

            Next

            ' When the retirement date was changed, the last future period loaded is stretched to
            ' the maximum career year. UnElement still points at the last row filled by the loop.
            If Dordabex.Communs.DateDepartRetraiteModifiee AndAlso _typeCarriere = DorvoTor.etypeCarriere.Future AndAlso Not UnElement Is Nothing Then
                UnElement.DateFin = _annneMaxiCarriere
                UnElement.tbDate2_LostFocus(Nothing, Nothing)
            End If
        ElseIf _typeCarriere = DorvoTor.etypeCarriere.Passée And (LesPeriodes IsNot Nothing Or LesPeriodes.Length = 0) Then
            ' With no acquired period, one blank row is added so there is something to type into.
            ajouterPeriode(RedimmensionneEcran)
        ElseIf _typeCarriere = DorvoTor.etypeCarriere.Future Then
            ' A future career with no stored period gets one fixed row, with its delete icon and
            ' the add button hidden.
            ajouterPeriode(RedimmensionneEcran)
            UnElement = _ListeElements(_ListeElements.Count - 1)
            UnElement.imgSupprimer.Visible = False
            Me.btnAjouterPeriode.Visible = False
            ' Removes the 30 pixels the restack keeps below the rows for the add button, since the
            ' button is hidden.
            _sansBandeBouton = True
            Me.Height = Me.Height - 30

        End If

        ' Passing the current height makes the shift (current height minus the height given) zero,
        ' so this call moves no control.
        RedimmensionnerEcran(Me.Height)

        ' ajouterPeriode set the flag to True, but loading stored data is not an edit, so the flag
        ' is cleared.
        _Modifié = False
    End Sub


    '-------------------------------------------------------------------------
    Private Sub ChargerPeriodesAffichageEcranSeul()
        '-------------------------------------------------------------------------
        ajouterPeriode()
        ' Fixed sample values for display mode; nothing comes from the Hashtable or the DataTable.
        ' In 2024 the row spans 2009 to 2024.
        Dim UnElement As ucCarrieresPeriodesElement = _ListeElements(_ListeElements.Count - 1)
        UnElement.AnneeMiniCarriere = _annneMiniCarriere
        UnElement.AnneeMaxiCarriere = _annneMaxiCarriere
        UnElement.DateDebut = Now.Year - 15
        UnElement.DateFin = Now.Year
        UnElement.Revenus = 50000
        UnElement.TrimCotises = 18
        UnElement.TrimAssimiles = 2
        UnElement.TrimEquivalents = 4
        UnElement.NbTrimestres = 20

        ' With no delete icon and no add button, the number of rows in the sample cannot change.
        CType(_ListeElements(_ListeElements.Count - 1), ucCarrieresPeriodesElement).imgSupprimer.Visible = False
        btnAjouterPeriode.Visible = False
        _Modifié = False
    End Sub

    '-------------------------------------------------------------------------
    Public Sub mettreAJourHT(ByRef maHashTable As Hashtable, ByRef maDataTable As DataTable, Optional ByVal memorisationTrimestresAssimiles As Boolean = False)
        '-------------------------------------------------------------------------
        Dim UneCarriere As CarrieresPeriodes
        ' Write-back runs in a fixed order. It removes this scheme's stored periods of the same
        ' type, re-adds one per filled row and totals them. It then rewrites the scheme's own
        ' answers, then the group answers built from all schemes, and finally rebuilds the index
        ' table. The group sums read the scheme answers written just before them, so the order
        ' matters.
        Dim LesPeriodes As DataRow() = Nothing
        ' mise à jour hashtable
        '----------------------
        'D 13/07/2014 -> Parfois la liste des éléments graphiques est vide 
        'et cela provoque une erreur "index sort des gornnes" 
        'Il faut vider la hashtable dans tous les cas au cas ou certaines carières ont été supprimés par modif du PSB		
        ValeurTrimestresAcquis = 0 ' Provoque un bug lors du chargement des périodes depuis un périmètre de retraite supérieur. Réinitialisés, lors de l'initilisation des périodes depuis le maestro.
        ' All four totals restart from zero so they reflect only the rows saved by this call.
        ValeurTrimestresAAcquerir = 0 ' idem
        ValeurTrimestresEquivalentsPasses = 0 ' Addition des trimestres.
        ValeurTrimestresEquivalentsFuturs = 0 ' Addition des trimestres +  mise à jour de la question correspondante.

        '-----------------------------------
        Dim MaReponse As Reponse
        '-----------------------------------

        Dim NumEtude As System.Nullable(Of Integer) = New System.Nullable(Of Integer)

        ' TrimestresAssimiles sums both career types; revenus and cpt count only future periods,
        ' for the average income.
        Dim TrimestresAssimiles As Integer = 0
        Dim revenus As Double = 0
        Dim cpt As Integer = 0

        ' The study number comes from the current study, or from the client's last study when none
        ' is open. It is stored in each period and in its Hashtable key.
        If Not Communs.EtudeCourante Is Nothing Then
            NumEtude = Communs.EtudeCourante.Numero
        Else
            NumEtude = Etude.ObtenirNumeroDerniereEtudeDordabex(Communs.ClientEnCours.Code, Nothing)
        End If

        '---------------------------

        Try

            ' On supprime de la HT toutes valeurs  correspondant au régime

            Select Case _typeCarriere
                Case DorvoTor.etypeCarriere.Passée
                    ' Uses the same split as ChargerPeriodes, so the periods cleared are the ones
                    ' this control loaded.
                    LesPeriodes = maDataTable.Select("Client = '" & Dordabex.Communs.ClientEnCours.Code & "' AND Regime ='" & _leRegime.Code & "' AND AnneeDebut < " & Now.Year)
                Case DorvoTor.etypeCarriere.Future
                    LesPeriodes = maDataTable.Select("Client = '" & Dordabex.Communs.ClientEnCours.Code & "' AND Regime ='" & _leRegime.Code & "' AND AnneeDebut >= " & Now.Year)
            End Select


            If Not LesPeriodes Is Nothing Then

                '-- 1. On vide d'abord le datatable du régime en cours --
                For Each dr As DataRow In LesPeriodes
                    ' Clearing first means rows deleted on screen disappear from the Hashtable;
                    ' every surviving row is re-added below.
                    maHashTable.Remove(dr("CleCarriere"))
                Next

            End If

            ' A disabled control stops here after clearing. Its periods are removed from the
            ' Hashtable, no totals or answers are written, the index table is not rebuilt and the
            ' dirty flag is left as it is.
            If Not Me.Enabled Then Exit Sub


            For Each CarriereControl As ucCarrieresPeriodesElement In _ListeElements

                ' Rows with an empty start or end year (0) are not saved and do not count in any
                ' total.
                If CarriereControl.DateDebut <> 0 AndAlso CarriereControl.DateFin <> 0 Then

                    ' Dates are built as 1 January of each year; "01/01/" parses the same under
                    ' day-month and month-day cultures.
                    UneCarriere = New CarrieresPeriodes(Dordabex.Communs.ClientEnCours.Code, _leRegime, CDate("01/01/" & CarriereControl.DateDebut), CDate("01/01/" & CarriereControl.DateFin), Nothing)
                    UneCarriere.Revenus = CarriereControl.Revenus
                    UneCarriere.NbTrimestres = CarriereControl.NbTrimestres
                    UneCarriere.TrimCotises = CarriereControl.TrimCotises
                    UneCarriere.TrimAssimiles = CarriereControl.TrimAssimiles
                    UneCarriere.TrimEquivalents = CarriereControl.TrimEquivalents

                    ' Labels, types and answers of the options travel with each saved period.
                    UneCarriere.LibelleOption1 = CarriereControl.LibelleOption1
                    UneCarriere.LibelleOption2 = CarriereControl.LibelleOption2
                    UneCarriere.LibelleOption3 = CarriereControl.LibelleOption3

                    UneCarriere.TypeOption1 = CarriereControl.TypeOption1
                    UneCarriere.TypeOption2 = CarriereControl.TypeOption2
                    UneCarriere.TypeOption3 = CarriereControl.TypeOption3

                    UneCarriere.ReponseOption1 = CarriereControl.ReponseOption1
                    UneCarriere.ReponseOption2 = CarriereControl.ReponseOption2
                    UneCarriere.ReponseOption3 = CarriereControl.ReponseOption3
                    UneCarriere.NumEtude = NumEtude

                    ' The key is client:::scheme:::start year:::study, e.g. a period starting in
                    ' 2010 ends its key with :::2010: followed by the study number. Two rows with
                    ' the same start year give the same key, so only the first of them is kept.
                    Dim cle As String = UneCarriere.ClientID & ":::" & UneCarriere.LeRegime.Code & ":::" & UneCarriere.DateDebut.Year & ":::" & UneCarriere.NumEtude
                    If maHashTable.ContainsKey(cle) Then Continue For
                    maHashTable.Add(cle, UneCarriere)


                    ' Example: acquired rows of 20 quarters with 4 equivalent and 8 quarters with
                    ' 0 equivalent give ValeurTrimestresAcquis 28 and
                    ' ValeurTrimestresEquivalentsPasses 4.
                    If TypeCarriere = DorvoTor.etypeCarriere.Passée Then
                        ValeurTrimestresEquivalentsPasses = ValeurTrimestresEquivalentsPasses + UneCarriere.TrimEquivalents
                        ValeurTrimestresAcquis = ValeurTrimestresAcquis + UneCarriere.NbTrimestres
                    Else
                        ValeurTrimestresEquivalentsFuturs = ValeurTrimestresEquivalentsFuturs + UneCarriere.TrimEquivalents
                        ValeurTrimestresAAcquerir = ValeurTrimestresAAcquerir + UneCarriere.NbTrimestres
                        ' Only future periods feed the income average.
                        revenus += UneCarriere.Revenus
                        cpt += 1
                    End If
                    ' Assimilated quarters are summed whatever the career type.
                    TrimestresAssimiles += UneCarriere.TrimAssimiles
                End If
            Next

            ' Average income over the saved future rows, e.g. 30000 and 40000 give 35000. With no
            ' future row, revenus stays 0 and there is no division.
            If cpt > 0 Then revenus /= cpt

            'Mise à jour de la question des trimestres acquis/à acquérir pour le régime en cours. Remontée sur l'écran.

            If Not _leRegime.QuestionTrimAcquisSynthese Is Nothing AndAlso _typeCarriere = DorvoTor.etypeCarriere.Passée Then

                ' The answer value is the acquired total computed above, for the current study.
                MaReponse = New Reponse(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion, Communs.ClientEnCours.Code, NumEtude, ValeurTrimestresAcquis, "", Now, "", False, Nothing)
                MaReponse.modifie = True

                ' An existing answer is replaced only when ListeRelevesCarrieres returns a
                ' dictionary that is not Nothing and is empty. If it returns entries, or Nothing,
                ' the stored answer is kept.
                If Not monCalculateur.ReponsesAuxQuestions.ContainsKey(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Add(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion, MaReponse)
                Else
                    Dim ListersRegime As IDictionary(Of String, ReleveCarriere) = Global.ZendaTro.ReleveCarriere.ListeRelevesCarrieres(Dordabex.Communs.ClientEnCours.Code, LeRegime.Code, 2, NumEtude)

                    If ListersRegime IsNot Nothing AndAlso ListersRegime.Count < 1 Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion)
                        monCalculateur.ReponsesAuxQuestions.Add(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion, MaReponse)
                    End If
                End If
            End If

            ' Same rule for the future-quarters answer, using ValeurTrimestresAAcquerir.
            If Not _leRegime.QuestionTrimAAcquerirSynthese Is Nothing AndAlso _typeCarriere = DorvoTor.etypeCarriere.Future Then

                MaReponse = New Reponse(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion, Communs.ClientEnCours.Code, NumEtude, ValeurTrimestresAAcquerir, "", Now, "", False, Nothing)

                MaReponse.modifie = True

                If Not monCalculateur.ReponsesAuxQuestions.ContainsKey(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Add(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion, MaReponse)
                Else
                    Dim ListersRegime As IDictionary(Of String, ReleveCarriere) = Global.ZendaTro.ReleveCarriere.ListeRelevesCarrieres(Dordabex.Communs.ClientEnCours.Code, LeRegime.Code, 2, NumEtude)

                    If ListersRegime IsNot Nothing AndAlso ListersRegime.Count < 1 Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion)
                        monCalculateur.ReponsesAuxQuestions.Add(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion, MaReponse)
                    End If
                End If
            End If

            ' Only one of the two equivalent totals is non-zero in a call, since each control
            ' handles one career type.
            If Not _leRegime.QuestionTrimEquivalents Is Nothing Then

                MaReponse = New Reponse(_leRegime.QuestionTrimEquivalents.CodeQuestion, Communs.ClientEnCours.Code, NumEtude, ValeurTrimestresEquivalentsPasses + ValeurTrimestresEquivalentsFuturs, "", Now, "", False, Nothing)
                MaReponse.modifie = True

                If Not monCalculateur.ReponsesAuxQuestions.ContainsKey(_leRegime.QuestionTrimEquivalents.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Add(_leRegime.QuestionTrimEquivalents.CodeQuestion, MaReponse)
                ElseIf IsNumeric(monCalculateur.ReponsesAuxQuestions(_leRegime.QuestionTrimEquivalents.CodeQuestion).Libelle) Then
                    Dim trimestresExistant As Integer = monCalculateur.ReponsesAuxQuestions(_leRegime.QuestionTrimEquivalents.CodeQuestion).Libelle
                    MaReponse.Libelle = trimestresExistant - _trimEquivalentsEnregistres + CInt(MaReponse.Libelle)
                    monCalculateur.ReponsesAuxQuestions.Remove(_leRegime.QuestionTrimEquivalents.CodeQuestion)
                    monCalculateur.ReponsesAuxQuestions.Add(_leRegime.QuestionTrimEquivalents.CodeQuestion, MaReponse)
                End If
                _trimEquivalentsEnregistres = ValeurTrimestresEquivalentsPasses + ValeurTrimestresEquivalentsFuturs
            End If

            ' The SAM answer is written only for future careers, from the average income.
            If _typeCarriere = DorvoTor.etypeCarriere.Future AndAlso Not _leRegime.QuestionSAMSynthese Is Nothing Then
                If Me.LeRegime.Code = "MSA" Then
                    ' For scheme MSA, answer 787 is also set to "0".
                    Call ZendaTro.Dordabex.Fonctions.AffecterValeurAUneReponse(monCalculateur, 787, "0", False, Dordabex.Communs.ClientEnCours.Code, NumEtude, False)
                End If
                ' si l'exception la=hors champ ne sert pas vu la reponse vous n'êtes pas dans le champ d'application
                Dim idQuestionSAMRegime As Integer

                ' Four scheme codes use fixed question ids; any other scheme uses its own SAM
                ' question.
                If LeRegime.Code = "RG" Then
                    idQuestionSAMRegime = 1495
                ElseIf LeRegime.Code = "AVA" Then
                    idQuestionSAMRegime = 1496
                ElseIf LeRegime.Code = "ORGANIC" Then
                    idQuestionSAMRegime = 1497
                ElseIf LeRegime.Code = "SA_MSA" Then
                    idQuestionSAMRegime = 1498
                Else
                    idQuestionSAMRegime = _leRegime.QuestionSAMSynthese.CodeQuestion
                End If


                ' The average is stored as text with two decimals, e.g. 35000 becomes 35000.00,
                ' written with the current culture's decimal separator.
                MaReponse = New Reponse(idQuestionSAMRegime.ToString, Communs.ClientEnCours.Code, NumEtude, revenus.ToString("0.00"), "", Now, "", False, Nothing)

                MaReponse.modifie = True

                ' alimenter la reponse du regime precedent
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(idQuestionSAMRegime) Then
                    ' Unlike the quarter answers above, this answer is always replaced.
                    monCalculateur.ReponsesAuxQuestions.Remove(idQuestionSAMRegime)
                End If
                monCalculateur.ReponsesAuxQuestions.Add(idQuestionSAMRegime, MaReponse)

            End If

            ''----------------

            'pour les régimes génériques (PL) il faut mettre à jour les réponses à la  question trim acquis synthèse globale,

            ' trimrestres synthèse  globale et TrimestreEquivalents du régime générique(Globale)

            Dim GroupeTrimAcquis As Integer = 0
            Dim GroupeTrimAAcquerir As Integer = 0
            Dim GroupeTrimEquivalents As Integer = 0

            ' Group answers are rebuilt from the answers every scheme of the same group currently
            ' holds in monCalculateur, including the ones just written for this scheme.
            If monCalculateur.HtListeGroupesRegimes(_leRegime.GroupeID) IsNot Nothing Then

                Dim MonGroupe As RegimesGroupes = monCalculateur.HtListeGroupesRegimes(_leRegime.GroupeID)

                ' mise à jour quetsion trimestres synthèse du groupe régime générique

                '-- On somme les trimestres pour chaque régimes géré par l'outil  du groupe --

                GroupeTrimAcquis = 0
                ' Example: two schemes of the group holding 100 and 40 acquired quarters give a
                ' group answer of 140. Schemes with no answer or a non-numeric one add nothing.
                If Not MonGroupe.QuestionTrimAcquisSynthese Is Nothing Then ' si le regroupement de regime a une question trimestre acquis synthèse

                    For Each MonRegime As Regimes In monCalculateur.ArrayListeRegimes

                        If MonRegime.GroupeID = MonGroupe.Code Then

                            If Not MonRegime.QuestionTrimAcquisSynthese Is Nothing Then ' si le régime  a une question trim acquis synthèse

                                If monCalculateur.ReponsesAuxQuestions.ContainsKey(MonRegime.QuestionTrimAcquisSynthese.CodeQuestion) AndAlso _
                                                                                             IsNumeric(monCalculateur.ReponsesAuxQuestions(MonRegime.QuestionTrimAcquisSynthese.CodeQuestion).Libelle) Then

                                    GroupeTrimAcquis += CInt(monCalculateur.ReponsesAuxQuestions(MonRegime.QuestionTrimAcquisSynthese.CodeQuestion).Libelle)
                                End If
                            End If
                        End If
                    Next

                    ' on met a jour la reponse a la question trim acquis synthese du regrouplement de régimes générique 

                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(MonGroupe.QuestionTrimAcquisSynthese.CodeQuestion) Then
                        ' The group answer is always removed and re-added, so it reflects the new
                        ' sum even when that sum is 0.
                        monCalculateur.ReponsesAuxQuestions.Remove(MonGroupe.QuestionTrimAcquisSynthese.CodeQuestion)
                    End If
                    MaReponse = New Reponse(MonGroupe.QuestionTrimAcquisSynthese.CodeQuestion, Communs.ClientEnCours.Code, NumEtude, GroupeTrimAcquis, "", Now, "", False, Nothing)
                    MaReponse.modifie = True
                    monCalculateur.ReponsesAuxQuestions.Add(MonGroupe.QuestionTrimAcquisSynthese.CodeQuestion, MaReponse)

                End If

                '-- le groupe PL est alimenté par les réponses de ERAGT et de RSI, cad qu'il le "calcul" lui même pas à paritr des réponses  des autres régimes générique  mais public, retraites complémentaires et RCI --

                ' mise  a jour question trimestres à acquérir du groupe régime générique
                GroupeTrimAAcquerir = 0
                ' Same summing for the quarters still to acquire.
                If Not MonGroupe.QuestionTrimAAcquerirSynthese Is Nothing Then ' si le regroupement de regime a une question trimestre à acquérir synthèse

                    For Each MonRegime As Regimes In monCalculateur.ArrayListeRegimes

                        If MonRegime.GroupeID = MonGroupe.Code Then

                            If Not MonRegime.QuestionTrimAAcquerirSynthese Is Nothing Then ' si le régime  a une question trim à acquerir synthèse

                                If monCalculateur.ReponsesAuxQuestions.ContainsKey(MonRegime.QuestionTrimAAcquerirSynthese.CodeQuestion) AndAlso _
                                                                                             IsNumeric(monCalculateur.ReponsesAuxQuestions(MonRegime.QuestionTrimAAcquerirSynthese.CodeQuestion).Libelle) Then

                                    GroupeTrimAAcquerir += CInt(monCalculateur.ReponsesAuxQuestions(MonRegime.QuestionTrimAAcquerirSynthese.CodeQuestion).Libelle)

                                End If
                            End If
                        End If
                    Next

                    ' Mise à jour de la question trim à acquérir synthese du regrouplement de régimes générique 

                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(MonGroupe.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(MonGroupe.QuestionTrimAAcquerirSynthese.CodeQuestion)
                    End If
                    MaReponse = New Reponse(MonGroupe.QuestionTrimAAcquerirSynthese.CodeQuestion, Communs.ClientEnCours.Code, NumEtude, GroupeTrimAAcquerir, "", Now, "", False, Nothing)
                    MaReponse.modifie = True
                    monCalculateur.ReponsesAuxQuestions.Add(MonGroupe.QuestionTrimAAcquerirSynthese.CodeQuestion, MaReponse)

                End If

                'Mise à jour de la question trim équivalents du groupe régime générique
                GroupeTrimEquivalents = 0
                ' Equivalent quarters are summed the same way, except for group Reg_PL.
                If Not MonGroupe.QuestionTrimEquivalents Is Nothing Then ' si le regroupement de regime a une question trimestres équivalents

                    ' le Groupe du SSI n'est alimenté que par les trimestres équivalents du RSI comme ils sont équivalents aux rétraites acquises sur tous les régimes génériques (cf STF)
                    For Each MonRegime As Regimes In monCalculateur.ArrayListeRegimes

                        If MonRegime.GroupeID = MonGroupe.Code Then

                            If Not MonRegime.QuestionTrimEquivalents Is Nothing Then ' si le régime  a une question trimestres équivalents

                                If monCalculateur.ReponsesAuxQuestions.ContainsKey(MonRegime.QuestionTrimEquivalents.CodeQuestion) AndAlso _
                                                                                             IsNumeric(monCalculateur.ReponsesAuxQuestions(MonRegime.QuestionTrimEquivalents.CodeQuestion).Libelle) Then

                                    GroupeTrimEquivalents += CInt(monCalculateur.ReponsesAuxQuestions(MonRegime.QuestionTrimEquivalents.CodeQuestion).Libelle)
                                    ' For Reg_PL the sum stops at the first scheme, in
                                    ' ArrayListeRegimes order, with a positive count. Schemes
                                    ' holding 0, 12 and 5 give 12 for Reg_PL and 17 for any other
                                    ' group.
                                    If MonGroupe.Code = "Reg_PL" AndAlso GroupeTrimEquivalents > 0 Then
                                        Exit For
                                    End If

                                End If
                            End If
                        End If
                    Next

                    ' on met a  jour la reponse a la question trim équivalents annee en cours sur l'ecran du regrouplement de régimes générique 

                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(MonGroupe.QuestionTrimEquivalents.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(MonGroupe.QuestionTrimEquivalents.CodeQuestion)
                    End If
                    MaReponse = New Reponse(MonGroupe.QuestionTrimEquivalents.CodeQuestion, Communs.ClientEnCours.Code, NumEtude, GroupeTrimEquivalents, "", Now, "", False, Nothing)
                    MaReponse.modifie = True
                    monCalculateur.ReponsesAuxQuestions.Add(MonGroupe.QuestionTrimEquivalents.CodeQuestion, MaReponse)
                End If

                ' When requested, this control's assimilated quarters are added to a per-group
                ' answer (1491, 1490 or 1492, chosen by group code); other groups record nothing.
                If memorisationTrimestresAssimiles Then
                    'Mise a jour du Traces des trimestres équivalents du groupe Générique
                    'Seul les groupes génériques sont concerné
                    'Le groupe SSI est rempli avec le groupe RSI
                    If MonGroupe.Code = "Reg_PL" Then
                        ZendaTro.Dordabex.Fonctions.AjouteEntierAUneReponse(Dordabex.Communs.monCalculateur, 1491, TrimestresAssimiles, False, Dordabex.Communs.ClientEnCours.Code, NumEtude, True) ' enregistrement trimestres équivalents retroactifs du RSI

                    ElseIf MonGroupe.Code = "Reg_Aligné" Then
                        ZendaTro.Dordabex.Fonctions.AjouteEntierAUneReponse(Dordabex.Communs.monCalculateur, 1490, TrimestresAssimiles, False, Dordabex.Communs.ClientEnCours.Code, NumEtude, True) ' enregistrement trimestres équivalents retroactifs du ERAGT

                    ElseIf MonGroupe.Code = "Reg_MSA" Then

                        ZendaTro.Dordabex.Fonctions.AjouteEntierAUneReponse(Dordabex.Communs.monCalculateur, 1492, TrimestresAssimiles, False, Dordabex.Communs.ClientEnCours.Code, NumEtude, True) ' enregistrement trimestres équivalents retroactifs du REC MSA victime du proportionnel
                    End If

                End If

            End If

            ' maDataTable is ByRef, so the caller's index table is replaced by one rebuilt from
            ' the updated Hashtable.
            maDataTable = creetableIndex(maHashTable)
            ' The flag is cleared only when every step before it succeeded.
            _Modifié = False

        Catch ex As Exception
            ' Any failure is logged and swallowed. The steps after the failing one are skipped,
            ' and the dirty flag keeps its value.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "CarrierePeriode.mettreAJourHT", Nothing)
        End Try
    End Sub


    '-------------------------------------------------------------------------
    Private Sub ajouterPeriode(Optional ByVal RedimmensionneEcran As Boolean = True)
        '-------------------------------------------------------------------------
        Dim UneCarriere As New ucCarrieresPeriodesElement(Me, _leRegime, _typeCarriere, _LibelleOption1, _typeOption1, _LibelleOption2, _typeOption2, _LibelleOption3, _typeOption3, _couleurFond, _couleurPolice)

        ' Bounds, help texts and the constructor arguments all come from this control's current
        ' fields, so later changes to those fields do not reach this row.
        UneCarriere.AnneeMiniCarriere = _annneMiniCarriere
        UneCarriere.AnneeMaxiCarriere = _annneMaxiCarriere
        UneCarriere.AideTrimCotises = _aideTrimCotises
        UneCarriere.AideTrimAssimiles = _aideTrimAssimiles
        UneCarriere.AideTrimEquivalents = _aideTrimEquivalents
        UneCarriere.AideTrimTotaux = _aideTrimTotaux
        UneCarriere.AideRevenus = _aideRevenus
        UneCarriere.AideOption1 = _aideOption1
        UneCarriere.AideOption2 = _aideOption2
        UneCarriere.AideOption3 = _aideOption3
        ' Called only after all the properties above are assigned.
        UneCarriere.RaffraichirControle()
        '--------------------------------------------------------
        UneCarriere.Name = "Element" & _NbElements
        _NbElements += 1
        ' The row goes into the panel for display and into _ListeElements for layout and saving;
        ' the two must stay in step.
        pnlConteneur.Controls.Add(UneCarriere)
        _ListeElements.Add(UneCarriere)
        ' Temporary position; the restack below sets the real one from the list order.
        UneCarriere.Location = New System.Drawing.Point(0, 0)
        ' The caller's flag decides whether the host screen's controls are shifted by the added
        ' height.
        RedimmenssionnerCarrierePeriode(RedimmensionneEcran)
        Modifié = True

        ' Focus moves to the new row's start-year box.
        UneCarriere.tbDate1.Focus()
    End Sub

    '-------------------------------------------------------------------------
    Public Sub SupprimerPeriode(ByVal ElementASupprimer As ucCarrieresPeriodesElement)
        '-------------------------------------------------------------------------
        _ListeElements.Remove(ElementASupprimer)
        ' Disposing the row control also takes it out of pnlConteneur, so only the list removal is
        ' done by hand.
        ElementASupprimer.Dispose()
        ' Restacks the remaining rows and moves the host screen's controls below up by the lost
        ' height.
        Call RedimmenssionnerCarrierePeriode()
        Modifié = True
        ' Needs the control to have a parent; the parent is repainted so the freed area is
        ' redrawn.
        Me.Parent.Invalidate()
    End Sub

    '-------------------------------------------------------------------------
    Public Sub RedimmenssionnerCarrierePeriode(Optional ByVal RedimmensionneEcran As Boolean = True)
        '-------------------------------------------------------------------------
        Dim LocY As Integer = 0
        ' Rows are stacked with no gap, in list order, each starting where the previous one ends.
        For Each MonControle As ucCarrieresPeriodesElement In _ListeElements
            MonControle.Location = New Drawing.Point(0, LocY)
            LocY += MonControle.Size.Height
        Next
        ' The height before resizing is kept so RedimmensionnerEcran can move the screen by the
        ' difference.
        Dim HauteurEnregistree As Integer = Me.Size.Height
        ' 30 pixels below the rows leave room for the add button, unless a future career without
        ' stored period dropped that band, e.g. three rows of 40 pixels give a height of 150.
        Me.Size = New Size(Me.Width, LocY + If(_sansBandeBouton, 0, 30))

        ' The panel sits at (1,1) and is 2 pixels smaller, leaving a 1-pixel margin on every side.
        pnlConteneur.Size = New Size(Me.Width - 2, Me.Height - 2)
        ' The button is centred horizontally and sits at the bottom of the panel, e.g. a 340-pixel
        ' panel and the 140-pixel button give x = 100.
        btnAjouterPeriode.Location = New System.Drawing.Point((pnlConteneur.Width - btnAjouterPeriode.Width) / 2,
                                                pnlConteneur.Height - btnAjouterPeriode.Height)

        If RedimmensionneEcran Then
            RedimmensionnerEcran(HauteurEnregistree)
        End If

    End Sub

    '-------------------------------------------------------------------------
    Public Sub RedimmensionnerEcran(ByVal HauteurOrigine As Integer)
        '-------------------------------------------------------------------------
        If _monEcran IsNot Nothing Then
            Dim Controle As Control
            ' A sibling is moved when its top is below this control's top and it overlaps
            ' horizontally, meaning it covers the left edge, covers the right edge or lies within
            ' the width. This control itself is never moved, since its top is not below its own.
            For Each Controle In _monEcran.Controls

                'Décale tous les controles qui sont sous celui
                If Controle.Location.Y > Me.Location.Y And (Controle.Location.X <= Me.Location.X And Controle.Location.X + Controle.Size.Width >= Me.Location.X _
                            Or Controle.Location.X <= Me.Location.X + Me.Size.Width And Controle.Location.X + Controle.Size.Width >= Me.Location.X + Me.Size.Width _
                            Or Controle.Location.X >= Me.Location.X And Controle.Location.X + Controle.Size.Width <= Me.Location.X + Me.Size.Width) Then

                    ' Moves the sibling by the change in height, e.g. a change from 150 to 190
                    ' moves it down 40, and a change from 190 to 150 moves it up 40.
                    Controle.Location = New System.Drawing.Point(Controle.Location.X, Controle.Location.Y - HauteurOrigine + Me.Size.Height)

                End If
            Next

        End If
    End Sub

    '-------------------------------------------------------------------------
    Public Sub ReinitialiseDonnees(Optional ByRef ALRegimes As ArrayList = Nothing)
        '-------------------------------------------------------------------------
        ' on  supprimer de la ny toutes les réponses aux questions de carrièeres

        Try
            ' Without a scheme, nothing is removed.
            If Not _leRegime Is Nothing Then

                ' Tries every start year from 1940 to 2200 with the key format used by
                ' mettreAJourHT, for the current study; periods of this scheme starting outside
                ' that range stay in htCarrieres.
                For i = 1940 To 2200

                    If monCalculateur.htCarrieres.ContainsKey(Dordabex.Communs.ClientEnCours.Code & ":::" & Me.LeRegime.Code & ":::" & i & ":::" & Dordabex.Communs.EtudeCourante.Numero) Then
                        monCalculateur.htCarrieres.Remove(Dordabex.Communs.ClientEnCours.Code & ":::" & Me.LeRegime.Code & ":::" & i & ":::" & Dordabex.Communs.EtudeCourante.Numero)
                    End If

                Next

                ' Only the scheme's own quarter answers are removed; the SAM and group answers are
                ' kept.
                If Not _leRegime.QuestionTrimAcquisSynthese Is Nothing Then
                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_leRegime.QuestionTrimAcquisSynthese.CodeQuestion)
                    End If
                End If
                If Not _leRegime.QuestionTrimAAcquerirSynthese Is Nothing Then
                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_leRegime.QuestionTrimAAcquerirSynthese.CodeQuestion)
                    End If
                End If
                If Not _leRegime.QuestionTrimEquivalents Is Nothing Then
                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(_leRegime.QuestionTrimEquivalents.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_leRegime.QuestionTrimEquivalents.CodeQuestion)
                    End If
                End If
                ' The scheme is removed from the caller's list. For RG, ORGANIC, AVA and SA_MSA,
                ' the LURA scheme is removed as well.
                If Not ALRegimes Is Nothing Then
                    Dim EnleverlaRegime As Boolean = False
                    For Each MonRegime As Regimes In ALRegimes
                        If MonRegime.Code = _leRegime.Code Then
                            If MonRegime.Code = "RG" OrElse MonRegime.Code = "ORGANIC" OrElse MonRegime.Code = "AVA" OrElse MonRegime.Code = "SA_MSA" Then
                                EnleverlaRegime = True
                            End If
                            ' Exit For right after Remove leaves the loop before the enumeration
                            ' continues over the changed list.
                            ALRegimes.Remove(MonRegime)
                            Exit For
                        End If
                    Next
                    If EnleverlaRegime Then
                        For Each MonRegime As Regimes In ALRegimes
                            If MonRegime.Code = "LURA" Then
                                ALRegimes.Remove(MonRegime)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a partial removal can remain.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucCarrierePeriodes.ReinitialiseDonnees", Nothing)
        End Try
    End Sub

    '-------------------------------------------------------------------------
    Public Sub SupprimeToutesCarrieresCarGrise()
        '-------------------------------------------------------------------------
        ' ON VIENT JUSTE SUPPRIMER DES CARRIERES CAR ZERO NIVEAU n'est pas à 15 anns

        Try

            ' Acquired careers lose all their rows and get one blank row; future careers keep
            ' their rows but have every field emptied.
            If Me.TypeCarriere = ZendaTro.DorvoTor.etypeCarriere.Passée Then

                For Each MonControl As Control In New ArrayList(pnlConteneur.Controls)
                    ' Rows are recognised by their full type name, so other panel controls, such
                    ' as the add button, are skipped.
                    If MonControl.GetType.ToString = "Dordabex.ucCarrieresPeriodesElement" Then
                        SupprimerPeriode(DirectCast(MonControl, ucCarrieresPeriodesElement))
                    End If
                Next
                ' The blank row is added through ajouterPeriode, which also restacks and shifts
                ' the host screen.
                ajouterPeriode()
            Else 'mis le 24/09/2015 pour le cas des régimes avenir (le bouton ajouter période n'apparait pas sur ces régimes  il faut donc  vider tout ce qui reste de l'ecran
                For Each MonControl As Control In pnlConteneur.Controls


                    If MonControl.GetType.ToString = "Dordabex.ucCarrieresPeriodesElement" Then
                        With DirectCast(MonControl, ucCarrieresPeriodesElement)
                            .txtTrimAssimilés.Text = String.Empty
                            .txtTrimCotises.Text = String.Empty
                            .txtTrimEquivalents.Text = String.Empty
                            .tbDate1.Text = String.Empty
                            .tbDate2.Text = String.Empty
                            .tbRevenus.Text = String.Empty
                            .tbTrimestres.Text = String.Empty
                            ' The end-date handler is run so the row reacts to the cleared values
                            ' as it would to a manual edit.
                            .tbDate2_LostFocus(Nothing, Nothing)
                        End With

                    End If
                Next

            End If

            ' Marked as changed so callers see the rows as edited since the last write-back.
            _Modifié = True


        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucCarrierePeriodes.SupprimeToutesCarrieresCarGrise", Nothing)
        End Try
    End Sub

    '-------------------------------------------------------------------------
    Private Sub btnAjouterPeriode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAjouterPeriode.Click
        '-------------------------------------------------------------------------
        ajouterPeriode()
        ' The parent is repainted so the area covered or uncovered by the taller control is
        ' redrawn.
        Me.Parent.Invalidate()
    End Sub

    '-------------------------------------------------------------------------
    Private Sub ucCarrierePeriodes_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        '-------------------------------------------------------------------------

    End Sub

End Class
