Imports DevExpress.XtraCharts
Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs
Imports Dordabex.FeuillesVolantes
Imports System.ComponentModel
Imports System.Threading

Partial Public Class frmPrincipale
    Inherits Form

#Region "Déclaration des variables"

#Region "Membres des modules"


#Region "Chargement Logiciel"
#End Region

#End Region
    '---------------------------------------------------------
    Private _Fermer As Boolean = False
    Private AffichageInfo As Boolean = False
    '---------------------------------------------------------
    Private _initialiserDonneesAffichageRelevesCarrieres As Boolean = True

#End Region

#Region "Constructeurs"
    ''' <summary>
    ''' The arguments are kept before InitializeComponent because Load reads them: index 1 is the
    ''' screen to show in generator mode and index 4 the flash study, so the array must never be
    ''' Nothing.
    ''' </summary>
    Public Sub New(CmdArgs As String())
        MyBase.New()
        _cmdArgs = CmdArgs
        '
        ' Cet appel est requis par le Concepteur Windows Form.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' _Fermer starts False, so an activation closes nothing unless it has become True first; then
    ''' Application.Exit ends the whole message loop, not only this form.
    ''' </summary>
    Private Sub frmPrincipale_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        If _Fermer Then
            Application.Exit()
        End If
    End Sub


#End Region

#Region "Fonctions Module"

    '---------------------------------------------------------------------------------------
    ' Méthode       : ChargementLogiciel
    ' Description   : Chargement en dernière étape de la calculette pour les recherches client inutiles à l'affichage 
    '               : de la fenêtre de choix client sous Officer.
    '---------------------------------------------------------------------------------------
    Private _threadChargement As Thread
    Private _tps4Fixe As New ManualResetEvent(False)

    Private avecGestionConditionAffEcran As Boolean = False

    ''' <summary>
    ''' Runs on the thread _threadChargement, which Load starts only in the normal path. It times ChargeDonnees and, in
    ''' developer mode, shows a one-off summary of the startup intervals stored in the shared tps
    ''' fields. Any exception is logged and swallowed, so a loading failure never ends the thread
    ''' with an unhandled error.
    ''' </summary>
    Private Sub ChargementLogiciel()
        Try

            ' These two stamps surround only the calculator loading, so that duration is reported
            ' apart from the startup stages.
            Dim dateDebutChargementOnyx As DateTime = Now
            Communs.monCalculateur.ChargeDonnees()
            Dim dateFinChargementOnyx As DateTime = Now
            ' AffichageInfo is set before showing the box, so the message appears at most once per
            ' form instance even if loading runs again.
            If VariablesConstantesOnyx.ModeDeveloppementOnyx AndAlso Not AffichageInfo Then
                AffichageInfo = True
                _tps4Fixe.WaitOne()
                ' Total adds only the three shown intervals: with Début 2s, ChargeLogiciel 3s and
                ' Fin 1s it reads 6s, and neither the time between tps3 and tps31 nor the
                ' calculator time is included.
                MessageBox.Show("Imformation sur le temps de chargement " & Chr(13) & Chr(13) & "Début " _
                                & CStr((Communs.tps2 - Communs.tpsDebut).TotalSeconds) & "s " & Chr(13) _
                                & "ChargeLogiciel " & CStr((Communs.tps3 - Communs.tps2).TotalSeconds) & "s " & Chr(13) _
                                & "Fin " & CStr((Communs.tps4 - Communs.tps31).TotalSeconds) & "s " & Chr(13) & Chr(13) _
                                & "Total " & CStr(((Communs.tps2 - Communs.tpsDebut) + (Communs.tps3 - Communs.tps2) + (Communs.tps4 - Communs.tps31)).TotalSeconds) & "s " & Chr(13) & Chr(13) _
                                & "Calculateur " & CStr((dateFinChargementOnyx - dateDebutChargementOnyx).TotalSeconds) & "s " & Chr(13), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "ChargementLogiciel", CType(0, LoggingManager.eTypeLogApplication))
        End Try

    End Sub

#End Region

#Region "Gestion Evenement Ecran"

    Public ReadOnly Property CmdArgs() As String()
        Get
            Return _cmdArgs
        End Get
    End Property

    Public ReadOnly Property ListeEcrans() As ArrayList
        Get
            Return _listeEcrans
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: register the form globally, prepare the loading thread, set colours and
    ''' titles, then either open a single screen for the generator and return, or build the menu,
    ''' start the background load, open client search and hide the loading window.
    ''' </summary>
    Private Sub frmPrincipale_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Color.White
        ' Lets the white background paint before the slower setup below runs.
        Application.DoEvents()

        ' Published first so code reached from the steps below can already find the main window.
        FenetrePrincipale = Me
        Try
            tps1 = Now
            FenetreChargement.Texte = "Finalisation du chargement..."
            ' The thread is only created here; it is started later in the normal path, so in
            ' generator mode this method never loads the calculator data.
            _threadChargement = New Thread(AddressOf ChargementLogiciel)
            ' Communs.calculOK permet de controler que quand on quitte une page 
            'on ne doit faire aucun calcul qui peut le reconstituer.

            pnlMenu.BackColor = CouleurOutil
            lblClient.ForeColor = CouleurOutil
            lblsociete.ForeColor = CouleurOutil
            lbltitreZone.Text = NomLogicielEnCours
            lblNomLogiciel.Text = NomLogicielEnCours

            ' Title combines the tool name, the version from settings and the version held by the
            ' shared parameters object.
            Me.Text = NomLogicielEnCours & " " & My.Settings.Version & " (" & DorvoTor.objParametresDordabex.VersionWelvovo & ")"
            lblVersionBuild.Text = String.Format("v{0}", Version_Dordabexn)

            ' Generator mode needs at least two arguments, argument 1 being the screen name. A
            ' fixed placeholder client is created, the menu is locked, the screen is read into
            ' UcQuestions1 and shown, and the method returns before the menu, the loading thread
            ' and client search.
            If TypeLogiciel = ETypeLogiciel.AffichageEcranDepuisGenerateur Then
                Dim Ecran As String
                If _cmdArgs.Length > 1 Then
                    Ecran = _cmdArgs(1)
                    ClientEnCours = New Client("", "Bombarde", "Générateur", "M.", "", "", "", "", _
                                               CDate("01/01/1950"), "", "", "", "", "", "", "", _
                                               Now, "ONYX", Now, "ONYX", False, Nothing, "", _
                                               CDate("01/01/2000"), True, Nothing, "", Nothing)

                Else
                    ZendaTro.Communs.MessageBoxONYX("Impossible de charger l'écran", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                pnlMenu.Enabled = False
                EcranEnCours = Ecran
                Lecteur.LireScenario(Ecran, UcQuestions1, False)
                ChargeFenetre(eFenetre.Question)
                Exit Sub
            End If

            lblsociete.Text = DorvoTor.UtilisateurCourant.Cabinet & " > " & DorvoTor.UtilisateurCourant.Prenom & " " & DorvoTor.UtilisateurCourant.Nom

            ' The flash study is optional and read only when at least five arguments are given;
            ' upper-casing makes later comparisons case-insensitive.
            If _cmdArgs.Length > 4 Then EtudeFlashCourante = _cmdArgs(4).ToUpper()

            ' Maps a study code to whether its calculations are current; DemarrerEtude fills the
            ' entry for the selected study.
            calculok = New Generic.Dictionary(Of Integer, Boolean)

            InitMenu(True)
            InitFenetre()
            Try
                ' Below-normal priority keeps the interface responsive, and a background thread
                ' does not keep the process alive once the forms close.
                _threadChargement.Priority = ThreadPriority.BelowNormal
                _threadChargement.IsBackground = True
                _threadChargement.Start()
            Catch ex As Exception
            End Try

            ' Simulates a click on the search label so client search is the first screen shown.
            Menu_Click(lblrechercheclient, Nothing)
            FenetreChargement.Texte = "Chargement terminé"
            ' tps4 is the end point of the Fin interval shown in the developer timing message.
            tps4 = Now
            _tps4Fixe.Set()
            FenetreChargement.Hide()

        Catch ex As Exception
            ' On failure the loading window is hidden anyway so it does not remain over the main
            ' form.
            FenetreChargement.Hide()
            _tps4Fixe.Set()
            Application.DoEvents()
            LoggingManager.LogException(ex, "frmPrincipale.load", CType(0, LoggingManager.eTypeLogApplication))
        End Try
    End Sub

#End Region

#Region "Chargement zone Résultats"

    '---------------------------------------------------------------------------------------
    ' Méthode       : ChargeFenetre
    ' Description   : Chargement dans la zone de résultats de la feuille réactif
    ' Parametre     : Fenetre, la fenêtre à charger (c.f. eFenetre)
    '---------------------------------------------------------------------------------------
    Public Sub ChargeFenetre(ByVal Fenetre As eFenetre)
        ' Every switch first calls InitFenetre, then makes one control visible; the Finally block
        ' restores layout and cursor even when a screen throws. A value not listed in the Select
        ' still runs InitFenetre but shows nothing.
        Me.Cursor = Cursors.WaitCursor
        Me.SuspendLayout()
        Try
            InitFenetre()
            bsuivant.Enabled = True
            Select Case Fenetre
                Case eFenetre.RechercheClient
                    UcRecherche1.Visible = True
                    ' The search control receives the current EcranEnCours, which is left
                    ' unchanged for this case.
                    UcRecherche1.charge(EcranEnCours)
                Case eFenetre.FicheClient
                    UcFicheClient1.Visible = True
                Case eFenetre.FicheClientCreation
                    ' Unlike FicheClient, creation forces EcranEnCours so the record screen is
                    ' treated as the current screen.
                    EcranEnCours = "FicheClient"
                    UcFicheClient1.Visible = True
                Case eFenetre.ChoixEtude
                    UcChoixEtude1.AffichageListeEtude(False)
                    UcChoixEtude1.Visible = True
                Case eFenetre.ChoixOptimisation
                    UcChoixEtude2.AffichageListeEtude(True)
                    UcChoixEtude2.Visible = True
                Case eFenetre.Calcul
                    EcranEnCours = "Calculs"
                    UcCalcul1.MAJinfos()
                    bsuivant.Enabled = False
                    UcCalcul1.Visible = True
                Case eFenetre.Synthese
                    EcranEnCours = "Synthese"
                    UcSynthese1.Visible = True
                Case eFenetre.Synthese2
                    EcranEnCours = "Synthese2"
                    UcSynthese1.Visible = True
                Case eFenetre.SyntheseAP
                    EcranEnCours = "SyntheseAP"
                    ' The first tab is selected each time, so the synthesis never reopens on the
                    ' tab used before.
                    ucSyntheseGraphAP1.uTabCtlGraphiquesAP.SelectedTabPage = ucSyntheseGraphAP1.uTabCtlGraphiquesAP.TabPages(0)
                    ucSyntheseGraphAP1.Visible = True
                Case eFenetre.SyntheseCS
                    EcranEnCours = "SyntheseCS"
                    UcSyntheseCS1.xtraTabCtrlCS.SelectedTabPage = UcSyntheseCS1.xtraTabCtrlCS.TabPages(0)
                    ' The selected study's internal note decides the phase: exactly "CHOIX DU
                    ' STATUT", in any case, gives phase 1, and any other note gives phase 2, which
                    ' shifts the CS charts.
                    If CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() = "CHOIX DU STATUT" Then
                        AffecterPhaseChoixDuStatut(1)
                    Else
                        AffecterPhaseChoixDuStatut(2)
                    End If

                    UcSyntheseCS1.Visible = True
                Case eFenetre.SyntheseRetExp
                    EcranEnCours = "SyntheseRetExp"
                    ucSyntheseRetExp1.xtraTabCtrlRetExp.SelectedTabPage = ucSyntheseRetExp1.xtraTabCtrlRetExp.TabPages(0)
                    ucSyntheseRetExp1.Visible = True
                Case eFenetre.SynthesePensionsRetraite
                    EcranEnCours = "SynthesePensionsRetraite"
                    ucSynthesePensionsRetraite1.Visible = True
                Case eFenetre.DebutOptimisation
                    ' The question screen is cleared and shown before DemarrerEtude, because
                    ' DemarrerEtude ends by advancing to the first screen.
                    UcQuestions1.VideEcran()
                    UcQuestions1.Visible = True
                    DemarrerEtude(True)
                Case eFenetre.DebutEtude
                    UcQuestions1.VideEcran()
                    UcQuestions1.Visible = True
                    DemarrerEtude(False)
                Case eFenetre.Rapports
                    EcranEnCours = "Rapports"
                    UcRapports1.typerapport = ucRapports.eTypeRapports.editions
                    UcRapports1.Visible = True
                    pnlEcrans.Visible = True
                    ' Next stays enabled when the study note is "FUSION", or when the selected
                    ' object's note is "STANDARD" and the tool code matches; for example
                    ' "STANDARD" under another tool code disables it.
                    If CType(Lecteur.RetourneEtude(EtudeSelectionnee, 0, Nothing), ZendaTro.ObjetGraphique).NoteInterne.ToUpper() <> "FUSION" Then
                        If Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper() <> "STANDARD" OrElse CodeOutilEnCours <> "Dordabex2" Then
                            bsuivant.Enabled = False
                        End If
                    End If
                Case eFenetre.Tableaux
                    EcranEnCours = "Tableaux"
                    UcTableaux1.Visible = True
                    pnlEcrans.Visible = True
                Case eFenetre.Question
                    UcQuestions1.Visible = True

                Case eFenetre.Preparation
                    ' Existing report controls are removed before the preparation list is rebuilt,
                    ' so repeated visits do not stack entries.
                    UcRapports1.panelRapports.Controls.Clear()
                    UcRapports1.typerapport = ucRapports.eTypeRapports.preparation
                    UcRapports1.creelisteRapports(True)
                    UcRapports1.Visible = True
            End Select
        Catch ex As Exception
            LoggingManager.LogException(ex, "ChargeFenetre", CType(0, LoggingManager.eTypeLogApplication))
        Finally
            Me.ResumeLayout(True)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only the value 2 turns the flag on; 1, 0 or any other number sets all five controls to
    ''' False.
    ''' </summary>
    Public Sub AffecterPhaseChoixDuStatut(numeroPhase As Integer)
        'Le booleen GraphiquePhase2 qui influe sur l'affichage des graphique en cas de choix du statut est repercute sur toutes les synthèses de CS
        'les booleen sont affecté en fonction du numero de phase ( si la phase que l'on veux afficher est la phase 2 ==> GraphiquePhase2 = true ,
        'donc une translation au niveau des graphique sera appliqué
        UcSyntheseCS1.GraphiquePhase2 = numeroPhase = 2
        UcSyntheseCS1.UcGraphCS_Prestations5.GraphiquePhase2 = numeroPhase = 2
        UcSyntheseCS1.UcGraphCS_Prestations6.GraphiquePhase2 = numeroPhase = 2
        UcSyntheseCS1.UcGraphCS_Prestations7.GraphiquePhase2 = numeroPhase = 2
        UcSyntheseCS1.UcGraphCS_Prestations8.GraphiquePhase2 = numeroPhase = 2

    End Sub

    ''' <summary>
    ''' As with the other phase setters, only 2 gives True; ChargeFenetre does not call this one.
    ''' </summary>
    Public Sub AffecterPhaseAuditPrevoyance(numeroPhase As Integer)
        ucSyntheseGraphAP1.GraphiquePhase2 = numeroPhase = 2

    End Sub



    ''' <summary>
    ''' Affecter la différence de phase pour la synthèser retraite expresse
    ''' </summary>
    Public Sub AffecterPhaseRetraiteExpress(numeroPhase As Integer)
        ' Only the value 2 sets the shift; any other number clears it.
        ucSyntheseRetExp1.GraphiquePhase2 = numeroPhase = 2

    End Sub

    ''' <summary>
    ''' Sets the study code and label that ChargeFenetre and DemarrerEtude look up through Lecteur,
    ''' so it must run before a study is started.
    ''' </summary>
    Public Sub InitialiserEtude(ByVal codeEtude As Integer, ByVal libelleEtude As String)
        EtudeSelectionnee = codeEtude
        EtudeSelectionneeLibelle = libelleEtude
    End Sub


    ''' <summary>
    ''' For a normal study it picks or creates the Etude row, then reloads answers and careers,
    ''' marks the calculation state, stamps the month and year answers and rebuilds the menu before
    ''' advancing. For an optimisation it keeps EtudeCourante and only merges menus into the parent
    ''' study.
    ''' </summary>
    Private Sub DemarrerEtude(ByVal estOptimisation As Boolean)
        Dim Cherchercarrieres As Boolean = True

        If Not estOptimisation Then
            calculok = New Generic.Dictionary(Of Integer, Boolean)
            EditionsAtteintes = New Dictionary(Of Integer, Boolean)
            'condition ajoutée pour gérer le cas d'utilisation des flèches dans les questions
            Me.Cursor = Cursors.WaitCursor
            ' Resume case: a study already exists but is not started, so Cherchercarrieres is
            ' cleared and the answers and careers already in the calculator are kept.
            If EtudeCourante IsNot Nothing AndAlso Not EtudeDemarree Then
                TypeEtudeCourante = ETypeEtude.REPRISE
                EtudeDemarree = True
                Cherchercarrieres = False

            ElseIf (alEtudes IsNot Nothing AndAlso alEtudes.Count <> 0) OrElse (alEtudesFinies IsNot Nothing AndAlso alEtudesFinies.Count <> 0) Then

                '
                ' 18/03/2021 
                ' Problème Etude Scellée :
                ' Lorsque la première étude à été scellée (SinsterOK):
                ' - alEtudes ne contient pas l'étude scellée
                ' - alEtudesFinies non plus
                '   On est alors dans le sinon, et l'objet Etude crée ne l'est pas depuis la DB (pas de 'id' par exemple), 
                '   donc faux numéro d'étude => problème lors de création des graphiques...
                ' ---> Utilisation de toutes les études
                '
                alEtudes = Etude.ListeEtude(ClientEnCours.Code, 0, True, Nothing, Nothing, True, False, False, Nothing, CType(2, Etude.eTypeEtude), Nothing)
                ' The list is reread from the database, so the first listed study is resumed
                ' rather than an in-memory copy.
                If alEtudes.Count > 0 Then
                    TypeEtudeCourante = ETypeEtude.REPRISE
                    EtudeCourante = CType(alEtudes(0), Etude)
                    EtudeDemarree = True
                Else
                    ' No study found: a new one is inserted with number 0 and marked CLASSIQUE.
                    Dim nouvelleEtude As New Etude(ClientEnCours.Code, 0, DateTime.Now, "",
                                           DorvoTor.UtilisateurCourant.Login, "", True, True, 0, 0, "", Nothing, CType(2, Etude.eTypeEtude), "")
                    nouvelleEtude.Insert()
                    TypeEtudeCourante = ETypeEtude.CLASSIQUE
                    EtudeCourante = nouvelleEtude
                    EtudeDemarree = True
                    alEtudes.Add(nouvelleEtude)
                End If
            Else
                ' No studies in memory: if the reread list is empty a row is inserted; otherwise a
                ' new object reuses the first study's Numero and is saved with Update instead of
                ' Insert. Both end as NOUVELLE.
                alEtudes = Etude.ListeEtude(ClientEnCours.Code, 0, True, Nothing, Nothing, True, False, False, Nothing, CType(2, Etude.eTypeEtude), Nothing)
                Dim nouvelleEtude As Etude
                If alEtudes IsNot Nothing AndAlso alEtudes.Count = 0 Then
                    nouvelleEtude = New Etude(ClientEnCours.Code, 0, DateTime.Now, "",
                                  DorvoTor.UtilisateurCourant.Login, "", True, True, 0, 0, "", Nothing, CType(2, Etude.eTypeEtude), "")
                    nouvelleEtude.Insert()
                Else
                    nouvelleEtude = New Etude(ClientEnCours.Code, CType(alEtudes(0), Etude).Numero, DateTime.Now, "",
                                         DorvoTor.UtilisateurCourant.Login, "", True, True, 0, 0, "", Nothing, CType(2, Etude.eTypeEtude), "")
                    nouvelleEtude.Update()
                End If
                TypeEtudeCourante = ETypeEtude.NOUVELLE
                EtudeCourante = nouvelleEtude
                EtudeDemarree = True
                alEtudes.Add(nouvelleEtude)
            End If
        End If
        ' Pending answers are saved with mettreAjour before reloading; only a normal study then
        ' drops them, so an optimisation keeps its in-memory answers. Careers are loaded for
        ' EtudeCourante.Numero and indexed.
        If Cherchercarrieres Then
            If Communs.monCalculateur.ReponsesAuxQuestions IsNot Nothing Then
                Reponse.mettreAjour(Communs.monCalculateur.ReponsesAuxQuestions, -2, Nothing)
                If Not estOptimisation Then Communs.monCalculateur.ReponsesAuxQuestions = Nothing
            End If

            ChargerReponsesQuestions(ClientEnCours.Code, 0, False)
            monCalculateur.htCarrieres = CarrieresPeriodes.ListeCarrieresPeriodesHT(ClientEnCours.Code, Nothing, -1, -1, EtudeCourante.Numero)
            monCalculateur.tableIndexCarrieres = CarrieresPeriodes.creetableIndex(monCalculateur.htCarrieres)
        End If

        ' Forcage pour toujours considérer le client comme client de Dordabex2
        '-----------------------------------------
        If CodeOutilEnCours = "Dordabex2" Then
            ' For clients with career statements, each regime's display datum is set to 1 so those
            ' statements are shown.
            If ReleveCarriere.PossedeReleve(ClientEnCours.Code, Nothing) Then
                For Each r As Regimes In ReleveCarriere.ObtenirRegimesAvecReleves(ClientEnCours.Code, Nothing)
                    If r.DonneeAffichageReleveCarriere IsNot Nothing Then
                        monCalculateur.HtDonnees(r.DonneeAffichageReleveCarriere.codeDonnee).valeurNumerique = 1
                    End If
                Next
            End If
        End If
        ' -----------------------------

        If Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper() = "AUCUN" OrElse Lecteur.retourneObjet(EtudeSelectionnee).NoteInterne.ToUpper() = "RELEVES" Then
            calculok(EtudeSelectionnee) = True
        Else
            calculok(EtudeSelectionnee) = False
        End If

        Dim idEtude As Integer = -1
        If EtudeCourante IsNot Nothing Then idEtude = EtudeCourante.Numero
        DeterminerVersionLogiciel(idEtude, ClientEnCours.Code)
        ' Answers 1326 and 1327 receive the current month and year as text, for example month 3
        ' gives "3", and are flagged modifie so the mettreAjour call below writes them.
        monCalculateur.ReponsesAuxQuestions(1326) = New Reponse("1326", ClientEnCours.Code, EtudeCourante.Numero, Now.Month.ToString, "", Now, "Admin", False, Nothing)
        monCalculateur.ReponsesAuxQuestions(1326).modifie = True
        monCalculateur.ReponsesAuxQuestions(1327) = New Reponse("1327", ClientEnCours.Code, EtudeCourante.Numero, Now.Year.ToString, "", Now, "Admin", False, Nothing)
        monCalculateur.ReponsesAuxQuestions(1327).modifie = True
        Reponse.mettreAjour(monCalculateur.ReponsesAuxQuestions, -2, Nothing)
        If estOptimisation Then
            ' The selected study gets an empty visited-screen table, and the parent's menus are
            ' reloaded. The pointer moves by the growth of the parent's table: 5 screens before
            ' and 8 after shift it by 3, so it stays on the same screen.
            Lecteur.ecranAvisiter(EtudeSelectionnee) = New Hashtable
            ' On recharge tous les menus après le menu courant (puisqu'on est en cours de saisie et qu'il peut y avoir des menus à ajouter 
            ' d'une étude à l'autre)
            Dim objTmp As Integer = Communs.EtudeSelectionnee
            Dim cpt As Integer = Lecteur.ecranAvisiter(Communs.EtudeSelectionneeParente).Count
            RechargerMenu(objTmp, EtudeSelectionneeLibelle, Lecteur.ecranAvisiter(Communs.EtudeSelectionneeParente))
            _pointeurEcrans += (Lecteur.ecranAvisiter(Communs.EtudeSelectionneeParente).Count - cpt)
        Else
            ' A normal study rebuilds the whole menu from position 0.
            ChargeMenu(0, EtudeSelectionneeLibelle, Nothing, True, False)
        End If

        ' Advances to the first screen, then stamps the client's last study date and saves the
        ' client.
        bsuivant_Click(Nothing, Nothing)
        ClientEnCours.DateDerniereEtude = DateTime.Now
        ClientEnCours.Update()
    End Sub

#End Region
End Class
