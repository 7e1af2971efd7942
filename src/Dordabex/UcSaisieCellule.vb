Imports System.Windows.Forms
Imports ZendaTro
Imports Dordabex.Communs


''' -----------------------------------------------------------------------------
''' Project	 : Dordabex
''' Class	 : Dordabex.UcSaisieCellule
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Cellule d'un tableau ou de tout autre élément renduécran par un UserControl
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class UcSaisieCellule

#Region "locaux"
    ''' <summary>
    ''' Backing stores for the properties below. Only TypeCellule, IDDonnee and IDQuestion are read
    ''' by Load, and only once, so they must be set before the control loads.
    ''' </summary>
    Private _IDTableau As Integer
    Private _Abscisse As Integer
    Private _Ordonnee As Integer
    Private _AfficheAide As Boolean
    Private _AfficheLibelle As Boolean
    Private _TypeCellule As DonneesRubriques.eTypeChoix
    Private _IDDonnee As String
    Private _IDQuestion As String

#End Region
#Region "Propriétés"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe l'identifiant du tableau dans lequel se trouve cette cellule ou accedede tableau 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property IDTableau() As Integer
        Get
            Return _IDTableau
        End Get
        Set(ByVal Value As Integer)
            _IDTableau = Value
        End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' abscisse de la cellule dans le tableau , à partir du title bar englobant
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------

    Public Property Abscisse() As Integer
        Get
            Return _Abscisse
        End Get
        Set(ByVal Value As Integer)
            _Abscisse = Value
        End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ordonnee de la cellule dans le tableau , à partir du title bar englobant
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Ordonnee() As Integer
        Get
            Return _Ordonnee
        End Get
        Set(ByVal Value As Integer)
            _Ordonnee = Value
        End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' couleur de fond de la cellule
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property Couleur() As System.Drawing.Color
        Get
            ' The colour lives on the inner panel because the panel fills the control. Until it is
            ' set, the panel keeps the colour given in InitializeComponent.
            Return pnlCellule.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pnlCellule.BackColor = Value
        End Set
    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' fixe ou récupère le type de la cellule 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property TypeCellule() As DonneesRubriques.eTypeChoix
        Get
            Return _TypeCellule
        End Get
        Set(ByVal Value As DonneesRubriques.eTypeChoix)
            _TypeCellule = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère si l'aide doit être affichée dans la cellule
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property AfficheAide() As Boolean
        Get
            Return _AfficheAide
        End Get
        Set(ByVal Value As Boolean)
            _AfficheAide = Value
        End Set
    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fixe ou récupère si le libelle de la question doit être affiché dans la cellule
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property AfficheLibelle() As Boolean
        Get
            Return _AfficheLibelle
        End Get
        Set(ByVal Value As Boolean)
            _AfficheLibelle = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Identifiant de la donnée contenue dans la cellule 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property IDDonnee() As String
        Get
            Return _IDDonnee
        End Get
        Set(ByVal Value As String)
            ' Kept as text and only turned into an integer at Load.
            _IDDonnee = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Identifiant de la question associé à cette cellule 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Property IDQuestion() As String
        Get
            Return Me._IDQuestion
        End Get
        Set(ByVal Value As String)
            _IDQuestion = Value
        End Set
    End Property

#End Region

#Region "Gestionnaires d'évènements"
    'pour les cellules contenant des donnes comme les situations de calcul , on ajoute dynamiquement les saisies de valeurs

    Private Sub UcSaisieCellule_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Load runs once, when the control is first shown, so changing TypeCellule, IDDonnee or
        ' IDQuestion afterwards does not rebuild the content. For Reponse, and for any type other
        ' than ValeurResultatDonnee, the panel is left empty.
        Select Case TypeCellule
            Case DonneesRubriques.eTypeChoix.Question
                'rien pour le moment 
            Case DonneesRubriques.eTypeChoix.DonneeOuRubrique
                'réponsequelconque
                Dim ucReponse As New ucLabel
                ' AutoSize is off so the fixed Size set below holds whatever the length of the
                ' computed text. The text is centred in that box, and the label is kept out of the
                ' tab order.
                ucReponse.AutoSize = False
                ucReponse.textalign = ContentAlignment.MiddleCenter
                ucReponse.Label1.Font = New Font("verdana", 9)
                ucReponse.TabStop = False
                ucReponse.forecolor = CouleurDuTexte

                ' Size and location are fixed pixels, not docked, so the label does not follow
                ' later resizing of the cell. A cell narrower than 131 pixels (16 + 115) or lower
                ' than 32 pixels (8 + 24) clips it.
                ucReponse.Size = New System.Drawing.Size(115, 24)
                ucReponse.Location = New System.Drawing.Point(16, 8)

                ' With no IDDonnee, or while the calculator's table is Nothing, no lookup runs and
                ' the label is added with the text it starts with. IDDonnee must hold integer
                ' text, because CInt throws on text such as "abc".
                If Not String.IsNullOrEmpty(IDDonnee) AndAlso Not monCalculateur.HtDonnees Is Nothing Then
                    Dim valeur As DonneesReferences = monCalculateur.HtDonnees.Item(CInt(IDDonnee))
                    If Not valeur Is Nothing Then
                        ' The key joins the item's codeWelvovo and the question with a dollar
                        ' sign: code "A1" and question "7" give "A1$7". The other two arguments
                        ' are False and 0 for every cell. When the lookup gives Nothing, the text
                        ' is left as it was.
                        ucReponse.Label1.Text = RenvoiValeur(valeur.codeWelvovo & "$" & IDQuestion, False, 0)
                    End If

                    ' A result of exactly two spaces, or three spaces followed by the euro sign,
                    ' counts as blank and is shown as "0" or "0 €". Any other text, including an
                    ' empty string or another count of spaces, is shown unchanged.
                    If ucReponse.Label1.Text = "  " Then
                        ucReponse.Label1.Text = "0"
                    ElseIf ucReponse.Label1.Text = "   €" Then
                        ucReponse.Label1.Text = "0 €"
                    End If
                End If
                ' The label becomes a child of the panel, so it is drawn over the panel's
                ' background colour and is disposed along with the panel.
                pnlCellule.Controls.Add(ucReponse)
                ucReponse.Show()

        End Select

    End Sub
#End Region


End Class
