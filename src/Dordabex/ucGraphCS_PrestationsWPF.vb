Imports DevExpress.Xpf.Charts
Imports DevExpress.XtraCharts
Imports ZendaTro.Welvovo.Core

''' <summary>
''' WinForms user control that hosts a WPF chart and fills its 16 stacked-bar series from the public
''' ListeDePoints_* lists. Series 0-3 hold the self-employed (TNS) RO1-RO4 values, 4-7 the salaried
''' RO values, 8-11 the TNS PF values and 12-15 the salaried PF values. Callers fill the lists and
''' set the scalar properties, then call DessinerGraphiqueCS, which recomputes, styles and redraws
''' the whole chart.
''' </summary>
Public Class ucGraphCS_PrestationsWPF

    Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub

#Region "Elements du control"

    ''' <summary>
    ''' Stays Nothing until the Load handler assigns the chart from the hosted WPF control. Because
    ''' it is WithEvents, OnCustomDrawSeriesPoint is attached only from that assignment on. Any
    ''' member that touches it before Load throws unless it checks for Nothing first.
    ''' </summary>
    Public WithEvents chartCtrl As DevExpress.Xpf.Charts.ChartControl 'contrôle WPF qui va être placé sur l'élément Host Forms

    ''' <summary>
    ''' Raw, unscaled amounts, one entry per company-structure column. Index i of every list is read
    ''' as column i by CalculerCourbes. The eight RO/PF pairs map one-to-one onto the eight stacked
    ''' series of each status.
    ''' </summary>
    Private _listeDePoints_RO1 As List(Of Double)
    Private _listeDePoints_RO2 As List(Of Double)
    Private _listeDePoints_RO3 As List(Of Double)
    Private _listeDePoints_RO4 As List(Of Double)
    Private _listeDePoints_PF1 As List(Of Double)
    Private _listeDePoints_PF2 As List(Of Double)
    Private _listeDePoints_PF3 As List(Of Double)
    Private _listeDePoints_PF4 As List(Of Double)

    ''' <summary>
    ''' Same layout as the lists above, for the optimised situation. These are read only while
    ''' GraphiquePhase2 is True.
    ''' </summary>
    Private _listeDePoints_RO1_Phase2 As List(Of Double)
    Private _listeDePoints_RO2_Phase2 As List(Of Double)
    Private _listeDePoints_RO3_Phase2 As List(Of Double)
    Private _listeDePoints_RO4_Phase2 As List(Of Double)
    Private _listeDePoints_PF1_Phase2 As List(Of Double)
    Private _listeDePoints_PF2_Phase2 As List(Of Double)
    Private _listeDePoints_PF3_Phase2 As List(Of Double)
    Private _listeDePoints_PF4_Phase2 As List(Of Double)

    ''' <summary>
    ''' Creates the list on first access, so callers can Add to it at once and it never returns
    ''' Nothing. Being ReadOnly, the list can be emptied or refilled but not replaced. The same
    ''' pattern repeats for every ListeDePoints_* property below.
    ''' </summary>
    Public ReadOnly Property ListeDePoints_RO1 As List(Of Double)
        Get
            If (_listeDePoints_RO1 Is Nothing) Then
                _listeDePoints_RO1 = New List(Of Double)
            End If
            Return _listeDePoints_RO1
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_RO2 As List(Of Double)
        Get
            If (_listeDePoints_RO2 Is Nothing) Then
                _listeDePoints_RO2 = New List(Of Double)
            End If
            Return _listeDePoints_RO2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_RO3 As List(Of Double)
        Get
            If (_listeDePoints_RO3 Is Nothing) Then
                _listeDePoints_RO3 = New List(Of Double)
            End If
            Return _listeDePoints_RO3
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_RO4 As List(Of Double)
        Get
            If (_listeDePoints_RO4 Is Nothing) Then
                _listeDePoints_RO4 = New List(Of Double)
            End If
            Return _listeDePoints_RO4
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF1 As List(Of Double)
        Get
            If (_listeDePoints_PF1 Is Nothing) Then
                _listeDePoints_PF1 = New List(Of Double)
            End If
            Return _listeDePoints_PF1
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF2 As List(Of Double)
        Get
            If (_listeDePoints_PF2 Is Nothing) Then
                _listeDePoints_PF2 = New List(Of Double)
            End If
            Return _listeDePoints_PF2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF3 As List(Of Double)
        Get
            If (_listeDePoints_PF3 Is Nothing) Then
                _listeDePoints_PF3 = New List(Of Double)
            End If
            Return _listeDePoints_PF3
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF4 As List(Of Double)
        Get
            If (_listeDePoints_PF4 Is Nothing) Then
                _listeDePoints_PF4 = New List(Of Double)
            End If
            Return _listeDePoints_PF4
        End Get
    End Property

    ''' <summary>
    ''' The Phase2 lists are created lazily like the others. They stay empty and unused unless
    ''' GraphiquePhase2 is set before drawing.
    ''' </summary>
    Public ReadOnly Property ListeDePoints_RO1_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_RO1_Phase2 Is Nothing) Then
                _listeDePoints_RO1_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_RO1_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_RO2_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_RO2_Phase2 Is Nothing) Then
                _listeDePoints_RO2_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_RO2_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_RO3_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_RO3_Phase2 Is Nothing) Then
                _listeDePoints_RO3_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_RO3_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_RO4_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_RO4_Phase2 Is Nothing) Then
                _listeDePoints_RO4_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_RO4_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF1_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_PF1_Phase2 Is Nothing) Then
                _listeDePoints_PF1_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_PF1_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF2_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_PF2_Phase2 Is Nothing) Then
                _listeDePoints_PF2_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_PF2_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF3_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_PF3_Phase2 Is Nothing) Then
                _listeDePoints_PF3_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_PF3_Phase2
        End Get
    End Property
    Public ReadOnly Property ListeDePoints_PF4_Phase2 As List(Of Double)
        Get
            If (_listeDePoints_PF4_Phase2 Is Nothing) Then
                _listeDePoints_PF4_Phase2 = New List(Of Double)
            End If
            Return _listeDePoints_PF4_Phase2
        End Get
    End Property
    ''' <summary>
    ''' Must hold at least 16 names, one per series index, because InitialiserElementsGraphique
    ''' assigns ListeLibellesSeries(0) through (15) with no count check. A shorter list or Nothing
    ''' throws during drawing.
    ''' </summary>
    Public ListeLibellesSeries As List(Of String)

    ''' <summary>
    ''' Returns False and ignores assignments until the Load handler has created chartCtrl.
    ''' </summary>
    Public Property LegendeVisible As Boolean
        'Permet de recuperer ou de modifier l'attribut Visible de la legende du graphique
        Get
            If Not chartCtrl Is Nothing Then
                ' Reads the WPF IsVisible value rather than Visibility. It can therefore report
                ' False while the chart isn't rendered, even after True was assigned.
                Return chartCtrl.Legend.IsVisible
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not chartCtrl Is Nothing Then
                If value = True Then
                    chartCtrl.Legend.Visibility = Windows.Visibility.Visible
                Else
                    ' Hidden, unlike Collapsed, keeps the legend's layout space. Toggling the
                    ' legend therefore doesn't resize the diagram.
                    chartCtrl.Legend.Visibility = Windows.Visibility.Hidden
                End If
            End If
        End Set
    End Property

    Public Property Titre As String
        'Permet de recuperer ou de modifier l'attribut Content du 1er Titre (i.e. le principal) du graphique
        Get
            If Not chartCtrl Is Nothing Then
                ' Assumes the chart's XAML defines at least one title. An empty Titles collection
                ' makes index 0 throw.
                Return chartCtrl.Titles(0).Content.ToString
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            If Not chartCtrl Is Nothing Then
                chartCtrl.Titles(0).Content = value
            End If
        End Set
    End Property

#End Region

#Region "Attributs Specifiques"

    ''' <summary>
    ''' Divisor applied to every raw amount before plotting. A value of 1 labels amounts in €, 1000
    ''' labels them in k€, and other values leave the unit in the per-benefit title empty. A value
    ''' of zero makes the CInt conversions in CalculerCourbes throw, and that method's catch logs
    ''' the error.
    ''' </summary>
    Public Property CoefficientEchelle As Integer = 1000
    ''' <summary>
    ''' Raw current amount in the same unit as the point lists. It positions the constant line and
    ''' is the baseline for the relative labels on UcGraphCS1/2. A negative value hides the line.
    ''' </summary>
    Public Property PrestationsActuelles As Double
    ''' <summary>
    ''' Zero-based index of the current structure. It is read with a +1 offset into the 15-entry
    ''' label array, so only 0 to 13 are valid. A higher value throws inside CalculerCourbes before
    ''' any series list is rebuilt.
    ''' </summary>
    Public Property IndexPrestationsActuelles As Integer
    ''' <summary>
    ''' Written by CalculerCourbes and read by OnCustomDrawSeriesPoint to recognise the
    ''' current-situation column by its argument text.
    ''' </summary>
    Private Property ArgumentActuel As String
    ''' <summary>
    ''' Only the exact string "TNS" sends the optimised chart's first column to the self-employed
    ''' series. Any other value sends it to the salaried series.
    ''' </summary>
    Public Property StatutActuel As String

#Region "Listes de points"

    ''' <summary>
    ''' One SeriesPoint list per chart series, rebuilt from scratch on every CalculerCourbes call.
    ''' For any argument only one status carries the real value; its twin list gets a 0.0 point.
    ''' This keeps all 16 series the same length and aligned by index.
    ''' </summary>
    Private listSalarie_RO1 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO1 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO3 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO3 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO4 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO4 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF1 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF1 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF3 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF3 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF4 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF4 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    ''' <summary>
    ''' Recreated by CalculerCourbes but never filled in this class.
    ''' </summary>
    Private listPrestationsActuelles As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO1_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO1_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO2_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO2_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO3_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO3_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_RO4_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_RO4_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF1_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF1_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF2_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF2_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF3_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF3_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    Private listSalarie_PF4_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Private listTNS_PF4_Phase2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)

    ''' <summary>
    ''' Labels for the secondary X axis, in groups of NbPrestationsAffichees per column. They are
    ''' copied only when there are enough of them for the displayed columns, plus one extra column
    ''' in phase 2.
    ''' </summary>
    Public Property LibellesSecondaires As List(Of String)
    Private Property LibellesAxeSecondaire As List(Of String)
    ''' <summary>
    ''' Number of columns chosen in the synthesis view, or that view's maximum when nothing is
    ''' chosen. The secondary-axis label layout uses it as well.
    ''' </summary>
    Private _nbColonnesAffichees As Integer
    ''' <summary>
    ''' Switches every step to the *_Phase2 lists. It also forces column 0 (the current situation)
    ''' into the chart and shows its bars half-transparent.
    ''' </summary>
    Public Property GraphiquePhase2 As Boolean

#End Region
    ''' <summary>
    ''' Series with offset 1, 2 or 3 inside each group of four are shown only when this count
    ''' exceeds the offset, so values 1 to 4 are meaningful. It also sizes the palette and the
    ''' secondary-label groups. Zero breaks the label layout.
    ''' </summary>
    Public Property NbPrestationsAffichees As Integer = 3


#End Region

#Region "Evenements"

    ''' <summary>
    ''' The WPF chart exists only after this runs. Earlier calls to DessinerGraphiqueCS have no
    ''' chartCtrl to work on, while the property accessors and the resize handler skip their chart
    ''' work.
    ''' </summary>
    Private Sub ucGraphCS_PrestationsWPF_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Le graphique WPF est créé et inséré au sein du contrôle ElementHost
        Dim graphCS As New ucGraphCS_PrestationWPF()
        ElementHost1.Child = graphCS
        chartCtrl = graphCS.chartCtrl
    End Sub

    Private Sub ucGraphCS_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Re-runs the bar-width and secondary-label layout whenever the host resizes, without
        ' recomputing the data.
        AjusterAffichageTailleEcran()
    End Sub

    Private Sub ucGraphCS_PrestationsWPF_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Replays the series animation each time the control becomes visible.
            chartCtrl.Animate()
        End If
    End Sub

#End Region

#Region "Methodes 'Graphiques' de l'Etat Des Lieux"

#Region "Calculer les courbes du graphique CS"

    ''' <summary>
    ''' Turns the raw lists into per-status SeriesPoint lists. Columns are selected, each value is
    ''' scaled and floored, and every column is routed to the TNS or salaried series by its index.
    ''' Errors are logged and swallowed here, so DessinerGraphiqueCS goes on with whatever lists
    ''' exist.
    ''' </summary>
    Private Sub CalculerCourbes()

        ' Declared outside the column loop, so they keep their values between iterations. When one
        ' list is shorter than ListeDePoints_RO1, that series reuses the previous column's value,
        ' or 0 for the first column drawn.
        Dim temp_RO1, temp_RO2, temp_RO3, temp_RO4 As Double
        Dim temp_PF1, temp_PF2, temp_PF3, temp_PF4 As Double

        Dim temp_RO1_2, temp_RO2_2, temp_RO3_2, temp_RO4_2 As Double
        Dim temp_PF1_2, temp_PF2_2, temp_PF3_2, temp_PF4_2 As Double

        Try

            ' Entry i labels column i. Entry 0 is a placeholder overwritten just below with the
            ' current structure's label.
            Dim listeLibelles As String() = {String.Empty, "EI/EURL/SCEA/EARL IR", "EI à l'IS", "EURL IS", "EULARL IS", "Gérant maj.(SARL IS)",
                 "Gérant maj.(SELARL IS)", "Gerant min. (SARL IS)", "SA", "EIRL/SCEA/EARL IS", "SCEA IS", "SCEA IR", "GAEC IR", "EARL IR", "EARL IS"}

            Dim listeLibellesAxeSecondaire As String() = {String.Empty, "EI ou EURL/EULARL/EIRL/SCEA/EARL/GAEC à l'IR", "Entreprise Individuelle à l'IS", "EURL à l'IS", "EULARL à l'IS",
                "Gérant majoritaire (SARL à l'IS)", "Gérant majoritaire (SELARL à l'IS)", "Gérant minoritaire ou égalitaire (IS)",
                 "PDG de S.A. ou SAS ou SASU ou SELAS ou SELAFA", "EIRL ou SCEA ou EARL ou GAEC (IS)", "SCEA à l'IS", "SCEA à l'IR",
                 "GAEC à l'IR", "SCEA EARL à l'IR", "SCEA EARL ou GAEC à l'IS"}

            ' Example: IndexPrestationsActuelles = 4 gives entry 5, "Gérant maj.(SARL IS)". Column
            ' 0 is then labelled "Gérant maj.(SARL IS) (situation actuelle)".
            ArgumentActuel = listeLibelles(IndexPrestationsActuelles + 1)
            listeLibelles.SetValue(ArgumentActuel + " (situation actuelle)", 0)
            listeLibellesAxeSecondaire.SetValue(ArgumentActuel + " (situation actuelle)", 0)

            listSalarie_RO1 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_RO1 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_RO2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_RO2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_RO3 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_RO3 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_RO4 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_RO4 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_PF1 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_PF1 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_PF2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_PF2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_PF3 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_PF3 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listSalarie_PF4 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
            listTNS_PF4 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            listPrestationsActuelles = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()


            If GraphiquePhase2 Then
                listSalarie_RO1_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_RO1_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_RO2_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_RO2_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_RO3_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_RO3_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_RO4_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_RO4_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_PF1_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_PF1_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_PF2_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_PF2_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_PF3_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_PF3_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

                listSalarie_PF4_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()
                listTNS_PF4_Phase2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)()

            End If

            'Gerer l'affichage des colones choisies par l'utilisateur
            If Communs.Communs.FenetrePrincipale.UcSyntheseCS1.ColonnesAAfficher.Count = 0 Then
                ' An empty selection counts as all columns, which matches the loop condition below
                ' that draws every column in that case.
                _nbColonnesAffichees = Communs.Communs.FenetrePrincipale.UcSyntheseCS1.NbMaxColonnes
            Else
                _nbColonnesAffichees = Communs.Communs.FenetrePrincipale.UcSyntheseCS1.ColonnesAAfficher.Count
            End If

            ' Phase 2 adds the current-situation column, so one more group of secondary labels is
            ' needed.
            Dim indiceLibellesSecondaires As Integer = 0
            If GraphiquePhase2 Then
                indiceLibellesSecondaires = 1
            End If
            ' Example: 4 displayed columns in phase 2 with 3 benefits need (4 + 1) * 3 = 15
            ' labels. With fewer, LibellesAxeSecondaire is set to Nothing and the secondary axis
            ' gets no labels.
            If Not LibellesSecondaires Is Nothing AndAlso LibellesSecondaires.Count >= (_nbColonnesAffichees + indiceLibellesSecondaires) * Me.NbPrestationsAffichees Then
                LibellesAxeSecondaire = LibellesSecondaires.GetRange(0, (_nbColonnesAffichees + indiceLibellesSecondaires) * Me.NbPrestationsAffichees)
            Else
                LibellesAxeSecondaire = Nothing
            End If


            ' The length of ListeDePoints_RO1 alone decides how many columns are scanned. The
            ' other lists are read only where they are long enough.
            For i = 0 To ListeDePoints_RO1.Count - 1
                ' Outside phase 2, column 0 can pass this test but the Case 0 branch below adds
                ' nothing for it. In practice column 0 is plotted only in phase 2.
                If Communs.Communs.FenetrePrincipale.UcSyntheseCS1.ColonnesAAfficher.Contains(i) OrElse (GraphiquePhase2 AndAlso i = 0) OrElse Communs.Communs.FenetrePrincipale.UcSyntheseCS1.ColonnesAAfficher.Count = 0 Then	'On affiche la 1ere colonne si elle existe ET si elle a ete selectionnee
                    If ListeDePoints_RO1.Count > i Then
                        ' The value is scaled, rounded by CInt (banker's rounding) and floored at
                        ' 0.01. With a coefficient of 1000: 12499 gives 12, 2500 gives 2, and 400
                        ' or any negative value gives 0.01. That 0.01 floor is the marker
                        ' OnCustomDrawSeriesPoint uses to blank a label.
                        temp_RO1 = Math.Max(CInt(ListeDePoints_RO1(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_RO2.Count > i Then
                        temp_RO2 = Math.Max(CInt(ListeDePoints_RO2(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_RO3.Count > i Then
                        temp_RO3 = Math.Max(CInt(ListeDePoints_RO3(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_RO4.Count > i Then
                        temp_RO4 = Math.Max(CInt(ListeDePoints_RO4(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_PF1.Count > i Then
                        temp_PF1 = Math.Max(CInt(ListeDePoints_PF1(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_PF2.Count > i Then
                        temp_PF2 = Math.Max(CInt(ListeDePoints_PF2(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_PF3.Count > i Then
                        temp_PF3 = Math.Max(CInt(ListeDePoints_PF3(i) / CoefficientEchelle), 0.01)
                    End If

                    If ListeDePoints_PF4.Count > i Then
                        temp_PF4 = Math.Max(CInt(ListeDePoints_PF4(i) / CoefficientEchelle), 0.01)
                    End If

                    ' The phase-2 temporaries are computed only in phase 2. Otherwise they stay 0
                    ' and the insert methods ignore them.
                    If GraphiquePhase2 Then
                        If ListeDePoints_RO1_Phase2.Count > i Then
                            temp_RO1_2 = Math.Max(CInt(ListeDePoints_RO1_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_RO2_Phase2.Count > i Then
                            temp_RO2_2 = Math.Max(CInt(ListeDePoints_RO2_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_RO3_Phase2.Count > i Then
                            temp_RO3_2 = Math.Max(CInt(ListeDePoints_RO3_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_RO4_Phase2.Count > i Then
                            temp_RO4_2 = Math.Max(CInt(ListeDePoints_RO4_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_PF1_Phase2.Count > i Then
                            temp_PF1_2 = Math.Max(CInt(ListeDePoints_PF1_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_PF2_Phase2.Count > i Then
                            temp_PF2_2 = Math.Max(CInt(ListeDePoints_PF2_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_PF3_Phase2.Count > i Then
                            temp_PF3_2 = Math.Max(CInt(ListeDePoints_PF3_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                        If ListeDePoints_PF4_Phase2.Count > i Then
                            temp_PF4_2 = Math.Max(CInt(ListeDePoints_PF4_Phase2(i) / CoefficientEchelle), 0.01)
                        End If

                    End If

                    ' The column index alone decides the status. Columns 1-6, 9 and 12-14 go to
                    ' the TNS series; 7, 8, 10, 11 go to the salaried series. Index 15 or more has
                    ' no label and throws, which stops the remaining columns.
                    Select Case i
                        Case 0
                            If GraphiquePhase2 Then
                                ' Column 0 is the current situation, so its status comes from
                                ' StatutActuel rather than from its index.
                                If StatutActuel = "TNS" Then
                                    InsererValeursListesTNS(listeLibelles(i), temp_RO1, temp_RO2, temp_RO3, temp_RO4, temp_PF1, temp_PF2, temp_PF3, temp_PF4, temp_RO1_2, temp_RO2_2, temp_RO3_2, temp_RO4_2, temp_PF1_2, temp_PF2_2, temp_PF3_2, temp_PF4_2)
                                Else
                                    InsererValeursListesSalarie(listeLibelles(i), temp_RO1, temp_RO2, temp_RO3, temp_RO4, temp_PF1, temp_PF2, temp_PF3, temp_PF4, temp_RO1_2, temp_RO2_2, temp_RO3_2, temp_RO4_2, temp_PF1_2, temp_PF2_2, temp_PF3_2, temp_PF4_2)
                                End If
                            End If
                        Case 1, 2, 3, 4, 5, 6, 9, 12, 13, 14
                            InsererValeursListesTNS(listeLibelles(i), temp_RO1, temp_RO2, temp_RO3, temp_RO4, temp_PF1, temp_PF2, temp_PF3, temp_PF4, temp_RO1_2, temp_RO2_2, temp_RO3_2, temp_RO4_2, temp_PF1_2, temp_PF2_2, temp_PF3_2, temp_PF4_2)
                        Case Else
                            InsererValeursListesSalarie(listeLibelles(i), temp_RO1, temp_RO2, temp_RO3, temp_RO4, temp_PF1, temp_PF2, temp_PF3, temp_PF4, temp_RO1_2, temp_RO2_2, temp_RO3_2, temp_RO4_2, temp_PF1_2, temp_PF2_2, temp_PF3_2, temp_PF4_2)
                    End Select

                End If

            Next

        Catch ex As Exception
            ' A failure leaves the lists partly filled, or unchanged if it happens before they are
            ' recreated. The caller still draws them.
            LoggingManager.LogException(ex, "ucGraphCS_Prestations.CalculerCourbes")
        End Try

    End Sub

    ''' <summary>
    ''' Appends one argument to all eight TNS lists with its values and to the eight salaried lists
    ''' with 0.0. This keeps point i of every series on the same argument. OnCustomDrawSeriesPoint
    ''' relies on that when it sums series 0 and 4 by index.
    ''' </summary>
    Private Sub InsererValeursListesTNS(label As String, y_RO1 As Double, y_RO2 As Double, y_RO3 As Double, y_RO4 As Double, y_PF1 As Double, y_PF2 As Double, y_PF3 As Double, y_PF4 As Double,
                               y_RO1_2 As Double, y_RO2_2 As Double, y_RO3_2 As Double, y_RO4_2 As Double, y_PF1_2 As Double, y_PF2_2 As Double, y_PF3_2 As Double, y_PF4_2 As Double)

        listTNS_RO1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO1))
        listTNS_RO2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO2))
        listTNS_RO3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO3))
        listTNS_RO4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO4))
        listTNS_PF1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF1))
        listTNS_PF2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF2))
        listTNS_PF3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF3))
        listTNS_PF4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF4))

        listSalarie_RO1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_RO2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_RO3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_RO4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_PF1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_PF2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_PF3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listSalarie_PF4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))

        ' The Phase2 lists exist only when CalculerCourbes recreated them under the same flag.
        ' This branch must stay in step with that condition.
        If GraphiquePhase2 Then

            listTNS_RO1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO1_2))
            listTNS_RO2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO2_2))
            listTNS_RO3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO3_2))
            listTNS_RO4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO4_2))
            listTNS_PF1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF1_2))
            listTNS_PF2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF2_2))
            listTNS_PF3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF3_2))
            listTNS_PF4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF4_2))

            listSalarie_RO1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_RO2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_RO3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_RO4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_PF1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_PF2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_PF3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listSalarie_PF4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))

        End If
    End Sub
    ''' <summary>
    ''' Mirror of InsererValeursListesTNS: the real values go to the salaried lists and 0.0 to the
    ''' TNS lists, keeping the same one-point-per-argument alignment.
    ''' </summary>
    Private Sub InsererValeursListesSalarie(label As String, y_RO1 As Double, y_RO2 As Double, y_RO3 As Double, y_RO4 As Double, y_PF1 As Double, y_PF2 As Double, y_PF3 As Double, y_PF4 As Double,
                                   y_RO1_2 As Double, y_RO2_2 As Double, y_RO3_2 As Double, y_RO4_2 As Double, y_PF1_2 As Double, y_PF2_2 As Double, y_PF3_2 As Double, y_PF4_2 As Double)

        listSalarie_RO1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO1))
        listSalarie_RO2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO2))
        listSalarie_RO3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO3))
        listSalarie_RO4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO4))

        listSalarie_PF1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF1))
        listSalarie_PF2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF2))
        listSalarie_PF3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF3))
        listSalarie_PF4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF4))

        listTNS_RO1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_RO2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_RO3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_RO4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_PF1.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_PF2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_PF3.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        listTNS_PF4.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))

        If GraphiquePhase2 Then
            listSalarie_RO1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO1_2))
            listSalarie_RO2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO2_2))
            listSalarie_RO3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO3_2))
            listSalarie_RO4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_RO4_2))

            listSalarie_PF1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF1_2))
            listSalarie_PF2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF2_2))
            listSalarie_PF3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF3_2))
            listSalarie_PF4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, y_PF4_2))

            listTNS_RO1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listTNS_RO2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listTNS_RO3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listTNS_RO4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))

            listTNS_PF1_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listTNS_PF2_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listTNS_PF3_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
            listTNS_PF4_Phase2.Add(New DevExpress.Xpf.Charts.SeriesPoint(label, 0.0))
        End If

    End Sub

#End Region

#Region "Parametre le graphique"

    ''' <summary>
    ''' Resets series visibility, the palette, the title and the series names from the current
    ''' properties. It runs on every draw, so series hidden by the "no data" check of a previous
    ''' draw are shown again.
    ''' </summary>
    Private Sub InitialiserElementsGraphique()
        Dim cp As New CustomPalette()
        ' The first series of each group of four is always shown. These are RO1/PF1 for each
        ' status.
        chartCtrl.Diagram.Series(0).Visible = True
        chartCtrl.Diagram.Series(4).Visible = True
        chartCtrl.Diagram.Series(8).Visible = True
        chartCtrl.Diagram.Series(12).Visible = True

        ' Example: NbPrestationsAffichees = 2 shows offsets 0 and 1 of each group and hides
        ' offsets 2 and 3.
        chartCtrl.Diagram.Series(1).Visible = NbPrestationsAffichees > 1
        chartCtrl.Diagram.Series(2).Visible = NbPrestationsAffichees > 2
        chartCtrl.Diagram.Series(3).Visible = NbPrestationsAffichees > 3

        chartCtrl.Diagram.Series(5).Visible = NbPrestationsAffichees > 1
        chartCtrl.Diagram.Series(6).Visible = NbPrestationsAffichees > 2
        chartCtrl.Diagram.Series(7).Visible = NbPrestationsAffichees > 3

        chartCtrl.Diagram.Series(9).Visible = NbPrestationsAffichees > 1
        chartCtrl.Diagram.Series(10).Visible = NbPrestationsAffichees > 2
        chartCtrl.Diagram.Series(11).Visible = NbPrestationsAffichees > 3

        chartCtrl.Diagram.Series(13).Visible = NbPrestationsAffichees > 1
        chartCtrl.Diagram.Series(14).Visible = NbPrestationsAffichees > 2
        chartCtrl.Diagram.Series(15).Visible = NbPrestationsAffichees > 3

        ' The palette is built as N entries of the first colour, N of the second and 2N of the
        ' third. With N = 3 that makes 12 entries.
        For i = 1 To NbPrestationsAffichees
            cp.Colors.Add(Windows.Media.ColorConverter.ConvertFromString("#FFCCD004"))
        Next

        For i = 1 To NbPrestationsAffichees
            cp.Colors.Add(Windows.Media.ColorConverter.ConvertFromString("#FF92918B"))
        Next

        For i = 1 To NbPrestationsAffichees * 2
            cp.Colors.Add(Windows.Media.ColorConverter.ConvertFromString("#FFFA8F00"))
        Next

        ' The two income charts use a flat-glass model on the first series of each group and drop
        ' the secondary X axis. Their bars are labelled by OnCustomDrawSeriesPoint instead.
        If Me.Name = "UcGraphCS1" OrElse Me.Name = "UcGraphCS2" Then
            Dim fgm As New FlatGlassBar2DModel()
            DirectCast(chartCtrl.Diagram.Series(0), BarSideBySideStackedSeries2D).Model = fgm
            DirectCast(chartCtrl.Diagram.Series(4), BarSideBySideStackedSeries2D).Model = fgm
            DirectCast(chartCtrl.Diagram.Series(8), BarSideBySideStackedSeries2D).Model = fgm
            DirectCast(chartCtrl.Diagram.Series(12), BarSideBySideStackedSeries2D).Model = fgm
            ' Index 3 is removed before index 2 so that both indices still point at the original
            ' entries. With N = 3, the sequence A,A,A,B,B,B,C… becomes A,A,B,B,C…, dropping one
            ' entry of each of the first two colours.
            cp.Colors.RemoveAt(3)
            cp.Colors.RemoveAt(2)
            ' Once cleared, the secondary axis is gone for this control.
            ' AjusterAffichageTailleEcran and the label layout then find no secondary axis to
            ' label.
            If Not DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX Is Nothing Then
                DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX.Clear()
            End If
            ' Negative left and bottom indents pull the legend toward the diagram.
            chartCtrl.Legend.IndentFromDiagram = New Windows.Thickness(-20, 0, 0, -20)
        End If
        chartCtrl.Palette = cp
        ' The two income charts get fixed k€ titles whatever CoefficientEchelle is. Every other
        ' instance builds its title from its name and unit.
        If Me.Name = "UcGraphCS1" Then
            chartCtrl.Titles(0).Content = "Revenu disponible (en k€) : situation actuelle"
        ElseIf Me.Name = "UcGraphCS2" Then
            chartCtrl.Titles(0).Content = "Revenu disponible (en k€) : situation optimisée"
        Else
            Dim titreAffichage As String = String.Empty
            Dim unite As String = String.Empty
            ' Any coefficient other than 1 or 1000 leaves the unit out of the title.
            If CoefficientEchelle = 1 Then
                unite = "(en €)"
            ElseIf CoefficientEchelle = 1000 Then
                unite = "(en k€)"
            End If

            ' Reads the number after the 21-character prefix "UcGraphCS_Prestations". Example:
            ' "UcGraphCS_Prestations7" gives 7, "Décès en rente". A name without a numeric suffix
            ' throws here, which aborts DessinerGraphiqueCS before any points are added. Numbers
            ' outside 1-10 leave the title text empty.
            Select Case CInt(Me.Name.Substring(21))
                Case 1, 5
                    titreAffichage = "Indemnités Journalières"
                Case 2, 6
                    titreAffichage = "Invalidité"
                Case 3, 7
                    titreAffichage = "Décès en rente"
                Case 4, 8
                    titreAffichage = "Retraite"
                Case 9, 10
                    titreAffichage = "Décès en capital"
            End Select

            If GraphiquePhase2 Then
                chartCtrl.Titles(0).Content = String.Format("{0} : situation optimisée {1}", titreAffichage, unite)
            Else
                chartCtrl.Titles(0).Content = String.Format("{0} : situation actuelle {1}", titreAffichage, unite)
            End If
        End If
        ' Series names come by index from ListeLibellesSeries, so their order must follow the
        ' series layout described on the class.
        For k = 0 To 15 'Appliquer les libelles sur chaque serie de points
            chartCtrl.Diagram.Series(k).DisplayName = ListeLibellesSeries(k)
        Next
        For k = 0 To 15 'Activer la visibilite de tous les labels (selon la visibilite différée dans le code XAML)
            chartCtrl.Diagram.Series(k).LabelsVisibility = True
        Next
    End Sub

    ''' <summary>
    ''' Public entry point; it runs only after Load has created chartCtrl. The order matters: the
    ''' data are recomputed, then visibility and palette are reset, then the points are replaced.
    ''' The constant line and the empty-chart check come next, and the layout is fitted last.
    ''' </summary>
    Public Sub DessinerGraphiqueCS()

        Try

            'On recalcule les points
            CalculerCourbes()

            'On parametre le graphique (sa palette notamment)
            InitialiserElementsGraphique()

            ' Points from the previous draw are removed first, because AddRange appends.
            For k = 0 To 15
                chartCtrl.Diagram.Series(k).Points.Clear()
            Next

            'Ajoute les elements au graphique
            If GraphiquePhase2 Then
                ' Only one situation is drawn per control. The phase-2 lists replace the
                ' current-situation lists entirely rather than being added beside them.
                chartCtrl.Diagram.Series(0).Points.AddRange(listTNS_RO1_Phase2.ToArray())
                chartCtrl.Diagram.Series(1).Points.AddRange(listTNS_RO2_Phase2.ToArray())
                chartCtrl.Diagram.Series(2).Points.AddRange(listTNS_RO3_Phase2.ToArray())
                chartCtrl.Diagram.Series(3).Points.AddRange(listTNS_RO4_Phase2.ToArray())

                chartCtrl.Diagram.Series(4).Points.AddRange(listSalarie_RO1_Phase2.ToArray())
                chartCtrl.Diagram.Series(5).Points.AddRange(listSalarie_RO2_Phase2.ToArray())
                chartCtrl.Diagram.Series(6).Points.AddRange(listSalarie_RO3_Phase2.ToArray())
                chartCtrl.Diagram.Series(7).Points.AddRange(listSalarie_RO4_Phase2.ToArray())

                chartCtrl.Diagram.Series(8).Points.AddRange(listTNS_PF1_Phase2.ToArray())
                chartCtrl.Diagram.Series(9).Points.AddRange(listTNS_PF2_Phase2.ToArray())
                chartCtrl.Diagram.Series(10).Points.AddRange(listTNS_PF3_Phase2.ToArray())
                chartCtrl.Diagram.Series(11).Points.AddRange(listTNS_PF4_Phase2.ToArray())

                chartCtrl.Diagram.Series(12).Points.AddRange(listSalarie_PF1_Phase2.ToArray())
                chartCtrl.Diagram.Series(13).Points.AddRange(listSalarie_PF2_Phase2.ToArray())
                chartCtrl.Diagram.Series(14).Points.AddRange(listSalarie_PF3_Phase2.ToArray())
                chartCtrl.Diagram.Series(15).Points.AddRange(listSalarie_PF4_Phase2.ToArray())

            Else

                ' The list-to-series mapping here must match the series layout and the palette
                ' order built in InitialiserElementsGraphique.
                chartCtrl.Diagram.Series(0).Points.AddRange(listTNS_RO1.ToArray())
                chartCtrl.Diagram.Series(1).Points.AddRange(listTNS_RO2.ToArray())
                chartCtrl.Diagram.Series(2).Points.AddRange(listTNS_RO3.ToArray())
                chartCtrl.Diagram.Series(3).Points.AddRange(listTNS_RO4.ToArray())

                chartCtrl.Diagram.Series(4).Points.AddRange(listSalarie_RO1.ToArray())
                chartCtrl.Diagram.Series(5).Points.AddRange(listSalarie_RO2.ToArray())
                chartCtrl.Diagram.Series(6).Points.AddRange(listSalarie_RO3.ToArray())
                chartCtrl.Diagram.Series(7).Points.AddRange(listSalarie_RO4.ToArray())

                chartCtrl.Diagram.Series(8).Points.AddRange(listTNS_PF1.ToArray())
                chartCtrl.Diagram.Series(9).Points.AddRange(listTNS_PF2.ToArray())
                chartCtrl.Diagram.Series(10).Points.AddRange(listTNS_PF3.ToArray())
                chartCtrl.Diagram.Series(11).Points.AddRange(listTNS_PF4.ToArray())

                chartCtrl.Diagram.Series(12).Points.AddRange(listSalarie_PF1.ToArray())
                chartCtrl.Diagram.Series(13).Points.AddRange(listSalarie_PF2.ToArray())
                chartCtrl.Diagram.Series(14).Points.AddRange(listSalarie_PF3.ToArray())
                chartCtrl.Diagram.Series(15).Points.AddRange(listSalarie_PF4.ToArray())
            End If

            If PrestationsActuelles >= 0 Then
                DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Visible = True
                ' When the current amount lies above the axis maximum, the line is pinned at the
                ' top of the axis with its title below it so the title stays inside the plot.
                ' Example: axis maximum 80, PrestationsActuelles 95000, coefficient 1000 gives 95
                ' > 80, so the line sits at 80 while its title still reads 95.
                If DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ActualWholeRange.ActualMaxValueInternal < PrestationsActuelles / CoefficientEchelle Then
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Value = CType(DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ActualWholeRange.ActualMaxValueInternal, Double)
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Title.ShowBelowLine = True
                Else
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Value = CType(PrestationsActuelles / CoefficientEchelle, Double)
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Title.ShowBelowLine = False
                End If
                ' ToString("0") rounds to a whole number. Example: 38600 with a coefficient of
                ' 1000 prints "39 k€".
                Dim prestationsAffiche As String = (PrestationsActuelles / CoefficientEchelle).ToString("0")
                Dim unite As String
                If CoefficientEchelle = 1 Then
                    unite = "€"
                Else
                    unite = "k€"
                End If
                DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Title.Content = String.Format("Revenu actuel : {0} {1}", prestationsAffiche, unite)
            Else
                ' A negative PrestationsActuelles is the signal to hide the current-income line.
                DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY.ConstantLinesInFront(0).Visible = False
            End If

            'Cacher les courbes sans donnees
            If CDbl(DirectCast(chartCtrl.Diagram, XYDiagram2D).ActualAxisY.ActualWholeRange.ActualMaxValue) <= 0.02 Then
                ' A chart whose axis tops out at 0.02 or less is treated as holding only 0.01
                ' floors or zero padding, and every series is hidden. The next draw makes them
                ' visible again through InitialiserElementsGraphique.
                For k = 0 To 15
                    chartCtrl.Diagram.Series(k).Visible = False
                Next
            End If

            ' Applied after the points are in place so that the bar width and secondary labels
            ' match the new column count.
            AjusterAffichageTailleEcran()

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphCS_Prestations.DessinerGraphiqueCS")
        End Try

    End Sub
    ''' <summary>
    ''' Fits title size, bar width and the secondary-axis labels to the control's current size. It
    ''' is also called on every resize, so it skips its chart work until the Load handler has
    ''' assigned chartCtrl.
    ''' </summary>
    Private Sub AjusterAffichageTailleEcran()
        'gTrackbar doit etre considere comme une proportion de la largeur des barres a chaque tranche annuelle (barres accolees = 1, et donc 0.05 = espacement de 10%)
        Dim coefficientEspacement As Double = 0.7
        If Not chartCtrl Is Nothing Then
            ' The 300-pixel height threshold also sets the secondary-label font further down.
            If Me.Height < 300 Then
                chartCtrl.Titles(0).FontSize = 14
            Else
                chartCtrl.Titles(0).FontSize = 21
            End If

            ' This named group gets narrower bars as the control widens (0.7, 0.6, then 0.4 above
            ' 1000 px). Example: width 800 gives 0.6 here and 0.8 for every other instance.
            If Me.Name = "UcGraphCS1" OrElse Me.Name = "UcGraphCS_Prestations4" OrElse Me.Name = "UcGraphCS_Prestations9" OrElse
                   Me.Name = "UcGraphCS2" OrElse Me.Name = "UcGraphCS_Prestations8" OrElse Me.Name = "UcGraphCS_Prestations10" Then
                If Me.Width > 1000 Then
                    coefficientEspacement = 0.4
                ElseIf Me.Width > 600 Then
                    coefficientEspacement = 0.6
                Else
                    coefficientEspacement = 0.7
                End If
            Else
                ' Other instances keep wider bars: 0.8 up to 1000 px and 0.7 beyond.
                If Me.Width > 1000 Then
                    coefficientEspacement = 0.7
                ElseIf Me.Width > 600 Then
                    coefficientEspacement = 0.8
                Else
                    coefficientEspacement = 0.8
                End If
            End If
            ' The coefficient is the bar width as a fraction of each argument's slot.
            AjusterAffichageNombreFormes(coefficientEspacement)

            'Parametrer l'axe secondaire X
            If Not DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX Is Nothing AndAlso DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX.Count > 0 Then
                ' Labels from the previous layout are cleared before being recomputed, so repeated
                ' resizes don't pile up duplicates.
                DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX(0).CustomLabels.Clear()
            End If

            If Not LibellesAxeSecondaire Is Nothing AndAlso LibellesAxeSecondaire.Count > 0 Then
                ' Uses secondary axis 0. Instances whose secondary axes were cleared by
                ' InitialiserElementsGraphique have no such axis.
                If Me.Height < 300 Then
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX(0).Label.FontSize = 8
                Else
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX(0).Label.FontSize = 12
                End If

                ' Starting offset of the first label, chosen from the number of columns. For
                ' counts outside 1-7 it stays 0, and the spacing formulas below still give evenly
                ' spaced groups.
                Dim positionActuelle As Double = 0

                'Lorsque le nb de colonnes est un multiple de 3, cela affecte la position des charts labels  sur l'axe secondaire (et notamment le 1er chart label supp.)
                'On corrige donc cette position selon le nb de colonnes presentes (un certain coeff en plus, eg, pour 10 colonnes, 2 charts labels sont generes au hasard dans la meme case de l'axe primaire -->il est pas possible de les dissocier) 
                'De plus, plus le nombre de colonnes est important (a quelques multiples de 3 pres), plus la taille de la fleche sur l'axe primaire est grande --> pour corriger le desequilibre entre la fleche et la position de l'axe secondaire
                Dim nbColonnesEquivalentes As Integer = _nbColonnesAffichees
                ' In phase 2 the current-situation column is drawn too, so it counts as one more
                ' column.
                If GraphiquePhase2 Then
                    nbColonnesEquivalentes += 1
                End If

                Select Case nbColonnesEquivalentes
                    Case 1
                        positionActuelle = 0.3
                    Case 2
                        positionActuelle = 0.2
                    Case 3
                        positionActuelle = 0.15
                    Case 4
                        positionActuelle = 0.12
                    Case 5
                        positionActuelle = 0.1
                    Case 6
                        positionActuelle = 0.09
                    Case 7
                        positionActuelle = 0.07
                        ' Subtracted after the 8 or 12 point size was set above, giving 6 or 10
                        ' when seven columns are shown.
                        DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX(0).Label.FontSize -= 2
                End Select

                ' Gap between consecutive labels of one column's group. Example: 3 columns and 3
                ' benefits give 2 / 3 * (1/4 - 0.15) ≈ 0.0667.
                Dim espacementEntreLabels As Double = 2 / NbPrestationsAffichees * (1 / (nbColonnesEquivalentes + 1) - positionActuelle)
                ' Extra gap added when a new group starts. For that example, 2 * 0.15 - 1/4 =
                ' 0.05. A full group then advances by N * gap + extra, which works out to exactly
                ' 1 / (columns + 1): 3 * 0.0667 + 0.05 = 0.25.
                Dim espacementSuppplementaire As Double = 2 * positionActuelle - 1 / (nbColonnesEquivalentes + 1)

                ' The first label is moved half a gap to the right. In the example it lands at
                ' 0.15 + 0.0333 ≈ 0.183, and the next group starts at 0.433.
                positionActuelle = positionActuelle + espacementEntreLabels / 2

                DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX(0).CustomLabels.Add(New CustomAxisLabel(positionActuelle, LibellesAxeSecondaire(0)))

                ' Labels are placed strictly in list order, so LibellesSecondaires must list, for
                ' each column, its NbPrestationsAffichees labels together.
                For j = 1 To LibellesAxeSecondaire.Count - 1
                    Dim libelle As String = LibellesAxeSecondaire(j)
                    ' Every NbPrestationsAffichees-th label starts a new column group. Example:
                    ' with 3 benefits, labels 3, 6, 9… get the extra gap.
                    If j Mod NbPrestationsAffichees = 0 Then 'On est arrive a un nouveau compte-rendu client
                        positionActuelle += espacementEntreLabels + espacementSuppplementaire
                    Else
                        positionActuelle += espacementEntreLabels
                    End If
                    DirectCast(chartCtrl.Diagram, XYDiagram2D).SecondaryAxesX(0).CustomLabels.Add(New CustomAxisLabel(positionActuelle, libelle))
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies one bar width to all 16 series. Each is cast to BarSideBySideStackedSeries2D, so any
    ''' series of another type in the chart XAML throws here.
    ''' </summary>
    Public Sub AjusterAffichageNombreFormes(coefficient As Double)

        Dim sideBySideFullStackedBar3DView0 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(0), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView1 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(1), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView2 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(2), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView3 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(3), BarSideBySideStackedSeries2D)

        Dim sideBySideFullStackedBar3DView4 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(4), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView5 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(5), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView6 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(6), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView7 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(7), BarSideBySideStackedSeries2D)

        Dim sideBySideFullStackedBar3DView8 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(8), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView9 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(9), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView10 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(10), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView11 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(11), BarSideBySideStackedSeries2D)

        Dim sideBySideFullStackedBar3DView12 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(12), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView13 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(13), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView14 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(14), BarSideBySideStackedSeries2D)
        Dim sideBySideFullStackedBar3DView15 As BarSideBySideStackedSeries2D = DirectCast(chartCtrl.Diagram.Series(15), BarSideBySideStackedSeries2D)

        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView8, coefficient)  ' pour ajuster la taille du secondaire apres ajustement du principal....

        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView9, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView10, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView11, coefficient)

        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView12, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView13, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView14, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView15, coefficient)

        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView0, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView1, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView2, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView3, coefficient)

        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView4, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView5, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView6, coefficient)
        AjusterAffichageSideBySideStackedBar3D(sideBySideFullStackedBar3DView7, coefficient)

    End Sub

    ''' <summary>
    ''' BarWidth is a fraction of the argument slot. Example: 0.4 leaves 60 % of each slot as
    ''' spacing.
    ''' </summary>
    Private Sub AjusterAffichageSideBySideStackedBar3D(view As BarSideBySideStackedSeries2D, coeff As Double)
        view.BarWidth = coeff
    End Sub

    ''' <summary>
    ''' Sets each point's label text as it is drawn and, in phase 2, fades column 0. The text
    ''' depends on the control's name and on the 0.01 floor written by CalculerCourbes.
    ''' </summary>
    Private Sub OnCustomDrawSeriesPoint(sender As Object, e As DevExpress.Xpf.Charts.CustomDrawSeriesPointEventArgs) Handles chartCtrl.CustomDrawSeriesPoint
        Dim prefAffichage As String = String.Empty
        Dim valeur As Double
        ' The unit follows CoefficientEchelle: 1 gives €, any other value keeps k€.
        Dim strUnite As String = "k€"
        If CoefficientEchelle = 1 Then
            strUnite = "€"
        End If

        ' On the two income charts every visible series shows the same figure for a given column.
        ' That figure is the column's total in series 0 plus series 4, one of which is always 0 by
        ' construction.
        If Me.Name = "UcGraphCS1" OrElse Me.Name = "UcGraphCS2" Then  'Pour le cale salaire, soustraire la derniere valeur (situation actuelle)
            If e.Series.LabelsVisibility Then
                ' The index of the point within its own series matches the same argument in series
                ' 0 and 4, because all series receive one point per argument in the same order.
                Dim i As Integer = e.Series.Points.IndexOf(e.SeriesPoint)
                ' If series 0 or 4 has no point at this index, valeur stays 0 and the label reads
                ' "0".
                If chartCtrl.Diagram.Series(0).Points.Count > i AndAlso chartCtrl.Diagram.Series(4).Points.Count > i Then
                    'On ne fait le calcul qu'une seule fois et on n'affiche pas pour les colonnes vides ...
                    If Not String.IsNullOrEmpty(ArgumentActuel) AndAlso e.SeriesPoint.Argument.Contains(ArgumentActuel) Then
                        ' Contains also matches the "(situation actuelle)" label of column 0. That
                        ' column, and any column whose label equals ArgumentActuel, shows its
                        ' absolute total.
                        valeur = chartCtrl.Diagram.Series(0).Points(i).Value + chartCtrl.Diagram.Series(4).Points(i).Value
                    Else
                        ' Other columns show the difference from the current income. Example:
                        ' totals 0 + 42 with PrestationsActuelles 38000 and a coefficient of 1000
                        ' give 42 - 38 = 4, shown as "+4 k€". A negative result carries its own
                        ' minus sign.
                        valeur = chartCtrl.Diagram.Series(0).Points(i).Value + chartCtrl.Diagram.Series(4).Points(i).Value - PrestationsActuelles / CoefficientEchelle
                        If valeur > 0 Then
                            prefAffichage = "+"
                        End If
                    End If
                End If
                e.LabelText = String.Format("{0}{1} {2}", prefAffichage, valeur.ToString("0"), strUnite)
            End If
        Else
            If e.Series.LabelsVisibility Then
                valeur = e.SeriesPoint.Value
                ' Exactly 0.01 is the floor written for zero or negative amounts, so those bars
                ' get no label. A rounded value of 0 can never be confused with it because CInt
                ' returns integers.
                If valeur <> 0.01 Then
                    e.LabelText = String.Format("{0}{1} {2}", prefAffichage, valeur.ToString("0"), strUnite)
                Else
                    e.LabelText = String.Empty
                End If
            End If
        End If
        ' In phase 2, index 0 is the current-situation column forced into the chart. Its bars are
        ' drawn at half opacity to set them apart from the optimised ones.
        If GraphiquePhase2 Then
            If e.Series.Points.IndexOf(e.SeriesPoint) = 0 Then
                ' Only the alpha changes: 128 out of 255, with the series' own RGB kept.
                e.DrawOptions.Color = Windows.Media.Color.FromArgb(128, e.DrawOptions.Color.R, e.DrawOptions.Color.G, e.DrawOptions.Color.B)
            End If
        End If
    End Sub

#End Region

#End Region

End Class
