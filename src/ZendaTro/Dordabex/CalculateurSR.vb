Imports System.Windows.Forms
Imports ZendaTro.Welvovo.Core


Namespace Dordabex
    ''' <summary>
    ''' Calculateur propre aux calculs de surcote et retardation
    ''' </summary>
    Public Class CalculateurSR
        Inherits Calculateur
        ''' <summary>
        ''' Careers of the spouse, filled during the diagnostic and swapped into htCarrieres while
        ''' the spouse is calculated; it is only set when the client has a spouse or through the
        ''' property setter, and it keeps the last spouse's data afterwards.
        ''' </summary>
        Private _htCarrieresConjoint As Hashtable
        ''' <summary>
        ''' Flag indiquant la phase dans laquelle on se trouve : 1 si on prend le credit de 476 jours, 2 si on ne le prend pas
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Phase As Integer = 1
        ''' <summary>
        ''' Exposes the same field; the diagnostic reads it back through this property when it swaps
        ''' the spouse's careers in.
        ''' </summary>
        Public Property htCarrieresConjoint As Hashtable
            Get
                Return _htCarrieresConjoint
            End Get
            Set(value As Hashtable)
                _htCarrieresConjoint = value
            End Set
        End Property
        ''' <summary>
        ''' Initialise une instance de Calculateur
        ''' </summary>
        ''' <param name="ChargementDesDonnees">Indique s'il faut charger les données</param>
        ''' <param name="codeOutil">Code de l'outil concerné</param>
        ''' <remarks></remarks>
        Public Sub New(Optional ByVal ChargementDesDonnees As Boolean = True, Optional ByVal codeOutil As String = "")
            MyBase.New(ChargementDesDonnees, codeOutil)
        End Sub
        ''' <summary>
        ''' Initialise une instance de Calculateur
        ''' </summary>
        ''' <param name="CodeCalcul">Code du calcul à effectuer</param>
        ''' <param name="typeCalcul">Type du calcul (calcul par rubrique ou par scénario)</param>
        ''' <param name="label">Label d'information</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal CodeCalcul As Integer, ByVal typeCalcul As eTypeCalcul, ByVal label As Label, Optional ByVal codeOutil As String = "")
            MyBase.New(CodeCalcul, typeCalcul, label, codeOutil)
        End Sub
        ''' <summary>
        ''' Effectue un calcul
        ''' </summary>
        ''' <param name="codeClient">Le code du client à traiter</param>
        ''' <returns>True si le calcul c'est déroulé avec succès, faux sinon</returns>
        ''' <remarks>A surcharger dans les calculateurs spécifiques à chaque outil</remarks>
        Public Overrides Function LancerCalcul(ByVal codeClient As String, ByVal numeroEtude As Integer, ByVal listeQuestionsPrestationsFacultatives As List(Of Integer)) As Boolean
            ' Stays False on every path that does not set it, including the Scenario case and any
            ' exception.
            Dim bilanOK As Boolean = False
            Dim suffixeEtape As String = String.Empty

            Try
                AfficheInfos("Calcul en cours...")

                ' Phase 1 leaves the suffix empty; phase 2 makes every saved snapshot name end in
                ' "_PHASE2", e.g. "ACTUEL_PHASE2" or "N3_PHASE2".
                If Phase = 2 Then suffixeEtape = "_PHASE2"

                Select Case TypeCalcul
                    Case ZendaTro.Dordabex.Calculateur.eTypeCalcul.Calcul
                        Dim listeClients As ArrayList = ZendaTro.Client.ListeClient(codeClient, Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)
                        ' Only the first client returned for the code is used; an empty list
                        ' cancels the calculation and returns False at once, without showing the
                        ' finished message.
                        If listeClients.Count > 0 AndAlso listeClients(0) IsNot Nothing AndAlso IsNumeric(numeroEtude) Then
                            Dim MonClient As Client = CType(listeClients(0), Client)

                            ' The number of future pension years is obtained for this calculator
                            ' through ObtenirNbAnneesPensions and decides how many N1..Nn
                            ' snapshots are produced.
                            CalculDiagnosticRetraite(MonClient, numeroEtude, FonctionsRetraite.ObtenirNbAnneesPensions(Me), listeQuestionsPrestationsFacultatives, suffixeEtape)
                        Else
                            AfficheInfos("Aucun client référencé par ce code : Calcul Annulé")
                            Return False
                        End If

                        bilanOK = True

                    Case ZendaTro.Dordabex.Calculateur.eTypeCalcul.Rubrique

                        Dim listeClients As ArrayList = ZendaTro.Client.ListeClient(codeClient, Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)
                        If listeClients.Count > 0 AndAlso listeClients(0) IsNot Nothing AndAlso IsNumeric(numeroEtude) Then
                            Dim MonClient As Client = CType(listeClients(0), Client)

                            CalculDiagnosticRetraite(MonClient, numeroEtude, FonctionsRetraite.ObtenirNbAnneesPensions(Me), listeQuestionsPrestationsFacultatives, suffixeEtape)

                            ' The state is read after CalculDiagnosticRetraite returns, so it
                            ' comes from the final recalculation of the client there, not from the
                            ' spouse or a future year.
                            ResultatDuCalcul = HtRubriques(CodeCalcul).etat
                        Else
                            AfficheInfos("Aucun client référencé par ce code : Calcul Annulé")
                            Return False
                        End If

                        ' OK, Vrai and Faux all count as success; any other state leaves bilanOK
                        ' False.
                        If ResultatDuCalcul = eEtatResultatCalcul.OK OrElse ResultatDuCalcul = eEtatResultatCalcul.Vrai OrElse ResultatDuCalcul = eEtatResultatCalcul.Faux Then
                            bilanOK = True
                        End If

                    ' No work is done for this type, so the function shows the finished message
                    ' and returns False.
                    Case ZendaTro.Dordabex.Calculateur.eTypeCalcul.Scenario

                End Select

                AfficheInfos("Calcul Terminé")


            Catch ex As Exception
                bilanOK = False
                ' Exceptions are only logged, and the function then returns False.
                LoggingManager.LogException(ex, "CalculateurCS / LancerCalcul", LoggingManager.eTypeLogApplication.Log_Seul)
            End Try

            Return bilanOK

        End Function

        ''' <summary>
        ''' Fonction principale de CS_retraite normalement
        ''' Calcule le bilan retraite complet 
        ''' </summary>
        ''' <param name="MonClient"></param>
        ''' <param name="codeEtude"></param>
        ''' <param name="nbAnneesPensions"></param>
        ''' <param name="listeQuestionsPrestationsFacultatives"></param>
        ''' <remarks></remarks>
        Public Sub CalculDiagnosticRetraite(ByRef MonClient As Client, ByVal codeEtude As Integer, ByVal nbAnneesPensions As Integer, ByVal listeQuestionsPrestationsFacultatives As List(Of Integer), ByVal suffixeEtape As String)

            ' Every step below sits in one handler that logs, puts the client's careers back and
            ' rethrows, so a failure midway keeps the snapshots saved so far and the caller sees
            ' the failure.
            Dim htCarrieresSauvegardee As Hashtable = Nothing
            Dim tableIndexCarrieresSauvegardee As DataTable = Nothing
            Dim clientSauvegarde As Client = MonClient
            Try
                ' Prepares the calculator for the study and clears rubric results before the first
                ' calculation, so values from an earlier run do not mix into this diagnostic.
                preparerCalculateur(codeEtude)
                ReinitDatatableRubrique()
                ' Reset before InitialiserQuestionSurcote decides it; the decision is then reused
                ' by every future-year calculation.
                AppliquerSurcote = False

                ' DIMA 5853 Initialiser la question "Date de départ hors âge légal et hors des dispositifs de départ anticipé choisie par le client"  question
                InitialiserQuestionSurcote(MonClient.Code, codeEtude)

                'Calculer le diagnostic pour le salarie
                If TypeCalcul = eTypeCalcul.Rubrique Then
                    ' In Rubrique mode only the requested rubric code is calculated, otherwise
                    ' every calculation runs; the same choice is repeated for the spouse, each
                    ' future year and the final pass.
                    CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)
                Else
                    LancerTousLesCalculs()
                End If
                ' On récupère la valeur AUTISTE de Base Retraite CNAV Salarié
                Dim subCNAV As DonneesRubriqueCalcul = renvoiRubrique(119452)
                ' The value is copied into answer 1446 only when the rubric exists and finished
                ' OK; otherwise that answer keeps whatever it held before.
                If Not subCNAV Is Nothing AndAlso subCNAV.etat = Calculateur.eEtatResultatCalcul.OK Then
                    Fonctions.AffecterValeurAUneReponse(Me, 1446, subCNAV.resultat, False, MonClient.Code, codeEtude, True)
                End If

                'Pour NASS-312, le bonus malus Arrco et Agirc s'appliquent sur la pension retraire salariée
                AppliquerBonusMalusArrcoAgircPensionRetraiteSalarie()

                'Sauvegarder les valeurs
                If String.IsNullOrEmpty(suffixeEtape) Then

                    'Réinitialiser les réponses aux questions "prestations facultatives"
                    ReinitialiserReponsesQuestions(listeQuestionsPrestationsFacultatives)

                    'PHASE1
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "ACTUEL_PHASE1", "", False)
                Else
                    'Ph2
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "ACTUEL" & suffixeEtape, "", False)
                End If

                ' ACTUEL is written in both phases, so after phase 2 it holds phase 2 results
                ' while ACTUEL_PHASE1 keeps those of phase 1.
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "ACTUEL", "", False)

                'Sauvegarde en variable N0
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "N0", "", False)

                ' These are reference copies; the swap below assigns other objects to the fields
                ' instead of changing these ones, so assigning them back restores the client's
                ' careers.
                htCarrieresSauvegardee = htCarrieres
                tableIndexCarrieresSauvegardee = tableIndexCarrieres
                clientSauvegarde = MonClient

                'Calculer le diagnostic pour le conjoint si il existe
                If MonClient.Conjoint IsNot Nothing Then

                    ' The spouse's careers are reloaded from the spouse's code for the same study
                    ' on every run.
                    _htCarrieresConjoint = CarrieresPeriodes.ListeCarrieresPeriodesHT(MonClient.Conjoint.Code, Nothing, -1, -1, codeEtude)
                    tableIndexCarrieresConjoint = CarrieresPeriodes.creetableIndex(_htCarrieresConjoint)

                    'On bascule sur les données du conjoint
                    htCarrieres = htCarrieresConjoint
                    tableIndexCarrieres = tableIndexCarrieresConjoint
                    ' Because MonClient is ByRef, the caller's variable refers to the spouse until
                    ' it is set back below.
                    MonClient = MonClient.Conjoint
                    preparerCalculateurConjoint(codeEtude)

                    ' Clears the client's results so the spouse calculation starts empty; the
                    ' client's values are already saved in the snapshots above.
                    ReinitDatatableRubrique()

                    If TypeCalcul = eTypeCalcul.Rubrique Then
                        CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)
                    Else
                        LancerTousLesCalculs()
                    End If

                    ' Only CONJOINT is saved for the spouse, and the bonus/malus coefficient is
                    ' not applied to the spouse's results.
                    DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "CONJOINT", "", False)

                    ' On rétablit les données du salarié
                    htCarrieres = htCarrieresSauvegardee
                    ' Restored before the future years, so they run on the client's careers and
                    ' code.
                    tableIndexCarrieres = tableIndexCarrieresSauvegardee
                    MonClient = clientSauvegarde
                End If


                'Calculer les bilans de pensions
                If nbAnneesPensions > 0 Then
                    'Réinitialise le flag "surcote consommée"
                    FonctionsRetraite.NbTrimestreSurcote = 0

                    ' Each year i is recalculated from scratch and saved as snapshot "N" & i; for
                    ' nbAnneesPensions = 3 this gives N1, N2, N3 (N1_PHASE2, N2_PHASE2, N3_PHASE2
                    ' in phase 2).
                    For i As Integer = 1 To nbAnneesPensions
                        ' MonClient is the client again here, since it was restored after the
                        ' spouse branch.
                        CalculPensionsDiagnosticRetraite(i, codeEtude, MonClient.Code, suffixeEtape)
                    Next i

                    'Réinitialiser les données de  Pensions
                    ReinitialisationDonneesPensionsRetraite(nbAnneesPensions, MonClient.Code, codeEtude)

                End If

                'Rétablir le calculateur
                htCarrieres = htCarrieresSauvegardee
                ' Repeats the restore done after the spouse branch; when there is no spouse these
                ' fields were never changed, so this assigns them their own values.
                tableIndexCarrieres = tableIndexCarrieresSauvegardee

                MonClient = clientSauvegarde

                ' The final pass recomputes the client's current situation, so the rubrics left in
                ' the calculator, which LancerCalcul reads for the Rubrique state, describe the
                ' client now rather than the last future year.
                preparerCalculateur(codeEtude)
                ReinitDatatableRubrique()

                If TypeCalcul = eTypeCalcul.Rubrique Then
                    CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)
                Else
                    LancerTousLesCalculs()
                End If

            Catch ex As Exception
                LoggingManager.LogException(ex, "CalculateurSR.CalculDiagnosticRetraite", LoggingManager.eTypeLogApplication.Log_Seul)
                If MonClient IsNot clientSauvegarde Then
                    htCarrieres = htCarrieresSauvegardee
                    tableIndexCarrieres = tableIndexCarrieresSauvegardee
                    MonClient = clientSauvegarde
                End If
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' ' DIMA 5853 Initialiser la question "Date de départ hors âge légal et hors des dispositifs de départ anticipé choisie par le client"  question
        ''' </summary>
        ''' <param name="codeClient"></param>
        ''' <param name="numeroEtude"></param>
        Private Sub InitialiserQuestionSurcote(ByVal codeClient As String, ByVal numeroEtude As Integer)

            ' When the check fails, the answer to question 1160 is forced to "0" and the bonus is
            ' off; when it passes, that answer is left untouched.
            If FonctionsRetraite.VerifierapplicationSurcote(Me, codeClient, numeroEtude, True) = False Then
                Fonctions.AffecterValeurAUneReponse(Me, 1160, "0", False, codeClient, numeroEtude, True)
                AppliquerSurcote = False
            Else
                ' Application de la surcote
                AppliquerSurcote = True
            End If
        End Sub
        ''' <summary>
        ''' Calcule le bilan retraite complet 
        ''' </summary>
        ''' <param name="anneeNPlus"></param>
        ''' <param name="numeroEtude"></param>
        ''' <remarks></remarks>
        Private Sub CalculPensionsDiagnosticRetraite(ByVal anneeNPlus As Integer, ByVal numeroEtude As Integer, ByVal codeClient As String, ByVal suffixeEtape As String)

            Try
                ' Each year is prepared and cleared anew, so results from the previous year or
                ' from the initial diagnostic do not carry over into this one.
                preparerCalculateur(numeroEtude)
                ReinitDatatableRubrique()

                'Calculer le bilan pension à la période N+i
                FonctionsRetraite.AjouterEntierAnneeFuture(Me, 1, anneeNPlus)

                ' Runs after AjouterEntierAnneeFuture has been called with 1 for this year, and
                ' picks the answers for year anneeNPlus using the bonus decision taken by
                ' InitialiserQuestionSurcote.
                FonctionsRetraite.SelectionnerReponsesPensionsDiagnosticRetraite(Me, anneeNPlus, 0, True, codeClient, numeroEtude, AppliquerSurcote)

                If TypeCalcul = eTypeCalcul.Rubrique Then
                    CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)
                Else
                    LancerTousLesCalculs()
                End If

                ' Applied before the snapshot is saved, so each N-year snapshot holds the adjusted
                ' pension, as the main diagnostic does.
                AppliquerBonusMalusArrcoAgircPensionRetraiteSalarie()

                'Sauvegarder les valeurs dans N ou N+i
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, $"N{anneeNPlus}{suffixeEtape}", "", False)

            Catch ex As Exception
                ' A failing year is logged and skipped without a snapshot, and the loop goes on to
                ' the next year.
                LoggingManager.LogException(ex, "CalculateurSR.CalculPensionsDiagnosticRetraite", LoggingManager.eTypeLogApplication.Log_Seul)
            End Try
        End Sub
        ''' <summary>
        ''' NASS-312 Si il existe un Bonus/Malus Arrco (412245), on applique le coefficient Arrco à la pension de retraite salariée Arrco (411976)
        ''' </summary>
        Private Sub AppliquerBonusMalusArrcoAgircPensionRetraiteSalarie()

            Try
                'Récupérer les valeurs
                'Par défaut, on considère que le bonus-malus est de 100% (pas de bonus, pas de malus)
                Dim coeffArrco As Double = 1
                ' When this rubric is missing or not OK, the default coefficient of 1 is kept.
                Dim cdMBArrco As DonneesRubriqueCalcul = renvoiRubrique(412245)

                If cdMBArrco IsNot Nothing AndAlso cdMBArrco.etat = Calculateur.eEtatResultatCalcul.OK Then
                    ' The result is stored as text and converted with CType under the current
                    ' culture; a value that fails to convert throws and is caught below before any
                    ' pension is changed.
                    coeffArrco = CType(cdMBArrco.resultat, Double)
                End If

                'appliquer le coeff arrco sur la pension arrco
                Dim listeRubriquesRetraiteSalarie As New List(Of DonneesRubriqueCalcul)

                'Pension arrco obligatoire
                listeRubriquesRetraiteSalarie.Add(renvoiRubrique(411976))

                ' The same coefficient is applied to every rubric in the list; a rubric that is
                ' Nothing or not OK is skipped.
                For Each rubPension As DonneesRubriqueCalcul In listeRubriquesRetraiteSalarie
                    If rubPension IsNot Nothing AndAlso rubPension.etat = Calculateur.eEtatResultatCalcul.OK Then

                        ' The product is written back as a string, e.g. 1000 × 1.05 gives "1050";
                        ' with the default coefficient of 1 the value is unchanged. Because the
                        ' stored value is multiplied in place, each call must follow a fresh
                        ' calculation, as both calls in this class do.
                        rubPension.resultat = CStr(CType(rubPension.resultat, Double) * coeffArrco)
                    End If
                Next
            Catch ex As Exception
                LoggingManager.LogException(ex, "CalculateurSR.AppliquerBonusMalusArrcoAgircPensionRetraiteSalarie", LoggingManager.eTypeLogApplication.Log_Seul)
            End Try
        End Sub

        ''' <summary>
        ''' Réinitialise les données des Pensions de Retraite pour N+i<br></br>
        ''' En particulier, met le SAM à sa valeur en N
        ''' </summary>
        Private Sub ReinitialisationDonneesPensionsRetraite(ByVal nbAnneesPensions As Integer, ByVal codeClient As String, ByVal numeroEtude As Integer)

            ' The offset -nbAnneesPensions balances the nbAnneesPensions calls with 1 made in the
            ' loop, one per future year.
            FonctionsRetraite.AjouterEntierAnneeFuture(Me, -nbAnneesPensions, Nothing)

            ' On met au SAM de l'année N
            ' pour qu'il ne soit pas revalorisé dans les années N+i
            ' C'est une hypothèse forte (dont il faudra informer le client, sans doute)
            FonctionsRetraite.UtiliserSAMCorrespondant(Me, -nbAnneesPensions, False, codeClient, numeroEtude)

        End Sub

    End Class
End Namespace
