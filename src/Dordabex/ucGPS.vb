Imports ZendaTro.Welvovo.Core
Imports ZendaTro

''' <summary>
''' Shows a picture and an underlined label that, when clicked, start GestionDoc.exe for document
''' number _noDoc, with the current user's login and password as arguments. The host sets the label
''' and number through the constructor or the write-only properties, sets conditionAffichage, then
''' calls controleAffichage to show or hide the control.
''' </summary>
Public Class ucGPS

    '
    ' Déclaration des propriétés publiques
    '-------------------------------------
    Public WriteOnly Property Libelle() As String

        Set(ByVal value As String)

            Me.lblTitre.Text = value

        End Set
    End Property

    Private _noDoc As Integer

    Public WriteOnly Property NoDoc() As Integer

        Set(ByVal value As Integer)

            _noDoc = value

        End Set
    End Property

    '
    ' Déclaration des propriétés privées
    '--------------------------
    Private _conditionAffichage As ZendaTro.DonneesRubriques

    Public WriteOnly Property conditionAffichage() As ZendaTro.DonneesRubriques

        Set(ByVal value As ZendaTro.DonneesRubriques)

            _conditionAffichage = value

        End Set
    End Property


    '
    ' Constructeur
    '-------------
    Public Sub New(ByVal monLibelle As String, _
                   ByVal monNumeroDoc As Integer)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        Me.Libelle = monLibelle : _noDoc = monNumeroDoc

    End Sub

    Public Function controleAffichage() As Boolean
        '********************************************************************************************
        ' Fonction qui gère l'affichage et les traitements automatiques des contrôles
        '********************************************************************************************
        ' Vérifier l'affichage
        '--------------------
        If Not (_conditionAffichage Is Nothing) Then
            ' And does not short-circuit, so both parts are evaluated. The control shows only if
            ' the condition holds and the user's Logiciel10 flag is set; without a condition, that
            ' flag alone decides.
            Me.Visible = (Communs.Lecteur.calculer(_conditionAffichage, True, False, False) And (DorvoTor.UtilisateurCourant.Logiciel10))
        Else
            Me.Visible = DorvoTor.UtilisateurCourant.Logiciel10
        End If
        Me.TabStop = Me.Visible

    End Function

    Private Sub ucGPS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbImageGPS.Click, lblTitre.Click
        '*************************************************************
        ' Quand clic sur le libellé : affichage de la fiche GPS
        '*************************************************************
        Try
            ' Each credential is wrapped in double quotes, with inner quotes turned into \", so a
            ' value such as a"b is sent as "a\"b" and stays one argument. The document number
            ' follows unquoted.
            Process.Start("GestionDoc.exe", """" & Replace(DorvoTor.UtilisateurCourant.Login, """", "\""") & """ """ & Replace(DorvoTor.UtilisateurCourant.Mdp, """", "\""") & """ " & CStr(_noDoc))
        Catch ex As Exception
            ' A failure to start the process, such as a missing GestionDoc.exe, is logged with the
            ' document number and not shown to the user.
            LoggingManager.LogException(ex, "ucGPS.ucGPS_Click : erreur pour la fiche :" & CStr(_noDoc), LoggingManager.eTypeLogApplication.MODULE)
        End Try

    End Sub

    Private Sub ucGPS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Creation du  control
        Me.lblTitre.ForeColor = Communs.CouleurDuTexte
    End Sub

    Private Sub ucGPS_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' The picture is docked left and so fills the height; matching its width to that height
        ' keeps it square.
        pbImageGPS.Width = Me.Height
    End Sub
End Class
