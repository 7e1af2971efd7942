Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Animation
Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports DevExpress.Charts.Model
Imports DevExpress.Xpf.Charts
Imports System.Windows.Markup
Imports DevExpress.Data

''' <summary>
''' Histogramme de capitaux décès
''' </summary>
Public Class ucGraphWPF_Histo_AP
    Inherits ucGraphWPF_Histo

#Region "Propriétés"

#Region "Spécifiques"
    ''' <summary>
    ''' Histo affiché à 100%
    ''' </summary>
    Public Property Type100Pourcent As Boolean = False

    ''' <summary>
    ''' Graphique affiché en pourcentage
    ''' </summary>
    Public Property TypePourcent As Boolean = False

    ''' <summary>
    ''' Neutral factor of 1 outside percentage mode, so the labels and tooltips that multiply by it
    ''' show plain values until CalculerCourbes stores a divisor here.
    ''' </summary>
    Private Property TotalPourcent As Double = 1.0

    ''' <summary>
    ''' Liste des couvertures idéales
    ''' </summary>
    Public ReadOnly Property CouverturesIdeales As List(Of Double)
        Get
            ' The list is created on first read, so callers can fill it directly and the tooltip
            ' and percentage code never gets Nothing; index 0 is read as the divisor in percentage
            ' mode.
            If _CouverturesIdeales Is Nothing Then _CouverturesIdeales = New List(Of Double)()
            Return _CouverturesIdeales
        End Get
    End Property
    Private _CouverturesIdeales As List(Of Double)

#End Region

#End Region

#Region "Méthodes"

#Region "Chargement / Initialisation"
    ''' <summary>
    ''' Initialiser les éléments du graphique
    ''' </summary>
    Protected Overrides Sub InitialiserElementsGraphique()
        ' Everything is skipped while the chart control does not exist yet, so this method must
        ' run again once it does.
        If chartCtrl IsNot Nothing Then

            '' Initialiser les séries de données du graphique
            If Type100Pourcent Then
                ' In 100% mode every series is replaced by a full-stacked bar series, so each bar
                ' shows its parts as shares of its own total; the code below indexes series 0 to
                ' 3, so exactly four must exist.
                chartCtrl.Diagram.Series.Clear()
                chartCtrl.Diagram.Series.Add(New BarFullStackedSeries2D())
                chartCtrl.Diagram.Series.Add(New BarFullStackedSeries2D())
                chartCtrl.Diagram.Series.Add(New BarFullStackedSeries2D())
                chartCtrl.Diagram.Series.Add(New BarFullStackedSeries2D())
            End If

            ' The base initialisation is called only after the series set is chosen; the axis and
            ' series settings below are applied after it returns.
            MyBase.InitialiserElementsGraphique()

            '' Type100Pourcent ? On cache l'affichage des unités données
            If Type100Pourcent Then CType(chartCtrl.Diagram, XYDiagram2D).AxisY.Label.TextPattern = String.Empty

            '' Lier les séries au même modèle
            CType(chartCtrl.Diagram.Series(1), BarSeries2D).Model = ModeleGraphique
            ' Series 1, 2 and 3 share the same ModeleGraphique; series 0 is not assigned a model
            ' here.
            CType(chartCtrl.Diagram.Series(2), BarSeries2D).Model = ModeleGraphique
            CType(chartCtrl.Diagram.Series(3), BarSeries2D).Model = ModeleGraphique

            '' Legende s'affiche:
            chartCtrl.Diagram.Series(1).LabelsVisibility = True
            ' In the tooltip pattern, {S} is the series name and {V:n0} the point value with group
            ' separators and no decimals, followed by the euro sign.
            chartCtrl.Diagram.Series(1).ToolTipEnabled = True
            chartCtrl.Diagram.Series(1).ToolTipPointPattern = "{S} : {V:n0} €"

            chartCtrl.Diagram.Series(2).LabelsVisibility = True
            chartCtrl.Diagram.Series(2).ToolTipEnabled = True
            chartCtrl.Diagram.Series(2).ToolTipPointPattern = "{S} : {V:n0} €"


            chartCtrl.Diagram.Series(3).LabelsVisibility = True
            chartCtrl.Diagram.Series(3).ToolTipEnabled = True
            chartCtrl.Diagram.Series(3).ToolTipPointPattern = "{S} : {V:n0} €"


            '' TypePourcent ? Affichage en pourcentage
            If TypePourcent Then
                ' Percentage mode overrides the amount patterns set above, including the blank
                ' axis pattern of 100% mode; "0%" multiplies by 100, so a stored 0.25 reads 25%.
                CType(chartCtrl.Diagram, XYDiagram2D).AxisY.Label.TextPattern = "{V:0%}"
                chartCtrl.Diagram.Series(0).ToolTipPointPattern = "{S} : {V:0%}"
                chartCtrl.Diagram.Series(1).ToolTipPointPattern = "{S} : {V:0%}"
                chartCtrl.Diagram.Series(2).ToolTipPointPattern = "{S} : {V:0%}"
                chartCtrl.Diagram.Series(3).ToolTipPointPattern = "{S} : {V:0%}"
            End If
        End If
    End Sub

#End Region

#Region "Calcul graphique"

    Protected Overrides Sub CalculerCourbes()
        Try
            ' The base call fills list1 to list4 first; only their first point is then rescaled,
            ' so every later bar keeps its amount.
            MyBase.CalculerCourbes()

            '' En pourcent on recalcule sur 1
            If TypePourcent Then
                TotalPourcent = list1(0).Value + list2(0).Value + list3(0).Value
                If EnPhase2 Then TotalPourcent += list4(0).Value

                ' The divisor is the first ideal cover, so each segment becomes a fraction of that
                ' ideal; it stays in TotalPourcent so labels and tooltips can multiply back to
                ' amounts. Example: ideal 200000 and existing contracts 50000 gives 0.25.
                TotalPourcent = CouverturesIdeales(0)
                ' An ideal of 0.03 or less zeroes the segments instead of dividing, which keeps a
                ' zero or tiny divisor from producing huge or infinite bars.
                If TotalPourcent <= 0.03 Then
                    list1(0).Value = 0.0
                    list2(0).Value = 0.0
                    list3(0).Value = 0.0
                    ' list4 holds the proposal and is touched only in phase 2, matching the series
                    ' filling in ChargerDonneesSeries.
                    If EnPhase2 Then list4(0).Value = 0.0
                Else
                    list1(0).Value = list1(0).Value / TotalPourcent
                    list2(0).Value = list2(0).Value / TotalPourcent
                    list3(0).Value = list3(0).Value / TotalPourcent
                    If EnPhase2 Then list4(0).Value = list4(0).Value / TotalPourcent
                End If

                '' Recalcul du coef d'echelle (100%) en gérant le 0.01
                MettreGraphiqueAEchelle(0.0, 1.0)

            End If
        Catch ex As Exception
            ' Any failure is only logged, so the lists may be left partly rescaled.
            LoggingManager.LogException(ex, "ucGraphWPF_Histo_AP.CalculerCourbes")
        End Try
    End Sub


#End Region

#Region "Gestion des evenements"

    ''' <summary>
    ''' Gestion de la construction des textes sur les barres 
    ''' </summary>
    ''' <param name="sender">Provenance</param>
    ''' <param name="e">Parametre d'emission</param>
    Protected Overrides Sub OnCustomDrawSeriesPoint(sender As Object, e As CustomDrawSeriesPointEventArgs) Handles chartCtrl.CustomDrawSeriesPoint

        ' Label amount rebuilt from the drawn value: point value × CoefficientEchelle ×
        ' TotalPourcent, e.g. 0.4 × 1 × 200000 = 80000.
        Dim dValeur As Double
        Dim strNoBreak As String
        strNoBreak = "€"

        '' Recuperer l'index de la barre
        Dim valueErr As Integer = e.Series.Points.IndexOf(e.SeriesPoint)

        '' Affichage des textes uniquement sur la série des besoins
        If chartCtrl.Diagram.Series.Count > 2 Then
            ' Only series 3, which receives list3 in ChargerDonneesSeries, gets a bar label; the
            ' other series get an empty label. With two series or fewer, the label text is left
            ' untouched.
            If e.Series Is chartCtrl.Diagram.Series(3) Then

                '' Modifier le texte de la bar label 
                Dim textLabel As String

                '' Calculer la valeur affichée
                dValeur = e.SeriesPoint.Value * CoefficientEchelle * TotalPourcent

                '' bug label incoherence des datas points sur la quatrieme serie car echange 
                If dValeur <> 0.01 Then
                    ' "#,#" gives group separators and no decimals; a value of 0 formats as an
                    ' empty number, so only the euro sign shows.
                    textLabel = String.Format("{0} {1}", dValeur.ToString("#,#"), strNoBreak)
                    e.LabelText = textLabel
                Else
                    ' A value of exactly 0.01 gets a blank label instead of an amount.
                    e.LabelText = String.Empty
                End If
            Else
                e.LabelText = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gestion de l'affichage dynamique d'information supplémentaire 
    ''' </summary>
    Protected Overrides Sub ChartToolTipController_ToolTipOpening(sender As Object, e As ChartToolTipEventArgs)
        ' The tooltip text depends only on the point index, so it summarises the whole bar
        ' whichever segment is hovered.
        Try
            '' Générer le texte à afficher suivant l'info bulle
            e.Pattern = ObtenirTexteAAfficher(e.Series.Points.IndexOf(e.SeriesPoint))
        Catch ex As Exception
            ' On failure the error is logged and the tooltip keeps its default pattern.
            LoggingManager.LogException(ex, "ucGraphWPF_Histo_AP.ChartToolTipController_ToolTipOpening")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Remplir la série de données decale
    ''' </summary>
    Protected Overrides Sub ChargerDonneesSeries()
        ' Series index and list number differ: list2 goes to series 1, list3 to series 3 and list4
        ' to series 2. A missing list hides its series instead of leaving old points visible.
        MyBase.ChargerDonneesSeries()

        '' Remplir la série de données suivante
        If list2 IsNot Nothing Then
            chartCtrl.Diagram.Series(1).Points.Clear()
            chartCtrl.Diagram.Series(1).Points.AddRange(list2.ToArray)
            chartCtrl.Diagram.Series(1).Visible = True
        Else
            chartCtrl.Diagram.Series(1).Visible = False
        End If

        '' Remplir la série de données suivante
        If list3 IsNot Nothing Then
            chartCtrl.Diagram.Series(3).Points.Clear()
            chartCtrl.Diagram.Series(3).Points.AddRange(list3.ToArray)
            chartCtrl.Diagram.Series(3).Visible = True
        Else
            chartCtrl.Diagram.Series(3).Visible = False
        End If


        '' Remplir la série de données suivante
        If EnPhase2 Then
            ' The proposal series is shown only in phase 2 and only when list4 exists; otherwise
            ' it is hidden even if it still holds points.
            If list4 IsNot Nothing Then
                chartCtrl.Diagram.Series(2).Points.Clear()
                chartCtrl.Diagram.Series(2).Points.AddRange(list4.ToArray)
                chartCtrl.Diagram.Series(2).Visible = True
            Else
                chartCtrl.Diagram.Series(2).Visible = False
            End If
        Else
            chartCtrl.Diagram.Series(2).Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Modifier la serie
    ''' </summary>
    Public Sub ModifierDonneesSerieBesoin(ByVal pourcentage As Double)
        ' Reverse of the label formula in OnCustomDrawSeriesPoint: the stored amount is divided by
        ' CoefficientEchelle × TotalPourcent, then scaled. Example: 80000 / (1000 × 1) × 0.5 = 40,
        ' which the label shows again as 40000.
        For i As Integer = 0 To chartCtrl.Diagram.Series(3).Points.Count - 1
            chartCtrl.Diagram.Series(3).Points(i).Value = ListeDePoints3(i) / (CoefficientEchelle * TotalPourcent) * pourcentage
        Next
    End Sub

#Region "Gestion des coordonnees"

    ''' <summary>
    ''' Obtenir les coordonnees pour placer le curseur
    ''' </summary>
    Public Overrides Function ObtenirCoordonneesHautBarre(ByVal indexBarre As Integer) As ControlCoordinates
        ' Height of the whole stack at the bar, used to place the cursor at its top.
        Dim retour As ControlCoordinates
        Dim hauteurHistoGlobal As Double = 0.0
        '' Gestion des exceptions
        Try

            '' Calculer la somme des besoins
            If EnPhase2 Then
                ' The proposal series 2 is added only in phase 2, when it is visible and stacked.
                hauteurHistoGlobal = chartCtrl.Diagram.Series(0).Points(indexBarre).Value +
                    chartCtrl.Diagram.Series(1).Points(indexBarre).Value +
                    chartCtrl.Diagram.Series(3).Points(indexBarre).Value +
                    chartCtrl.Diagram.Series(2).Points(indexBarre).Value
            Else
                ' Outside phase 2 the stack is series 0, 1 and 3.
                hauteurHistoGlobal = chartCtrl.Diagram.Series(0).Points(indexBarre).Value +
                    chartCtrl.Diagram.Series(1).Points(indexBarre).Value +
                    chartCtrl.Diagram.Series(3).Points(indexBarre).Value
            End If

            '' Calculer le point a partir des coordonnées chart control
            retour = CType(chartCtrl.Diagram, XYDiagram2D).DiagramToPoint(chartCtrl.Diagram.Series(0).Points(indexBarre).Argument.ToString(),
                                                                 hauteurHistoGlobal,
                                                                 CType(chartCtrl.Diagram, XYDiagram2D).AxisX,
                                                                 CType(chartCtrl.Diagram, XYDiagram2D).AxisY)
        Catch ex As Exception
            '' Logger l'erreur
            LoggingManager.LogException(ex, "ucGraphWPF_Histo_AP.ObtenirCoordonneesHautBarre")
            ' Any failure, such as an index beyond the points, returns Nothing, so callers must
            ' check the result.
            retour = Nothing
        End Try

        '' Retourner les coordonnees
        Return retour
    End Function
#End Region


    ''' <summary>
    ''' Obtenir le texte a afficher dans les infos buble suivant la position du curseur
    ''' </summary>
    ''' <param name="indexX">Position du curseur</param>
    Private Function ObtenirTexteAAfficher(ByVal indexX As Integer) As String
        ' An empty string is returned when the text cannot be built.
        Dim retour As String = String.Empty
        Dim strTexteUnites As String = " €"

        '' En k€ ?
        If CoefficientEchelle = 1000 Then
            ' With a coefficient of 1000 the stored values are in thousands, so amounts read in
            ' k€; any other coefficient keeps " €".
            strTexteUnites = " k€"
        End If

        '' Bloc de gestion d'erreur
        Try
            ' Each stored value is multiplied by TotalPourcent to undo the percentage scaling;
            ' results of 0.01 or less are shown as 0.
            Dim dPointBesoin As Double = TotalPourcent * chartCtrl.Diagram.Series(3).Points(indexX).Value
            If dPointBesoin <= 0.01 Then dPointBesoin = 0.0
            Dim dPointDecale As Double = TotalPourcent * chartCtrl.Diagram.Series(1).Points(indexX).Value
            If dPointDecale <= 0.01 Then dPointDecale = 0.0
            Dim dPointMaintien As Double = TotalPourcent * chartCtrl.Diagram.Series(0).Points(indexX).Value
            If dPointMaintien <= 0.01 Then dPointMaintien = 0.0


            Dim dProposition As Double
            Dim strProposition As String

            ' The proposal line is added only in phase 2, when series 2 holds data; otherwise it
            ' is an empty string that leaves no blank line in the text.
            If EnPhase2 Then
                dProposition = TotalPourcent * chartCtrl.Diagram.Series(2).Points(indexX).Value
                If dProposition <= 0.01 Then dProposition = 0.0
                strProposition = String.Format("{0}Notre proposition : {1}{2}",
                Environment.NewLine,
                Format(dProposition, "### ### ##0.00"),
                strTexteUnites
                )
            Else
                strProposition = String.Empty
            End If


            '' Créer la chaine de caractère
            Dim strBesoin As String = Format(dPointBesoin, "### ### ##0.00") + strTexteUnites
            Dim strDecale As String = Format(dPointDecale, "### ### ##0.00") + strTexteUnites
            Dim strMaintien As String = Format(dPointMaintien, "### ### ##0.00") + strTexteUnites


            ' The ideal cover comes from CouverturesIdeales at the same index and is divided only
            ' by CoefficientEchelle, without TotalPourcent, and shown with no decimals; a list
            ' shorter than the bar count makes this throw.
            Dim strIdeal As String = Format(CouverturesIdeales.Item(indexX) / CoefficientEchelle, "### ### ##0") + strTexteUnites

            '' Construire le texte
            retour = String.Format("Besoins à garantir : {1}{0}Contrats déjà souscrits : {2}{0}Régime Obligatoire : {3}{4}{0}Couverture idéale : {5}", Environment.NewLine, strBesoin, strDecale, strMaintien, strProposition, strIdeal)

        Catch ex As Exception
            '' Logger l'erreur
            LoggingManager.LogException(ex, "ucGraphWPF_Histo_AP.ObtenirTexteAAfficher")
            ' On error the tooltip text is an empty string, after the exception has been logged.
            retour = String.Empty
        End Try

        '' Renvoyer le texte
        Return retour
    End Function
#End Region


End Class
