Imports ZendaTro
Imports ZendaTro.DorvoTor

Public Class ucTextBoxDate
    ''' <summary>
    ''' Value handed back to sauverReponse when controleValidation fails.
    ''' </summary>
    Dim anciennevaleur As String = Nothing

    Public Property LaDate() As Date
        Get
            ' An empty mask leaves the value as DBNull, and the getter then returns Nothing, which
            ' for a Date is its minimum value; genere tests for exactly that to detect an empty
            ' field.
            If Not IsDBNull(txtdate.Value) Then
                Return CDate(txtdate.Value)
            Else
                Return Nothing
            End If

        End Get
        Set(ByVal value As Date)
            txtdate.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Question bound to this field. When it is Nothing, validation and default filling are skipped
    ''' and the help icon stays hidden.
    ''' </summary>
    Public saquestion As Question
    ''' <summary>
    ''' Holds the display and validation conditions and the default-answer settings.
    ''' controleAffichage and genere read it without a null check, so it must be set before they
    ''' run.
    ''' </summary>
    Public sonobjet As ObjetGraphique
    Public estobligatoire As Boolean

    Public Property enable() As Boolean
        Get
            Return txtdate.Enabled
        End Get
        Set(ByVal value As Boolean)
            txtdate.Enabled = value
        End Set
    End Property

    Public monlabel As ucLabel

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        Panel1.BackColor = Communs.CouleurOutil
    End Sub

    Private Function estDate() As Boolean

        Try
            If IsDate(LaDate) Then
                Return True
            Else
                MessageBoxONYX("La valeur de ce champs doit être une date sus la forme jj/mm/aaaa", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
        Catch ex As Exception
            MessageBoxONYX("La valeur de ce champs doit être une date sus la forme jj/mm/aaaa", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try

    End Function
    Public Function VerifReponse() As Boolean
        ' A blank answer counts as missing only when a question is attached and flagged mandatory;
        ' the test reads the date box's value through LaDate.
        If LaDate = Nothing AndAlso Not saquestion Is Nothing AndAlso saquestion.ReponseObligatoire Then
            MessageBoxONYX("Cette réponse est obligatoire", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        Else
            Return True
        End If
    End Function
    Public Function controleAffichage() As Boolean
        ' With a display condition, its computed result enables or disables the date box and sets
        ' both tab stops to match; without one, the control is enabled.
        If Not sonobjet.conditionAffichage Is Nothing Then
            Me.enable = Communs.Lecteur.calculer(sonobjet.conditionAffichage, True, False, False)
            txtdate.TabStop = enable
            Me.TabStop = enable
        Else
            txtdate.TabStop = True
            Me.Enabled = True
        End If
    End Function
    Public Function controleValidation() As Boolean
        Dim resultat As Boolean = True
        If Me.Enabled AndAlso Me.enable AndAlso Not saquestion Is Nothing Then

            ' For question code 987, the month gap between the current client's birth date and the
            ' entered date must lie between 672 and 1080 months (56 and 90 years times 12), and
            ' the year must not be earlier than the current year. For example, 671 months is
            ' rejected and 672 passes.
            If saquestion.Code = 987 AndAlso IsDate(txtdate.Text) Then
                Dim diffmois As Long = DateDiff(DateInterval.Month, Communs.ClientEnCours.DateNaissance, CType(txtdate.Text, Date))
                If diffmois < 672 Or diffmois > 1080 Or CType(txtdate.Text, Date).Year < Now.Year Then
                    MessageBoxONYX("L'âge de départ à la retraite doit se situer entre 56 et 90 ans et l'année de départ à la retraite ne peut pas être inférieure à l'année N.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    resultat = False
                Else
                End If
            End If

            ' Answers are recorded before the validation condition is computed, which is why the
            ' answer stored so far is kept first and the failure branch below writes anciennevaleur
            ' back through sauverReponse.
            anciennevaleur = If(Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(CType(saquestion.CodeQuestion, Integer)), Communs.monCalculateur.ReponsesAuxQuestions(CType(saquestion.CodeQuestion, Integer)).Libelle, Nothing)
            Communs.Lecteur.EnregistrerReponses(Communs.EcranEnCours, Communs.ecranModifie, Communs.FenetrePrincipale.UcQuestions1.Controls.IndexOf(Me), Nothing, Nothing, False, False)
            If Not sonobjet.conditionValidation Is Nothing Then
                ' AndAlso skips calculer when the age check already failed, but the condition's
                ' message is still shown because resultat is False.
                resultat = resultat AndAlso Communs.Lecteur.calculer(sonobjet.conditionValidation, True, True, False)
                If Not resultat Then
                    Try
                        Dim msg As String = DirectCast(Communs.monCalculateur.HtRubriques(sonobjet.conditionValidation.codeRubrique), DonneesRubriques).commentaire
                        If msg IsNot Nothing AndAlso msg.Contains("$MSG_") Or msg.Contains("$IMP_") Then
                            ' Both markers are five characters long, so the first five characters
                            ' are dropped: "$MSG_Too early" becomes "Too early". Any lookup or
                            ' cast failure is swallowed, and then no message appears.
                            msg = msg.Substring(5)
                        End If
                        MessageBoxONYX(msg, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Catch ex As Exception

                    End Try

                End If
            End If

            ' The mandatory check runs last. The label turns red on any failure and goes back to
            ' the normal text colour on success.
            resultat = resultat AndAlso Me.VerifReponse()
            If resultat Then

                If monlabel IsNot Nothing Then
                    monlabel.forecolor = Communs.CouleurDuTexte
                End If
            Else
                Communs.Lecteur.sauverReponse(CType(saquestion.CodeQuestion, Integer), anciennevaleur, False)
                If monlabel IsNot Nothing Then
                    monlabel.forecolor = Color.Red
                End If
            End If
        End If
        Return resultat


    End Function


    Public Sub genere(Optional ByVal CalculDefaut As Boolean = True)
        If Not Me.saquestion Is Nothing Then
            ' Defaults apply when the field is empty, or when the default has priority and
            ' CalculDefaut is True.
            If LaDate = Nothing OrElse (Me.sonobjet.ReponseDefautPrioritaire AndAlso CalculDefaut = True) Then

                If Not Me.sonobjet.ReponseParDefaut Is Nothing Then
                    If Me.sonobjet.TypeReponseDefaut = ObjetGraphique.eTypeReponseDefaut.Rubrique Then
                        Dim resultat As String = String.Empty
                        ' Forced recalculation is switched on only around this CalculRubrique call
                        ' and then restored, so other computations keep their own setting.
                        Dim ancienForcerRecalcul As Boolean = Communs.monCalculateur.forcerrecalcul
                        Communs.monCalculateur.forcerrecalcul = True
                        Communs.monCalculateur.CalculRubrique(DirectCast(Me.sonobjet.ReponseParDefaut, DonneesRubriques).codeRubrique, resultat, DirectCast(Me.sonobjet.ReponseParDefaut, DonneesRubriques).codeRubrique, "", False)
                        Communs.monCalculateur.forcerrecalcul = ancienForcerRecalcul
                        If Not String.IsNullOrEmpty(resultat) Then
                            If IsDate(resultat) Then
                                LaDate = CType(resultat, Date)
                            End If
                        Else
                            ' An empty computed result writes "0" into the control's Text instead
                            ' of a date.
                            Me.Text = "0"
                        End If
                    Else
                        Dim r As String = String.Empty
                        Dim monresultat As ZendaTro.DonneesReferences = Communs.monCalculateur.renvoiDonnee(DirectCast(Me.sonobjet.ReponseParDefaut, DonneesReferences).codeDonnee)
                        If Not monresultat Is Nothing Then
                            ' A reference value that is not a date leaves the field unchanged.
                            If IsDate(monresultat.valeurText) Then LaDate = CType(monresultat.valeurText, Date)
                        Else : Me.Text = "0"
                        End If
                    End If
                End If
            End If
            ' _AfficherAide starts False, so the help icon shows only after MasquerAide is set to
            ' False and the question has help text.
            If Not String.IsNullOrEmpty(saquestion.Aide) AndAlso _AfficherAide Then
                pbAide.Visible = True
            Else
                pbAide.Visible = False
            End If
        Else
            pbAide.Visible = False
        End If
    End Sub
    Private _AfficherAide As Boolean
    Public Property MasquerAide() As Boolean
        Get
            Return Not _AfficherAide
        End Get
        Set(ByVal value As Boolean)
            _AfficherAide = Not value
        End Set
    End Property

    Private Sub pbAide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbAide.Click
        If Not Me.saquestion Is Nothing Then
            ' Help opens modally, with the question's help text as content and its label as title.
            Dim laide As New frmAide
            laide.aide = Me.saquestion.Aide
            laide.titre = Me.saquestion.Libelle
            laide.ShowDialog()
            laide.Dispose()
        End If

    End Sub

End Class
