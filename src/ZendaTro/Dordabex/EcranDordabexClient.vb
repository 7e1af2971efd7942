Option Compare Text

Imports ZendaTro.Dordabex

Namespace Dordabex
''' <summary>
''' A client screen whose stored controls are loaded and expanded into positioned input controls by
''' chargecontroles.
''' </summary>
Public Class EcranDordabexClient
    Inherits Scenario
    Private _controlesecrans As List(Of ObjetGraphique)
    ''' <summary>
    ''' Returns the live list itself, so callers see later changes; it is Nothing until
    ''' chargecontroles has run.
    ''' </summary>
    Public ReadOnly Property controlesecrans As List(Of ObjetGraphique)
        Get
            Return Me._controlesecrans
        End Get
    End Property

    ''' <summary>
    ''' The enum converts to Boolean, so any non-zero type filters on that one type, while Nothing
    ''' (or any member whose value is zero) searches all five screen types.
    ''' </summary>
    Public Shared Function ListeEcran(Optional ByVal type As Scenario.eTypeScenario = Nothing, Optional ByVal code As String = Nothing) As ArrayList
        If type Then
            Return Scenario.ListeScenario(code, type, Nothing, Nothing, Nothing, Nothing)
        Else
            Return Scenario.ListeScenario(code, Scenario.eTypeScenario.SolEcranAnnuel,
                                                                  Scenario.eTypeScenario.SolEcranPermanent,
                                                                  Scenario.eTypeScenario.SolEcranPreliminaire,
                                                                  Scenario.eTypeScenario.SolEcranRapports,
                                                                  Scenario.eTypeScenario.SolEcranOnglets)
        End If

    End Function
    ''' <summary>
    ''' Returns Nothing unless exactly one screen matches the code, so both no match and several
    ''' matches give Nothing; DirectCast throws InvalidCastException if the single item is not an
    ''' EcranDordabexClient.
    ''' </summary>
    Public Shared Function Obtenir(ByVal codeScenario As String) As EcranDordabexClient
        Dim ListeEcrans As ArrayList = EcranDordabexClient.ListeEcran(code:=codeScenario)
        If ListeEcrans IsNot Nothing AndAlso ListeEcrans.Count = 1 Then
            Return DirectCast(ListeEcrans.Item(0), EcranDordabexClient)
        Else Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Loads this screen's stored controls, expands "Tableau" and "CumulEmploiRetraite" controls
    ''' into generated question and label controls, appends them, takes the screen title from a
    ''' matching control, then sorts; each call rebuilds _controlesecrans from scratch.
    ''' </summary>
    Public Sub chargecontroles()
        ' Generated controls are gathered here and only appended after the outer loop, because
        ' adding to _controlesecrans while iterating it with For Each would throw
        ' InvalidOperationException.
        Dim listecontroles As New List(Of ObjetGraphique)
        Me._controlesecrans = New List(Of ObjetGraphique)
        Me._controlesecrans = ObjetGraphique.ListeObjetGraphique(0, Me.CodeScenario, Nothing, Nothing, Nothing, "Ecran", Nothing, Nothing, Nothing, Nothing, True, Nothing)
        ' Generated codes start 1000 above the highest loaded code, so they stay clear of loaded
        ' codes, e.g. a maximum of 57 makes the first generated control 1057; every generated
        ' control then takes the next value.
        Dim code As Integer = 0
        For Each ctl As ObjetGraphique In Me._controlesecrans
            If ctl.Code > code Then code = ctl.Code
        Next
        code += 1000
        ' The four tables are fresh for each control and map a row or column number to its size or
        ' position, key 0 being the header.
        For Each ctl As ObjetGraphique In Me._controlesecrans
            Dim lstLongueur As New Hashtable
            Dim lstHauteur As New Hashtable
            Dim lstPositionX As New Hashtable
            Dim lstPositionY As New Hashtable
            ' Under Option Compare Text these labels match regardless of case; controls of any
            ' other type are kept unchanged.
            Select Case ctl.Type
                Case "Tableau"
                    ' The control's Texte names the table, and its sizes are read as percentages
                    ' of the control's own longueur and hauteur.
                    Dim tabl As SaisieTableau = SaisieTableau.SelectTableauSeul(ctl.Texte)
                    lstPositionX.Add(0, ctl.x)
                    lstPositionY.Add(0, ctl.y)

                    ' Int truncates, e.g. a header width of 20 on a control 500 wide gives 100.
                    lstLongueur.Add(0, Int(tabl.LargeurLignesEntete * ctl.longueur / 100))
                    lstHauteur.Add(0, Int(tabl.HauteurColonnesEntete * ctl.hauteur / 100))
                    ' The first cell seen for a row or column fixes its size, and each position is
                    ' the previous row's or column's position plus its size, so cells must come
                    ' with rows and columns already recorded for n-1 before n.
                    For Each cellule As SaisieCellule In tabl.ListeCellules
                        If Not lstLongueur.ContainsKey(cellule.NoColonne) Then
                            ' For example, with the header at x 50 and 100 wide, a column 1 with
                            ' TailleX 30 on a 500-wide control gets width 150 and x 150, and
                            ' column 2 starts at x 300.
                            lstLongueur.Add(cellule.NoColonne, Int(ctl.longueur * cellule.TailleX / 100))
                        End If
                        If Not lstHauteur.ContainsKey(cellule.NoLigne) Then
                            ' Row heights lose one pixel; the header height at key 0 does not.
                            lstHauteur.Add(cellule.NoLigne, Int(ctl.hauteur * cellule.TailleY / 100) - 1)
                        End If
                        If Not lstPositionY.ContainsKey(cellule.NoLigne) Then
                            lstPositionY.Add(cellule.NoLigne, Int(lstPositionY(cellule.NoLigne - 1) + lstHauteur(cellule.NoLigne - 1)))
                        End If
                        If Not lstPositionX.ContainsKey(cellule.NoColonne) Then
                            lstPositionX.Add(cellule.NoColonne, Int(lstPositionX(cellule.NoColonne - 1) + lstLongueur(cellule.NoColonne - 1)))
                        End If
                    Next

                    ' Second pass: one control per cell, placed inside its cell 20 narrower than
                    ' the column and 3 below the row top before the per-type adjustments.
                    For Each cellule As SaisieCellule In tabl.ListeCellules
                        Dim cel As ObjetGraphique = New Question
                        ' ajoute is set only for Donnee and Vide cells, and those are neither
                        ' added nor given a code increment, so the next cell reuses the same code;
                        ' any other cell type is added.
                        Dim ajoute As Boolean = False

                        cel.Code = code
                        cel.CodeScenario = ctl.CodeScenario
                        cel.NoteInterne = ctl.Texte
                        cel.conditionValidation = ctl.conditionValidation
                        cel.conditionAffichage = ctl.conditionAffichage
                        cel.longueur = lstLongueur(cellule.NoColonne) - 20
                        cel.hauteur = lstHauteur(cellule.NoLigne)
                        cel.x = lstPositionX(cellule.NoColonne)
                        cel.y = lstPositionY(cellule.NoLigne) + 3
                        Select Case cellule.TypeCellule
                            Case DonneesRubriques.eTypeChoix.Question
                                ' Takes the first question returned for the cell's IDQuestion; an
                                ' empty result makes Item(0) throw, which leaves the whole call
                                ' unhandled.
                                Dim quest As Question = Question.ListeQuestion(cellule.IDQuestion).Item(0)
                                ' The response type chooses the control kind and width; with a
                                ' 150-wide column at X, Texte lands at X+10 (130 wide), Oui_Non at
                                ' X+15 (120), CaseACocher at X+65 (20), and Liste or a non-Jour
                                ' value at X (90).
                                Select Case quest.TypeReponse
                                    Case Question.eTypeReponse.Texte
                                        cel.Type = "QuestionLibelle"
                                    Case Question.eTypeReponse.Liste
                                        cel.Type = "QuestionListe"
                                        cel.longueur = lstLongueur(cellule.NoColonne) - 60
                                        cel.x -= 30
                                    Case Question.eTypeReponse.Oui_Non
                                        cel.Type = "Questioncaseacocher"
                                        cel.longueur = 120
                                    Case Question.eTypeReponse.CaseACocher
                                        cel.Type = "Questioncase"
                                        cel.longueur = 20
                                        cel.hauteur = 20
                                    Case Else
                                        cel.Type = "QuestionValeur"
                                        ' Jour values keep the wider default width and position.
                                        If Not quest.TypeReponse = Question.eTypeReponse.Jour Then
                                            cel.longueur = lstLongueur(cellule.NoColonne) - 60
                                            cel.x -= 30
                                        End If
                                End Select
                                ' Centres the control in its column; for Liste the earlier shift
                                ' of 30 cancels the centring, e.g. X-30 + 75 - 45 gives X.
                                cel.x += lstLongueur(cellule.NoColonne) / 2 - cel.longueur / 2
                                cel.CodeQuestion = cellule.IDQuestion
                                cel.CodeSousScenario = String.Empty
                                ' Packs AfficheAide and AfficheLibelle into one text value joined
                                ' by "__".
                                cel.TexteResume = cellule.AfficheAide & "__" & cellule.AfficheLibelle
                                ' Replaces the display condition copied from the table control
                                ' with the cell's own.
                                cel.conditionAffichage = cellule.conditionAffichage
                                ' When the question text is shown, a label fills the top of the
                                ' cell, inset 10 and 45 shorter than the row, and the input moves
                                ' below it, e.g. row height 99 gives a 54-high label at top+5 and
                                ' the input at top+64.
                                If cellule.AfficheLibelle Then
                                    Dim nvCel As New ObjetGraphique
                                    ' The label takes the code after the cell's, and the increment
                                    ' at the end of the cell moves past both.
                                    code += 1
                                    nvCel.Code = code
                                    nvCel.CodeScenario = ctl.CodeScenario
                                    nvCel.CodeQuestion = quest.Code
                                    nvCel.Texte = quest.Libelle
                                    nvCel.Type = "QuestionLibelle"
                                    nvCel.x = lstPositionX(cellule.NoColonne) + 10
                                    nvCel.y = lstPositionY(cellule.NoLigne) + 5
                                    nvCel.longueur = lstLongueur(cellule.NoColonne) - 30
                                    nvCel.hauteur = lstHauteur(cellule.NoLigne) - 45
                                    cel.y = lstPositionY(cellule.NoLigne) + 10 + nvCel.hauteur
                                    listecontroles.Add(nvCel)
                                End If

                            ' Donnee cells only record the IDDonnee reference and, with Vide
                            ' cells, are skipped from the output.
                            Case DonneesRubriques.eTypeChoix.Donnee
                                cel.Type = "QuestionLibelle"
                                cel.CodeQuestion = String.Empty
                                cel.CodeSousScenario = cellule.IDDonnee
                                ajoute = True
                            Case DonneesRubriques.eTypeChoix.Vide
                                cel.CodeQuestion = String.Empty
                                cel.CodeSousScenario = String.Empty
                                ajoute = True
                        End Select
                        If Not ajoute Then
                            listecontroles.Add(cel)
                            code += 1
                        End If
                    Next
                ' One row per scheme from ListeRegimes, 59 apart starting 60 below the control,
                ' with three columns at offsets 170, 340 and 510 for the liquidated scheme
                ' question, the complementary questions and the same- or other-employer questions.
                Case "CumulEmploiRetraite"
                    Dim ligne As Integer = 0
                    ' This changes the code of the loaded control itself, which stays in
                    ' _controlesecrans.
                    ctl.Code += 2000
                    For Each reg As Regimes In Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
                        If reg.QuestionRegLiquide IsNot Nothing Then
                            Dim qReg As ObjetGraphique = New Question
                            qReg.Code = code
                            qReg.CodeScenario = ctl.CodeScenario
                            qReg.NoteInterne = ctl.Texte
                            ' Every generated input defaults to 85 by 20, and only CaseACocher
                            ' shrinks it to 20 by 20.
                            qReg.longueur = 85
                            qReg.hauteur = 20
                            Select Case reg.QuestionRegLiquide.TypeReponse
                                Case Question.eTypeReponse.Texte
                                    qReg.Type = "QuestionLibelle"
                                Case Question.eTypeReponse.Liste
                                    qReg.Type = "QuestionListe"
                                Case Question.eTypeReponse.Oui_Non
                                    qReg.Type = "Questioncaseacocher"
                                Case Question.eTypeReponse.CaseACocher
                                    qReg.Type = "Questioncase"
                                    qReg.longueur = 20
                                    qReg.hauteur = 20
                                Case Else
                                    qReg.Type = "QuestionValeur"
                                    If Not reg.QuestionRegLiquide.TypeReponse = Question.eTypeReponse.Jour Then
                                        qReg.longueur = 85
                                    End If
                            End Select
                            ' Centred in a 170-wide column and a 60-high band, e.g. 85 by 20 on
                            ' row 2 gives x ctl.x+212.5 and y ctl.y+198.
                            qReg.x = ctl.x + 170 + (170 - qReg.longueur) / 2
                            qReg.y = ctl.y + 60 + 59 * ligne + (60 - qReg.hauteur) / 2
                            qReg.CodeQuestion = reg.QuestionRegLiquide.CodeQuestion
                            qReg.CodeSousScenario = String.Empty
                            listecontroles.Add(qReg)
                            code += 1
                        End If
                        If reg.QuestionRegComplLiquide1 IsNot Nothing Then
                            Dim qRegCmpl As ObjetGraphique = New Question
                            qRegCmpl.Code = code
                            qRegCmpl.CodeScenario = ctl.CodeScenario
                            qRegCmpl.NoteInterne = ctl.Texte
                            qRegCmpl.longueur = 85
                            qRegCmpl.hauteur = 20
                            Select Case reg.QuestionRegComplLiquide1.TypeReponse
                                Case Question.eTypeReponse.Texte
                                    qRegCmpl.Type = "QuestionLibelle"
                                Case Question.eTypeReponse.Liste
                                    qRegCmpl.Type = "QuestionListe"
                                Case Question.eTypeReponse.Oui_Non
                                    qRegCmpl.Type = "Questioncaseacocher"
                                Case Question.eTypeReponse.CaseACocher
                                    qRegCmpl.Type = "Questioncase"
                                    qRegCmpl.longueur = 20
                                    qRegCmpl.hauteur = 20
                                Case Else
                                    qRegCmpl.Type = "QuestionValeur"
                                    If Not reg.QuestionRegComplLiquide1.TypeReponse = Question.eTypeReponse.Jour Then
                                        qRegCmpl.longueur = 85
                                    End If
                            End Select
                            ' When a second complementary question exists, both share the cell:
                            ' this one in the upper slot at +6, right-aligned in 160 with its
                            ' label filling the left, e.g. width 85 gives x ctl.x+415 and a
                            ' 65-wide label at ctl.x+350.
                            If reg.QuestionRegComplLiquide2 IsNot Nothing Then
                                qRegCmpl.x = ctl.x + 340 + (160 - qRegCmpl.longueur)
                                qRegCmpl.y = ctl.y + 60 + 59 * ligne + 6

                                Dim [lib] As New ObjetGraphique
                                ' The question keeps the code taken before this increment and the
                                ' label takes the next one, so the increment below moves past
                                ' both.
                                code += 1
                                [lib].Code = code
                                [lib].CodeScenario = ctl.CodeScenario
                                [lib].CodeQuestion = reg.QuestionRegComplLiquide1.CodeQuestion
                                [lib].Texte = reg.QuestionRegComplLiquide1.Libelle
                                [lib].Type = "QuestionLibelle"
                                [lib].x = ctl.x + 340 + 10
                                [lib].y = ctl.y + 60 + 59 * ligne + 6
                                [lib].longueur = 150 - qRegCmpl.longueur
                                [lib].hauteur = 20
                                listecontroles.Add([lib])
                            Else
                                ' Alone in its cell, the first complementary question is centred
                                ' like the first column, with no label.
                                qRegCmpl.x = ctl.x + 340 + (170 - qRegCmpl.longueur) / 2
                                qRegCmpl.y = ctl.y + 60 + 59 * ligne + (60 - qRegCmpl.hauteur) / 2
                            End If

                            qRegCmpl.CodeQuestion = reg.QuestionRegComplLiquide1.CodeQuestion
                            qRegCmpl.CodeSousScenario = String.Empty
                            listecontroles.Add(qRegCmpl)
                            code += 1
                        End If
                        ' The second complementary question always goes to the lower slot at +36
                        ' with its own label, whether or not the first one exists.
                        If reg.QuestionRegComplLiquide2 IsNot Nothing Then
                            Dim qRegCmpl2 As ObjetGraphique = New Question
                            qRegCmpl2.Code = code
                            qRegCmpl2.CodeScenario = ctl.CodeScenario
                            qRegCmpl2.NoteInterne = ctl.Texte
                            qRegCmpl2.longueur = 85
                            qRegCmpl2.hauteur = 20

                            Select Case reg.QuestionRegComplLiquide2.TypeReponse
                                Case Question.eTypeReponse.Texte
                                    qRegCmpl2.Type = "QuestionLibelle"
                                Case Question.eTypeReponse.Liste
                                    qRegCmpl2.Type = "QuestionListe"
                                Case Question.eTypeReponse.Oui_Non
                                    qRegCmpl2.Type = "Questioncaseacocher"
                                Case Question.eTypeReponse.CaseACocher
                                    qRegCmpl2.Type = "Questioncase"
                                    qRegCmpl2.longueur = 20
                                    qRegCmpl2.hauteur = 20
                                Case Else
                                    qRegCmpl2.Type = "QuestionValeur"
                                    If Not reg.QuestionRegComplLiquide2.TypeReponse = Question.eTypeReponse.Jour Then
                                        qRegCmpl2.longueur = 85
                                    End If
                            End Select
                            qRegCmpl2.x = ctl.x + 340 + (160 - qRegCmpl2.longueur)
                            qRegCmpl2.y = ctl.y + 60 + 59 * ligne + 36
                            Dim lib2 As New ObjetGraphique
                            code += 1
                            lib2.Code = code
                            lib2.CodeScenario = ctl.CodeScenario
                            lib2.CodeQuestion = reg.QuestionRegComplLiquide2.CodeQuestion
                            lib2.Texte = reg.QuestionRegComplLiquide2.Libelle
                            lib2.Type = "QuestionLibelle"
                            lib2.x = ctl.x + 340 + 10
                            lib2.y = ctl.y + 60 + 59 * ligne + 36
                            lib2.longueur = 150 - qRegCmpl2.longueur
                            lib2.hauteur = 20
                            listecontroles.Add(lib2)
                            qRegCmpl2.CodeQuestion = reg.QuestionRegComplLiquide2.CodeQuestion
                            qRegCmpl2.CodeSousScenario = String.Empty
                            listecontroles.Add(qRegCmpl2)
                            code += 1
                        End If

                        ' Same layout as the complementary column, shifted to offset 510: it is
                        ' centred alone, or takes the upper slot with a label when an
                        ' other-employer question exists.
                        If reg.QuestionMemeEmployeur IsNot Nothing Then
                            Dim qRegAut As ObjetGraphique = New Question
                            qRegAut.Code = code
                            qRegAut.CodeScenario = ctl.CodeScenario
                            qRegAut.NoteInterne = ctl.Texte
                            qRegAut.longueur = 85
                            qRegAut.hauteur = 20
                            ' The scheme's display rubric becomes the control's display condition
                            ' only when its Code is numeric; otherwise no condition is set.
                            If reg.RubAffichageQMemeEmployeur IsNot Nothing AndAlso IsNumeric(reg.RubAffichageQMemeEmployeur.Code) Then
                                qRegAut.conditionAffichage = reg.RubAffichageQMemeEmployeur
                            End If
                            Select Case reg.QuestionMemeEmployeur.TypeReponse
                                Case Question.eTypeReponse.Texte
                                    qRegAut.Type = "QuestionLibelle"
                                Case Question.eTypeReponse.Liste
                                    qRegAut.Type = "QuestionListe"
                                Case Question.eTypeReponse.Oui_Non
                                    qRegAut.Type = "Questioncaseacocher"
                                Case Question.eTypeReponse.CaseACocher
                                    qRegAut.Type = "Questioncase"
                                    qRegAut.longueur = 20
                                    qRegAut.hauteur = 20
                                Case Else
                                    qRegAut.Type = "QuestionValeur"
                                    If Not reg.QuestionMemeEmployeur.TypeReponse = Question.eTypeReponse.Jour Then
                                        qRegAut.longueur = 85
                                    End If
                            End Select
                            If reg.QuestionAutreEmployeur IsNot Nothing Then
                                qRegAut.x = ctl.x + 510 + (160 - qRegAut.longueur)
                                qRegAut.y = ctl.y + 60 + 59 * ligne + 6

                                Dim [lib] As New ObjetGraphique
                                code += 1
                                [lib].Code = code
                                [lib].CodeScenario = ctl.CodeScenario
                                [lib].CodeQuestion = reg.QuestionMemeEmployeur.CodeQuestion
                                [lib].Texte = reg.QuestionMemeEmployeur.Libelle
                                [lib].Type = "QuestionLibelle"
                                [lib].x = ctl.x + 510 + 10
                                [lib].y = ctl.y + 60 + 59 * ligne + 6
                                [lib].longueur = 150 - qRegAut.longueur
                                [lib].hauteur = 20
                                listecontroles.Add([lib])

                            Else
                                qRegAut.x = ctl.x + 510 + (170 - qRegAut.longueur) / 2
                                qRegAut.y = ctl.y + 60 + 59 * ligne + (60 - qRegAut.hauteur) / 2
                            End If
                            qRegAut.CodeQuestion = reg.QuestionMemeEmployeur.CodeQuestion
                            qRegAut.CodeSousScenario = String.Empty
                            listecontroles.Add(qRegAut)
                            code += 1
                        End If
                        ' Always placed in the lower slot at +36 with a label, with its display
                        ' condition taken from RubAffichageQAutreEmployeur when that Code is
                        ' numeric.
                        If reg.QuestionAutreEmployeur IsNot Nothing Then
                            Dim qRegAut As ObjetGraphique = New Question
                            qRegAut.Code = code
                            qRegAut.CodeScenario = ctl.CodeScenario
                            qRegAut.NoteInterne = ctl.Texte
                            qRegAut.longueur = 85
                            qRegAut.hauteur = 20
                            If reg.RubAffichageQAutreEmployeur IsNot Nothing AndAlso IsNumeric(reg.RubAffichageQAutreEmployeur.Code) Then
                                qRegAut.conditionAffichage = reg.RubAffichageQAutreEmployeur
                            End If
                            Select Case reg.QuestionAutreEmployeur.TypeReponse
                                Case Question.eTypeReponse.Texte
                                    qRegAut.Type = "QuestionLibelle"
                                Case Question.eTypeReponse.Liste
                                    qRegAut.Type = "QuestionListe"
                                Case Question.eTypeReponse.Oui_Non
                                    qRegAut.Type = "Questioncaseacocher"
                                Case Question.eTypeReponse.CaseACocher
                                    qRegAut.Type = "Questioncase"
                                    qRegAut.longueur = 20
                                    qRegAut.hauteur = 20
                                Case Else
                                    qRegAut.Type = "QuestionValeur"
                                    If Not reg.QuestionAutreEmployeur.TypeReponse = Question.eTypeReponse.Jour Then
                                        qRegAut.longueur = 85
                                    End If
                            End Select
                            qRegAut.x = ctl.x + 510 + (160 - qRegAut.longueur)
                            qRegAut.y = ctl.y + 60 + 59 * ligne + 36
                            Dim lib2 As New ObjetGraphique
                            code += 1
                            lib2.Code = code
                            lib2.CodeScenario = ctl.CodeScenario
                            lib2.CodeQuestion = reg.QuestionAutreEmployeur.CodeQuestion
                            lib2.Texte = reg.QuestionAutreEmployeur.Libelle
                            lib2.Type = "QuestionLibelle"
                            lib2.x = ctl.x + 510 + 10
                            lib2.y = ctl.y + 60 + 59 * ligne + 36
                            lib2.longueur = 150 - qRegAut.longueur
                            lib2.hauteur = 20
                            listecontroles.Add(lib2)
                            qRegAut.CodeQuestion = reg.QuestionAutreEmployeur.CodeQuestion
                            qRegAut.CodeSousScenario = String.Empty
                            listecontroles.Add(qRegAut)
                            code += 1
                        End If
                        ' The row advances for every scheme, so a scheme without any of these
                        ' questions leaves an empty row.
                        ligne += 1
                    Next
            End Select
        Next
        For Each ctrl As ObjetGraphique In listecontroles
            Me._controlesecrans.Add(ctrl)
        Next
        ' The first control whose CodeSousScenario equals this screen's code, compared without
        ' regard to case, gives the screen its Texte, and for tab screens also its NoteInterne and
        ' display condition; generated controls are included in this search.
        For Each ctrl As ObjetGraphique In Me._controlesecrans
            If ctrl.CodeSousScenario = Me.CodeScenario Then
                Me.Texte = ctrl.Texte
                If Me.TypeScenario = eTypeScenario.SolEcranOnglets Then
                    Me.NoteInterne = ctrl.NoteInterne
                    Me.conditionAffichage = ctrl.conditionAffichage
                End If
                Exit For
            End If
        Next
        Me.Trier(Me._controlesecrans)
    End Sub
    ''' <summary>
    ''' Sorts in place with the default comparer of ObjetGraphique; a failure is logged and not
    ''' rethrown, so chargecontroles still completes, with the controls in no guaranteed order.
    ''' </summary>
    Private Sub Trier(ByVal listeControles As List(Of ObjetGraphique))
        Try
            listeControles.Sort()
        Catch ex As Exception
            Welvovo.Core.LoggingManager.LogException(ex, "EcranDordabexClient.Trier", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub
End Class
End Namespace
