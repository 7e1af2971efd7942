Imports ZendaTro.Communs

Public Class UcOuiNon
    ''' <summary>
    ''' Supplies the required-answer flag, the help text and the help title; when Nothing, the
    ''' required check and the help icon are skipped.
    ''' </summary>
    Public saquestion As ZendaTro.Question
    ''' <summary>
    ''' Holds the display and validation conditions and the default answer; it must be set before
    ''' validation, display control or Load, which read it without a check.
    ''' </summary>
    Public sonobjet As ZendaTro.ObjetGraphique
    ''' <summary>
    ''' Last value written through Cheacked, compared with RadioButton1 after a change to tell
    ''' whether the answer really moved.
    ''' </summary>
    Dim etatprecedentb1 As Boolean
    Public monlabel As ucLabel
    ''' <summary>
    ''' Stored inverted behind MasquerAide, so the default False keeps the help icon hidden unless
    ''' MasquerAide is set to False before Load.
    ''' </summary>
    Private _AfficherAide As Boolean

    ''' <summary>
    ''' When True, the change handler skips the retirement recalculation prompt but still saves the
    ''' answers.
    ''' </summary>
    Public InitEnCours As Boolean

    Public Property Cheacked() As Boolean
        Get
            Return RadioButton1.Checked
        End Get
        Set(ByVal value As Boolean)
            ' etatprecedentb1 is updated before a button moves, so the CheckedChanged raised by
            ' this assignment finds it equal to RadioButton1 and does not mark the calculation
            ' stale; only user clicks can do that.
            etatprecedentb1 = value
            If value Then
                RadioButton1.Checked = True

            Else
                ' Checking Non unchecks Oui through the shared panel, so a False always leaves Non
                ' selected, even if no answer was chosen before.
                RadioButton2.Checked = True
            End If
        End Set
    End Property

    Public Property MasquerAide As Boolean
        Get
            Return Not _AfficherAide
        End Get
        Set(value As Boolean)
            _AfficherAide = Not value
        End Set
    End Property
    Public Sub New(ByVal unequestion As ZendaTro.Question, ByVal unobjet As ZendaTro.ObjetGraphique)
        ' cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Me.saquestion = unequestion
        Me.sonobjet = unobjet
    End Sub
    ''' <summary>
    ''' Passes when the validation condition, if any, evaluates true and, for an enabled control
    ''' whose question requires an answer, one button is checked. Example: required, enabled,
    ''' neither checked gives False and a red caption.
    ''' </summary>
    Public Function controleValidation() As Boolean

        Dim ok As Boolean = True

        If Not sonobjet.conditionValidation Is Nothing Then
            ok = Communs.Communs.Lecteur.calculer(sonobjet.conditionValidation, True, False, False)
        End If

        ' Me.Enabled is the property declared below, i.e. RadioButton2.Enabled, so a control
        ' disabled by its display condition is never flagged for a missing answer.
        If ok And Me.Enabled And saquestion IsNot Nothing AndAlso saquestion.ReponseObligatoire Then
            ok = ok And (Me.RadioButton1.Checked Or Me.RadioButton2.Checked)
        End If

        If monlabel IsNot Nothing Then
            If ok Then
                monlabel.forecolor = Communs.Communs.CouleurDuTexte
            Else
                monlabel.forecolor = Color.Red
            End If

        End If
        Return ok
    End Function

    ''' <summary>
    ''' Only RadioButton1 is wired, but both buttons share a panel, so choosing either one changes
    ''' RadioButton1 and lands here. Nothing happens while the current screen is "FicheClient" or
    ''' unset.
    ''' </summary>
    Public Sub me_checkedchanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If Communs.Communs.EcranEnCours <> "FicheClient" And (Not Communs.Communs.EcranEnCours Is Nothing) Then
            Dim ok As Boolean = True

            If ok And Not saquestion Is Nothing AndAlso saquestion.ReponseObligatoire Then
                ok = ok And (Me.RadioButton1.Checked Or Me.RadioButton2.Checked)
                If ok = False Then
                    MessageBoxONYX("Cette réponse est obligatoire", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
            End If


            ' A failed required check keeps focus on the control and skips saving entirely.
            If ok = False Then
                Me.Focus()

            Else

                Try
                    Dim monparent As Object = Me.Parent
                    If InitEnCours = False Then
                        ' Only for question code "1132" and outside initialisation, the user is
                        ' asked whether to recompute the date in control "REP_987": the hardship
                        ' departure date when Oui is checked, the normal one otherwise. If that
                        ' control is absent from the question panel, answering Yes changes
                        ' nothing.
                        If saquestion IsNot Nothing AndAlso CType(saquestion, ZendaTro.ObjetGraphique).CodeQuestion = "1132" Then
                            Dim controlRGPD As ucTextBoxDate
                            controlRGPD = Nothing
                            If Communs.Communs.FenetrePrincipale.UcQuestions1.Controls.ContainsKey("REP_987") Then
                                controlRGPD = CType(Communs.Communs.FenetrePrincipale.UcQuestions1.Controls("REP_987"), ucTextBoxDate)
                            End If
                            Dim Msg As String
                            If Cheacked Then
                                Msg = "La reconnaissance de la  pénibilité donne la possibilité à l'assuré de partir en retraite dès 60 ans. Souhaitez-vous que le logiciel opére un recalcul du départ en retraite?"
                            Else
                                Msg = "La non reconnaissance de la  pénibilité retire la possibilité à l'assuré de partir en retraite dès 60 ans. Souhaitez-vous que le logiciel opére un recalcul du départ en retraite?"
                            End If
                            If MsgBox(Msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                If Cheacked Then
                                    If Not controlRGPD Is Nothing Then
                                        ' The "dd/MM/yyyy" pattern always writes two-digit day and
                                        ' month and a four-digit year.
                                        controlRGPD.txtdate.Text = Format(LecteurScenario.CalculDateDepartPenibilite(), "dd/MM/yyyy") '18.07.2011 : Changement de CStr --> Format()
                                    End If
                                Else
                                    If Not controlRGPD Is Nothing Then
                                        '18.07.2011 : Changement de CStr --> Format()
                                        controlRGPD.txtdate.Text = Format(LecteurScenario.CalculDateDepartNormal(), "dd/MM/yyyy")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The answer is saved by this control's index in the main question panel, or
                    ' else in a parent recognised by the type name "Dordabex.ucQuestions"; the
                    ' visibility of sibling controls is then refreshed. Any exception in the block
                    ' is shown to the user with its message.
                    If Communs.Communs.FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me) <> -1 Then
                        Communs.Communs.Lecteur.EnregistrerReponses(Communs.Communs.EcranEnCours, Communs.Communs.ecranModifie, Communs.Communs.FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me), Nothing, Nothing, False, False) 'pour les controles dans le ucquestion
                        Communs.Communs.Lecteur.affichemasquecontroles(Communs.Communs.FenetrePrincipale.UcQuestions1, False)
                    ElseIf Not monparent Is Nothing AndAlso monparent.ToString = "Dordabex.ucQuestions" Then
                        Communs.Communs.Lecteur.EnregistrerReponses(Communs.Communs.EcranEnCours, Communs.Communs.ecranModifie, Me.Parent.Controls.IndexOf(Me), CType(Me.Parent, Dordabex.ucQuestions), Nothing, False, False)
                        Communs.Communs.Lecteur.affichemasquecontroles(Me.Parent, False)
                    End If
                Catch ex As Exception
                    MessageBoxONYX(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
            ' A difference from the last programmatic value means the user changed the answer, so
            ' the result stored for the selected study is marked as needing recalculation.
            If Not Me.etatprecedentb1 = Me.RadioButton1.Checked Then
                Communs.Communs.calculok.Item(Communs.Communs.EtudeSelectionnee) = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enables the control from its display condition, then reapplies the default answer when the
    ''' control ends up disabled, or when the default takes priority and ReinitValeur is True.
    ''' Example: disabled with no default configured ends on Non.
    ''' </summary>
    Public Function controleAffichage(Optional ReinitValeur As Boolean = True) As Boolean
        If Not sonobjet.conditionAffichage Is Nothing Then
            Me.Enabled = Communs.Communs.Lecteur.calculer(sonobjet.conditionAffichage, True)
            ' TabStop follows Enabled only when a condition exists; without one it keeps its
            ' previous value.
            Me.TabStop = Me.Enabled
        Else
            Me.Enabled = True

        End If
        If Me.Enabled = False OrElse (sonobjet.ReponseDefautPrioritaire AndAlso ReinitValeur) Then
            If Not sonobjet.ReponseParDefaut Is Nothing Then
                If sonobjet.TypeReponseDefaut = ZendaTro.ObjetGraphique.eTypeReponseDefaut.Rubrique Then
                    Dim valeur As String = String.Empty
                    ' The calculator's forcerrecalcul flag is saved, forced True for this rubric,
                    ' then restored, so this call leaves the shared setting as it found it.
                    Dim forcerecalcul As Boolean = Communs.Communs.monCalculateur.forcerrecalcul
                    Communs.Communs.monCalculateur.forcerrecalcul = True
                    ' The rubric code is passed twice, and valeur is read afterwards as the
                    ' computed answer.
                    Communs.Communs.monCalculateur.CalculRubrique(CType(sonobjet.ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, valeur, CType(sonobjet.ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, "")
                    Communs.Communs.monCalculateur.forcerrecalcul = forcerecalcul
                    If Not valeur Is Nothing Then
                        ' Only the exact text "Oui" selects Oui; any other text, including a
                        ' different case, selects Non.
                        Me.Cheacked = ("Oui" = valeur)
                    Else
                        Me.Cheacked = False
                    End If
                Else
                    Dim valeur As String = String.Empty
                    ' For a reference default, the text of the looked-up data item is compared
                    ' with "Oui"; a missing item gives Non.
                    Dim Donnee As ZendaTro.DonneesReferences = Communs.Communs.monCalculateur.renvoiDonnee(CType(sonobjet.ReponseParDefaut, ZendaTro.DonneesReferences).codeDonnee)
                    If Donnee IsNot Nothing Then
                        Me.Cheacked = ("Oui" = Donnee.valeurText)
                    Else
                        Me.Cheacked = False
                    End If
                End If
            Else
                Me.Cheacked = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Opens the question's help text in a modal dialog titled with the question label; does
    ''' nothing without a question.
    ''' </summary>
    Private Sub pbAide_Click(sender As System.Object, e As System.EventArgs) Handles pbAide.Click
        If Not saquestion Is Nothing Then
            Dim aide As New frmAide
            aide.aide = saquestion.Aide
            aide.titre = saquestion.Libelle
            aide.ShowDialog()
            aide.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Overloads hides the UserControl's Enabled: only the two buttons are switched, the help icon
    ''' stays active, and reading returns RadioButton2's state. Code holding this control through a
    ''' Control reference reaches the base property instead.
    ''' </summary>
    Public Overloads Property Enabled() As Boolean
        Get
            Return RadioButton2.Enabled
        End Get
        Set(ByVal value As Boolean)
            RadioButton2.Enabled = value
            RadioButton1.Enabled = value
        End Set

    End Property

    Private Sub UcOuiNon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults apply only when no button is checked yet. Unlike controleAffichage, the
        ' calculator is prepared first, a missing result leaves the answer unset instead of
        ' forcing Non, and without a configured default Non is selected.
        If Me.RadioButton1.Checked = False AndAlso Me.RadioButton2.Checked = False Then
            If Not sonobjet.ReponseParDefaut Is Nothing Then
                If sonobjet.TypeReponseDefaut = ZendaTro.ObjetGraphique.eTypeReponseDefaut.Rubrique Then
                    Dim valeur As String = String.Empty
                    Dim forcerecalcul As Boolean = Communs.Communs.monCalculateur.forcerrecalcul

                    Communs.Communs.monCalculateur.preparerCalculateur()

                    Communs.Communs.monCalculateur.forcerrecalcul = True
                    Communs.Communs.monCalculateur.CalculRubrique(CType(sonobjet.ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, valeur, CType(sonobjet.ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, "")
                    Communs.Communs.monCalculateur.forcerrecalcul = forcerecalcul
                    If Not valeur Is Nothing Then
                        Me.Cheacked = ("Oui" = valeur)
                    End If
                Else
                    Dim valeur As String = String.Empty
                    Dim Donnee As ZendaTro.DonneesReferences = Communs.Communs.monCalculateur.renvoiDonnee(CType(sonobjet.ReponseParDefaut, ZendaTro.DonneesReferences).codeDonnee)
                    If Donnee IsNot Nothing Then
                        Me.Cheacked = ("Oui" = Donnee.valeurText)
                    End If
                End If
            Else
                Me.RadioButton2.Checked = True
            End If
        End If

        ' The help icon shows only when the question has non-empty help and MasquerAide was False
        ' at Load; later changes to MasquerAide are not reflected.
        If Not Me.saquestion Is Nothing AndAlso (Not String.IsNullOrEmpty(saquestion.Aide)) Then
            If _AfficherAide = True Then
                Me.pbAide.Visible = True
            Else
                Me.pbAide.Visible = False
            End If

        Else
            Me.pbAide.Visible = False
        End If
    End Sub
End Class
