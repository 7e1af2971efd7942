Imports System.Windows.Forms

Imports ZendaTro
Imports Dordabex.Communs


''' <summary>
''' Builds a table of pension schemes under a fixed header row, keeps the questionnaire screen
''' around it in line, and computes a recommendation and an income cap on demand. The constructor
''' fills the table through AjouteLignesRegimes, which also records in _listeNumerosQuestions every
''' question code tied to any scheme; RepositionneQuestions reads that list, so it can only do its
''' work after construction. Each row added grows pnlCases, whose Resize handler grows the control
''' and pushes the recommendation panel down. RepositionneQuestions then shifts the screen's other
''' controls by the gap from the expected height. BtnCalculer_Click reads the scheme checkboxes on
''' the parent, runs the scheme rubrics through Lecteur, fills the two result labels and writes the
''' cap into monCalculateur.HtDonnees.
''' </summary>
Public Class ucTabCumulEmploiRetraite

    ''' <summary>
    ''' Height the host screen was laid out for; RepositionneQuestions moves the controls below this
    ''' table by the gap between this value and the real height.
    ''' </summary>
    Private _hauteurInitialeTheorique As Integer
    ''' <summary>
    ''' Question codes of every scheme in the list, whether its row is shown or not; filled only by
    ''' AjouteLignesRegimes and used by RepositionneQuestions to pick out scheme questions on the
    ''' host screen.
    ''' </summary>
    Private _listeNumerosQuestions As ArrayList

    ''' <summary>
    ''' Rows are built after InitializeComponent, so the header labels already have the sizes and
    ''' positions that each row's cells copy.
    ''' </summary>
    Public Sub New(ByVal HauteurTheorique As Integer)
        MyBase.New()
        InitializeComponent()
        Me._hauteurInitialeTheorique = HauteurTheorique
        AjouteLignesRegimes()
    End Sub

    ''' <summary>
    ''' Rebuilds pnlCases with one 60-pixel row per shown scheme: a name label under the first
    ''' header and three empty bordered panels under the other three. Any exception is logged and
    ''' ends the build, keeping the rows added so far.
    ''' </summary>
    Private Sub AjouteLignesRegimes()
        Dim listeRegimes As ArrayList
        Dim leRegime As ZendaTro.Regimes
        Dim rub As ZendaTro.DonneesRubriqueCalcul = Nothing
        Dim bAjout As Boolean = False
        Dim i As Integer = 0

        Try

            ' A new list on each call, so codes from an earlier build do not remain.
            Me._listeNumerosQuestions = New ArrayList

            ' Outside the two generator display modes the schemes come from the calculator; in
            ' either generator mode the full list from Regimes.ListeRegimes is used.
            If Not TypeLogiciel = Communs.ETypeLogiciel.AffichageEcranDepuisGenerateur AndAlso Not TypeLogiciel = Communs.ETypeLogiciel.AffichageTableauDepuisGenerateur Then
                listeRegimes = monCalculateur.ArrayListeRegimes
            Else
                listeRegimes = ZendaTro.Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
            End If

            pnlCases.Controls.Clear()
            ' When the height changes this fires pnlCases_Resize, which shrinks the control back
            ' to header plus recommendation panel before any row is added.
            pnlCases.Height = 0
            pnlCases.Refresh()

            If listeRegimes.Count > 0 Then

                For j As Integer = 0 To listeRegimes.Count - 1
                    leRegime = CType(listeRegimes(j), ZendaTro.Regimes)

                    'Si rubrique affichage -> la tester
                    '--> Et si rubrique affichage on enregistre pas le regime mais il faut DEBARASSER DES QUESTIONS
                    If TypeLogiciel = Communs.ETypeLogiciel.AffichageEcranDepuisGenerateur OrElse TypeLogiciel = Communs.ETypeLogiciel.AffichageTableauDepuisGenerateur Then
                        'si affichage du generateur on ne garde que les cases
                        bAjout = True
                    Else
                        ' A scheme whose display rubric is held by the calculator is shown only
                        ' when that rubric computes to the text "1". Without a rubric, or with one
                        ' the calculator does not hold, the scheme is shown. RepositionneQuestions
                        ' repeats this test and must stay in step with it, or it will hide
                        ' questions for rows that are on screen.
                        If leRegime.RubAffichage IsNot Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubAffichage.codeRubrique) Then
                            rub = CType(monCalculateur.HtRubriques.Item(leRegime.RubAffichage.codeRubrique), DonneesRubriqueCalcul)
                            Lecteur.calculer(rub, True, False, False)
                            bAjout = (rub.resultat = "1")
                        Else
                            bAjout = True
                        End If
                    End If

                    ' Codes are recorded before the bAjout test, so hidden schemes' questions are
                    ' in the list too; RepositionneQuestions needs them to find what to move and
                    ' hide.
                    If leRegime.QuestionRegLiquide IsNot Nothing Then
                        Me._listeNumerosQuestions.Add(leRegime.QuestionRegLiquide.CodeQuestion)
                    End If
                    If leRegime.QuestionRegComplLiquide1 IsNot Nothing Then
                        Me._listeNumerosQuestions.Add(leRegime.QuestionRegComplLiquide1.CodeQuestion)
                    End If
                    If leRegime.QuestionRegComplLiquide2 IsNot Nothing Then
                        Me._listeNumerosQuestions.Add(leRegime.QuestionRegComplLiquide2.CodeQuestion)
                    End If
                    If leRegime.QuestionMemeEmployeur IsNot Nothing Then
                        Me._listeNumerosQuestions.Add(leRegime.QuestionMemeEmployeur.CodeQuestion)
                    End If
                    If leRegime.QuestionAutreEmployeur IsNot Nothing Then
                        Me._listeNumerosQuestions.Add(leRegime.QuestionAutreEmployeur.CodeQuestion)
                    End If

                    If bAjout Then
                        Dim lblNomRegime = New System.Windows.Forms.Label
                        lblNomRegime.AutoSize = False
                        ' Each row starts one pixel above the current panel bottom, so
                        ' neighbouring borders overlap. For example, rows land at y 0, 58 and 117,
                        ' and after three rows the panel is 177 high, which matches the bottom
                        ' edge of the last row.
                        If pnlCases.Height > 0 Then
                            lblNomRegime.Location = New System.Drawing.Point(0, pnlCases.Height - 1)
                        Else
                            lblNomRegime.Location = New System.Drawing.Point(0, 0)
                        End If
                        ' The width and x of each cell copy the header above it at build time;
                        ' later Resize events move only the headers, not these cells.
                        lblNomRegime.Size = New System.Drawing.Size(lblEntete1.Width, 60)
                        lblNomRegime.BackColor = System.Drawing.Color.FromArgb(253, 217, 92)
                        lblNomRegime.ForeColor = System.Drawing.Color.White
                        lblNomRegime.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
                        lblNomRegime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
                        lblNomRegime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                        lblNomRegime.Text = leRegime.Libelle
                        lblNomRegime.Padding = New System.Windows.Forms.Padding(5)
                        lblNomRegime.Name = "lblNom_" & leRegime.Code
                        pnlCases.Controls.Add(lblNomRegime)


                        Dim pnlResult2 = New Panel()
                        pnlResult2.BackColor = System.Drawing.Color.Transparent
                        pnlResult2.Location = New System.Drawing.Point(lblEntete2.Location.X, lblNomRegime.Location.Y)
                        pnlResult2.Size = New System.Drawing.Size(lblEntete2.Width, 60)
                        pnlResult2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                        pnlCases.Controls.Add(pnlResult2)

                        Dim pnlResult3 = New Panel()
                        pnlResult3.BackColor = System.Drawing.Color.Transparent
                        pnlResult3.Location = New System.Drawing.Point(lblEntete3.Location.X, lblNomRegime.Location.Y)
                        pnlResult3.Size = New System.Drawing.Size(lblEntete3.Width, 60)
                        pnlResult3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                        pnlCases.Controls.Add(pnlResult3)

                        Dim pnlResult4 = New Panel()
                        pnlResult4.BackColor = System.Drawing.Color.Transparent
                        pnlResult4.Location = New System.Drawing.Point(lblEntete4.Location.X, lblNomRegime.Location.Y)
                        pnlResult4.Size = New System.Drawing.Size(lblEntete4.Width, 60)
                        pnlResult4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                        pnlCases.Controls.Add(pnlResult4)

                        ' Each increase fires pnlCases_Resize, so the whole control grows and
                        ' pnlPréconisation moves down once per row.
                        pnlCases.Height += 59

                    End If

                    i += 1
                Next

            End If


        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so a failed build leaves a partial table and
            ' a partial code list.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucTabCumulEmploiRetraite.AjouteLignesRegimes", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Dordabex)
        End Try

    End Sub

    ''' <summary>
    ''' Splits the width into four header columns that overlap by one pixel. For a width of 680,
    ''' lblEntete1 is 680 - 510 = 170, lblEntete2 and lblEntete3 are 171, and lblEntete4 is 170.
    ''' They start at x 0, 169, 339 and 509, so the last one ends at 679.
    ''' </summary>
    Private Sub ucTabCumulEmploiRetraite_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
        ' Taking the first column as what remains after three rounded quarters absorbs the
        ' rounding from CInt.
        Me.lblEntete1.Width = Me.Width - CInt(3 * Me.Width / 4)
        Me.lblEntete2.Width = CInt(Me.Width / 4) + 1
        Me.lblEntete3.Width = CInt(Me.Width / 4) + 1
        Me.lblEntete4.Width = CInt(Me.Width / 4)

        'positionner les controles
        Me.lblEntete2.Location = New System.Drawing.Point(lblEntete1.Width + lblEntete1.Location.X - 1, 0)
        ' Each header is placed from the previous one's new position, so this order must be kept.
        Me.lblEntete3.Location = New System.Drawing.Point(lblEntete2.Width + lblEntete2.Location.X - 1, 0)
        Me.lblEntete4.Location = New System.Drawing.Point(lblEntete3.Width + lblEntete3.Location.X - 1, 0)

    End Sub

    ''' <summary>
    ''' Keeps the control as tall as its three parts: header (60), table and recommendation panel
    ''' (260), less 2 pixels for overlapping borders. With three rows (177) the control becomes 495
    ''' high and pnlPréconisation moves to y 236; with no rows it is 318 high and the panel sits at
    ''' y 59.
    ''' </summary>
    Private Sub pnlCases_Resize(sender As Object, e As System.EventArgs) Handles pnlCases.Resize
        Me.Height = Me.pnlEntete.Height + pnlCases.Height + pnlPréconisation.Height - 2
        Me.pnlPréconisation.Location = New System.Drawing.Point(0, pnlEntete.Height + pnlCases.Height - 1)
    End Sub

    ''' <summary>
    ''' For each hidden scheme, moves the screen's scheme questions up one row and hides that
    ''' scheme's own questions, then shifts every other control below this table by the height
    ''' difference. Only the direct children of monEcran are scanned, and their positions are
    ''' compared with Me.Location, so they must share one coordinate space with this control.
    ''' </summary>
    Public Sub RepositionneQuestions(ByRef monEcran As System.Windows.Forms.Control)
        Dim listeRegimes As ArrayList
        Dim leRegime As ZendaTro.Regimes
        Dim rub As ZendaTro.DonneesRubriqueCalcul = Nothing
        Dim bAjout As Boolean = False
        Dim i As Integer = 0
        Dim cpt As Integer = 0


        Try
            ' In either display mode from the generator, all schemes come from
            ' Regimes.ListeRegimes; otherwise the calculator's list is used.
            If TypeLogiciel = Communs.ETypeLogiciel.AffichageEcranDepuisGenerateur OrElse TypeLogiciel = Communs.ETypeLogiciel.AffichageTableauDepuisGenerateur Then
                listeRegimes = ZendaTro.Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
            Else
                listeRegimes = monCalculateur.ArrayListeRegimes
            End If

            If listeRegimes.Count > 0 Then


                For j As Integer = 0 To listeRegimes.Count - 1
                    leRegime = CType(listeRegimes(j), ZendaTro.Regimes)

                    'Si rubrique affichage -> la tester
                    '--> Et si rubrique affichage on enregistre pas le regime mais il faut DEBARASSER DES QUESTIONS
                    If TypeLogiciel = Communs.ETypeLogiciel.AffichageEcranDepuisGenerateur OrElse TypeLogiciel = Communs.ETypeLogiciel.AffichageTableauDepuisGenerateur Then
                        'si affichage du generateur on ne garde que les cases
                        bAjout = True
                    Else
                        ' Same display test as in AjouteLignesRegimes, computed again, so a row
                        ' hidden there is treated as hidden here as long as the rubric gives the
                        ' same result.
                        If leRegime.RubAffichage IsNot Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubAffichage.codeRubrique) Then
                            rub = CType(monCalculateur.HtRubriques.Item(leRegime.RubAffichage.codeRubrique), DonneesRubriqueCalcul)
                            Lecteur.calculer(rub, True, False, False)
                            bAjout = (rub.resultat = "1")
                        Else
                            bAjout = True
                        End If
                    End If

                    ' cpt counts the shown schemes met so far; it sets how far down the table a
                    ' hidden scheme's questions begin.
                    If Not bAjout Then
                        'Detruire les questions desactivees
                        For Each ctrl As Control In monEcran.Controls
                            ' Or evaluates both sides, but each side checks the type name with
                            ' AndAlso before casting, so neither cast is reached for the wrong
                            ' type. A question code from any scheme qualifies here, not only this
                            ' scheme's codes.
                            If (ctrl.GetType.FullName = "Dordabex.UcCaseACocher" AndAlso _
                                Me._listeNumerosQuestions.Contains(CType(CType(ctrl, Dordabex.UcCaseACocher).saquestion, ZendaTro.ObjetGraphique).CodeQuestion)) _
                            Or (ctrl.GetType.FullName = "Dordabex.ucLabel" AndAlso CType(ctrl, Dordabex.ucLabel).sonobjet IsNot Nothing AndAlso Me._listeNumerosQuestions.Contains(CType(ctrl, Dordabex.ucLabel).sonobjet.CodeQuestion)) Then
                                'on decale toutes celles situees sous les questions desactivees..
                                If ctrl.Location.Y > (59 * cpt) + 60 + Me.Location.Y Then
                                    ' Scheme questions lying more than 60 + 59 * cpt pixels below
                                    ' the table top move up one row (59). For example, with one
                                    ' shown scheme before, the bound is 119 below Me.Location.Y.
                                    ' This runs once per hidden scheme, so a question below
                                    ' several hidden rows moves up several times.
                                    ctrl.Location = New System.Drawing.Point(ctrl.Location.X, ctrl.Location.Y - 59)
                                End If

                                'pour les cases a cocher, on decoche et l'on masque si besoin
                                If ctrl.GetType.FullName = "Dordabex.UcCaseACocher" Then
                                    ' Only the checkboxes of this scheme's five questions are
                                    ' unchecked and hidden; other schemes' questions were only
                                    ' moved.
                                    Dim saquestion As ZendaTro.Question = CType(ctrl, Dordabex.UcCaseACocher).saquestion

                                    If ((Not leRegime.QuestionRegLiquide Is Nothing AndAlso saquestion.CodeQuestion = leRegime.QuestionRegLiquide.CodeQuestion) _
                                        OrElse (Not leRegime.QuestionRegComplLiquide1 Is Nothing AndAlso saquestion.CodeQuestion = leRegime.QuestionRegComplLiquide1.CodeQuestion) _
                                        OrElse (Not leRegime.QuestionRegComplLiquide2 Is Nothing AndAlso saquestion.CodeQuestion = leRegime.QuestionRegComplLiquide2.CodeQuestion) _
                                        OrElse (Not leRegime.QuestionMemeEmployeur Is Nothing AndAlso saquestion.CodeQuestion = leRegime.QuestionMemeEmployeur.CodeQuestion) _
                                        OrElse (Not leRegime.QuestionAutreEmployeur Is Nothing AndAlso saquestion.CodeQuestion = leRegime.QuestionAutreEmployeur.CodeQuestion)) Then
                                        ' Unchecking before hiding means BtnCalculer_Click, which
                                        ' reads these boxes, cannot count a hidden scheme as
                                        ' cumulating through an old tick.
                                        CType(ctrl, Dordabex.UcCaseACocher).CheckBox1.Checked = False
                                        ctrl.Visible = False

                                    End If

                                ElseIf ctrl.GetType.FullName = "Dordabex.ucLabel" Then
                                    If Not CType(ctrl, Dordabex.ucLabel).sonobjet Is Nothing Then
                                        ' Labels are matched by the same five codes; they are only
                                        ' hidden, having no value to clear.
                                        Dim quesCode As String = CType(ctrl, Dordabex.ucLabel).sonobjet.CodeQuestion
                                        If (Not leRegime.QuestionRegLiquide Is Nothing AndAlso quesCode = leRegime.QuestionRegLiquide.CodeQuestion) _
                                            OrElse (Not leRegime.QuestionRegComplLiquide1 Is Nothing AndAlso quesCode = leRegime.QuestionRegComplLiquide1.CodeQuestion) _
                                            OrElse (Not leRegime.QuestionRegComplLiquide2 Is Nothing AndAlso quesCode = leRegime.QuestionRegComplLiquide2.CodeQuestion) _
                                            OrElse (Not leRegime.QuestionMemeEmployeur Is Nothing AndAlso quesCode = leRegime.QuestionMemeEmployeur.CodeQuestion) _
                                            OrElse (Not leRegime.QuestionAutreEmployeur Is Nothing AndAlso quesCode = leRegime.QuestionAutreEmployeur.CodeQuestion) Then
                                            ctrl.Visible = False

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Else
                        'on avance le compteur de case ajoutée
                        cpt += 1
                    End If

                    i += 1
                Next

                ' Every control that is neither a scheme question nor this table moves by
                ' Me.Height - _hauteurInitialeTheorique. With a theoretical height of 393 and an
                ' actual height of 495 they move 102 down; at 318 they move 75 up. The move is
                ' relative to current positions, so each call applies it again.
                For Each ctrl As Control In monEcran.Controls
                    If Not ((ctrl.GetType.FullName = "Dordabex.UcCaseACocher" AndAlso _
                        Me._listeNumerosQuestions.Contains(CType(CType(ctrl, Dordabex.UcCaseACocher).saquestion, ZendaTro.ObjetGraphique).CodeQuestion)) _
                        Or (ctrl.GetType.FullName = "Dordabex.ucLabel" AndAlso CType(ctrl, Dordabex.ucLabel).sonobjet IsNot Nothing AndAlso Me._listeNumerosQuestions.Contains(CType(ctrl, Dordabex.ucLabel).sonobjet.CodeQuestion))) _
                            AndAlso Not ctrl.Name = Me.Name Then
                        'on decale toutes celles situees sous le tableau..
                        If ctrl.Location.Y > Me.Location.Y Then
                            ' Only controls whose top lies below this table's top move; anything
                            ' beside or above it stays.
                            ctrl.Location = New System.Drawing.Point(ctrl.Location.X, ctrl.Location.Y - _hauteurInitialeTheorique + Me.Height)
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucTabCumulEmploiRetraite.RepositionneQuestions", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Dordabex)
        End Try

    End Sub

    ''' <summary>
    ''' Each click saves the answers and scans the schemes in calculator order for one the user
    ''' marked as combining work and retirement. It shows that scheme's recommendation and income
    ''' cap, falls back to the first rubrics met when none is found, and stores the cap as the
    ''' answer keyed by numQuestion. Errors are logged and leave the labels as far as they got.
    ''' </summary>
    Private Sub BtnCalculer_Click(sender As System.Object, e As System.EventArgs) Handles BtnCalculer.Click
        Dim rubPreco As ZendaTro.DonneesRubriqueCalcul = Nothing
        Dim rubMontantLimite As ZendaTro.DonneesRubriqueCalcul = Nothing
        Dim estCumuleur As Boolean = False
        Dim montantReduc As String = String.Empty
        ' Key of the answer slot in HtDonnees that receives the cap; it is removed at the start of
        ' each click and written again at the end.
        Dim numQuestion As Integer = 1095


        'on lance le calcul + affichage de la réduc
        Try
            ' Clearing first lets the fallback test after the loop see whether a scheme filled the
            ' text during this click.
            lblPreconisation.Text = String.Empty
            BtnCalculer.Text = "Rafraichir"
            If Me.Parent.GetType.FullName = "Dordabex.ucQuestions" Then
                ' Answers on the current screen are saved first, so the rubrics below compute from
                ' what is on screen now.
                Lecteur.EnregistrerReponses(Communs.EcranEnCours, False, -1, Nothing, Nothing, False, False)
            End If

            ' The previous cap is removed before any rubric is computed.
            If Not monCalculateur.HtDonnees.Item(numQuestion) Is Nothing Then monCalculateur.HtDonnees.Remove(numQuestion)

            ' estCumuleur is reset for each scheme, and the loop ends at the first scheme that
            ' sets it.
            For Each leRegime As ZendaTro.Regimes In monCalculateur.ArrayListeRegimes
                estCumuleur = False

                'cumul inactivite entre regimes
                If Not leRegime.QuestionMemeEmployeur Is Nothing AndAlso Me.Parent.Controls.Find("REP_" & leRegime.QuestionMemeEmployeur.CodeQuestion, True).Length = 1 Then
                    ' The same-employer checkbox is found by the name "REP_" plus its question
                    ' code anywhere under the parent, and is used only when exactly one match
                    ' exists. A match of another type makes the cast throw, and the click ends in
                    ' the Catch.
                    Dim unUcCaseACocher As UcCaseACocher = CType(Me.Parent.Controls.Find("REP_" & leRegime.QuestionMemeEmployeur.CodeQuestion, True)(0), UcCaseACocher)

                    ' rubPreco keeps the recommendation rubric of the first scheme that reaches
                    ' this point, as the fallback used after the loop.
                    If rubPreco Is Nothing Then
                        If Not leRegime.RubPreconisation Is Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubPreconisation.codeRubrique) Then
                            rubPreco = CType(monCalculateur.HtRubriques.Item(leRegime.RubPreconisation.codeRubrique), DonneesRubriqueCalcul)

                        End If
                    End If

                    If Not unUcCaseACocher Is Nothing AndAlso unUcCaseACocher.CheckBox1.Checked Then
                        estCumuleur = True

                        If Not leRegime.RubPreconisation Is Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubPreconisation.codeRubrique) Then
                            Dim unRub As ZendaTro.DonneesRubriqueCalcul = CType(monCalculateur.HtRubriques.Item(leRegime.RubPreconisation.codeRubrique), DonneesRubriqueCalcul)
                            Lecteur.calculer(unRub, True, False, False)
                            ' The first five characters of the comment are dropped: a comment of
                            ' exactly five characters gives an empty text, and a shorter one is
                            ' shown whole. For example, a 12-character comment shows its last 7
                            ' characters.
                            If unRub.commentaire IsNot Nothing AndAlso unRub.commentaire.Length >= 5 Then
                                lblPreconisation.Text = unRub.commentaire.Substring(5)
                            ElseIf unRub.commentaire IsNot Nothing Then
                                lblPreconisation.Text = unRub.commentaire
                            Else
                                lblPreconisation.Text = String.Empty
                            End If
                        Else
                            lblPreconisation.Text = String.Empty
                        End If

                        'si pas d'activite entre regimes, on teste cumul inactivite dans une etendue 
                    ElseIf Not leRegime.QuestionAutreEmployeur Is Nothing AndAlso Me.Parent.Controls.Find("REP_" & leRegime.QuestionAutreEmployeur.CodeQuestion, True).Length = 1 Then
                        ' The other-employer checkbox is consulted only when the same-employer
                        ' checkbox exists and is unchecked, so a scheme without a same-employer
                        ' question is never counted as cumulating.
                        unUcCaseACocher = CType(Me.Parent.Controls.Find("REP_" & leRegime.QuestionAutreEmployeur.CodeQuestion, True)(0), UcCaseACocher)

                        If rubPreco Is Nothing Then
                            If Not leRegime.RubPreconisation Is Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubPreconisation.codeRubrique) Then
                                rubPreco = CType(monCalculateur.HtRubriques.Item(leRegime.RubPreconisation.codeRubrique), DonneesRubriqueCalcul)

                            End If
                        End If

                        ' Same rules as the same-employer branch: this scheme becomes the
                        ' cumulating one, and its recommendation comment, less five characters, is
                        ' shown.
                        If Not unUcCaseACocher Is Nothing AndAlso unUcCaseACocher.CheckBox1.Checked Then
                            estCumuleur = True

                            If Not leRegime.RubPreconisation Is Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubPreconisation.codeRubrique) Then
                                Dim unRub As ZendaTro.DonneesRubriqueCalcul = CType(monCalculateur.HtRubriques.Item(leRegime.RubPreconisation.codeRubrique), DonneesRubriqueCalcul)
                                Lecteur.calculer(unRub, True, False, False)
                                If unRub.commentaire IsNot Nothing AndAlso unRub.commentaire.Length >= 5 Then
                                    lblPreconisation.Text = unRub.commentaire.Substring(5)
                                ElseIf unRub.commentaire IsNot Nothing Then
                                    lblPreconisation.Text = unRub.commentaire
                                Else
                                    lblPreconisation.Text = String.Empty
                                End If
                            Else
                                lblPreconisation.Text = String.Empty
                            End If
                        End If
                    End If
                End If

                'logique de limitation
                If rubMontantLimite Is Nothing Then
                    ' rubMontantLimite keeps the first limit rubric found in calculator order,
                    ' whether or not that scheme cumulates; it is the fallback after the loop.
                    If Not leRegime.RubLimite Is Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubLimite.codeRubrique) Then
                        rubMontantLimite = CType(monCalculateur.HtRubriques.Item(leRegime.RubLimite.codeRubrique), DonneesRubriqueCalcul)
                    End If
                End If
                If estCumuleur Then
                    If Not leRegime.RubLimite Is Nothing AndAlso monCalculateur.HtRubriques.ContainsKey(leRegime.RubLimite.codeRubrique) Then
                        Dim unRub As ZendaTro.DonneesRubriqueCalcul = CType(monCalculateur.HtRubriques.Item(leRegime.RubLimite.codeRubrique), DonneesRubriqueCalcul)
                        ' The displayed cap prefers the ACTUEL entry of resultats, then resultat,
                        ' then the comment less five characters. In the comment case montantReduc
                        ' takes the full comment, so unless that whole text is numeric it is
                        ' stored as 0 below.
                        Lecteur.calculer(unRub, True, False, False)

                        'on teste si resultats contient clé ACTUEL ; si oui on le prend sinon resultat
                        If Not unRub.resultats Is Nothing AndAlso Not unRub.resultats.Item("ACTUEL") Is Nothing Then
                            lblLimites.Text = "Vos revenus seront limités à " & unRub.resultats.Item("ACTUEL").ToString & " €"
                            montantReduc = unRub.resultats.Item("ACTUEL").ToString
                        ElseIf Not unRub.resultat Is Nothing Then
                            lblLimites.Text = "Vos revenus seront limités à " & unRub.resultat.ToString & " €"
                            montantReduc = unRub.resultat.ToString
                        ElseIf Not unRub.commentaire Is Nothing AndAlso unRub.commentaire.Length >= 5 Then
                            lblLimites.Text = unRub.commentaire.Substring(5)
                            montantReduc = unRub.commentaire.ToString
                        Else
                            lblLimites.Text = String.Empty
                            montantReduc = "0"
                        End If
                        ' Stop at the first cumulating scheme, so later schemes neither override
                        ' the texts nor are computed.
                        Exit For
                    Else
                        ' A cumulating scheme without a usable limit rubric still ends the loop,
                        ' with the cap at 0.
                        lblLimites.Text = String.Empty
                        montantReduc = "0"
                        Exit For
                    End If
                End If
            Next

            'si on trouve pas un cumuleur, on reprend la preco depuis la derniere rubrique de preco...
            If Not rubPreco Is Nothing AndAlso String.IsNullOrEmpty(lblPreconisation.Text) Then
                ' Runs when no cumulating scheme filled the recommendation, or its comment was
                ' empty: the stored rubPreco is computed and shown with the same five-character
                ' rule.
                Lecteur.calculer(rubPreco, True, False, False)
                If rubPreco.commentaire IsNot Nothing AndAlso rubPreco.commentaire.Length >= 5 Then
                    lblPreconisation.Text = rubPreco.commentaire.Substring(5)
                ElseIf rubPreco.commentaire IsNot Nothing Then
                    lblPreconisation.Text = rubPreco.commentaire
                Else
                    lblPreconisation.Text = String.Empty
                End If
            ElseIf rubPreco Is Nothing Then
                lblPreconisation.Text = String.Empty
            End If

            'PROCCUPER MONTANT REDUC 
            'si pas trouvée, on reprend limite dans rubMonatn limite...
            If Not rubMontantLimite Is Nothing Then
                ' The fallback limit is computed only when no cap was found. Here an ACTUEL value
                ' of "0" is passed over for resultat, which the loop does not do.
                If String.IsNullOrEmpty(montantReduc) OrElse montantReduc = "0" Then
                    Lecteur.calculer(rubMontantLimite, True, False, False)

                    'on teste si resultats contient clé ACTUEL ; si oui on le prend sinon resultat
                    If Not rubMontantLimite.resultats Is Nothing AndAlso Not rubMontantLimite.resultats.Item("ACTUEL") Is Nothing AndAlso Not rubMontantLimite.resultats.Item("ACTUEL").ToString = "0" Then
                        lblLimites.Text = "Vos revenus seront limités à " & rubMontantLimite.resultats.Item("ACTUEL").ToString & " €"
                        montantReduc = rubMontantLimite.resultats.Item("ACTUEL").ToString
                    ElseIf Not rubMontantLimite.resultat Is Nothing Then
                        lblLimites.Text = "Vos revenus seront limités à " & rubMontantLimite.resultat.ToString & " €"
                        montantReduc = rubMontantLimite.resultat.ToString

                    ElseIf Not rubMontantLimite.commentaire Is Nothing AndAlso rubMontantLimite.commentaire.Length >= 5 Then
                        lblLimites.Text = rubMontantLimite.commentaire.Substring(5)
                        montantReduc = rubMontantLimite.commentaire.ToString
                    Else
                        lblLimites.Text = String.Empty
                        montantReduc = "0"
                    End If

                End If

            End If

            ' Both limit labels are hidden when the cap is missing or "0", and shown for any other
            ' value, including a comment text that is not a number.
            If String.IsNullOrEmpty(montantReduc) OrElse montantReduc = "0" Then
                lblTitreLimites.Visible = False
                lblLimites.Visible = False
            Else
                lblTitreLimites.Visible = True
                lblLimites.Visible = True

            End If

            'en tout cas on balance la valeur de la reduc qu'on est allé chercher...
            monCalculateur.HtDonnees.Remove(numQuestion)
            ' A numeric cap is stored with its text as given and CInt of it as the number;
            ' anything else is stored as "0" and 0. A numeric text beyond Integer range makes CInt
            ' throw, and the slot stays removed.
            If IsNumeric(montantReduc) Then
                monCalculateur.HtDonnees.Add(numQuestion, New ZendaTro.DonneesReferences(numQuestion, "", "", "", montantReduc, CInt(montantReduc), Nothing, Nothing, Nothing, DateTime.MinValue))
            Else
                monCalculateur.HtDonnees.Add(numQuestion, New ZendaTro.DonneesReferences(numQuestion, "", "", "", "0", 0, Nothing, Nothing, Nothing, DateTime.MinValue))
            End If


        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucTabCumulEmploiRetraite.lnkRecalculer_LinkClicked", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Dordabex)
        End Try

    End Sub

End Class
