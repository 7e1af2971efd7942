Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns False at the first failure, either a failed check or an exception, and True only
    ''' after the chart data, notes, conclusions and productivity type are all filled. The first Try
    ''' runs the optimum and checks the four key values. The second Try turns the two result tables
    ''' and the calculator's rubriques into data for UcGraphOptimum1 and UcRapports1.
    ''' </summary>
    Public Function LancerLesCalculsOptimum() As Boolean

        Dim TableauReponse As DataTable = Nothing
        Dim TableauResultat As DataTable = Nothing

        ' The bars table is rebuilt on every call, with columns X and Texte. Old rows and columns
        ' from an earlier run therefore never carry over into the loop over OPT_Graph_Barre below.
        Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.BarresVerticales = New DataTable

        Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.BarresVerticales.Columns.Add("X")
        Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.BarresVerticales.Columns.Add("Texte")


        ' dtdebut marks the start, dtdebut2 the end of the optimum, and dtfin the end of chart
        ' preparation. They feed only the two development-mode timing messages.
        Dim dtdebut, dtdebut2, dtfin As DateTime
        ' After the optimum call, this value is shown in the development-mode message as the
        ' number of rounds.
        Dim nbresultat As Integer = 0

        dtdebut = Now

        ' These four values come from the OPTIMUM_Salaire rubrique and are compared in a fixed
        ' order just below.
        Dim maxiaActuel As Double
        Dim maxiaOptimum As Double
        Dim maxiaMaximum As Double
        Dim maxiaMinimum As Double

        Try

            Communs.monCalculateur.preparerCalculateur(-2)

            ' Both tables start as Nothing and are read in the second Try, so this call must set
            ' them. If monCalculateur is not a CalculateurOptimum, CType throws
            ' InvalidCastException, which the Catch logs before returning False.
            CType(Communs.monCalculateur, ZendaTro.Dordabex.CalculateurOptimum).optimum(TableauReponse, TableauResultat, "20000", nbresultat, Communs.ClientEnCours.Code, Communs.EtudeCourante.Numero)

            Dim d As ZendaTro.DonneesRubriqueCalcul = Communs.monCalculateur.renvoiRubrique("OPTIMUM_Salaire")

            ' CDbl throws if a key has no convertible result, and that also ends in the Catch with
            ' False.
            maxiaActuel = CDbl(d.resultats("ACTUEL"))
            maxiaOptimum = CDbl(d.resultats("OPTIMUM"))
            maxiaMaximum = CDbl(d.resultats("MAXIMUM"))
            maxiaMinimum = CDbl(d.resultats("MINIMUM"))

            ' Only the first failing check is reported. Example: ACTUEL 30, MINIMUM 40, MAXIMUM 35
            ' passes the first test (30 is not above 35) but fails the second (40 > 35), so the
            ' OPT_MSG_MinMax comment text is shown.
            If maxiaActuel > maxiaMaximum Then
                ZendaTro.Communs.MessageBoxONYX(Communs.monCalculateur.renvoiDonnee("OPT_MSG_ActuelleMax").commentaire, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            ElseIf maxiaMinimum > maxiaMaximum Then
                ZendaTro.Communs.MessageBoxONYX(Communs.monCalculateur.renvoiDonnee("OPT_MSG_MinMax").commentaire, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            ElseIf maxiaMinimum > maxiaOptimum Then
                ZendaTro.Communs.MessageBoxONYX(Communs.monCalculateur.renvoiDonnee("OPT_MSG_MinOptimale").commentaire, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Return False
            End If
        Catch ex As Exception
            ' Exceptions here are only logged under "optimum"; the user sees no message and the
            ' caller gets False.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "optimum")
            Return False
        End Try

        Try

            ' Lets the window repaint and handle pending messages between the long optimum run and
            ' the chart building.
            System.Windows.Forms.Application.DoEvents()

            dtdebut2 = Now
            If ZendaTro.VariablesConstantesOnyx.ModeDeveloppementOnyx Then ZendaTro.Communs.MessageBoxONYX(nbresultat.ToString & " tours en " & dtdebut2.Subtract(dtdebut).TotalSeconds.ToString & "(s)", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

            ' Builds a filter and sort from column 1's name, keeping rows whose column 1 is at
            ' least 0, in ascending order. The curve is therefore drawn left to right along that
            ' column.
            Dim resultats() As DataRow = TableauResultat.Select(TableauResultat.Columns(1).ToString & " >= 0", TableauResultat.Columns(1).ToString & " ASC")

            ' The minimum is seeded high and the maximum at 0 so the first real value replaces
            ' both. All values are in thousands. If no row or case contributes, the bounds stay at
            ' 1000000 and 0.
            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.MinimumDividendes = 1000000
            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.MaximumDividendes = 0

            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.ListeDePoints.Clear()

            For i As Integer = 0 To resultats.Length - 1
                With Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1
                    .MinimumDividendes = Math.Min(.MinimumDividendes, CDbl(resultats(i).Item(2)) / 1000)
                    .MaximumDividendes = Math.Max(.MaximumDividendes, CDbl(resultats(i).Item(2)) / 1000)
                    ' Each point uses column 1 / 1000 as X and column 0 / 1000 as Y; column 2 only
                    ' widens the dividend range. Example: row (45000, 30000, 12000) gives point
                    ' (30, 45) and dividend value 12.
                    .ListeDePoints.Add(New DevExpress.XtraCharts.SeriesPoint(CDbl(resultats(i).Item(1)) / 1000, New Double() {CDbl(resultats(i).Item(0)) / 1000}))
                End With
            Next

            ' Cleared so it holds only this run's named points, keyed by each row's nomCalcul.
            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.ListeDePointsRemarquables.Clear()

            ' Each row of TableauReponse names one case through nomCalcul, such as ACTUEL, OPTIMUM
            ' or MINIMUM. Every case is skipped entirely when the OPTIMUM_RevenuDisponible
            ' rubrique has no results.
            For Each resultat As DataRow In TableauReponse.Rows

                Dim drD As ZendaTro.DonneesRubriqueCalcul = Communs.monCalculateur.renvoiRubrique("OPTIMUM_RevenuDisponible")
                If Not drD.resultats Is Nothing Then
                    With Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1
                        ' The dividend range is widened with each case's dividends so the axis
                        ' also covers the remarkable points, not only the curve.
                        .MinimumDividendes = Math.Min(.MinimumDividendes, CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Dividendes").resultats(resultat.Item("nomCalcul"))) / 1000)
                        .MaximumDividendes = Math.Max(.MaximumDividendes, CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Dividendes").resultats(resultat.Item("nomCalcul"))) / 1000)

                        ' The label of answer 145 selects the source of net pay. "TNS" reads
                        ' OPTIMUM_Salaire; any other label reads TAB_OptiSAL_Détaillé_SalaireNet1.
                        Dim AffichageExplication As ZendaTro.Reponse = Communs.monCalculateur.RenvoiReponse(145)
                        Dim libelle = AffichageExplication.Libelle
                        If CStr(resultat.Item("nomCalcul")) = "ACTUEL" Then
                            ' Unlike the chart coordinates, the dividend and pay amounts stored
                            ' here are not divided by 1000.
                            .DividendesActuels = CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Dividendes").resultats(resultat.Item("nomCalcul")))
                            If libelle = "TNS" Then
                                .RemuNetActuelles = CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Salaire").resultats(resultat.Item("nomCalcul")))
                            Else
                                .RemuNetActuelles = CDbl(Communs.monCalculateur.renvoiRubrique("TAB_OptiSAL_Détaillé_SalaireNet1").resultats(resultat.Item("nomCalcul")))
                            End If
                        End If
                        If CStr(resultat.Item("nomCalcul")) = "OPTIMUM" Then
                            .DividendesOptimum = CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Dividendes").resultats(resultat.Item("nomCalcul")))

                            If libelle = "TNS" Then
                                .RemuNetOptimum = CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Salaire").resultats(resultat.Item("nomCalcul")))
                            Else
                                .RemuNetOptimum = CDbl(Communs.monCalculateur.renvoiRubrique("TAB_OptiSAL_Détaillé_SalaireNet1").resultats(resultat.Item("nomCalcul")))
                            End If
                        End If
                        ' For MINIMUM only the dividends are stored; no net pay is kept for that
                        ' case.
                        If CStr(resultat.Item("nomCalcul")) = "MINIMUM" Then
                            .DividendesMinimum = CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Dividendes").resultats(resultat.Item("nomCalcul")))
                        End If
                        ' Every case row gets a point, not only the three above. X is salary /
                        ' 1000 and Y is disposable income / 1000, keyed by the case name.
                        .ListeDePointsRemarquables.Add(CStr(resultat.Item("nomCalcul")), New DevExpress.XtraCharts.SeriesPoint(CDbl(Communs.monCalculateur.renvoiRubrique("OPTIMUM_Salaire").resultats(resultat.Item("nomCalcul"))) / 1000, New Double() {CDbl(drD.resultats(resultat.Item("nomCalcul"))) / 1000}))
                    End With
                End If
            Next

            ' Récupération des informations pour le graph
            'Les Barres Verticales Translucides
            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.BarresVerticales.Rows.Clear()
            ' Each header row's RE_Code leads to a value row whose "valeur" names a rubrique. A
            ' bar is drawn at that rubrique's ACTUEL result. Example: ACTUEL 60000 gives X = 60.
            For Each resultat As DataRow In Communs.monCalculateur.recherche.rechercheEntete("OPT_Graph_Barre")
                Dim nouvelleLigne As DataRow = Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.BarresVerticales.NewRow
                Dim ligneBarre As DataRow = Communs.monCalculateur.recherche.rechercheValeur(resultat.Item("RE_Code"))

                If Not ligneBarre Is Nothing Then
                    Dim DRC As ZendaTro.DonneesRubriqueCalcul = Communs.monCalculateur.renvoiRubrique(ligneBarre.Item("valeur"))
                    If Not DRC Is Nothing Then
                        If Not DRC.resultats Is Nothing AndAlso DRC.resultats.Count <> 0 Then
                            If Not DRC.resultats("ACTUEL") Is Nothing Then
                                nouvelleLigne.Item("X") = CDbl(Communs.monCalculateur.renvoiRubrique(ligneBarre.Item("valeur")).resultats("ACTUEL")) / 1000
                                nouvelleLigne.Item("Texte") = CType(Communs.monCalculateur.renvoiRubrique(ligneBarre.Item("valeur")), ZendaTro.DonneesRubriques).libelle
                            End If
                        End If
                    End If
                End If
                ' A new row's X stays DBNull unless every lookup above succeeded, so bars without
                ' an ACTUEL result are dropped.
                If Not IsDBNull(nouvelleLigne.Item("X")) Then
                    Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.BarresVerticales.Rows.Add(nouvelleLigne)
                End If
            Next

            'Les Textes
            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Textes.Rows.Clear()
            ' Unlike BarresVerticales, the Textes table is not created here, so it must already
            ' have Texte and TexteLong columns.
            For Each resultat As DataRow In Communs.monCalculateur.recherche.rechercheEntete("OPT_Text_")

                Dim nouvelleLigne As DataRow = Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Textes.NewRow

                Dim ligneBarre As DataRow = Communs.monCalculateur.recherche.rechercheValeur(resultat.Item("RE_Code"))

                If Not ligneBarre Is Nothing Then
                    Dim DR As ZendaTro.DonneesReferences = Communs.monCalculateur.renvoiDonnee(ligneBarre.Item("valeur"))
                    If Not DR Is Nothing Then
                        If Not String.IsNullOrEmpty(DR.valeurText) Then
                            nouvelleLigne.Item("Texte") = DR.valeurText
                            nouvelleLigne.Item("TexteLong") = DR.commentaire
                        End If

                        ' Rows are added only when a non-empty valeurText was copied into Texte.
                        If Not IsDBNull(nouvelleLigne.Item("Texte")) Then
                            Communs.FenetrePrincipale.UcSynthese1.UcGraphOptimum1.Textes.Rows.Add(nouvelleLigne)
                        End If
                    End If
                End If

            Next

            'Récupère les textes de conclusion
            If Communs.FenetrePrincipale.UcRapports1.TabTexteConclusion Is Nothing Then
                ' The list is created on first use and cleared on later runs, so conclusions from
                ' a previous study never remain.
                Communs.FenetrePrincipale.UcRapports1.TabTexteConclusion = New ArrayList
            Else
                Communs.FenetrePrincipale.UcRapports1.TabTexteConclusion.Clear()
            End If

            For Each resultat As DataRow In Communs.monCalculateur.recherche.rechercheEntete("Opt_TextConclu_")

                Dim ligneBarre As DataRow = Communs.monCalculateur.recherche.rechercheValeur(resultat.Item("RE_Code"))

                If Not ligneBarre Is Nothing Then
                    Dim DR As ZendaTro.DonneesReferences = Communs.monCalculateur.renvoiDonnee(ligneBarre.Item("valeur"))
                    If Not DR Is Nothing Then
                        If Not String.IsNullOrEmpty(DR.valeurText) Then
                            ' The test is on valeurText, but the stored text is the comment.
                            ' Conclusions keep the order in which rechercheEntete returns them.
                            Communs.FenetrePrincipale.UcRapports1.TabTexteConclusion.Add((DR.commentaire))
                        End If
                    End If
                End If

            Next

            'Type de productivite
            Communs.FenetrePrincipale.UcRapports1.TypeProductivite = String.Empty
            ' If several productivity entries have a non-empty valeurText, the last one wins. If
            ' none do, the type stays empty.
            For Each resultat As DataRow In Communs.monCalculateur.recherche.rechercheEntete("Opt_Productivite")

                Dim ligneBarre As DataRow = Communs.monCalculateur.recherche.rechercheValeur(resultat.Item("RE_Code"))

                If Not ligneBarre Is Nothing Then
                    Dim DR As ZendaTro.DonneesReferences = Communs.monCalculateur.renvoiDonnee(ligneBarre.Item("valeur"))
                    If Not DR Is Nothing Then
                        If Not String.IsNullOrEmpty(DR.valeurText) Then
                            Communs.FenetrePrincipale.UcRapports1.TypeProductivite = DR.valeurText
                        End If
                    End If
                End If

            Next

            dtfin = Now
            ' The development-mode message times only the chart preparation, from dtdebut2 to
            ' dtfin.
            If ZendaTro.VariablesConstantesOnyx.ModeDeveloppementOnyx Then ZendaTro.Communs.MessageBoxONYX("Préparation des graphiques : " & dtfin.Subtract(dtdebut2).TotalSeconds.ToString & "(s)", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)

            Return True

        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucCalcul.LancerLesCalculsOptimum")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' All work is delegated to LancerCalculs; this Catch only logs what escapes it.
    ''' </summary>
    Private Sub bLancerCalcul_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bLancerCalcul.Click
        Try
            LancerCalculs()
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucCalcul.bLancerCalcul_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Puts the screen into a busy state, saves the answers, and saves career periods for
    ''' retirement studies. It then reloads the answers, adds default answers 964, 666 and 667, and
    ''' starts ThrCalcul on a new thread. Every early Exit Sub stops before the thread starts. The
    ''' method returns as soon as the thread is started, so the results are not ready when it
    ''' returns.
    ''' </summary>
    Public Sub LancerCalculs()
        Try

            bLancerCalcul.Visible = False
            pbarTorveren.IndexImageDepart = 2
            pbarTorveren.Enabled = True
            CycleBandeau.Enabled = True

            Cursor = System.Windows.Forms.Cursors.WaitCursor
            Label1.Location = New System.Drawing.Point(178, 446)

            ' The study type is read from NoteInterne in upper case. The same comparison later
            ' decides career saving, conjoint handling, the label texts and the results reset.
            If Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                Label1.Text = "Initialisation du diagnostic"
            Else
                Label1.Text = "Initialisation des calculs"
            End If

            System.Windows.Forms.Application.DoEvents()

            Try

                Try
                    Label1.Text = "Mise à jour des réponses aux questions !"
                    System.Windows.Forms.Application.DoEvents()
                    ' A False return is logged with no exception object and stops the run before
                    ' any calculation starts.
                    If Not ZendaTro.Reponse.mettreAjour(Communs.monCalculateur.ReponsesAuxQuestions, Communs.EtudeCourante.Numero, Communs.ClientEnCours.Code) Then
                        Label1.Text = "Erreur lors de la mise à jours des réponses"
                        ZendaTro.Welvovo.Core.LoggingManager.LogException(Nothing, "Dordabex -> Calculs -> Mise à jour des résultats")
                        RetablirBoutonCalcul()
                        Exit Sub
                    End If
                Catch ex As Exception
                    Label1.Text = "Erreur lors de la mise à jours des réponses"
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "Dordabex -> Calculs -> Mise à jour des résultats")
                    RetablirBoutonCalcul()
                    Exit Sub
                End Try

                ' Career periods are saved only for retirement diagnostics and retirement
                ' optimisations.
                If Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC RETRAITE" OrElse Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "OPTIMISATION RETRAITE" Then
                    Try
                        Label1.Text = "Mise à jour des carrières !"
                        System.Windows.Forms.Application.DoEvents()
                        ' When the delete returns -1, the update is skipped without an error and
                        ' the run continues. Otherwise the stored periods are replaced from
                        ' htCarrieres.
                        If Not ZendaTro.CarrieresPeriodes.DeleteCarrieresPeriodes(Communs.ClientEnCours.Code, Communs.EtudeCourante.Numero, Nothing) = -1 Then
                            If Not ZendaTro.CarrieresPeriodes.mettreAJour(Communs.monCalculateur.htCarrieres, Communs.ClientEnCours.Code, Communs.EtudeCourante.Numero) Then
                                Label1.Text = "Erreur lors de la mise à jours des carrières"
                                ZendaTro.Welvovo.Core.LoggingManager.LogException(Nothing, "Dordabex -> Calculs -> Mise à jour des carrières")
                                RetablirBoutonCalcul()
                                Exit Sub
                            End If
                        End If
                    Catch ex As Exception
                        Label1.Text = "Erreur lors de la mise à jours des carrières"
                        ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "Dordabex -> Calculs -> Mise à jour des carrières")
                        RetablirBoutonCalcul()
                        Exit Sub
                    End Try
                End If

                ' The answers are reloaded after saving, and the next check stops the run when the
                ' reload leaves none.
                Communs.Fonctions.ChargerReponsesQuestions(Communs.ClientEnCours.Code, Communs.EtudeCourante.Numero, True)

                If Communs.monCalculateur.ReponsesAuxQuestions Is Nothing OrElse Communs.monCalculateur.ReponsesAuxQuestions.Count = 0 Then
                    Label1.Text = "Erreur dans les données"
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(Nothing, "Dordabex -> Calculs -> Aucune réponses trouvées pour le calcul")
                    RetablirBoutonCalcul()
                    Exit Sub
                End If


                ' Gestion de l'associaition du conjoint à l'étude
                Communs.monCalculateur.ReponsesAuxQuestions.Add(964, New ZendaTro.Reponse("964", Communs.ClientEnCours.Code, -1, "Non", "", CDate("01/01/0001"), "", False))


                ' Answer 964 was just added with the label "Non". Only LancerCalculsConjoint can
                ' set it to "Oui", and the non-retirement branch below sets "Non" again.
                Dim associerLeConjoint As Boolean = False

                If Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC RETRAITE" OrElse Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "OPTIMISATION RETRAITE" Then
                    If associerLeConjoint Then
                        LancerCalculsConjoint()
                    End If
                Else
                    Communs.monCalculateur.ReponsesAuxQuestions(964).Libelle = "Non"
                End If

                ' Gestion de Carrière modifiée par Période

                Dim questioncourante As Integer = 666
                ' Answers 666 and 667 are added with value "0" only when missing, so answers
                ' already saved keep their values. ToString("000") turns 666 into "666".
                If Not Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(questioncourante) Then
                    Communs.monCalculateur.ReponsesAuxQuestions.Add(questioncourante, New ZendaTro.Reponse(questioncourante.ToString("000"), Communs.ClientEnCours.Code, Communs.EtudeCourante.Numero, "0", "", Now, "Admin", False))
                End If


                questioncourante = 667
                If Not Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(questioncourante) Then
                    Communs.monCalculateur.ReponsesAuxQuestions.Add(questioncourante, New ZendaTro.Reponse(questioncourante.ToString("000"), Communs.ClientEnCours.Code, Communs.EtudeCourante.Numero, "0", "", Now, "Admin", False))
                End If

            Catch ex As Exception
                ' Like the early exits above, an exception here is logged and the run stops before
                ' the calculation thread starts.
                Label1.Text = "Erreur lors des calculs"
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "Dordabex -> Calculs -> Préparation du calculateur")
                RetablirBoutonCalcul()
                Exit Sub
            End Try

            ' The lower buttons and, below, the menu panel are locked before the thread starts;
            ' this method never unlocks them.
            Communs.FenetrePrincipale.BloquerBtnBas(True)

            ' Stored rubrique results are reset unless the study note contains " - PHASE 2", so a
            ' phase-2 study runs on top of the earlier results.
            If Not Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper.Contains(" - PHASE 2") Then Communs.monCalculateur.ReInitialiserResultatsHtRubriques()


            If Communs.Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                Label1.Text = "Diagnostic en cours... veuillez patienter !"
            Else
                Label1.Text = "Calculs en cours... veuillez patienter !"
            End If
            System.Windows.Forms.Application.DoEvents()


            Communs.FenetrePrincipale.pnlMenu.Enabled = False

            ' ThrCalcul runs on a dedicated thread at the highest priority, while this method
            ' returns to the UI right away.
            Dim thrCalculLazy As System.Threading.Thread = New System.Threading.Thread(AddressOf ThrCalcul)
            thrCalculLazy.Priority = System.Threading.ThreadPriority.Highest
            thrCalculLazy.Start()

        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucCalcul.LancerLesCalculs")
        End Try

    End Sub

    ''' <summary>
    ''' Sets answer 964 to "Oui" when the client has a spouse with a retirement diagnostic study,
    ''' and loads that study's answers into ReponsesAuxQuestionsConjoint. Without a spouse, or
    ''' without such a study, 964 goes back to "Non" and the user is told by MsgBox.
    ''' </summary>
    Private Sub LancerCalculsConjoint()
        ' Test d'intégration du conjoint
        If Communs.ClientEnCours.Conjoint IsNot Nothing Then
            Communs.monCalculateur.ReponsesAuxQuestions(964).Libelle = "Oui"
            ' Only the first study in the returned list is used when the spouse has more than one
            ' retirement diagnostic.
            Dim listeEtudeConjoint As ArrayList = ZendaTro.Etude.ListeEtude(Communs.ClientEnCours.Conjoint.Code, 0, False, Nothing, Nothing, False, False, False, Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, Nothing)
            If listeEtudeConjoint.Count > 0 Then
                Dim numeroEtudeConjoint As Integer = CType(listeEtudeConjoint(0), ZendaTro.Etude).Numero
                Communs.monCalculateur.ReponsesAuxQuestionsConjoint = ZendaTro.Reponse.ListeReponseHT(Communs.ClientEnCours.Conjoint.Code, numeroEtudeConjoint)
                If Communs.monCalculateur.ReponsesAuxQuestionsConjoint Is Nothing OrElse Communs.monCalculateur.ReponsesAuxQuestionsConjoint.Count = 0 Then
                    ' The label is moved left so the error text shows at this position instead of
                    ' the usual one.
                    Label1.Location = New System.Drawing.Point(150, 446)
                    Label1.Text = "Erreur dans les données"
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(Nothing, "Dordabex -> Calculs -> Aucune réponses trouvées pour le calcul")
                    Return
                End If
            Else
                Communs.monCalculateur.ReponsesAuxQuestions(964).Libelle = "Non"
                MsgBox("Le conjoint n'a pas effectué d'étude complète. Il ne sera donc pas associé à cette étude.")
                Return
            End If
        Else
            Communs.monCalculateur.ReponsesAuxQuestions(964).Libelle = "Non"
            MsgBox("Aucun conjoint n'est associé à votre client. Le calcul ne pourra donc pas prendre en compte de conjoint.")
        End If
    End Sub

    Private Sub RetablirBoutonCalcul()
        bLancerCalcul.Visible = True
        pbarTorveren.Enabled = False
        CycleBandeau.Enabled = False
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub


End Class
