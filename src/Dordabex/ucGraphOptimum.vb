Imports DevExpress.XtraCharts

''' <summary>
''' Holds the data for one disposable-income chart and pushes it into the designer's chart. Callers
''' fill the point lists, bars, texts and dividend/pay figures, then call DessinerGraphiqueOptimum.
''' That call reshapes the axes, lines and strips and reloads the curve. Markers and annotations are
''' decided later, point by point, in OnCustomDrawSeriesPoint.
''' </summary>
Public Class ucGraphOptimum
    ''' <summary>
    ''' Curve points, loaded as they are into the "serieRevenuDispo" series on each draw; the Y
    ''' value is read as k€, since the annotations multiply it by 1000.
    ''' </summary>
    Private _listeDePoints As List(Of SeriesPoint)
    ''' <summary>
    ''' Keyed by "OPTIMUM", "ACTUEL", "MINIMUM" or "MAXIMUM". A point is only marked when its
    ''' argument and first value equal those of a curve point exactly.
    ''' </summary>
    Private _listeDePointsRemarquables As Dictionary(Of String, SeriesPoint)
    ''' <summary>
    ''' Row i drives constant line i and the boundary between strips i and i+1.
    ''' </summary>
    Private _BarresVerticales As DataTable
    ' Textes : contient les textes entre les barres verticales. Exemple "Vos prestations progressent beaucoup", etc....
    Private _textes As DataTable

    ' Cette propriété nous sert à savoir si le point optimum à une correspondance avec un des 
    ' points remarquables : le maximum si c'est le statut quo le meilleur, ou le minimum avec
    ' le statut quo. A ce moment là, nous n'allons pas dessiner les deux points au même endroit
    ' comme c'est la règle habituellement. Dans ce cas, ils sont dessiné uniquement par l'annotation.
    Private _pointOptimum As SeriesPoint
#Region "*** Propriétés utilisées pour tracer le graphe ***"
    ''' <summary>
    ''' Dividend range for the reversed secondary axis; when both are 0 that axis is hidden instead.
    ''' </summary>
    Private _MinimumDividendes As Double
    Private _MaximumDividendes As Double
    ''' <summary>
    ''' The actual and optimum dividends and net pay are printed unchanged before "€" in the
    ''' annotations, unlike the curve value, which is scaled from k€.
    ''' </summary>
    Private _DividendesActuels As Double
    Private _DividendesOptimum As Double
    Private _DividendesMinimum As Double
    Private _RemuNetActuelles As Double
    Private _RemuNetOptimum As Double
#End Region
    ''' <summary>
    ''' Created on first read, so callers can add points without building the list themselves.
    ''' </summary>
    Public ReadOnly Property ListeDePoints() As List(Of SeriesPoint)
        Get
            If _listeDePoints Is Nothing Then
                _listeDePoints = New List(Of SeriesPoint)
            End If
            Return _listeDePoints
        End Get
    End Property
    Public ReadOnly Property ListeDePointsRemarquables() As Dictionary(Of String, SeriesPoint)
        Get
            If _listeDePointsRemarquables Is Nothing Then
                _listeDePointsRemarquables = New Dictionary(Of String, SeriesPoint)
            End If
            Return _listeDePointsRemarquables
        End Get
    End Property
    ''' <summary>
    ''' The three BarreNAffichee flags tell whether the table has at least 1, 2 or 3 rows.
    ''' </summary>
    Public ReadOnly Property Barre1Affichee As Boolean
        Get
            Return (Me.BarresVerticales.Rows.Count > 0)
        End Get
    End Property
    Public ReadOnly Property Barre2Affichee As Boolean
        Get
            Return (Me.BarresVerticales.Rows.Count > 1)
        End Get
    End Property
    Public ReadOnly Property Barre3Affichee As Boolean
        Get
            Return (Me.BarresVerticales.Rows.Count > 2)
        End Get
    End Property
    ''' <summary>Barres verticales et éventuellement le Strip du début</summary>
    ''' <remarks>Doit contenir deux colonnes 
    ''' <list>
    ''' <item>la valeur des argument</item>
    ''' <item>le texte titre des barres verticales</item>
    '''</list>
    ''' </remarks>
    Public Property BarresVerticales() As DataTable
        Get
            Return _BarresVerticales
        End Get
        Set(ByVal value As DataTable)
            _BarresVerticales = value
        End Set
    End Property
    ''' <summary>Textes intermédiaires entre les barres verticales. Une colonne contient le texte court,
    ''' une deuxième contient le texte long.</summary>
    Public ReadOnly Property Textes() As DataTable
        Get
            ' Builds the two-column table on first access; only column 0 ("Texte") is read when
            ' strips are labelled.
            InitialiserTextes()
            Return _textes
        End Get
    End Property
    Public Property MinimumDividendes() As Double
        Get
            Return _MinimumDividendes
        End Get
        Set(ByVal value As Double)
            _MinimumDividendes = value
        End Set
    End Property
    Public Property MaximumDividendes() As Double
        Get
            Return _MaximumDividendes
        End Get
        Set(ByVal value As Double)
            _MaximumDividendes = value
        End Set
    End Property
    Public Property DividendesActuels() As Double
        Get
            Return _DividendesActuels
        End Get
        Set(ByVal value As Double)
            _DividendesActuels = value
        End Set
    End Property
    Public Property DividendesOptimum() As Double
        Get
            Return _DividendesOptimum
        End Get
        Set(ByVal value As Double)
            _DividendesOptimum = value
        End Set
    End Property
    Public Property DividendesMinimum() As Double
        Get
            Return _DividendesMinimum
        End Get
        Set(ByVal value As Double)
            _DividendesMinimum = value
        End Set
    End Property
    Public Property RemuNetActuelles() As Double
        Get
            Return _RemuNetActuelles
        End Get
        Set(ByVal value As Double)
            _RemuNetActuelles = value
        End Set
    End Property
    Public Property RemuNetOptimum() As Double
        Get
            Return _RemuNetOptimum
        End Get
        Set(ByVal value As Double)
            _RemuNetOptimum = value
        End Set
    End Property

    ''' <summary>
    ''' Runs only once: later calls keep the existing table and its rows.
    ''' </summary>
    Private Sub InitialiserTextes()
        If _textes Is Nothing Then
            _textes = New DataTable
            _textes.Columns.Add("Texte")
            _textes.Columns.Add("TexteLong")
        End If
    End Sub

    ''' <summary>
    ''' Entry point for a redraw; the steps must run in this order. Exceptions are logged and
    ''' swallowed, so a failure part-way leaves the chart partly updated.
    ''' </summary>
    Public Sub DessinerGraphiqueOptimum()
        Try

            ' Picks up the optimum point first, because the MAXIMUM marker check in the draw
            ' handler compares against it.
            CalculerCourbes()

            InitialiserElementsGraphique()

            ' Clearing before AddRange stops points from an earlier draw from piling up.
            Me.chartCtrl.Series("serieRevenuDispo").Points.Clear()
            Me.chartCtrl.Series("serieRevenuDispo").Points.AddRange(Me.ListeDePoints.ToArray)

        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucGraphOptimum.DessinerGraphiqueOptimum", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Erreur)
        End Try
    End Sub

    ''' <summary>Initialisation des différents élements du graphique
    ''' <list>
    ''' <item>Barres verticales et strips</item>
    ''' <item>zoom sur les dividendes compris entre le minimum et le maximum</item>
    ''' </list>
    ''' </summary>
    Private Sub InitialiserElementsGraphique()
        ' Crosshair shows argument and value in k€, the same units as the series label pattern.
        Me.chartCtrl.Series("serieRevenuDispo").CrosshairLabelPattern = "{A} k€ : {V} k€"

        ' A 0/0 pair means no dividend range was supplied. For example, Min=-9 and Max=146 sets
        ' both whole and visual range, and the designer's Reverse makes dividends fall from left
        ' to right.
        If Me._MinimumDividendes <> 0 OrElse Me._MaximumDividendes <> 0 Then
            CType(Me.chartCtrl.Diagram, XYDiagram).SecondaryAxesX(0).WholeRange.SetMinMaxValues(Me._MinimumDividendes, Me._MaximumDividendes)
            CType(Me.chartCtrl.Diagram, XYDiagram).SecondaryAxesX(0).VisualRange.SetMinMaxValues(Me._MinimumDividendes, Me._MaximumDividendes)
            CType(Me.chartCtrl.Diagram, XYDiagram).SecondaryAxesX(0).Visible = True
        Else
            CType(Me.chartCtrl.Diagram, XYDiagram).SecondaryAxesX(0).Visible = False
        End If

        ' Turns off the designer's forced zero level, so both axes fit the data range.
        CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.WholeRange.AlwaysShowZeroLevel = False
        CType(Me.chartCtrl.Diagram, XYDiagram).AxisY.WholeRange.AlwaysShowZeroLevel = False
        ' suppression des barres verticales
        Me.MasquerBarresVerticalesEtStrips()
        ' Everything is hidden first, so lines and strips unused by the current table stay off.
        Me.AjouterBarresVerticalesEtStrips()
    End Sub

    Private Sub CalculerCourbes()
        Try
            ' If no key matches, _pointOptimum keeps whatever an earlier draw set.
            For Each kvp As KeyValuePair(Of String, SeriesPoint) In Me.ListeDePointsRemarquables
                ' The key is upper-cased here, so "optimum" also counts. The draw handler compares
                ' keys exactly as written.
                Select Case UCase(kvp.Key)
                    Case "OPTIMUM"
                        _pointOptimum = kvp.Value
                End Select
            Next
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucGraphOptimum.CalculerCourbes", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Erreur)
        End Try
    End Sub

    ''' <summary>
    ''' Places up to the designer's three constant lines and four strips from BarresVerticales. Each
    ''' row j sets line j, closes strip j at its value and opens strip j+1 there.
    ''' </summary>
    Private Sub AjouterBarresVerticalesEtStrips()
        Dim drBarre As DataRow

        ' Ajout du premier strip
        If Me.Textes.Rows.Count > 0 Then
            ' Strip 0's lower limit stays as set in the designer (disabled), so the first band
            ' runs from the axis start to the first bar.
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).LegendText = Me.Textes.Rows(0).Item(0).ToString
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).Visible = True
        End If

        ' Trace with rows 37, 80, 120: strip0 ends at 37; strip1 runs 37 to 80; strip2 runs 80 to
        ' 120; strip3 starts at 120 and has no upper limit.
        For j As Integer = 0 To Me.BarresVerticales.Rows.Count - 1
            drBarre = Me.BarresVerticales.Rows(j)
            ' Column 0 is used as the axis value and column 1 as both legend and title text.
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.ConstantLines(j).Visible = True
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.ConstantLines(j).AxisValue = drBarre.Item(0)
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.ConstantLines(j).LegendText = drBarre.Item(1).ToString
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.ConstantLines(j).Title.Text = drBarre.Item(1).ToString

            ' ajout du strip sur la première ligne
            ' Max ira sur la ligne n
            ' Min ira sur la ligne n+1
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j).MaxLimit.Enabled = True
            ' This overwrites the provisional maximum that the previous step gave this strip.
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j).MaxLimit.AxisValue = drBarre.Item(0)

            If j < Me.BarresVerticales.Rows.Count - 1 Then
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).MaxLimit.Enabled = True
                ' Provisional maximum, replaced by the next row. Taking the larger of the bar
                ' value and the strip's current minimum keeps Max at or above Min until then.
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).MaxLimit.AxisValue = Math.Max(CDbl(drBarre.Item(0)), CDbl(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).MinLimit.AxisValue))
            Else
                ' After the last bar, the final band is left open to the right.
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).MaxLimit.Enabled = False
            End If

            ' Runs for every row, including the last, so strip j+1 must exist for each row j.
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).MinLimit.Enabled = True
            CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).MinLimit.AxisValue = drBarre.Item(0)
            ' A strip becomes visible only when Textes has a row for it; otherwise it stays hidden
            ' from MasquerBarresVerticalesEtStrips.
            If Me.Textes.Rows.Count > j + 1 Then
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).LegendText = Me.Textes.Rows(j + 1).Item(0).ToString
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(j + 1).Visible = True
            End If
        Next
        Me.ColorerStrips()

    End Sub

    ''' <summary>
    ''' Shades the bands from dark at the left to white at the right, as a left-to-right gradient.
    ''' The colours depend on how many bars there are; any other count leaves the colours unchanged.
    ''' </summary>
    Private Sub ColorerStrips()
        Select Case Me.BarresVerticales.Rows.Count
            Case 0
                ' With no bars the single band is plain white.
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).Color = Color.FromArgb(255, 255, 255)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(255, 255, 255)
            Case 1
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).Color = Color.FromArgb(224, 224, 224)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(255, 255, 255)
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(1).Color = Color.FromArgb(255, 255, 255)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(1).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(255, 255, 255)
            Case 2
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).Color = Color.FromArgb(192, 192, 192)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(224, 224, 224)
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(1).Color = Color.FromArgb(224, 224, 224)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(1).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(255, 255, 255)
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(2).Color = Color.FromArgb(255, 255, 255)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(2).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(255, 255, 255)
            ' Each band's gradient ends where the next band's colour starts, so the shading looks
            ' continuous across the bars.
            Case 3
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).Color = Color.FromArgb(128, 128, 128)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(0).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(192, 192, 192)
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(1).Color = Color.FromArgb(192, 192, 192)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(1).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(224, 224, 224)
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(2).Color = Color.FromArgb(224, 224, 224)
                CType(CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(2).FillStyle.Options, RectangleGradientFillOptions).Color2 = Color.FromArgb(255, 255, 255)

                ' Only the solid colour is set for this last, open-ended band.
                CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips(3).Color = Color.FromArgb(255, 255, 255)
        End Select
    End Sub


    ''' <summary>
    ''' Hides every line and strip, but keeps their limits, which AjouterBarresVerticalesEtStrips
    ''' then reads and overwrites.
    ''' </summary>
    Private Sub MasquerBarresVerticalesEtStrips()
        Dim o As ConstantLine
        Dim oStrip As Strip
        For Each o In CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.ConstantLines
            o.Visible = False
        Next
        ' suppression des strips
        For Each oStrip In CType(Me.chartCtrl.Diagram, XYDiagram).AxisX.Strips
            oStrip.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Called for each point as it is painted. It shows a marker only on points that match a
    ''' remarkable point, and moves that point's annotation onto it.
    ''' </summary>
    Private Sub OnCustomDrawSeriesPoint(ByVal sender As Object, ByVal e As CustomDrawSeriesPointEventArgs) Handles chartCtrl.CustomDrawSeriesPoint
        ' Other view types give Nothing here, and the handler then does nothing.
        Dim o As LineDrawOptions = CType(e.SeriesDrawOptions, LineDrawOptions)
        If o IsNot Nothing Then
            ' A non-matching entry hides the marker and the loop goes on. A match sets the marker
            ' and leaves the loop, so the matched entry decides the final state.
            For Each kvp As KeyValuePair(Of String, SeriesPoint) In Me.ListeDePointsRemarquables
                ' Exact comparison: for example, a remarkable point ("110", 143) matches only the
                ' curve point with argument "110" and value 143.
                If kvp.Value.Argument = e.SeriesPoint.Argument AndAlso kvp.Value.Values(0) = e.SeriesPoint.Values(0) Then
                    Select Case kvp.Key
                        ' Optimum
                        Case "OPTIMUM"
                            o.MarkerVisible = True
                            o.Marker.BorderColor = Communs.GraphiquesHelper.Vertclair
                            o.Marker.Color = Communs.GraphiquesHelper.Orange

                            Dim objAnnotation As ChartElementNamed
                            ' The designer already defines annotations named "optimum" and
                            ' "actuelle", so a new one is created only when the repository has
                            ' none of that name.
                            objAnnotation = Me.chartCtrl.AnnotationRepository.GetElementByName("optimum")
                            If objAnnotation Is Nothing Then
                                objAnnotation = CreerAnnotationPointRemarquable("optimum", -180)
                            End If
                            ' Attaches the annotation to the painted point, so it follows the
                            ' point rather than a fixed pixel position.
                            CType(objAnnotation, TextAnnotation).AnchorPoint = New SeriesPointAnchorPoint(e.SeriesPoint)
                            ' For a value of 143 the text shows "disponible 143000 €", followed by
                            ' the stored pay and dividends as they are.
                            CType(objAnnotation, TextAnnotation).Text = String.Format("Rémunération optimale" & System.Environment.NewLine & "disponible {0} €" _
                                                                             & System.Environment.NewLine & "rémunération {1} €" _
                                                                             & System.Environment.NewLine & "dividendes {2} €", e.SeriesPoint.Values(0) * 1000, _RemuNetOptimum, _DividendesOptimum)
                            Exit For

                        Case "ACTUEL", "MINIMUM", "MAXIMUM"

                            ' Si le point est le point maximum (statut quo), et que le point
                            ' maximum et le point optimum sont les mêmes, on n'affiche pas deux points
                            If kvp.Key <> "MAXIMUM" OrElse _pointOptimum Is Nothing OrElse _pointOptimum.Argument <> e.SeriesPoint.Argument OrElse _
                                _pointOptimum.Values(0) <> e.SeriesPoint.Values(0) Then
                                ' Skipped only for a MAXIMUM point that equals the optimum. That
                                ' point is then shown only by the optimum annotation, not by a
                                ' second marker.
                                o.MarkerVisible = True
                                o.Marker.BorderColor = Communs.GraphiquesHelper.Orange
                                o.Marker.Color = Communs.GraphiquesHelper.Vertclair
                            End If

                            ' Of these three cases, only the current split gets an annotation;
                            ' minimum and maximum only get a marker.
                            If kvp.Key = "ACTUEL" Then
                                Dim objAnnotation As ChartElementNamed
                                objAnnotation = Me.chartCtrl.AnnotationRepository.GetElementByName("actuelle")
                                If objAnnotation Is Nothing Then
                                    objAnnotation = CreerAnnotationPointRemarquable("actuelle", -250)
                                End If

                                CType(objAnnotation, TextAnnotation).AnchorPoint = New SeriesPointAnchorPoint(e.SeriesPoint)
                                CType(objAnnotation, TextAnnotation).Text = String.Format("Rémunération actuelle" & System.Environment.NewLine & "disponible {0} €" _
                                                                             & System.Environment.NewLine & "rémunération {1} €" _
                                                                             & System.Environment.NewLine & "dividendes {2} €", e.SeriesPoint.Values(0) * 1000, _RemuNetActuelles, _DividendesActuels)
                            End If
                            ' Ends the loop for all three cases, including a MAXIMUM point whose
                            ' marker was skipped.
                            Exit For

                        ' A matched key other than the four known ones hides the marker.
                        Case Else
                            o.MarkerVisible = False
                    End Select
                Else
                    ' Applies to each non-matching entry, so a point that matches nothing ends
                    ' with no marker.
                    o.MarkerVisible = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a rounded, label-mode annotation that the user can move but not resize, rotate or
    ''' re-anchor, and adds it to the repository. The callers then set its anchor and text.
    ''' </summary>
    Private Function CreerAnnotationPointRemarquable(ByVal nom As String, ByVal angle As Double) As TextAnnotation
        Dim oAnnotation As New TextAnnotation(nom)

        oAnnotation.AutoSize = True
        oAnnotation.FillStyle.FillMode = DevExpress.XtraCharts.FillMode.Empty
        oAnnotation.TextAlignment = System.Drawing.StringAlignment.Center
        oAnnotation.TextColor = System.Drawing.Color.FromArgb(128, 128, 128)
        oAnnotation.Font = New Font("Arial", 8, FontStyle.Regular)
        oAnnotation.Border.Thickness = 1
        oAnnotation.Border.Color = System.Drawing.Color.FromArgb(128, 128, 128)
        oAnnotation.Border.Visibility = DevExpress.Utils.DefaultBoolean.False
        oAnnotation.EnableAntialiasing = DevExpress.Utils.DefaultBoolean.False
        oAnnotation.Padding.All = 3
        oAnnotation.RuntimeAnchoring = False
        oAnnotation.RuntimeMoving = True
        oAnnotation.RuntimeResizing = False
        oAnnotation.RuntimeRotation = False
        oAnnotation.LabelMode = True
        oAnnotation.Shadow.Color = System.Drawing.Color.FromArgb(192, 192, 192)
        oAnnotation.Shadow.Size = 3
        oAnnotation.ShapeFillet = 5
        oAnnotation.ShapeKind = DevExpress.XtraCharts.ShapeKind.RoundedRectangle
        ' The angle sets the direction of the label from its point (-180 for the optimum, -250 for
        ' the current split), at a connector length of 100.
        oAnnotation.ShapePosition = New RelativePosition(angle, 100)
        oAnnotation.ConnectorStyle = AnnotationConnectorStyle.Line
        ' Once added, the annotation is found by name on later paints, so it is created only once.
        Me.chartCtrl.AnnotationRepository.Add(oAnnotation)

        Return oAnnotation
    End Function
   
End Class
