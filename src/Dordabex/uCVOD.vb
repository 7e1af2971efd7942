Imports ZendaTro.DorvoTor

Public Class UcVOD
    WriteOnly Property Libelle() As String
        Set(ByVal value As String)
            Me.lblTitre.Text = value
        End Set
    End Property

    Dim _urlVideo As String
    WriteOnly Property URLVideo() As String
        Set(ByVal value As String)
            _urlVideo = value
        End Set
    End Property

    Dim _conditionAffichage As ZendaTro.DonneesRubriques

    WriteOnly Property conditionAffichage() As ZendaTro.DonneesRubriques
        Set(ByVal value As ZendaTro.DonneesRubriques)
            _conditionAffichage = value
        End Set
    End Property
    Public Sub New(ByVal monLibelle As String, ByVal monURL As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.Libelle = monLibelle
        _urlVideo = monURL
    End Sub
    Function controleAffichage() As Boolean
        If Not _conditionAffichage Is Nothing Then
            ' The control is shown only when the display condition computes true and the current
            ' user's Logiciel12 flag is set. Without a condition, the flag alone decides, and
            ' TabStop follows visibility.
            Me.Visible = Communs.Lecteur.calculer(_conditionAffichage, True, False, False) AndAlso UtilisateurCourant.Logiciel12
        Else
            Me.Visible = UtilisateurCourant.Logiciel12
        End If

        Me.TabStop = Me.Visible

    End Function

    Private Sub UcVOD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.lblTitre.ForeColor = Communs.CouleurDuTexte
    End Sub

    Private Sub lblTitre_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitre.MouseUp, pbLecture.MouseUp
        ' Label and icon clicks both land here. Any chooser already in the parent, matched by its
        ' type, is disposed so that a fresh one replaces it.
        For Each cntl As Control In Me.Parent.Controls
            If TypeOf cntl Is ucChoixDebitVOD Then
                cntl.Dispose()
            End If
        Next
        Dim uccont As New ucChoixDebitVOD(Me._urlVideo)
        Me.Parent.Controls.Add(uccont)
        ' The chooser is placed just below this control, starting at its horizontal midpoint. At
        ' (100, 50) with size 325×40, X is 262.5, which rounds to 262, giving (262, 90).
        uccont.Location = New Point(Me.Location.X + Me.Width / 2, Me.Location.Y + Me.Height)
        uccont.BringToFront()

    End Sub

    Private Sub UcVOD_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' The icon panel's width follows the height up to 40 so the icon stays square: a height of
        ' 30 gives 30, and a height of 60 gives 40.
        If Me.Height < 40 Then
            scConteneur.SplitterDistance = Me.Height
        Else
            scConteneur.SplitterDistance = 40
        End If
    End Sub
End Class
