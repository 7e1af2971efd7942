Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports ZendaTro.FileHelper
Imports ZendaTro.ConversionsHelper
Imports ZendaTro.Welvovo.Core.ConversionsHelper
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.StringExt
Imports ZendaTro.Welvovo.Core.StringHelper

Namespace Dordabex
''' <summary>
''' Runs two bonus searches on one shared set of scratch answers. Each trial writes a salary bonus
''' into TempReponsesAuxQuestions(666) and a dividend into (667), evaluates one rubrique with
''' CalculRubrique, then clears results with ReinitDatatableRubrique so the next trial starts fresh.
''' Each finished phase runs LancerTousLesCalculs and saves a snapshot with
''' SauverToutesLesValeursDans under a scenario key: AVANT_BONUS, BONUS_DIVIDENDES,
''' BONUS_REMUNERATION, BONUS_OPTIMISE, or the _DIR variants. All of this state belongs to the
''' instance, so one instance can run only one calculation at a time.
''' </summary>
Public Class CalculateurBonus
    Inherits Calculateur


#Region "Attributes perso ProView"

#Region "VariablesCalculsNonSauvegardés"

    'dictionnaire utiliser par le calcul du bonus
    Dim _htBonusOptTemp As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Maps a dividend amount to the integer result of rubrique 68506 for the salary bonus
    ''' currently in 666. The cached value only holds while 666 is unchanged, so
    ''' AmeliorerBonus_CoutEntrepriseRespecte replaces this dictionary each time it tries a new
    ''' salary bonus. _htBonusOptTemp, declared just above, maps a salary bonus to its rubrique
    ''' 74467 result (−1 when empty).
    ''' </summary>
    Dim _htBonusDivTemp As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Maps a salary bonus to the dividend that AmeliorerDividendes_Bonus_CoutEntrepriseRespecte
    ''' settled on for it. A later pass that meets the same salary bonus reuses this value and skips
    ''' the whole dividend scan.
    ''' </summary>
    Dim _htBonusOptDivTemp As Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Maps a salary bonus to its rubrique 68506 result (−1 when empty). The four dictionaries are
    ''' created only in CalculerBonus_InitialiserVariables, so that method must run before any of
    ''' the company-cost search methods touch them.
    ''' </summary>
    Dim _htBonusTotalTemp As Dictionary(Of Integer, Integer)

#End Region

#Region "Attributes relatifs aux calculs"

    Private valDepartDiv As Object
    Private valeurMaxDuParam As Double

    ''' <summary>
    ''' True only when the caller passes both the label list and the picture-box list. Every
    ''' frmCalcul.Invoke is guarded by it, so runs started from LancerCalcul, which passes no lists,
    ''' never touch the UI.
    ''' </summary>
    Private afficheInfosCalcul As Boolean = False
    ''' <summary>
    ''' Set to True just before the fine refinement starts. It lets
    ''' AmeliorerBonus_CoutEntrepriseRespecte show progress label 6 once across all its recursive
    ''' levels, the first time the step falls below 1600.
    ''' </summary>
    Private uneFois As Boolean
    ''' <summary>
    ''' Marks that a search has reached its fine phase, so the matching progress step is shown once.
    ''' Each search phase resets it to False before starting.
    ''' </summary>
    Private affinageEncours As Boolean = False

#End Region

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Passes both arguments unchanged to the Calculateur constructor.
    ''' </summary>
    Public Sub New(Optional ChargementDesDonnees As Boolean = True, Optional codeOutil As String = "")
        MyBase.New(ChargementDesDonnees, codeOutil)
    End Sub


    Public Sub New(CodeCalcul As Integer, typeCalcul As Calculateur.eTypeCalcul, label As Windows.Forms.Label, Optional codeOutil As String = "")
        MyBase.New(CodeCalcul, typeCalcul, label, codeOutil)

    End Sub

#End Region

#Region "Lancer Calcul"

    ''' <summary>
    ''' Only the Prejudice_Financier and Calcul_Fiscaux types do any work. For Scenario and any
    ''' other type, blnSortie stays False, and "Calcul Terminé" is still shown. Any exception is
    ''' logged and turned into a False return.
    ''' </summary>
    Public Overrides Function LancerCalcul(codeClient As String, numeroEtude As Integer, listeQuestionsPrestationsFacultatives As List(Of Integer)) As Boolean
        Dim blnSortie As Boolean = False

        Try
            AfficheInfos("Calcul en cours...")

            Select Case TypeCalcul
                Case Calculateur.eTypeCalcul.Prejudice_Financier, Calculateur.eTypeCalcul.Calcul_Fiscaux

                    Dim idQSalaire As Integer
                    idQSalaire = 666

                    ' Makes sure answers 666 and 667 exist, seeded with "0". Answers that are
                    ' already present are left as they are.
                    If Not ReponsesAuxQuestions.ContainsKey(idQSalaire) Then
                        ReponsesAuxQuestions.Add(idQSalaire, New Reponse(idQSalaire.ToString(), codeClient, numeroEtude, "0", "", Now, "Admin", False, Nothing))
                    End If

                    idQSalaire = 667 'Réponse pour le montant des dividendes. Valeur initiale si variable
                    If Not ReponsesAuxQuestions.ContainsKey(idQSalaire) Then
                        ReponsesAuxQuestions.Add(idQSalaire, New Reponse(idQSalaire.ToString(), codeClient, numeroEtude, "0", "", Now, "Admin", False, Nothing))
                    End If

                    Dim idQBonus As Integer
                    ' The order is: copy the chosen bonus answer (1340 or 1341) into 643, call
                    ' preparerCalculateur, clear rubrique results, then search. The searches read
                    ' their target from TempReponsesAuxQuestions(643).
                    If CalculSpecifique = eCalculSpecifique.Bonus_Dirigeant Then
                        idQBonus = 1340  'Bonus
                        AffecterBonusSuivantSimulation(idQBonus)

                        preparerCalculateur(numeroEtude)
                        ReinitDatatableRubrique()
                        CalculerBonusDirigeant()
                    ElseIf CalculSpecifique = eCalculSpecifique.Bonus_Entreprise Then
                        idQBonus = 1341
                        AffecterBonusSuivantSimulation(idQBonus)

                        preparerCalculateur(numeroEtude)
                        ReinitDatatableRubrique()
                        CalculerBonusCoutEntreprise()
                    End If

                    ' Set for both types even when CalculSpecifique matches neither branch. Both
                    ' searches also catch and log their own exceptions, so True does not mean a
                    ' search found a result.
                    blnSortie = True

                Case Calculateur.eTypeCalcul.Scenario

                Case Else

            End Select

            AfficheInfos("Calcul Terminé")

        Catch ex As Exception
            blnSortie = False
            LoggingManager.LogException(ex, "CalculateurCS / LancerCalcul", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

        Return blnSortie
    End Function

#End Region

#Region "Methods Utils partagées"

    ''' <summary>
    ''' Recopie la réponse du bonus de la simulation courante dans la question 643
    ''' </summary>
    ''' <param name="codeQuestionBonusCourante"></param>
    ''' <remarks></remarks>
    Public Sub AffecterBonusSuivantSimulation(codeQuestionBonusCourante As Integer)
        ' Only codes of zero or below are rejected here. A positive code with no answer makes the
        ' ReponsesAuxQuestions indexer throw KeyNotFoundException.
        If codeQuestionBonusCourante <= 0 Then
            Throw New MissingFieldException("Aucune valeur pour le bonus trouvée.")
        End If

        ' A new Reponse is built from the selected bonus answer and relabelled 643. It replaces
        ' any existing 643 entry, so every later read of 643 sees the current simulation's bonus.
        Dim reponseBonus As New Reponse(ReponsesAuxQuestions(codeQuestionBonusCourante))
        reponseBonus.CodeQuestion = "643"

        If ReponsesAuxQuestions.ContainsKey(643) Then
            ReponsesAuxQuestions(643) = reponseBonus
        Else
            ReponsesAuxQuestions.Add(643, reponseBonus)
        End If
    End Sub

    ''' <summary>
    ''' Calcul le bonus d'un dirigeant pour qu'il ramène à la société un coût minimum égal à la valeur donnée à la question 643
    ''' 1) on déterminera le montant de dividende qu'il faudrait verser sans bonus, pour atteindre le coût entreprise cible
    '''  => si c'est 643 + 10ko, on n'a besoin d'aucun bonus..
    ''' 2) si impossible, on cherchera le montant de dividendes qu'il faudrait verser pour ramener lui-meme une rémunération suffisante
    ''' 3) on déterminera ensuite le montant minimal à verser par la société pour que cela soit équitable avec les dividendes 
    '''  - c-à-d qu'en faisant varier le bonus de 2000 en 2000 et le versement de dividendes (dans cette fourchette) pour couvrir le besoin restant
    '''   on recherchera lequel dépasse et on fait alors une dichotomie dessus
    ''' ce raisonnement s'interrompt dès qu'on atteint le minimum de coût pour l'entreprise, ou que si le dirigeant optimiserai 
    ''' en versant des dividendes entre son revenu salarial max et l'objectif de coût entreprise visé (ex: entre 108k et 125k si objectif à 125k)
    ''' auquel cas, on baisse le salaire jusqu'à tomber sur le max récupérable pour objetif de coût 
    ''' cette question max récupérables est elle même un calcul rubrique d'optimisation dichotomique en amont.
    ''' </summary>
    ''' <returns> retourne le nombre de passage utilisé par l'algorithme pour trouver le bonus max permettant de récup tt en réduisant le coût pour le dirigeant</returns>
    ''' <remarks></remarks>
    Public Function CalculerBonusCoutEntreprise(Optional ByVal alLabels As ArrayList = Nothing, Optional ByVal alPBs As ArrayList = Nothing, Optional ByVal frmCalcul As UserControl = Nothing, Optional ByVal avecExportCsvResultats As Boolean = False, Optional ByVal nomFichierResultats As String = "") As Integer
        ' Runs four phases on the same scratch answers. A baseline with both levers at zero is
        ' saved as AVANT_BONUS. A dividends-only descent is saved as BONUS_DIVIDENDES, and a
        ' salary-only descent as BONUS_REMUNERATION. The mixed search is saved as BONUS_OPTIMISE.
        ' At the end, the best of the three scenarios is written into BONUS_OPTIMISE.
        Dim cpt As Integer = 0
        Dim pas As Integer

        Try
            ' Only the two lists are checked, not frmCalcul. A caller that passes the lists must
            ' also pass the control, or the first Invoke fails and the whole run is logged and
            ' abandoned.
            afficheInfosCalcul = alLabels IsNot Nothing AndAlso alPBs IsNot Nothing


            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(0), Nothing)
            End If
            Tp1 = Now
            ' The step comes from rubrique 69000, or 2000 when that calculation does not report
            ' OK. CalculerBonus_InitialiserVariables reads it again before the mixed phase.
            CalculerBonus_InitialiserPas(pas)


            'CALCULS PRELIMINAIRES
            CalculerBonus_CalculsPreliminaires()

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(1), Nothing)

            End If
            Tp2 = Now

            ' Salary bonus is set to zero so that the dividend descent moves 667 alone.
            TempReponsesAuxQuestions(666).Libelle = "0"

            ReinitDatatableRubrique()

            affinageEncours = False
            ' The dividend descent starts at the target itself. For example, with 643 = 100000 and
            ' pas 2000 it tries 100000, 98000, 96000 and so on, until the rubrique 68506 result is
            ' no longer above the target.
            cpt = CalculerBonusCoutEntreprise_BonusDividendes(TempReponsesAuxQuestions(643).Libelle, pas, alLabels, frmCalcul)

            LancerTousLesCalculs()
            ' Recomputes everything with the 666/667 values the descent left behind, and saves
            ' that state as the BONUS_DIVIDENDES scenario.
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_DIVIDENDES", "", False)
            If Not affinageEncours Then
                If afficheInfosCalcul Then
                    frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(2), Nothing)
                    Tp3 = Now
                End If
            End If

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(3), Nothing)
            End If
            Tp4 = Now

            ' Dividends go back to zero so the salary descent moves 666 alone.
            TempReponsesAuxQuestions(667).Libelle = "0"
            ReinitDatatableRubrique()
            affinageEncours = False

            ' The salary descent starts at one and a half times the target. Because CInt rounds
            ' half to even, 643 = "80001" gives 80001 + 40000.5 = 120001.5, which becomes 120002.
            Dim montantBonusDiviV As Integer = CInt(CInt(TempReponsesAuxQuestions(643).Libelle) + (0.5 * CInt(TempReponsesAuxQuestions(643).Libelle)))
            ' This running count is overwritten a few lines below, so the value finally returned
            ' covers only the mixed search.
            cpt = cpt + CalculerBonusCoutEntreprise_BonusRemuneration(CStr(montantBonusDiviV), pas, alLabels, frmCalcul)

            LancerTousLesCalculs()
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_REMUNERATION", "", False)
            If Not affinageEncours Then
                If afficheInfosCalcul Then
                    frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(4), Nothing)
                    Tp5 = Now
                End If
            End If


            'Welcome dans le monde fabuleux du Bonus Optimisé..
            Dim valeurDepartRem As Integer
            Dim valeurDepartDiv As Integer

            ' Recreates the four caches and re-reads the step. The salary start comes from
            ' rubrique 68013 (0 if it fails). The dividend start is always 0.
            CalculerBonus_InitialiserVariables(valeurDepartRem, valeurDepartDiv, pas)

            ReinitDatatableRubrique()
            cpt = 0
            Dim bonusRemunerationCourant As Integer = valeurDepartRem
            ' The scan in CalculerBonus_CalculLimiteRemuneration keeps raising the salary bonus
            ' until this rubrique's boolean result is true.
            Dim formuleDeFin As Integer = 61256
            ' Receives the OPTIMUM_BONUS_PRIMEVERSEE result produced after the limit scan and its
            ' refinement. The mixed search uses it as its starting salary bonus. The fine
            ' refinement uses it as its cap and as a lower exit bound.
            Dim valeurMaxDuParam As Double = CalculerBonus_CalculLimiteRemuneration(formuleDeFin, pas, bonusRemunerationCourant, cpt)

            ' The list is created only when export is requested. Every search method treats
            ' Nothing as "do not record trials".
            Dim resultats As List(Of Tuple(Of Integer, Integer, Double)) = Nothing
            If avecExportCsvResultats Then
                resultats = New List(Of Tuple(Of Integer, Integer, Double))()
            End If

            cpt = cpt + CalculerBonusCoutEntreprise_BonusRespecte(pas, valeurDepartDiv, valeurMaxDuParam, frmCalcul, alLabels, resultats, nomFichierResultats)

            Tp8 = Now

            ' Compares the rubrique 74467 results saved for each scenario, and overwrites
            ' BONUS_OPTIMISE wholesale when a single-lever scenario scores higher. The two checks
            ' run in sequence against the updated BONUS_OPTIMISE, so the higher of the two
            ' single-lever scenarios wins. On a tie between them, remuneration stays.
            Dim bonusTNS As DonneesRubriqueCalcul = HtRubriques(74467)
            If CDbl(bonusTNS.resultats("BONUS_REMUNERATION")) > CDbl(bonusTNS.resultats("BONUS_OPTIMISE")) Then
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE", "BONUS_REMUNERATION", True)
            End If
            If CDbl(bonusTNS.resultats("BONUS_DIVIDENDES")) > CDbl(bonusTNS.resultats("BONUS_OPTIMISE")) Then
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE", "BONUS_DIVIDENDES", True)
            End If

            ' A leftover of under 100 on one side is folded into the other. For example, prime
            ' 30000 with dividends 50 becomes prime 30050 with dividends 0. The dividend side is
            ' checked first, and at most one fold happens.
            Dim rubriquePrimeVersee As DonneesRubriqueCalcul = renvoiRubrique("OPTIMUM_BONUS_PRIMEVERSEE")
            Dim rubriqueDividendesVerses As DonneesRubriqueCalcul = renvoiRubrique("OPTIMUM_BONUS_DIVIDENDESVERSES")
            If CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE")) > 0 AndAlso CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE")) < 100 Then
                rubriquePrimeVersee.resultats("BONUS_OPTIMISE") = CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE")) + CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE"))
                rubriqueDividendesVerses.resultats("BONUS_OPTIMISE") = 0
                CalculerBonusCoutEntreprise = cpt
                Exit Try
            ElseIf CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE")) > 0 AndAlso CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE")) < 100 Then
                rubriqueDividendesVerses.resultats("BONUS_OPTIMISE") = CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE")) + CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE"))
                rubriquePrimeVersee.resultats("BONUS_OPTIMISE") = 0
            End If

            CalculerBonusCoutEntreprise = cpt

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculerBonusCoutEntreprise()", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Function

    Public Function CalculerBonusDirigeant(Optional ByVal alLabels As ArrayList = Nothing, Optional ByVal alPBs As ArrayList = Nothing, Optional ByVal frmCalcul As UserControl = Nothing, Optional ByVal avecExportCsvResultats As Boolean = False, Optional ByVal nomFichierResultats As String = "", Optional ByVal debugForceBrute As Boolean = False, Optional ByVal pasForceBrute As Integer = 0, Optional ByVal nomFichierResultatsForceBrute As String = "") As Integer
        ' Keeps the total bonus fixed at the value of 643 and searches for the salary/dividend
        ' split that gives the highest rubrique 74467 result. It saves the all-dividend scenario
        ' as BONUS_DIVIDENDES_DIR, the all-salary scenario as BONUS_REMUNERATION_DIR, and the
        ' searched split as BONUS_OPTIMISE_DIR, then keeps whichever scores highest.
        Dim cpt As Integer = 0
        Dim pas As Integer

        Try
            afficheInfosCalcul = alLabels IsNot Nothing AndAlso alPBs IsNot Nothing

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(0), Nothing)
            End If
            Tp1 = Now
            CalculerBonus_InitialiserPas(pas)


            ' 643 is read before CalculerBonus_CalculsPreliminaires overwrites 666 and 667, and it
            ' is not changed later. A non-numeric value makes CInt throw; the error is logged and
            ' the function returns 0.
            Dim BonusAvantCalcul As Integer = CInt(TempReponsesAuxQuestions(643).Libelle)


            'CALCULS PRELIMINAIRES
            CalculerBonus_CalculsPreliminaires()

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(1), Nothing)
            End If
            Tp2 = Now

            ReinitDatatableRubrique()

            'calcul bonus à 0 : on met 0 en bonus et BonusAvantCalcul en Bonus dividendes. De ce fait, on calcule un bonus en rem sans dividendes
            'ainsi, on pourra savoir si on arrive a avoir un revenu dispo min/ max
            TempReponsesAuxQuestions(666).Libelle = "0"
            ' First corner case: the whole bonus is paid as dividends and nothing as salary.
            TempReponsesAuxQuestions(667).Libelle = CStr(BonusAvantCalcul)

            LancerTousLesCalculs()


            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_DIVIDENDES_DIR", "", False)
            cpt = cpt + 1

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(2), Nothing)
            End If
            Tp3 = Now

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(3), Nothing)
            End If
            Tp4 = Now

            ' Second corner case: the whole bonus is paid as salary and nothing as dividends.
            TempReponsesAuxQuestions(666).Libelle = CStr(BonusAvantCalcul)
            TempReponsesAuxQuestions(667).Libelle = "0"
            ReinitDatatableRubrique()
            LancerTousLesCalculs()

            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_REMUNERATION_DIR", "", False)
            cpt = cpt + 1

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(4), Nothing)
            End If
            Tp5 = Now

            'Welcome dans le monde fabuleux du Bonus Optimisé..
            cpt = 0
            ReinitDatatableRubrique()

            Dim resultats As List(Of Tuple(Of Integer, Integer, Double)) = Nothing
            If avecExportCsvResultats Then
                resultats = New List(Of Tuple(Of Integer, Integer, Double))()
            End If

            affinageEncours = False

            ' remDepart equals the whole bonus, so the first trial is all salary and the search
            ' moves salary down from there.
            cpt = cpt + CalculerBonusDirigeant_BonusOptimise(BonusAvantCalcul, BonusAvantCalcul, pas, frmCalcul, alLabels, resultats, nomFichierResultats)

            ' Runs after BONUS_OPTIMISE_DIR has been saved and saves no scenario itself. It only
            ' leaves 666 and 667 at its last sweep point and, on request, writes a CSV file.
            If debugForceBrute Then
                CalculerBonusDirigeant_ForceBrute(avecExportCsvResultats, pasForceBrute, nomFichierResultatsForceBrute)
            End If

            If afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(7), Nothing)
            End If
            Tp8 = Now

            ' Same best-of selection as the company-cost path, using the _DIR keys. The higher of
            ' the two corner scenarios replaces the optimised one when it scores above it.
            Dim bonusTNS As DonneesRubriqueCalcul = HtRubriques(74467)
            If CDbl(bonusTNS.resultats("BONUS_REMUNERATION_DIR")) > CDbl(bonusTNS.resultats("BONUS_OPTIMISE_DIR")) Then
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE_DIR", "BONUS_REMUNERATION_DIR", True)
            End If
            If CDbl(bonusTNS.resultats("BONUS_DIVIDENDES_DIR")) > CDbl(bonusTNS.resultats("BONUS_OPTIMISE_DIR")) Then
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE_DIR", "BONUS_DIVIDENDES_DIR", True)
            End If

            ' Folds a leftover of under 100 into the other side, dividends checked first, exactly
            ' as in the company-cost path.
            Dim rubriquePrimeVersee As DonneesRubriqueCalcul = renvoiRubrique("OPTIMUM_BONUS_PRIMEVERSEE")
            Dim rubriqueDividendesVerses As DonneesRubriqueCalcul = renvoiRubrique("OPTIMUM_BONUS_DIVIDENDESVERSES")
            If CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE_DIR")) > 0 AndAlso CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE_DIR")) < 100 Then
                rubriquePrimeVersee.resultats("BONUS_OPTIMISE_DIR") = CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE_DIR")) + CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE_DIR"))
                rubriqueDividendesVerses.resultats("BONUS_OPTIMISE_DIR") = 0
                CalculerBonusDirigeant = cpt
                Exit Try
            ElseIf CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE_DIR")) > 0 AndAlso CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE_DIR")) < 100 Then
                rubriqueDividendesVerses.resultats("BONUS_OPTIMISE_DIR") = CDbl(rubriqueDividendesVerses.resultats("BONUS_OPTIMISE_DIR")) + CDbl(rubriquePrimeVersee.resultats("BONUS_OPTIMISE_DIR"))
                rubriquePrimeVersee.resultats("BONUS_OPTIMISE_DIR") = 0
            End If

            CalculerBonusDirigeant = cpt

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculerBonus()", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Function


#End Region

#Region "methodes privées utiles"

    ''' <summary>
    ''' Affiche une étape affichant l'avanement du calcul du bonus lors de la régle rubrique
    ''' </summary>
    ''' <param name="lbl"></param>
    ''' <param name="pb"></param>
    ''' <remarks></remarks>
    Private Sub Affiche(ByVal lbl As Windows.Forms.Label, ByVal pb As Windows.Forms.PictureBox)
        ' Runs on the UI thread through frmCalcul.Invoke with affDelegate. It marks a progress
        ' step as reached by enabling its label and setting it to bold Arial 9 in dark grey (64,
        ' 64, 64). Every caller in this class passes Nothing for the picture box, so only the
        ' label part runs.
        Try
            If lbl IsNot Nothing Then
                lbl.Enabled = True
                lbl.Font = New Font("Arial", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                lbl.ForeColor = Color.FromArgb(&H40, &H40, &H40)
            End If

            ' Gestion de l'affichage en cour des photos
            If pb IsNot Nothing Then
                pb.Visible = True
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucCalcul.Affiche", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Cherche à avoir un bonus qui respecte le montant cible de coût à fournir par la société
    ''' - coup par des coups, puis affinage des valeurs
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CalculerBonusCoutEntreprise_BonusRespecte(pas As Integer, valDepartDiv As Integer, valeurMaxDuParam As Double, frmCalcul As UserControl, alLabels As ArrayList, resultats As List(Of Tuple(Of Integer, Integer, Double)), nomFichierResultats As String) As Integer
        ' Moves the salary bonus down from valeurMaxDuParam by pas. For each salary bonus, it
        ' finds the dividend that makes rubrique 68506 reach the target, refines that dividend,
        ' and scores the pair with rubrique 74467. It stops once lowering the salary no longer
        ' raises the score, then hands the best point to AmeliorerBonus_CoutEntrepriseRespecte for
        ' step-halving refinement. Returns the number of evaluations.
        Dim nbCalculs As Integer = 0
        Dim avecExportCsvResultats As Boolean = resultats IsNot Nothing

        Dim valMaxDuParamD666New As Double = CDbl(TempReponsesAuxQuestions(643).Libelle)
        Dim bonusRemunerationCourant As Integer
        Dim bonusDividendeCourant As Integer
        Dim resultatLibelle As String = String.Empty
        Dim resultatLibelle2 As String = String.Empty

        TempReponsesAuxQuestions(666).Libelle = "0" 'bonus
        TempReponsesAuxQuestions(667).Libelle = "0" ' Div

        ReinitDatatableRubrique()

        renvoiRubrique(74467)


        Dim montantBonusARepartirEnDivi As Integer

        ' CInt rounds to the nearest integer, with halves going to the even neighbour.
        montantBonusARepartirEnDivi = CInt(valeurMaxDuParam)

        If afficheInfosCalcul Then
            frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(5), Nothing)
        End If
        Tp6 = Now

        Dim test_ok As Boolean = False
        While Not test_ok

            ' For each salary bonus, dividends start at valDepartDiv and rise by pas. The scan
            ' stops at the first dividend where the 68506 result, or the dividend itself, reaches
            ' the target. With start 0, pas 2000 and target 100000, it tries 0, 2000, 4000 and so
            ' on.
            TempReponsesAuxQuestions(666).Libelle = CStr(montantBonusARepartirEnDivi) 'bonus
            _htBonusDivTemp = New Dictionary(Of Integer, Integer)
            ' A salary bonus already refined reuses its stored dividend, so its scan is skipped.
            If Not _htBonusOptDivTemp.ContainsKey(montantBonusARepartirEnDivi) Then
                bonusDividendeCourant = valDepartDiv

                Dim seuil_atteintD666 As Boolean = False
                While Not seuil_atteintD666

                    If bonusDividendeCourant <= 0 Then
                        TempReponsesAuxQuestions(667).Libelle = "0" 'Div
                    Else
                        TempReponsesAuxQuestions(667).Libelle = CStr(bonusDividendeCourant) 'Div
                    End If

                    Try
                        CalculRubrique(68506, resultatLibelle, 68506, "", False)

                        seuil_atteintD666 = (CDbl(resultatLibelle) >= valMaxDuParamD666New OrElse bonusDividendeCourant >= valMaxDuParamD666New)
                        If Not seuil_atteintD666 Then
                            bonusDividendeCourant = bonusDividendeCourant + pas
                        End If

                    Catch ex As Exception
                        ' Any evaluation error ends the dividend scan at the current value. The
                        ' log entry records only the message, without the exception.
                        LoggingManager.LogException(Nothing, "erreur lors du calcul de la fin", LoggingManager.eTypeLogApplication.Log_Seul)
                        seuil_atteintD666 = True
                    End Try

                    'on renvoi toutes les rubriques (sans affichage ou enregistrement en base !!!! 
                    '=> lancertouslescalcul() réalimente aussi les données de la page
                    ReinitDatatableRubrique() 'data = Nothing
                    nbCalculs = nbCalculs + 1

                End While

                Try
                    ' Refinement starts at half the coarse step, rounded up. For example, pas 2000
                    ' gives 1000.0. The final dividend comes back through the ByRef argument.
                    nbCalculs = nbCalculs + AmeliorerDividendes_Bonus_CoutEntrepriseRespecte(montantBonusARepartirEnDivi, bonusDividendeCourant, Math.Ceiling(pas / 2))
                Catch ex As Exception
                    LoggingManager.LogException(Nothing, "erreur lors de la dychotomie - ameliorerDIVIDENDES_BONUS_OPTIMISE", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try

            Else
                TempReponsesAuxQuestions(667).Libelle = _htBonusOptDivTemp(montantBonusARepartirEnDivi).ToString
                bonusDividendeCourant = _htBonusOptDivTemp(montantBonusARepartirEnDivi)
            End If

            ' Scores the current salary/dividend pair with rubrique 74467.
            CalculRubrique(74467, resultatLibelle, 74467, "", False)

            ' No comparison is possible until a previous score exists. From the second point on,
            ' the loop stops at the first salary bonus whose score is no higher than the one
            ' before it.
            If Not (String.IsNullOrEmpty(resultatLibelle) OrElse String.IsNullOrEmpty(resultatLibelle2)) Then
                test_ok = CDbl(resultatLibelle) <= CDbl(resultatLibelle2)
            End If

            If avecExportCsvResultats Then
                resultats.Add(New Tuple(Of Integer, Integer, Double)(montantBonusARepartirEnDivi, bonusDividendeCourant, CDbl(resultatLibelle)))
            End If

            If Not test_ok Then
                nbCalculs = nbCalculs + 1
                resultatLibelle2 = resultatLibelle

                ' If the next step would go below zero, the loop ends and keeps the current
                ' non-negative salary bonus.
                Dim montantSuivant As Integer = montantBonusARepartirEnDivi - pas ' Puis on go pour un tour plus bas !!
                If montantSuivant < 0 Then
                    test_ok = True ' on arrete de mettre à 0
                    bonusRemunerationCourant = montantBonusARepartirEnDivi

                    Exit While
                End If
                montantBonusARepartirEnDivi = montantSuivant
            Else
                ' The better point is one step back up. For example, if 60000 scores no higher
                ' than 62000, bonusRemunerationCourant becomes 62000 and is used as the start of
                ' the refinement.
                bonusRemunerationCourant = montantBonusARepartirEnDivi + pas
            End If

            ReinitDatatableRubrique() 'data = Nothing
        End While

        'propage tous les calculs puis les sauvegardes en mode Public
        LancerTousLesCalculs()
        ' Saves BONUS_OPTIMISE from the state left by the last coarse trial. The refinement below
        ' overwrites this snapshot when it saves its own result.
        DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE", "", False)

        If afficheInfosCalcul Then
            frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(6), Nothing)
        End If
        Tp7 = Now

        ' The refinement's lower exit bound: the saved prime minus one coarse step.
        Dim valeurLimiteSupplementaire As Double = CDbl(renvoiRubrique("OPTIMUM_BONUS_PRIMEVERSEE").resultats("BONUS_OPTIMISE")) - pas
        uneFois = True

        'mode affinage du coup par coup
        '---------------------------------
        nbCalculs = nbCalculs + AmeliorerBonus_CoutEntrepriseRespecte(Math.Ceiling(pas / 2), pas, valDepartDiv, montantBonusARepartirEnDivi, bonusDividendeCourant, valeurMaxDuParam, bonusRemunerationCourant, valeurLimiteSupplementaire, resultats, alLabels, frmCalcul)

        If avecExportCsvResultats Then
            ' The CSV file is written once, after the refinement, so it contains both the coarse
            ' and the fine trials.
            ExporterListeTuplesEnCsv(New String() {"bonus en rémunération", "bonus dividendes", "revenu dispo"}, resultats, False, nomFichierResultats)
        End If

        CalculerBonusCoutEntreprise_BonusRespecte = nbCalculs

    End Function

    ''' <summary>
    ''' fonction supplementaire ( apres le calcul divi ET avant celui de la remuneration) de bonus optimise 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AmeliorerDividendes_Bonus_CoutEntrepriseRespecte(ByRef bonusRemCourant As Integer, ByRef bonusDivCourant As Integer, pas As Double) As Integer
        ' Refines the dividend for the fixed salary bonus in 666 by step halving. It backs off
        ' twice the rounded-up step from the current dividend (never below 0), then climbs by that
        ' step until the threshold is met, then repeats with half the step. With pas 1000 the
        ' levels are 500, 250, 125, 62.5 and so on, down to 0.9765625. That last level still
        ' climbs in steps of 1, and then its dividend is stored for the salary bonus.
        Dim nbbra As Integer = 0
        Dim resultatLibelle As String = String.Empty
        Try

            Dim valMaxDuParamD666New As Double = CDbl(TempReponsesAuxQuestions(643).Libelle)
            Dim seuil_atteint As Boolean = False
            ReinitDatatableRubrique() 'data = Nothing
            TempReponsesAuxQuestions(667).Libelle = "0"
            ' The back-off uses the rounded-up step. For example, pas 62.5 gives 63 × 2 = 126
            ' below the current dividend.
            Dim bonusDivDepart As Integer = bonusDivCourant - CInt(Math.Ceiling(pas) * 2)
            If bonusDivDepart > 0 Then
                bonusDivCourant = bonusDivDepart
            Else
                bonusDivCourant = 0
            End If

            While Not seuil_atteint
                If bonusDivCourant <= 0 Then
                    TempReponsesAuxQuestions(667).Libelle = "0" 'Div
                Else
                    TempReponsesAuxQuestions(667).Libelle = CStr(bonusDivCourant) 'Div
                End If

                Try
                    ' Results are cached by dividend only. This is valid because 666 stays fixed
                    ' for the whole scan.
                    If _htBonusDivTemp.ContainsKey(bonusDivCourant) Then
                        resultatLibelle = _htBonusDivTemp(bonusDivCourant).ToString
                    Else
                        CalculRubrique(68506, resultatLibelle, 68506, "", False)
                        If String.IsNullOrEmpty(resultatLibelle) Then
                            _htBonusDivTemp(bonusDivCourant) = -1
                        Else
                            _htBonusDivTemp(bonusDivCourant) = CInt(resultatLibelle)
                        End If
                    End If

                    ' Same stop rule as the coarse scan: the 68506 result, or the dividend itself,
                    ' reaches the target taken from 643.
                    seuil_atteint = (CDbl(resultatLibelle) >= valMaxDuParamD666New OrElse bonusDivCourant >= valMaxDuParamD666New)
                    If Not seuil_atteint Then
                        bonusDivCourant = bonusDivCourant + CInt(Math.Ceiling(pas))
                    End If

                Catch ex As Exception
                    LoggingManager.LogException(Nothing, "erreur lors du calcul de la fin", LoggingManager.eTypeLogApplication.Log_Seul)
                    seuil_atteint = True
                End Try

                'on renvoi toutes les rubriques (sans affichage ou enregistrement en base !!!! 
                '=> lancertouslescalcul() réalimente aussi les données de la page
                ReinitDatatableRubrique() 'data = Nothing
                nbbra = nbbra + 1

            End While


            ' Each level passes its final dividend on through ByRef, so the next, finer level
            ' starts two of its own steps below that value.
            If pas >= 1 Then 'on va faire une 2eme passe
                'relance de la meme fonction pour affinage du au diviseur
                nbbra = nbbra + AmeliorerDividendes_Bonus_CoutEntrepriseRespecte(bonusRemCourant, bonusDivCourant, pas / 2)
            Else
                ' Stored only at the finest level. Callers see the result both in this dictionary
                ' and in their ByRef dividend variable.
                _htBonusOptDivTemp(bonusRemCourant) = bonusDivCourant
            End If

            AmeliorerDividendes_Bonus_CoutEntrepriseRespecte = nbbra

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.ameliorerDIVIDENDES_BONUS_OPTIMISE", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try


    End Function

    ''' <summary>
    ''' 2 eme partie de programme pour déterminer le bonus opt, affiné coup par coup
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AmeliorerBonus_CoutEntrepriseRespecte(pas As Double, pasDiv As Integer, valDepartDiv As Integer, ByRef bonusRemCourant As Integer, ByRef bonusDivCourant As Integer, valeurMaxDuParam As Double, valDepart As Integer, valeurLimiteSupplementaire As Double, resultats As List(Of Tuple(Of Integer, Integer, Double)), Optional ByVal alLabels As ArrayList = Nothing, Optional ByVal frmCalcul As UserControl = Nothing) As Integer
        ' One level of a recursive step-halving descent of the salary bonus. Each salary bonus
        ' gets its dividend from the same scan-and-refine as the coarse pass, plus a rubrique
        ' 74467 score and a rubrique 68506 cost, all cached per salary bonus. The walk down stops
        ' when the score stops rising or the cost goes above the target. After saving
        ' BONUS_OPTIMISE it recurses with half the step. At the bottom level it sweeps consecutive
        ' values one unit apart and keeps the best pair within the target.
        Dim nbCalculs As Integer = 0


        Dim avecExportCsvResultats As Boolean = resultats IsNot Nothing

        Dim montantCible As Double
        Dim resultatLibelle As String = String.Empty
        Dim resultatLibelle2 As Integer = -1

        Try

            renvoiRubrique("OPTIMUM_BONUS_ConditionArret") ' initialisation du calcul

            Dim montantAQuEnFinDamortCoutEntr As Integer
            Dim montantRetenuEnRem As Integer

            Dim valMaxDuParamD666New As Integer = CInt(valeurMaxDuParam)
            ' −1 is what recursive calls pass. It means the lower bound is recomputed from the
            ' prime currently saved, minus twice the rounded-up step.
            If valeurLimiteSupplementaire = -1 Then
                valeurLimiteSupplementaire = CDbl(renvoiRubrique("OPTIMUM_BONUS_PRIMEVERSEE").resultats("BONUS_OPTIMISE")) - (Math.Ceiling(pas) * 2)
            End If


            montantCible = CDbl(TempReponsesAuxQuestions(643).Libelle)
            Dim seuil_atteint As Boolean = False


            ReinitDatatableRubrique() 'data = Nothing


            TempReponsesAuxQuestions(666).Libelle = "0"
            TempReponsesAuxQuestions(667).Libelle = "0"

            ' −1 also means: restart above the currently saved prime. For example, pas 500 starts
            ' 1000 above it.
            If valDepart = -1 Then
                valDepart = CInt(renvoiRubrique("OPTIMUM_BONUS_PRIMEVERSEE").resultats("BONUS_OPTIMISE")) + CInt(Math.Ceiling(pas * 2))
            End If

            ' The start is capped at valeurMaxDuParam.
            bonusRemCourant = Math.Min(valDepart, valMaxDuParamD666New)

            While Not seuil_atteint


                ReinitDatatableRubrique()
                ' The per-dividend cache is rebuilt for each new salary bonus, because rubrique
                ' 68506 depends on both 666 and 667.
                _htBonusDivTemp = New Dictionary(Of Integer, Integer)

                TempReponsesAuxQuestions(666).Libelle = CStr(bonusRemCourant) 'bonus '


                If Not _htBonusOptDivTemp.ContainsKey(bonusRemCourant) Then
                    bonusDivCourant = valDepartDiv
                    Dim seuil_atteintD666 As Boolean = False 'on gére ici que si 666 n'est pas un %

                    While Not seuil_atteintD666
                        If bonusDivCourant <= 0 Then
                            TempReponsesAuxQuestions(667).Libelle = "0" ' Div
                        Else
                            TempReponsesAuxQuestions(667).Libelle = CStr(bonusDivCourant) ' Div
                        End If

                        Try
                            If _htBonusDivTemp.ContainsKey(bonusDivCourant) Then
                                resultatLibelle = _htBonusDivTemp(bonusDivCourant).ToString
                            Else
                                CalculRubrique(68506, resultatLibelle, 68506, "", False)
                                If String.IsNullOrEmpty(resultatLibelle) Then
                                    _htBonusDivTemp(bonusDivCourant) = -1
                                Else
                                    _htBonusDivTemp(bonusDivCourant) = CInt(resultatLibelle)
                                End If
                            End If

                            seuil_atteintD666 = (CDbl(resultatLibelle) >= montantCible OrElse bonusDivCourant >= montantCible)
                            If Not seuil_atteintD666 Then
                                bonusDivCourant = bonusDivCourant + pasDiv
                            End If

                        Catch ex As Exception
                            LoggingManager.LogException(Nothing, "erreur lors du calcul de la fin", LoggingManager.eTypeLogApplication.Log_Seul)
                            seuil_atteintD666 = True
                        End Try

                        'on renvoi toutes les rubriques (sans affichage ou enregistrement en base !!!!
                        ReinitDatatableRubrique() 'data = Nothing
                        nbCalculs = nbCalculs + 1
                    End While

                    'relance de la meme fonction avec pas abaissé 
                    nbCalculs = nbCalculs + AmeliorerDividendes_Bonus_CoutEntrepriseRespecte(bonusRemCourant, bonusDivCourant, pasDiv / 2)

                Else
                    TempReponsesAuxQuestions(667).Libelle = _htBonusOptDivTemp(bonusRemCourant).ToString
                    bonusDivCourant = _htBonusOptDivTemp(bonusRemCourant)
                End If

                'on récup la remuneration optimisée pour le bonus pour ce bonus en rémunération forcé
                If _htBonusOptTemp.ContainsKey(bonusRemCourant) Then
                    montantRetenuEnRem = _htBonusOptTemp(bonusRemCourant)
                Else
                    CalculRubrique(74467, resultatLibelle, 74467, "", False)
                    If Not String.IsNullOrEmpty(resultatLibelle) Then
                        montantRetenuEnRem = CInt(resultatLibelle)
                    Else
                        montantRetenuEnRem = -1
                    End If
                    _htBonusOptTemp(bonusRemCourant) = montantRetenuEnRem
                End If
                'on récup le coup total pour voir si on dépasse pas notre objectif de coutEntrpterise maxi
                If _htBonusTotalTemp.ContainsKey(bonusRemCourant) Then
                    montantAQuEnFinDamortCoutEntr = _htBonusTotalTemp(bonusRemCourant)
                Else
                    CalculRubrique(68506, resultatLibelle, 68506, "", False)
                    If Not String.IsNullOrEmpty(resultatLibelle) Then
                        montantAQuEnFinDamortCoutEntr = CInt(resultatLibelle)
                    Else
                        montantAQuEnFinDamortCoutEntr = -1
                    End If
                    _htBonusTotalTemp(bonusRemCourant) = montantAQuEnFinDamortCoutEntr
                End If

                If avecExportCsvResultats Then
                    resultats.Add(New Tuple(Of Integer, Integer, Double)(bonusRemCourant, bonusDivCourant, montantRetenuEnRem))
                End If

                ' The stop rule applies only when both the current score and the previous score
                ' are valid (not −1). It stops on a score no higher than the previous one, or on a
                ' cost above the target.
                If montantRetenuEnRem >= 0 AndAlso resultatLibelle2 >= 0 Then
                    seuil_atteint = (montantRetenuEnRem <= resultatLibelle2) OrElse (montantAQuEnFinDamortCoutEntr > montantCible)
                End If

                If Not seuil_atteint Then
                    nbCalculs = nbCalculs + 1
                    resultatLibelle2 = montantRetenuEnRem
                    ' CInt rounds half to even, so a step of 62.5 moves the salary bonus down by
                    ' 62.
                    bonusRemCourant = bonusRemCourant - CInt(pas) 'on sert de la var dans la boucle !
                    If bonusRemCourant < 0 OrElse bonusRemCourant < valMaxDuParamD666New OrElse bonusRemCourant < valeurLimiteSupplementaire Then
                        Exit While
                    End If
                End If
            End While

            'on recalibre les données de la page sur le bonus optimisé max trouvé 

            LancerTousLesCalculs()
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE", "", False)

            ' Shows progress label 6 only once, the first time a level runs with a step under
            ' 1600.
            If pas < 1600 AndAlso uneFois AndAlso afficheInfosCalcul Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(6), Nothing)
                uneFois = False
            End If

            ' Recursion continues while the rounded step is at least 2. From 1000 the steps go
            ' 500, 250, 125, 62.5, 31.25, 15.625, 7.8125, 3.90625, 1.953125 (rounds to 2, so it
            ' recurses), then 0.9765625, which rounds to 1 and leads to the sweep.
            If CInt(pas) >= 2 Then
                'relance de la meme fonction pour affinage du au diviseur
                nbCalculs = nbCalculs + AmeliorerBonus_CoutEntrepriseRespecte(pas / 2, pasDiv, valDepartDiv, bonusRemCourant, bonusDivCourant, valeurMaxDuParam, -1, -1, resultats, alLabels, frmCalcul) ' appel recursive car apres renvoi, on change le pas)
            Else

                'balayage des divers possibilités pour determiner le montant max 
                Dim montantBonusMax As Double = 0

                ' These default to the last descent point. If no sweep point qualifies, the
                ' scratch answers are set back to that point.
                Dim memorisebonusRemunerationCourantFINAL As Object = bonusRemCourant
                Dim memorisebonusDividendeCourantFINAL As Object = bonusDivCourant


                If afficheInfosCalcul Then
                    frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(7), Nothing)
                End If

                ' The sweep covers valDepart, valDepart − 1, and so on down to valDepart − 24.
                ' When valDepart is negative, it covers 0 down to −12.
                Dim pass_count As Integer = 24
                If valDepart < 0 Then
                    valDepart = 0
                    pass_count = 12
                End If

                'pour chacunes des proposition on enregistre le montant récupéré en bonus et le cout entr
                For pass As Integer = 0 To pass_count
                    ReinitDatatableRubrique()
                    _htBonusDivTemp = New Dictionary(Of Integer, Integer)

                    bonusRemCourant = valDepart - pass
                    TempReponsesAuxQuestions(666).Libelle = CStr(bonusRemCourant) 'bonus '


                    If Not _htBonusOptDivTemp.ContainsKey(bonusRemCourant) Then
                        bonusDivCourant = valDepartDiv
                        Dim seuil_atteintD666 As Boolean = False 'on gére ici que si 666 n'est pas un %

                        While Not seuil_atteintD666
                            If bonusDivCourant <= 0 Then
                                TempReponsesAuxQuestions(667).Libelle = "0" ' Div
                            Else
                                TempReponsesAuxQuestions(667).Libelle = CStr(bonusDivCourant) ' Div
                            End If


                            Try
                                If _htBonusDivTemp.ContainsKey(bonusDivCourant) Then
                                    resultatLibelle = _htBonusDivTemp(bonusDivCourant).ToString
                                Else
                                    CalculRubrique(68506, resultatLibelle, 68506, "", False)
                                    If String.IsNullOrEmpty(resultatLibelle) Then
                                        _htBonusDivTemp(bonusDivCourant) = -1
                                    Else
                                        _htBonusDivTemp(bonusDivCourant) = CInt(resultatLibelle)
                                    End If
                                End If

                                seuil_atteintD666 = (CDbl(resultatLibelle) >= montantCible OrElse bonusDivCourant >= montantCible)
                                If Not seuil_atteintD666 Then
                                    bonusDivCourant = bonusDivCourant + pasDiv
                                End If

                            Catch ex As Exception
                                LoggingManager.LogException(Nothing, "erreur lors du calcul de la fin", LoggingManager.eTypeLogApplication.Log_Seul)
                                seuil_atteintD666 = True
                            End Try

                            'on renvoi toutes les rubriques (sans affichage ou enregistrement en base !!!!
                            ReinitDatatableRubrique() 'data = Nothing
                            nbCalculs = nbCalculs + 1
                        End While

                        'relance de la meme fonction avec pas abaissé 
                        nbCalculs = nbCalculs + AmeliorerDividendes_Bonus_CoutEntrepriseRespecte(bonusRemCourant, bonusDivCourant, pasDiv / 2)

                    Else
                        TempReponsesAuxQuestions(667).Libelle = _htBonusOptDivTemp(bonusRemCourant).ToString
                        bonusDivCourant = _htBonusOptDivTemp(bonusRemCourant)
                    End If

                    'on récup la remuneration optimisée pour le bonus pour ce bonus en rémunération forcé
                    If _htBonusOptTemp.ContainsKey(bonusRemCourant) Then
                        montantRetenuEnRem = _htBonusOptTemp(bonusRemCourant)
                    Else
                        CalculRubrique(74467, resultatLibelle, 74467, "", False)
                        If Not String.IsNullOrEmpty(resultatLibelle) Then
                            montantRetenuEnRem = CInt(resultatLibelle)
                        Else
                            montantRetenuEnRem = -1
                        End If
                        _htBonusOptTemp(bonusRemCourant) = montantRetenuEnRem
                    End If

                    'on récup le coup total pour voir si on dépasse pas notre objectif de coutEntrpterise maxi
                    If _htBonusTotalTemp.ContainsKey(bonusRemCourant) Then
                        montantAQuEnFinDamortCoutEntr = _htBonusTotalTemp(bonusRemCourant)
                    Else
                        CalculRubrique(68506, resultatLibelle, 68506, "", False)
                        If Not String.IsNullOrEmpty(resultatLibelle) Then
                            montantAQuEnFinDamortCoutEntr = CInt(resultatLibelle)
                        Else
                            montantAQuEnFinDamortCoutEntr = -1
                        End If
                        _htBonusTotalTemp(bonusRemCourant) = montantAQuEnFinDamortCoutEntr
                    End If

                    If avecExportCsvResultats Then
                        resultats.Add(New Tuple(Of Integer, Integer, Double)(bonusRemCourant, bonusDivCourant, montantRetenuEnRem))
                    End If

                    'on retient la proposition qui rapporte le plus sans dépasser le coût entreprise visé
                    If montantRetenuEnRem > montantBonusMax AndAlso montantAQuEnFinDamortCoutEntr <= montantCible Then
                        montantBonusMax = montantRetenuEnRem
                        memorisebonusRemunerationCourantFINAL = bonusRemCourant
                        memorisebonusDividendeCourantFINAL = bonusDivCourant
                    End If

                    nbCalculs = nbCalculs + 1

                Next

                'plutot que de relancer un calcul globlal with tout dans rubriqueCalculetourslecalculetc => risque de boucle infinie..
                'on calibre les Attributes du calculateur sur les valeurs retenu pour le calcul rubrique.
                TempReponsesAuxQuestions(666).Libelle = memorisebonusRemunerationCourantFINAL.ToString ' Rem
                TempReponsesAuxQuestions(667).Libelle = memorisebonusDividendeCourantFINAL.ToString ' Div


                ReinitDatatableRubrique()
                LancerTousLesCalculs()

                ' This final snapshot replaces the BONUS_OPTIMISE values saved by the coarser
                ' levels.
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE", "", False)

            End If

            AmeliorerBonus_CoutEntrepriseRespecte = nbCalculs

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.ameliorerBONUS_OPTIMISE", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Function

    'fonction pour le bonus EN COUT ENTREPRISE..
    'On cherche à aligner d'abord le bonus sur les dividendes versés
    Private Function CalculerBonusCoutEntreprise_BonusDividendes(ByVal valeurDepart As String, ByVal pas As Integer, ByVal alLabels As ArrayList, ByVal frmCalcul As UserControl) As Integer
        ' Lowers the dividend in 667 from valeurDepart by pas, leaving 666 as the caller set it,
        ' while rubrique 68506 is above the target and the dividend is positive. If it ends below
        ' the target, it restarts one step higher with half the step. With pas 2000 the steps go
        ' 1000, 500, 250, 125, 62 (62.5 rounds to even), 31, 16, 8, 4, 2 and finally 1, the last
        ' level run.
        Dim nbCalculs As Integer = 0
        ' Shows progress label 2 once the step drops below 20, unless the fine phase is already
        ' marked as started.
        If Not affinageEncours AndAlso pas < 20 Then
            If afficheInfosCalcul Then

                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(2), Nothing)
                Tp3 = Now
                affinageEncours = True
            End If
        End If

        Dim resultatLibelleBonusDiv As Double
        Dim resultatLibelleCout As String
        resultatLibelleCout = String.Empty
        Dim montantBonusDivOpti As Integer
        montantBonusDivOpti = CInt(TempReponsesAuxQuestions(643).Libelle)

        Dim bonusDivR As Integer
        bonusDivR = CInt(valeurDepart)

        TempReponsesAuxQuestions(667).Libelle = valeurDepart 'bonus dividendes

        ' Unlike the other searches, a failed or empty evaluation here throws ArithmeticException.
        ' It reaches the catch in CalculerBonusCoutEntreprise, which abandons the whole run.
        If CalculRubrique(68506, resultatLibelleCout, 68506, "", False) = eEtatResultatCalcul.OK AndAlso Not String.IsNullOrEmpty(resultatLibelleCout) Then
            resultatLibelleBonusDiv = CDbl(resultatLibelleCout)
        Else
            Throw New ArithmeticException("CalculerBonusCoutEntreprise_BonusDividendes : Rubrique 68506 en erreur ou sans résultat")
        End If

        While bonusDivR > 0 AndAlso resultatLibelleBonusDiv > montantBonusDivOpti
            'on soustrait le pas au bonus d'avant calcul
            bonusDivR = CInt(TempReponsesAuxQuestions(667).Libelle) - pas

            ' The dividend is held at zero, and the loop condition ends the descent once it gets
            ' there.
            If bonusDivR < 0 Then
                bonusDivR = 0
            End If

            TempReponsesAuxQuestions(667).Libelle = CStr(bonusDivR)

            ReinitDatatableRubrique()
            If CalculRubrique(68506, resultatLibelleCout, 68506, "", False) = eEtatResultatCalcul.OK AndAlso Not String.IsNullOrEmpty(resultatLibelleCout) Then
                resultatLibelleBonusDiv = CDbl(resultatLibelleCout)
            Else
                Throw New ArithmeticException("CalculerBonusCoutEntreprise_BonusDividendes : Rubrique 68506 en erreur ou sans résultat")
            End If

            nbCalculs = nbCalculs + 1
        End While

        ' An undershoot moves back to the last value that was above the target, and the search
        ' resumes from there at half the step.
        If resultatLibelleBonusDiv < montantBonusDivOpti AndAlso pas > 1 Then
            ReinitDatatableRubrique()

            CalculerBonusCoutEntreprise_BonusDividendes(CStr(CInt(TempReponsesAuxQuestions(667).Libelle) + pas), CInt(pas / 2), alLabels, frmCalcul)


        End If

        CalculerBonusCoutEntreprise_BonusDividendes = nbCalculs
    End Function

    ''' <summary>
    ''' Same descent as the dividend version, applied to the salary bonus in 666. There is no clamp
    ''' at zero here, so the last trial can fall below zero before the loop condition ends it.
    ''' </summary>
    Private Function CalculerBonusCoutEntreprise_BonusRemuneration(ByVal valeurDepart As String, ByVal pas As Integer, ByVal alLabels As ArrayList, ByVal frmCalcul As UserControl) As Integer
        Dim nbCalculs As Integer = 0
        If Not affinageEncours AndAlso pas < 20 Then
            If afficheInfosCalcul Then

                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(4), Nothing)
                Tp5 = Now
                affinageEncours = True
            End If
        End If

        Dim resultatLibelleBonusRem As Double
        Dim resultatLibelleCout As String
        resultatLibelleCout = String.Empty
        Dim montantBonusDivOpti As Integer
        montantBonusDivOpti = CInt(TempReponsesAuxQuestions(643).Libelle)

        Dim bonusRemR As Integer
        bonusRemR = CInt(valeurDepart)

        TempReponsesAuxQuestions(666).Libelle = valeurDepart 'bonus

        If CalculRubrique(68506, resultatLibelleCout, 68506, "", False) = eEtatResultatCalcul.OK AndAlso Not String.IsNullOrEmpty(resultatLibelleCout) Then
            resultatLibelleBonusRem = CDbl(resultatLibelleCout)
        Else
            Throw New ArithmeticException("CalculerBonusCoutEntreprise_BonusRemuneration : Rubrique 68506 en erreur ou sans résultat")
        End If

        While bonusRemR > 0 AndAlso resultatLibelleBonusRem > montantBonusDivOpti
            'on soustrait le pas au bonus d'avant calcul
            bonusRemR = CInt(TempReponsesAuxQuestions(666).Libelle) - pas

            TempReponsesAuxQuestions(666).Libelle = CStr(bonusRemR)

            ReinitDatatableRubrique()
            If CalculRubrique(68506, resultatLibelleCout, 68506, "", False) = eEtatResultatCalcul.OK AndAlso Not String.IsNullOrEmpty(resultatLibelleCout) Then
                resultatLibelleBonusRem = CDbl(resultatLibelleCout)
            Else
                Throw New ArithmeticException("CalculerBonusCoutEntreprise_BonusRemuneration : Rubrique 68506 en erreur ou sans résultat")
            End If

            nbCalculs = nbCalculs + 1
        End While

        If resultatLibelleBonusRem < montantBonusDivOpti AndAlso pas > 1 Then
            ReinitDatatableRubrique()

            CalculerBonusCoutEntreprise_BonusRemuneration(CStr(CInt(TempReponsesAuxQuestions(666).Libelle) + pas), CInt(pas / 2), alLabels, frmCalcul)

        End If

        CalculerBonusCoutEntreprise_BonusRemuneration = nbCalculs
    End Function

    ''' <summary>
    ''' calcul le bonus optimisé par l'adjonction de bonus/ dividendes qui lui permet de récuperer tout ce qu'un dirigeant aurait perdu en cotisation s'il était resté und dirigeant basique TNS
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CalculerBonusDirigeant_BonusOptimise(bonusARepartir As Integer, remDepart As Integer, pas As Integer, frmCalcul As UserControl, alLabels As ArrayList, resultats As List(Of Tuple(Of Integer, Integer, Double)), nomFichierResultats As String) As Integer
        ' Splits a fixed total between salary (666) and dividends (667). The salary starts at
        ' remDepart and moves down by pas, with dividends taking the rest. The walk continues
        ' while the rubrique 74467 score keeps rising: a strict rise is required while salary is
        ' at least equal to dividends, and a tie is accepted once dividends are larger. The search
        ' then repeats around the stopping point with half the step, until the step is 10 or less.
        Dim nbCalculs As Integer = 0
        Dim avecExportCsvResultats As Boolean = resultats IsNot Nothing

        Dim resultatLibelle As String = String.Empty

        ' Seeding 0 and 1 makes the first loop test pass.
        Dim resultatPrecedent As Double = 0
        Dim resultatEnCours As Double = 1
        Dim remunerationBonusCourant As Integer = remDepart
        ' The first dividend value, used only by the first loop test.
        Dim bonusDividendeCourant As Integer = bonusARepartir - remunerationBonusCourant

        Try


            While remunerationBonusCourant >= 0 AndAlso ((remunerationBonusCourant >= bonusDividendeCourant AndAlso resultatEnCours > resultatPrecedent) OrElse (remunerationBonusCourant < bonusDividendeCourant AndAlso resultatEnCours >= resultatPrecedent))

                TempReponsesAuxQuestions(666).Libelle = remunerationBonusCourant.ToString
                bonusDividendeCourant = bonusARepartir - remunerationBonusCourant
                TempReponsesAuxQuestions(667).Libelle = bonusDividendeCourant.ToString

                resultatPrecedent = resultatEnCours
                CalculRubrique(74467, resultatLibelle, 74467, "", False)
                resultatEnCours = CDbl(resultatLibelle)

                If avecExportCsvResultats Then
                    resultats.Add(New Tuple(Of Integer, Integer, Double)(remunerationBonusCourant, bonusDividendeCourant, resultatEnCours))
                End If

                ReinitDatatableRubrique()
                ' After the loop, remunerationBonusCourant is one step below the last trial, and
                ' two steps below the last trial that improved the score.
                remunerationBonusCourant = remunerationBonusCourant - pas
                nbCalculs = nbCalculs + 1
            End While


            If afficheInfosCalcul AndAlso Not affinageEncours AndAlso pas < 1000 Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(5), Nothing)
                Tp6 = Now
                affinageEncours = True
            End If

            If afficheInfosCalcul AndAlso affinageEncours AndAlso pas < 100 Then
                frmCalcul.Invoke(New affDelegate(AddressOf Me.Affiche), alLabels(6), Nothing)
                Tp7 = Now
            End If


            ' The step halves with rounding to even: 2000, 1000, 500, 250, 125, 62, 31, 16, 8. The
            ' search stops at 8. Example restart: after trials at 62000 and 60000,
            ' remunerationBonusCourant is 58000, so the next level starts at min(64000, remDepart)
            ' with a step of 1000.
            If pas > 10 Then
                remDepart = Math.Min(remunerationBonusCourant + 3 * pas, remDepart)
                nbCalculs = nbCalculs + CalculerBonusDirigeant_BonusOptimise(bonusARepartir, remDepart, CInt(pas / 2), frmCalcul, alLabels, resultats, nomFichierResultats)
            Else
                ' Sets salary to the last trial evaluated, which is remunerationBonusCourant +
                ' pas, gives the rest to dividends, then recomputes and saves the result as
                ' BONUS_OPTIMISE_DIR.
                TempReponsesAuxQuestions(666).Libelle = (remunerationBonusCourant + pas).ToString ' Rem
                TempReponsesAuxQuestions(667).Libelle = (bonusARepartir - remunerationBonusCourant - pas).ToString ' Div

                ReinitDatatableRubrique()
                LancerTousLesCalculs()
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "BONUS_OPTIMISE_DIR", "", False)
                If avecExportCsvResultats Then
                    ExporterListeTuplesEnCsv(New String() {"bonus en rémunération", "bonus dividendes", "revenu dispo"}, resultats, False, nomFichierResultats)
                End If
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculerBonusDirigeant_BonusOptimise()", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
        Return nbCalculs
    End Function

    ''' <summary>
    ''' Fills HTRubCopie with new DonneesRubriqueCalcul objects built from each source entry. It
    ''' creates the dictionary when it is Nothing and clears it first. Entries are keyed by their
    ''' own codeRubrique, not by the source key, and the first entry wins when codes repeat. A
    ''' Nothing source leaves an empty dictionary.
    ''' </summary>
    Private Sub RecopierDicoRubriques(ByVal HTrub As Dictionary(Of Integer, DonneesRubriqueCalcul), ByRef HTRubCopie As Dictionary(Of Integer, DonneesRubriqueCalcul))
        Dim RubCour As DonneesRubriqueCalcul
        Dim RubCourCopie As DonneesRubriqueCalcul

        Try
            If HTRubCopie Is Nothing Then HTRubCopie = New Dictionary(Of Integer, DonneesRubriqueCalcul)
            If HTRubCopie.Keys.Count > 0 Then HTRubCopie.Clear()
            If Not HTrub Is Nothing Then
                For Each RubCour In HTrub.Values
                    RubCourCopie = New DonneesRubriqueCalcul(RubCour)
                    If HTRubCopie.ContainsKey(RubCourCopie.codeRubrique) = False Then
                        HTRubCopie.Add(RubCourCopie.codeRubrique, RubCourCopie)
                    End If
                Next
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.RecopierDicoRubriques", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub

    ''' <summary>
    ''' Evaluates every split of the 643 total on a fixed grid, for comparison with the optimised
    ''' search. For example, a total of 10000 with a step of 2500 gives salary/dividend pairs
    ''' 0/10000, 2500/7500, 5000/5000, 7500/2500 and 10000/0.
    ''' </summary>
    Private Sub CalculerBonusDirigeant_ForceBrute(avecExportCsvResultats As Boolean, pas As Integer, nomFichierResultatsForceBrute As String)
        Dim resultatLibelle As String = String.Empty
        Dim remunerationDepart As Integer = CInt(TempReponsesAuxQuestions(643).Libelle)
        Dim resultats As List(Of Tuple(Of Integer, Integer, Double)) = Nothing
        resultats = New List(Of Tuple(Of Integer, Integer, Double))()
        Try
            For i As Integer = 0 To remunerationDepart Step pas
                TempReponsesAuxQuestions(666).Libelle = i.ToString
                Dim dividende As Integer = remunerationDepart - i
                TempReponsesAuxQuestions(667).Libelle = CStr(dividende)
                ' Each point is scored with rubrique 74467, the same score the optimised search
                ' maximises.
                CalculRubrique(74467, resultatLibelle, 74467, "", False)

                resultats.Add(New Tuple(Of Integer, Integer, Double)(i, dividende, CDbl(resultatLibelle)))

                ReinitDatatableRubrique()
            Next

            If avecExportCsvResultats Then
                ExporterListeTuplesEnCsv(New String() {"bonus en rémunération", "bonus dividendes", "revenu dispo"}, resultats, True, nomFichierResultatsForceBrute)
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculerBonusDirigeant_ForceBrute()", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

#Region "Sous FOnction extraite de calcul Bonus"

    ''' <summary>
    ''' fonction utilisé pour le calcul du bonus optim. Appelé en debut de procédure de calcul rubrique, elle permet
    ''' d'initialiser divers variable.
    ''' Les variables fraichement initialisées sont renvoyées via des paramètres ByRef
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CalculerBonus_InitialiserVariables(ByRef valDepartRem As Integer, ByRef valDepartDiv As Integer, ByRef pas As Integer)
        ' Replaces all four caches, so every run of the company-cost search starts with no
        ' memoised results.
        _htBonusOptTemp = New Dictionary(Of Integer, Integer)
        _htBonusDivTemp = New Dictionary(Of Integer, Integer)
        _htBonusOptDivTemp = New Dictionary(Of Integer, Integer)
        _htBonusTotalTemp = New Dictionary(Of Integer, Integer)

        CalculerBonus_InitialiserPas(pas)

        CalculerBonus_InitialiserValeursDepart(valDepartRem, valDepartDiv)
    End Sub

    ''' <summary>
    ''' fonction utilisé pour le calcul du bonus optim. Appelé dans la fonction 'CalculerBonus_InitialiserVariables'
    ''' elle permet d'initialiser les valeurs de départ de l'optimisation du bonus
    ''' </summary>
    ''' <remarks>Renvoie le résultat par référence</remarks>
    Private Sub CalculerBonus_InitialiserValeursDepart(ByRef valDepartRem As Integer, ByRef valDepartDiv As Integer)
        Dim resultatLibelle As String = String.Empty
        Dim resultatBool As eEtatResultatCalcul

        ' The dividend start is always 0. The salary start is rubrique 68013's result, or 0 when
        ' that calculation does not report OK.
        valDepartDiv = 0
        resultatBool = CalculRubrique(68013, resultatLibelle, 68013, "", False)
        If resultatBool = eEtatResultatCalcul.OK Then
            valDepartRem = CInt(resultatLibelle)
        Else
            valDepartRem = 0
        End If

    End Sub

    ''' <summary>
    ''' fonction utilisé pour le calcul du bonus optim. Appelé dans la fonction 'CalculerBonus_InitialiserVariables'
    ''' elle permet d'initialiser la récup du pas de calcul
    ''' </summary>
    ''' <remarks>Le pas est passé par référence</remarks>
    Private Sub CalculerBonus_InitialiserPas(ByRef pas As Integer)
        Dim resultatLibelle As String = String.Empty
        Dim resultatBool As eEtatResultatCalcul

        ' A calculated step that is not OK falls back to 2000. Every halving sequence in this
        ' class starts from this value.
        resultatBool = CalculRubrique(69000, resultatLibelle, 69000, "", False)
        If resultatBool = eEtatResultatCalcul.OK Then
            pas = CInt(resultatLibelle)
        Else
            pas = 2000
        End If

    End Sub

    ''' <summary>
    ''' fonction utilisé pour le calcul du bonus optim. Lance un calcul des rubriques et alimente
    ''' les données temporaires nécessaires à l'optimisation du bonus
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CalculerBonus_CalculsPreliminaires()
        ' Resets both levers to zero, computes the no-bonus situation, and stores its figures in
        ' the *_TEMP reference data. The sources depend on whether answer 145 is "TNS". The state
        ' is saved as AVANT_BONUS, and the later best-of checks compare scenarios that were all
        ' saved after this one.
        Dim rub As DonneesReferences

        TempReponsesAuxQuestions(666).Libelle = "0" 'bonus
        TempReponsesAuxQuestions(667).Libelle = "0" ' Div

        LancerTousLesCalculs()


        Try
            rub = renvoiDonnee("OPTIMUM_BONUS_CS_TEMP")
            rub.valeurNumerique = 0
            Dim contribPartObliComplementaire As DonneesReferences = renvoiDonnee("OPTIMUM_BONUS_CF_TEMP")
            contribPartObliComplementaire.valeurNumerique = 0

            Dim cotiPartNonSoumise22 As DonneesReferences = renvoiDonnee("OPTIMUM_BONUS_CS_ART22_TEMP")
            cotiPartNonSoumise22.valeurNumerique = 0
            Dim contriPartNonSoumisePart22 As DonneesReferences = renvoiDonnee("OPTIMUM_BONUS_CF_ART22_TEMP")
            contriPartNonSoumisePart22.valeurNumerique = 0
            Dim montantValeminis As DonneesReferences = renvoiDonnee("OPTIMUM_BONUS_IS_TEMP")
            montantValeminis.valeurNumerique = 0
            Dim montantCalParts As DonneesReferences = renvoiDonnee("OPTIMUM_BONUS_IRPP_TEMP")
            montantCalParts.valeurNumerique = 0
            Dim revenuDispo As DonneesReferences = renvoiDonnee("OPTIMUM_BONUS_Revenus_TEMP")
            revenuDispo.valeurNumerique = 0

            ' Option Compare Text makes this comparison case-insensitive, so "tns" takes the same
            ' branch as "TNS".
            If TempReponsesAuxQuestions(145).Libelle <> "TNS" Then
                rub.valeurNumerique = CInt(renvoiRubrique("BONUS_TAB_OPTISAL_Détaillé_CotObli_PartEmployeur").resultat)
                contribPartObliComplementaire.valeurNumerique = CInt(renvoiRubrique("TAB_OPTISAL_TOTAL_COT_FAC").resultat)
            Else
                ReinitDatatableRubrique() 'data = Nothing
                LancerTousLesCalculs()
                rub.valeurNumerique = CInt(renvoiRubrique("TNS_CotObli_CalculTotalCotisation").resultat)
            End If

            ' A full recalculation before reading the tax and disposable-income figures.
            ReinitDatatableRubrique() 'data = Nothing
            LancerTousLesCalculs()

            montantValeminis.valeurNumerique = CInt(renvoiRubrique("TAB_OptiCOM_Montant_IS_BONUS").resultat)
            montantCalParts.valeurNumerique = CInt(renvoiRubrique("TAB_OptiCOM_IRPP_MontantIRPP(AprèsCrédits)1").resultat)
            revenuDispo.valeurNumerique = CInt(renvoiRubrique("Bonus_TAB_OptiCOM_Détaillé_RevenuDisponible1").resultat)


            If TempReponsesAuxQuestions(145).Libelle = "TNS" Then

                cotiPartNonSoumise22.valeurNumerique = CInt(renvoiRubrique("TNS_CotObli_CalculTotalCotisation_A22").resultat)
                contriPartNonSoumisePart22.valeurNumerique = CInt(renvoiRubrique("TAB_OPTITNS_TOTAL_COT_FAC").resultat)

                rub.valeurNumerique = CInt(renvoiRubrique("TNS_CotObli_CalculTotalCotisation_A22").resultat)
                contribPartObliComplementaire.valeurNumerique = CInt(renvoiRubrique("TAB_OPTITNS_TOTAL_COT_FAC").resultat)


                ' Recalculates again, so the TNS figures written below replace the ones written
                ' just above.
                ReinitDatatableRubrique() 'data = Nothing
                LancerTousLesCalculs()

                rub.valeurNumerique = CInt(renvoiRubrique("TNS_CotObli_CalculTotalCotisation").resultat)
                montantCalParts.valeurNumerique = CInt(renvoiRubrique("TAB_OptiCOM_IRPP_MontantIRPP(AprèsCrédits)1").resultat)
                revenuDispo.valeurNumerique = CInt(renvoiRubrique("Bonus_TAB_OptiCOM_Détaillé_RevenuDisponible1").resultat)
                montantValeminis.valeurNumerique = CInt(renvoiRubrique("TAB_OptiCOM_Montant_IS_BONUS_A22").resultat)
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.Optimum_Bonus (Instanciation des données temporaires)", LoggingManager.eTypeLogApplication.Log_Seul)

        End Try

        ' Runs even when the try block above failed, so AVANT_BONUS always records the state
        ' reached.
        DonneesRubriqueCalcul.SauverToutesLesValeursDans(HtRubriques, "AVANT_BONUS", "", False)

    End Sub

    ''' <summary>
    ''' Its signature matches Affiche, which lets background calculations pass a label to the UI
    ''' thread through Control.Invoke.
    ''' </summary>
    Public Delegate Sub affDelegate(ByVal lbl As Windows.Forms.Label, ByVal pb As Windows.Forms.PictureBox)

    ''' <summary>
    ''' Boucle dans l'algorithme d'optimisation du Bonus optimisé voir description ci-dessus.
    ''' On augmente le bonus en rémunération jusqu'à atteindre la condition de fin.
    ''' </summary>
    ''' <returns> retourne la valeur de la limite de la remuneration pemettant de toujours avoir un gain entre la r rémunération max optim et le coup optim 
    ''' Remarque ByRef permet de renvyer le nombre de compteur </returns>
    ''' <remarks></remarks>
    Private Function CalculerBonus_CalculLimiteRemuneration(formuleDeFin As Integer, pas As Integer, ByRef bonusRemCourant As Integer, ByRef compteur As Integer) As Double
        ' Keeps dividends at 0 and raises the salary bonus by pas until the formuleDeFin rubrique
        ' returns true. It tracks the highest rubrique 66215 value seen on trials before the stop,
        ' then refines upward from that value with AmeliorerBonusRemuneration. The caller's
        ' bonusRemCourant ends at the stopping salary bonus, and compteur counts the trials that
        ' did not stop.
        Dim perdurer As Boolean = False
        Dim resultatLibelle As String = String.Empty
        Dim donneesNecessaires As DonneesRubriqueCalcul = Nothing
        Dim resultatLimiteRemuneration As Integer
        Dim resultatLimiteCourante As Integer

        Try

            'on met une valeur de départ de dividende à 0 (dans la data de l'appelant)
            TempReponsesAuxQuestions(667).Libelle = "0" ' Div
            While Not perdurer
                TempReponsesAuxQuestions(666).Libelle = CStr(bonusRemCourant) 'bonus

                'on lance le calcul itération
                CalculRubrique(formuleDeFin, resultatLibelle, formuleDeFin, "", False)
                ' A result that CBool cannot convert throws. The catch logs it and ends the scan
                ' with the maximum found so far.
                perdurer = CBool(resultatLibelle)

                If Not perdurer Then
                    'on détermine la remuneration limite possible pour à chaque bonus donné
                    compteur = compteur + 1
                    ' Reads the value currently held for rubrique 66215. An empty result keeps the
                    ' previous value, so the maximum only ever grows.
                    donneesNecessaires = HtRubriques(66215)
                    If Not String.IsNullOrEmpty(donneesNecessaires.resultat) Then
                        resultatLimiteCourante = CInt(donneesNecessaires.resultat)
                    End If

                    If resultatLimiteRemuneration < resultatLimiteCourante Then
                        resultatLimiteRemuneration = resultatLimiteCourante
                    End If

                    'on incrémente le bonus à rajouter par le pas 
                    bonusRemCourant = bonusRemCourant + pas
                End If

                'on renvoi toutes les rubriques (sans affichage ou enregistrement en base !!!!
                ReinitDatatableRubrique()
            End While

        Catch ex As Exception
            LoggingManager.LogException(Nothing, "erreur lors de la dychotomie CalculerBonus_CalculLimiteRemuneration", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

        'une fois récupéré la valeur maxi rémunération possible
        AmeliorerBonusRemuneration(pas, resultatLimiteRemuneration)

        ' The return value is the prime result left after the refinement, converted with CDbl.
        Return CDbl(renvoiRubrique("OPTIMUM_BONUS_PRIMEVERSEE").resultat)
    End Function

    ''' <summary>
    ''' seconde partie de la fonction precedente, soit l'amélioration du montant de bonus à récuperer
    ''' tant qu'on reste sous le bonus de salaire minimum théorique à verser
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AmeliorerBonusRemuneration(pas As Integer, valeurEncours As Integer)
        ' Steps up and backs off. Starting at valeurEncours with dividends at 0, it adds the step
        ' and evaluates the stop-condition rubrique. While the condition is false it keeps
        ' climbing. When the condition is true it undoes the step and halves it, rounding up. The
        ' first true result with a step of 1 or less ends the search and evaluates rubrique 74467.
        ' Example with pas 2000 from 50000: 51000 false, 52000 true, back to 51000 with a step of
        ' 500, and so on.
        Dim resultatLibelle As String = String.Empty
        Dim perdurer As Boolean
        Dim IDrubCond As Integer
        Dim donneesNecessaires As DonneesRubriqueCalcul
        Dim passageEncours As Integer

        Try
            perdurer = True
            'on recupere l'ID de la condition d'arret de l'optimisation voulue
            donneesNecessaires = renvoiRubrique("OPTIMUM_BONUS_ConditionArret")
            ' When the condition rubrique is not found, IDrubCond stays 0.
            If Not donneesNecessaires Is Nothing Then IDrubCond = donneesNecessaires.codeRubrique

            TempReponsesAuxQuestions(667).Libelle = "0" ' Div

            ' With rounding to even, pas 2000 gives a first step of 1000.
            passageEncours = CInt(pas / 2)
            While perdurer
                valeurEncours = valeurEncours + passageEncours
                TempReponsesAuxQuestions(666).Libelle = CStr(valeurEncours) 'bonus

                'réinitialisation des datas
                ReinitDatatableRubrique()

                CalculRubrique(IDrubCond, resultatLibelle, IDrubCond, "", False)
                If CBool(resultatLibelle) Then

                    If passageEncours <= 1 Then
                        perdurer = False
                        CalculRubrique(74467, resultatLibelle, 74467, "", False)
                    Else
                        valeurEncours = valeurEncours - passageEncours
                        'on repasse au pas inferieur si l'optimum etait depassé !!!
                        passageEncours = Math.Abs(CInt(Math.Ceiling(passageEncours / 2)))
                    End If
                End If
            End While
        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.ameliorerBONUS_REMUNERATION", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

#End Region


#End Region

End Class
End Namespace
