Imports ZendaTro.Welvovo.Core
Imports ZendaTro
Imports ZendaTro.Dordabex
Imports Dordabex.Communs.Communs

''' <summary>
''' Un objet graphique est défini comme étant un onglet Description
''' Le getter/setter "Description" permet de récupérer le mémo contenant la description de Dordabex
''' </summary>
Public Class ucPreconisation
    ''' <summary>
    ''' Supplies both the record list and the display condition; it must be set before Load, because
    ''' Load calls AfficherDonnees, which reads it, and a failure there is only logged.
    ''' </summary>
    Public sonobjet As ZendaTro.ObjetGraphique

#Region "Déclaration de variables"
    ''' <summary>
    ''' These are set only in Load and applied there to the title, the description and the border
    ''' panel.
    ''' </summary>
    Private _couleurTexte As System.Drawing.Color
    Private _couleurFond As System.Drawing.Color
    Private _couleurBordure As System.Drawing.Color
    Private _policeTexte As System.Drawing.Font
    Private _policeTitre As System.Drawing.Font
#End Region

#Region "Propriétés accessibles en Get/Set"
    Public Property Description() As String
        Get
            ' Rtf is returned whenever it is non-empty, so a value read here can be passed back to
            ' the setter and keep its formatting.
            If Not String.IsNullOrEmpty(Me.lblDescription.Rtf) Then
                Return Me.lblDescription.Rtf
            Else
                Return Me.lblDescription.Text
            End If
        End Get
        Set(ByVal Value As String)
            ' Only a value that begins exactly with {\rtf1 is loaded as RTF. For example,
            ' "Bonjour" goes to Text and "{\rtf1\ansi ...}" goes to Rtf. A Nothing value throws
            ' here.
            If Value.StartsWith("{\rtf1") Then
                Me.lblDescription.Rtf = Value
            Else
                Me.lblDescription.Text = Value
            End If
        End Set
    End Property

    Public Property Titre As String
        Get
            Return Me.lblTitre.Text
        End Get
        Set(ByVal Value As String)
            Me.lblTitre.Text = Value
        End Set
    End Property
#End Region

#Region "Evènements de la classe"
    Private Sub ucPreconisation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            '***** On initialise les variables diverses *****
            _couleurTexte = System.Drawing.Color.Black
            _couleurFond = System.Drawing.Color.White
            ' Panel1 is 755x358 and the description sits at (1,1) with a size of 753x356, so this
            ' grey shows as a one-pixel border around it.
            _couleurBordure = System.Drawing.Color.FromArgb(135, 136, 138)

            'Polices
            _policeTexte = New System.Drawing.Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Point)
            _policeTitre = New System.Drawing.Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Point)

            '***** On massacre (gentiment) les couleurs et la police du contrôle de saisie de description *****
            Me.lblDescription.ForeColor = _couleurTexte
            Me.lblDescription.Font = _policeTexte
            Me.lblDescription.BackColor = _couleurFond

            Me.lblTitre.ForeColor = CouleurDuTexte
            Me.lblTitre.Font = _policeTitre
            Me.lblTitre.BackColor = _couleurFond

            '***** On massacre la couleur de bordure du usercontrol *****
            Me.Panel1.BackColor = _couleurBordure


            '***** On se met en mode normal *****
            Me.Cursor = Cursors.Default

            '***** On identifie le champ Nom comme un champ non modfiable ****
            Me.lblTitre.Tag = Nothing

            ' This runs after the styling, so the first content is drawn with the fonts and
            ' colours set above.
            AfficherDonnees()
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucPreconisation.Load")
        End Try
    End Sub
#End Region

#Region "Méthodes Spécifiques DordabexClient"
    ''' <summary>
    ''' Cette méthode est appelée lorsque la page DordabexClient de préconisation est activée
    ''' Elle habille à zéro le contrôle graphique de la preconisation 
    ''' NB : Le code ne peut pas se trouver dans la fenêtre initiale (pourquoi ??)
    ''' </summary>
    Public Function controleAffichage() As Boolean
        ' The parent must be a ucQuestions whose Tag is an EcranDordabexClient; only dynamic
        ' screens are refreshed, and the others keep what Load displayed.
        If Me.Parent.Tag IsNot Nothing Then
            If CType(CType(Me.Parent, ucQuestions).Tag, EcranDordabexClient).EstDynamique Then AfficherDonnees()
        End If
    End Function

    Public Sub AfficherDonnees()
        Dim mafiche As Fiche
        Dim strDescription As String
        Try
            Cursor = Cursors.WaitCursor
            'Si des fiches ont été importés via l'affichage dynamique
            'alors on sélectionne la fiche dont le libellé suit le libellé de l'onglet active
            If Me.sonobjet.ListeFiches IsNot Nothing AndAlso Me.sonobjet.ListeFiches.Count > 0 Then
                Dim maListeFiche As ArrayList = Me.sonobjet.ListeFiches
                ' Both fields are cleared first, so if no record passes UcRapports1.affiche they
                ' stay empty.
                Me.lblTitre.Text = String.Empty
                Me.lblDescription.Text = String.Empty
                ' The first record accepted by affiche wins, and Exit For means later matches are
                ' ignored.
                For Each maFiche In maListeFiche
                    If FenetrePrincipale.UcRapports1.affiche(maFiche, True, False) Then
                        If (maFiche.Description.StartsWith("{\rtf1")) Then
                            Me.lblDescription.Rtf = maFiche.Description
                        Else
                            Me.lblDescription.Text = maFiche.Description
                        End If
                        ' The first two characters of the name are dropped, so "01Conseil" becomes
                        ' "Conseil". A one-character name throws, and the error is logged.
                        If Not String.IsNullOrEmpty(maFiche.Nom) Then Me.lblTitre.Text = maFiche.Nom.Substring(2)
                        Exit For
                    End If
                Next
            Else
                'Sinon, on affiche simplement la description telle qu'elle est stockée dans l'onglet Dordabex
                If Me.sonobjet.conditionAffichage IsNot Nothing AndAlso Me.sonobjet.conditionAffichage.codeRubrique > 0 Then
                    ' The condition is evaluated before its comment is read from monCalculateur
                    ' under the same codeRubrique, which must be positive to reach here.
                    Lecteur.calculer(Me.sonobjet.conditionAffichage, True, False, True)
                    strDescription = CType(monCalculateur.renvoiRubrique(Me.sonobjet.conditionAffichage.codeRubrique), DonneesRubriques).commentaire
                    If Not String.IsNullOrEmpty(strDescription) Then
                        ' If the text begins with $MSG_, the first five characters are
                        ' cut. This removes only a leading marker, so "$MSG_Texte" gives "Texte".
                        If strDescription.StartsWith("$MSG_") Then
                            strDescription = strDescription.Substring(5)
                        End If
                        ' This branch never clears the fields, so an empty comment leaves whatever
                        ' was displayed before.
                        If (strDescription.StartsWith("{\rtf1")) Then
                            Me.lblDescription.Rtf = strDescription
                        Else
                            Me.lblDescription.Text = strDescription
                        End If
                    End If
                End If
            End If
            Cursor = Cursors.Default
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the control keeps its current content.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucPreconisation.AfficherDonnees")
            Cursor = Cursors.Default
        End Try
    End Sub

#End Region

End Class
