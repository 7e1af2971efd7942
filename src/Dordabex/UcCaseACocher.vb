Imports ZendaTro

''' <summary>
''' Shows one yes/no question as a checkbox, tied to a Question and its ObjetGraphique, with an
''' optional help picture. The host calls controleAffichage to enable the box from its display
''' condition and push default answers. It calls controleValidation to colour monlabel. Every change
''' of the check state, from a click or from a default set in code, reaches me_checkedchanged. That
''' handler saves the answers of the hosting question panel using this control's position, then
''' refreshes the panel's controls.
''' </summary>
Public Class UcCaseACocher : Inherits Windows.Forms.UserControl

    Public saquestion As Question
    Public sonobjet As ObjetGraphique
    Private etatprecedentb1 As Boolean
    Public monlabel As ucLabel

    ''' <summary>
    ''' Setting a value different from the current one raises CheckStateChanged, so a value assigned
    ''' in code is saved just like a user click.
    ''' </summary>
    Public Property Checked() As Boolean
        Get
            Return Me.CheckBox1.Checked
        End Get
        Set(ByVal value As Boolean)
            If saquestion.CodeQuestion = "747" Then
                CheckBox1.Checked = CheckBox1.Checked
            End If
            Me.CheckBox1.Checked = value
            etatprecedentb1 = value
        End Set
    End Property
    Private _AfficherAide As Boolean
    ''' <summary>
    ''' Stored inverted in _AfficherAide. Only the Load handler reads it, so a change after loading
    ''' does not show or hide the help picture.
    ''' </summary>
    Public Property MasquerAide() As Boolean
        Get
            Return Not (_AfficherAide)
        End Get
        Set(ByVal value As Boolean)
            _AfficherAide = Not (value)
            If value = True Then
                Me.Size = New System.Drawing.Size(45, 19)
            Else
                Me.Size = New System.Drawing.Size(20, 20)
            End If

        End Set

    End Property
    Public Sub New(ByVal unequestion As Question, ByVal unobjet As ObjetGraphique)
        InitializeComponent()
        saquestion = unequestion
        sonobjet = unobjet
    End Sub

    ''' <summary>
    ''' A missing validation condition counts as valid. When monlabel is set, it turns red on
    ''' failure and otherwise takes the shared text colour.
    ''' </summary>
    Public Function controleValidation() As Boolean
        '********************************************************************************************
        ' Fonction qui effectue les contrôles
        '********************************************************************************************
        Dim btestOk As Boolean = True

        If Not (sonobjet.conditionValidation Is Nothing) Then
            btestOk = Communs.Lecteur.calculer(sonobjet.conditionValidation, True, False, False)
        End If

        If Not (monlabel Is Nothing) Then
            If btestOk Then
                monlabel.forecolor = Communs.CouleurDuTexte
            Else
                monlabel.forecolor = Color.Red
            End If
        End If

        Return btestOk
    End Function

    Public Sub me_checkedchanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckStateChanged
        '********************************************************************************************
        ' Faire apparaître les scénarios associés à une réponse
        '********************************************************************************************

        ' Modifier questionnaire uniquement si l'onglet en cours
        '--------------------
        If Communs.EcranEnCours <> "FicheClient" And Not Communs.EcranEnCours Is Nothing Then
            Try
                ' IndexOf returns -1 when this box is not a direct child of the question panel,
                ' and then nothing is saved. Otherwise that position is the index passed to
                ' EnregistrerReponses.
                If Communs.FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me) <> -1 Then

                    Communs.Lecteur.EnregistrerReponses(Communs.EcranEnCours, _
                                                Communs.ecranModifie, _
                                                CInt(Communs.FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me)), _
                                                Nothing, _
                                                Nothing, _
                                                False, _
                                                False)

                    Communs.Lecteur.affichemasquecontroles(Communs.FenetrePrincipale.UcQuestions1, False)

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True in every path. Its work is the side effects on Enabled, TabStop and Checked.
    ''' </summary>
    Public Function controleAffichage(Optional ByVal ReinitValeur As Boolean = True) As Boolean

        Dim btestOk As Boolean = True
        ' Vérifier l'affichage
        '--------------------
        If Not sonobjet.conditionAffichage Is Nothing Then
            ' TabStop follows the condition only in this branch; with no condition, TabStop is
            ' left as it was.
            Me.Enabled = Communs.Lecteur.calculer(sonobjet.conditionAffichage, False, False, False)
            Me.TabStop = Me.Enabled
        Else
            Me.Enabled = True
        End If

        ' Si défaut prioritaire à la valeur enregistrée
        '----------------------------------------------

        If Not Enabled Or (sonobjet.ReponseDefautPrioritaire AndAlso ReinitValeur) Then
            ' Defaults are pushed when the box is disabled, or when the default takes priority and
            ' ReinitValeur is True. With no ReponseParDefaut, the current answer is kept.
            If Not sonobjet.ReponseParDefaut Is Nothing Then
                If CType(sonobjet, ZendaTro.ObjetGraphique).TypeReponseDefaut = ZendaTro.ObjetGraphique.eTypeReponseDefaut.Rubrique Then

                    Dim valeurretournee As String = String.Empty

                    ' forcerrecalcul is forced on for this one computation and then put back, so
                    ' the caller's setting is unchanged afterwards.
                    Dim RecalculValeurBAsculeEnCours As Boolean = Communs.monCalculateur.forcerrecalcul
                    Communs.monCalculateur.forcerrecalcul = True
                    Communs.monCalculateur.CalculRubrique(CType(CType(sonobjet, ObjetGraphique).ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, valeurretournee, CType(CType(sonobjet, ObjetGraphique).ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, "", False)
                    Communs.monCalculateur.forcerrecalcul = RecalculValeurBAsculeEnCours
                    If Not (valeurretournee Is Nothing) Then
                        ' Only the exact text "Oui" checks the box; "oui", "Non" or an empty
                        ' result all leave it unchecked.
                        Me.Checked = ("Oui" = valeurretournee)
                    Else
                        Me.Checked = False
                    End If
                Else
                    Dim valeurretournee As String = String.Empty
                    Dim madonnee As DonneesReferences

                    ' Other default types are read as reference data by codeDonnee; when no data
                    ' comes back, the box is unchecked.
                    madonnee = Communs.monCalculateur.renvoiDonnee(CType(CType(sonobjet, ObjetGraphique).ReponseParDefaut, DonneesReferences).codeDonnee)

                    If Not (madonnee Is Nothing) Then
                        Me.Checked = ("Oui" = madonnee.valeurText)
                    Else
                        Me.Checked = False
                    End If
                End If
            End If
        End If
        Return btestOk

    End Function

    Private Sub pbAide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbAide.Click
        ' Quand clic sur l'image : affichage de l'aide
        '*********************************************

        If Not Me.saquestion Is Nothing Then
            ' Opens the help modally, with the question's help text as content and its label as
            ' title. Without a question, nothing happens.
            Dim frm As New Dordabex.frmAide
            frm.aide = Me.saquestion.Aide
            frm.titre = Me.saquestion.Libelle
            frm.ShowDialog()
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shadows UserControl.Enabled and touches only the inner checkbox, so the user control itself
    ''' and its help picture stay enabled.
    ''' </summary>
    Public Overloads Property Enabled() As Boolean
        Get
            Return CheckBox1.Enabled
        End Get
        Set(ByVal value As Boolean)
            CheckBox1.Enabled = value
        End Set
    End Property

    Private Sub UcCaseACocher_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The help picture appears only if a question is set, its help text is not empty and help
        ' is not masked.
        If Not saquestion Is Nothing AndAlso Not String.IsNullOrEmpty(saquestion.Aide) AndAlso _AfficherAide Then
            Me.pbAide.Visible = True
        Else
            Me.pbAide.Visible = False
        End If
    End Sub
End Class
