Imports Dordabex.Communs.Communs
Imports ZendaTro.Welvovo.Core
Imports ZendaTro

Public Class UcLienInternet
    ''' <summary>
    ''' Address opened by a click; while it is Nothing or empty, a click shows an information box
    ''' instead of opening anything.
    ''' </summary>
    Private _adresse As String
    ''' <summary>
    ''' Condition read only by controleAffichage; while it is Nothing, that method always shows the
    ''' link.
    ''' </summary>
    Private _conditionAffichage As DonneesRubriques

#Region "Propriétés de la classe"
    ''' <summary>
    ''' The caption is stored in the link label itself, not in a field, so the designer's text stays
    ''' until the constructor replaces it.
    ''' </summary>
    Public Property Libelle As String
        Get
            Return Me.lnkLien.Text
        End Get
        Set(value As String)
            Me.lnkLien.Text = value
        End Set
    End Property

    Public Property Adresse As String
        Get
            Return _adresse
        End Get
        Set(value As String)
            _adresse = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: setting it does not change the display, because visibility is recomputed only
    ''' when controleAffichage runs.
    ''' </summary>
    Public WriteOnly Property conditionAffichage As ZendaTro.DonneesRubriques
        Set(value As ZendaTro.DonneesRubriques)
            _conditionAffichage = value
        End Set
    End Property
#End Region

    'Constructeur par défaut
    Public Sub New(Optional monLibelle As String = "", Optional monAdresse As String = "")
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        'On positionne le libellé et l'adresse internet
        Me.Libelle = monLibelle
        Me.Adresse = monAdresse
    End Sub

    Private Sub lnkLien_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLien.LinkClicked
        ' Any exception from Process.Start, such as an address the shell cannot open, is logged
        ' and swallowed, so the click never raises an error to the form.
        Try
            'Si une adresse a été précisée, on ouvre le lien internet
            If Not String.IsNullOrEmpty(_adresse) Then
                'Ouverture du lien internet
                System.Diagnostics.Process.Start(_adresse)
            Else
                MsgBox("Aucune adresse n'est référencée pour ce lien", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcLienInternet.lnkLien_LinkClicked")
        End Try
    End Sub

#Region "Méthodes spécifiques DordabexClient"
    Public Function controleAffichage() As Boolean
        If _conditionAffichage IsNot Nothing Then
            ' The result of Lecteur.calculer becomes the visibility, and TabStop mirrors it so
            ' keyboard navigation follows what is shown.
            Me.Visible = Lecteur.calculer(_conditionAffichage, True, False, False)
            Me.TabStop = Me.Visible
        Else
            ' With no condition the link is always visible and in the tab order.
            Me.Visible = True
            Me.TabStop = True
        End If
    End Function
#End Region

End Class
