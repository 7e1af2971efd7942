Imports System.Windows.Forms

Imports ZendaTro
Imports ZendaTro.Dordabex.FonctionsRetraite
Imports ZendaTro.Welvovo.Core


Imports Dordabex.Communs.NavigationHelper
Imports Dordabex.Communs


Partial Public Class frmPrincipale
    Inherits System.Windows.Forms.Form

#Region "Gestion du menu"

    ''' <summary>
    ''' Runs when a navigation label is clicked. Its Tag holds "key-title-position" with an optional
    ''' fourth study number, for example "ONG_EX-OPT_PREV-6-15", which gives key ONG_EX, title
    ''' OPT_PREV, position 6 and study 15. The first four characters of the key choose a question
    ''' screen (ECR_), a report (RES_) or a tabbed screen (ONG_). Any other key is matched by its
    ''' full text. Any exception, such as a Tag with fewer than three parts, is logged and nothing
    ''' is shown to the user.
    ''' </summary>
    Sub Menu_Click(sender As System.Object, e As System.EventArgs)

        Dim mylabel As System.Windows.Forms.Label
        Dim sNomEcran As String
        Dim chainePanelCourant As String
        ' When set, the answers of the current screen are not saved before leaving it. This
        ' happens when a client creation is abandoned.
        Dim ongletModifie As Boolean = False
        ' Passed to the screen loader. It becomes True only when the target screen already has a
        ' visit entry for the study in the Tag.
        Dim clientModifie As Boolean = False
        ' Holds the menu position from before this click. The reset prompts receive this value,
        ' because _pointeurEcrans is overwritten with the target position further down.
        Dim pointeurecransave As Integer = _pointeurEcrans

        Dim clef As String
        Dim sDest As String
        Dim partiesTag() As String = Nothing
        Dim nEtude As Integer = 0
        Dim numpave As Integer
        ' Set to True when the target position is greater than the current position, i.e. the
        ' click moves forward in the menu.
        Dim retourEnArriere As Boolean


        Try
            ' Menu labels are the only expected senders. A sender of another type makes this
            ' assignment throw, and the handler then only logs the exception.
            mylabel = sender
            If mylabel.Tag Is Nothing Then
                MessageBoxONYX("Impossible de répondre à votre demande", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            chainePanelCourant = mylabel.Tag.ToString()

            ' The Tag is split on "-". Parts after the third are ignored, except the fourth, which
            ' becomes nEtude. A non-numeric third part makes CInt throw, and the click is then
            ' only logged.
            partiesTag = chainePanelCourant.Split("-")
            clef = partiesTag(0)
            sDest = partiesTag(1)
            numpave = CInt(partiesTag(2))
            If partiesTag.Length > 3 Then
                nEtude = partiesTag(3)
            End If

            ' In Visual Basic a String compared with Nothing acts as an empty string, so this test
            ' fails both for Nothing and for "".
            If Communs.EcranEnCours <> Nothing Then
                If Communs.EcranEnCours = "FicheClient" Then
                    ' The user is leaving the client sheet for an earlier menu entry while no
                    ' client exists yet. This means a creation is in progress, so the user must
                    ' confirm before it is discarded.
                    If numpave < _pointeurEcrans Then
                        If Communs.ClientEnCours Is Nothing Then
                            If MessageBoxONYX("Ceci va annuler la création du client en cours, êtes vous sur de vouloir continuer ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
                            ' Once the user confirms, the half-filled sheet is not saved by the
                            ' block below.
                            ongletModifie = True
                        End If
                    End If
                End If
            End If

            'Enregistrement des saisies liées à l'écran avant l'affichage d'un nouvel panel
            If Communs.EcranEnCours <> Nothing Then
                ' The two choice screens are skipped because they have no answers to save. Every
                ' other screen must save, and then pass both the answer check and ValideEcran, or
                ' the click is cancelled.
                If Not String.IsNullOrEmpty(Communs.EcranEnCours) Then
                    If Communs.EcranEnCours <> "ChoixEtude" Then
                        If Communs.EcranEnCours <> "ChoixOptimisation" Then
                            If Not ongletModifie Then
                                ' If the save fails, or the saved answers are invalid, the handler
                                ' returns at once. The user then stays on the current screen and
                                ' the menu position is unchanged.
                                If Communs.Lecteur.EnregistrerReponses(Communs.EcranEnCours, Communs.ecranModifie) Then
                                    If Communs.Lecteur.reponsesvalides AndAlso ValideEcran(Communs.EcranEnCours) Then
                                        If Communs.EcranEnCours = "FicheClient" Then
                                            'on affecte points sur la date de naissance si il y en a
                                            GereDateNaissance()
                                        End If
                                    Else
                                        Exit Sub
                                    End If
                                Else
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            ' Moving back to an earlier position never needs the current screen to be valid, so
            ' the validity check below is jumped over. Moving forward, or clicking the same
            ' position, goes through that check.
            If _pointeurEcrans > numpave Then
                GoTo accespave
            End If

            If Communs.Lecteur.reponsesvalides AndAlso ValideEcran(Communs.EcranEnCours) Then
accespave:
                ' This is computed before the pointer is overwritten, so it compares the old
                ' position with the target. For example, a click from position 3 to position 6
                ' gives True.
                retourEnArriere = _pointeurEcrans < numpave
                _pointeurEcrans = numpave
                ' The title and selection are updated before the key is examined. An early exit
                ' further down therefore leaves them pointing at the clicked entry.
                SelectionnerMenu(mylabel)
                ModifierTitre("2", sDest)

                'Ajout de la condition : il existe 4 elements ( ex: ONG_EX-OPT_PREV-6-15 , 15 le 4eme element)
                '                        L'etude sélectionnée (dans le combo ) est différente de l'étude sélectionnée dans le menu
                If chainePanelCourant.Split("-").Length > 3 AndAlso
                    EtudeSelectionnee <> CInt(chainePanelCourant.Split("-")(3)) Then

                    'construction du menu à partir d'une étude dans le menu.
                    If retourEnArriere Then
                        ' When moving forward, the study named in the Tag becomes the current
                        ' study, keeping the current label.
                        InitialiserEtude(CInt(chainePanelCourant.Split("-")(3)), EtudeSelectionneeLibelle)

                    Else
                        ' When moving back or staying in place, the menu is rebuilt around the
                        ' current study. If that study's calculation is not marked as done, study
                        ' number 0 and the parent study's label are used instead.
                        Dim etudecourante As Integer = EtudeSelectionnee

                        Dim libeleEtudecourante As String = EtudeSelectionneeLibelle
                        If Not calculok(etudecourante) Then
                            etudecourante = 0
                            libeleEtudecourante = EtudeSelectionneeParenteLibelle
                        End If

                        InitialiserEtude(CInt(chainePanelCourant.Split("-")(3)), libeleEtudecourante)
                        ' Rebuilding the menu recreates its entries. DoEvents lets the form
                        ' process the change before the selection is applied again.
                        RechargerMenu(etudecourante, libeleEtudecourante, Communs.Lecteur.ecranAvisiter(EtudeSelectionnee))
                        System.Windows.Forms.Application.DoEvents()
                        SelectionnerMenu(mylabel)

                    End If

                End If
            Else
                Exit Sub
            End If

            ' A key shorter than four characters makes Substring throw, and the click is then only
            ' logged. Keys such as "lblCalcul" do not match any of the three prefixes and fall to
            ' the full-key Case Else.
            Select Case clef.Substring(0, 4)
                Case "ECR_"
                    ' After a jump to the calculation, the study may have been copied, so the menu
                    ' is rebuilt. The label with the same position is then looked up again to
                    ' refresh the key, the title and mylabel.
                    If RechargementMenuNecessaire() Then 'si l'etude a pu être modifiée, on reconstruit le menu.
                        'en passant par un saut vers le calcul, on peut modifier l'étude si on a fait une copie
                        'mais dans ce cas il faut reconstruire le menu
                        Dim nEtudeDansMenu As Integer = 0
                        'raz de l'étude dans le menu de crainte qu'une étude fille soit afficher dans le menu si une copie a été réalisée.
                        If EtudeSelectionneeParente <> 0 Then
                            ' A child study is kept in the rebuilt menu only when a parent exists
                            ' and differs from the selected study. Otherwise 0 is passed.
                            If EtudeSelectionnee <> EtudeSelectionneeParente Then
                                nEtudeDansMenu = EtudeSelectionnee
                            End If
                        End If

                        RechargerMenu(nEtudeDansMenu, Communs.EtudeSelectionneeLibelle, Communs.Lecteur.ecranAvisiter(EtudeSelectionnee))
                        System.Windows.Forms.Application.DoEvents()
                        SelectionnerMenu(CType(sender, Label))
                        For Each c As Control In pnlEcrans.Controls
                            If c.GetType Is GetType(System.Windows.Forms.Label) Then
                                ' Every Label in the panel is expected to carry a Tag of at least
                                ' three parts. A Label without a Tag throws here.
                                If CInt(c.Tag.tostring().Split("-")(2)) = numpave Then
                                    mylabel = c
                                    chainePanelCourant = mylabel.Tag.ToString
                                    clef = chainePanelCourant.Split("-")(0)
                                    sDest = chainePanelCourant.Split("-")(1)
                                    ModifierTitre("2", sDest)
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' The preliminary questions start a study, so a client is required. Without
                    ' one, the handler redirects itself to client search and stops.
                    If mylabel.Name = "lblQuestionPreliminaire" Then
                        Communs.DateDepartRetraiteModifiee = False
                        If Communs.ClientEnCours Is Nothing Then
                            MessageBoxONYX("Vous devez selectionner un client", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Menu_Click(lblrechercheclient, Nothing)
                            Exit Sub
                        End If
                        ' When there is no current study, or one is already running, the user is
                        ' offered a reset of the menu. Declining cancels the click.
                        If (Communs.EtudeCourante Is Nothing OrElse EtudeDemarree) AndAlso Not ProposerReinitialiserMenu(pointeurecransave) Then
                            Exit Sub
                        End If
                    ElseIf Not EtudeDemarree Then
                        ' Any other question screen marks the study as started.
                        EtudeDemarree = True
                    End If

                    ' Returning to a client screen once study entries have been added clears the
                    ' current study and rebuilds the menu. The study entries are detected by the
                    ' screen list holding more than six entries.
                    If mylabel.Name = "lblSignaletique" OrElse mylabel.Name = "lblcreationclient" OrElse mylabel.Name = "lblrechercheclient" Then
                        If _listeEcrans.Count > 6 Then
                            Communs.EtudeCourante = Nothing
                            InitMenu(True)
                        End If
                    End If

                    If nEtude > 0 AndAlso Communs.Lecteur.ecranAvisiter(nEtude) IsNot Nothing AndAlso Communs.Lecteur.ecranAvisiter(nEtude).Item(chainePanelCourant) IsNot Nothing Then
                        If Communs.Lecteur.ecranAvisiter(nEtude).Item(chainePanelCourant) Is "Vu" Then
                            clientModifie = True
                        End If
                        ' When the Tag carries a study number and that study's visit list has an
                        ' entry for this Tag, the entry is marked as visited.
                        Communs.Lecteur.ecranAvisiter(nEtude).Item(chainePanelCourant) = "Vu"
                    End If

                    ' The screen code is the key without its ECR_ prefix. The same code becomes
                    ' the current screen, which the next click will save.
                    sNomEcran = clef.Replace("ECR_", "")
                    Communs.EcranEnCours = sNomEcran
                    bsuivant.Enabled = True
                    bretour.Enabled = True
                    UcQuestions1.Visible = False
                    ' The questions of the screen are built into the shared questions control,
                    ' which is hidden while it is filled. ChargeFenetre then shows the question
                    ' window.
                    Communs.Lecteur.LireScenario(sNomEcran, UcQuestions1, clientModifie)
                    ChargeFenetre(eFenetre.Question)
                ' Reports require a finished calculation. If VerifierEtAvertirCalculOk fails, the
                ' click stops after the title and pointer have already changed.
                Case "RES_"

                    'Les données sont enregistrées pour toutes les autres fenêtres , le calcul ne fait que les récuperer dans la bdd 
                    If VerifierEtAvertirCalculOk(numpave) Then
                        ' The current study is marked as having reached the reports. This uses the
                        ' number of EtudeCourante, which must therefore be set at this point.
                        EditionsAtteintes(EtudeCourante.Numero) = True
                        If Communs.EtudeFlashCourante = "AUDIT_PREVOYANCE" Then ucSyntheseGraphAP1.MemoriserDonneesAuditPrevoyance()
                        sNomEcran = clef.Replace("RES_", "")
                        Communs.Lecteur.LireScenario(sNomEcran, UcRapports1.panelRapports, False)
                        ChargeFenetre(eFenetre.Rapports)
                    Else
                        Exit Sub
                    End If
                Case "ONG_"
                    'La modif est faite avant le CAT sinon celui-ci fait planter l'application
                    If EtudeDemarree Then
                        ecranModifie = False
                    End If
                    '
                    If Communs.Lecteur.ecranAvisiter(EtudeSelectionnee) IsNot Nothing Then
                        If Communs.Lecteur.ecranAvisiter(EtudeSelectionnee).Item(chainePanelCourant) IsNot Nothing Then
                            Communs.Lecteur.ecranAvisiter(EtudeSelectionnee).Item(chainePanelCourant) = "Vu"
                        End If
                    End If
                    ' For tabs, the part after ONG_ must be an integer graphic-object code. A
                    ' non-numeric code makes CType throw, and the click is then only logged.
                    sNomEcran = clef.Replace("ONG_", "")
                    Communs.EcranEnCours = sNomEcran

                    bsuivant.Enabled = True
                    bretour.Enabled = True

                    UcQuestions1.Visible = False
                    'Début Section Onglet 
                    Dim oOnglet As Onglets = CType(ZendaTro.ObjetGraphique.ListeObjetGraphique(CType(sNomEcran, Integer), CmdArgs(1), Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing)(0), ZendaTro.Onglets)
                    Dim maposition As Integer = 0

                    Dim nouveaucomposant As ucOnglets = New ucOnglets
                    ' The new tab host is tagged with the text of the clicked menu label.
                    nouveaucomposant.Tag = DirectCast(sender, Control).Text
                    oOnglet.ObtenirListeEcrans()

                    ' The tab host replaces whatever the shared questions control was showing.
                    UcQuestions1.Controls.Clear()
                    UcQuestions1.Controls.Add(nouveaucomposant)
                    nouveaucomposant.Dock = DockStyle.Fill

                    For Each EcranOnglet As ZendaTro.Dordabex.EcranDordabexClient In oOnglet.ListeEcrans
                        ' Each screen of the tab set is shown only when OngletAAfficher accepts
                        ' it. Hidden screens go to the Else branch, where their stored career data
                        ' is deleted.
                        If Communs.Lecteur.OngletAAfficher(Communs.Lecteur.RetourneEcran(0, 0, EcranOnglet.CodeScenario)) Then

                            Dim couleur As Color
                            Dim avantageDroits As Boolean = False

                            'Sauvegarde dans le SCEN_USER des informations d'état de la fenêtre.
                            Dim ongletProprietes As String() = Split(EcranOnglet.UtilisateurModification, ":::")

                            ' Découper l'information récupérée du champ texte SCEN_USER.                
                            If ongletProprietes.Length > 0 Then
                                ' The tab settings are stored as "colour:::rights flag". A missing
                                ' or non-numeric colour leaves couleur at its default value. A
                                ' missing flag leaves avantageDroits False, while text that CBool
                                ' cannot convert throws.
                                If Not String.IsNullOrEmpty(ongletProprietes(0)) Then
                                    If IsNumeric(ongletProprietes(0)) Then
                                        couleur = Drawing.Color.FromArgb(CInt(ongletProprietes(0)))
                                    End If
                                End If
                            End If

                            If ongletProprietes.Length > 1 Then
                                If Not String.IsNullOrEmpty(ongletProprietes(1)) Then
                                    avantageDroits = CBool(ongletProprietes(1))
                                End If
                            End If
                            ' AjouterOnglet creates the tab and its questions control. maposition
                            ' counts only the tabs that were shown, so it always indexes the
                            ' control just added; for example, if the second of three screens is
                            ' hidden, the others get positions 0 and 1.
                            nouveaucomposant.AjouterOnglet(EcranOnglet.LibelleCourt, couleur, avantageDroits, EcranOnglet.CodeScenario)

                            ' The questions control of the tab gets a fixed size before its screen
                            ' is loaded into it.
                            DirectCast(nouveaucomposant.maListeUcQuestions(maposition), ucQuestions).Size = New System.Drawing.Size(768, 547)
                            Communs.Lecteur.LireScenario(EcranOnglet.CodeScenario, DirectCast(nouveaucomposant.maListeUcQuestions(maposition), ucQuestions))

                            nouveaucomposant.maListeEcrans.Add(EcranOnglet)
                            maposition = maposition + 1

                            Dim msg As String = "Si votre client a cotisé dans le régime complémentaire des salariés avant 2000, n'oubliez pas d’ajouter ces points acquis antérieurement à ceux qui ont été automatiquement rapatriés par le logiciel." & Environment.NewLine _
                                & "Par ailleurs, assurez-vous que les points renseignés sont des points convertis Arrco-Agirc 2019."

                            Dim RegimeRG As Regimes = Nothing
                            ' If several regimes have code "RG", the last one in the list is kept.
                            For Each regime As Regimes In monCalculateur.ArrayListeRegimes
                                If regime.Code = "RG" Then
                                    RegimeRG = regime
                                End If
                            Next

                            If RegimeRG IsNot Nothing Then
                                If RegimeRG.DonneeAffichageReleveCarriere IsNot Nothing Then
                                    ' The notice about points acquired before 2000 appears only
                                    ' when the career-statement display value of the RG regime is
                                    ' 1 and this tab is the "BRCE_RG" screen.
                                    If RegimeRG.DonneeAffichageReleveCarriere.valeurNumerique = 1.0 AndAlso EcranOnglet.CodeScenario = "BRCE_RG" Then
                                        MessageBoxONYX(msg, "Avertissement", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End If
                                End If
                            End If

                        Else
                            ' Après affectation du contenu de l'onglet à la carrière,
                            ' on vide le contenu du relevé de carrière dans la base, si celui-ci est vide à la fermeture du dossier (modif après validation par la carrière )
                            ' sauf pour l'historique de carrier passsée future , car les carrières sont saisis directement dans une fenetre périodes sans passer par l'interface d'onglet

                            Dim lstObjetsGraphiques As New List(Of ZendaTro.ObjetGraphique)
                            Dim nbItemsObjetsGraphiques As Integer
                            Dim regCurrentRegime As Regimes = Nothing
                            Dim keyShowPeriodeHC As String = String.Empty
                            Dim arraykeys As New ArrayList
                            ' For a hidden tab, its graphic objects are scanned so that data
                            ' entered earlier through that tab is removed.
                            lstObjetsGraphiques = Communs.Lecteur.RetourneEcran(0, 0, EcranOnglet.CodeScenario).controlesecrans

                            For Each og As ZendaTro.ObjetGraphique In lstObjetsGraphiques
                                ' Career statements that belong to a regime are deleted from the
                                ' database for the current client and the object's study number.
                                ' ClientEnCours must therefore be set.
                                If og.Type = "ReleveCarrieres" AndAlso Not String.IsNullOrEmpty(DirectCast(og, ReleveCarriere).CodeRegime) Then
                                    'Attention : normalement pas de code dans la Fiche ni pour l'Affichage du Relevé de Carrière, on supprime donc tous les enregistrements ayant CodeRegime non vide.

                                    'Ajout du Numéro d'étude sur les relevés de carrière
                                    ZendaTro.ReleveCarriere.DeleteReleveCarriere(DirectCast(og, ReleveCarriere).CodeRegime, ClientEnCours.Code,
                                                                                        CInt(0), Nothing, DirectCast(og, ReleveCarriere).NumEtude)
                                ElseIf og.Type = "CarrierePasseeFuture" Then

                                    ' The keys are copied to a separate list first, so the career
                                    ' collection is not changed while it is being enumerated.
                                    For Each akey As String In monCalculateur.htCarrieres.Keys
                                        arraykeys.Add(akey)
                                    Next

                                    ' The regime code is the part of the object's text before
                                    ' ":::". Every stored career period of that regime is then
                                    ' removed.
                                    regCurrentRegime = DirectCast(monCalculateur.HtListeRegimes(Split(og.Texte, ":::")(0)), Regimes)
                                    For nbItemsObjetsGraphiques = arraykeys.Count - 1 To 0 Step -1
                                        keyShowPeriodeHC = arraykeys(nbItemsObjetsGraphiques).ToString
                                        If (monCalculateur.htCarrieres(keyShowPeriodeHC) IsNot Nothing) AndAlso CType(monCalculateur.htCarrieres(keyShowPeriodeHC), ZendaTro.CarrieresPeriodes).LeRegime.Code = regCurrentRegime.Code Then
                                            monCalculateur.htCarrieres.Remove(keyShowPeriodeHC)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                    ' The tab host is shown, and the title is extended with the title of the
                    ' active tab.
                    ChargeFenetre(eFenetre.Question)
                    nouveaucomposant.BringToFront()
                    sDest &= nouveaucomposant.RenvoieTitreOngletActif()
                    ModifierTitre("2", sDest)

                    'Fin Section Onglet

                Case Else
                    Select Case clef

                        ' The client screens share one entry check. The client sheet needs a
                        ' selected client, and all three may offer to reset the study menu first.
                        Case "lblrechercheclient", "lblcreationclient", "lblSignaletique"
                            If clef = "lblSignaletique" Then
                                If Communs.ClientEnCours Is Nothing Then
                                    MessageBoxONYX("Vous devez selectionner un client", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                            End If
                            If Not ProposerReinitialiserMenu(pointeurecransave) Then
                                Exit Sub
                            End If

                            Select Case clef

                                Case "lblrechercheclient"
                                    ChargeFenetre(eFenetre.RechercheClient)
                                    ' On client search, both navigation buttons are disabled.
                                    Communs.EcranEnCours = "RechercheClient"
                                    bsuivant.Enabled = False
                                    bretour.Enabled = False
                                Case "lblcreationclient"
                                    ' Opening client creation clears the selected client. Going
                                    ' back from this sheet later is then treated as an abandoned
                                    ' creation at the top of the handler.
                                    Communs.ClientEnCours = Nothing
                                    ChargeFenetre(eFenetre.FicheClientCreation)
                                Case "lblSignaletique"
                                    Communs.EcranEnCours = "FicheClient"
                                    ChargeFenetre(eFenetre.FicheClient)
                                    'pour que la touche retour affiche "recherche client"
                                    bretour.Tag = lblrechercheclient
                                    bsuivant.Tag = lblQuestionPreliminaire
                                    bsuivant.Enabled = True
                                    bretour.Enabled = True
                            End Select

                        Case "lblChoixScenario", "lblChoixOptimisation"
                            If Communs.ClientEnCours Is Nothing Then
                                MessageBoxONYX("Vous devez selectionner un client", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                            ' When moving forward to optimisation, a finished calculation is
                            ' required.
                            If clef.ToString() = "lblChoixOptimisation" AndAlso retourEnArriere Then
                                If Not VerifierEtAvertirCalculOk(numpave) Then
                                    Exit Sub
                                End If
                            End If

                            ' For these two tools, the birth date, the chosen departure date and
                            ' the full-rate date answers are refreshed from data changed earlier,
                            ' before a scenario is chosen.
                            If Communs.CodeOutilEnCours = "Dordabex2" OrElse CodeOutilEnCours = "Dordabex7" Then
                                'Pour la fusion : maj de la date de naissance si les points ont ete recalcules
                                GereDateNaissance()
                                'Maj de la date de depart volontaire si le point de sortie des parents a ete modifie pour la fusion
                                LecteurScenario.GereDateDepart(True)

                                ' si l'utilisateur a changé de date de départ et que les questions sur la date de départ taux plein ont été cochées
                                ' il faut vérifier que certaines réponses sont vides
                                LecteurScenario.GererDateTauxPlein(True)

                                If clef = "lblChoixScenario" Then
                                    ' The number of pension years is recomputed only when the
                                    ' scenario choice is opened.
                                    Communs.NbAnneesPensionsEtudeEnCours = ObtenirNbAnneesPensions(monCalculateur)
                                    If Communs.CodeOutilEnCours = "Dordabex2" AndAlso _initialiserDonneesAffichageRelevesCarrieres Then
                                        LecteurScenario.InitialiserDonneesAffichageRelevesCarrieres()
                                    End If
                                End If
                            End If

                            'verif que l'affectation des reponses ai bien marchée
                            If monCalculateur.ReponsesAuxQuestions IsNot Nothing Then
                                ' If the answers cannot be written back to the calculator, the
                                ' click stops here.
                                If Not Reponse.mettreAjour(monCalculateur.ReponsesAuxQuestions) Then
                                    Exit Sub
                                End If
                            End If
                            'Gestion de la visibilité de la fiche-client pour les rôles (-)Observateur
                            If DorvoTor.ObjParametresClient.VisibiliteFicheClient AndAlso
                                DorvoTor.ProfilCourant.Role <> DorvoTor.eRole.Observateur Then

                                'Pas de droit de réaliser une simulation si le client est archive auquel cas même l'utilisateur n'a pas d'accès en modif ou en suppression des projets.

                                ' si le client n'est pas pris en charge
                                If DorvoTor.UtilisateurCourant.EnCharge(ClientEnCours.Code) = DorvoTor.eRole.Inconnu OrElse
                                    (Not DorvoTor.ProfilCourant.DroitModifRapports AndAlso
                                    Not DorvoTor.ProfilCourant.DroitSupprRapports AndAlso
                                    Not DorvoTor.ProfilCourant.DroitModifProjets AndAlso
                                    Not DorvoTor.ProfilCourant.DroitSupprProjets) Then

                                    MessageBox.Show("Vous n'avez pas le droit de réaliser d'étude", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    ' The pointer had already been set to the target position, so
                                    ' the position from before this click is restored.
                                    _pointeurEcrans = pointeurecransave
                                    Exit Sub
                                End If

                            End If

                            'Condition : étude en cours et différente de Fusion
                            If retourEnArriere Then
                                ' This applies when moving forward while a study is running,
                                ' unless its internal note is "FUSION". An existing current study
                                ' is passed on as is. A missing current study causes a reset of
                                ' the started flag and the menu before continuing.
                                If EtudeDemarree AndAlso Communs.Lecteur.RetourneEtude(EtudeSelectionnee).NoteInterne.ToUpper <> "FUSION" Then

                                    If Not (EtudeCourante Is Nothing) Then
                                        MenuClick_ChoixSimulation(clef, True, retourEnArriere)
                                    Else
                                        'Problème d'initialisation dans le cas suppressionEtude - création :
                                        'il suffit de réinitialiser l'étude en cours
                                        EtudeDemarree = False
                                        InitMenu(True)
                                        MenuClick_ChoixSimulation(clef, False, retourEnArriere)
                                    End If
                                Else 'étude non démarrée ou fonction Fusion
                                    ' A study that has not started, or a fusion study, is saved
                                    ' first if one is current.
                                    If Not (EtudeCourante Is Nothing) Then Communs.Lecteur.sauveEtudeEncours(False)
                                    MenuClick_ChoixSimulation(clef, True, retourEnArriere)
                                End If
                            Else
                                ' When moving back or staying in place, the scenario choice always
                                ' opens. Optimisation opens only with no parent study or with a
                                ' finished calculation; otherwise the study is marked as neither
                                ' started nor calculated.
                                If clef = "lblChoixScenario" OrElse EtudeSelectionneeParente = 0 OrElse VerifierEtAvertirCalculOk(numpave) Then
                                    MenuClick_ChoixSimulation(clef, True, retourEnArriere)
                                Else
                                    EtudeDemarree = False
                                    calculok(EtudeSelectionnee) = False
                                End If
                            End If

                        Case "lblCalcul"
                            ' Studies whose internal note is "RELEVES" or "FUSION" are not
                            ' calculated from here. The menu is reset and the click is resent to
                            ' the scenario choice.
                            If Communs.Lecteur.RetourneEtude(EtudeSelectionnee).NoteInterne.ToUpper = "RELEVES" OrElse Communs.Lecteur.RetourneEtude(EtudeSelectionnee).NoteInterne.ToUpper = "FUSION" Then
                                InitMenu(True)
                                _pointeurEcrans = 0
                                Menu_Click(lblChoixScenario, e)
                                Exit Sub
                            End If

                            ' The calculation control is given this entry's menu position before
                            ' it is loaded.
                            UcCalcul1.IndexCourantUcCalculDansLeMenu = numpave

                            ChargeFenetre(eFenetre.Calcul)
                        Case "lblSynthese"
                            ' The tool code chooses which synthesis window to load. On the
                            ' Dordabex8 tool, moving forward while the first graph tab is selected
                            ' also resets the cursors.
                            Select Case CodeOutilEnCours
                                Case "Dordabex8"
                                    If retourEnArriere Then
                                        If ucSyntheseGraphAP1.uTabCtlGraphiquesAP.SelectedTabPageIndex = 0 Then ucSyntheseGraphAP1.ReinitialiserLesCurseurs()
                                    End If
                                    ChargerSynthese(eFenetre.SyntheseAP, numpave)
                                Case "Dordabex1"
                                    ChargerSynthese(eFenetre.SyntheseCS, numpave)
                                Case "Dordabex7"
                                    ChargerSynthese(eFenetre.SyntheseRetExp, numpave)
                                Case Else
                                    ChargerSynthese(eFenetre.Synthese, numpave)

                            End Select

                        Case "lblSynthese2"
                            ChargerSynthese(eFenetre.Synthese2, numpave)

                        Case "lblSynthesePensionsRetraites"
                            ChargerSynthese(eFenetre.SynthesePensionsRetraite, numpave)

                        Case "lblAutreEtude"
                            ' The calculation flag is cleared before the user is asked. It stays
                            ' cleared even if they decline to start another study.
                            calculok(EtudeSelectionnee) = False
                            ' On the reports screen, or when no study is running, the menu resets
                            ' straight to the scenario choice. A running study needs the user's
                            ' Yes first.
                            If EcranEnCours <> "Rapports" Then
                                If EtudeDemarree Then
                                    If MessageBoxONYX("Une simulation est en cours. Voulez-vous continuer ?" & vbCr & "(Les données seront sauvegardées)",
                                                "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                        EtudeDemarree = False
                                        InitMenu(True)
                                        _pointeurEcrans = 0
                                        Menu_Click(lblChoixScenario, e)
                                    End If
                                Else
                                    InitMenu(True)
                                    _pointeurEcrans = 0
                                    Menu_Click(lblChoixScenario, e)
                                End If
                            Else
                                InitMenu(True)
                                _pointeurEcrans = 0
                                Menu_Click(lblChoixScenario, e)
                            End If

                        Case "lblPreparer"
                            ' The clicked label is set to bold. The Preparation label is also
                            ' underlined.
                            mylabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                            lblPreparer.Font = New System.Drawing.Font("Tahoma", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                            ChargeFenetre(eFenetre.Preparation)

                        Case "lblQuitter"
                            ' Quitting is handed to the quit button's handler.
                            bquitter_Click(Nothing, Nothing)

                        ' A key not handled here makes the click move on to the neighbouring entry
                        ' of the screen list: the next entry when moving forward, the previous one
                        ' otherwise. The pointer already equals the clicked position, so repeated
                        ' unknown keys keep stepping in the same direction.
                        Case Else
                            If retourEnArriere Then
                                Menu_Click(CType(_listeEcrans(_pointeurEcrans + 1), Label), e)
                            Else
                                Menu_Click(CType(_listeEcrans(_pointeurEcrans - 1), Label), e)
                            End If
                    End Select

            End Select

        Catch ex As Exception

            ' Every failure, including those of the recursive calls, ends here. Any pointer, title
            ' or study changes made before the exception are kept.
            LoggingManager.LogException(ex, "Menu_Click")

        End Try

    End Sub

#End Region
End Class
