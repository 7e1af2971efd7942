Imports System.Windows.Forms
Imports ZendaTro.Welvovo.Core

Public Class ucComboBox

    ''' <summary>
    ''' Question shown by this control; its code, help text, title and mandatory flag are read here,
    ''' and ChangementValeurSelectionnee reads its code without a null check whenever the control is
    ''' enabled.
    ''' </summary>
    Public saquestion As ZendaTro.Question
    ''' <summary>
    ''' Screen object that supplies the display condition, the validation condition and the default
    ''' answer settings; controleAffichage, ChargementCombo and controleValidation read it without a
    ''' null check, so it has to be assigned before the control loads.
    ''' </summary>
    Public sonobjet As ZendaTro.ObjetGraphique
    ''' <summary>
    ''' Key passed to Question.ListeQuestion to find the question whose answer list is loaded; it is
    ''' set only by the constructor.
    ''' </summary>
    Private _numeroQuestion As String
    Private _index As Integer
    'Indique si les réponses possibles sont en cours de chargement:
    Private encoursdechargement As Boolean = False
    ''' <summary>
    ''' Set while a change made by the user is being processed; while it is True, controleAffichage
    ''' does not rebuild the list, so the user's new selection is not wiped by a reload.
    ''' </summary>
    Private _EnCoursDeSelectionHumaine As Boolean = False
    ''' <summary>
    ''' Previously saved answer, given either as its label or as its code; ChargementCombo
    ''' preselects the matching item, and Nothing lets the default answer apply.
    ''' </summary>
    Private _anciennereponse As String
    ''' <summary>
    ''' Full padded text of the last accepted item; it is restored when a change fails validation
    ''' and compared with the new item to detect a real change.
    ''' </summary>
    Private _itemAncienneReponse As String = String.Empty
    ''' <summary>
    ''' False by default, so the help icon stays hidden unless MasquerAide is set to False.
    ''' </summary>
    Private _AfficherAide As Boolean

#Region "Props"

    ''' <summary>
    ''' Stored inverted: MasquerAide = False sets _AfficherAide to True.
    ''' </summary>
    Public Property MasquerAide() As Boolean
        Get
            Return Not _AfficherAide
        End Get
        Set(ByVal value As Boolean)
            _AfficherAide = Not value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Optional label that controleValidation turns red on failure and back to the normal text
    ''' colour on success.
    ''' </summary>
    Public monlabel As ucLabel
    Private ComboTemp As ComboBox

    ''' <summary>
    ''' The question number is stored before InitializeComponent, because the Load handler later
    ''' uses it to fetch the answer list.
    ''' </summary>
    Public Sub New(ByVal NumeroQuestion As String)

        _numeroQuestion = NumeroQuestion

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        Me.BackColor = Color.Transparent
        Panel1.BackColor = Dordabex.Communs.CouleurOutil
        ComboBox1.Visible = True
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub

    ''' <summary>
    ''' Setting the index raises ComboBox1.SelectedIndexChanged when the index changes, which saves
    ''' and validates through ChangementValeurSelectionnee; an out-of-range value throws, the
    ''' exception is swallowed and the selection stays as it was.
    ''' </summary>
    Public Property SelectedIndex() As Integer
        Get
            Return ComboBox1.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            Try
                _index = value
                ComboBox1.SelectedIndex = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property AncienneReponse() As String
        Get
            Return _anciennereponse
        End Get
        Set(ByVal value As String)
            _anciennereponse = value
        End Set
    End Property

    ''' <summary>
    ''' Evaluates the display condition to enable or disable the control and its tab stop, then
    ''' either clears the answer, reprocesses the current selection, or reloads the list.
    ''' </summary>
    Public Function controleAffichage() As Boolean

        Dim resultatCondition As Boolean

        ' With no display condition the control is always enabled.
        If Me.sonobjet.conditionAffichage IsNot Nothing Then
            resultatCondition = Communs.Lecteur.calculer(Me.sonobjet.conditionAffichage, True)
            Me.Enabled = resultatCondition
            ComboBox1.TabStop = Me.Enabled
        Else
            ComboBox1.TabStop = True
            Me.Enabled = True
        End If

        'Reset la réponse si réponse non visible:
        If Not Me.Enabled AndAlso (Me.sonobjet.ReponseDefautPrioritaire = False OrElse Me.sonobjet.ReponseParDefaut Is Nothing) Then
            SelectedIndex = -1
        ElseIf Dordabex.Communs.EcranEnCours = "BRCE_Compl" AndAlso saquestion IsNot Nothing AndAlso saquestion.CodeQuestion = "146" Then
            ChangementValeurSelectionnee(False)
        Else
            ' Guards against re-entry, since selecting items inside ChargementCombo raises
            ' SelectedIndexChanged and can lead back here.
            If encoursdechargement = False AndAlso _EnCoursDeSelectionHumaine = False Then
                encoursdechargement = True
                ChargementCombo()
            End If
        End If

    End Function

    ''' <summary>
    ''' Loads the list once unless controleAffichage already started a load; the help icon appears
    ''' only when the question has help text and help is not masked.
    ''' </summary>
    Private Sub ucComboBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If encoursdechargement = False Then
            encoursdechargement = True
            ChargementCombo()
        End If

        If saquestion IsNot Nothing AndAlso Not String.IsNullOrEmpty(saquestion.Aide) AndAlso Me._AfficherAide Then
            pbAide.Visible = True
        Else
            pbAide.Visible = False
        End If

 
    End Sub

    ''' <summary>
    ''' Rebuilds the item list from the question's answer list, hides answers whose rule fails,
    ''' preselects the previous answer, then applies the default answer where allowed.
    ''' </summary>
    Private Sub ChargementCombo()

        Try

            ' Only the first returned question is used; an empty result leaves the list untouched.
            Dim listequestion As List(Of ZendaTro.Question) = ZendaTro.Question.ListeQuestion(_numeroQuestion)
            If listequestion.Count > 0 Then
                ' On doit avoir une seule question
                Dim laquestion As ZendaTro.Question = listequestion(0)
                laquestion.ListeConditionsAffichages = ZendaTro.Question.RempliListeConditionDAffichages(sonobjet)

                'tranfert des datas:
                ComboBox1.Items.Clear()

                Dim listereponse As New List(Of ZendaTro.TypeReponseListe)

                Dim nombrereponses As Integer = 0
                listereponse = ZendaTro.TypeReponseListe.Liste(laquestion.CodeListe)
                nombrereponses = listereponse.Count
                If nombrereponses > 0 Then
                    For i As Integer = 0 To nombrereponses - 1
                        Dim afficher As Boolean = True
                        Dim unetypereponse As ZendaTro.TypeReponseListe = listereponse(i)
                        'Contrôles sur les conditions d'affichage:
                        If laquestion.ListeConditionsAffichages IsNot Nothing AndAlso laquestion.ListeConditionsAffichages.Count > 0 Then
                            ' The display condition is looked up by answer code and gives a rubric
                            ' number; zero or less means the answer has no condition.
                            Dim condition As Integer = laquestion.ListeConditionsAffichages(unetypereponse.Code)
                            If condition > 0 Then
                                Dim resultat_calcul As String = String.Empty
                                Dim resultat_calcul_condition As ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.Vide
                                ' The calculator is reset before each condition so that one
                                ' answer's result does not carry into the next.
                                Communs.monCalculateur.preparerCalculateur()
                                Communs.monCalculateur.ReinitDatatableRubrique()
                                resultat_calcul_condition = Communs.monCalculateur.CalculRubrique(condition, resultat_calcul, condition)
                                ' An answer is hidden only when the calculation status is OK and
                                ' the result is not "1": status OK with "0" hides it, status OK with
                                ' "1" shows it, and any other status shows it.
                                If resultat_calcul_condition = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK AndAlso resultat_calcul <> "1" Then
                                    afficher = False
                                End If
                            End If
                        End If

                        If afficher Then

                            ' The label is padded to 1000 characters and the code is appended, so
                            ' the code sits out of view; for label "TNS", 997 spaces follow, and
                            ' splitting on 500 spaces gives back "TNS".
                            Dim item As String = unetypereponse.Libelle & Space(1000 - unetypereponse.Libelle.Length) & unetypereponse.Code
                            ComboBox1.Items.Add(item)

                            ' A match on either the label or the code selects the item; if several
                            ' match, the last one wins.
                            If _anciennereponse = unetypereponse.Libelle Or _anciennereponse = unetypereponse.Code Then
                                ComboBox1.SelectedItem = item
                                _itemAncienneReponse = item
                            End If

                        End If

                    Next

                    ' The default applies when there is no previous answer, or when the default is
                    ' a priority and so overrides the previous answer.
                    If _anciennereponse Is Nothing OrElse sonobjet.ReponseDefautPrioritaire Then

                        If Me.sonobjet.ReponseParDefaut Is Nothing = False Then

                            If Me.sonobjet.TypeReponseDefaut = ZendaTro.ObjetGraphique.eTypeReponseDefaut.Rubrique Then
                                Dim reponse As String = String.Empty

                                Dim forcerrecalcul As Boolean = Communs.monCalculateur.forcerrecalcul
                                ' forcerrecalcul is forced to True for this computation and then
                                ' restored, so the shared calculator flag is unchanged for other
                                ' callers.
                                Communs.monCalculateur.forcerrecalcul = True
                                Communs.monCalculateur.CalculRubrique(DirectCast(Me.sonobjet.ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique, reponse, DirectCast(Me.sonobjet.ReponseParDefaut, ZendaTro.DonneesRubriques).codeRubrique)
                                Communs.monCalculateur.forcerrecalcul = forcerrecalcul
                                If reponse IsNot Nothing Then
                                    ' The computed text is turned into an item index by
                                    ' RenvoiIndexLibelleCombo.
                                    ComboBox1.SelectedIndex = ZendaTro.Communs.RenvoiIndexLibelleCombo(ComboBox1, reponse)
                                Else
                                    SelectedIndex = -1
                                End If
                            Else
                                Dim reponse As String = String.Empty
                                ' A default that is not computed names a reference data item, and
                                ' that item's text value selects the entry.
                                Dim donnee As ZendaTro.DonneesReferences = Communs.monCalculateur.renvoiDonnee(DirectCast(Me.sonobjet.ReponseParDefaut, ZendaTro.DonneesReferences).codeDonnee)
                                If donnee Is Nothing = False Then
                                    ComboBox1.SelectedIndex = ZendaTro.Communs.RenvoiIndexLibelleCombo(ComboBox1, donnee.valeurText)
                                Else
                                    SelectedIndex = -1
                                End If
                            End If
                        Else
                            SelectedIndex = -1
                        End If

                    ElseIf Me.Enabled = False Then
                        ' When a previous answer exists and the default is not a priority, a
                        ' disabled control is cleared.
                        SelectedIndex = -1
                    End If

                End If

            End If

            encoursdechargement = False
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucComboBox.ChargementCombo")
            encoursdechargement = False
        End Try

    End Sub

    Private Sub ucComboBox_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        ' The panel colour is taken again from Communs.CouleurOutil each time the visibility
        ' changes.
        Panel1.BackColor = Dordabex.Communs.CouleurOutil

    End Sub

    Public Sub me_selectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged

        ' The change is treated as made by the user only when the list itself has focus.
        ChangementValeurSelectionnee(True, ComboBox1.Focused)

    End Sub


#Region "Aide des Combos"

    ''' <summary>
    ''' Opens a modal help window that shows the question's help text, with the question label as
    ''' its title.
    ''' </summary>
    Private Sub pbAide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbAide.Click

        If Not Me.saquestion Is Nothing Then
            Using fenetreAide As New frmAide
                fenetreAide.aide = Me.saquestion.Aide
                fenetreAide.titre = Me.saquestion.Libelle
                fenetreAide.ShowDialog()
            End Using
        End If

    End Sub

#End Region

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        ' Clearing raises SelectedIndexChanged, so the empty answer goes through the same save and
        ' validation path; for a mandatory question it fails validation and the previous item is
        ' restored.
        Me.ComboBox1.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Checks the mandatory answer first, and runs the rule-based check only if that passes; a
    ''' message is shown only when the rule's comment carries a "$MSG_" or "$IMP_" marker.
    ''' </summary>
    Public Function controleValidation() As Boolean

        Dim resultatconditions As Boolean

        resultatconditions = True

        If Me.Enabled And Me.saquestion Is Nothing = False Then
            If Me.saquestion.ReponseObligatoire = True Then
                resultatconditions = Me.ComboBox1.SelectedIndex > -1
            End If
        End If

        If resultatconditions AndAlso Me.sonobjet.conditionValidation IsNot Nothing Then
            resultatconditions = Communs.Lecteur.calculer(Me.sonobjet.conditionValidation, True, True)
            If resultatconditions = False Then
                Dim msg As String = DirectCast(Communs.monCalculateur.HtRubriques(Me.sonobjet.conditionValidation.codeRubrique), ZendaTro.DonneesRubriques).commentaire
                If msg IsNot Nothing AndAlso (msg.Contains("$MSG_") Or msg.Contains("$IMP_")) Then
                    ' Removes the five marker characters: "$MSG_Montant invalide" becomes "Montant
                    ' invalide".
                    msg = msg.Substring(5)
                    ZendaTro.Communs.MessageBoxONYX(msg, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If

        If Me.monlabel IsNot Nothing Then
            If resultatconditions Then
                monlabel.forecolor = Communs.CouleurDuTexte
            Else
                monlabel.forecolor = Color.Red
            End If
        End If

        Return resultatconditions

    End Function

    ''' <summary>
    ''' Runs the cross-question updates for one screen, saves the answers, validates the new
    ''' selection, restores the old item on failure, and refreshes sibling display when the answer
    ''' really changed.
    ''' </summary>
    Public Sub ChangementValeurSelectionnee(Optional ByVal AvecControleAffichage As Boolean = True, Optional ByVal estUneActionHumaine As Boolean = False)

        Dim modifierreponse As Boolean = False

        Try
            Dim reponse As String
            Dim LstCtrls() As System.Windows.Forms.Control

            If estUneActionHumaine Then
                _EnCoursDeSelectionHumaine = True
            End If
            ' Runs only when enabled and when the question already has a recorded answer; reponse
            ' starts as that recorded label.
            If Me.Enabled AndAlso Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(Me.saquestion.CodeQuestion) Then
                reponse = Communs.monCalculateur.ReponsesAuxQuestions(Me.saquestion.CodeQuestion).Libelle
                If Dordabex.Communs.EcranEnCours = "BRCE_Compl" Then
                    Select Case Me.saquestion.CodeQuestion
                        Case "145"
                            ' Compares the text before the 500-space padding, which is the visible
                            ' label.
                            If Split(Me.ComboBox1.SelectedItem, Space(500))(0) = "TNS" Then
                                ' Looks for "REP_146" among the parent's direct children only
                                ' (False does not search deeper).
                                LstCtrls = Me.Parent.Controls.Find("REP_146", False)
                                If LstCtrls.Length = 1 Then
                                    With DirectCast(LstCtrls(0), ucComboBox)
                                        .ChangementValeurSelectionnee(False, estUneActionHumaine)
                                        .controleAffichage()
                                    End With
                                End If
                                Communs.Lecteur.CocheAutomatiqueCarriereFuture("", "RG", Me.Parent, estUneActionHumaine)
                            Else
                                ' If question 146 has no recorded answer, reponse keeps this
                                ' question's own recorded label.
                                If Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(146) Then
                                    reponse = Communs.monCalculateur.ReponsesAuxQuestions.Item(146).Libelle
                                    If Split(reponse, Space(500))(0).Contains("Commercial") Then
                                        reponse = "ORGANIC"
                                    ElseIf Split(reponse, Space(500))(0).Contains("Artisan") Then
                                        reponse = "AVA"
                                    End If
                                End If
                                Communs.Lecteur.CocheAutomatiqueCarriereFuture("RG", reponse, Me.Parent, estUneActionHumaine)
                            End If
                        Case "146"
                            ' Maps the recorded (previous) answer of 146 to "ORGANIC" or "AVA",
                            ' and does the same for the new selection below; any other label is
                            ' passed as its text.
                            If Split(reponse, Space(500))(0).Contains("Commercial") Then
                                reponse = "ORGANIC"
                            ElseIf Split(reponse, Space(500))(0).Contains("Artisan") Then
                                reponse = "AVA"
                            End If
                            If Split(Me.ComboBox1.SelectedItem, Space(500))(0).Contains("Commercial") Then
                                Communs.Lecteur.CocheAutomatiqueCarriereFuture("ORGANIC", reponse, Me.Parent, estUneActionHumaine)
                            ElseIf Split(Me.ComboBox1.SelectedItem, Space(500))(0).Contains("Artisan") Then
                                Communs.Lecteur.CocheAutomatiqueCarriereFuture("AVA", reponse, Me.Parent, estUneActionHumaine)
                            Else
                                Communs.Lecteur.CocheAutomatiqueCarriereFuture(Split(Me.ComboBox1.SelectedItem, Space(500))(0), reponse, Me.Parent, estUneActionHumaine)
                            End If
                    End Select
                End If
            End If
            ' Answers are not saved on "FicheClient" or when no screen is current.
            If Communs.EcranEnCours <> "FicheClient" AndAlso Communs.EcranEnCours IsNot Nothing Then
                ' While loading, saving happens only when a default is being applied: a priority
                ' default, or any default when there is no previous answer; AndAlso binds tighter
                ' than OrElse here.
                If encoursdechargement = False OrElse (sonobjet.ReponseDefautPrioritaire AndAlso Me.sonobjet.ReponseParDefaut IsNot Nothing) OrElse Me.sonobjet.ReponseParDefaut IsNot Nothing AndAlso String.IsNullOrEmpty(_anciennereponse) Then
                    Try
                        Communs.Lecteur.EnregistrerReponses(Communs.EcranEnCours, Communs.ecranModifie, Communs.FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me))
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "ucComboBox.ChangementValeurSelectionnee : EnregistrerReponses()")
                    End Try


                    ' The non-short-circuit And makes controleValidation run, and recolour the
                    ' label, even when the control is disabled.
                    Dim controleGlobal As Boolean = Me.controleValidation() And Me.Enabled

                    If Me.saquestion IsNot Nothing AndAlso (controleGlobal And Me.saquestion.ReponseObligatoire) Then
                        controleGlobal = controleGlobal And Me.ComboBox1.SelectedIndex > -1
                        If controleGlobal = False Then
                            ZendaTro.Communs.MessageBoxONYX("Cette réponse est obligatoire", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                    If Me.Enabled = True Then
                        If controleGlobal = False Then
                            ' Restoring the old item raises SelectedIndexChanged again, and that
                            ' pass finds the item unchanged.
                            Me.ComboBox1.SelectedItem = _itemAncienneReponse
                        Else
                            'La réponse est modifiée:
                            If _itemAncienneReponse <> Convert.ToString(Me.ComboBox1.SelectedItem) Then
                                _itemAncienneReponse = Convert.ToString(Me.ComboBox1.SelectedItem)
                                ' Storing the extracted label lets a later reload preselect this
                                ' answer.
                                Me._anciennereponse = ZendaTro.Communs.RenvoiLibelleCombo(Me._itemAncienneReponse)
                                modifierreponse = True
                            Else
                                modifierreponse = False
                            End If
                        End If
                    End If

                End If
            End If

            ' Sibling controls are re-evaluated only after a real change, which avoids a cascade
            ' of refreshes on a selection that changed nothing.
            If AvecControleAffichage Then
                If modifierreponse Then
                    Communs.Lecteur.affichemasquecontroles(Me.Parent, False)
                End If
            End If
            ' Recolours the label for whatever selection now stands, including a restored one.
            Me.controleValidation()
            _EnCoursDeSelectionHumaine = False
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucComboBox.ChangementValeurSelectionnee")
            _EnCoursDeSelectionHumaine = False
        End Try

    End Sub

End Class
