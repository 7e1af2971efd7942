Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs

''' <summary>
''' Wraps a borderless MaskedTextBox with a caption label and a help icon so that it acts as one
''' answer field of a questionnaire screen, bound to a Question (saquestion) and its display object
''' (sonobjet). genere writes the default answer and applies the formatting for the answer type,
''' while enable and controleAffichage grey the field out and reset it to a default. KeyUp regroups
''' digits while the user types. On focus the current text is kept in anciennevaleur; on Leave the
''' mandatory, numeric and consistency checks run, and a failure writes that kept value back,
''' re-records the screen's answers and returns focus to the field. Any change of text marks the
''' selected study's calculation as stale through calculok.
''' </summary>
Public Class ucTextBox
    Public saquestion As Question
    Public sonobjet As ObjetGraphique
    Public estobligatoire As Boolean
    ''' <summary>
    ''' Value captured on GotFocus and used both to roll back a rejected answer and to detect a
    ''' change. It stays Nothing until the first focus, in which case me_leave takes the current
    ''' text instead.
    ''' </summary>
    Dim anciennevaleur As String = Nothing
    Public monlabel As ucLabel
    ''' <summary>
    ''' Defaults to False, so the help icon stays hidden unless MasquerAide is set to False before
    ''' genere runs.
    ''' </summary>
    Private _AfficherAide As Boolean
    ''' <summary>
    ''' Raised for key presses on both the control itself and the inner box, so a host can subscribe
    ''' once for either source.
    ''' </summary>
    Public Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)


    Public Property ResetOnPrompt() As Boolean
        Get
            Return Me.TextBox1.ResetOnPrompt
        End Get
        Set(ByVal value As Boolean)
            Me.TextBox1.ResetOnPrompt = value

        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the inner MaskedTextBox rather than the UserControl's own text. Exceptions
    ''' are swallowed: a failed read returns "" and a failed write leaves the box unchanged.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Try
                Return Me.TextBox1.Text
            Catch ex As Exception

                Return ""
            End Try

        End Get
        Set(ByVal Value As String)
            Try

                Me.TextBox1.Text = Value

            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Write-only. KeyUp only regroups digits while this mask is empty.
    ''' </summary>
    Public WriteOnly Property mask() As String

        Set(ByVal value As String)
            Me.TextBox1.Mask = CType(value, String)
        End Set

    End Property

    ''' <summary>
    ''' Inverted view of _AfficherAide, so setting True hides the help icon on the next genere.
    ''' </summary>
    Public Property MasquerAide() As Boolean
        Get
            Return Not _AfficherAide
        End Get
        Set(ByVal Value As Boolean)
            _AfficherAide = (Not Value)
        End Set
    End Property

    Public Property enable() As Boolean

        Get
            Return Me.TextBox1.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Me.TextBox1.Enabled = Value
            If Value = True Then
                Me.Panel2.BackColor = System.Drawing.Color.White
            Else
                ' The background colour shows the state: white when enabled, the beige shade when
                ' disabled.
                Me.Panel2.BackColor = Color.FromArgb(236, 233, 216)
            End If

            ' Disabling also overwrites the text with the default answer, so a disabled question
            ' never keeps a typed value. Numeric, decimal and percentage questions fall back to
            ' "0" and others to empty.
            If Value = False Then


                If sonobjet.ReponseParDefaut IsNot Nothing Then
                    Dim reponse As String

                    If sonobjet.TypeReponseDefaut = ObjetGraphique.eTypeReponseDefaut.Rubrique Then
                        reponse = String.Empty
                        ' The rubric is computed first so that renvoiRubrique returns an
                        ' up-to-date resultat.
                        Lecteur.calculer(sonobjet.ReponseParDefaut, False, False, True)
                        reponse = monCalculateur.renvoiRubrique(DirectCast(sonobjet.ReponseParDefaut, DonneesRubriques).codeRubrique).resultat
                        ' Only Nothing counts as missing here, so an empty result is written as
                        ' is. genere instead treats an empty result like a missing one.
                        If reponse IsNot Nothing Then


                            Me.Text = reponse
                        ElseIf saquestion IsNot Nothing AndAlso (saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre) Then
                            Me.Text = "0"
                        Else
                            Me.Text = String.Empty
                        End If

                    Else
                        reponse = String.Empty
                        ' Reference-data defaults are looked up by codeDonnee. Numeric questions
                        ' take valeurNumerique and the others take valeurText.
                        Dim unedonnee As DonneesReferences = monCalculateur.renvoiDonnee(DirectCast(sonobjet.ReponseParDefaut, DonneesReferences).codeDonnee)
                        If unedonnee IsNot Nothing Then


                            If saquestion IsNot Nothing AndAlso (saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre) Then
                                Me.Text = unedonnee.valeurNumerique
                            Else
                                Me.Text = unedonnee.valeurText
                            End If
                        ElseIf saquestion IsNot Nothing AndAlso (saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre) Then
                            Me.Text = "0"
                        Else
                            Me.Text = String.Empty
                        End If
                    End If
                Else

                    ' With no default configured, questions 784, 785 and 786 keep their current
                    ' text when disabled, and every other question is reset.
                    If Me.saquestion Is Nothing OrElse (Me.saquestion.CodeQuestion <> "784" AndAlso Me.saquestion.CodeQuestion <> "785" AndAlso Me.saquestion.CodeQuestion <> "786") Then


                        If saquestion IsNot Nothing AndAlso (saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre) Then
                            Me.Text = "0"
                        Else

                            Me.Text = String.Empty
                        End If
                    End If


                End If

            End If

        End Set
    End Property

    Public Property TextAlign() As HorizontalAlignment

        Get
            Return Me.TextBox1.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            Me.TextBox1.TextAlign = Value
        End Set
    End Property
   
    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()
        ' Panel2 sits at (1,1) and is 2 pixels smaller than Panel1, so this white background is
        ' the box's face and Panel1's colour shows as a one-pixel frame around it.
        Me.Panel2.BackColor = System.Drawing.Color.White

        'Ajoutez une initialisation quelconque après l'appel InitializeComponent()
        Panel1.BackColor = CouleurOutil
        lblLegende.ForeColor = CouleurDuTexte
        lblLegende.Visible = True

        ' Replaces the font set at design time.
        Me.lblLegende.Font = New Font("verdana", 9)
        lblLegende.TabStop = False

    End Sub


    Public Property legende() As String
        Get
            Return lblLegende.Text
        End Get
        Set(ByVal value As String)

            lblLegende.Text = value
            lblLegende.Visible = True
        End Set
    End Property
    ''' <summary>
    ''' Swaps '.' and ',' to the current culture's decimal separator and writes the result back into
    ''' the box, then tries CDbl. A conversion error shows a message and returns False. Example:
    ''' under a "," culture, "12.5" becomes "12,5" and parses. Empty text counts as numeric.
    ''' </summary>
    Private Function isNumeric() As Boolean
        Try
            If Not String.IsNullOrEmpty(Me.Text) Then
                If System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                    Me.TextBox1.Text = Me.Text.Replace(".", ",")
                    Dim astuce As Double = CDbl(Me.Text)
                Else
                    Me.TextBox1.Text = Me.Text.Replace(",", ".")
                    Dim astuce As Double = CDbl(Me.Text)
                End If

            End If

            Return True


        Catch ex As Exception

            ZendaTro.Communs.MessageBoxONYX("La valeur de ce champs doit être numérique", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fails only when the text is empty and the question is mandatory, and shows the message
    ''' itself. Whitespace counts as an answer.
    ''' </summary>
    Public Function VerifReponse() As Boolean

        If String.IsNullOrEmpty(Me.Text) AndAlso saquestion IsNot Nothing Then
            If saquestion.ReponseObligatoire Then
                ZendaTro.Communs.MessageBoxONYX("Cette réponse est obligatoire", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
        End If

        Return True
    End Function
    Public Function controleAffichage() As Boolean
        If sonobjet IsNot Nothing AndAlso sonobjet.conditionAffichage IsNot Nothing Then

            ' The display condition decides the enabled state through enable, which may also reset
            ' the text. The tab stops follow it so a hidden question is skipped in the tab order.
            enable = Lecteur.calculer(sonobjet.conditionAffichage, True, False, False)
            TextBox1.TabStop = enable
            Me.TabStop = enable
        Else
            TextBox1.TabStop = True
            Me.Enabled = True
        End If
    End Function
    ''' <summary>
    ''' Returns True when no question is bound or the control is disabled, since no check runs then.
    ''' </summary>
    Public Function controleValidation() As Boolean
        Dim resultat As Boolean = True
        If IsNothing(Me.saquestion) = False Then
            If Me.Enabled AndAlso Me.enable Then
                ' The screen's answers are saved first so that the validation condition sees the
                ' value just typed. The control's index in UcQuestions1 identifies which answer is
                ' being recorded.
                Lecteur.EnregistrerReponses(EcranEnCours, ecranModifie, FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me), Nothing, Nothing, False, False)

                'Controle de coherence
                If IsNothing(sonobjet.conditionValidation) = False Then
                    resultat = Lecteur.calculer(sonobjet.conditionValidation, True, True, False)
                    If resultat = False Then
                        ' The failure message is the commentaire of the validation rubric. When it
                        ' carries $MSG_ or $IMP_, its first five characters are dropped:
                        ' "$MSG_Montant trop élevé" is shown as "Montant trop élevé".
                        Dim msg As String = CType(monCalculateur.HtRubriques(sonobjet.conditionValidation.codeRubrique), DonneesRubriques).commentaire
                        If Not String.IsNullOrEmpty(msg) Then
                            If msg.Contains("$MSG_") Or msg.Contains("$IMP_") Then
                                msg = msg.Substring(5)
                            End If
                            ZendaTro.Communs.MessageBoxONYX(msg, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If

                    End If
                End If

                ' The mandatory check runs after the consistency check, so both messages can
                ' appear for one leave.
                resultat = resultat AndAlso VerifReponse()

                If resultat Then
                    If monlabel IsNot Nothing Then monlabel.forecolor = CouleurDuTexte

                Else

                    ' On failure the stored answer for this question goes back to anciennevaleur
                    ' and the caption turns red. CInt requires CodeQuestion to be numeric.
                    Lecteur.sauverReponse(CInt((Me.saquestion.CodeQuestion)), Me.anciennevaleur, False)
                    If monlabel IsNot Nothing Then monlabel.forecolor = Color.Red

                End If

            End If

        End If
        Return resultat
    End Function
    ''' <summary>
    ''' Must run after saquestion and sonobjet are set. Without a question it only hides the help
    ''' icon.
    ''' </summary>
    Public Sub genere()
        If saquestion IsNot Nothing Then
            ' A default applies when the box is empty or when ReponseDefautPrioritaire is set. In
            ' the second case it overwrites whatever is already there.
            If String.IsNullOrEmpty(Me.Text) OrElse sonobjet.ReponseDefautPrioritaire Then
                If sonobjet.ReponseParDefaut IsNot Nothing Then


                    If sonobjet.TypeReponseDefaut = ObjetGraphique.eTypeReponseDefaut.Rubrique Then
                        Dim reponse As String = String.Empty
                        ' Here an empty rubric result is treated like a missing one and replaced
                        ' by "0" or empty.
                        Lecteur.calculer(sonobjet.ReponseParDefaut, False, False, True) 'on utilise alors le isupdate pour récupérer la valeur le la rubrique calculéé
                        reponse = monCalculateur.renvoiRubrique(DirectCast(sonobjet.ReponseParDefaut, DonneesRubriques).codeRubrique).resultat
                        If Not String.IsNullOrEmpty(reponse) Then

                            Me.Text = reponse
                        ElseIf saquestion IsNot Nothing Then
                            If saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre Then
                                Me.Text = "0"
                            Else
                                Me.Text = String.Empty
                            End If
                        End If

                    Else
                        Dim reponse As String = String.Empty
                        Dim unedonnee As DonneesReferences = monCalculateur.renvoiDonnee(DirectCast(sonobjet.ReponseParDefaut, DonneesReferences).codeDonnee)
                        If unedonnee IsNot Nothing Then


                            If saquestion IsNot Nothing Then
                                If saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre Then
                                    Me.Text = unedonnee.valeurNumerique
                                Else
                                    Me.Text = unedonnee.valeurText
                                End If
                            End If
                        ElseIf saquestion IsNot Nothing Then
                            If saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre Then
                                Me.Text = "0"
                            Else
                                Me.Text = String.Empty
                            End If

                        End If
                    End If
                ElseIf saquestion IsNot Nothing Then
                    If saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Or saquestion.TypeReponse = Question.eTypeReponse.Nombre Then
                        Me.Text = "0"
                    Else
                        Me.Text = String.Empty
                    End If

                End If
            End If

            With saquestion
                ' Amounts and integers are re-parsed and regrouped with the culture's thousands
                ' separator. Chr(160) is removed first so text that is already grouped parses
                ' again. Example: "1234567" becomes "1 234 567" in a French culture, and "#,#"
                ' rounds any fraction, so 1234.6 gives "1 235".
                Select Case .TypeReponse
                    Case Question.eTypeReponse.Montant
                        TextAlign = HorizontalAlignment.Right
                        legende = ChrW(8364)
                        ' The "0" branch exists because "#,#" formats zero as an empty string.
                        If Not String.IsNullOrEmpty(Me.Text) AndAlso Me.Text <> "0" Then
                            Me.Text = CDbl(Me.Text.Replace(Chr(160), "")).ToString("#,#")
                        Else
                            Me.Text = "0"
                        End If

                    Case Question.eTypeReponse.Nombre
                        TextAlign = HorizontalAlignment.Right
                        If Not String.IsNullOrEmpty(Me.Text) AndAlso Me.Text <> "0" Then
                            Me.Text = CDbl(Me.Text.Replace(Chr(160), "")).ToString("#,#")
                        Else
                            Me.Text = "0"
                        End If
                    Case Question.eTypeReponse.Pourcentage
                        ' Percentages keep their text unchanged and only get right alignment and
                        ' the "%" caption.
                        TextAlign = HorizontalAlignment.Right
                        legende = "%"
                End Select
            End With


            ' The icon shows only when the question has help text and MasquerAide is False.
            If Not String.IsNullOrEmpty(saquestion.Aide) AndAlso _AfficherAide Then
                Me.pbAide.Visible = True
            Else
                Me.pbAide.Visible = False
            End If


        Else
            Me.pbAide.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' True when the value has a positive fractional part. For negatives, Floor rounds down, so
    ''' -2.5 gives -2.5 - (-3) = 0.5 and counts as decimal.
    ''' </summary>
    Private Function IsDecimal(ByVal original As Double) As Boolean
        Dim x As Double

        x = Math.Floor(original)

        Return (original - x > 0)
    End Function
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        Dim mtb As MaskedTextBox = CType(sender, MaskedTextBox)
        ' Live grouping is skipped when the fourth ancestor is named UcFicheClient1, on Tab, on a
        ' trailing comma (so the decimal part can still be typed), when a mask is set, and for
        ' text of three characters or fewer.
        If mtb.Parent Is Nothing OrElse mtb.Parent.Parent Is Nothing OrElse mtb.Parent.Parent.Parent Is Nothing OrElse mtb.Parent.Parent.Parent.Parent Is Nothing OrElse mtb.Parent.Parent.Parent.Parent.Name <> "UcFicheClient1" Then
            If e.KeyCode <> Keys.Tab Then
                If Not String.IsNullOrEmpty(Me.Text) AndAlso Not Me.Text.EndsWith(",") Then
                    If Microsoft.VisualBasic.Information.IsNumeric(Me.Text) AndAlso String.IsNullOrEmpty(Me.TextBox1.Mask) AndAlso Me.Text.Length > 3 Then
                        Dim astuce As Double = CDbl(Me.Text)
                        ' Whole numbers are regrouped at every key. Decimals are regrouped only
                        ' above 999 and keep two fractional digits: 1234,56 shows as "1 234,56". The
                        ' caret is moved to the end because replacing the text resets it.
                        If IsDecimal(astuce) Then
                            If Math.Floor(astuce) > 999 Then
                                Me.Text = CDbl(Me.Text.Replace(Chr(160), "")).ToString("#,#.##")
                                Me.TextBox1.SelectionStart = Me.Text.Length
                            End If
                        Else
              
                            Me.Text = CDbl(Me.Text.Replace(Chr(160), "")).ToString("#,#")
                            Me.TextBox1.SelectionStart = Me.Text.Length
                        End If
                    End If
                End If
            End If
        End If
    End Sub
        Public Sub Me_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, TextBox1.KeyPress
            RaiseEvent KeyPress(sender, e)

        End Sub
        Private Sub ucTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus

            ' Selecting everything makes typing replace the old answer. The value kept here is the
            ' rollback value used by me_leave and controleValidation.
            Me.TextBox1.SelectAll()
            anciennevaleur = Me.TextBox1.Text


        End Sub

        Public Sub me_leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
            ' No checks run on the FicheClient screen or when no screen is current.
            If EcranEnCours <> "FicheClient" AndAlso EcranEnCours IsNot Nothing Then
                Dim reponsevalide = True
                Dim condValid As Boolean = True

                ' Covers a leave without a prior GotFocus on the inner box.
                If anciennevaleur Is Nothing Then anciennevaleur = Me.Text


                If IsNothing(Me.saquestion) = False Then
                    If reponsevalide Then
                        If saquestion.ReponseObligatoire Then
                            reponsevalide = reponsevalide AndAlso VerifReponse()
                        End If

                    End If

                    If reponsevalide AndAlso saquestion.TypeReponse = Question.eTypeReponse.Montant Or saquestion.TypeReponse = Question.eTypeReponse.Nombre Or saquestion.TypeReponse = Question.eTypeReponse.Pourcentage Then

                        reponsevalide = reponsevalide AndAlso isNumeric()

                    End If
                End If
                If IsNothing(sonobjet) = False Then

                    If reponsevalide Then

                        ' The consistency check runs only when the earlier checks passed.
                        ' Otherwise condValid stays True and the result stays False.
                        condValid = controleValidation()

                    End If


                    reponsevalide = If(reponsevalide = False, False, condValid)


                End If

                If Not reponsevalide Then

                    ' Rejected input is replaced by the value held at focus, the answers are
                    ' re-saved so the stored answer matches the restored text, and focus is pulled
                    ' back so the user stays on the field.
                    Me.Text = anciennevaleur
                    Lecteur.EnregistrerReponses(EcranEnCours, ecranModifie, FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me), Nothing, Nothing, False, False)

                    Me.Focus()

                Else
                    Try
                        ' On success, the visibility of the sibling controls is recomputed from
                        ' the new answers. A failure there is logged and not rethrown.
                        Lecteur.affichemasquecontroles(Me.Parent, True)
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "ucTextBox.me_leave() /  Lecteur.affichemasquecontroles(Me.Parent) : ", LoggingManager.eTypeLogApplication.Applicatif_OuvertureEcran)
                    End Try
                End If
                ' Compared after any rollback, so a restored value does not mark the calculation
                ' stale.
                If anciennevaleur <> Me.Text Then
                    calculok(EtudeSelectionnee) = False
                End If

            End If

        End Sub

        Private Sub pbAide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbAide.Click
            If saquestion IsNot Nothing Then
                ' Modal dialog showing the question's help text, titled with its label.
                Dim faide As New frmAide
                faide.aide = saquestion.Aide
                faide.titre = saquestion.Libelle
                faide.ShowDialog()
                faide.Dispose()
            End If

        End Sub

        Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
            ' Marks the calculation stale only once a rollback value exists and a study is
            ' selected, so defaults written by genere before the first focus do not invalidate it.
            If IsNothing(anciennevaleur) = False AndAlso EtudeSelectionnee > 0 AndAlso anciennevaleur <> Me.Text Then
                calculok(EtudeSelectionnee) = False
            End If
        End Sub
    End Class
