Imports System.Windows.Forms

''' -----------------------------------------------------------------------------
''' Project	 : Dordabex
''' Class	 : Dordabex.UcSaisieEntete
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Ligne ou colonne d'un tableau qui contiendra une donnée 
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class UcSaisieEntete

#Region "locaux"
    ''' <summary>
    ''' _estGroupe and _Reduit together decide which of the two stacked icons is visible. Both
    ''' setters recompute the icons from both fields, so the two can be set in either order.
    ''' </summary>
    Private _Masquer As Boolean
    Private _estGroupe As Boolean
    Private _estCaseACocher As Boolean
    Private _Reduit As Boolean
    ''' <summary>
    ''' Sent as the first argument to the table's AffichageGroupes on every toggle.
    ''' </summary>
    Private _NoLigneColonne As Integer 'Numero de la ligne ou  colonne
    ''' <summary>
    ''' Must be set before an icon is clicked or the checkbox state changes. Both paths call into it
    ''' with no Nothing check, and either one throws a NullReferenceException while it is unset.
    ''' </summary>
    Private _Tableau As UCSaisieTableau
#End Region

#Region "Propriétés"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère le texte de l'entete 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Titre() As String
        Get
            ' The title shows only while the label is visible, so a title set on a checkbox header
            ' has no visible effect. The designer text "aaa" remains until a title is set.
            Return lblTitre.Text
        End Get
        Set(ByVal Value As String)
            lblTitre.Text = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère l'alignement du titre dans la case d'entete 
    ''' </summary>
    ''' <value > ContentAlignement</value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Alignement() As ContentAlignment
        Get
            Return lblTitre.TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            lblTitre.TextAlign = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou réctupère le masquage de la case d'entete 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Masquer() As Boolean
        Get
            ' Masquer keeps the title label's visibility setting, which estCaseACocher also
            ' writes. A checkbox header therefore reports Masquer as
            ' True, and whichever of the two was set last wins.
            Return _Masquer
        End Get
        Set(ByVal Value As Boolean)
            _Masquer = Value
            lblTitre.Visible = Not Value
        End Set
    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère la couleur de fond de la case d'entete 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Couleur() As Color
        Get
            Return pnlEntete.BackColor
        End Get
        Set(ByVal Value As Color)
            pnlEntete.BackColor = Value
        End Set
    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère si la case d'entete doit contenir les boutons de réduction
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property estGroupe() As Boolean
        Get
            Return _estGroupe
        End Get
        Set(ByVal Value As Boolean)
            _estGroupe = Value
            ' When estGroupe is False, both icons are hidden. When estGroupe is True, Reduit False
            ' shows the collapse icon and Reduit True shows the expand icon. The icons sit on the
            ' same spot, so at most one is seen.
            imgReduction.Visible = _estGroupe And Not _Reduit
            imgAgrandissement.Visible = _estGroupe And _Reduit
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère si la case d'entete doit contenir uniquement une case a cocher
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property estCaseACocher() As Boolean
        Get
            Return _estCaseACocher
        End Get
        Set(ByVal Value As Boolean)
            _estCaseACocher = Value
            ' The title and the checkbox both fill the panel, and this setter shows exactly one of
            ' them. The icons are not touched, so a group icon can still appear over the checkbox.
            _Masquer = _estCaseACocher
            lblTitre.Visible = Not _estCaseACocher
            chkCheckAll.Visible = _estCaseACocher
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère si le groupage de cette case est reduit
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Reduit() As Boolean
        Get
            Return _Reduit
        End Get
        Set(ByVal Value As Boolean)
            _Reduit = Value
            ' Same rule as in estGroupe. Setting Reduit only swaps the icon and does not tell the
            ' table.
            imgReduction.Visible = _estGroupe And Not _Reduit
            imgAgrandissement.Visible = _estGroupe And _Reduit
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Récupère ou fixe la référence au tableau parent
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Tableau() As UCSaisieTableau
        Get
            Return _Tableau
        End Get
        Set(ByVal Value As UCSaisieTableau)
            _Tableau = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Récupère ou fixe le numero de la ligne ou colonne ou cette entete se trouve 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property NoLigneColonne() As Integer
        Get
            Return _NoLigneColonne
        End Get
        Set(ByVal Value As Integer)
            _NoLigneColonne = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère la hauteur de l'entete
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Hauteur() As Integer
        Get
            Return Me.Height
        End Get
        Set(ByVal Value As Integer)
            ' Changing the height raises Resize, which re-centres the icons.
            Me.Height = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère la Largeur de l'entete
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Largeur() As Integer
        Get
            Return Me.Width
        End Get
        Set(ByVal Value As Integer)
            Me.Width = Value
        End Set
    End Property
#End Region

#Region "Gestionnaires d'évènements"
    Private Sub ReductionAgrandissement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgReduction.Click, imgAgrandissement.Click
        ' Both icons share this handler because the toggle works out the new state itself, not
        ' from which icon was clicked. The handler uses the default arguments.
        ReductionAgrandissement()
    End Sub

    Public Sub ReductionAgrandissement(Optional ByVal Sansmasquer As Boolean = False, Optional ByVal AvecGestionAscenceur As Boolean = True)

        ' The state flips first, so when AffichageGroupes runs, this header already reports the
        ' new Reduit value and shows the matching icon.
        Reduit = Not _Reduit
        Tableau.AffichageGroupes(_NoLigneColonne, Sansmasquer, AvecGestionAscenceur)
        ' This repaints the control two levels up, so the header must sit inside a parent that has
        ' its own parent. If either level is missing, this line throws a NullReferenceException.
        Me.Parent.Parent.Invalidate()
    End Sub

#End Region

    ''' <summary>
    ''' InitializeComponent must come first because both setters below touch the child controls.
    ''' Setting estGroupe to False hides both icons, and CaseACocher picks between the title and the
    ''' checkbox.
    ''' </summary>
    Public Sub New(Optional ByVal CaseACocher As Boolean = False)

        ' Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()
        ' Initialisations supplémentaires après l'appel à InitializeComponent()
        estGroupe = False
        estCaseACocher = CaseACocher
    End Sub

    Private Sub chkCheckAll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCheckAll.CheckStateChanged
        ' This handler runs on every change of the check state, including changes made in code. It
        ' passes this header and the new Checked value to the table.
        _Tableau.CocheTout(Me, chkCheckAll.Checked)
    End Sub

    Private Sub UcSaisieEntete_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' VB's / gives a Double, which is rounded to the nearest integer with ties going to even.
        ' With Height 25 and a 14-pixel icon, (25 - 14) / 2 = 5.5 becomes 6. With Width 50, the x
        ' position of 16.67 becomes 17.
        Dim y As Integer = ((Me.Height - imgAgrandissement.Height) / 2)
        imgAgrandissement.Location = New Point(Me.Width / 3, y)
        ' The collapse icon copies the same point, keeping both icons stacked so the visibility
        ' swap looks like one button changing its image.
        imgReduction.Location = imgAgrandissement.Location
    End Sub
End Class
