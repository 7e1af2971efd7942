Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs
Imports Dordabex.Welvovo.Core.Reporting
Imports Dordabex.Outils.Onglets
Imports System.Data.SqlClient
Imports System.Windows.Forms.Integration
Imports Welvovo.Shared.Utils.RIS
Imports Dordabex.Outils

Partial Public Class frmPrincipale
    Inherits System.Windows.Forms.Form

#Region "Declaration des variables "

    ''' <summary>
    ''' Returns True when navigation may go ahead. A study is only interrupted after the user
    ''' agrees, and it is saved before the study selection is cleared and the menu rebuilt.
    ''' </summary>
    Private Function ProposerReinitialiserMenu(pointeurEcransPrecedent As Integer) As Boolean
        If (ClientEnCours IsNot Nothing AndAlso EtudeCourante IsNot Nothing) And EcranEnCours <> "RechercheClient" Then
            If MessageBoxONYX("Une simulation est en cours. Voulez-vous continuer ?" & Chr(13) & "(Les données seront sauvegardées)", String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' The saved edition flag for this study number is passed to the save when one was
                ' recorded; otherwise False is used.
                If EditionsAtteintes.ContainsKey(EtudeCourante.Numero) Then
                    Lecteur.sauveEtudeEncours(EditionsAtteintes(EtudeCourante.Numero))
                Else
                    Lecteur.sauveEtudeEncours(False)
                End If
                ' The current study and the selected study, its parent and their labels are
                ' cleared before InitMenu(True) rebuilds the menu, so no later screen still sees
                ' the old study.
                EtudeCourante = Nothing
                EtudeSelectionnee = 0
                EtudeSelectionneeLibelle = String.Empty
                EtudeSelectionneeParente = 0
                EtudeSelectionneeParenteLibelle = String.Empty
                EtudeDemarree = False
                InitMenu(True)
                Return True
            ElseIf (ClientEnCours IsNot Nothing AndAlso EtudeCourante IsNot Nothing) And EcranEnCours = "RechercheClient" Then
                EcranEnCours = "FicheClient"
                Return True
            Else
                ' On refusal the pointer is put back to the value the caller had before moving, so
                ' navigation stays on the current step. False tells the caller not to continue.
                _pointeurEcrans = pointeurEcransPrecedent
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Opens either the optimisation choice, for code lblChoixOptimisation, or the study choice,
    ''' for any other code. For some tools and flash studies the list is skipped: going forward
    ''' starts on its first scenario, and going back leaves the step.
    ''' </summary>
    Private Sub MenuClick_ChoixSimulation(LeCode As String, bloquerAvancer As Boolean, avance As Boolean)
        Dim UcChoix As ucChoixEtude
        Dim fenetre As eFenetre

        Dim scenarioChangeOptimisation As Boolean = False
        If LeCode = "lblChoixOptimisation" Then
            EcranEnCours = "ChoixOptimisation"
            fenetre = eFenetre.ChoixOptimisation
            UcChoix = UcChoixEtude2
            ' When results for the selected study are already marked as calculated, the list is
            ' shown in its changed-optimisation form.
            If calculok(EtudeSelectionnee) = True Then
                scenarioChangeOptimisation = True
            End If
            ' A selected study that differs from its parent is a child scenario, so the menu is
            ' reloaded with the optimisation steps taken from the parent's screens to visit.
            If EtudeSelectionnee <> EtudeSelectionneeParente Then
                ChargeMenu(EtudeSelectionnee, "Optimisations", Lecteur.ecranAvisiter(EtudeSelectionneeParente), True, True)
            End If
        Else
            EcranEnCours = "ChoixEtude"
            fenetre = eFenetre.ChoixEtude
            UcChoix = UcChoixEtude1
        End If
        ' The choice screen itself is shown for the CHOIX_DU_STATUT flash study. For tools other
        ' than Dordabex4 it is also shown when there is no flash study, for ERE, or for the
        ' optimisation choice. Every other case goes to the Else branch.
        If (CodeOutilEnCours <> "Dordabex4" AndAlso
                (String.IsNullOrEmpty(EtudeFlashCourante) OrElse
                EtudeFlashCourante = "ERE" OrElse
                fenetre = eFenetre.ChoixOptimisation)) OrElse
            EtudeFlashCourante = "CHOIX_DU_STATUT" Then
            ChargeFenetre(fenetre)
            ' When the caller blocks going forward, Next stays disabled until a choice is made,
            ' and Back is kept available.
            If bloquerAvancer Then
                bsuivant.Enabled = False
                bretour.Enabled = True
            End If
        Else
            UcChoix.AffichageListeEtude(scenarioChangeOptimisation)
            ' For these tools and flash studies the user never picks from the list: the step is
            ' passed through in the direction of travel.
            If CodeOutilEnCours = "Dordabex4" OrElse EtudeFlashCourante = "OPTIMUM" OrElse CodeOutilEnCours = "Dordabex6" OrElse EtudeFlashCourante = "AUDIT_PREVOYANCE" Then
                If avance Then
                    ' Going forward, the first scenario in the list is used when there is one. The
                    ' study-start window opens even when the list is empty.
                    If UcChoix.ListeEtude.Count > 0 Then
                        InitialiserEtude(CType(UcChoix.ListeEtude.Item(0), Scenario).Code, CType(UcChoix.ListeEtude.Item(0), Scenario).LibelleCourt)
                    End If
                    ChargeFenetre(eFenetre.DebutEtude)
                Else
                    ' Going back, the study is marked as not started and its calculated flag is
                    ' cleared before the previous step is opened.
                    EtudeDemarree = False
                    calculok(EtudeSelectionnee) = False
                    bretour_Click(Nothing, EventArgs.Empty)
                End If
            Else
                ChargeFenetre(eFenetre.DebutEtude)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears all menu styling and then marks the given label as current with italic and underline.
    ''' A label that was already bold keeps its bold, so headings stay bold when selected.
    ''' </summary>
    Private Sub SelectionnerMenu(ByVal monLabel As Label)
        DeselectionnerMenus()

        If monLabel.Font.Bold Then
            monLabel.Font = New Font("Tahoma", 9.75, FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline, GraphicsUnit.Point, CType(0, Byte))
        Else
            monLabel.Font = New Font("Tahoma", 9.75, FontStyle.Italic Or FontStyle.Underline, GraphicsUnit.Point, CType(0, Byte))
        End If
        monLabel.ForeColor = Color.White
        monLabel.Enabled = True
        monLabel.Cursor = Cursors.Hand
        monLabel.ForeColor = Color.White
    End Sub

    ''' <summary>
    ''' Runs the validation rule of the screen for the given scenario code and returns whether it
    ''' passed. A missing code, screen or rule counts as passed, and so does any exception after it
    ''' is logged.
    ''' </summary>
    Private Function ValideEcran(codeScenario As String) As Boolean
        Try
            Dim bresultat As Boolean = True

            If codeScenario IsNot Nothing Then

                Dim monEcran As ZendaTro.Dordabex.EcranDordabexClient
                monEcran = Lecteur.RetourneEcran(0, 0, codeScenario)
                If monEcran IsNot Nothing Then
                    If monEcran.conditionValidation IsNot Nothing Then
                        bresultat = Lecteur.calculer(monEcran.conditionValidation, True, True, False)
                        If Not bresultat Then
                            ' The message shown to the user is the comment of the rubric behind
                            ' the rule. It is only shown when it carries a $MSG_ or $IMP_ marker.
                            Dim contenuConditionValidation As String = DirectCast(monCalculateur.HtRubriques(monEcran.conditionValidation.codeRubrique), ZendaTro.DonneesRubriques).commentaire
                            If contenuConditionValidation IsNot Nothing AndAlso (contenuConditionValidation.Contains("$MSG_") Or contenuConditionValidation.Contains("$IMP_")) Then
                                ' Drops the first five characters, the length of either marker,
                                ' and shows the rest as a warning.
                                contenuConditionValidation = contenuConditionValidation.Substring(5)
                                MessageBoxONYX(contenuConditionValidation, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            End If
                        End If
                    End If
                End If
            End If
            Return bresultat
        Catch ex As Exception
            LoggingManager.LogException(ex, "frmPrincipale.ValideEcran")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns every menu label to its resting font. The step labels are regular, the scenario
    ''' choice and preparation headings are bold, and in pnlEcrans the quit, calculation and
    ''' optimisation labels are bold.
    ''' </summary>
    Sub DeselectionnerMenus()
        lblrechercheclient.Font = New Font("Tahoma", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        lblcreationclient.Font = New Font("Tahoma", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        lblSignaletique.Font = New Font("Tahoma", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        lblQuestionPreliminaire.Font = New Font("Tahoma", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

        lblChoixScenario.Font = New Font("Tahoma", 9.75, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lblPreparer.Font = New Font("Tahoma", 9.75, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))

        For Each con As Control In Me.pnlEcrans.Controls
            If TypeOf con Is Label Then
                ' Dynamic labels in pnlEcrans are named with a code, then a dash and a suffix.
                ' Only the part before the first dash decides the style.
                Dim code_du_label As String = CType(con, Label).Name.Split("-"c)(0)
                If code_du_label = "lblQuitter" OrElse code_du_label = "lblCalcul" OrElse code_du_label = "lblChoixOptimisation" Then
                    CType(con, Label).Font = New Font("Tahoma", 9.75, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                Else
                    CType(con, Label).Font = New Font("Tahoma", 9.75, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' The form is closed only after the user confirms, and closing runs fprincip_closing, which
    ''' saves the study.
    ''' </summary>
    Private Sub bquitter_Click(sender As Object, e As EventArgs) Handles bquitter.Click
        If MessageBoxONYX("Voulez-vous vraiment quitter ?", String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = System.Windows.Forms.DialogResult.Yes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Advances one step. A result screen with a later visible tab moves to that tab, and a tabbed
    ''' question screen moves to its next tab. Only after that does it open the next step label,
    ''' skipping Données Complémentaires where the tool excludes it. Errors are logged and the click
    ''' does nothing further.
    ''' </summary>
    Sub bsuivant_Click(sender As Object, e As EventArgs) Handles bsuivant.Click
        Try
            ' If the calculator is still loading, Next is disabled and a centred waiting panel is
            ' shown while the message loop keeps running until loading ends. For example, a
            ' 1000-pixel form and a 300-pixel panel place it at x = 350.
            If monCalculateur.ChargementEnCours Then
                Me.bsuivant.Enabled = False
                Me.pnlFinChargement.Location = New System.Drawing.Point(CInt((Me.Width - Me.pnlFinChargement.Width) / 2), CInt((Me.Height - Me.pnlFinChargement.Height) / 2))
                Me.pnlFinChargement.Visible = True
                Me.pnlFinChargement.BringToFront()
                While monCalculateur.ChargementEnCours
                    System.Windows.Forms.Application.DoEvents() 'On attent que le chargement se termine
                End While
                Me.bsuivant.Enabled = True
                Me.pnlFinChargement.Visible = False
            End If
            If EcranEnCours = "Tableaux" Then
                FenetrePrincipale.ChargeFenetre(eFenetre.Rapports)
                Exit Sub
            End If
            ' Looks for the next visible tab after the selected one. For example, with five tabs,
            ' tab 2 selected and tab 3 hidden, it skips to tab 4 and stops there.
            If EcranEnCours = "SyntheseCS" Then
                Dim nb_tab_visible As Integer
                Dim max_tab As Integer
                nb_tab_visible = UcSyntheseCS1.xtraTabCtrlCS.TabPages.Count - 1
                max_tab = UcSyntheseCS1.xtraTabCtrlCS.SelectedTabPageIndex
                Do While max_tab < nb_tab_visible
                    If UcSyntheseCS1.xtraTabCtrlCS.TabPages.Item(max_tab + 1).PageVisible = True Then
                        UcSyntheseCS1.xtraTabCtrlCS.SelectedTabPageIndex = max_tab + 1
                        Exit Sub
                    End If
                    max_tab = max_tab + 1
                Loop
                ' On the last visible tab of a status-choice study, including its phase 2, between
                ' one and three legal forms must be selected before the step may be left.
                If max_tab >= nb_tab_visible Then
                    If CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper = "CHOIX DU STATUT" OrElse CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper = "CHOIX DU STATUT - PHASE 2" Then 'phase 2
                        If UcSyntheseCS1.ColonnesAAfficher.Count <= 0 OrElse UcSyntheseCS1.ColonnesAAfficher.Count > 3 Then
                            MsgBox("Attention, vous devez sélectionner au moins une forme juridique avant de continuer")
                            Exit Sub
                        End If
                    End If
                End If
            End If
            If EcranEnCours = "SyntheseAP" Then
                Dim nb_tab_visible As Integer
                Dim max_tab As Integer
                nb_tab_visible = ucSyntheseGraphAP1.uTabCtlGraphiquesAP.TabPages.Count - 1
                max_tab = ucSyntheseGraphAP1.uTabCtlGraphiquesAP.SelectedTabPageIndex
                Do While max_tab < nb_tab_visible
                    If ucSyntheseGraphAP1.uTabCtlGraphiquesAP.TabPages.Item(max_tab + 1).PageVisible = True Then
                        ucSyntheseGraphAP1.uTabCtlGraphiquesAP.SelectedTabPageIndex = max_tab + 1
                        Exit Sub
                    End If
                    max_tab = max_tab + 1
                Loop
            End If
            If EcranEnCours = "SyntheseRetExp" Then
                Dim nb_tab_visible As Integer
                Dim max_tab As Integer
                ' The result tabs are taken as indexes 0 to 3 here, instead of being counted.
                nb_tab_visible = 3
                max_tab = ucSyntheseRetExp1.xtraTabCtrlRetExp.SelectedTabPageIndex
                Do While max_tab < nb_tab_visible
                    If ucSyntheseRetExp1.xtraTabCtrlRetExp.TabPages.Item(max_tab + 1).PageVisible = True Then
                        ucSyntheseRetExp1.xtraTabCtrlRetExp.SelectedTabPageIndex = max_tab + 1
                        Exit Sub
                    End If
                    max_tab = max_tab + 1
                Loop
            End If
            If _listeEcrans IsNot Nothing Then
                Dim label As Label = CType(_listeEcrans(_pointeurEcrans), Label)
                Dim code_du_label As String = label.Tag.ToString().Split("-"c)(0)
                ' Leaving any step other than the scenario choice may first rebuild the menu. The
                ' child study code is passed only when a non-zero parent differs from the selected
                ' study, and 0 otherwise.
                If code_du_label <> "lblChoixScenario" Then
                    If RechargementMenuNecessaire() Then
                        Dim codeScenario As Integer = 0
                        If EtudeSelectionneeParente <> 0 AndAlso EtudeSelectionnee <> EtudeSelectionneeParente Then
                            codeScenario = EtudeSelectionnee
                        End If
                        RechargerMenu(codeScenario, EtudeSelectionneeLibelle, Lecteur.ecranAvisiter(EtudeSelectionnee))
                    End If
                End If
                ' A step code starting with ONG_ is a tabbed question screen. The code must be at
                ' least four characters long for this test.
                If code_du_label.Substring(0, 4) = "ONG_" Then
                    ' Invalid answers keep the user on the current tab.
                    If Not Lecteur.reponsesvalides() Then
                        Exit Sub
                    End If
                    Dim ucongl As ucOnglets = Nothing
                    For Each con As Control In UcQuestions1.Controls
                        If con.Name = "ucOnglets" Then
                            ucongl = CType(con, ucOnglets)
                            Exit For
                        End If
                    Next
                    ' Saves the answers of the active tab under its own scenario code before any
                    ' move, so the answers are stored whether or not another tab follows.
                    Lecteur.EnregistrerReponses(CType(ucongl.maListeEcrans(ucongl.NoOngletActif), ZendaTro.Dordabex.EcranDordabexClient).CodeScenario, False, -1, CType(ucongl.maListeUcQuestions(ucongl.NoOngletActif), ucQuestions), Nothing, True, False)
                    ' When OngletSuivant reports that no tab follows, the next step label is
                    ' opened instead. Otherwise the window title is updated with the new tab's
                    ' title.
                    If ucongl IsNot Nothing AndAlso ucongl.OngletSuivant() = False Then
                        ' For step ONG_22 the changed-retirement-date flag is reset and the career
                        ' periods are summarised before leaving, because the user may come back to
                        ' this tab later.
                        If code_du_label = "ONG_22" Then 'change l'etat de la variable statique car quitte puis revient dans l'onglet
                            DateDepartRetraiteModifiee = False
                            ucongl.SynthetiserCarrieresPeriodesLURA(False)
                        End If
                        ' The next label is opened and activated unless it is the quit label, in
                        ' which case nothing happens.
                        Dim label2 As Label = CType(_listeEcrans(_pointeurEcrans + 1), Label)
                        If label2.Name <> "lblQuitter" Then
                            _initialiserDonneesAffichageRelevesCarrieres = False
                            Menu_Click(label2, e)
                            ActiverMenu(label2, True)
                            _initialiserDonneesAffichageRelevesCarrieres = True
                        End If
                    Else
                        ModifierTitre("2", label.Tag.ToString.Split("-"c)(1) & ucongl.RenvoieTitreOngletActif)
                    End If
                Else
                    Dim lbl As Label = CType(_listeEcrans(_pointeurEcrans + 1), Label)
                    If lbl.Name <> "lblQuitter" Then
                        ' For ERE, Dordabex7 and Dordabex4 the Données Complémentaires step is
                        ' jumped over by taking the label two places ahead.
                        If lbl.Text = "Données Complémentaires" Then
                            If EtudeFlashCourante = "ERE" OrElse CodeOutilEnCours = "Dordabex7" OrElse CodeOutilEnCours = "Dordabex4" Then
                                lbl = CType(_listeEcrans(_pointeurEcrans + 2), Label)
                            End If
                        End If
                        Menu_Click(lbl, e)
                    Else  'Sorti de l'étude : Retour à l'accueil
                        ' The next label is the quit label, meaning the study has ended. For a
                        ' Dordabex2 study whose internal note is STANDARD, the menu is rebuilt, the
                        ' pointer is reset to 0 and the scenario choice reopens. Any other case
                        ' stays where it is.
                        If (CodeOutilEnCours = "Dordabex2" AndAlso EtudeSelectionnee > 0 AndAlso Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper() = "STANDARD") Then
                            InitMenu(True)
                            _pointeurEcrans = 0
                            Menu_Click(lblChoixScenario, e)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "bsuivant_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Goes back one step, mirroring bsuivant_Click: it first moves to the previous visible result
    ''' tab or question tab, then opens the nearest enabled earlier step label. Answers are not
    ''' validated or saved on the way back.
    ''' </summary>
    Sub bretour_Click(sender As Object, e As EventArgs) Handles bretour.Click
        Dim lbl As Label = Nothing
        Dim actif As Boolean = False
        Dim i As Integer = 1
        If EcranEnCours = "Tableaux" Then
            FenetrePrincipale.ChargeFenetre(eFenetre.Rapports)
            Exit Sub
        End If
        If EcranEnCours = "SyntheseCS" Then
            Dim max_tab As Integer
            max_tab = UcSyntheseCS1.xtraTabCtrlCS.SelectedTabPageIndex
            Do While max_tab > 0
                If UcSyntheseCS1.xtraTabCtrlCS.TabPages.Item(max_tab - 1).PageVisible = True Then
                    UcSyntheseCS1.xtraTabCtrlCS.SelectedTabPageIndex = max_tab - 1
                    Exit Sub
                End If
                max_tab = max_tab - 1
            Loop
        End If
        If EcranEnCours = "SyntheseAP" Then
            Dim max_tab As Integer
            max_tab = ucSyntheseGraphAP1.uTabCtlGraphiquesAP.SelectedTabPageIndex
            Do While max_tab > 0
                If ucSyntheseGraphAP1.uTabCtlGraphiquesAP.TabPages.Item(max_tab - 1).PageVisible = True Then
                    ucSyntheseGraphAP1.uTabCtlGraphiquesAP.SelectedTabPageIndex = max_tab - 1
                    Exit Sub
                End If
                max_tab = max_tab - 1
            Loop
        End If
        If EcranEnCours = "SyntheseRetExp" Then
            Dim max_tab As Integer
            max_tab = ucSyntheseRetExp1.xtraTabCtrlRetExp.SelectedTabPageIndex
            Do While max_tab > 0
                If ucSyntheseRetExp1.xtraTabCtrlRetExp.TabPages.Item(max_tab - 1).PageVisible = True Then
                    ucSyntheseRetExp1.xtraTabCtrlRetExp.SelectedTabPageIndex = max_tab - 1
                    Exit Sub
                End If
                max_tab = max_tab - 1
            Loop
        End If
        If _listeEcrans IsNot Nothing Then
            lbl = CType(_listeEcrans(_pointeurEcrans), Label)
            If lbl.Tag.ToString().Split("-"c)(0).Substring(0, 4) = "ONG_" Then
                Dim ucongl As ucOnglets = Nothing
                For Each con As Control In UcQuestions1.Controls
                    If con.Name = "ucOnglets" Then
                        ucongl = CType(con, ucOnglets)
                        Exit For
                    End If
                Next
                ' With no earlier question tab, the loop walks backwards to the first enabled
                ' label. For example, at pointer 3 with label 2 disabled and label 1 enabled, it
                ' picks label 1.
                If ucongl IsNot Nothing AndAlso ucongl.OngletPrecedent = False Then
                    While actif = False
                        ' Index 0 is never chosen here. When the walk reaches it, the last label
                        ' read is kept, and at pointer 1 that is the current label itself.
                        If _pointeurEcrans - i > 0 Then
                            lbl = CType(_listeEcrans(_pointeurEcrans - i), Label)
                            actif = lbl.Enabled
                            i = i + 1
                        Else
                            actif = True
                        End If
                    End While
                Else
                    ' An earlier tab was selected, so only the title changes and the step list is
                    ' left as it is.
                    ModifierTitre("2", lbl.Tag.ToString.Split("-"c)(1) & ucongl.RenvoieTitreOngletActif)
                    Exit Sub
                End If
            Else
                While actif = False
                    If _pointeurEcrans - i > 0 Then
                        lbl = CType(_listeEcrans(_pointeurEcrans - i), Label)
                        actif = lbl.Enabled
                        i = i + 1
                    Else
                        actif = True
                    End If
                End While
            End If
        End If
        If lbl IsNot Nothing Then

            ' The Données Complémentaires step is skipped as in bsuivant_Click, but always by
            ' taking the label two places behind the pointer, whatever label the walk found.
            If lbl.Text = "Données Complémentaires" Then
                If EtudeFlashCourante = "ERE" OrElse CodeOutilEnCours = "Dordabex7" OrElse CodeOutilEnCours = "Dordabex4" Then
                    lbl = CType(_listeEcrans(_pointeurEcrans - 2), Label)
                End If
            End If
            Menu_Click(lbl, e)
        Else
            ' With no step list there is nowhere to go back to, so Back is disabled.
            bretour.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Disables the bottom navigation buttons while work is in progress. Next can be left as it is,
    ''' and DebloquerBtnBas reverses this call.
    ''' </summary>
    Sub BloquerBtnBas(Optional bloquerSuivant As Boolean = True)
        If bloquerSuivant Then
            Me.bsuivant.Enabled = False
        End If

        Me.bretour.Enabled = False
        Me.bquitter.Enabled = False
    End Sub

    Sub DebloquerBtnBas(Optional debloquerSuivant As Boolean = True)
        If debloquerSuivant Then
            Me.bsuivant.Enabled = True
        End If

        Me.bretour.Enabled = True
        Me.bquitter.Enabled = True
    End Sub


    ''' <summary>
    ''' Before the form closes, the answers in the calculator are written back. Career periods are
    ''' saved when a client and a study are both open. A study in progress is saved with its edition
    ''' flag after the user is told.
    ''' </summary>
    Public Sub fprincip_closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If monCalculateur.ReponsesAuxQuestions IsNot Nothing Then
            Reponse.mettreAjour(monCalculateur.ReponsesAuxQuestions)
            ' Career periods are keyed by the client code and the study number, so both must be
            ' present.
            If ClientEnCours IsNot Nothing And EtudeCourante IsNot Nothing Then
                CarrieresPeriodes.mettreAJour(monCalculateur.htCarrieres, ClientEnCours.Code, EtudeCourante.Numero)
            End If
            If EtudeCourante IsNot Nothing Then
                If EditionsAtteintes.ContainsKey(EtudeCourante.Numero) Then
                    MessageBoxONYX("Une simulation est en cours." & Chr(13) & "Elle sera automatiquement sauvegardée.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Lecteur.sauveEtudeEncours(EditionsAtteintes(EtudeCourante.Numero))
                Else
                    MessageBoxONYX("Une simulation est en cours." & Chr(13) & "Elle sera automatiquement sauvegardée.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Lecteur.sauveEtudeEncours(False)
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Copies the current client's birth year into answer 711 and the birth month into answer 710,
    ''' creating either answer when it is missing or empty. Both are flagged as modified so they are
    ''' saved.
    ''' </summary>
    Private Sub GereDateNaissance()
        Dim rep As Reponse = Nothing
        Try
            If monCalculateur.ReponsesAuxQuestions Is Nothing Then
                Exit Sub
            End If

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(711) Then
                rep = monCalculateur.ReponsesAuxQuestions.Item(711)
            End If
            ' A missing or blank answer is replaced by a new one for the client. An existing
            ' answer is updated and taken out of the dictionary, so the Add just below does not
            ' fail on a duplicate key.
            If rep Is Nothing OrElse String.IsNullOrEmpty(rep.Libelle) Then
                rep = New Reponse("711", ClientEnCours.Code, -1, CStr(ClientEnCours.DateNaissance.Year), "", Now())
                monCalculateur.ReponsesAuxQuestions.Remove(711)
            Else
                rep.Libelle = CStr(ClientEnCours.DateNaissance.Year)
                monCalculateur.ReponsesAuxQuestions.Remove(711)
            End If
            monCalculateur.ReponsesAuxQuestions.Add(711, rep)
            monCalculateur.ReponsesAuxQuestions(711).modifie = True

            rep = Nothing
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(710) Then
                rep = monCalculateur.ReponsesAuxQuestions.Item(710)
            End If
            If rep Is Nothing OrElse String.IsNullOrEmpty(rep.Libelle) Then
                rep = New Reponse("710", ClientEnCours.Code, -1, CStr(ClientEnCours.DateNaissance.Month), "", Now())
                monCalculateur.ReponsesAuxQuestions.Remove(710)
            Else
                rep.Libelle = CStr(ClientEnCours.DateNaissance.Month)
                monCalculateur.ReponsesAuxQuestions.Remove(710)
            End If
            monCalculateur.ReponsesAuxQuestions.Add(710, rep)
            monCalculateur.ReponsesAuxQuestions(710).modifie = True
        Catch ex As Exception
            ' An error is logged and the remaining answer is left as it is, so 711 can be updated
            ' while 710 is not.
            LoggingManager.LogException(ex, "GereDateNaissance")
        End Try

    End Sub

End Class
