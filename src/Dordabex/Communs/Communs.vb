Option Explicit On

Imports ZendaTro
Imports ZendaTro.ObjetGraphique
Imports System.Collections.Generic
Imports ZendaTro.Welvovo.Core

Namespace Communs
Public Module Communs

#Region "Editions"

    ''' <summary>
    ''' String identifiers grouped by prefix: GSO_ values name levels such as reports, software,
    ''' study, screen and tab, while GSE_ values name kinds of screen elements.
    ''' </summary>
    Public Const GSO_RAPPORTS As String = "Editions"
    Public Const GSO_LOGICIEL As String = "Logiciel"
    Public Const GSO_ETUDE As String = "Simulation"

    Public Const GSO_ECRAN As String = "Ecran"
    Public Const GSO_ONGLET As String = "Onglet"

    Public Const GSE_LIBELLE As String = "Libelle"
    Public Const GSE_LIBELLEBLANC As String = "LibelleBlanc"
    Public Const GSE_LIBELLE3D As String = "Libelle3D"
    Public Const GSE_QLIBELLE As String = "QuestionLibelle"
    Public Const GSE_QOUINON As String = "Questioncaseacocher"
    Public Const GSE_QCASE As String = "Questioncase"
    Public Const GSE_QTXTBOX As String = "QuestionValeur"
    Public Const GSE_QLISTE As String = "QuestionListe"
    Public Const GSE_TABLEAUDORDABEX As String = "Tableau"
    Public Const GSE_RELEVECARRIERE As String = "ReleveCarrieres"
    Public Const GSE_CARRIEREPASSEEFUTURE As String = "CarrierePasseeFuture"
    Public Const GSE_LIENINTERNET As String = "LienInternet"

    Public Const GSE_VOD As String = "VideoALaDemande"
    Public Const GSE_GPS As String = "GPS"
    Public Const GSE_TABLEAUCUMULER As String = "CumulEmploiRetraite"

#End Region

    Public Version_Dordabexn As String = "3.7.11"
    Public NomLogicielEnCours As String = "Welvovo"
    ''' <summary>
    ''' Shared, application-wide state: every field below lives once for the whole process and is
    ''' read and written by any caller, with no locking.
    ''' </summary>
    Public monLogiciel As New List(Of ObjetGraphique)

    ''' <summary>
    ''' Default grey for text (RGB 135, 136, 138).
    ''' </summary>
    Public CouleurDuTexte As Color = Color.FromArgb(135, 136, 138)
    Public CodeTableauEnCours As String
    Public CodeOutilEnCours As String
    Public CouleurLogicielEnCours As eCouleur
    Public monCalculateur As ZendaTro.Dordabex.Calculateur
    Public Lecteur As LecteurScenario
    Public FenetrePrincipale As frmPrincipale
    Public FenetreChargement As frmChargement
    Public EtudeSelectionnee As Integer '20040524
    Public EtudeSelectionneeLibelle As String
    Public EtudeSelectionneeParente As Integer
    Public EtudeSelectionneeParenteLibelle As String
    Public ClientEnCours As Client
    Public CaisseRetraiteEnCours As RegimesCaisses
    ''' <summary>
    ''' WithEvents on a shared field lets Handles clauses in this class follow whichever study is
    ''' assigned here.
    ''' </summary>
    Public WithEvents EtudeCourante As Etude

    Public EtudeDemarree As Boolean
    Public mestypereponseliste As DataSet
    ''' <summary>
    ''' These dictionaries and lists are not created here. They stay Nothing until some caller
    ''' assigns them.
    ''' </summary>
    Public calculok As Dictionary(Of Integer, Boolean)
    Public EditionsAtteintes As Dictionary(Of Integer, Boolean)
    Public EcranEnCours As String


    Public ecranModifie As Boolean

    Public Property UtilisateurEnCours As String

    Public CouleurOutil As Color
    Public EtudeFlashCourante As String
    Public alEtudes As New ArrayList
    Public alEtudesFinies As New ArrayList

    Public DateDepartRetraiteModifiee As Boolean

    Public TypeLogiciel As ETypeLogiciel
    Public TypeEtudeCourante As ETypeEtude

    Public Enum ETypeProductivite
        Aucun
        Commercant
        Salarie
        Liberal
        Artisan
    End Enum

    ''' <summary>
    ''' The numbering jumps after Fait, so the values are NonFait = 0, Fait = 1, NonDesire = 3,
    ''' FichierNonTrouve = 4, faitAvecDesErreurs = 5, and no member has the value 2.
    ''' </summary>
    Public Enum EtatImport
        NonFait
        Fait
        NonDesire = 3
        FichierNonTrouve
        faitAvecDesErreurs
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so an uninitialised Etypetest variable (0) matches no member.
    ''' </summary>
    Public Enum Etypetest
        Validation = 1
        Affichage = 2
    End Enum

    ''' <summary>
    ''' PRELIMINAIRE is negative (-1), and AUCUNE = 0 is the default for an unset TypeEtudeCourante.
    ''' </summary>
    Public Enum ETypeEtude
        AUCUNE = 0
        CLASSIQUE = 1
        PRELIMINAIRE = -1
        NOUVELLE = 2
        REPRISE = 9
    End Enum

    ''' <summary>
    ''' AUCUN = 0 is the default value of TypeLogiciel until a caller assigns it.
    ''' </summary>
    Public Enum ETypeLogiciel
        Aucun = 0
        Dordabex = 1
        Quiz = 2
        AffichageEcranDepuisGenerateur = 3
        AffichageTableauDepuisGenerateur = 4
        AffichageDepuisVNext = 5
    End Enum

    ''' <summary>
    ''' Structure servant à stocker un âge
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure Age
        ''' <summary>
        ''' An age is kept as whole years plus months, e.g. 62 years 3 months is Annees = 62, Mois =
        ''' 3. Nothing here keeps Mois below 12.
        ''' </summary>
        Public Annees As Integer
        Public Mois As Integer
    End Structure

    Public tpsDebut As Date
    Public tps0 As Date
    Public tps1 As Date
    Public tps2 As Date
    Public tps3 As Date
    Public tps4 As Date
    Public tps31 As Date

    Private _NbAnneesPensionsEtudeEnCours As Integer

    Public Property NbAnneesPensionsEtudeEnCours() As Integer
        Get
            Return _NbAnneesPensionsEtudeEnCours
        End Get
        Set(ByVal value As Integer)
            _NbAnneesPensionsEtudeEnCours = value
        End Set
    End Property

    Private _ListeAgesPensions As List(Of String)
    ''' <summary>
    ''' Liste des Ages, correspondant au nombres d'années de pensions (retraites obligatoires et complémentaires)
    ''' </summary>
    Public ReadOnly Property ListeAgesPensions As List(Of String)
        Get
            ' The list is created on first read, so callers never receive Nothing and can add to
            ' it directly. The same instance is shared until the process ends.
            If _ListeAgesPensions Is Nothing Then
                _ListeAgesPensions = New List(Of String)
            End If

            Return _ListeAgesPensions

        End Get
    End Property

    ''' <summary>
    ''' Initialisation des variables
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitDordabex() As Boolean

        Try
            ' Global parameters are initialised from the configured parameters path first, because
            ' the connection choices below read ObjFichierConfig.
            DorvoTor.InitialiseVariablesGlobalesDLL(My.Settings.PathParametres)
            VariablesConstantesOnyx.NomApplication = "Welvovo"

            ' Connexion à la base de données client
            If DorvoTor.ObjFichierConfig.BDPilote = VariablesConstantesOnyx.etypeBaseDonnees.SqlServer Then
                If Not DorvoTor.ConnexionBD() Then
                    ' Application.Exit only asks the message loops to close and does not stop this
                    ' method, so the explicit Return False is what tells the caller to abort
                    ' start-up.
                    MessageBox.Show("Echec de la connexion à la base de données." & Chr(13) & "L'application va être fermée.")
                    System.Windows.Forms.Application.Exit()
                    Return False
                Else
                    ' Client parameters are loaded only after the client connection succeeds, and
                    ' before the common base is opened.
                    DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient

                    'Connection à la base COMMUNE
                    '-----------------------------
                    ' The common base is opened only on the SQL Server path and only after the
                    ' client base is connected. Failure there also ends start-up.
                    If Not DorvoTor.ConnexionBD2() Then
                        ZendaTro.Communs.MessageBoxONYX("Echec de la connexion à la base de données." & Chr(13) & "L'application va être fermée.", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        System.Windows.Forms.Application.Exit()
                        Return False
                    End If
                End If
            Else
                ' For any driver other than SQL Server, only the client base is connected and no
                ' common base is opened.
                If Not DorvoTor.ConnexionBD() Then
                    ZendaTro.Communs.MessageBoxONYX("Echec de la connexion à la base de données." & Chr(13) & "L'application va être fermée.", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Application.Exit()
                    Return False
                Else
                    ' Gestion de la base de données
                    VariablesConstantesOnyx.ObjGestionBD = DorvoTor.ObjGestionBDClient
                    DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient
                End If
            End If
            ' Application parameters load last, once every required connection is open.
            ParametresDordabex.ChargeParametresDordabex()

            ' The subfolder is appended on every call, so calling InitDordabex twice would give a
            ' path ending in Dordabex\Dordabex\.
            DorvoTor.PathRepertoireTemp &= "Dordabex\"
            ' Lets pending window messages run before control returns to the caller.
            System.Windows.Forms.Application.DoEvents()
            Return True

        Catch ex As Exception

            LoggingManager.LogException(ex, "frmPrincipale.InitDordabex", LoggingManager.eTypeLogApplication.All)

            ' Only an exception carrying this exact message leads to the install prompt and
            ' shutdown. Any other exception is logged and returns False while the application
            ' keeps running.
            If ex.Message = "Erreur avec le Runtime Access" Then
                Dim lien As String = "https://download.microsoft.com/download/2/3/F/23F451FD-B61B-4DE4-82EB-ED79AA80DFF1/AccessDatabaseEngine.exe"

                MessageBox.Show("Vous devez installer le Runtime ACCESS 32 bits avant de continuer." & Chr(13) & "L'application va être fermée." & Environment.NewLine & Environment.NewLine &
                                "NB : ce Runtime est téléchargeable en cliquant sur le bouton 'Aide', ci-dessous.", "ERREUR", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0, lien, "")

                System.Windows.Forms.Application.Exit()
            End If

            ' Every failure path returns False, so callers must test the result before going on.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Provoquer l'apparition du dégradé de fond
    ''' </summary>
    ''' <param name="graphics"></param>
    ''' <param name="rect"></param>
    ''' <remarks></remarks>
    Public Sub FaireApparaitreDegrade(ByVal graphics As Graphics, ByVal rect As Rectangle)
        Try

            ' The gradient is drawn only when the rectangle has some size. A rectangle with zero
            ' height or zero width skips painting entirely.
            If (rect.Height > 0 AndAlso rect.Width > 0) Then
                ' At 270 degrees the brush runs vertically, going from the light green RGB(224,
                ' 236, 185) at one edge to white at the opposite edge, across the whole rectangle.
                Dim gBrush As System.Drawing.Drawing2D.LinearGradientBrush = Nothing

                '-> Cas spécifique à l'achat de rachats en commun.
                gBrush = New Drawing2D.LinearGradientBrush(rect, _
                    Color.FromArgb(224, 236, 185), _
                    Color.White, _
                            270.0F)
                'Définition du dégradé
                graphics.FillRectangle(gBrush, rect)
                'Libération des ressources

                gBrush.Dispose()

            End If

        Catch ex As Exception
            ' Drawing errors are logged and swallowed, so a failed paint never reaches the form's
            ' paint handler.
            LoggingManager.LogException(ex, "Communs.FaireApparaitreDegradé", LoggingManager.eTypeLogApplication.All)

        End Try
    End Sub

End Module
End Namespace
