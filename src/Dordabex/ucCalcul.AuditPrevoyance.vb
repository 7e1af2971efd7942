#Region "Imports"
Imports System.Collections.Generic
Imports ZendaTro
Imports ZendaTro.Welvovo
Imports ZendaTro.Welvovo.Core
Imports Infragistics.Win.UltraWinTabControl
Imports ZendaTro.Dordabex
Imports ZendaTro.Dordabex.Fonctions
Imports ZendaTro.Reponse
Imports Welvovo.Shared.Utils.RIS
Imports System.Windows
Imports Dordabex.Communs.Communs
#End Region

Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

#Region "Calculs assurance vie"

    ''' <summary>
    ''' Works out life annuity figures by recalculating chosen rubriques many times under different
    ''' answers to questions 711 and 1499. It then stores the results in donnees 2576 to 2578 and
    ''' 2580 to 2583 before a final full run. Question 711 is switched between two saved answers and
    ''' must end on the generation-factor answer it started with.
    ''' </summary>
    Private Sub CalculerRenteViagereLx()
        Try
            ' The calculator is prepared and fully computed first, because the reads below of
            ' rubriques 448063, 448006 and 119448 and of temporary answers 711 and 1283 take their
            ' values from this run.
            monCalculateur.preparerCalculateur(-2)
            monCalculateur.LancerTousLesCalculs()
            Dim tabRetour As New List(Of Integer)
            Dim Age As Integer = CInt(monCalculateur.renvoiRubrique(448063).resultat)
            ' Year index from which the sum stored in donnee 2581 starts. It is the smaller of the
            ' two rubrique results, so results of 25 and 30 give 25.
            Dim IndMaxGraph As Integer = Math.Min(CInt(monCalculateur.renvoiRubrique(448006).resultat), CInt(monCalculateur.renvoiRubrique(119448).resultat))
            ' Both answers are kept as strings so question 711 can be switched to the
            ' mortality-table answer and back. The mortality-table answer is later passed to CInt,
            ' so a non-numeric libellé throws into the Catch.
            Dim ReponseDeFacDeGenerations As String = monCalculateur.TempReponsesAuxQuestions.Item(711).Libelle
            Dim ReponseDeTableDeMortalites As String = monCalculateur.TempReponsesAuxQuestions.Item(1283).Libelle
            ' Temporary state for the first recalculation: 711 takes the mortality-table answer
            ' and 1499 takes the result of rubrique 448006.
            AffecterValeurAUneReponse(monCalculateur, 711, ReponseDeTableDeMortalites, False, ClientEnCours.Code, EtudeCourante.Numero, True)
            AffecterValeurAUneReponse(monCalculateur, 1499, monCalculateur.renvoiRubrique(448006).resultat, False, ClientEnCours.Code, EtudeCourante.Numero, True)
            ' Rubrique codes handed to ReCalculerRubriqueSpecifique along with the target 447995.
            ' The list is cleared and refilled before each later call, so no codes carry over from
            ' one call to the next.
            tabRetour.Add(447987)
            tabRetour.Add(447988)
            tabRetour.Add(448089)
            tabRetour.Add(448090)
            tabRetour.Add(448091)
            tabRetour.Add(448092)
            ' Donnees 2578 and 2576 are written only when the recalculation reports success. On
            ' failure they keep their previous values and the rubrique is logged.
            If monCalculateur.ReCalculerRubriqueSpecifique(447995, tabRetour) Then
                ' Results go through CDbl, so a non-numeric rubrique result throws into the Catch
                ' instead of being stored.
                monCalculateur.renvoiDonnee(2578).valeurNumerique = CDbl(monCalculateur.renvoiRubrique(447995).resultat)
                monCalculateur.renvoiDonnee(2576).valeurNumerique = CDbl(monCalculateur.renvoiRubrique(447987).resultat)
            Else
                LoggingManager.LogException("Rubrique 447995 en erreur", monCalculateur.renvoiRubrique(447995))
            End If
            ' Sets 711 back to the generation-factor answer and 1499 to the result of rubrique
            ' 119448 before 447989 is computed, so that value is obtained under the other pair of
            ' answers.
            AffecterValeurAUneReponse(monCalculateur, 711, ReponseDeFacDeGenerations, False, ClientEnCours.Code, EtudeCourante.Numero, True)
            AffecterValeurAUneReponse(monCalculateur, 1499, monCalculateur.renvoiRubrique(119448).resultat, False, ClientEnCours.Code, EtudeCourante.Numero, True)

            tabRetour.Clear()
            tabRetour.Add(447985)
            ' The rubrique datatable is reset before this recalculation. Inside the loop the same
            ' reset comes before 448023 and before 448010.
            monCalculateur.ReinitDatatableRubrique()
            If monCalculateur.ReCalculerRubriqueSpecifique(447989, tabRetour) Then
                monCalculateur.renvoiDonnee(2577).valeurNumerique = CDbl(monCalculateur.renvoiRubrique(447989).resultat)
            Else
                LoggingManager.LogException("Rubrique 447989 en erreur", monCalculateur.renvoiRubrique(447989))
            End If
            ' Three running totals, each summed over the loop and stored in donnees 2581, 2582 and
            ' 2583. A failed recalculation adds nothing for that year.
            Dim sommeCotisLx As Double = 0
            Dim sommeCotisatrio As Double = 0
            Dim sommeCotisFG As Double = 0
            ' Runs 121 passes, index 0 to 120. On each pass question 1499 is set to the index as
            ' text, so every rubrique recalculated inside sees that year's index.
            For IndexCompteur As Integer = 0 To 120
                AffecterValeurAUneReponse(monCalculateur, 1499, IndexCompteur.ToString(), False, ClientEnCours.Code, EtudeCourante.Numero, True)
                tabRetour.Clear()
                tabRetour.Add(447985)
                tabRetour.Add(447989)
                monCalculateur.ReinitDatatableRubrique()
                ' Adds the yearly result of 448023, computed under the generation-factor answer to
                ' 711, to the total for donnee 2582.
                If monCalculateur.ReCalculerRubriqueSpecifique(448023, tabRetour) Then
                    sommeCotisatrio += CDbl(monCalculateur.renvoiRubrique(448023).resultat)
                End If
                ' Recalculates 448006 with the same code list. Its success flag is not checked.
                monCalculateur.ReCalculerRubriqueSpecifique(448006, tabRetour)
                ' Switches 711 to the mortality-table answer for 448031 only. It is set back right
                ' after, so each pass starts and ends on the generation-factor answer.
                AffecterValeurAUneReponse(monCalculateur, 711, ReponseDeTableDeMortalites, False, ClientEnCours.Code, EtudeCourante.Numero, True)

                tabRetour.Clear()
                tabRetour.Add(447995)
                tabRetour.Add(447988)
                tabRetour.Add(448089)
                tabRetour.Add(448090)
                tabRetour.Add(448091)
                tabRetour.Add(448092)
                tabRetour.Add(447987)
                ' The yearly result of 448031, computed under the mortality-table answer with
                ' seven codes passed, goes into the total for donnee 2583.
                If monCalculateur.ReCalculerRubriqueSpecifique(448031, tabRetour) Then
                    sommeCotisFG += CDbl(monCalculateur.renvoiRubrique(448031).resultat)
                End If
                AffecterValeurAUneReponse(monCalculateur, 711, ReponseDeFacDeGenerations, False, ClientEnCours.Code, EtudeCourante.Numero, True)
                ' Only passes from IndMaxGraph onward feed donnee 2581. With IndMaxGraph at 25,
                ' that is passes 25 to 120, which makes 96 terms.
                If IndexCompteur >= IndMaxGraph Then
                    ' Donnee 2580 takes the mortality-table value for Age plus the index, from the
                    ' table whose number is the mortality-table answer. With Age 40 and
                    ' IndMaxGraph 25, the lookups run from age 65 to age 160.
                    monCalculateur.renvoiDonnee(2580).valeurNumerique = monCalculateur.recherche.ObtenirValeurTableDeMortalité(CInt(ReponseDeTableDeMortalites), IndexCompteur + Age)
                    tabRetour.Clear()
                    tabRetour.Add(447985)
                    tabRetour.Add(447989)
                    monCalculateur.ReinitDatatableRubrique()
                    If monCalculateur.ReCalculerRubriqueSpecifique(448010, tabRetour) Then
                        sommeCotisLx += CDbl(monCalculateur.renvoiRubrique(448010).resultat)
                    End If
                End If

            Next
            ' The totals are written once, after the loop, so each donnee receives the full sum
            ' over all passes.
            monCalculateur.renvoiDonnee(2581).valeurNumerique = sommeCotisLx
            monCalculateur.renvoiDonnee(2582).valeurNumerique = sommeCotisatrio
            monCalculateur.renvoiDonnee(2583).valeurNumerique = sommeCotisFG ' modif fonct 11/03/2020

            ' A final full computation after every donnee above has been set, so that this run
            ' sees the new values.
            monCalculateur.LancerTousLesCalculs()
        Catch ex As Exception
            ' Any exception stops all remaining steps, including the restoring of question 711,
            ' and is logged under the method name, then passed on to the caller.
            LoggingManager.LogException(ex, "CalculerRenteViagereLx")
            Throw
        End Try
    End Sub

#End Region


#Region "Calculs audit prévoyance"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' Fonction qui permet de faire les calculs audit prévoyance
    ''' </summary>
    ''' <param name="numeroEtape">phase de l'audit (1 ou 2)</param>
    ''' <returns>True si les calculs ont abouti</returns>
    ''' --------------------------------------------------------------------------------
    Private Function LancerLesCalculsAuditPrevoyance(ByVal numeroEtape As Integer) As Boolean

        Dim endDate As DateTime
        Dim estUnTNS As Boolean
        Dim suffixeSauvegarde As String = String.Empty
        Dim listeQuestions As List(Of Integer) = Nothing
        Try
            Label2.Text = "Démarrage des calculs..."
            Dim startDate As DateTime = DateTime.Now

            ' Phase 2 is marked only by this save suffix. An empty suffix in phase 1 is also what
            ' triggers the reset of the audit questions further down.
            If numeroEtape = 2 Then
                suffixeSauvegarde = "_PHASE2"
            End If
            ' indique la phase d'audit pour que les calculs sachent le faire
            FenetrePrincipale.AffecterPhaseAuditPrevoyance(numeroEtape)
            ' obtenir la liste des codes de questions spécifiques à l'audit
            listeQuestions = Question.ObtenirQuestionsEcran("AP_Contra2")
            ' Question codes from the seven audit screens are merged into one list. It is used
            ' only for the phase 1 reset of those answers.
            listeQuestions.AddRange(Question.ObtenirQuestionsEcran("AP_Contra3"))
            listeQuestions.AddRange(Question.ObtenirQuestionsEcran("AP_Contra4"))
            listeQuestions.AddRange(Question.ObtenirQuestionsEcran("AP_ConTNS2"))
            listeQuestions.AddRange(Question.ObtenirQuestionsEcran("AP_ConTNS3"))
            listeQuestions.AddRange(Question.ObtenirQuestionsEcran("AP_ConTNS4"))
            listeQuestions.AddRange(Question.ObtenirQuestionsEcran("AP_PropoFG"))

            Dim rep As Reponse
            ' Questions 1203, 1204, 1205 and 1518 are forced to "100" in both phases. An existing
            ' Reponse keeps its other fields and only its libellé changes; it is removed and added
            ' back because Add throws on a key already present. A missing answer is created for
            ' the current client.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1203) Then
                rep = monCalculateur.ReponsesAuxQuestions.Item(1203)
                rep.Libelle = "100"
                monCalculateur.ReponsesAuxQuestions.Remove(1203)
            Else
                rep = New Reponse("1203", ClientEnCours.Code, -1, "100", "", Now, "", False, Nothing)
            End If
            monCalculateur.ReponsesAuxQuestions.Add(1203, rep)
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1204) Then
                rep = monCalculateur.ReponsesAuxQuestions.Item(1204)
                rep.Libelle = "100"
                monCalculateur.ReponsesAuxQuestions.Remove(1204)
            Else
                rep = New Reponse("1204", ClientEnCours.Code, -1, "100", "", Now, "", False, Nothing)
            End If
            monCalculateur.ReponsesAuxQuestions.Add(1204, rep)
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1205) Then
                rep = monCalculateur.ReponsesAuxQuestions.Item(1205)
                rep.Libelle = "100"
                monCalculateur.ReponsesAuxQuestions.Remove(1205)
            Else
                rep = New Reponse("1205", ClientEnCours.Code, -1, "100", "", Now, "", False, Nothing)
            End If
            monCalculateur.ReponsesAuxQuestions.Add(1205, rep)
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1518) Then
                rep = monCalculateur.ReponsesAuxQuestions.Item(1518)
                rep.Libelle = "100"
                monCalculateur.ReponsesAuxQuestions.Remove(1518)
            Else
                rep = New Reponse("1518", ClientEnCours.Code, -1, "100", "", Now, "", False, Nothing)
            End If
            monCalculateur.ReponsesAuxQuestions.Add(1518, rep)

            ' éviter la réinitialisation en phase 2 :
            ' ne pas reinitialiser, laisser les donnees telles que saisies
            ' pour juste complément en phase 2
            monCalculateur.preparerCalculateur(-2)
            ' Phase 1 resets the answers to the audit screen questions. Phase 2 leaves them as
            ' entered.
            If String.IsNullOrEmpty(suffixeSauvegarde) Then
                monCalculateur.ReinitialiserReponsesQuestions(listeQuestions)
            End If
            monCalculateur.ReinitDatatableRubrique()
            monCalculateur.LancerTousLesCalculs() ' prépare aussi nbre de pers en fonction assises eco, avant de lancer les calculs

            '''''''''''''''''''''''''''''''''''
            ' sauver les donnees calculees actuelles, en leur donnant le suffixe _ACTUEL
            Dim htToutesDonneesCalculees As Generic.Dictionary(Of Integer, DonneesRubriqueCalcul)
            ' HtRubriques holds the rubriques from the full run just done. They are saved under
            ' "ACTUEL" in phase 1 and under "ACTUEL_PHASE2" in phase 2, so the two phases save
            ' under different names.
            htToutesDonneesCalculees = monCalculateur.HtRubriques
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(htToutesDonneesCalculees, "ACTUEL" & suffixeSauvegarde, "", False)

            ' ----------------------------------------------
            ' obtenir les données pour le tableau de synthèse :

            Dim listeRubs_AP_Inaptitude_col1 As New List(Of String)()
            ' The integer column lists go to the question overloads of RemplirListePoints and
            ' AjouterUnPoint, so they hold question codes. The string lists hold rubrique codes.
            Dim listeRubs_AP_Inaptitude_col2 As New List(Of Integer)()
            Dim listeRubs_AP_Inaptitude_col3 As New List(Of String)()
            Dim listeRubs_AP_Inaptitude_col4 As New List(Of String)()

            Dim listeRubs_AP_Invalidite_col1 As New List(Of String)
            Dim listeRubs_AP_Invalidite_col2 As New List(Of Integer)
            Dim listeRubs_AP_Invalidite_col3 As New List(Of String)
            Dim listeRubs_AP_Invalidite_col4 As New List(Of String)

            Dim listeRubs_AP_Deces_col1 As New List(Of String)
            Dim listeRubs_AP_Deces_col2 As New List(Of Integer)
            Dim listeRubs_AP_Deces_col3 As New List(Of String)
            Dim listeRubs_AP_Deces_col4 As New List(Of String)

            Dim listeRubs_AP_FG_col1 As New List(Of String)
            Dim listeRubs_AP_FG_col2 As New List(Of Integer)
            Dim listeRubs_AP_FG_col3 As New List(Of String)
            Dim listeRubs_AP_FG_col4 As New List(Of String)


            ' afin que les tableaux des onglets de synthèse de la phase 2 soient
            ' remplis différement
            ' c'est à dire avec les colonnes spéciales de calculs à date future en phase 2
            Dim LstStrListeRub_AP_DeboAgeAPAietlogxRES As List(Of Integer) = Nothing
            Dim LstStrListeRub_AP_DeboAgeAPAietlogxFP As List(Of Integer) = Nothing
            Dim LstStrListeRub_AP_DeboAgeAPAietlogxSO As List(Of Integer) = Nothing
            Dim LstStrListeRub_AP_DeboAgeAPAietlogxPrest As List(Of Integer) = Nothing

            ' The four extra series exist only in phase 2. In phase 1 they stay Nothing, and every
            ' use of them below is guarded by numeroEtape = 2.
            If numeroEtape = 2 Then
                LstStrListeRub_AP_DeboAgeAPAietlogxRES = New List(Of Integer)
                LstStrListeRub_AP_DeboAgeAPAietlogxFP = New List(Of Integer)
                LstStrListeRub_AP_DeboAgeAPAietlogxSO = New List(Of Integer)
                LstStrListeRub_AP_DeboAgeAPAietlogxPrest = New List(Of Integer)
            End If

            Dim ProdsInvaSepareEstNonNul_Voir As Reponse
            ' With no answer to question 145, or with a Nothing answer, the audit logs the problem
            ' and returns False before any chart is filled.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(145) Then
                ProdsInvaSepareEstNonNul_Voir = monCalculateur.ReponsesAuxQuestions.Item(145)

                If ProdsInvaSepareEstNonNul_Voir Is Nothing Then
                    LoggingManager.LogException(Nothing, "LancerLesCalculsAuditPrevoyance : Statut du client indéterminé !")
                    Return False
                End If
                ' The flag is True for every libellé except exactly "TNS".
                estUnTNS = Not (ProdsInvaSepareEstNonNul_Voir.Libelle = "TNS")
            Else
                LoggingManager.LogException(Nothing, "LancerLesCalculsAuditPrevoyance : Statut du client indéterminé !")
                Return False
            End If


            ' Fills the column lists by reference, based on the status flag and the phase. The
            ' charts below read the lists only after this call.
            InitialiserDonneesGraphiquesAuditPrevoyance(estUnTNS, _
                   numeroEtape, _
                   listeRubs_AP_Inaptitude_col1, _
                   listeRubs_AP_Inaptitude_col2, _
                   listeRubs_AP_Inaptitude_col3, _
                   listeRubs_AP_Invalidite_col1, _
                   listeRubs_AP_Invalidite_col2, _
                   listeRubs_AP_Invalidite_col3, _
                   listeRubs_AP_Deces_col1, _
                   listeRubs_AP_Deces_col2, _
                   listeRubs_AP_Deces_col3, _
                   listeRubs_AP_FG_col1, _
                   listeRubs_AP_FG_col2, _
                   listeRubs_AP_FG_col3, _
                   LstStrListeRub_AP_DeboAgeAPAietlogxRES, _
                   LstStrListeRub_AP_DeboAgeAPAietlogxFP, _
                   LstStrListeRub_AP_DeboAgeAPAietlogxSO, _
                   LstStrListeRub_AP_DeboAgeAPAietlogxPrest, _
                   listeRubs_AP_Inaptitude_col4, _
                   listeRubs_AP_Invalidite_col4, _
                   listeRubs_AP_Deces_col4, _
                   listeRubs_AP_FG_col4)
            '>>>2 partie inaptitude IJ
            Dim aucuneDonnee As Boolean = True


            ''Synthèse des graphs inaptitude, AJOUT de la colonne 4
            '************************************
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Inaptitude_col1, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.ListeDePoints, aucuneDonnee, True)
            ' Each chart starts with aucuneDonnee True and keeps it True only while every value
            ' plotted is numeric and zero or negative. For values 0, -5 and 120, the flag is True,
            ' then True, then False.
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Inaptitude_col2, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.ListeDePoints2, aucuneDonnee, True)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Inaptitude_col3, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.ListeDePoints3, aucuneDonnee, True)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Inaptitude_col4, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.CouverturesIdeales, aucuneDonnee, True)
            If numeroEtape = 2 Then
                aucuneDonnee = RemplirListePoints(LstStrListeRub_AP_DeboAgeAPAietlogxRES, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_IJ.ListeDePoints4, aucuneDonnee, True)
            End If
            ' This method only ever switches a chart's display flag off and never sets it back to
            ' True.
            If aucuneDonnee Then
                FenetrePrincipale.ucSyntheseGraphAP1.Affichage_IJ = False
            End If


            '>>>3 Synthèse des graphs invalidité
            '**************************************
            aucuneDonnee = True

            ' The invalidity series are filled without the leading zero that the incapacity and
            ' funeral series get.
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Invalidite_col1, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.ListeDePoints, aucuneDonnee, False)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Invalidite_col2, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.ListeDePoints2, aucuneDonnee, False)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Invalidite_col3, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.ListeDePoints3, aucuneDonnee, False)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_Invalidite_col4, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.CouverturesIdeales, aucuneDonnee, False)
            If numeroEtape = 2 Then
                aucuneDonnee = RemplirListePoints(LstStrListeRub_AP_DeboAgeAPAietlogxFP, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PI.ListeDePoints4, aucuneDonnee, False)
            End If
            If aucuneDonnee Then
                FenetrePrincipale.ucSyntheseGraphAP1.Affichage_Inval = False
            End If
            '>>>4 Synthèse des graphs décès
            '************************************
            aucuneDonnee = True
            Dim codeRubrique As String
            Dim ind As Integer
            Dim UcGraph As ucGraphWPF_Histo_AP
            ' Death cover has three charts, one for each index from 0 to 2. Each chart gets one
            ' point per column, taken at that index from each list.
            For ind = 0 To 2
                codeRubrique = String.Empty
                Dim CodeRubrique4 As Integer = 0
                UcGraph = Nothing

                Select Case ind

                    Case 0 : UcGraph = FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD
                    Case 1 : UcGraph = FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD2
                    Case 2 : UcGraph = FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_PD3
                End Select
                ' Every series of the chart is cleared first because AjouterUnPoint appends; the
                ' fourth series is cleared only in phase 2.
                UcGraph.ListeDePoints.Clear()
                UcGraph.ListeDePoints2.Clear()
                UcGraph.ListeDePoints3.Clear()
                UcGraph.CouverturesIdeales.Clear()
                If numeroEtape = 2 Then
                    UcGraph.ListeDePoints4.Clear()
                End If

                ' If a list has fewer than ind + 1 entries, the code stays empty and
                ' AjouterUnPoint plots 0 for that column.
                If listeRubs_AP_Deces_col1.Count > ind Then
                    codeRubrique = listeRubs_AP_Deces_col1.Item(ind)
                End If

                aucuneDonnee = AjouterUnPoint(codeRubrique, UcGraph.ListeDePoints, aucuneDonnee)
                If listeRubs_AP_Deces_col2.Count > ind Then
                    CodeRubrique4 = listeRubs_AP_Deces_col2.Item(ind)
                End If

                ' The integer overload plots 0 when the code is still 0, so the chart keeps one
                ' point per column.
                aucuneDonnee = AjouterUnPoint(CodeRubrique4, UcGraph.ListeDePoints2, aucuneDonnee)


                ' The code is reset to empty before each string column so that the previous
                ' column's code is not plotted again.
                codeRubrique = String.Empty
                If listeRubs_AP_Deces_col3.Count > ind Then
                    codeRubrique = listeRubs_AP_Deces_col3.Item(ind)
                End If
                aucuneDonnee = AjouterUnPoint(codeRubrique, UcGraph.ListeDePoints3, aucuneDonnee)

                codeRubrique = String.Empty
                If listeRubs_AP_Deces_col4.Count > ind Then
                    codeRubrique = listeRubs_AP_Deces_col4.Item(ind)
                End If
                aucuneDonnee = AjouterUnPoint(codeRubrique, UcGraph.CouverturesIdeales, aucuneDonnee)

                If numeroEtape = 2 Then
                    CodeRubrique4 = 0
                    If LstStrListeRub_AP_DeboAgeAPAietlogxSO.Count > ind Then
                        CodeRubrique4 = LstStrListeRub_AP_DeboAgeAPAietlogxSO.Item(ind)
                    End If
                    aucuneDonnee = AjouterUnPoint(CodeRubrique4, UcGraph.ListeDePoints4, aucuneDonnee)
                End If

            Next
            If aucuneDonnee Then
                FenetrePrincipale.ucSyntheseGraphAP1.Affichage_DC = False
            End If

            aucuneDonnee = True
            ' The first series of the funeral chart gets six zeros. The other series are filled
            ' from the lists, with a leading zero, as in the incapacity chart.
            FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.ListeDePoints.Clear()
            FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.ListeDePoints.AddRange(New List(Of Double)(New Double() {0, 0, 0, 0, 0, 0}))
            aucuneDonnee = RemplirListePoints(listeRubs_AP_FG_col2, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.ListeDePoints2, aucuneDonnee, True)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_FG_col3, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.ListeDePoints3, aucuneDonnee, True)
            aucuneDonnee = RemplirListePoints(listeRubs_AP_FG_col4, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.CouverturesIdeales, aucuneDonnee, True)
            If numeroEtape = 2 Then
                aucuneDonnee = RemplirListePoints(LstStrListeRub_AP_DeboAgeAPAietlogxPrest, FenetrePrincipale.ucSyntheseGraphAP1.UcGraphWPF_Histo_AP_FG.ListeDePoints4, aucuneDonnee, True)
            End If
            If aucuneDonnee Then
                FenetrePrincipale.ucSyntheseGraphAP1.Affichage_FG = False
            End If


            endDate = DateTime.Now

            Label2.Text = "Calculs Terminés en " & endDate.Subtract(startDate).TotalSeconds.ToString & " s"
            ' DoEvents lets the label repaint before the method returns.
            System.Windows.Forms.Application.DoEvents()

            Return True
        Catch ex As Exception
            ' Errors are logged and turn into False. Charts filled before the failure keep their
            ' new points.
            LoggingManager.LogException(ex, "LancerLesCalculsAuditPrevoyance")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overload for rubrique codes. It clears the series, adds a leading 0 if asked, then calls
    ''' AjouterUnPoint once per code. The flag is updated both through ByRef and through the return
    ''' value.
    ''' </summary>
    Private Function RemplirListePoints(ByVal listeRub As List(Of String), ByVal ListeDePoints As List(Of Double), ByRef aucuneDonnee As Boolean, ByVal premiereValeurVide As Boolean) As Boolean
        ListeDePoints.Clear()
        If premiereValeurVide Then
            ListeDePoints.Add(0)
        End If
        For Each codeRubrique As String In listeRub
            aucuneDonnee = AjouterUnPoint(codeRubrique, ListeDePoints, aucuneDonnee)
        Next
        Return aucuneDonnee
    End Function

    ''' <summary>
    ''' An empty code plots 0. A non-empty code plots the rubrique result only when it is numeric;
    ''' otherwise nothing is added and the series is one point shorter. The flag can only go from
    ''' True to False.
    ''' </summary>
    Private Function AjouterUnPoint(ByVal codeRubrique As String, ByVal ListeDePoints As List(Of Double), ByRef aucuneDonnee As Boolean) As Boolean
        If Not String.IsNullOrEmpty(codeRubrique) Then
            Dim dr As DonneesRubriqueCalcul
            dr = monCalculateur.renvoiRubrique(codeRubrique)
            If IsNumeric(dr.resultat) Then
                ListeDePoints.Add(CDbl(dr.resultat))
                If aucuneDonnee Then
                    aucuneDonnee = (CDbl(dr.resultat) <= 0)
                End If
            End If
        Else
            ListeDePoints.Add(0)
        End If
        Return aucuneDonnee
    End Function

    ''' <summary>
    ''' Overload for question codes, with the same steps as the rubrique-code overload.
    ''' </summary>
    Private Function RemplirListePoints(ByVal listeQuestions As List(Of Integer), ByVal ListeDePoints As List(Of Double), ByRef aucuneDonnee As Boolean, ByVal premiereValeurVide As Boolean) As Boolean
        ListeDePoints.Clear()
        If premiereValeurVide Then
            ListeDePoints.Add(0)
        End If
        For Each codeQuestion As Integer In listeQuestions
            aucuneDonnee = AjouterUnPoint(codeQuestion, ListeDePoints, aucuneDonnee)
        Next
        Return aucuneDonnee
    End Function

    ''' <summary>
    ''' Always adds exactly one point. It adds 0 for a code of zero or less, a missing answer or a
    ''' non-numeric libellé, and otherwise the libellé as a Double. Each series therefore has one
    ''' point per code, plus the optional leading zero.
    ''' </summary>
    Private Function AjouterUnPoint(ByVal codeQuestion As Integer, ByVal ListeDePoints As List(Of Double), ByRef aucuneDonnee As Boolean) As Boolean
        If codeQuestion > 0 Then
            Dim ReponseAAjouter As Reponse
            ReponseAAjouter = monCalculateur.RenvoiReponse(codeQuestion)
            If ReponseAAjouter IsNot Nothing Then
                If IsNumeric(ReponseAAjouter.Libelle) Then
                    ListeDePoints.Add(CDbl(ReponseAAjouter.Libelle))
                    If aucuneDonnee Then
                        aucuneDonnee = (CDbl(ReponseAAjouter.Libelle) <= 0)
                    End If
                Else
                    ListeDePoints.Add(0)
                End If
            Else
                ListeDePoints.Add(0)
            End If
        Else
            ListeDePoints.Add(0)
        End If
        Return aucuneDonnee
    End Function

#End Region

End Class
