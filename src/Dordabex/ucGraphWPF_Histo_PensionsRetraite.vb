Imports ZendaTro.Welvovo.Core
Imports DevExpress.Xpf.Charts

''' <summary>
''' Specializes the histogram chart to show retirement income as stacked bars. On load it hosts the
''' XAML chart in the ElementHost and keeps references to its chart and grey arrow image. After the
''' base loads the series, series 1 and 2 are refilled from list2 and list3. A custom draw handler
''' labels bar 0 with its total from ListeDePoints and later bars with the increase from
''' ListeDePoints2. Whenever the chart finishes loading or the screen size changes, the main
''' window's pension graph repositions its departure arrow and buttons, which rely on
''' ObtenirCoordonneesHautBarre.
''' </summary>
Public Class ucGraphWPF_Histo_PensionsRetraite
    Inherits ucGraphWPF_Histo


    Public WithEvents imgFlecheGrise As System.Windows.Controls.Image

    Protected Overrides Sub ucGraphWPF_Histo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ctrlWPF = New ucGraphWPF_Histo_Xaml
        ' Registers the grey arrow bitmap under the resource key FlecheGrise before the control is
        ' hosted.
        ctrlWPF.Resources.Add("FlecheGrise", New System.Windows.Media.Imaging.BitmapImage(New Uri("fleche-grise-50.png", UriKind.Relative)))

        ElementHost1.Child = ctrlWPF
        ' Assigning chartCtrl also attaches the Loaded and CustomDrawSeriesPoint handlers declared
        ' with Handles chartCtrl.
        chartCtrl = DirectCast(ctrlWPF, ucGraphWPF_Histo_Xaml).chartCtrl

        imgFlecheGrise = CType(ctrlWPF, ucGraphWPF_Histo_Xaml).imgFlecheGrise

    End Sub

    ''' <summary>
    ''' Empties all four series, and any exception is logged instead of propagated.
    ''' </summary>
    Private Sub ViderSeries()

        Try
            If chartCtrl IsNot Nothing Then

                chartCtrl.Diagram.Series(1).Points.Clear() 'Revenus retraite
                chartCtrl.Diagram.Series(3).Points.Clear() 'Revenu assurance vie
                chartCtrl.Diagram.Series(2).Points.Clear() 'Autres revenus
                chartCtrl.Diagram.Series(0).Points.Clear() 'Revenus actualises

            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo_PensionsRetraite.ViderSeries()")
        End Try
    End Sub

    Protected Overrides Sub ChargerDonneesSeries()

        MyBase.ChargerDonneesSeries()

        If list2 IsNot Nothing Then
            ' Clearing before AddRange keeps a reload from appending a second copy of the points.
            chartCtrl.Diagram.Series(1).Points.Clear()
            chartCtrl.Diagram.Series(1).Points.AddRange(list2.ToArray)
        Else
            ' A null list hides the series, and nothing here makes it visible again.
            chartCtrl.Diagram.Series(1).Visible = False
        End If

        If list3 IsNot Nothing Then
            chartCtrl.Diagram.Series(2).Points.Clear()
            chartCtrl.Diagram.Series(2).Points.AddRange(list3.ToArray)
        Else
            chartCtrl.Diagram.Series(2).Visible = False
        End If

    End Sub

    Protected Overrides Sub OnCustomDrawSeriesPoint(sender As Object, e As CustomDrawSeriesPointEventArgs) Handles chartCtrl.CustomDrawSeriesPoint

        Dim Devise = "€"
        ' With no values loaded, every label is blank.
        If ListeDePoints.Count > 0 Then
            Dim indexPoint = e.Series.Points.IndexOf(e.SeriesPoint)
            If indexPoint = 0 Then
                If e.Series Is chartCtrl.Diagram.Series(0) Then
                    Dim Valeur = ListeDePoints(indexPoint)
                    ' Only series 0 of the first bar is labelled. For example, 12345.6 gives
                    ' "12,346 €" with the culture's group separator, and a value of 0 gives just "
                    ' €" because "#,#" prints nothing for zero.
                    e.LabelText = String.Format("{0} {1}", Valeur.ToString("#,#"), Devise)
                Else
                    e.LabelText = String.Empty
                End If
            Else
                If e.Series Is chartCtrl.Diagram.Series(0) Then
                    e.LabelText = String.Empty
                Else
                    ' On later bars every series other than 0 gets the same "+" label, read from
                    ' ListeDePoints2 at that bar index.
                    Dim Valeur = ListeDePoints2(indexPoint)
                    e.LabelText = String.Format("+ {0} {1}", Valeur.ToString("#,#"), Devise)
                End If
            End If


        Else
            e.LabelText = String.Empty
        End If

    End Sub

    Protected Overrides Sub AjusterAffichageTailleEcran()
        Try
            MyBase.AjusterAffichageTailleEcran()

            If chartCtrl IsNot Nothing Then
                ' Positions are only recomputed once the chart is loaded, and any failure is
                ' silently ignored.
                If chartCtrl.IsLoaded = True Then
                    Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.PlacerFlecheAnneeDepart()
                    Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.PlacerButtonsDepartRetraite()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub chartCtrl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles chartCtrl.Loaded

        ' Initial placement, skipped while the main window does not exist yet.
        If Communs.Communs.FenetrePrincipale IsNot Nothing Then
            Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.PlacerFlecheAnneeDepart()
            Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.PlacerButtonsDepartRetraite()
        End If

    End Sub

    Public Overrides Function ObtenirCoordonneesHautBarre(indexBarre As Integer) As ControlCoordinates

        Try
            ' The bar top is the sum of series 0 and 1 at that index, so values 1000 and 200 map
            ' the point at y = 1200. An out-of-range index is logged and returns Nothing.
            Return DirectCast(chartCtrl.Diagram, XYDiagram2D).DiagramToPoint(chartCtrl.Diagram.Series(0).Points(indexBarre).Argument.ToString(), chartCtrl.Diagram.Series(0).Points(indexBarre).Value + chartCtrl.Diagram.Series(1).Points(indexBarre).Value, DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisX, DirectCast(chartCtrl.Diagram, XYDiagram2D).AxisY)
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphWPF_Histo_PensionsRetraite.ObtenirCoordonneesHautBarre")
            Return Nothing
        End Try

    End Function
End Class
