Option Explicit On
Option Strict On

''' <summary>
''' The chart is built from child controls rather than painted. Every bar, axis, tick and label is a
''' Panel, Label or PictureBox added to Controls at fixed pixel coordinates, and each is brought to
''' front, so later ones cover earlier ones. Each public draw method first calls ViderGraphique,
''' then reads figures from Communs.monCalculateur and turns euros into pixels with a ratio. It then
''' adds the controls and ends with CaptureScreen. Only pnlBulle, lblManque and pbFlecheHaut survive
''' between drawings. Errors are logged and never rethrown to the caller.
''' </summary>
Public Class UcGraphDroitsRetraite

    ''' <summary>
    ''' InitializeComponent must run first. It creates pnlBulle, lblManque and pbFlecheHaut, which
    ''' the draw methods later reposition and which ViderGraphique leaves in place.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Mes tableaux pour les droits retraite"
    ''' <summary>
    ''' Trace le graphique sur les droits retraite classique
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DessinerGraphiqueDroitsRetraite()
        'DecoupeTableau
        Dim numquestionvoulu As Integer = 768
        ' Rubrique keys read from HtRubriques. The numeric defaults below are overwritten on every
        ' path that reaches the drawing: the income comes from question 768 or the method aborts,
        ' and the two rubrique values fall back to 0 when unusable.
        Dim numRubriqueDRBase As Integer = 299171
        Dim numRubriqueDRRC As Integer = 269960
        Dim valeurDRRC As Integer = 10000
        Dim droitretraitedefacto As Integer = 50000
        Dim DRACTUEL As Integer = 30000
        Dim ratio As Double = 1
        ' Any exception from here, including the two thrown for question 768, jumps to the final
        ' Catch. It is logged and drawing stops, leaving on screen whatever controls were already
        ' added.
        Try
            ' Clearing must come before the recap table. Otherwise ViderGraphique would remove the
            ' recap labels just created.
            ViderGraphique()
            ' The recap rows occupy roughly y 0 to 100, well above the chart, whose tallest column
            ' tops out at y 240.
            CreerTableauRecapDR()

            'On récupère le réponse de la question 768.
            Dim r As ZendaTro.Reponse

            ' The declared income is mandatory. A missing key or a non-numeric Libelle throws, so
            ' nothing below the recap table is drawn and no capture is taken.
            If Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(numquestionvoulu) Then

                r = Communs.monCalculateur.ReponsesAuxQuestions(numquestionvoulu)

                If IsNumeric(r.Libelle) Then
                    droitretraitedefacto = CInt(r.Libelle)
                Else
                    ' Thrown deliberately so the outer Catch logs it and skips all drawing.
                    Throw New Exception("La réponse à la question " & numquestionvoulu & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La réponse à la question " & numquestionvoulu & " n'existe pas.")
            End If


            'On récupère le réponse de la rubrique 299171.
            Dim RubriqueCalcul As ZendaTro.DonneesRubriqueCalcul

            ' Unlike the income, the base rights are optional. A missing rubrique or a non-numeric
            ' value is logged and counted as 0, and the chart still draws; the yellow bar then has
            ' zero height and is skipped by CreerPanelCouleur.
            If Not Communs.monCalculateur.HtRubriques(numRubriqueDRBase) Is Nothing Then
                RubriqueCalcul = Communs.monCalculateur.HtRubriques(numRubriqueDRBase)

                ' The keyed value resultats("ACTUEL") takes precedence when it exists and is
                ' numeric. The single resultat is only the fallback. Every rubrique read in this
                ' class follows the same precedence.
                If Not RubriqueCalcul.resultats Is Nothing AndAlso RubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(RubriqueCalcul.resultats("ACTUEL")) Then
                    DRACTUEL = CInt(RubriqueCalcul.resultats("ACTUEL"))
                ElseIf Not RubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(RubriqueCalcul.resultat) Then
                    DRACTUEL = CInt(RubriqueCalcul.resultat)
                Else
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(New Exception("La rubrique " & numRubriqueDRBase & " contient une valeur non numérique."), "UcGraphDroitsRetraite.DessinerGraphique")
                    ' Zero keeps the ratio computation and the stacked total below working with
                    ' the income alone.
                    DRACTUEL = 0
                End If
            Else
                ZendaTro.Welvovo.Core.LoggingManager.LogException(New Exception("La rubrique " & numRubriqueDRBase & " n'existe pas."), "UcGraphDroitsRetraite.DessinerGraphique")
                DRACTUEL = 0
            End If

            'On récupère le réponse de la rubrique 269960.
            If Not Communs.monCalculateur.HtRubriques(numRubriqueDRRC) Is Nothing Then
                ' The same rule applies to the optional-schemes amount: absent or non-numeric
                ' gives 0 and a log entry. The green segment then disappears without stopping the
                ' chart.
                RubriqueCalcul = Communs.monCalculateur.HtRubriques(numRubriqueDRRC)

                If Not RubriqueCalcul.resultats Is Nothing AndAlso RubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(RubriqueCalcul.resultats("ACTUEL")) Then
                    valeurDRRC = CInt(RubriqueCalcul.resultats("ACTUEL"))
                ElseIf Not RubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(RubriqueCalcul.resultat) Then
                    valeurDRRC = CInt(RubriqueCalcul.resultat)
                Else
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(New Exception("La rubrique " & numRubriqueDRRC & " (régimes facultatifs) contient une valeur non numérique."), "UcGraphDroitsRetraite.DessinerGraphique")
                    valeurDRRC = 0
                End If
            Else
                ZendaTro.Welvovo.Core.LoggingManager.LogException(New Exception("La rubrique " & numRubriqueDRRC & " (régimes facultatifs) n'existe pas."), "UcGraphDroitsRetraite.DessinerGraphique")
                valeurDRRC = 0
            End If


            'On calcule le ratio entre la hauteur de l'image du tableau et le montant max
            If (droitretraitedefacto > DRACTUEL + valeurDRRC Or DRACTUEL + valeurDRRC = 0) AndAlso droitretraitedefacto <> 0 Then
                ' The tallest column must be exactly 250 px above the baseline at y 490, so the
                ' ratio is taken against the larger of declared income and base plus optional. A
                ' zero total with a non-zero income also takes this branch. Example: income 50000, base 30000 and
                ' optional 10000 give 250/50000 = 0.005 px per euro, so income is 250 px tall and
                ' the stacked rights 200 px.
                ratio = 250 / droitretraitedefacto
            ElseIf DRACTUEL + valeurDRRC <> 0 Then
                ' Rights exceed or equal income here. Example: income 30000 with rights totalling
                ' 40000 gives 250/40000 = 0.00625, so the stacked column reaches y 240 and the
                ' income column is about 188 px tall.
                ratio = 250 / (DRACTUEL + valeurDRRC)
            End If

            'DessinerGraphique
            CreerPanelAxes(120, 490, 450, 1, 0)
            ' The horizontal axis is 450 px wide on the baseline y 490. The vertical axis is 1 px
            ' wide, running from y 220 down 270 px to the same baseline, which leaves 20 px above
            ' the tallest possible bar.
            CreerPanelAxes(120, 220, 1, 270, 0)

            'La position est spécifique pour la flèche
            pbFlecheHaut.Location = New Point(115, 210)
            ' The arrow picture is a persistent designer control, so it is moved to the top of the
            ' vertical axis on every drawing rather than created.
            pbFlecheHaut.Visible = True 'on l'affiche

            'Titre grands axes
            CreerLibelles(150, 170, 120, 70, "REVENUS D'ACTIVITE DECLARES", False, False, Color.FromArgb(135, 136, 138).ToArgb, True)
            ' Both column titles sit above the 240 ceiling. Their x and width match the income
            ' column (x 150 to 270) and the rights column (x 270 to 510).
            CreerLibelles(270, 170, 240, 70, "RENTES RETRAITE DES REGIMES OBLIGATOIRES ET FACULTATIFS", False, False, Color.FromArgb(135, 136, 138).ToArgb, True)

            'Graduations
            CreerPanelAxes(115, 490 - CInt(droitretraitedefacto * ratio), 5, 1, 0)
            ' Ticks are 5 px wide and sit just left of the axis, at the income height and at the
            ' base rights height. They use DRACTUEL before it is turned into the total below.
            CreerPanelAxes(115, 490 - CInt(DRACTUEL * ratio), 5, 1, 0)

            'Barres graphiques
            CreerPanelCouleur(150, CInt(490 - (droitretraitedefacto * ratio)), 120, CInt(ratio * droitretraitedefacto), Color.FromArgb(135, 136, 138), droitretraitedefacto.ToString & " €", etypeDegrade.CouleurVersNoir, , etypeCouleurTexte.Blanc) 'Droit à la retraite
            ' The income column fades from grey to black through Panel2_Paint and carries white
            ' text. The base bar rests on the baseline, its top being 490 minus its height.
            ' Example: with ratio 0.005 and 30000, the height is 150 and the top is 340.
            CreerPanelCouleur(270, CInt(490 - ratio * DRACTUEL), 240, CInt(ratio * DRACTUEL), Color.FromArgb(254, 203, 28), DRACTUEL.ToString & " €") 'DR actuel 'cf.BCD21
            ' From here DRACTUEL holds base plus optional. The stacked segment, the shortfall
            ' test, the shortfall amount and the second axis label all use this total, while the
            ' tick above used the base alone.
            DRACTUEL = DRACTUEL + valeurDRRC 'on additionne pour afficher le manque à gagner
            ' The optional segment is stacked on the base bar: its top is the total's height and
            ' its height is the optional share. Example: a total of 40000 gives top 290 and height
            ' 50, ending at 340 where the base bar begins.
            CreerPanelCouleur(270, CInt(490 - ratio * DRACTUEL), 240, CInt(ratio * valeurDRRC), Color.FromArgb(199, 209, 0), valeurDRRC.ToString & " €") 'régimes complémentaires
            ' Only a strict shortfall draws the lost-income block. Equal amounts fall to the Else
            ' branch.
            If DRACTUEL < droitretraitedefacto Then
                ' The block starts at y 240 because this branch implies income greater than the
                ' total. The ratio was therefore set from income, and the income column top is
                ' exactly 490 minus 250. Its height spans the gap down to the stacked top: 10000 ×
                ' 0.005 = 50 px, from 240 to 290. It fades to white and has the red dotted frame.
                CreerPanelCouleur(270, 240, 240, CInt(ratio * (droitretraitedefacto - DRACTUEL)), Color.FromArgb(241, 142, 0), "", etypeDegrade.CouleurVersBlanc, True)
                Dim hauteurpanelpourbulle As Integer = 160 + CInt(0.5 * ratio * (droitretraitedefacto - DRACTUEL))
                ' The shortfall text goes in a white framed panel created here, not in the
                ' designer bubble pnlBulle, which this chart leaves hidden.
                CreerPanelCouleur(540, 100, 120, 80, Color.White, "Le manque à gagner est de " & (droitretraitedefacto - DRACTUEL).ToString & " €", , True)
                ' The arrow image is stretched over the box between (510,240) and (560,180),
                ' running from the block's right edge toward the text panel.
                CreerFlechePerdus(510, 240, 560, 180)
            Else
                ' ViderGraphique has already hidden pnlBulle. This keeps it hidden when the rights
                ' cover the income.
                pnlBulle.Visible = False
            End If

            'Chiffres axes
            CreerLibelles(20, CInt(490 - ratio * droitretraitedefacto), 95, 20, droitretraitedefacto.ToString & " €", True, False, Color.FromArgb(135, 136, 138).ToArgb, True)
            ' Vertical centring puts each label's middle on its tick height. The second label
            ' shows the total, because DRACTUEL was reassigned above.
            CreerLibelles(20, CInt(490 - ratio * DRACTUEL), 95, 20, DRACTUEL.ToString & " €", True, False, Color.FromArgb(135, 136, 138).ToArgb, True)

            'Legendes
            CreerPanelCouleur(80, 650, 32, 32, Color.FromArgb(254, 203, 28), "") 'régime de base
            ' Legend swatches are 32 px squares at x 80, with text 50 px to the right. Each
            ' label's Y is the swatch top plus 15, so once centred the text lines up with the
            ' swatch middle (swatch 650 to 682, text 655 to 675).
            CreerLibelles(130, 665, 450, 20, "Montant Retraites Régimes obligatoires", True, True, Color.FromArgb(135, 136, 138).ToArgb, True)
            CreerPanelCouleur(80, 590, 32, 32, Color.FromArgb(199, 209, 0), "") 'régime complémentaire
            CreerLibelles(130, 605, 450, 20, "Régimes facultatifs", True, True, Color.FromArgb(135, 136, 138).ToArgb, True)
            ' The lost-income swatch uses the same fade to white as the block, so the legend
            ' matches it.
            CreerPanelCouleur(80, 530, 32, 32, Color.FromArgb(241, 142, 0), "", etypeDegrade.CouleurVersBlanc) 'droit a retraite
            CreerLibelles(130, 545, 450, 20, "Revenus perdus", True, True, Color.FromArgb(135, 136, 138).ToArgb, True)

            ' The capture runs last so the saved image includes every control added above. False
            ' selects the DroitsRetraite name.
            CaptureScreen(Communs.ClientEnCours.Code, False)
        Catch ex As Exception
            ' Errors from the required reads and from drawing end up here. The recap and any
            ' controls already added stay visible, but no capture is taken.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.DessinerGraphique")
        End Try
    End Sub

    ''' <summary>
    ''' Removes every control added by previous drawings and keeps the designer controls. Each draw
    ''' method calls it first so that charts never overlap.
    ''' </summary>
    Private Sub ViderGraphique()
        Try

            ' The bubble starts hidden; only the cumul charts show it again.
            pnlBulle.Visible = False

            ' The array starts empty and grows by one slot per match. Removing items while
            ' enumerating Controls would invalidate the For Each enumerator, so candidates are
            ' collected first and removed in a second loop.
            Dim aSupprimer(-1) As Control
            For Each cont As Control In Controls
                ' Matching is by Name. Controls made by the Creer methods never set Name, so it is
                ' empty, never equals a designer name, and they are all removed.
                If Not cont.Name = lblManque.Name AndAlso _
                    Not cont.Name = pbFlecheHaut.Name AndAlso _
                Not cont.Name = pnlBulle.Name Then

                    Array.Resize(aSupprimer, aSupprimer.Length + 1)
                    aSupprimer(aSupprimer.Length - 1) = cont
                End If
            Next

            ' The second pass walks the snapshot array, so Controls can now change without
            ' disturbing the loop.
            For Each cont As Control In aSupprimer
                Controls.Remove(cont)
                cont.Dispose()
            Next

        Catch ex As Exception
            ' A failure here is logged only; the caller goes on drawing over whatever remained.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.ViderGraphique")
        End Try
    End Sub
#End Region

#Region "Cumul emploi retraite"

    ''' <summary>
    ''' DessinerGraphiqueCumulEmploiRetraite
    ''' </summary>
    ''' <remarks>
    ''' Choix du graphique (liberalise, général, etc.)
    ''' </remarks>
    Public Sub DessinerGraphiqueCumulEmploiRetraite()
        ' The value of this rubrique picks the cumul chart variant, and the rubrique is required.
        Dim numRubriqueChoixGraphique As Integer = 234664
        Dim choixGraphique As Integer = 0
        Try
            ' A missing rubrique or a non-numeric value throws to the Catch below, so neither
            ' chart is drawn. Clearing happens inside the chart methods, so in that case the
            ' previous drawing stays on screen.
            If Not Communs.monCalculateur.HtRubriques(numRubriqueChoixGraphique) Is Nothing Then
                Dim RubriqueCalcul As ZendaTro.DonneesRubriqueCalcul

                'On récupère la valeur de la rubrique de choix du graphique
                RubriqueCalcul = Communs.monCalculateur.HtRubriques(numRubriqueChoixGraphique)

                If Not RubriqueCalcul.resultats Is Nothing AndAlso RubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(RubriqueCalcul.resultats("ACTUEL")) Then
                    choixGraphique = CInt(RubriqueCalcul.resultats("ACTUEL"))
                ElseIf IsNumeric(RubriqueCalcul.resultat) Then
                    choixGraphique = CInt(RubriqueCalcul.resultat)
                Else
                    Throw New Exception("La rubrique " & numRubriqueChoixGraphique & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & numRubriqueChoixGraphique & " n'existe pas.")
            End If

            ' A value of 1 selects the liberalised chart and 0 the general one. Any other number
            ' also draws the general chart, and the unexpected value is logged afterwards.
            If choixGraphique = 1 Then
                DessinerGraphiqueCumulEmploiRetraiteLiberalise()
            ElseIf choixGraphique = 0 Then
                DessinerGraphiqueCumulEmploiRetraiteGeneral()
            Else
                DessinerGraphiqueCumulEmploiRetraiteGeneral()
                ' The log entry comes after drawing, so the chart and its capture exist even when
                ' the value is unexpected.
                ZendaTro.Welvovo.Core.LoggingManager.LogException(New Exception("La rubrique déterminant le type de régime pour le tableau cumul emploi retraite renvoie une valeur incorrecte. On affiche donc le graphique pour le régime général."), "UcGraphDroitsRetraite.DessinerGraphiqueCumulEmploiRetraite")
            End If

        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.DessinerGraphiqueCumulEmploiRetraite")
        End Try
    End Sub

    ''' <summary>
    ''' DessinerGraphiqueCumulEmploiRetraiteGeneral
    ''' </summary>
    ''' <remarks>
    ''' Pour les birthdates avant 01/07/1955
    ''' </remarks>
    Public Sub DessinerGraphiqueCumulEmploiRetraiteGeneral()
        'DecoupeTableau
        Dim numDonneesRevenuChoisi As Integer = 1095
        ' Both rubriques are required and are summed into droitRetraite.
        Dim numRubriqueDRCumul As Integer = 180621
        Dim numRubriqueDRPension As Integer = 180628
        ' This default is kept only when HtDonnees has no entry 1095. A present entry either
        ' replaces it or aborts the drawing.
        Dim revenuChoisi As Integer = 100000
        Dim droitRetraite As Integer = 30000
        Dim ratio As Double = 1

        Try
            ' Clearing comes before the early exit below, so an aborted call leaves the control
            ' empty.
            ViderGraphique()
            'Choix du revenu choisi par le receptionnaire
            If Not Communs.monCalculateur.HtDonnees(numDonneesRevenuChoisi) Is Nothing Then
                Dim Revenu As ZendaTro.DonneesReferences
                Revenu = Communs.monCalculateur.HtDonnees(numDonneesRevenuChoisi)
                ' A zero or negative income means there is nothing to chart. The main window's
                ' next-button handler is invoked directly to move on, and the method returns
                ' without drawing or capturing.
                If Revenu.valeurNumerique > 0 Then
                    revenuChoisi = CInt(Revenu.valeurNumerique)
                Else
                    Communs.FenetrePrincipale.bsuivant_Click(Communs.FenetrePrincipale.bsuivant, Nothing) 'évènement click du bouton suivant
                    Exit Sub
                End If
            End If

            'Choix du cumul DR
            If Not (Communs.monCalculateur.HtRubriques(numRubriqueDRCumul) Is Nothing) Then
                Dim RubriqueCalcul As ZendaTro.DonneesRubriqueCalcul

                RubriqueCalcul = Communs.monCalculateur.HtRubriques(numRubriqueDRCumul)

                If Not RubriqueCalcul.resultats Is Nothing AndAlso RubriqueCalcul.resultats.containskey("ACTUEL") AndAlso IsNumeric(RubriqueCalcul.resultats("ACTUEL")) Then
                    ' This is the first part of the rights; the pension rubrique is added to it
                    ' next.
                    droitRetraite = CInt(RubriqueCalcul.resultats("ACTUEL"))
                ElseIf Not RubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(RubriqueCalcul.resultat) Then
                    droitRetraite = CInt(RubriqueCalcul.resultat)
                Else
                    Throw New Exception("La rubrique " & numRubriqueDRCumul & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & numRubriqueDRCumul & " n'existe pas.")
            End If

            'Ajout du droit retraite
            If Not (Communs.monCalculateur.HtRubriques(numRubriqueDRPension) Is Nothing) Then
                Dim RubriqueCalcul As ZendaTro.DonneesRubriqueCalcul

                RubriqueCalcul = Communs.monCalculateur.HtRubriques(numRubriqueDRPension)

                If Not RubriqueCalcul.resultats Is Nothing AndAlso RubriqueCalcul.resultats.containskey("ACTUEL") AndAlso IsNumeric(RubriqueCalcul.resultats("ACTUEL")) Then
                    ' The value is added, not assigned, so droitRetraite now holds cumul plus
                    ' pension.
                    droitRetraite += CInt(RubriqueCalcul.resultats("ACTUEL"))
                ElseIf Not RubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(RubriqueCalcul.resultat) Then
                    droitRetraite += CInt(RubriqueCalcul.resultat)
                Else
                    Throw New Exception("La rubrique " & numRubriqueDRPension & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & numRubriqueDRPension & " n'existe pas.")
            End If

            'On determine le ratio entre la hauteur de l'image du tableau et le montant max
            revenuChoisi += droitRetraite
            ' revenuChoisi becomes income plus rights, the top of the scale, mapped to 300 px
            ' above the baseline y 380, which is y 80. Example: income 100000 and rights 30000
            ' give 130000 and a ratio of 300/130000 ≈ 0.00231 px per euro, so the rights bar is
            ' about 69 px tall.
            ratio = 300 / revenuChoisi

            ' Caps the rights at the scale top so the bar never exceeds 300 px.
            If revenuChoisi < droitRetraite Then
                droitRetraite = revenuChoisi
            End If


            'Creation des axes (horizontal et vertical)
            CreerPanelAxes(160, 380, 300, 1, 0)
            ' The axes follow the rights chart but use baseline y 380: the horizontal one is 300
            ' px long, and the vertical one runs from y 60 down 320 px.
            CreerPanelAxes(160, 60, 1, 320, 0)

            'Creation du titre de l'axe vertical
            pbFlecheHaut.Location = New Point(155, 60) 'la position est spécifique pour la flèche
            ' The arrow sits on the top of the vertical axis at y 60, just above the scale top.
            pbFlecheHaut.Visible = True
            CreerLibelles(190, 0, 300, 80, "RENTES AVEC CUMUL EMPLOI RETRAITE", False, False, Color.FromArgb(135, 136, 138).ToArgb)

            'Creation des graduations
            CreerPanelAxes(155, 80, 5, 1, 0)
            ' The second tick is drawn only when the rights bar top differs from the scale top,
            ' which avoids a duplicate at y 80.
            If droitRetraite <> revenuChoisi Then
                CreerPanelAxes(155, 380 - CInt(droitRetraite * ratio), 5, 1, 0)
            End If

            'Creation des courbes
            CreerPanelCouleur(190, CInt(380 - ratio * droitRetraite), 210, CInt(ratio * droitRetraite), Color.FromArgb(254, 203, 28), droitRetraite.ToString & " €") 'Droit retraite

            ' The orange block runs from the scale top y 80 down to the top of the rights bar, and
            ' its height is ratio × original income. Example: 100000 × 0.00231 ≈ 231 px, from 80
            ' to 311, where the 69 px bar starts.
            If droitRetraite < revenuChoisi Then
                CreerPanelCouleur(190, 80, 210, CInt(ratio * (revenuChoisi - droitRetraite)), Color.FromArgb(241, 142, 0), "", etypeDegrade.CouleurVersBlanc)
                ' This is the vertical middle of the orange block: 80 + CInt(0.5 × 231) = 195 in
                ' the example. The 120 px bubble is placed 60 px higher so it centres on that
                ' line, and a 4 px bar from x 350 to 500 at y 193 links the block to the bubble.
                Dim hauteurpanelpourbulle As Integer = 80 + CInt(0.5 * ratio * (revenuChoisi - droitRetraite))
                pnlBulle.Location = New Point(500, hauteurpanelpourbulle - 60)
                lblManque.Text = "Vous pouvez cumuler votre retraite avec un emploi dont les revenus maximum sont de " & (revenuChoisi - droitRetraite).ToString & " €"
                pnlBulle.Visible = True

                CreerPanelAxes(350, hauteurpanelpourbulle - 2, 150, 4, 0)
            Else
                ' When the rights already reach the scale top there is no orange block. The bubble
                ' is then pinned near the top right with a fixed message.
                pnlBulle.Location = New Point(400, 80)
                lblManque.Text = "Votre droit à retraite atteint déjà la limite possible."
                pnlBulle.Visible = True
            End If

            'Creation des légendes
            CreerPanelCouleur(161, 79, 300, 3, Color.FromArgb(255, 0, 0), "") 'Trait horizontal en pointillés rouges pour les légendes
            CreerPanelCouleur(500, 318, 32, 32, Color.FromArgb(241, 142, 0), "", etypeDegrade.CouleurVersBlanc) 'Revenus perdus
            CreerLibelles(550, 333, 120, 20, "Revenus possibles", True, True, Color.FromArgb(135, 136, 138).ToArgb)
            CreerPanelCouleur(500, 359, 32, 32, Color.FromArgb(254, 203, 28), "") 'Droit retraite
            CreerLibelles(550, 375, 120, 20, "Montant Retraite", True, True, Color.FromArgb(135, 136, 138).ToArgb)
            ' A short red bar serves as the legend sample for the ceiling line.
            CreerPanelCouleur(500, 412, 32, 3, Color.FromArgb(255, 0, 0), "") 'Trait en pointillés rouges pour la CSS
            CreerLibelles(550, 421, 120, 20, "Limite de revenus", True, True, Color.FromArgb(135, 136, 138).ToArgb)

            'Creation des libelles
            CreerLibelles(60, 80, 95, 20, revenuChoisi.ToString & " €", True, , Color.FromArgb(135, 136, 138).ToArgb)
            ' The rights amount is labelled at its own height, except when that would coincide
            ' with the top label at y 80.
            If droitRetraite <> revenuChoisi Then
                CreerLibelles(60, CInt(380 - ratio * droitRetraite), 95, 20, droitRetraite.ToString & " €", True, , Color.FromArgb(135, 136, 138).ToArgb)
            End If

            ' True selects the CumulEmploiRetraite capture name, which the liberalised chart also
            ' uses.
            CaptureScreen(Communs.ClientEnCours.Code, True)

        Catch ex As Exception
            ' Aborts from missing or non-numeric rubriques land here after ViderGraphique has
            ' already run, so the control is left empty.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.DessinerGraphiqueCumulEmploiRetraiteGeneral")
        End Try
    End Sub

    ''' <summary>
    ''' DessinerGraphiqueCumulEmploiRetraiteLiberalise
    ''' </summary>
    ''' <remarks>
    ''' Pour les birthdates entre 01/07/1955 et 01/07/1957
    ''' </remarks>
    Public Sub DessinerGraphiqueCumulEmploiRetraiteLiberalise()

        'DecoupeTableau
        Dim numDonneesRevenuChoisi As Integer = 1095
        ' Kept only when HtDonnees has no entry 1095. A non-positive value advances the main
        ' window instead, exactly as in the general chart.
        Dim revenuChoisi As Integer = 100000
        Dim ratio As Double = 1

        Try
            ' Clearing comes before the possible early exit, as in the general chart.
            ViderGraphique()
            'Choix du revenu choisi par le receptionnaire
            If Not Communs.monCalculateur.HtDonnees(numDonneesRevenuChoisi) Is Nothing Then
                Dim Revenu As ZendaTro.DonneesReferences
                Revenu = Communs.monCalculateur.HtDonnees(numDonneesRevenuChoisi)
                If Revenu.valeurNumerique > 0 Then
                    revenuChoisi = CInt(Revenu.valeurNumerique)
                Else
                    Communs.FenetrePrincipale.bsuivant_Click(Communs.FenetrePrincipale.bsuivant, Nothing) 'évènement click du bouton suivant
                    Exit Sub
                End If
            End If

            ' There is no rights component, so the whole scale is the income. Example: 100000
            ' gives 0.003 px per euro and a 300 px block from y 80 down to the baseline 380.
            ratio = 300 / revenuChoisi

            'Creation des axes (horizontal et vertical)
            CreerPanelAxes(160, 380, 300, 1, 0)
            CreerPanelAxes(160, 60, 1, 320, 0)

            'Creation du titre de l'axe vertical
            pbFlecheHaut.Location = New Point(155, 60) 'la position est spécifique pour la flèche
            pbFlecheHaut.Visible = True
            CreerLibelles(190, 0, 280, 80, "REVENUS D'ACTIVITE DISPONIBLES AVEC CUMUL EMPLOI RETRAITE", False, False, Color.FromArgb(135, 136, 138).ToArgb)

            'Creation des courbes
            CreerPanelCouleur(190, 80, 210, CInt(ratio * revenuChoisi), Color.FromArgb(241, 142, 0), "")
            ' This is the middle of the block: 80 + 150 = 230 in the example. The bubble top is
            ' therefore at 170, and the 80 px connector from x 420 sits at y 228.
            Dim hauteurpanelpourbulle As Integer = 80 + CInt(0.5 * ratio * revenuChoisi)
            pnlBulle.Location = New Point(500, hauteurpanelpourbulle - 60)
            lblManque.Text = "Vous pouvez conserver une activité dont les revenus maximum sont de " & revenuChoisi.ToString & " €"
            pnlBulle.Visible = True

            CreerPanelAxes(420, hauteurpanelpourbulle - 2, 80, 4, 0)

            'Creation des légendes
            CreerPanelCouleur(161, 79, 250, 3, Color.FromArgb(255, 0, 0), "") 'Trait horizontal en pointillés rouges pour les légendes
            ' The swatch is drawn flat, with no gradient, matching the block above, which is also
            ' drawn flat in this variant.
            CreerPanelCouleur(500, 318, 32, 32, Color.FromArgb(241, 142, 0), "") 'Revenus perdus
            CreerLibelles(550, 333, 120, 20, "Revenus possibles", True, True, Color.FromArgb(135, 136, 138).ToArgb)
            ' This is the legend sample for the red ceiling line drawn at the scale top.
            CreerPanelCouleur(500, 375, 32, 3, Color.FromArgb(255, 0, 0), "") 'Trait en pointillés rouges pour la CSS
            CreerLibelles(550, 375, 120, 20, "Limite de revenus", True, True, Color.FromArgb(135, 136, 138).ToArgb)

            'Creation des libelles
            CreerLibelles(60, 80, 95, 20, revenuChoisi.ToString & " €", True, , Color.FromArgb(135, 136, 138).ToArgb)

            CaptureScreen(Communs.ClientEnCours.Code, True)
        Catch ex As Exception
            ' Errors are only logged here; the control may hold a partial chart and no capture is
            ' taken.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.DessinerGraphiqueCumulEmploiRetraiteLiberalise")
        End Try
    End Sub
#End Region

#Region "Methodes dessin des courbes DH"
    ''' <summary>
    ''' CreerPanelCouleur
    ''' </summary>
    ''' <param name="X">X</param>
    ''' <param name="Y">Y</param>
    ''' <param name="Largeur">Largeur</param>
    ''' <param name="Hauteur">Hauteur</param>
    ''' <param name="Couleur">Couleur</param>
    ''' <param name="TexteAffiché">TexteAffiché</param>
    ''' <param name="Degrade">Degrade</param>
    ''' <param name="AvecCadrePointilleRouge">AvecCadrePointilleRouge</param>
    ''' <param name="TypeCouleurTexte">TypeCouleurTexte</param>
    ''' <remarks></remarks>
    Private Sub CreerPanelCouleur(ByVal X As Integer, ByVal Y As Integer, ByVal Largeur As Integer, ByVal Hauteur As Integer, ByVal Couleur As Color, ByVal TexteAffiché As String, _
        Optional ByVal Degrade As etypeDegrade = etypeDegrade.Aucun, Optional ByVal AvecCadrePointilleRouge As Boolean = False, Optional ByVal TypeCouleurTexte As etypeCouleurTexte = etypeCouleurTexte.Gris)

        ' Builds one coloured rectangle, optionally with a dotted red frame, centred text and a
        ' vertical gradient, and adds it to this control on top of everything else.
        Try
            Dim lbl As New Label
            Dim maZoneAffichable As New Panel

            ' A zero width or height returns before the panel is added, so a zero amount draws
            ' nothing. It also means the gradient handlers never receive a panel with zero height.
            If Largeur = 0 Or Hauteur = 0 Then Exit Sub
            maZoneAffichable.Size = New Size(Largeur, Hauteur)
            maZoneAffichable.Location = New Point(X, Y)
            maZoneAffichable.BackColor = Couleur
            maZoneAffichable.BorderStyle = BorderStyle.None

            ''ajout du pointillé axes
            If AvecCadrePointilleRouge = True Then
                'bord horizontal haut
                Dim pb1 As New PictureBox
                ' The dotted frame is made of four 3 px picture boxes along the inside edges, each
                ' tiled with a dotted image so the pattern repeats at any length. The top and left
                ' boxes keep the default location (0,0).
                pb1.Height = 3
                pb1.Width = maZoneAffichable.Width
                pb1.BackgroundImage = My.Resources.CadrePointilleHorizontal
                pb1.BackColor = Color.Transparent
                pb1.SizeMode = PictureBoxSizeMode.Normal
                pb1.BackgroundImageLayout = ImageLayout.Tile
                maZoneAffichable.Controls.Add(pb1)

                'bord horizontal bas
                Dim pb2 As New PictureBox
                pb2.Height = 3
                pb2.Width = maZoneAffichable.Width
                ' The bottom edge is placed 3 px above the panel bottom so that it stays inside
                ' the panel.
                pb2.Location = New Point(0, maZoneAffichable.Height - 3)
                pb2.BackgroundImage = My.Resources.CadrePointilleHorizontal
                pb2.BackColor = Color.Transparent
                pb2.SizeMode = PictureBoxSizeMode.Normal
                pb2.BackgroundImageLayout = ImageLayout.Tile
                maZoneAffichable.Controls.Add(pb2)

                'bord vertical gauche
                Dim pb3 As New PictureBox
                pb3.Height = maZoneAffichable.Height
                pb3.Width = 3
                pb3.BackgroundImage = My.Resources.CadrePointilleVertical
                pb3.BackColor = Color.Transparent
                pb3.SizeMode = PictureBoxSizeMode.Normal
                pb3.BackgroundImageLayout = ImageLayout.Tile
                maZoneAffichable.Controls.Add(pb3)

                'bord vertical droit
                Dim pb4 As New PictureBox
                pb4.Height = maZoneAffichable.Height
                pb4.Width = 3
                ' The right edge is placed 3 px in from the panel width for the same reason.
                pb4.Location = New Point(maZoneAffichable.Width - 3, 0)
                pb4.BackgroundImage = My.Resources.CadrePointilleVertical
                pb4.BackColor = Color.Transparent
                pb4.SizeMode = PictureBoxSizeMode.Normal
                pb4.BackgroundImageLayout = ImageLayout.Tile
                maZoneAffichable.Controls.Add(pb4)
            End If

            ' Text is optional. An empty string leaves the panel blank, which the legend swatches
            ' and the shortfall block rely on.
            If Not String.IsNullOrEmpty(TexteAffiché) Then
                lbl.BackColor = Color.Transparent
                ' The label covers the whole panel with a transparent background, so the panel
                ' colour or gradient shows through and the text is centred on it.
                lbl.Size = New Size(Largeur, Hauteur)
                lbl.Location = New Point(0, 0)
                lbl.TextAlign = ContentAlignment.MiddleCenter
                lbl.Text = TexteAffiché

                ' etypeCouleurTexte.Aucun matches no case and keeps the Label's default colour.
                Select Case TypeCouleurTexte
                    Case etypeCouleurTexte.Gris
                        lbl.ForeColor = Color.FromArgb(135, 136, 138)
                    Case etypeCouleurTexte.Blanc
                        lbl.ForeColor = Color.White
                End Select

                lbl.Font = New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                maZoneAffichable.Controls.Add(lbl)
            End If

            ' The Paint handler is attached after adding the panel; it still takes effect from the
            ' panel's first paint.
            Me.Controls.Add(maZoneAffichable)

            ' The handler repaints the whole panel with a vertical gradient from BackColor at the
            ' top to white or black at the bottom. Aucun keeps a flat fill.
            If Degrade = etypeDegrade.CouleurVersBlanc Then
                AddHandler maZoneAffichable.Paint, AddressOf Panel1_Paint
            ElseIf Degrade = etypeDegrade.CouleurVersNoir Then
                AddHandler maZoneAffichable.Paint, AddressOf Panel2_Paint
            End If

            ' The newest control goes on top: bars created after the axes cover them, and labels
            ' created later cover the bars.
            maZoneAffichable.BringToFront()
        Catch ex As Exception
            ' A failure drops just this rectangle; the calling chart goes on with the next
            ' element.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerPanelCouleur")
        End Try
    End Sub

    ''' <summary>
    ''' CreerPanelAxes
    ''' </summary>
    ''' <param name="X">X</param>
    ''' <param name="Y">Y</param>
    ''' <param name="Largeur">Largeur</param>
    ''' <param name="Hauteur">Hauteur</param>
    ''' <param name="maCouleur">maCouleur</param>
    Private Sub CreerPanelAxes(ByVal X As Integer, ByVal Y As Integer, ByVal Largeur As Integer, ByVal Hauteur As Integer, Optional ByVal maCouleur As Integer = 0)
        ' Axes, ticks and connector lines are plain filled panels, and a width or height of 1
        ' gives a line.
        Try
            ' Zero means the default grey. Because Color.FromArgb(0) is fully transparent black,
            ' that colour cannot be requested through this parameter.
            If maCouleur = 0 Then maCouleur = Color.FromArgb(135, 136, 138).ToArgb
            Dim monpanel As New Panel
            monpanel.Location = New Point(X, Y)
            monpanel.Size = New Size(Largeur, Hauteur)
            ' Color.FromArgb(Integer) reads the value as packed ARGB, which is why callers pass
            ' Color.ToArgb().
            monpanel.BackColor = Color.FromArgb(maCouleur)
            Me.Controls.Add(monpanel)
            monpanel.BringToFront()
        Catch ex As Exception
            ' Logged only, so a missing axis or tick does not stop the chart.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerPanelAxes")
        End Try
    End Sub

    ''' <summary>
    ''' CreerLibelles
    ''' </summary>
    ''' <param name="X">X</param>
    ''' <param name="Y">Y</param>
    ''' <param name="Largeur">Largeur</param>
    ''' <param name="Hauteur">Hauteur</param>
    ''' <param name="TexteAffiché">TexteAffiché</param>
    ''' <param name="AffichageCentreVertical">AffichageCentreVertical</param>
    ''' <param name="AlignementGauche">AlignementGauche</param>
    ''' <param name="CouleurTexte">CouleurTexte</param>
    ''' <param name="Gras">Gras</param>
    Private Sub CreerLibelles(ByVal X As Integer, ByVal Y As Integer, ByVal Largeur As Integer, ByVal Hauteur As Integer, _
    ByVal TexteAffiché As String, _
    ByVal AffichageCentreVertical As Boolean, _
    Optional ByVal AlignementGauche As Boolean = False, _
    Optional ByVal CouleurTexte As Integer = -1, _
    Optional ByVal Gras As Boolean = False)
        ' Adds a transparent Tahoma label at the given box, either with its top at Y or centred on
        ' Y, and brings it to front.
        Try
            Dim monlibelle As New Label
            monlibelle.Location = New Point(X, Y)

            'Modif prise en compte de la hauteur du texte
            If AffichageCentreVertical = True Then
                ' In centring mode Y is the intended middle, so the label starts half its height
                ' higher. With height 20, a Y of 490 gives a top of 480, which lines text up with
                ' the ticks drawn at 490.
                monlibelle.Location = New Point(X, Y - CInt(Hauteur / 2))
            Else
                monlibelle.Location = New Point(X, Y)
            End If

            monlibelle.Size = New Size(Largeur, Hauteur)
            ' Every label anchors its text to the top of its box; only the horizontal placement
            ' changes.
            If AlignementGauche = False Then
                monlibelle.TextAlign = ContentAlignment.TopCenter
            Else
                monlibelle.TextAlign = ContentAlignment.TopLeft
            End If
            monlibelle.Text = TexteAffiché
            monlibelle.BackColor = Color.Transparent
            ' The default of -1 is 0xFFFFFFFF, which is opaque white.
            monlibelle.ForeColor = Color.FromArgb(CouleurTexte)
            If Gras = True Then
                ' Bold and regular both use Tahoma 10 pt; only the weight changes.
                monlibelle.Font = New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Else
                monlibelle.Font = New Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            End If

            Me.Controls.Add(monlibelle)
            monlibelle.BringToFront()

        Catch ex As Exception
            ' This handler also receives failures from label creation; one bad label does not stop
            ' the others.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerPanelAxes")
        End Try
    End Sub

    Private Sub CreerFlechePerdus(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        ' Turns two corner points given in any order into a top-left location and a positive size.
        ' Example: (510,240) and (560,180) give location (510,180) and size 50×60.
        Try
            Dim monpb As New PictureBox
            Dim Where1, Where2, Larg, Haut As Integer

            If X1 > X2 Then
                Larg = X1 - X2
                Where1 = X2
            Else
                Larg = X2 - X1
                Where1 = X1
            End If
            If Y1 > Y2 Then
                Haut = Y1 - Y2
                Where2 = Y2
            Else
                Haut = Y2 - Y1
                Where2 = Y1
            End If
            'Trait brisé vertical
            monpb.Size = New Size(Larg, Haut)
            monpb.Location = New Point(Where1, Where2)
            monpb.BackColor = Color.Transparent
            ' StretchImage fits the arrow image to that box, so the box's proportions set the
            ' arrow's slope.
            monpb.SizeMode = PictureBoxSizeMode.StretchImage
            monpb.Image = My.Resources.FlecheNoire
            Me.Controls.Add(monpb)
            monpb.BringToFront()
        Catch ex As Exception
            ' A failure only loses the arrow; the shortfall block and text are already in place.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerLignes")
        End Try
    End Sub

    ''' <summary>
    ''' Panel1_Paint
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Fills the panel's whole area with a vertical gradient from (0,0) to (0,height):
        ' BackColor at the top fading to white at the bottom. This paints over the flat BackColor,
        ' while child controls such as the dotted frame and the text label are drawn on top
        ' afterwards.
        Try
            Dim p1 As Integer = 0
            Dim p2 As Integer = 0
            Dim conteneur As Panel = DirectCast(sender, Panel)
            Dim x As Integer = conteneur.Width
            Dim y As Integer = conteneur.Height
            Dim clear As Color = System.Drawing.Color.White
            Dim colorized As Color = conteneur.BackColor
            Using linearGB As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(p2, p1), New Point(p2, p1 + y), colorized, clear)
                e.Graphics.FillRectangle(linearGB, p2, p1, x, y)
            End Using
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucGraphDR.Panel1_Paint")
        End Try
    End Sub

    ''' <summary>
    ''' Panel2_Paint
    ''' </summary>
    ''' <param name="sender">sender</param>
    ''' <param name="e">e</param>
    Private Sub Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Same vertical gradient but fading towards black. It is attached to the income column in
        ' the rights chart.
        Try
            Dim p1 As Integer = 0
            Dim p2 As Integer = 0
            Dim conteneur As Panel = DirectCast(sender, Panel)
            Dim x As Integer = conteneur.Width
            Dim y As Integer = conteneur.Height
            Dim clear As Color = System.Drawing.Color.Black
            Dim colorized As Color = conteneur.BackColor
            Using linearGB As New System.Drawing.Drawing2D.LinearGradientBrush(New Point(p2, p1), New Point(p2, p1 + y), colorized, clear)
                e.Graphics.FillRectangle(linearGB, p2, p1, x, y)
            End Using
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "ucGraphDR.Panel1_Paint")
        End Try
    End Sub

    ''' <summary>
    ''' Text colour choice for CreerPanelCouleur. Gris is the default, and Blanc is used on the dark
    ''' income column.
    ''' </summary>
    Private Enum etypeCouleurTexte
        Aucun = 0
        Gris = 1
        Blanc = 2
    End Enum

    ''' <summary>
    ''' Gradient choice for CreerPanelCouleur; it decides which Paint handler is attached.
    ''' </summary>
    Private Enum etypeDegrade
        Aucun = 0
        CouleurVersBlanc = 1
        CouleurVersNoir = 2
    End Enum

#End Region

    ''' <summary>
    ''' CreerTableauRecapDR cree le tableau de recapitulation droit a retraite taux liquidation ...
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreerTableauRecapDR()
        ' The text colour comes from the shared Communs setting, unlike the fixed grey of the
        ' chart labels.
        Dim UneCouleur As Color = Communs.CouleurDuTexte
        Dim reponseString As String = String.Empty
        Dim AffichageDRBase As Integer = 159616
        Dim TexteDRBase As String = "Droits des régimes de base :"
        Dim monnbTrimesterValides As Integer = 119471
        Dim texteTrimestreValide As String = "Le nombre de trimestres validés pour le calcul du taux :"
        Dim AffichageDRComp As Integer = 159623
        Dim TexteDRComp As String = "Droits des régimes complémentaires :"
        Dim droitALARetraite As Integer = 173302
        Dim texteDroitALARetraite As String = "La pension est liquidée au taux de :"
        ' This is the same rubrique key, 299171, that the rights chart reads for its yellow bar.
        Dim AffichageDRTotal As Integer = 299171
        Dim texteDRTotal As String = "Montant total annuel net de vos droits :"
        Dim AffichageDRRC As Integer = 269960
        Dim texteDRRC As String = "Droits des régimes facultatifs :"
        Dim AffichageDRAutresRegArretes As Integer = 276868
        Dim texteDRAutresRegimesArretes As String = "Droits des autres régimes :"

        Dim rubriqueCalcul As ZendaTro.DonneesRubriqueCalcul = Nothing

        ' Definir la marge de la case de texte 
        '---------------------------------------
        Dim monpadding As Integer = 0 'padding texte recap
        ' When the contributive minimum applies, the base and complementary rows are dropped. The
        ' left column's remaining rows then move up 40 px to fill their slots.
        If Dordabex.Communs.RetraiteHelper.MinimumContributifDeclenche(Communs.monCalculateur) Then
            monpadding = 40
        End If

        ' Impactée ou pas ?
        '-------------------
        If Not Dordabex.Communs.RetraiteHelper.MinimumContributifDeclenche(Communs.monCalculateur) Then
            ' DR Régimes de Base
            '-------------------
            Try
                ' Each row has its own Try, so a missing or non-numeric rubrique drops just that
                ' row and logs it while the others still render. Left column at x 15: base at y
                ' 10, complementary at 30, other schemes at 50, total at 70, optional at 90. Right
                ' column at x 375: quarters at 10, rate at 30.
                If Not Communs.monCalculateur.HtRubriques(AffichageDRBase) Is Nothing Then
                    rubriqueCalcul = Communs.monCalculateur.HtRubriques(AffichageDRBase)

                    If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                        reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                    ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                        reponseString = rubriqueCalcul.resultat
                    Else
                        Throw New Exception("La rubrique " & AffichageDRBase.ToString & " contient une valeur non numérique.")
                    End If
                Else
                    Throw New Exception("La rubrique " & AffichageDRBase.ToString & " n'existe pas.")
                End If
                ' The value is shown as the calculator's text, with no formatting; the € unit is
                ' appended here.
                CreerLibelles(15, 10, 350, 20, TexteDRBase & " " & reponseString & " €", True, True, UneCouleur.ToArgb, False)
            Catch ex As Exception
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR " & AffichageDRBase)
            End Try
            ' DR Régimes Complémentaires
            '-------------------
            Try
                reponseString = String.Empty
                If Not Communs.monCalculateur.HtRubriques(AffichageDRComp) Is Nothing Then
                    rubriqueCalcul = Communs.monCalculateur.HtRubriques(AffichageDRComp)

                    If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                        reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                    ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                        reponseString = rubriqueCalcul.resultat
                    Else
                        Throw New Exception("La rubrique " & AffichageDRComp.ToString & " contient une valeur non numérique.")
                    End If
                Else
                    Throw New Exception("La rubrique " & AffichageDRComp.ToString & " n'existe pas.")
                End If
                CreerLibelles(15, 30, 350, 20, TexteDRComp & " " & reponseString & " €", True, True, UneCouleur.ToArgb, False)
            Catch ex As Exception
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR " & AffichageDRComp)
            End Try
        End If

        ' nombre de trimestres
        '---------------------
        Try
            reponseString = String.Empty
            If Not Communs.monCalculateur.HtRubriques(monnbTrimesterValides) Is Nothing Then
                rubriqueCalcul = Communs.monCalculateur.HtRubriques(monnbTrimesterValides)

                If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                    reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                    reponseString = rubriqueCalcul.resultat
                Else
                    Throw New Exception("La rubrique " & monnbTrimesterValides.ToString & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & monnbTrimesterValides.ToString & " n'existe pas.")
            End If
            ' The quarters count is shown without a unit.
            CreerLibelles(375, 10, 400, 20, texteTrimestreValide & " " & reponseString, True, True, UneCouleur.ToArgb, False)
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR " & monnbTrimesterValides)
        End Try

        ' autres régimes arrétés
        '-----------------------
        Try
            reponseString = String.Empty
            ' Monter la ligne dans la case de texte si pas la case du DR du régime de base
            If Not Communs.monCalculateur.HtRubriques(AffichageDRAutresRegArretes) Is Nothing Then
                rubriqueCalcul = Communs.monCalculateur.HtRubriques(AffichageDRAutresRegArretes)

                If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                    reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                    reponseString = rubriqueCalcul.resultat
                Else
                    Throw New Exception("La rubrique " & AffichageDRAutresRegArretes.ToString & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & AffichageDRAutresRegArretes.ToString & " n'existe pas.")
            End If
            ' Other schemes row: y 50, or y 10 with the padding.
            CreerLibelles(15, 50 - monpadding, 350, 20, texteDRAutresRegimesArretes & " " & reponseString & " €", True, True, UneCouleur.ToArgb, False)
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR " & AffichageDRAutresRegArretes)
        End Try

        ' droit a la retraite + taux
        '---------------------------
        Try
            reponseString = String.Empty
            If Not Communs.monCalculateur.HtRubriques(droitALARetraite) Is Nothing Then
                rubriqueCalcul = Communs.monCalculateur.HtRubriques(droitALARetraite)

                If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                    reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                    reponseString = rubriqueCalcul.resultat
                Else
                    Throw New Exception("La rubrique " & droitALARetraite.ToString & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & droitALARetraite.ToString & " n'existe pas.")
            End If
            ' The rate is followed by %, unlike the euro rows.
            CreerLibelles(375, 30, 400, 20, texteDroitALARetraite & " " & reponseString & " %", True, True, UneCouleur.ToArgb, False)
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR " & droitALARetraite)
        End Try

        ' DR Régimes Facultatifs
        '-----------------------
        Try
            reponseString = String.Empty
            ' Monter la ligne dans la case de texte si pas la case du DR du régime facultatif
            If Not Communs.monCalculateur.HtRubriques(AffichageDRRC) Is Nothing Then
                rubriqueCalcul = Communs.monCalculateur.HtRubriques(AffichageDRRC)

                If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                    reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                    reponseString = rubriqueCalcul.resultat
                Else
                    Throw New Exception("La rubrique " & AffichageDRRC.ToString & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & AffichageDRRC.ToString & " n'existe pas.")
            End If
            ' Optional schemes row at y 90, or y 50 with the padding. It appears below the total
            ' even though it is read before it.
            CreerLibelles(15, 90 - monpadding, 350, 20, texteDRRC & " " & reponseString & " €", True, True, UneCouleur.ToArgb, False)
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR (droits des Regimes Facultatifs)")
        End Try

        ' Droit retraite Total Anuel 
        '--------------------------------
        Try
            reponseString = String.Empty

            If Not Communs.monCalculateur.HtRubriques(AffichageDRTotal) Is Nothing Then
                rubriqueCalcul = Communs.monCalculateur.HtRubriques(AffichageDRTotal)

                If Not rubriqueCalcul.resultats Is Nothing AndAlso rubriqueCalcul.resultats.ContainsKey("ACTUEL") AndAlso IsNumeric(rubriqueCalcul.resultats("ACTUEL")) Then
                    reponseString = rubriqueCalcul.resultats("ACTUEL").ToString
                ElseIf Not rubriqueCalcul.resultat Is Nothing AndAlso IsNumeric(rubriqueCalcul.resultat) Then
                    reponseString = rubriqueCalcul.resultat
                Else
                    Throw New Exception("La rubrique " & AffichageDRTotal.ToString & " contient une valeur non numérique.")
                End If
            Else
                Throw New Exception("La rubrique " & AffichageDRTotal.ToString & " n'existe pas.")
            End If
            ' Total row at y 70, or y 30 with the padding.
            CreerLibelles(15, 70 - monpadding, 350, 20, texteDRTotal & " " & reponseString & " €", True, True, UneCouleur.ToArgb, False)
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UcGraphDroitsRetraite.CreerTableauRecapDR " & AffichageDRTotal)
        End Try
    End Sub

    Private Sub CaptureScreen(ByVal clientID As String, ByVal estOptimisation As Boolean)
        Dim isCumul As String
        ' The flag only chooses the name passed to the helper: DroitsRetraite for the rights
        ' chart, CumulEmploiRetraite for both cumul charts.
        If estOptimisation = False Then
            isCumul = "DroitsRetraite"
        Else
            isCumul = "CumulEmploiRetraite"
        End If
        ' The control itself, the client code and that name are handed to the shared helper.
        ZendaTro.WIndowsFormsControlHelper.CaptureScreen(Me, clientID, isCumul)
        ' Pumps pending window messages after the capture, so queued painting runs before the
        ' caller continues.
        Application.DoEvents()
    End Sub

End Class
