Imports ZendaTro
Imports ZendaTro.Welvovo
Imports ZendaTro.Welvovo.Utils
Imports Dordabex.Communs
Imports Dordabex.Diagnostic
Imports Dordabex.Utilitaires
Imports ZendaTro.Dordabex
Imports Dordabex.SynthesePrevo
Imports Infragistics.Win.UltraWinTree
Imports System.Windows.Forms.TreeListView
Imports Infragistics.Win
Imports ZendaTro.Welvovo.Core
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Partial Public Class frmPrincipale
 Inherits System.Windows.Forms.Form

    Private Sub DeterminerVersionLogiciel(ByVal numeroEtude As Integer, ByVal codeClient As String)
        ' The tool version is set on the calculator before any question is answered for the same
        ' study and client.
        monCalculateur.DeterminerVersionOutilPrincipal(Communs.CodeOutilEnCours, numeroEtude, codeClient, False)

        ' The study is looked up through Communs.EtudeSelectionnee, not through the numeroEtude
        ' parameter, so the caller must have selected the same study beforehand. The cast to
        ' ObjetGraphique throws if the returned object is not one, and ToUpper throws if
        ' NoteInterne is Nothing. Because the note is uppercased, matching ignores case: a note of
        ' "Audit prevoyance" becomes "AUDIT PREVOYANCE" and answers question 1285. A note that
        ' matches no case answers no question at all.
        Select Case CType(Communs.Lecteur.RetourneEtude(Communs.EtudeSelectionnee, 0, Nothing), ObjetGraphique).NoteInterne.ToUpper
            Case "OPTIMUM BONUS ENTREPRISE", "OPTIMUM BONUS DIRIGEANT"
                monCalculateur.RepondreOuiQuestion(665, numeroEtude, codeClient)
            Case "CHOIX DU STATUT", "CHOIX DU STATUT - PHASE 2"
                monCalculateur.RepondreOuiQuestion(687, numeroEtude, codeClient)
            Case "OPTIMUM"
                monCalculateur.RepondreOuiQuestion(693, numeroEtude, codeClient)
            Case "DIAGNOSTIC RETRAITE"
                monCalculateur.RepondreOuiQuestion(1284, numeroEtude, codeClient)
            Case "AUDIT PREVOYANCE", "AUDIT PREVOYANCE - PHASE 2"
                monCalculateur.RepondreOuiQuestion(1285, numeroEtude, codeClient)
            Case "RETRAITE EXPRESS", "RETRAITE EXPRESS - PHASE 2"
                monCalculateur.RepondreOuiQuestion(1286, numeroEtude, codeClient)
            Case "STATUT DU CONJOINT"
                monCalculateur.RepondreOuiQuestion(1287, numeroEtude, codeClient)
            Case "ERE"
                monCalculateur.RepondreOuiQuestion(1288, numeroEtude, codeClient)
            ' For this note the question is chosen by the study's short label, lowercased, rather
            ' than by the note. Matching is exact and keeps the accent, so "Réversion" matches but
            ' "Reversion" answers nothing.
            Case "OPTIMISATION RETRAITE" 'SRE - pas de test de mot clé mais test du libellé court
                Select Case Communs.Lecteur.RetourneEtude(Communs.EtudeSelectionnee, 0, Nothing).LibelleCourt.ToLower
                    Case "cumul emploi retraite"
                        monCalculateur.RepondreOuiQuestion(1129, numeroEtude, codeClient)
                    Case "réversion"
                        monCalculateur.RepondreOuiQuestion(1130, numeroEtude, codeClient)
                    Case "rachat de trimestres"
                        monCalculateur.RepondreOuiQuestion(1131, numeroEtude, codeClient)
                End Select

        End Select



    End Sub

    ''' <summary>
    ''' Only hides the client panels. Nothing is made visible here, so whichever panel should appear
    ''' has to be shown afterwards.
    ''' </summary>
    Public Sub InitFenetre()
        UcChoixEtude1.Visible = False
        UcChoixEtude2.Visible = False
        UcRecherche1.Visible = False
        UcFicheClient1.Visible = False
        UcRapports1.Visible = False
        UcTableaux1.Visible = False
        UcQuestions1.Visible = False
        UcCalcul1.Visible = False
        UcSynthese1.Visible = False
        UcSyntheseCS1.Visible = False
        ucSyntheseRetExp1.Visible = False
        ucSyntheseGraphAP1.Visible = False
        ucSynthesePensionsRetraite1.Visible = False
    End Sub

    ''' <summary>
    ''' Zone "1" only replaces the company label. The client label is cleared on every call, so a
    ''' call with "1" or with any unknown zone leaves it blank. Zone "2" rebuilds the client line.
    ''' For example, client "NOM Prénom", a study labelled "Bilan" and the replacement "Synthèse"
    ''' give "NOM Prénom  &gt;&gt; &lt;date&gt; &gt;&gt; Bilan &gt;&gt; Synthèse".
    ''' </summary>
    Public Sub ModifierTitre(ByVal localisationDebutRemplacement As String, ByVal chaineDeRemplacement As String)
        If localisationDebutRemplacement = "1" Then
            lblsociete.Text = chaineDeRemplacement
        End If
        lblClient.Text = String.Empty
        If localisationDebutRemplacement = "2" Then
            ' Gestion titre affiché
            If ClientEnCours IsNot Nothing Then
                ' The trailing space plus the leading space of " >> " gives two spaces before the
                ' first separator.
                lblClient.Text = ClientEnCours.Nom & " " & ClientEnCours.Prenom & " "
            Else
                lblClient.Text = " Client non défini "
            End If
            If EtudeCourante Is Nothing Then
                lblClient.Text &= " >> " & chaineDeRemplacement
            Else
                If Not String.IsNullOrEmpty(EtudeCourante.Libelle) Then
                    ' DateEtude.ToString uses the default format of the current culture.
                    lblClient.Text &= " >> " & EtudeCourante.DateEtude.ToString & " >> " & EtudeCourante.Libelle & " >> " & chaineDeRemplacement
                Else
                    lblClient.Text &= " >> " & EtudeCourante.DateEtude.ToString & " >> " & chaineDeRemplacement
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the navigation to its fixed entries. It empties the screens panel, restarts
    ''' _listeEcrans, retags and recolours the fixed labels, and rewires their clicks. Each tag has
    ''' the form "name-caption-number". With avecChoixScenario True it also resets the visited
    ''' screens and adds only the scenario choice and Quitter.
    ''' </summary>
    Public Sub InitMenu(ByVal avecChoixScenario As Boolean)
        Try
            ' Zero height and Clear drop every dynamic label left by a previous ChargeMenu,
            ' Quitter included, so the panel is rebuilt from scratch.
            pnlEcrans.Height = 0
            Dim controlesDynamiques As New List(Of Control)
            For Each controle As Control In pnlEcrans.Controls
                If controle IsNot lblQuitter AndAlso controle IsNot pbQuitter Then
                    controlesDynamiques.Add(controle)
                End If
            Next
            pnlEcrans.Controls.Clear()
            For Each controle As Control In controlesDynamiques
                controle.Dispose()
            Next
            _listeEcrans = New ArrayList
            'initialisation des tag pris en compte de la bdd
            lblPreparer.Tag = "lblPreparer" & "-" & "Préparation Etude" & "-0"
 lblrechercheclient.Tag = "lblrechercheclient" & "-" & "Recherche Client" & "-1"
            lblcreationclient.Tag = "lblcreationclient" & "-" & "Dossier > Création d'un nouveau client" & "-3"
            lblSignaletique.Tag = "lblSignaletique" & "-" & "Dossier > " & lblSignaletique.Text & "-3"

            ' The preliminary questionnaire is hidden for an ERE flash study and for the listed
            ' tool codes. Otherwise its tag comes from the first screen scenario of the current
            ' tool whose type is QuestionnairePreliminaire; if none is found, the tag keeps its
            ' earlier value.
            If EtudeFlashCourante = "ERE" OrElse CodeOutilEnCours = "Dordabex7" OrElse CodeOutilEnCours = "Dordabex4" Then
                lblQuestionPreliminaire.Visible = False
            Else
                lblQuestionPreliminaire.Visible = True
                For Each objet In monLogiciel
                    ' The AndAlso order means the cast to Scenario runs only on screens of the
                    ' current tool. If that object is not a Scenario, or not an EcranDordabexClient
                    ' for the next line, the exception is caught and logged, and the menu is left
                    ' half-built.
                    If objet.Type = "Ecran" AndAlso objet.CodeSousScenario = Communs.CodeOutilEnCours AndAlso CType(objet, Scenario).TypeScenario = Scenario.eTypeScenario.SolEcranPreliminaire Then
                        lblQuestionPreliminaire.Tag = "ECR" & "_" & CType(objet, EcranDordabexClient).CodeScenario & "-" & "Dossier > Données Complémentaires" & "-4"
                        Exit For
                    End If
                Next

            End If
            lblChoixScenario.Tag = "lblChoixScenario" & "-" & "Sélection d'une simulation" & "-5"
            lblrechercheclient.BackColor = CouleurOutil
            lblcreationclient.BackColor = CouleurOutil
            lblSignaletique.BackColor = CouleurOutil
            lblQuestionPreliminaire.BackColor = CouleurOutil
            lblChoixScenario.BackColor = CouleurOutil
            lblPreparer.BackColor = CouleurOutil
            lblcreationclient.BackColor = CouleurOutil
            lblfiche.BackColor = CouleurOutil
            lblGestionClient.BackColor = CouleurOutil
            lblchoisirclient.BackColor = CouleurOutil
            lbltitreZone.BackColor = CouleurOutil
            ' Controls.Add on a control that pnlMenu already owns leaves it where it is, so
            ' repeated InitMenu calls do not duplicate these labels.
            pnlMenu.Controls.Add(lblChoixScenario)
            pnlMenu.Controls.Add(lblrechercheclient)
            pnlMenu.Controls.Add(lblcreationclient)
            pnlMenu.Controls.Add(lblSignaletique)
            pnlMenu.Controls.Add(lblQuestionPreliminaire)
            pnlMenu.Controls.Add(lblcreationclient)
            pnlMenu.Controls.Add(lblfiche)
            pnlMenu.Controls.Add(lblGestionClient)
            pnlMenu.Controls.Add(lblchoisirclient)
            pnlMenu.Controls.Add(lbltitreZone)


            'les écrans actifs que l'on garde dans cette liste
            _listeEcrans.Add(lblPreparer)
            _listeEcrans.Add(lblrechercheclient)
            _listeEcrans.Add(lblcreationclient)
            _listeEcrans.Add(lblSignaletique)
            _listeEcrans.Add(lblQuestionPreliminaire)
            _listeEcrans.Add(lblChoixScenario)

            ' Removing each handler before adding it keeps exactly one Menu_Click subscription per
            ' label, since RemoveHandler on a handler that is not attached does nothing. Without
            ' it, every InitMenu call would stack another handler, and one click would run
            ' Menu_Click several times.
            RemoveHandler lblPreparer.Click, AddressOf Menu_Click
            RemoveHandler lblrechercheclient.Click, AddressOf Menu_Click
            RemoveHandler lblcreationclient.Click, AddressOf Menu_Click
            RemoveHandler lblSignaletique.Click, AddressOf Menu_Click
            RemoveHandler lblQuestionPreliminaire.Click, AddressOf Menu_Click
            RemoveHandler lblQuitter.Click, AddressOf Menu_Click

            AddHandler lblPreparer.Click, AddressOf Menu_Click
            AddHandler lblrechercheclient.Click, AddressOf Menu_Click
            AddHandler lblcreationclient.Click, AddressOf Menu_Click
            AddHandler lblSignaletique.Click, AddressOf Menu_Click
            AddHandler lblQuestionPreliminaire.Click, AddressOf Menu_Click
            AddHandler lblQuitter.Click, AddressOf Menu_Click

            If avecChoixScenario Then
                ' Cas de l'affichage initial : on a une seule étude / client
                ' Si déjà une étude chargée, on force un rechargement des menus ( cas du changement d'outil.
                ' On ajoute le menu choix des scénarios
                If _listeEcrans.Contains(lblQuitter) Then
                    SupprimerMenuQuitter()
                End If

                ' The visit dictionary is created on first use. The selected study's entry is then
                ' replaced by an empty table, forgetting its visited screens; a study number of
                ' zero or less gets no entry.
                If Lecteur.ecranAvisiter Is Nothing Then
                    Lecteur.ecranAvisiter = New Dictionary(Of Integer, Hashtable)
                End If
                If EtudeSelectionnee > 0 Then
                    Lecteur.ecranAvisiter(EtudeSelectionnee) = New Hashtable
                End If
                lblChoixScenario.Text = "Sélection d'une simulation"

                ' Quitter is placed at the top of the empty panel with number 7, which is the six
                ' fixed entries plus one.
                pnlEcrans.Height = 0
                lblChoixScenario.Cursor = Cursors.Hand
                RemoveHandler lblChoixScenario.Click, AddressOf Menu_Click
                AddHandler lblChoixScenario.Click, AddressOf Menu_Click
                AjouterMenuQuitter(pnlEcrans.Height, 7)
            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so callers carry on with whatever part of the
            ' menu was built.
            LoggingManager.LogException(ex, "frmPrincipale.InitMenu")
        End Try
    End Sub

    ''' <summary>
    ''' A reload is needed only when a study has been started and a screen has been changed.
    ''' </summary>
    Private Function RechargementMenuNecessaire() As Boolean
        Return (EtudeDemarree AndAlso ecranModifie)
    End Function

    ''' <summary>
    ''' A modified screen marks the selected study's calculation as stale. The flag is then cleared,
    ''' and the menu is rebuilt with recalculMenu True so that InitMenu(False) resets the fixed part
    ''' first.
    ''' </summary>
    Private Sub RechargerMenu(ByVal CodeEtude As Integer, Optional ByVal Nom As String = "", Optional ByVal aVisiter As Hashtable = Nothing)
        If ecranModifie Then
            calculok(EtudeSelectionnee) = False
        End If
        ecranModifie = False
        ChargeMenu(CodeEtude, Nom, aVisiter, True, False)
    End Sub

    ''' <summary>
    ''' Builds the study-specific section under the fixed entries. It may first switch to the parent
    ''' study, then drops Quitter, resets visits and relabels. It then adds the data, calculation,
    ''' synthesis and optimisation or result items, and finally Quitter. When an optimisation study
    ''' is given, it calls itself once with 0 to append that study's items and then restores the
    ''' earlier selection.
    ''' </summary>
    Public Sub ChargeMenu(ByVal codeEtudeOptimisationEnCours As Integer, Optional ByVal Nom As String = "", Optional ByVal aVisiter As Hashtable = Nothing, Optional ByVal recalculMenu As Boolean = False, Optional ByVal estOptimisation As Boolean = False)

        'par défaut on ne charge pas la liste des écrans chargées
        Dim makerEcransChargees As Boolean = False

        Try

            Dim etudeSelectionneeMemoire As Integer

            Dim codeScenario As String ' Le scenario actif sur lequel on affiche le menu

            ' Kept so the original selection can be restored after the optimisation pass switches
            ' studies.
            etudeSelectionneeMemoire = EtudeSelectionnee


            ' For an optimisation in progress, the parent study saved by an earlier pass becomes
            ' current again, so the first part of the menu describes the parent.
            If codeEtudeOptimisationEnCours > 0 Then
                InitialiserEtude(EtudeSelectionneeParente, EtudeSelectionneeParenteLibelle)
            End If

            ' On enlève le dernier menu "quitter"
            If _listeEcrans.Contains(lblQuitter) Then
                SupprimerMenuQuitter()
            End If

            ' Relies on ecranAvisiter already existing, which InitMenu(True) ensures. Otherwise
            ' the NullReferenceException is logged by the Catch.
            Lecteur.ecranAvisiter(EtudeSelectionnee) = New Hashtable

            If estOptimisation Then
                ' On the optimisation pass, the Optimisations label added by the parent pass is
                ' found by its Name and renamed to Nom.
                If pnlEcrans.Controls.ContainsKey("lblChoixOptimisation-Optimisations") Then _
                    pnlEcrans.Controls("lblChoixOptimisation-Optimisations").Text = Nom
            Else
                If codeEtudeOptimisationEnCours = 0 Then
                    lblChoixScenario.Text = Nom
                End If
            End If

            If recalculMenu Then
                InitMenu(False)
            End If

            ' After InitMenu, _listeEcrans holds six entries, so this starts at 7.
            Dim numeroMenu = _listeEcrans.Count + 1

            ' Study items are appended below whatever the panel already holds, which is 0 right
            ' after InitMenu.
            Dim y = pnlEcrans.Height

            lblChoixScenario.Cursor = Cursors.Default
            RemoveHandler lblChoixScenario.Click, AddressOf Menu_Click
            ' This scenario code selects which screens, simulations and editions are listed below.
            codeScenario = CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ObjetGraphique).CodeScenario

            'Le menu "Données Permanentes" est ajouté seulement si des ecrans existent
            'Le menu "Données annuelles" est ajouté seulement si des ecrans existent
            'Le menu Synthèse est ajouté seulement si le scénario concernée en dispose

            Dim libelleDonnnees As String = "- Données Permanentes"
            Dim libelleAnnuelles As String = "- Données Annuelles"
            Dim libelleCalcul As String = String.Empty
            Dim libelleSynthese As String = String.Empty
            Dim libelleSynthese2 As String = String.Empty

            ' The first matching note decides the labels. An empty label means the item is not
            ' added. "AUCUN" leaves both empty. "STANDARD" under any other tool code, or any
            ' unlisted note, gets "Lancer les calculs" and "- Tableau de synthèse". StartsWith
            ' lets both "RETRAITE EXPRESS" notes, phase 2 included, share one branch.
            If Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                libelleCalcul = "Lancer le Diagnostic"
                libelleSynthese = String.Empty
            ElseIf (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC RETRAITE") Then
                libelleCalcul = "Lancer les calculs"
                libelleSynthese = "- Votre carrière"
                libelleSynthese2 = "- Synthèse"
            ElseIf (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "OPTIMISATION RETRAITE") Then
                libelleCalcul = "Préparer la synthèse"
                libelleSynthese = "- Synthèse"
            ElseIf (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "RELEVES") Then
                libelleCalcul = "Autres études"
                libelleSynthese = String.Empty
                libelleSynthese2 = String.Empty
            ElseIf (((Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "STANDARD") AndAlso (CodeOutilEnCours = "Dordabex2" OrElse CodeOutilEnCours = "Dordabex7" OrElse CodeOutilEnCours = "Dordabex4"))) Then
                libelleCalcul = "Lancer les calculs"
            ElseIf (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "RVC") Then
                libelleCalcul = "Lancer les calculs"
            ElseIf Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper.StartsWith("RETRAITE EXPRESS") Then
                libelleCalcul = "Lancer les calculs"
                libelleSynthese = "- Synthèse"
            ElseIf (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper <> "AUCUN") Then
                libelleCalcul = "Lancer les calculs"
                libelleSynthese = "- Tableau de synthèse"
            End If


            ' The header is added before its screens. If CreerListeEcran returns False,
            ' SupprimerMenuPrecedent removes the last control and steps y back, which relies on
            ' the header still being the last control. For example, starting at y = 0, the header
            ' sits at 0 and y becomes 20; with no screens, y returns to 0.
            AjoutMenu(y, libelleDonnnees, "lblDonneesPermanentes-Données Permanentes", numeroMenu + 1, 2, False)
            'détermine la hauteur du panneau et remplit le panneau
            y = y + 20
            If Not CreerListeEcran(y, codeScenario, Scenario.eTypeScenario.SolEcranPermanent, aVisiter, makerEcransChargees) Then
                SupprimerMenuPrecedent(y)
            End If

            AjoutMenu(y, libelleAnnuelles, "lblDonneesAnnuelles-Données Annuelles", numeroMenu + 1, 2, False)
            'détermine la hauteur du panneau et remplit le panneau
            y = y + 20
            If Not CreerListeEcran(y, codeScenario, Scenario.eTypeScenario.SolEcranAnnuel, aVisiter, makerEcransChargees) Then
                SupprimerMenuPrecedent(y)
            End If

            If Not String.IsNullOrEmpty(libelleCalcul) Then
                ' Level 1 draws the calculation entry in bold at x = 15, above the indented
                ' level-2 items.
                AjoutMenu(y, libelleCalcul, "lblCalcul-Lancer les calculs", numeroMenu + 1, 1, True)
                'détermine la hauteur du panneau
                y = y + 20
            End If

            ' This test needs an exact "RETRAITE EXPRESS", unlike the StartsWith above, so the
            ' phase 2 note does not get the pension synthesis entry. The entry is also skipped
            ' when the calculator reports the client as too old or too young.
            If (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC RETRAITE") OrElse (Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper = "RETRAITE EXPRESS") Then

                If Not (ZendaTro.Dordabex.FonctionsRetraite.EstOuSeraVieux(monCalculateur) OrElse ZendaTro.Dordabex.FonctionsRetraite.EstTropJeune(monCalculateur, False)) Then
                    AjoutMenu(y, "- Synthèse des pensions", "lblSynthesePensionsRetraites-Synthèse des pensions", numeroMenu + 1, 2, True)
                    y = y + 20
                End If
            End If

            If Not String.IsNullOrEmpty(libelleSynthese) Then
                AjoutMenu(y, libelleSynthese, "lblSynthese-Tableau de synthèse", numeroMenu + 1, 2, True)
                'détermine la hauteur du panneau
                y = y + 20
            End If
            If Not String.IsNullOrEmpty(libelleSynthese2) Then
                ' The displayed text is libelleSynthese2, while the name and tag say "Droits à
                ' retraite".
                AjoutMenu(y, libelleSynthese2, "lblSynthese2-Droits à retraite", numeroMenu + 1, 2, True)
                'détermine la hauteur du panneau
                y = y + 20
            End If

            'Affiche le menu Optimisations
            Dim CodeFiche As String = String.Empty
            ' The first simulation of this scenario provides CodeFiches. A non-empty value shows
            ' an Optimisations entry instead of Results.
            For Each objet In monLogiciel
                If objet.Type = "Simulation" AndAlso objet.CodeSousScenario = codeScenario Then
                    CodeFiche = objet.CodeFiches
                    Exit For
                End If
            Next
            If Not String.IsNullOrEmpty(CodeFiche) Then
                'Sauvegarde de l'etude et son libelle parent
                EtudeSelectionneeParente = EtudeSelectionnee
                EtudeSelectionneeParenteLibelle = EtudeSelectionneeLibelle

                'Image de Choix de type scénario
                Dim pbOptimisation = New PictureBox
                ' The picture box copies the scenario-choice image and its name.
                pbOptimisation.Name = pbChoixScenario.Name
                pbOptimisation.Image = pbChoixScenario.Image
                pbOptimisation.Size = pbChoixScenario.Size
                pbOptimisation.Location = New System.Drawing.Point(0, y + 2)
                pnlEcrans.Controls.Add(pbOptimisation)

                'Label de Choix de menu optimisation
                Dim _label = New Label
                ' This fixed name is the key used to find and rename the label on the optimisation
                ' pass.
                _label.Name = "lblChoixOptimisation-Optimisations"
                _label.BackColor = lblChoixScenario.BackColor
                _label.ForeColor = lblChoixScenario.ForeColor
                _label.Font = New Font(lblChoixScenario.Font, FontStyle.Bold)
                _label.Height = lblChoixScenario.Height
                _label.Width = lblChoixScenario.Width
                _label.Text = "Optimisations"
                ' Unlike AjoutMenu, this tag has no study number: "name-count".
                _label.Tag = "lblChoixOptimisation-Optimisations" & "-" & _listeEcrans.Count
                _label.Location = New System.Drawing.Point(lblChoixScenario.Location.X, y + 2)
                pnlEcrans.Controls.Add(_label)
                _label.Cursor = Cursors.Hand
                RemoveHandler _label.Click, AddressOf Menu_Click
                AddHandler _label.Click, AddressOf Menu_Click
                _listeEcrans.Add(_label)

                numeroMenu = numeroMenu + 1

                ' Décalage du numero de menus

                y = y + 27
            Else
                ' test si on dispose d'écrans résultats 
                If Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper <> "RELEVES" Then
                    Dim libelleResultat As String = "- Résultats"
                    For Each etud In monLogiciel
                        ' Only the first matching editions scenario adds an entry. y still
                        ' advances by 20 when none is found, which leaves an empty row.
                        If etud.Type = "Editions" AndAlso etud.NoteInterne = "EDITIONS" AndAlso CType(etud, Scenario).TypeScenario = Scenario.eTypeScenario.SolEcranRapports AndAlso etud.CodeSousScenario = codeScenario Then

                            AjoutMenu(y, libelleResultat, "RES_" & CType(etud, EcranDordabexClient).CodeScenario & "-Résultats de la Simulation", numeroMenu + 1, 2, True)
                            Exit For
                        End If
                    Next
                    'détermine la hauteur du panneau
                    y = y + 20
                End If
            End If

            ' Provisional height; AjouterMenuQuitter then sets it to y + 27.
            pnlEcrans.Height = y + 20

            AjouterMenuQuitter(y, numeroMenu)

            ' Traitement des optimisations dans la navigation : on recharge le menu associé à l'étude
            ' d'optimisation, Sauf cas ou on revient sur le choix du type de scenario

            If codeEtudeOptimisationEnCours > 0 Then

                Dim libelleSauvegarde = Nom
                InitialiserEtude(codeEtudeOptimisationEnCours, Nom)
                ChargeMenu(0, Nom, Lecteur.ecranAvisiter(EtudeSelectionnee), False, True)
                InitialiserEtude(etudeSelectionneeMemoire, libelleSauvegarde)
            End If


        Catch ex As Exception
            LoggingManager.LogException(ex, "frmPrincipale.ChargeMenu")
        End Try

    End Sub

    ''' <summary>
    ''' Places Quitter at y and numbers its tag nbMenu + 5. Height becomes y + 22 and then 5 more,
    ''' so y + 27, which is exactly what SupprimerMenuQuitter subtracts.
    ''' </summary>
    Private Sub AjouterMenuQuitter(ByVal y As Integer, ByVal nbMenu As Integer)
        'ajout du menu quitter

        lblQuitter.BackColor = CouleurOutil

        lblQuitter.Tag = "lblQuitter" & "-" & "Quitter" & "-" & (nbMenu + 5).ToString
        lblQuitter.Location = New System.Drawing.Point(15, y)

        pbQuitter.Location = New System.Drawing.Point(0, y)
        pnlEcrans.Height = y + 22
        pnlEcrans.Controls.Add(lblQuitter)
        pnlEcrans.Controls.Add(pbQuitter)
        _listeEcrans.Add(lblQuitter)
        pnlEcrans.Height = pnlEcrans.Height + 5

        pnlEcrans.Visible = True
    End Sub

    ''' <summary>
    ''' Subtracts 27 whether or not Quitter is present, so callers check _listeEcrans.Contains
    ''' first.
    ''' </summary>
    Private Sub SupprimerMenuQuitter()
        pnlEcrans.Height -= 27
        pnlEcrans.Controls.Remove(lblQuitter)
        pnlEcrans.Controls.Remove(pbQuitter)
        _listeEcrans.Remove(lblQuitter)
    End Sub


    ''' <summary>
    ''' y is ByRef so the caller's position moves back one 20-pixel row along with the removed
    ''' control.
    ''' </summary>
    Private Sub SupprimerMenuPrecedent(ByRef y As Integer)
        y = y - 20
        pnlEcrans.Controls.RemoveAt(pnlEcrans.Controls.Count - 1)
        _listeEcrans.RemoveAt(_listeEcrans.Count - 1)
    End Sub

    ''' <summary>
    ''' Levels 1, 2 and 3 place the label at x = 15, 22 and 42; any other level leaves the default
    ''' font and location (0, 0). The tag is name, the count of _listeEcrans before the add, and the
    ''' study number. For example, the name "lblCalcul-Lancer les calculs" with 9 entries and study
    ''' 12 gives "lblCalcul-Lancer les calculs-9-12".
    ''' </summary>
    Private Function AjoutMenu(ByVal y As Integer, ByVal Texte As String, ByVal name As String, ByVal numero As Integer, ByVal MenuNiveau As Integer, ByVal MenuClick As Boolean) As Label
        ' Le label est retourné, modifié si l'on veut, puis ajouté à la liste des écrans

        Dim Label As New Label

        ' Début du bloc modifiable

        Select Case MenuNiveau
            Case 1
                Label.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Label.Location = New System.Drawing.Point(15, y)
            Case 2
                Label.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Label.Location = New System.Drawing.Point(22, y)
            Case 3
                Label.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Label.Location = New System.Drawing.Point(42, y)
        End Select

        Label.ForeColor = Color.White
        Label.BackColor = CouleurOutil
        Label.Name = name
        Label.Tag = name & "-" & _listeEcrans.Count.ToString & "-" & EtudeSelectionnee
        Label.Size = New System.Drawing.Size(186, 23)
        Label.TabIndex = 20
        Label.Text = Texte
        Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' A label with empty text is never made clickable, whatever MenuClick says.
        ActiverMenu(Label, If(String.IsNullOrEmpty(Texte), False, MenuClick))
        ' A la fin, on sauvegarde le label dans la liste des écrans
        _listeEcrans.Add(Label)
        ' Each label goes both into _listeEcrans and onto the panel, so SupprimerMenuPrecedent can
        ' remove the last one from both.
        pnlEcrans.Controls.Add(Label)

        ' Retourne le label créé
        Return Label

    End Function

End Class
