Imports ZendaTro.Welvovo.Core

''' <summary>
''' Question panel that other code fills with child controls. ReinitialiseEcran builds the
''' print/preview panel and the date recalculation button. The two properties later find them by
''' name, and the click handlers scan the direct children by exact type name.
''' </summary>
Public Class ucQuestions

    Private m_ToolTipEditions As Windows.Forms.ToolTip

    ''' <summary>
    '''     Afficher ou masquer les boutons d'impression
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AvecBoutonsImpression() As Boolean
        Get
            ' Find with searchAll False looks only at direct children, and the panel exists only
            ' after ReinitialiseEcran has run. If no match is found, or more than one, the getter
            ' reports False.
            Dim La() = Me.Controls.Find("pnlEditions", False)
            If La.Length = 1 Then
                Return La(0).Visible
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' When the panel is not found exactly once, the setter does nothing, so setting this
            ' before ReinitialiseEcran has no effect.
            Dim La() = Me.Controls.Find("pnlEditions", False)
            If La.Length = 1 Then
                La(0).Visible = Value
                ' The inner picture boxes are set visible whatever Value is, so showing or hiding
                ' the buttons depends only on the panel's own Visible.
                For Each ctrl As Windows.Forms.Control In La(0).Controls
                    ctrl.Visible = True
                Next
                ' BringToFront moves the panel to index 0 of Controls, the top of the z-order, so
                ' it draws over question controls that overlap its corner.
                If Value = True Then
                    'On s'assure que cet objet est vu au premier plan.
                    La(0).BringToFront()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same lookup pattern as AvecBoutonsImpression, applied to the button made in
    ''' ReinitialiseEcran. It reports False until that method has added the button.
    ''' </summary>
    Public Property AvecBoutonRecalculRetraite() As Boolean
        Get
            Dim La() = Me.Controls.Find("btnRecalculDateDepart", False)
            If La.Length = 1 Then
                Return La(0).Visible
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim La() = Me.Controls.Find("btnRecalculDateDepart", False)
            If La.Length = 1 Then
                ' A Button normally has no child controls, so the loop below usually finds nothing
                ' to show.
                La(0).Visible = Value
                For Each ctrl As Windows.Forms.Control In La(0).Controls
                    ctrl.Visible = True
                Next
                If Value = True Then
                    'On s'assure que cet objet est vu au premier plan.
                    La(0).BringToFront()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Méthode d'ajout d'un panel de séparation de deux parties d'écran
    ''' </summary>
    ''' <remarks>Ceci n'est pas très correct car le pnlSeparateurCarrieres est alors positionné relativement au frmDordabex</remarks>
    Public Sub AjouteSeparateurCarrieres()
        ' Any exception is logged with the PasDeLog type and then swallowed, so the caller is
        ' never told that the divider was not added.
        Try
            Dim p As New Panel
            p.Name = "SeparateurCarrieres"
            p.Visible = True
            p.BackColor = Communs.Communs.CouleurOutil
            Me.Controls.Add(p)
            ' The divider sits at a fixed x of 366 and is 4 pixels wide. Its height is taken from
            ' Me.Height at call time, and the top and bottom anchors then stretch it as the
            ' control's height changes.
            p.Location = New System.Drawing.Point(366, 0)
            p.Size = New System.Drawing.Size(4, Me.Height)
            p.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom Or AnchorStyles.Top
            p.BringToFront()
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucQuestions.AjouteSeparateurCarrieres", LoggingManager.eTypeLogApplication.PasDeLog)
        End Try
    End Sub

    ''' <summary>
    '''     Ré-initialisation de l'écran
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReinitialiseEcran()
        'Ajout du bouton pour obtenir un aperçu des documents éditables (et aussi lancer l'impression de ces documents)
        Dim p As New Windows.Forms.Panel
        Dim pb As New Windows.Forms.PictureBox
        Dim pb2 As New Windows.Forms.PictureBox
        If m_ToolTipEditions IsNot Nothing Then m_ToolTipEditions.Dispose()
        m_ToolTipEditions = New Windows.Forms.ToolTip()
        Dim obj As Windows.Forms.ToolTip = m_ToolTipEditions

        Dim dictionnaireRessources As New System.ComponentModel.ComponentResourceManager(GetType(ucQuestions))

        p.Name = "pnlEditions"
        p.Size = New Drawing.Size(64, 31)
        ' The x position is computed once from the current width; for example, a width of 800
        ' gives x 710, so the 64-pixel panel ends at 774 and leaves 26 pixels on the right. The
        ' right anchor keeps that gap on resize.
        p.Location = New Drawing.Point(Me.Width - 90, 4)
        p.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        ' The panel starts hidden and only appears when AvecBoutonsImpression is set to True.
        p.Visible = False

        '
        'pbApercu
        '
        pb2.Cursor = System.Windows.Forms.Cursors.Hand
        pb2.Image = My.Resources.Resources.Bouton_apercu_vert
        ' The preview picture box sits at x 34 and the print picture box at x 4. Each is 24 pixels
        ' wide, so both fit inside the 64-pixel panel.
        pb2.Location = New System.Drawing.Point(34, 3)
        pb2.Name = "pbApercu"
        pb2.Size = New System.Drawing.Size(24, 25)
        pb2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        pb2.TabIndex = 4
        pb2.TabStop = False
        pb2.Visible = True
        ' Every call creates new picture boxes, so each one carries exactly one handler.
        AddHandler pb2.Click, AddressOf AfficherEditions

        '
        'pbImprimer
        '
        pb.Cursor = System.Windows.Forms.Cursors.Hand
        pb.Image = My.Resources.Resources.bouton_imprimer_vert
        pb.Location = New System.Drawing.Point(4, 3)
        pb.Name = "pbPrint"
        pb.Size = New System.Drawing.Size(24, 25)
        pb.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        pb.TabIndex = 3
        pb.TabStop = False
        pb.Visible = True
        AddHandler pb.Click, AddressOf ImprimerEditions

        obj.SetToolTip(pb, "Imprimer les fusions sélectionnées")
        obj.SetToolTip(pb2, "Obtenir un aperçu des fusions sélectionnées (sous Word)")

        obj.Active = True
        ' Setting AutomaticDelay to 100 derives InitialDelay 100, AutoPopDelay 1000 and
        ' ReshowDelay 20. The lines below then override these, giving AutoPopDelay 5000 and
        ' ReshowDelay 100.
        obj.AutomaticDelay = 100
        obj.AutoPopDelay = 5000
        obj.BackColor = System.Drawing.Color.Beige
        obj.ForeColor = System.Drawing.Color.Black
        obj.IsBalloon = False
        obj.OwnerDraw = False
        obj.ReshowDelay = 100
        obj.ShowAlways = True
        obj.UseAnimation = True
        obj.UseFading = True

        p.Controls.Add(pb)
        p.Controls.Add(pb2)
        pb.BringToFront()
        pb2.BringToFront()
        ' The panel is added after its buttons are attached, so the property lookups by the name
        ' pnlEditions find it as a direct child.
        Me.Controls.Add(p)

        'Bouton de recalcul de date de départ à la retraite (uniquement pour janvier 2016 et rares cas dérogatoires au barème)
        Dim btnRecalculDate As Windows.Forms.Button = New Windows.Forms.Button
        btnRecalculDate.Cursor = System.Windows.Forms.Cursors.Hand
        btnRecalculDate.BackColor = Color.Transparent
        btnRecalculDate.FlatStyle = FlatStyle.Flat
        btnRecalculDate.FlatAppearance.BorderSize = 0
        btnRecalculDate.Image = My.Resources.Resources.bt_date_depart
        btnRecalculDate.ForeColor = Color.White
        btnRecalculDate.Name = "btnRecalculDateDepart"
        btnRecalculDate.TabIndex = 4
        btnRecalculDate.TabStop = False
        ' The button stays hidden until AvecBoutonRecalculRetraite is set to True.
        btnRecalculDate.Visible = False
        btnRecalculDate.Text = String.Empty
        btnRecalculDate.Size = New Drawing.Size(200, 25)

        ' The position depends on the current tool code. For any code other than the two listed,
        ' Location keeps its default of (0, 0).
        Select Case Communs.Communs.CodeOutilEnCours
            Case "Dordabex2"
                btnRecalculDate.Location = New Drawing.Point(340, 328)
            Case "Dordabex7"
                btnRecalculDate.Location = New Drawing.Point(658, 82)
        End Select

        Me.Controls.Add(btnRecalculDate)
        ' The handler rewrites every direct ucTextBoxDate child with the recalculated departure
        ' date.
        AddHandler btnRecalculDate.Click, AddressOf RecalculerDateDepart

    End Sub

    Public Sub VideEcran()
        ' Clear removes every child, including the question controls. The rebuild then creates a
        ' fresh, hidden print panel and recalculation button, so callers must set the two
        ' properties again.
        Dim anciens(Me.Controls.Count - 1) As Windows.Forms.Control
        Me.Controls.CopyTo(anciens, 0)
        Me.Controls.Clear()
        For Each ctrl As Windows.Forms.Control In anciens
            ctrl.Dispose()
        Next
        Me.ReinitialiseEcran()
    End Sub

    ''' <summary>
    '''     Revue de tous les objets visuels à la recherche d'édition cochée et génération de la fusion associée
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub AfficherEditions(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim controle As System.Windows.Forms.Control
        Dim iNombreCochees As Integer = 0

        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        ' Only direct children are scanned, so an ucEdition placed inside a nested container is
        ' not merged.
        For Each controle In Me.Controls
            ' DoEvents lets the window repaint and handle input between merges, which can take a
            ' while.
            Application.DoEvents()
            ' The check compares the exact full type name, so derived types of ucEdition are not
            ' matched.
            If controle.GetType.FullName = "Dordabex.ucEdition" Then
                If CType(controle, ucEdition).estCochee() Then
                    iNombreCochees = iNombreCochees + 1
                    CType(controle, ucEdition).LanceFusion(Nothing, Nothing) 'Lancement SANS impression directe
                End If
            End If
        Next
        Me.Cursor = Windows.Forms.Cursors.Arrow
        ' The message is shown only when no edition was ticked. Merges that did run give no
        ' summary.
        If iNombreCochees = 0 Then
            MsgBox("Vous devez sélectionner au moins une édition avant d'afficher l'aperçu.", MsgBoxStyle.OkOnly, "Aucune édition sélectionnée")
        End If
    End Sub

    ''' <summary>
    '''     Revue de tous les objets visuels à la recherche d'édition cochée et impression de la fusion associée
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub ImprimerEditions(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim controle As System.Windows.Forms.Control
        Dim args As EventArgs
        Dim iNombreCochees As Integer = 0

        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        For Each controle In Me.Controls
            Application.DoEvents()
            If controle.GetType.FullName = "Dordabex.ucEdition" Then
                ' Same scan as AfficherEditions; the only difference is the argument passed to
                ' LanceFusion.
                If CType(controle, ucEdition).estCochee() Then
                    iNombreCochees = iNombreCochees + 1
                    args = New EventArgs()
                    'On lance l'impression
                    CType(controle, ucEdition).LanceFusion("Impression", Nothing) 'Lancement AVEC impression directe
                End If
            End If
        Next
        Me.Cursor = Windows.Forms.Cursors.Arrow
        ' The warning appears only after the whole scan has found no ticked edition.
        If iNombreCochees = 0 Then
            MsgBox("Vous devez sélectionner au moins une édition avant de lancer l'impression.", MsgBoxStyle.OkOnly, "Aucune édition sélectionnée")
        End If
    End Sub

    ''' <summary>
    ''' Recalcul la date de départ à la retraite suite à une demande d'utilisateur
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub RecalculerDateDepart(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim controle As System.Windows.Forms.Control

        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        For Each controle In Me.Controls
            Application.DoEvents()
            ' Every matching date field is handled, not only the first one.
            If controle.GetType.FullName = "Dordabex.ucTextBoxDate" Then
                ' GereDateDepart(True) is called once per date field, and its result replaces that
                ' field's text.
                CType(controle, ucTextBoxDate).txtdate.Text = LecteurScenario.GereDateDepart(True)
            End If
        Next
        Me.Cursor = Windows.Forms.Cursors.Arrow

    End Sub

    ''' <summary>
    '''     Permet d'activer la technologie "double buffer" d'améliorer les performances
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ucQuestions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This is applied at Load, on top of the DoubleBuffered flag set in the designer, so
        ' painting goes through an off-screen buffer to limit flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint, True)
        Me.UpdateStyles()
    End Sub

    ''' <summary>
    '''     Permet le rafraichissement des données lors de l'évènement MouseWheel
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ucQuestions_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' Invalidate queues a repaint of the whole control on each wheel event, so the child
        ' controls are redrawn while scrolling.
        Me.Invalidate()
    End Sub

    Private Sub ucQuestions_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If m_ToolTipEditions IsNot Nothing Then
            m_ToolTipEditions.Dispose()
            m_ToolTipEditions = Nothing
        End If
    End Sub
End Class
