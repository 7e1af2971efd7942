Imports ZendaTro
Imports ZendaTro.Welvovo.Core.LoggingManager
Imports Dordabex.Communs

Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

#Region " Variables "
    ''' <summary>
    ''' Position of this control in the navigation menu, passed to NaviguerVersEcran so navigation
    ''' knows which screen the redirect comes from.
    ''' </summary>
    Public Property IndexCourantUcCalculDansLeMenu As Integer

#End Region

#Region " Private "
    ''' <summary>
    ''' Undoes the greying done by MAJinfos for one step, giving the label a dark grey (64,64,64)
    ''' bold font and showing its picture; either argument may be Nothing and is then skipped, and
    ''' any failure is only logged.
    ''' </summary>
    Private Sub Affiche(lbl As Label, pb As PictureBox)
        Try
            If Not lbl Is Nothing Then
                lbl.Enabled = True
                lbl.Font = New Font("Arial", 9, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                lbl.ForeColor = Color.FromArgb(64, 64, 64)
            End If
            If Not pb Is Nothing Then pb.Visible = True
        Catch ex As Exception
            LogException(ex, "ucCalcul.Affiche")
        End Try
    End Sub


#End Region

#Region " constructeur "

#End Region

#Region " Evenements "

    Private Sub ucCalcul_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Runs both when visibility changes and when the control gets focus, so the validation check
    ''' repeats each time the user comes back to this screen.
    ''' </summary>
    Private Sub ucCalcul_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged, Me.GotFocus
        Try
            If Me.Visible Then
                ' Resets the progress animation's starting image only while it is stopped, so a
                ' running animation is not disturbed.
                If Not Me.pbarTorveren.Enabled Then
                    Me.pbarTorveren.IndexImageDepart = 2
                End If

                ' An empty or null result means every screen has been validated; otherwise the
                ' returned screen is where the user is sent.
                Dim ecranValidationEnCours As String = NavigationHelper.RenvoyerEcranNonVu

                ' NoteInterne is upper-cased before an exact comparison, so only the study type's
                ' wording, not its casing, decides which message is shown.
                If Not String.IsNullOrEmpty(ecranValidationEnCours) Then
                    If Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                        MessageBoxONYX("Vous devez avoir validé tous les écrans avant de lancer le diagnostic", , MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBoxONYX("Vous devez avoir validé tous les écrans avant de lancer les calculs", , MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    ' Execution continues after this navigation, so the debug panel below can
                    ' still be set up in the same pass.
                    NavigationHelper.NaviguerVersEcran(ecranValidationEnCours, Me.IndexCourantUcCalculDansLeMenu)
                End If

                ' The debug panel needs both debug configuration (or developer mode) and a study
                ' type containing "OPTIMUM BONUS"; every other study type leaves its visibility
                ' unchanged.
                If (DorvoTor.ObjFichierConfig.debug OrElse VariablesConstantesOnyx.ModeDeveloppementOnyx) AndAlso Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper.Contains("OPTIMUM BONUS") Then
                    Me.pnlDebugBonus.Visible = True
                    Me.pnlDebugBonus.BringToFront()

                    ' The brute-force options only apply to the exact type "OPTIMUM BONUS
                    ' DIRIGEANT"; other bonus types see the panel without them.
                    Dim estChoixParMelange As Boolean = Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "OPTIMUM BONUS DIRIGEANT"

                    Me.ckbDebugBonusForceBrute.Visible = estChoixParMelange
                    Me.lblDebugBonusForceBrute.Visible = estChoixParMelange
                    Me.lblDebugBonusForceBrutePas.Visible = estChoixParMelange
                    Me.lblDebugBonusNomFichierResultatsForceBrute.Visible = estChoixParMelange
                    Me.tbDebugBonusForceBrutePas.Visible = estChoixParMelange
                    Me.tbDebugBonusNomFichierResultatsForceBrute.Visible = estChoixParMelange

                End If

            Else
                ' Stops the progress animation and the banner timer whenever the screen is hidden,
                ' so neither keeps running in the background.
                Me.pbarTorveren.Enabled = False
                Me.CycleBandeau.Enabled = False
            End If
        Catch ex As Exception
            LogException(ex, "ucCalcul.visiblechanged")
        End Try
    End Sub
#End Region

#Region " Public "

    ''' <summary>
    ''' Returns the screen to its pre-calculation state: animation stopped, status text cleared, a
    ''' message chosen by study type, the launch button shown, and step indicators reset.
    ''' </summary>
    Public Sub MAJinfos()
        Me.pbarTorveren.Enabled = False
        Me.CycleBandeau.Enabled = False
        Me.Label2.Text = String.Empty
        Me.Label1.Location = New System.Drawing.Point(150, 446)
        ' Each branch compares the upper-cased NoteInterne exactly; any type not listed, including
        ' the bonus studies, gets the generic message.
        If Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
            Me.Label1.Text = "Le logiciel est maintenant prêt pour le diagnostic !"
        ElseIf Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "OPTIMISATION RETRAITE" Then
            Me.Label1.Text = "Le logiciel est maintenant prêt pour la synthèse !"
        ElseIf Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "CHOIX DU STATUT" OrElse Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "CHOIX DU STATUT - PHASE 2" Then
            Me.Label1.Text = "Attention, avant tout changement de statut, pensez à vérifier votre assurabilité !"
        Else
            Me.Label1.Text = "Le logiciel est maintenant prêt pour les calculs !"
        End If
        Me.bLancerCalcul.Visible = True
        ' Controls are matched by name prefix, so a step label must be named "lbl…" and its
        ' picture "pb…" to be reset here; labels are greyed to (192,192,192) and pictures hidden.
        For Each ctrl As Control In Me.pnlCalculBonus.Controls
            If ctrl.Name.StartsWith("lbl") Then
                ctrl.Enabled = True
                ctrl.Font = New Font("Arial", 9, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                ctrl.ForeColor = Color.FromArgb(192, 192, 192)
            ElseIf ctrl.Name.StartsWith("pb") Then
                ctrl.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True once the calculator has finished and False if any exception was logged; both
    ''' branches run the same calculation and differ only in the status wording.
    ''' </summary>
    Public Function LancerLesCalculsDesRubriques() As Boolean
        Try
            Dim startDate As Date
            Dim start As Date
            Dim endDate As Date

            If Lecteur.retourneObjet(Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                Me.Label2.Text = "Démarrage du diagnostic..."

                startDate = Date.Now
                ' The calculator is prepared with -2 before LancerTousLesCalculs; this order is
                ' kept in every call path that runs all calculations.
                Communs.monCalculateur.preparerCalculateur(-2)
                Communs.monCalculateur.LancerTousLesCalculs()
                endDate = Date.Now

                Me.Label2.Text = "Diagnostic terminé en " & endDate.Subtract(startDate).TotalSeconds.ToString & " s"
                ' Lets the form repaint the label right away, since the calculation runs on the UI
                ' thread and blocks painting until it returns.
                Application.DoEvents()
            Else
                Me.Label2.Text = "Démarrage des calculs..."

                start = Date.Now
                Communs.monCalculateur.preparerCalculateur(-2)
                Communs.monCalculateur.LancerTousLesCalculs()
                endDate = Date.Now

                Me.Label2.Text = "Calculs Terminés en " & endDate.Subtract(start).TotalSeconds.ToString & " s"
                Application.DoEvents()
            End If

            Return True
        Catch ex As Exception
            LogException(ex, "lancerlescalculs")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Life-annuity run: the rubrique table is reset, the données fed back by the yearly loop are
    ''' zeroed, the Lx step runs, then the constitution loop runs, and the elapsed time is shown.
    ''' </summary>
    Private Function LancerLesCalculsRenteViagereParCapitalisation() As Boolean
        Try
            Dim startDate As Date
            Dim endDate As Date

            Me.Label2.Text = "Démarrage des calculs..."

            startDate = Date.Now

            ' Clears earlier rubrique results so the initial values read by the constitution loop
            ' come from a fresh calculation state.
            Communs.monCalculateur.ReinitDatatableRubrique()

            ' Zeroes the données that CalculerRenteViagereConstitutionDuCapital later writes, so a
            ' previous run's values cannot leak into this one.
            Communs.monCalculateur.renvoiDonnee(2576).valeurNumerique = 0
            Communs.monCalculateur.renvoiDonnee(2577).valeurNumerique = 0
            Communs.monCalculateur.renvoiDonnee(2578).valeurNumerique = 0
            Communs.monCalculateur.renvoiDonnee(2580).valeurNumerique = 0
            Communs.monCalculateur.renvoiDonnee(2584).valeurNumerique = 0
            Communs.monCalculateur.renvoiDonnee(2589).valeurNumerique = 0

            ' Lx must run before the constitution step, which reads rubrique results on its first
            ' lines.
            Call CalculerRenteViagereLx()

            Call CalculerRenteViagereConstitutionDuCapital()

            endDate = Date.Now

            Me.Label2.Text = "Calculs Terminés en " & endDate.Subtract(startDate).TotalSeconds.ToString & " s"

            If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                MessageBoxONYX(Me.Label2.Text, "Temps de calculs")
            End If

            Application.DoEvents()

            Return True
        Catch ex As Exception
            LogException(ex, "LancerLesCalculsRenteViagereParCapitalisation")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Simulates the constitution years one by one. Selected rubriques are recalculated each year,
    ''' their results are added to running totals, and two données are updated from the latest
    ''' results. The totals are then stored in données and every calculation is run again.
    ''' </summary>
    Private Sub CalculerRenteViagereConstitutionDuCapital()
        Try
            Dim listRD As New List(Of Integer)

            Dim Loyer_annuel_export_placement As Double = 0

            ' Libelle is converted implicitly to Double, here and in the loop; text that is not
            ' numeric raises an exception, which the method logs before stopping.
            Dim Avoir_constitution_millesime As Double = Communs.monCalculateur.RenvoiReponse(1255).Libelle

            ' Each running total starts from the current rubrique result, which counts as the
            ' first year; the loop then adds the remaining years.
            Dim Avoir_constitution_total_annuel As Double = Communs.monCalculateur.renvoiRubrique(448335).resultat
            Dim Avoir_constitution_total_cumule As Double = Communs.monCalculateur.renvoiRubrique(448373).resultat
            Dim Avoir_constitution_CRC As Double = Communs.monCalculateur.renvoiRubrique(448380).resultat

            Dim Epargne_annuelle_placement As Double = 0
            Dim RVAnnuelle_support_euro As Double = Communs.monCalculateur.renvoiRubrique(448400).resultat
            Dim RVAnnuelle_support_euro_cumule As Double = Communs.monCalculateur.renvoiRubrique(448402).resultat

            ' With a value of 1 or less the loop does not run, and the totals written at the end
            ' are just these initial results.
            Dim annee_de_constitution As Integer = Communs.monCalculateur.renvoiRubrique(448371).resultat

            Communs.monCalculateur.renvoiDonnee(2584).valeurNumerique = Communs.monCalculateur.renvoiRubrique(448372).resultat
            Communs.monCalculateur.renvoiDonnee(2589).valeurNumerique = Communs.monCalculateur.renvoiRubrique(448398).resultat

            For I = 1 To annee_de_constitution - 1
                ' The same rubrique result is added once per remaining year; for example, with
                ' annee_de_constitution = 4 and a result of 1000, the loop runs for I = 1 to 3 and
                ' the total becomes 4000.
                Avoir_constitution_total_annuel += Communs.monCalculateur.renvoiRubrique(448335).resultat

                ' For every year except the last, 448380 is recalculated with its three listed
                ' rubriques and added to the CRC total; in the last year it is forced to "0"
                ' instead.
                If I < annee_de_constitution - 1 Then
                    listRD.Clear()
                    listRD.Add(448383)
                    listRD.Add(448382)
                    listRD.Add(448381)

                    If Communs.monCalculateur.ReCalculerRubriqueSpecifique(448380, listRD) Then
                        Avoir_constitution_CRC += Communs.monCalculateur.renvoiRubrique(448380).resultat
                    Else
                        LogException("Rubrique 448380 en erreur", Communs.monCalculateur.renvoiRubrique(448380))
                    End If

                Else
                    Communs.monCalculateur.renvoiRubrique(448380).resultat = "0"
                End If

                listRD.Clear()
                listRD.Add(448615)
                listRD.Add(448614)
                listRD.Add(448613)
                ' Outside the last year, 448373 and its two rubriques join the list for 448372; in
                ' the last year 448373 is set to "0" and left out, so the cumulative total gains 0
                ' that year.
                If I < annee_de_constitution - 1 Then

                    listRD.Add(448373)
                    listRD.Add(448376)
                    listRD.Add(448375)
                Else
                    Communs.monCalculateur.renvoiRubrique(448373).resultat = "0"
                End If

                If Communs.monCalculateur.ReCalculerRubriqueSpecifique(448372, listRD) Then
                    ' Writes the year's result back into donnée 2584, which was seeded from the
                    ' same rubrique before the loop, so the next year's recalculation starts from
                    ' it.
                    Communs.monCalculateur.renvoiDonnee(2584).valeurNumerique = Communs.monCalculateur.renvoiRubrique(448372).resultat
                    Avoir_constitution_total_cumule += Communs.monCalculateur.renvoiRubrique(448373).resultat
                Else
                    LogException("Rubrique 448372 en erreur", Communs.monCalculateur.renvoiRubrique(448372))
                End If

                listRD.Clear()
                listRD.Add(448400)
                listRD.Add(448401)
                listRD.Add(448404)

                ' The target here is 439919 and not one of the listed rubriques; on success, the
                ' result of 448400 goes into the annual total and 439919's result into donnée
                ' 2589.
                If Communs.monCalculateur.ReCalculerRubriqueSpecifique(439919, listRD) Then
                    RVAnnuelle_support_euro += Communs.monCalculateur.renvoiRubrique(448400).resultat
                    Communs.monCalculateur.renvoiDonnee(2589).valeurNumerique = Communs.monCalculateur.renvoiRubrique(439919).resultat
                Else
                    LogException("Rubrique 439919 en erreur", Communs.monCalculateur.renvoiRubrique(439919))
                End If

                listRD.Clear()
                listRD.Add(448403)

                If Communs.monCalculateur.ReCalculerRubriqueSpecifique(448402, listRD) Then
                    RVAnnuelle_support_euro_cumule += Communs.monCalculateur.renvoiRubrique(448402).resultat
                Else
                    LogException("Rubrique 448402 en erreur", Communs.monCalculateur.renvoiRubrique(448402))
                End If

                ' Adds the current Libelle once per remaining year, in the same way as the annual
                ' total.
                Avoir_constitution_millesime += Communs.monCalculateur.RenvoiReponse(1255).Libelle

            Next

            ' Takes the result from the last recalculation; it equals the starting value when the
            ' loop did not run.
            Loyer_annuel_export_placement = Communs.monCalculateur.renvoiRubrique(448372).resultat

            Epargne_annuelle_placement = Communs.monCalculateur.renvoiRubrique(439919).resultat

            ' Stores the accumulated totals in données 2586 to 2594, so they are in place before
            ' the full recalculation below.
            Communs.monCalculateur.renvoiDonnee(2586).valeurNumerique = RVAnnuelle_support_euro_cumule
            Communs.monCalculateur.renvoiDonnee(2587).valeurNumerique = RVAnnuelle_support_euro
            Communs.monCalculateur.renvoiDonnee(2590).valeurNumerique = Avoir_constitution_millesime
            Communs.monCalculateur.renvoiDonnee(2591).valeurNumerique = Avoir_constitution_total_annuel
            Communs.monCalculateur.renvoiDonnee(2592).valeurNumerique = Avoir_constitution_total_cumule
            Communs.monCalculateur.renvoiDonnee(2593).valeurNumerique = Avoir_constitution_CRC
            Communs.monCalculateur.renvoiDonnee(2594).valeurNumerique = Loyer_annuel_export_placement

            ' Clears the rubrique results changed by the loop, then reruns every calculation so
            ' all rubriques reflect the données just written.
            Communs.monCalculateur.ReinitDatatableRubrique()

            Call Communs.monCalculateur.LancerTousLesCalculs()

        Catch ex As Exception
            LogException(ex, "CalculerRenteViagereConstitutionDuCapital")
            Throw
        End Try
    End Sub

#End Region

#Region " Public "

#End Region

End Class
