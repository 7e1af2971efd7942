Imports DevExpress.Xpf.Charts
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Hosts a DevExpress WPF bar chart inside a Windows Forms control and turns up to four lists of
''' amounts into its series. On Load it builds either the stacked or the side-by-side XAML chart,
''' depending on IsStackedBar, and keeps that chart's ChartControl in chartCtrl. The title, legend
''' and series-name properties read and write that ChartControl. Callers fill ListeDePoints, and
''' optionally the other lists, with XAxisLabels, then call DessinerGraphique. It validates and
''' configures the series, divides amounts by CoefficientEchelle into point lists, loads them and
''' sizes the bars. Labels and tooltips multiply values back by the same coefficient, and showing or
''' resizing the control re-fits bar widths and the title font.
''' </summary>
Public Class ucGraphWPF_Histo

#Region "Propriétés"

    ''' <summary>
    ''' Assigned in Load from the XAML chart. Because it is declared WithEvents, that assignment is
    ''' what hooks OnCustomDrawSeriesPoint. While it is still Nothing, the title, legend and
    ''' series-name properties do nothing on write and return a default on read.
    ''' </summary>
    Public WithEvents chartCtrl As DevExpress.Xpf.Charts.ChartControl
    ''' <summary>
    ''' Gates the fourth list: its emptiness check and the visibility of the series at index 2 apply
    ''' only when this is True.
    ''' </summary>
    Public Property EnPhase2 As Boolean
    Private _listeDePoints As List(Of Double)
    ''' <summary>
    ''' Created on first read, so a caller can Add to it directly. The checks elsewhere use the
    ''' backing field, so the field stays Nothing until the property is read.
    ''' </summary>
    Public ReadOnly Property ListeDePoints As List(Of Double)
        Get
            If _listeDePoints Is Nothing Then _listeDePoints = New List(Of Double)
            Return _listeDePoints
        End Get
    End Property
    Private _listeDePoints2 As List(Of Double)
    ''' <summary>
    ''' Reading this property is enough to make series 2 count as present, because the field stops
    ''' being Nothing. If nothing is then added, the empty list fails the check in
    ''' InitialiserElementsGraphique.
    ''' </summary>
    Public ReadOnly Property ListeDePoints2 As List(Of Double)
        Get
            If _listeDePoints2 Is Nothing Then _listeDePoints2 = New List(Of Double)
            Return _listeDePoints2
        End Get
    End Property
    Private _listeDePoints3 As List(Of Double)
    Public ReadOnly Property ListeDePoints3 As List(Of Double)
        Get
            If _listeDePoints3 Is Nothing Then _listeDePoints3 = New List(Of Double)
            Return _listeDePoints3
        End Get
    End Property
    Private _listeDePoints4 As List(Of Double)
    Public ReadOnly Property ListeDePoints4 As List(Of Double)
        Get
            If _listeDePoints4 Is Nothing Then _listeDePoints4 = New List(Of Double)
            Return _listeDePoints4
        End Get
    End Property
    ''' <summary>
    ''' Point lists rebuilt by CalculerCourbes from the raw lists; values here are already divided
    ''' by CoefficientEchelle.
    ''' </summary>
    Protected list1 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Protected list2 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Protected list3 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Protected list4 As List(Of DevExpress.Xpf.Charts.SeriesPoint)
    Public Property ModeleGraphique As DevExpress.Xpf.Charts.Bar2DModel
    Public Property PaletteCouleurs As List(Of String)
    Public Property UneCouleurParBarre As Boolean
    ''' <summary>
    ''' Divisor applied to every amount before charting, and multiplier applied when labels and
    ''' tooltips display them. Only 1 (euros) and 1000 (thousands) also set an axis label pattern.
    ''' </summary>
    Public Property CoefficientEchelle As Integer = 1000
    ''' <summary>
    ''' When True, CalculerCourbes tracks the range of the plotted values and
    ''' MettreGraphiqueAEchelle sets the Y axis bounds from it.
    ''' </summary>
    Public Property OptimiserEchelle As Boolean = False
    Public Property AbscisseEnZero As Boolean
    Public Property XAxisLabels As List(Of String)
    Public Property YAxisLabel As String
    ''' <summary>
    ''' Read only in Load, so it must be set before the control loads; changing it later does not
    ''' swap the chart.
    ''' </summary>
    Public Property IsStackedBar As Boolean = True
    ''' <summary>
    ''' Reads IsVisible but writes Visibility. Hidden keeps the legend's layout space in WPF rather
    ''' than collapsing it.
    ''' </summary>
    Public Property LegendeVisible As Boolean
        Get
            Return chartCtrl IsNot Nothing AndAlso chartCtrl.Legend.IsVisible
        End Get
        Set(value As Boolean)
            If chartCtrl IsNot Nothing Then
                If value Then
                    chartCtrl.Legend.Visibility = System.Windows.Visibility.Visible
                Else
                    chartCtrl.Legend.Visibility = System.Windows.Visibility.Hidden
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' True places the legend at the top inside the diagram area; False moves it above the plot,
    ''' outside it.
    ''' </summary>
    Public Property LegendeDansLeGraphique As Boolean
        Get
            Return (chartCtrl IsNot Nothing AndAlso chartCtrl.Legend.VerticalPosition = VerticalPosition.Top)
        End Get
        Set(value As Boolean)
            If chartCtrl IsNot Nothing Then
                If value Then
                    chartCtrl.Legend.VerticalPosition = VerticalPosition.Top
                Else
                    chartCtrl.Legend.VerticalPosition = VerticalPosition.TopOutside
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Assumes the chart defines at least one title; Item(0) throws otherwise.
    ''' </summary>
    Public Property Titre As String
        Get
            If chartCtrl Is Nothing Then
                Return String.Empty
            End If
            Return chartCtrl.Titles.Item(0).Content.ToString
        End Get
        Set(value As String)
            If chartCtrl IsNot Nothing Then
                chartCtrl.Titles.Item(0).Content = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Series indices 0 to 3 are fixed positions in the chart, so these four properties need that
    ''' many series to exist.
    ''' </summary>
    Public Property TitreSerie1 As String
        Get
            Dim paleResu As String = String.Empty
            If chartCtrl IsNot Nothing Then
                paleResu = chartCtrl.Diagram.Series.Item(0).DisplayName
            End If
            Return paleResu
        End Get
        Set(value As String)
            If chartCtrl IsNot Nothing Then
                chartCtrl.Diagram.Series.Item(0).DisplayName = value
            End If
        End Set
    End Property
    Public Property TitreSerie2 As String
        Get
            Dim paleResu As String = String.Empty
            If chartCtrl IsNot Nothing Then
                paleResu = chartCtrl.Diagram.Series.Item(1).DisplayName
            End If
            Return paleResu
        End Get
        Set(value As String)
            If chartCtrl IsNot Nothing Then
                chartCtrl.Diagram.Series.Item(1).DisplayName = value
            End If
        End Set
    End Property
    Public Property TitreSerie3 As String
        Get
            Dim paleResu As String = String.Empty
            If chartCtrl IsNot Nothing Then
                paleResu = chartCtrl.Diagram.Series.Item(2).DisplayName
            End If
            Return paleResu
        End Get
        Set(value As String)
            If chartCtrl IsNot Nothing Then
                chartCtrl.Diagram.Series.Item(2).DisplayName = value
            End If
        End Set
    End Property
    Public Property TitreSerie4 As String
        Get
            Dim paleResu As String = String.Empty
            If chartCtrl IsNot Nothing Then
                paleResu = chartCtrl.Diagram.Series.Item(3).DisplayName
            End If
            Return paleResu
        End Get
        Set(value As String)
            If chartCtrl IsNot Nothing Then
                chartCtrl.Diagram.Series.Item(3).DisplayName = value
            End If
        End Set
    End Property

    Public ctrlWPF As System.Windows.FrameworkElement
#End Region

#Region "Constructeurs & fonctions à la construction"

    ''' <summary>
    ''' Both XAML variants expose a chartCtrl field, so the same tooltip handler is attached to
    ''' whichever variant is built. The chart appears only once it becomes the ElementHost child.
    ''' </summary>
    Protected Overridable Sub ucGraphWPF_Histo_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If IsStackedBar Then
            ctrlWPF = New ucGraphWPF_Histo_Xaml()
            AddHandler DirectCast(ctrlWPF, ucGraphWPF_Histo_Xaml).chartCtrl.ToolTipController.ToolTipOpening, AddressOf ChartToolTipController_ToolTipOpening
            chartCtrl = DirectCast(ctrlWPF, ucGraphWPF_Histo_Xaml).chartCtrl
        Else
            ctrlWPF = New ucGraphWPF_Histo_SideBySide_Xaml()
            AddHandler DirectCast(ctrlWPF, ucGraphWPF_Histo_SideBySide_Xaml).chartCtrl.ToolTipController.ToolTipOpening, AddressOf ChartToolTipController_ToolTipOpening
            chartCtrl = DirectCast(ctrlWPF, ucGraphWPF_Histo_SideBySide_Xaml).chartCtrl
        End If
        ElementHost1.Child = ctrlWPF
    End Sub
    Private Sub ucGraphWPF_Histo_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' Replays the chart animation each time the control is shown. DoEvents lets pending layout
        ' messages run, so the size used for fitting is current.
        If Me.Visible AndAlso chartCtrl IsNot Nothing Then
            chartCtrl.Animate()
            System.Windows.Forms.Application.DoEvents()
            AjusterAffichageTailleEcran()
        End If
    End Sub

    Private Sub ucGraphWPF_Histo_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        ' Skipped while hidden; the VisibleChanged handler fits the layout when the control
        ' appears.
        If Me.Visible Then
            AjusterAffichageTailleEcran()
        End If
    End Sub

#End Region

#Region "Fonctions publiques"

    ''' <summary>
    ''' Permet de dessiner le graphique apres avoir charger ListeDePoints
    ''' </summary>
    Public Sub DessinerGraphique()
        ' Order matters: series are configured before points are built, points must exist before
        ' loading, and bar fitting reads list1's count. Any exception that reaches this handler
        ' hides the whole control. InitialiserElementsGraphique and CalculerCourbes catch and log
        ' their own errors, so those errors do not reach here and the later steps still run.
        Try
            InitialiserElementsGraphique()
            CalculerCourbes()
            ChargerDonneesSeries()
            AjusterAffichageTailleEcran()
        Catch ex As Exception
            Me.Visible = False
            LoggingManager.LogException(ex, "ucGraphWPF_Histo.DessinerGraphique", LoggingManager.eTypeLogApplication.Standard)
        End Try
    End Sub

#End Region

#Region "Fonctions spécialisées"

    ''' <summary>
    ''' Charger les donnees dans classe derivees
    ''' </summary>
    Protected Overridable Sub CalculerCourbes()
        Dim ValY As Double
        Dim ValY2 As Double
        Dim ValY3 As Double
        Dim ValY4 As Double
        ' The minimum starts at Double.MaxValue so the first point replaces it. The maximum starts
        ' at 0, so it never falls below 0.
        Dim valeurMiniY As Double = Double.MaxValue
        Dim valeurMaxiY As Double

        ' A series is built only when its list exists and has points. The loop indexes that list
        ' and XAxisLabels by the same i, so they must be at least as long as ListeDePoints.
        ' Otherwise the out-of-range error is logged and the remaining points are dropped.
        Dim serie2EstPleine, serie3EstPleine, serie4EstPleine As Boolean

        Try
            ' Initialiser les listes
            list1 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)
            list2 = Nothing
            If _listeDePoints2 IsNot Nothing AndAlso _listeDePoints2.Count > 0 Then
                list2 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)
                serie2EstPleine = True
            End If
            If _listeDePoints3 IsNot Nothing AndAlso _listeDePoints3.Count > 0 Then
                list3 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)
                serie3EstPleine = True
            End If
            If _listeDePoints4 IsNot Nothing AndAlso _listeDePoints4.Count > 0 Then
                list4 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)
                serie4EstPleine = True
            End If

            'Charger les Sections
            For i As Integer = 0 To _listeDePoints.Count - 1
                ' Each amount is scaled and floored at 0.01, so zero and negative amounts still
                ' plot as a tiny positive bar. With CoefficientEchelle 1000, 2500 gives 2.5, and
                ' -300 gives -0.3, which becomes 0.01.
                ValY = Math.Max(_listeDePoints(i) / CoefficientEchelle, 0.01)
                list1.Add(New DevExpress.Xpf.Charts.SeriesPoint(XAxisLabels(i), ValY))
                If serie2EstPleine Then
                    ValY2 = Math.Max(_listeDePoints2(i) / CoefficientEchelle, 0.01)
                    list2.Add(New DevExpress.Xpf.Charts.SeriesPoint(XAxisLabels(i), ValY2))
                End If
                If serie3EstPleine Then
                    ValY3 = Math.Max(_listeDePoints3(i) / CoefficientEchelle, 0.01)
                    list3.Add(New DevExpress.Xpf.Charts.SeriesPoint(XAxisLabels(i), ValY3))
                End If
                If serie4EstPleine Then
                    ValY4 = Math.Max(_listeDePoints4(i) / CoefficientEchelle, 0.01)
                    list4.Add(New DevExpress.Xpf.Charts.SeriesPoint(XAxisLabels(i), ValY4))
                End If
                ' For stacked bars, the range uses the sum of the four scaled values at each
                ' position. For side-by-side bars, only the first two series drive the range.
                ' Absent series add 0, because their ValY variables keep their default.
                If OptimiserEchelle Then
                    If (IsStackedBar) Then
                        valeurMaxiY = Math.Max(valeurMaxiY, ValY + ValY2 + ValY3 + ValY4)
                        valeurMiniY = Math.Min(valeurMiniY, ValY + ValY2 + ValY3 + ValY4)
                    Else
                        valeurMaxiY = Math.Max(valeurMaxiY, Math.Max(ValY, ValY2))
                        valeurMiniY = Math.Min(valeurMiniY, Math.Min(ValY, ValY2))
                    End If
                End If
            Next
            If OptimiserEchelle Then
                MettreGraphiqueAEchelle(valeurMiniY, valeurMaxiY)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo.CalculerCourbes", LoggingManager.eTypeLogApplication.Standard)
        End Try
    End Sub
    ''' <summary>
    ''' Pads the data range by 20% above and 5% below. Example: yMin 2 and yMax 12 give a span of
    ''' 10, so the axis runs from 1.5 to 14.
    ''' </summary>
    Protected Sub MettreGraphiqueAEchelle(ByVal yMin As Double, ByVal yMax As Double)
        Dim valeurMiniGraph As Double
        Dim valeurMaxGraph As Double
        Dim etenduEnReel = yMax - yMin
        valeurMaxGraph = yMax + (etenduEnReel * 0.2)
        valeurMiniGraph = yMin - (etenduEnReel * 0.05)
        ' Par sécurité : Il n'y a pas d'ecart donc il faut un minimun de hauteur
        If valeurMaxGraph = valeurMiniGraph Then
            valeurMaxGraph += 1
            valeurMiniGraph -= 1
        End If
        ' WholeRange may be unset on a fresh axis, so one is created before its bounds are
        ' written.
        If CType(chartCtrl.Diagram, DevExpress.Xpf.Charts.XYDiagram2D).AxisY.WholeRange Is Nothing Then
            CType(chartCtrl.Diagram, DevExpress.Xpf.Charts.XYDiagram2D).AxisY.WholeRange = New DevExpress.Xpf.Charts.Range()
        End If
        ' Forces the axis to start at zero and ignores the padded minimum; the padded maximum
        ' still applies.
        If AbscisseEnZero Then
            CType(chartCtrl.Diagram, DevExpress.Xpf.Charts.XYDiagram2D).AxisY.WholeRange.MinValue = 0
        Else
            CType(chartCtrl.Diagram, DevExpress.Xpf.Charts.XYDiagram2D).AxisY.WholeRange.MinValue = valeurMiniGraph
        End If
        CType(chartCtrl.Diagram, DevExpress.Xpf.Charts.XYDiagram2D).AxisY.WholeRange.MaxValue = valeurMaxGraph
    End Sub
    Protected Overridable Sub InitialiserElementsGraphique()
        Try
            ' A list that is Nothing means the series is absent; an empty list is rejected. These
            ' exceptions are logged by this method's own handler and do not stop
            ' DessinerGraphique.
            If _listeDePoints Is Nothing OrElse _listeDePoints.Count = 0 Then Throw New Exception("ListeDePoints vide")
            If _listeDePoints2 IsNot Nothing AndAlso _listeDePoints2.Count = 0 Then Throw New Exception("ListeDePoints2 vide")
            If _listeDePoints3 IsNot Nothing AndAlso _listeDePoints3.Count = 0 Then Throw New Exception("ListeDePoints3 vide")
            If EnPhase2 AndAlso _listeDePoints4 IsNot Nothing AndAlso _listeDePoints4.Count = 0 Then Throw New Exception("ListeDePoints4 vide")

            If chartCtrl IsNot Nothing Then
                ' Definir le type de bar pour la série
                CType(chartCtrl.Diagram.Series.Item(0), BarSeries2D).Model = ModeleGraphique
                CType(chartCtrl.Diagram.Series.Item(1), BarSeries2D).Model = ModeleGraphique

                'Definir la palette de couleurs
                Dim pale As New CustomPalette
                For Each c As String In PaletteCouleurs
                    pale.Colors.Add(CType(System.Windows.Media.ColorConverter.ConvertFromString(c), System.Windows.Media.Color))
                Next
                chartCtrl.Palette = pale
                ' With ColorEach, each bar of the first series takes the next palette colour
                ' instead of one colour for the whole series.
                CType(chartCtrl.Diagram.Series.Item(0), BarSeries2D).ColorEach = UneCouleurParBarre

                ' Définir le label de l'axe Y et l'appliquer au graphique
                CType(chartCtrl.Diagram, XYDiagram2D).AxisY.Title.Content = YAxisLabel
                ' Other coefficients leave the axis label pattern unchanged.
                If CoefficientEchelle = 1 Then
                    CType(chartCtrl.Diagram, XYDiagram2D).AxisY.Label.TextPattern = "{V:n0} €"
                ElseIf CoefficientEchelle = 1000 Then
                    CType(chartCtrl.Diagram, XYDiagram2D).AxisY.Label.TextPattern = "{V:n2} k€"
                End If

                ' Petits reglages pour bar2D
                chartCtrl.Diagram.Series.Item(0).LabelsVisibility = True

                chartCtrl.Diagram.Series.Item(0).ToolTipEnabled = True
                chartCtrl.Diagram.Series.Item(0).ToolTipPointPattern = "{S} : {V:n0} €"

                ' Series 1 is shown, labelled and given tooltips whenever ListeDePoints2 exists.
                ' ChargerDonneesSeries sets its visibility again from list2.
                chartCtrl.Diagram.Series.Item(1).Visible = Not (_listeDePoints2 Is Nothing)

                chartCtrl.Diagram.Series.Item(1).LabelsVisibility = Not (_listeDePoints2 Is Nothing)
                chartCtrl.Diagram.Series.Item(1).ToolTipEnabled = Not (_listeDePoints2 Is Nothing)
                chartCtrl.Diagram.Series.Item(1).ToolTipPointPattern = "{S} : {V:n0} €"

                chartCtrl.Diagram.Series.Item(2).Visible = (EnPhase2 AndAlso Not (_listeDePoints4 Is Nothing))
                chartCtrl.Diagram.Series.Item(3).Visible = (Not (_listeDePoints3 Is Nothing))
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo.InitialiserElementsGraphique()", LoggingManager.eTypeLogApplication.Standard)
        End Try
    End Sub
    Protected Overridable Sub ChargerDonneesSeries()
        ' Only series 0 and 1 receive points here. Points are replaced, not appended, so redrawing
        ' does not duplicate bars.
        chartCtrl.Diagram.Series(0).Points.Clear()
        chartCtrl.Diagram.Series(0).Points.AddRange(list1.ToArray())
        If list2 IsNot Nothing Then
            chartCtrl.Diagram.Series(1).Points.Clear()
            chartCtrl.Diagram.Series(1).Points.AddRange(list2.ToArray())
            chartCtrl.Diagram.Series(1).Visible = True
        Else
            chartCtrl.Diagram.Series(1).Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Bar width is a fraction of each category slot: wider controls get thinner bars, and a chart
    ''' with very few bars gets thinner ones still. Example: width 800 with 2 bars gives 0.5 - 0.1 =
    ''' 0.4; width 500 with 1 bar gives 0.6 - 0.2 = 0.4.
    ''' </summary>
    Protected Overridable Sub AjusterAffichageTailleEcran()
        Dim coeff As Double = 0.7
        If chartCtrl IsNot Nothing Then
            ' Pour la hauteur
            If Me.Height < 300 Then
                chartCtrl.Titles.Item(0).FontSize = 14
            Else
                chartCtrl.Titles.Item(0).FontSize = 21
            End If
            ' Pour la largeur
            If Me.Width > 1000 Then
                coeff = 0.4
            ElseIf Me.Width > 600 Then
                coeff = 0.5
            Else
                coeff = 0.6
            End If
            ' Si un barre vraiment peu
            If list1 IsNot Nothing Then
                If list1.Count <= 1 Then
                    coeff -= 0.2
                ElseIf list1.Count <= 3 Then
                    coeff -= 0.1
                End If
            End If
            AjusterLargeurBarres(coeff)
        End If
    End Sub
    Protected Overridable Sub AjusterLargeurBarres(coeff As Double)
        ' Acts only when the chart has at least four series; with fewer, the widths are left
        ' unchanged. All four series get the same width.
        If chartCtrl.Diagram.Series IsNot Nothing AndAlso chartCtrl.Diagram.Series.Count > 3 Then
            Dim serie1 As BarSeries2D = CType(chartCtrl.Diagram.Series(0), BarSeries2D)
            Dim serie2 As BarSeries2D = CType(chartCtrl.Diagram.Series(1), BarSeries2D)
            Dim serie3 As BarSeries2D = CType(chartCtrl.Diagram.Series(2), BarSeries2D)
            Dim serie4 As BarSeries2D = CType(chartCtrl.Diagram.Series(3), BarSeries2D)
            If serie1 IsNot Nothing Then
                serie1.BarWidth = coeff
                serie2.BarWidth = coeff
                serie3.BarWidth = coeff
                serie4.BarWidth = coeff
            End If
        End If
    End Sub

    Protected Overridable Sub OnCustomDrawSeriesPoint(sender As Object, e As CustomDrawSeriesPointEventArgs) Handles chartCtrl.CustomDrawSeriesPoint

        ' Ajouter le texte au label de la barre
        Try
            ' Replaces every point label with the amount given for that point, before scaling and
            ' the 0.01 floor, always followed by €, whatever the coefficient. Example: 2500 shows
            ' as 2 500 €, with the current culture's group separator; 0 shows as 0 €, -300 as -300 €.
            If e.Series IsNot Nothing AndAlso e.Series.Points IsNot Nothing AndAlso e.Series.Points.Count > 0 Then
                Dim separateur As String = "€"
                Dim v As Double = MontantDuPoint(e.Series, e.SeriesPoint)
                e.LabelText = String.Format("{0} {1}", v.ToString("#,0"), separateur)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo.OnCustomDrawSeriesPoint()", LoggingManager.eTypeLogApplication.Standard)
        End Try

    End Sub

    ''' <summary>
    ''' {S} passes through String.Format as literal text, so the chart later replaces it with the
    ''' series name. Example: 2500 at coefficient 1000 gives the pattern "{S} : 2.50 k€", using the
    ''' culture's number format.
    ''' </summary>
    Protected Overridable Sub ChartToolTipController_ToolTipOpening(sender As Object, e As ChartToolTipEventArgs)
        Dim v As Double = MontantDuPoint(e.Series, e.SeriesPoint)
        Dim ut As String = "€"
        Dim fmt As String = "#,0"
        If CoefficientEchelle = 1000 Then ut = "k€" : v = v / CoefficientEchelle : fmt = "n2"
        e.Pattern = String.Format("{0} : {1} {2}", "{S}", v.ToString(fmt), ut)
    End Sub

    ''' <summary>
    ''' Amount given for this point, before the scaling and the 0.01 floor of DessinerGraphique:
    ''' series k is filled from the (k + 1)th list of points.
    ''' </summary>
    Private Function MontantDuPoint(serie As Series, point As SeriesPoint) As Double
        Dim listes As List(Of Double)() = {_listeDePoints, _listeDePoints2, _listeDePoints3, _listeDePoints4}
        Return listes(chartCtrl.Diagram.Series.IndexOf(serie))(serie.Points.IndexOf(point))
    End Function

    ''' <summary>
    ''' Maps the top of bar indexBarre in the first series to pixel coordinates in the chart control
    ''' and returns its X. On an invalid index or an unready chart, it logs the error and returns
    ''' Nothing.
    ''' </summary>
    Public Function ObtenirAbscisse(indexBarre As Integer) As Double?
        Try
            Dim coords As ControlCoordinates = CType(chartCtrl.Diagram, XYDiagram2D).DiagramToPoint(chartCtrl.Diagram.Series(0).Points(indexBarre).Argument.ToString(), chartCtrl.Diagram.Series(0).Points(indexBarre).Value, CType(chartCtrl.Diagram, XYDiagram2D).AxisX, CType(chartCtrl.Diagram, XYDiagram2D).AxisY)
            Return coords.Point.X
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo.ObtenirAbscisse", LoggingManager.eTypeLogApplication.Standard)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Uses the same mapping as ObtenirAbscisse but returns the full coordinates of the bar top; it
    ''' returns Nothing after logging any failure.
    ''' </summary>
    Public Overridable Function ObtenirCoordonneesHautBarre(indexBarre As Integer) As ControlCoordinates
        Try

            Return CType(chartCtrl.Diagram, XYDiagram2D).DiagramToPoint(chartCtrl.Diagram.Series(0).Points(indexBarre).Argument.ToString(), chartCtrl.Diagram.Series(0).Points(indexBarre).Value, CType(chartCtrl.Diagram, XYDiagram2D).AxisX, CType(chartCtrl.Diagram, XYDiagram2D).AxisY)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo.ObtenirCoordonneesHautBarre", LoggingManager.eTypeLogApplication.Standard)
            Return Nothing
        End Try

    End Function
#End Region

End Class
