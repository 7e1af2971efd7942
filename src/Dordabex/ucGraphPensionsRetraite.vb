Imports Dordabex.Communs

''' <summary>
''' User control that lays out one age button under each bar of the pension chart and an arrow
''' over the bar of the current departure age; a click on a button moves the departure date and
''' reruns the pension calculation.
''' </summary>
Public Class ucGraphPensionsRetraite
    ''' <summary>
    ''' Must be set before InitialiserGraphique runs, because the X-axis labels are built from
    ''' it.
    ''' </summary>
    Private _ageDepartTauxPlein As Dordabex.Communs.Communs.Age
    ''' <summary>
    ''' Set to True when the first axis label contains "et ", and back to False otherwise, each
    ''' time InitialiserGraphique runs.
    ''' </summary>
    Private _labelsAgesEtendus As Boolean = False
    ''' <summary>
    ''' Holds the generated buttons in ascending year-offset order, because each new button is
    ''' inserted at the front. Position i in this list is the bar index passed to
    ''' ObtenirAbscisse.
    ''' </summary>
    Private _listeButtonsDepartRetraite As List(Of Button)

    Public WriteOnly Property AgeDepartTauxPlein() As Dordabex.Communs.Communs.Age
        Set(ByVal value As Dordabex.Communs.Communs.Age)
            _ageDepartTauxPlein = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the chart every time the control becomes visible, so the labels and buttons
    ''' follow the current value of AgeDepartTauxPlein.
    ''' </summary>
    Private Sub ucGraphPensionsRetraite_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged


        If Me.Visible Then
            InitialiserGraphique()
        End If


    End Sub

    Public Sub InitialiserGraphique()

        ' ListeAgesPensions is refilled by CreerButtonDepartRepousse in the same order as the
        ' buttons.
        ListeAgesPensions.Clear()

        ucGraphWPF_Histo_PR.Titre = " Evolution des pensions de retraite entre âge de départ et âge requis pour le taux plein "
        ucGraphWPF_Histo_PR.CoefficientEchelle = 1
        ucGraphWPF_Histo_PR.PaletteCouleurs = New List(Of String)({"#FF7D7A7A", "#FF00A7A8"})
        ucGraphWPF_Histo_PR.UneCouleurParBarre = False
        ucGraphWPF_Histo_PR.XAxisLabels = New List(Of String)(Communs.RenvoyerLibellesAgesPensionsRetraite(_ageDepartTauxPlein, Communs.NbAnneesPensionsEtudeEnCours))

        _labelsAgesEtendus = Me.ucGraphWPF_Histo_PR.XAxisLabels.Count > 0 AndAlso _
        Me.ucGraphWPF_Histo_PR.XAxisLabels(0).Contains("et ")

        ucGraphWPF_Histo_PR.YAxisLabel = "(€)"
        ucGraphWPF_Histo_PR.AbscisseEnZero = True

        ' Removing the old buttons first matters: without SupprimerButtonDepartRepousse,
        ' buttons from an earlier initialisation would stay in Controls under the same names.
        _listeButtonsDepartRetraite = New List(Of Button)

        SupprimerButtonDepartRepousse()

        ' The loop counts down from NbAnneesPensionsEtudeEnCours and creates one button per
        ' chart point, skipping negative offsets. For example, N = 4 with 3 points creates
        ' buttons 4, 3 and 2, and the inserts at the front leave the list as 2, 3, 4.
        For i As Integer = Communs.NbAnneesPensionsEtudeEnCours To Communs.NbAnneesPensionsEtudeEnCours + 1 - ucGraphWPF_Histo_PR.ListeDePoints.Count Step -1
            If i >= 0 Then
                CreerButtonDepartRepousse(i)
            End If
        Next

        ' The buttons are positioned only by PlacerButtonsDepartRetraite, which this method
        ' does not call.
        ucGraphWPF_Histo_PR.DessinerGraphique()
    End Sub

    Private Sub ChangerDynamiquementAgeDepartRetraite(ByVal anneeN As Integer)
        If MessageBox.Show("Souhaitez-vous modifier votre date de départ en retraite ?", "Recalcul des pensions", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The offset is relative to the current departure index. For example, choosing 3
            ' when the current index is 1 gives +2, so two years are added to the date answer.
            Dim indexAgeRetraiteOrigine As Integer = ZendaTro.Dordabex.FonctionsRetraite.ObtenirIndexDepartRetraiteActuel(monCalculateur, NbAnneesPensionsEtudeEnCours)
            Dim décalage As Integer = anneeN - indexAgeRetraiteOrigine


            ' Everything in this block runs only when answer 987 exists and its Libelle parses
            ' as a date.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(987) AndAlso IsDate(monCalculateur.ReponsesAuxQuestions(987).Libelle) Then
                With monCalculateur.ReponsesAuxQuestions(987)
                    Dim nouvelleDate As Date = CDate(monCalculateur.ReponsesAuxQuestions(987).Libelle)
                    nouvelleDate = nouvelleDate.AddYears(décalage)
                    .Libelle = nouvelleDate.ToShortDateString
                    monCalculateur.ReponsesAuxQuestions(987).modifie = True
                    Dim nouvelAge As Integer = CDate(CDate(monCalculateur.ReponsesAuxQuestions(987).Libelle)).Year

                    ZendaTro.Dordabex.FonctionsRetraite.AjouterEntierAnneeFuture(monCalculateur, décalage, anneeN)

                    If CodeOutilEnCours = "Dordabex2" Then
                        Dim listeRegimesFuturs As List(Of ZendaTro.Regimes) = ZendaTro.Dordabex.FonctionsRetraite.ObtenirRegimesFuturs(monCalculateur)
                        Dim reg As ZendaTro.Regimes
                        For Each reg In listeRegimesFuturs
                            ' Single quotes are doubled so that client and regime codes cannot
                            ' break the Select filter. Only careers starting in the current
                            ' year or later are shortened.
                            Dim listeLignesCarrieree As DataRow() = monCalculateur.tableIndexCarrieres.[Select]("Client = '" & Replace(ClientEnCours.Code, "'", "''") & "' AND Regime ='" & Replace(reg.Code, "'", "''") & "' AND AnneeDebut >= " & Now.Year)
                            If listeLignesCarrieree IsNot Nothing AndAlso listeLignesCarrieree.Length > 0 Then

                                For Each drCarriere As DataRow In listeLignesCarrieree
                                    Dim carriere As ZendaTro.CarrieresPeriodes = CType(monCalculateur.htCarrieres(drCarriere("CleCarriere")), ZendaTro.CarrieresPeriodes)
                                    ' Each matching career now ends on January 1 of the new
                                    ' departure year, and is recalculated and saved.
                                    carriere.DateFin = New Date(CDate(monCalculateur.ReponsesAuxQuestions(987).Libelle).Year, 1, 1)
                                    carriere.RecalculerDonneesPeriode(monCalculateur)
                                    carriere.UpdateCarrieresPeriodes()

                                Next
                            End If
                        Next
                    End If


                End With
            End If

            ' The surcote quarter count is set to 0 before the pension answers are selected
            ' again for the new index.
            ZendaTro.Dordabex.FonctionsRetraite.NbTrimestreSurcote = 0

            ZendaTro.Dordabex.FonctionsRetraite.SelectionnerReponsesPensionsDiagnosticRetraite(monCalculateur, anneeN, indexAgeRetraiteOrigine, False, ClientEnCours.Code, EtudeCourante.Numero, False)

            ' The key is "N" followed by the chosen offset, for example "N2".
            ZendaTro.DonneesRubriqueCalcul.SauverToutesLesValeursDans(monCalculateur.HtRubriques, "ACTUEL", "N" & anneeN, True)

            ' Repositioning after the recalculation lets the hidden button and the arrow
            ' follow the new departure index.
            PlacerButtonsDepartRetraite()
            PlacerFlecheAnneeDepart()
        End If

    End Sub


    Private Sub btnAgeN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAge.Click
        Dim anneeN As Integer
        ' Only the last character of the button name is parsed. For example, "btnAgeN3" gives
        ' 3, while the template "btnAge" ends in "e", fails the parse and does nothing.
        If Integer.TryParse(CType(sender, Button).Name(CType(sender, Button).Name.Length - 1), anneeN) Then
            ChangerDynamiquementAgeDepartRetraite(anneeN)
        End If
    End Sub

    Private Sub SupprimerButtonDepartRepousse()
        Try
            Dim listeControlesASupprimer = New List(Of Control)
            For Each c As Control In Me.Controls
                ' Dynamic buttons are found by the "btnAgeN" prefix. They are collected first
                ' and removed afterwards, because removing controls while enumerating Controls
                ' would change the collection mid-loop.
                If c.Name.Contains("btnAgeN") AndAlso Me.Controls.Contains(c) Then
                    listeControlesASupprimer.Add(c)
                End If
            Next
            For Each ctrl In listeControlesASupprimer
                Me.Controls.Remove(ctrl)
                ctrl.Dispose()
            Next

        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucGraphPensionsRetraite.SupprimerButtonDepartRepousse")
        End Try
    End Sub
    Private Function CreerButtonDepartRepousse(ByVal anneesSupplementaires As Integer) As Button
        Dim button As New Button
        button.Image = btnAge.Image
        button.Name = "btnAgeN" & anneesSupplementaires
        ' Maps a year offset to a label index. For example, N = 4 with 3 labels gives a first
        ' index of 2, so button 2 uses label 0.
        Dim indexPremierPointAAfficher As Integer = Communs.NbAnneesPensionsEtudeEnCours + 1 - Me.ucGraphWPF_Histo_PR.XAxisLabels.Count
        button.Text = ucGraphWPF_Histo_PR.XAxisLabels.Item(anneesSupplementaires - indexPremierPointAAfficher)

        If _labelsAgesEtendus Then
            button.Height = 30
            button.Width = 80
        End If

        ' Prepending here keeps ListeAgesPensions in step with _listeButtonsDepartRetraite.
        ListeAgesPensions.Insert(0, button.Text)

        button.Font = btnAge.Font
        button.ForeColor = btnAge.ForeColor
        button.Visible = True
        AddHandler button.Click, AddressOf btnAgeN_Click
        Me.Controls.Add(button)
        button.BringToFront()
        _listeButtonsDepartRetraite.Insert(0, button)
        Return button

    End Function


    Public Sub PlacerButtonsDepartRetraite()
        ' The row sits 45 pixels above the template button, or 56 pixels above it when the
        ' labels are extended, since those buttons are 30 pixels high.
        Dim Y As Integer = btnAge.Location.Y - 45
        If _labelsAgesEtendus Then
            Y = btnAge.Location.Y - 56
        End If


        ' Does nothing before InitialiserGraphique has built the list, except refresh the
        ' control.
        If _listeButtonsDepartRetraite IsNot Nothing AndAlso _listeButtonsDepartRetraite.Count > 0 Then

            Dim indexAgeRetraiteActuelle As Integer = ZendaTro.Dordabex.FonctionsRetraite.ObtenirIndexDepartRetraiteActuel(monCalculateur, NbAnneesPensionsEtudeEnCours)

            Dim i As Integer = 0
            Dim abscisse As Double?

            For Each bt As Button In _listeButtonsDepartRetraite

                abscisse = ucGraphWPF_Histo_PR.ObtenirAbscisse(i)

                If abscisse.HasValue Then
                    ' Centres the button on its bar. For example, an abscissa of 200 and a
                    ' width of 80 put the left edge at 160.
                    bt.Location = New System.Drawing.Point(CInt(abscisse.Value - (bt.Width / 2)), Y)
                    bt.Visible = True
                    bt.BringToFront()
                Else
                    bt.Visible = False
                End If

                ' The button of the age already selected is hidden, even when its bar has a
                ' position, so the user can only pick another age.
                If i = indexAgeRetraiteActuelle Then
                    bt.Visible = False
                End If

                i = i + 1
            Next
        End If

        Me.Refresh()

    End Sub


    Public Sub PlacerFlecheAnneeDepart()
        Try
            Dim indexAgeDepart As Integer = ZendaTro.Dordabex.FonctionsRetraite.ObtenirIndexDepartRetraiteActuel(monCalculateur, NbAnneesPensionsEtudeEnCours)

            ' The arrow is hidden first, so it stays hidden when the bar has no coordinates or
            ' an exception is logged.
            ucGraphWPF_Histo_PR.imgFlecheGrise.Visibility = Windows.Visibility.Hidden
            Dim coordonnees As DevExpress.Xpf.Charts.ControlCoordinates = ucGraphWPF_Histo_PR.ObtenirCoordonneesHautBarre(indexAgeDepart)
            If coordonnees IsNot Nothing Then
                ' Centres the arrow horizontally on the bar top and puts its bottom edge 10
                ' units above it.
                ucGraphWPF_Histo_PR.imgFlecheGrise.Margin = New Windows.Thickness(coordonnees.Point.X - ucGraphWPF_Histo_PR.imgFlecheGrise.Width / 2, coordonnees.Point.Y - ucGraphWPF_Histo_PR.imgFlecheGrise.Height - 10, 0, 0)
                ucGraphWPF_Histo_PR.imgFlecheGrise.Visibility = Windows.Visibility.Visible
            End If
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucGraphPensionsRetraite.PlacerFlecheAnneeDepart()")
        End Try

    End Sub

End Class
