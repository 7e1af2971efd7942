' Starts the desktop application and opens the right screen for the command-line arguments it
' receives. It shows a loading window and reads the launch mode and tool code from the arguments.
' It then builds the matching calculator, connects to the databases, updates the client base and
' finds the current user. Finally it opens either the input-table test window or the main window.
' The steps share state through static members of Communs.Communs and DorvoTor and run in a fixed
' order; any failed step makes Main return early.
Imports ZendaTro
Imports ZendaTro.Welvovo.Core

Public Class Start

    Private _cmdArgs As String()

#Region "Point d'entrée"

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for its forms and modal dialogs, so the
    ''' entry point is marked STAThread.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main(ByVal CmdArgs() As String)
        Try
            ' Start time for the startup; tps2, tps3 and tps31 below record when the later stages
            ' are reached.
            Communs.Communs.tpsDebut = Now

            ' The loading window is created and shown before any slow work so the user sees
            ' progress from the start.
            Communs.Communs.FenetreChargement = New frmChargement
            Communs.Communs.FenetreChargement.TopMost = True
            Communs.Communs.FenetreChargement.Show()
            Communs.Communs.FenetreChargement.Texte = "Initialisation en cours..."
            ' The main thread stays busy until a dialog opens, so DoEvents is called after each
            ' text change to let the loading window repaint.
            Application.DoEvents()

            Dim mauvaisParametres As Boolean = False
            ' At least three arguments are required: CmdArgs(0) is the mode, CmdArgs(1) the tool
            ' or table code and CmdArgs(2) the user login read further down. Mode "2" sets nothing
            ' here and is not flagged as bad.
            If CmdArgs.Length > 2 Then
                If CmdArgs(0) = "1" Then
                    Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.Dordabex
                    Communs.Communs.CodeOutilEnCours = CmdArgs(1)
                ElseIf CmdArgs(0) = "2" Then
                    'On ne fait plus Depuis Dordabex mais directement Dordabex1, Dordabex3, Dordabex4 et Dordabex5
                ElseIf CmdArgs(0) = "3" Then
                    Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.AffichageEcranDepuisGenerateur
                    ' In mode 3 the tool code comes from the fourth argument; with exactly three
                    ' arguments it falls back to Dordabex3.
                    If CmdArgs.Length > 3 Then
                        Communs.Communs.CodeOutilEnCours = CmdArgs(3)
                    Else 'au cas où Dordabex2 devait également être concerné
                        Communs.Communs.CodeOutilEnCours = "Dordabex3"
                    End If
                ElseIf CmdArgs(0) = "4" Then
                    Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.AffichageTableauDepuisGenerateur
                    ' Mode 4 sets only the table code, so CodeOutilEnCours keeps whatever it
                    ' already held and the Select below goes to its Case Else branch unless that
                    ' value matches a listed code.
                    Communs.Communs.CodeTableauEnCours = CmdArgs(1)
                ElseIf CmdArgs(0) = "5" Then
                    Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.AffichageDepuisVNext
                    Communs.Communs.CodeOutilEnCours = CmdArgs(1)
                Else
                    Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.Aucun
                    mauvaisParametres = True
                End If
            Else
                mauvaisParametres = True
            End If

            If mauvaisParametres Then
                ' The loading window is TopMost, so it is closed before the error box is shown to
                ' keep it from covering the message.
                Communs.Communs.FenetreChargement.Close()
                ZendaTro.Communs.MessageBoxONYX("Aucun logiciel n'a été défini.", "Welvovo", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'identification de l'utilisateur
            Select Case Communs.Communs.CodeOutilEnCours
                ' Each tool code maps to a calculator class. Dordabex4, Dordabex5, Dordabex8 and
                ' any unknown code all get CalculateurGenerique, and Dordabex2 and Dordabex7 share
                ' CalculateurSR.
                Case "Dordabex1"
                    '--------> calculateur CS
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurCS(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex2"
                    '--------> calculateur Simulateur de Régime
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurSR(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex3"
                    '--------> calculateur Assuré Optimum
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurOptimum(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex4"
                    '--------> calculateur Tableau de bord
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurGenerique(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex5"
                    '--------> calculateur générique
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurGenerique(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex6"
                    '--------> calculateur Bonus
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurBonus(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex7"
                    '--------> calculateur Simulation
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurSR(False, Communs.Communs.CodeOutilEnCours)
                Case "Dordabex8"
                    '--------> calculateur Tableau de saisie personnalisé
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurGenerique(False, Communs.Communs.CodeOutilEnCours)
                Case Else
                    Communs.Communs.monCalculateur = New ZendaTro.Dordabex.CalculateurGenerique(False, Communs.Communs.CodeOutilEnCours)
            End Select

            ' If InitDordabex returns False, Main ends without a message; the Finally block still
            ' closes the loading window.
            Communs.Communs.FenetreChargement.Texte = "Connexion aux données"
            Application.DoEvents()

            'connexion à la(aux) base(s) de données
            If Communs.Communs.InitDordabex() = False Then Exit Sub

            'mise à jour de la base client (si nécessaire)
            DorvoTor.MiseAJourBaseClient()

            'récupération des données utilisateur
            Dim listeUtil As ArrayList
            ' In VNext mode the login in CmdArgs(2) is tried first. If nothing is found, a second
            ' query is made with no login and True as the fifth argument, and its first result is
            ' used.
            If Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.AffichageDepuisVNext Then
                'pour le module de direction, on prend d'abord un utilisateur avec permission open bar
                listeUtil = Utilisateur.ListeUtilisateur(CmdArgs(2), Nothing, Nothing, Nothing, False, Nothing, Nothing, DorvoTor.ObjGestionBDClient)
                If listeUtil.Count = 0 Then
                    'sinon désactivé, mais peut-être qu'il existe dans une autre base client où il est activé
                    listeUtil = Utilisateur.ListeUtilisateur(Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, DorvoTor.ObjGestionBDClient)
                End If
            Else
                listeUtil = Utilisateur.ListeUtilisateur(CmdArgs(2), Nothing, Nothing, Nothing, False, Nothing, Nothing, DorvoTor.ObjGestionBDClient)
            End If
            ' Only the first user returned is kept; an empty list ends startup with a message
            ' naming the login that was passed.
            If listeUtil.Count > 0 Then
                DorvoTor.UtilisateurCourant = listeUtil(0)

                'en cas de rattachement d'une base client à un utilisateur actif (clientBouchon), la variable CmdArgs(2) fera référence à un utilisateur désactivé et avec peut-être un mot de passe erroné
                If Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.AffichageDepuisVNext Then
                    ' The resolved account's credentials replace the passed ones in CmdArgs, so
                    ' every window built from CmdArgs afterwards works with that account.
                    CmdArgs(2) = DorvoTor.UtilisateurCourant.Login
                    CmdArgs(3) = DorvoTor.UtilisateurCourant.Mdp
                End If
            Else
                ZendaTro.Communs.MessageBoxONYX("Utilisateur " & CmdArgs(2) & " introuvable.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Communs.Communs.tps2 = Now

            Communs.Communs.FenetreChargement.Texte = "Chargement de l'outil..."
            Application.DoEvents()

            'si affichage tableau de saisie depuis générateur, ne pas charger la fenêtre principale
            If Communs.Communs.TypeLogiciel = Communs.Communs.ETypeLogiciel.AffichageTableauDepuisGenerateur Then
                ' Table mode opens only the modal test table window and skips scenario loading,
                ' ActiverClientDemo and the main window.
                Dim monEcran As New frm_TestTableauSaisie(CmdArgs)
                monEcran.ShowDialog()
            Else
                'chargement rubrique
                Communs.Communs.Lecteur = New LecteurScenario
                ' The full argument array is passed to the scenario reader; a False result stops
                ' startup before any demo client is changed.
                If Communs.Communs.Lecteur.ChargeLogicielV2(CmdArgs) = False Then
                    ZendaTro.Communs.MessageBoxONYX("Problème pour charger le logiciel", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                'Recupération de la date de début émission
                Communs.Communs.tps3 = Now

                ' This runs only after the scenario has loaded, so the demo client records change
                ' only when the tool actually opens.
                ActiverClientDemo()

                Communs.Communs.FenetreChargement.Texte = "Chargement de la fenêtre..."
                Application.DoEvents()
                Communs.Communs.tps31 = Now

                'initialisation du nom du logiciel
                Communs.Communs.NomLogicielEnCours = Communs.Communs.Lecteur.retourneObjet(Communs.Communs.monLogiciel.Item(0).Code).Texte

                'Couleur de fond de l'outil
                Communs.Communs.CouleurOutil = System.Drawing.Color.FromArgb(135, 136, 138)

                ' The main window is modal, so Main and the application end when the user closes
                ' it.
                Dim monEcran As New frmPrincipale(CmdArgs)
                monEcran.ShowDialog()
            End If
        Catch ex As Exception
            ' Any exception during startup is shown with its message and the application exits;
            ' the Finally block still runs afterwards.
            ZendaTro.Communs.MessageBoxONYX("Problème dans l'application" & vbCr & ex.Message, "Welvovo : Start", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Exit Sub
        Finally
            ' Finally runs on every exit path, including the early Exit Sub calls, so the TopMost
            ' loading window does not stay on screen.
            If Not Communs.Communs.FenetreChargement Is Nothing Then Communs.Communs.FenetreChargement.Close()
        End Try
    End Sub

#End Region

#Region "Autres méthodes privées"

    ''' <summary>
    ''' Cancels the demo client records for numbers 1 to 8, then re-enables the one whose number
    ''' comes from the current tool code, so only that tool's demo record stays active.
    ''' </summary>
    Private Shared Sub ActiverClientDemo()
        Try

            'Dordabex1 à Dordabex8
            Dim listeClients As ArrayList = Nothing
            Dim clientTrouve As Client = Nothing
            ' Each number is looked up on its own, and only the first record returned for it is
            ' checked.
            For num As Integer = 1 To 8
                listeClients = Client.ListeClient(num.ToString, Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)
                If Not listeClients Is Nothing AndAlso listeClients.Count > 0 Then
                    clientTrouve = listeClients(0)
                    ' Only records last changed by the user "demo" are touched; other records for
                    ' the same number are left as they are.
                    If clientTrouve.UtilisateurModification = "demo" Then
                        clientTrouve.Annulation = True
                        clientTrouve.Update()
                    End If

                End If

            Next
            'outil en cours
            Dim listeDordabexs As ArrayList = Client.ListeClient(Communs.Communs.CodeOutilEnCours.Substring(7), Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, True, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)

            Dim dordabexTrouve As Client = Nothing
            If Not listeDordabexs Is Nothing AndAlso listeDordabexs.Count > 0 Then
                dordabexTrouve = listeDordabexs(0)
                If dordabexTrouve.UtilisateurModification = "demo" Then
                    ' Clearing Annulation reverses the cancellation the loop may just have applied
                    ' to this same record.
                    dordabexTrouve.Annulation = False
                    dordabexTrouve.Update()
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged, so a failure here does not stop the main window from
            ' opening.
            LoggingManager.LogException(ex, String.Format("Erreur lors de l'activation du client modèle {0}", Communs.Communs.CodeOutilEnCours.Substring(7)))
        End Try
    End Sub

#End Region

End Class
