Partial Public Class UCSaisieTableau
    ''' <summary>
    ''' Describes the table to draw: Texte is passed to SelectTableauSeul, x and y place the control
    ''' and size_pixel sets its size, so it must be assigned before the Load event runs.
    ''' </summary>
    Private _objet As ZendaTro.ObjetGraphique
    Public Property objet() As ZendaTro.ObjetGraphique
        Get
            Return _objet
        End Get
        Set(ByVal value As ZendaTro.ObjetGraphique)
            _objet = value
        End Set
    End Property
    Private _IDTableau As Integer
    ''' <summary>
    ''' Filled in Load; supplies the row and column counts, the header-band percentages and the cell
    ''' list that AffichageTableau lays out.
    ''' </summary>
    Private _monTableau As ZendaTro.Dordabex.SaisieTableau
    ''' <summary>
    ''' Copied from the table at load; AffichageGroupes and ReduireTout loop from 1 to these counts
    ''' and look up each row's controls by name.
    ''' </summary>
    Private _NombreLignes As Integer
    Private _NombreColonnes As Integer

    ''' <summary>
    ''' Parent whose other child controls AffichageGroupes moves and hides and CocheTout ticks;
    ''' AffichageGroupes casts it to ucQuestions, so it must be one whenever that method runs.
    ''' </summary>
    Private _Conteneur As Control

    Public Property Conteneur() As Control
        Get
            Return _Conteneur
        End Get
        Set(ByVal value As Control)
            _Conteneur = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a row number to its pixel height, with key 0 for the column-header band; filled once by
    ''' AffichageTableau and kept for the life of the control.
    ''' </summary>
    Private _HTHauteurLignes As Hashtable
    ''' <summary>
    ''' Maps a row number to whether that row is a group header; group rows get no answer cells, and
    ''' ReduireTout reads this to decide which headers may collapse.
    ''' </summary>
    Private _HTGrouperLigne As Hashtable

    Private Sub UCSaisieTableau_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The size is set before AffichageTableau because every row height and column width is a
        ' percentage of Me.Height and Me.Width.
        _monTableau = ZendaTro.Dordabex.SaisieTableau.SelectTableauSeul(_objet.Texte)
        Me.Location = New System.Drawing.Point(_objet.x, _objet.y)
        ' The object's pixel size is used only when both dimensions are positive; otherwise the
        ' control keeps its current size, and the 5-pixel margin is added on top.
        If _objet.size_pixel.Height > 0 And _objet.size_pixel.Width > 0 Then
            Me.Size = New System.Drawing.Size(_objet.size_pixel.Width + 5, _objet.size_pixel.Height + 5)
        End If

        _NombreLignes = _monTableau.NbLignes
        _NombreColonnes = _monTableau.NbColonnes
        ' The header and cell controls must exist before ReduireTout, which finds them by name.
        AffichageTableau()

        ReduireTout()
    End Sub

    Private Sub AffichageTableau()
        Dim myS As UcSaisieEntete
        Dim myC As UcSaisieCellule
        'Stockage Titre colonnes visible
        Dim HtTitreYVisible As New Hashtable
        'Stockage Titre colonnes
        Dim HtTitreY As New Hashtable
        '*******************************************
        'Stockage Titre lignes visible
        Dim HtTitreXVisible As New Hashtable
        'Stockage Titre lignes
        Dim HtTitreX As New Hashtable
        'Stockage valeur y ligne
        Dim HtValY As New Hashtable
        'Stockage largeur colonne
        Dim HtLargeurColonne As New Hashtable
        'Stockage valeur x colonne
        Dim HtValX As New Hashtable


        ' Percentages become pixels and are truncated: with a height of 400 and
        ' HauteurColonnesEntete of 10, the column-header band is 40 pixels high.
        _HTHauteurLignes.Add(0, Math.Truncate((_monTableau.HauteurColonnesEntete * Me.Height) / 100))
        HtLargeurColonne.Add(0, Math.Truncate((_monTableau.LargeurLignesEntete * Me.Width) / 100))
        HtValX.Add(0, 0)
        HtValY.Add(0, 0)

        ' Row and column offsets are running sums, so the cells must reach row n-1 before row n; a
        ' missing previous key reads as Nothing and CInt turns it into 0.
        For Each myCellule As ZendaTro.Dordabex.SaisieCellule In _monTableau.ListeCellules
            'Lignes
            ' si j'ai pas encore ajouter mon en-tete
            If Not _HTHauteurLignes.ContainsKey(myCellule.NoLigne) Then

                ' The first cell seen for a row fixes that row's height, title, visibility and
                ' group flag, and later cells of the same row are ignored.
                _HTHauteurLignes.Add(myCellule.NoLigne, Math.Truncate((myCellule.TailleY * Me.Height) / 100))
                'Ajout titre lignes
                HtTitreX.Add(myCellule.NoLigne, myCellule.TitreX)
                HtTitreXVisible.Add(myCellule.NoLigne, myCellule.TitreXVisible)
                'On cumul la taille des lignes pour avoir la valeur y 
                HtValY.Add(myCellule.NoLigne, CInt(HtValY(myCellule.NoLigne - 1)) + CInt(_HTHauteurLignes(myCellule.NoLigne - 1)))
                _HTGrouperLigne.Add(myCellule.NoLigne, myCellule.estGroupe)
            End If
            If Not HtLargeurColonne.ContainsKey(myCellule.NoColonne) Then
                ' Column example: header width 100 and a first column at 25% of 400 give HtValX(1)
                ' = 100 and HtValX(2) = 100 + 100 = 200.
                HtLargeurColonne.Add(myCellule.NoColonne, Math.Truncate((myCellule.TailleX * Me.Width) / 100))
                'Ajout titre colonnes
                HtTitreY.Add(myCellule.NoColonne, myCellule.TitreY)
                HtTitreYVisible.Add(myCellule.NoColonne, myCellule.TitreYVisible)

                'On cumul la taille des colonnes pour avoir la valeur X 
                HtValX.Add(myCellule.NoColonne, CInt(HtValX(myCellule.NoColonne - 1)) + CInt(HtLargeurColonne(myCellule.NoColonne - 1)))

            End If


        Next
        'affichage des en-tetes de colonnes
        For myIndColonne As Integer = 1 To _monTableau.NbColonnes

            myS = New UcSaisieEntete(False)
            ' Each column is shifted left by its own index, so neighbours overlap by one pixel:
            ' column 1 ends at HtValX(2) - 1 while column 2 starts at HtValX(2) - 2, and their
            ' borders share a line.
            myS.Location = New System.Drawing.Point(CInt(HtValX(myIndColonne)) - myIndColonne, 0)
            myS.Height = _HTHauteurLignes(0)
            myS.Width = HtLargeurColonne(myIndColonne)
            myS.Titre = HtTitreY(myIndColonne)
            ' Masquer is the inverse of the visibility flag stored for the title.
            myS.Masquer = Not CBool(HtTitreYVisible(myIndColonne))
            myS.Couleur = Color.FromArgb(252, 229, 146)
            Me.Controls.Add(myS)
            myS.Show()
            myS.BringToFront()

        Next


        'affichage des en-tetes de lignes
        For myIndLine As Integer = 1 To _monTableau.NbLignes
            myS = New UcSaisieEntete(False)

            myS.Hauteur = _HTHauteurLignes(myIndLine)
            ' AffichageGroupes, ReduireTout and CocheTout find row headers again through this name
            ' pattern.
            myS.Name = "UcEnteteLigne" & myIndLine

            ' Si Ligne groupée
            myS.estGroupe = _HTGrouperLigne(myIndLine)
            myS.Alignement = ContentAlignment.MiddleLeft
            ' A group header spans the full object width from x = 0, while a plain row header is
            ' indented 30 pixels and ends one pixel past the row-header column: a 100-pixel column
            ' gives a width of 71, ending at 101.
            If myS.estGroupe Then
                myS.Titre = "     " & HtTitreX(myIndLine)
                myS.Location = New System.Drawing.Point(0, CInt(HtValY(myIndLine)) - myIndLine)
                myS.Largeur = _objet.size_pixel.Width
                myS.Couleur = Color.FromArgb(252, 229, 146)
            Else
                myS.Titre = "     " & HtTitreX(myIndLine)
                myS.Location = New System.Drawing.Point(30, CInt(HtValY(myIndLine)) - myIndLine)
                myS.Largeur = CInt(HtLargeurColonne(0)) - 29
                myS.Couleur = Color.FromArgb(252, 229, 146)
            End If


            myS.NoLigneColonne = myIndLine
            myS.Tableau = Me
            myS.Masquer = Not CBool(HtTitreXVisible(myIndLine))
            Me.Controls.Add(myS)

            myS.Show()
            myS.BringToFront()
        Next

        For Each maCellule As ZendaTro.Dordabex.SaisieCellule In _monTableau.ListeCellules
            Dim iColonne As Integer = maCellule.NoColonne
            Dim iLigne As Integer = maCellule.NoLigne
            ' Group rows get no answer cells, so name lookups for them find nothing.
            If Not CBool(_HTGrouperLigne(iLigne)) Then
                myC = New UcSaisieCellule
                ' Cells are named by row then column, and AffichageGroupes and ReduireTout rebuild
                ' this exact pattern to find them.
                myC.Name = "UcCellules" & iLigne & "_" & iColonne
                myC.Location = New System.Drawing.Point(CInt(HtValX(iColonne)) - iColonne, CInt(HtValY(iLigne)) - iLigne)
                myC.Height = _HTHauteurLignes(iLigne)
                myC.Width = HtLargeurColonne(iColonne)
                myC.Couleur = Color.Transparent
                myC.IDQuestion = maCellule.IDQuestion
                myC.IDDonnee = maCellule.IDDonnee
                myC.TypeCellule = maCellule.TypeCellule

                Me.Controls.Add(myC)
                myC.Show()
                myC.BringToFront()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Toggles the rows that follow group header NoLigne, up to the next group header, then moves
    ''' this table's lower rows and the container's other controls by the net height change, cumul.
    ''' </summary>
    Public Sub AffichageGroupes(ByVal NoLigne As Integer, Optional ByVal sansmasquer As Boolean = False, Optional ByVal AvecGestionAscenseur As Boolean = True)
        Dim GrpLigne As UcSaisieEntete
        Dim UcSaisieCel As UcSaisieCellule
        Dim UcControl As Control
        Dim bEtatDeplye As Boolean
        Dim cumul As Integer = 0
        Dim FinTable As Integer
        Dim Haut As Integer
        Dim NoLigneMonoGroupe As Integer = -1
        Dim rr As Integer = CType(Conteneur, ucQuestions).VerticalScroll.Value


        ' Unless sansmasquer is set, the table stays hidden while its children move, so the
        ' in-between positions are not drawn.
        If Not sansmasquer Then Me.Hide()

        ' bEtatDeplye ends up as the new shown state of the last plain row handled; if the very
        ' next row is a group it stays False, which drives the sibling pass below.
        For myIndLigne As Integer = NoLigne + 1 To _NombreLignes
            If Me.Controls.Find("UcEnteteLigne" & myIndLigne, True).Length > 0 Then
                GrpLigne = Me.Controls.Find("UcEnteteLigne" & myIndLigne, True)(0)
                'Si ce n'est pas un groupe et qu'il est fermé
                If Not GrpLigne.estGroupe AndAlso GrpLigne.Reduit Then
                    ' A collapsed row is shown and an expanded one hidden, so a second call on the
                    ' same group undoes the first.
                    bEtatDeplye = True
                ElseIf Not GrpLigne.estGroupe AndAlso Not GrpLigne.Reduit Then
                    bEtatDeplye = False
                ElseIf GrpLigne.estGroupe Then
                    'si suivant est un groupe
                    CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                    ' Recuperation de la position du prochain GrpLigne visible
                    FinTable = GrpLigne.Location.Y + Me.Location.Y
                    ' The next group header marks the end of the toggled block: its top in
                    ' container coordinates becomes FinTable, and it is the header scrolled into
                    ' view at the end.
                    NoLigneMonoGroupe = myIndLigne
                    Exit For
                End If
                GrpLigne.Visible = bEtatDeplye
                GrpLigne.Reduit = Not bEtatDeplye
                If GrpLigne.Reduit Then
                    ' Each row counts one pixel less than its height because rows overlap by a
                    ' pixel: collapsing three 20-pixel rows gives a cumul of -57.
                    cumul -= GrpLigne.Height - 1
                Else
                    cumul += GrpLigne.Height - 1
                End If

                'Mise à jour de l'etat de visibilité des autres lignes appartenant aux groupes
                For myIndColonne As Integer = 1 To _NombreColonnes

                    If Me.Controls.Find("UcCellules" & myIndLigne & "_" & myIndColonne, True).Length > 0 Then
                        UcSaisieCel = Me.Controls.Find("UcCellules" & myIndLigne & "_" & myIndColonne, True)(0)
                        If UcSaisieCel IsNot Nothing Then
                            UcSaisieCel.Visible = bEtatDeplye
                        End If
                    End If
                Next

            End If
        Next

        ' The table grows by the size of the change before anything moves, and the later
        ' adjustment removes this growth again.
        Me.Height += Math.Abs(cumul)
        ' Every header, cell and partial header from NoLigne + 1 to the last row is moved
        ' vertically by cumul.
        If NoLigneMonoGroupe <> -1 Then
            'Décalage des lignes sous le groupe
            For myIndLigne As Integer = NoLigne + 1 To _NombreLignes
                If Me.Controls.Find("UcEnteteLigne" & myIndLigne, True).Length > 0 Then
                    GrpLigne = Me.Controls.Find("UcEnteteLigne" & myIndLigne, True)(0)
                    GrpLigne.Location = New System.Drawing.Point(GrpLigne.Location.X, GrpLigne.Location.Y + cumul)

                    'Mise à jour de la position des autres lignes appartenant aux groupes
                    For myIndColonne As Integer = 1 To _NombreColonnes

                        If Me.Controls.Find("UcCellules" & myIndLigne & "_" & myIndColonne, True).Length > 0 Then
                            UcSaisieCel = Me.Controls.Find("UcCellules" & myIndLigne & "_" & myIndColonne, True)(0)
                            If UcSaisieCel IsNot Nothing Then
                                UcSaisieCel.Location = New System.Drawing.Point(UcSaisieCel.Location.X, UcSaisieCel.Location.Y + cumul)
                            End If

                        ElseIf Me.Controls.Find("UcEntetePartielle" & myIndColonne & "_" & myIndLigne, True).Length > 0 Then
                            ' Partial headers are named column first, then row, the reverse of the
                            ' cell pattern.
                            GrpLigne = Me.Controls.Find("UcEntetePartielle" & myIndColonne & "_" & myIndLigne, True)(0)
                            If GrpLigne IsNot Nothing Then
                                GrpLigne.Location = New System.Drawing.Point(GrpLigne.Location.X, GrpLigne.Location.Y + cumul)
                            End If
                        End If

                    Next

                End If
            Next
        Else
            ' With no later group, the toggled block runs to the bottom of the table.
            CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
            ' Recuperation de la position du tableau
            FinTable = Me.Height - Math.Abs(cumul) + Me.Location.Y
            NoLigneMonoGroupe = _NombreLignes
        End If

        'Position de l'entete
        If Me.Controls.Find("UcEnteteLigne" & NoLigne, True).Length > 0 Then
            GrpLigne = Me.Controls.Find("UcEnteteLigne" & NoLigne, True)(0)
            ' With AutoScroll, a child's Location is offset by the scroll position, so the scroll
            ' is reset to 0 before every read or write of a position to keep Haut, FinTable and
            ' the stored offsets in unscrolled coordinates.
            CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
            '  Recuperation de la position du GroupeLigne
            Haut = GrpLigne.Location.Y + Me.Location.Y
        End If

        ' Controls in the container that lie strictly between the group header (Haut) and the
        ' block end (FinTable) are treated as part of the group; those below FinTable are moved by
        ' cumul.
        For Each UcControl In Conteneur.Controls
            If UcControl.Name <> Me.Name Then
                CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                ' on controle que le tableau soit après le descriptif
                If UcControl.Location.Y > Haut And UcControl.Location.Y < FinTable Then
                    If UcControl.Visible Then
                        UcControl.Visible = bEtatDeplye
                        ' et on memorise son Top
                        CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                        ' The control's distance below the header is kept in Tag before it is
                        ' stacked at Haut + 1, so that a later expand can put it back.
                        UcControl.Tag = UcControl.Location.Y - Haut
                        UcControl.Location = New Point(UcControl.Location.X, Haut + 1)
                        CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                    Else
                        CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                        ' Restores a hidden control to the offset saved in Tag.
                        UcControl.Location = New Point(UcControl.Location.X, Haut + CType(UcControl.Tag, Integer))
                        UcControl.Visible = bEtatDeplye
                        CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                    End If
                Else
                    If UcControl.Location.Y > Haut Then
                        UcControl.Location = New Point(UcControl.Location.X, UcControl.Location.Y + cumul)
                        CType(Conteneur, ucQuestions).VerticalScroll.Value = 0
                    End If
                End If
            End If
        Next
        ' The net height change equals cumul: for a height h and a cumul of -57, the height goes h
        ' → h+57 → h-57, and for +57 it goes h → h+57 → h+57.
        Me.Height = Me.Height - Math.Abs(cumul) + cumul
        If Not sansmasquer Then Me.Show()

        ' NoLigneMonoGroupe is either the next group header or the last row, and the container
        ' scrolls that header into view.
        If Me.Controls.Find("UcEnteteLigne" & NoLigneMonoGroupe, True).Length > 0 Then
            UcControl = Me.Controls.Find("UcEnteteLigne" & NoLigneMonoGroupe, True)(0)
            If AvecGestionAscenseur Then
                CType(Conteneur, ucQuestions).ScrollControlIntoView(UcControl)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The hashtables are created here because AffichageTableau adds to them during Load.
    ''' </summary>
    Sub New(ByRef monConteneur As Control)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel de InitializeComponent().
        _Conteneur = monConteneur
        _HTHauteurLignes = New Hashtable
        _HTGrouperLigne = New Hashtable
    End Sub

    ''' <summary>
    ''' Collapses each group, through its header's ReductionAgrandissement(True, False), when none
    ''' of its rows holds an answer; each group runs from its header up to the next one.
    ''' </summary>
    Private Sub ReduireTout()
        Dim monEntete As UcSaisieEntete
        Dim monEnteteGroupe As UcSaisieEntete = Nothing
        Dim monCtrl As UcSaisieCellule
        Dim bDepliGroupe As Boolean
        Try
            Me.Hide()
            ' Answers in rows before the first group feed bDepliGroupe, but that flag is reset
            ' when the first group header is reached.
            For iNoLigne As Integer = 1 To _NombreLignes
                If Me.Controls.Find("UcEnteteLigne" & iNoLigne, True).Length > 0 Then
                    monEntete = Me.Controls.Find("UcEnteteLigne" & iNoLigne, True)(0)

                    If monEntete.estGroupe Then
                        'Si le groupe n'est pas masqué, on le masque
                        If monEnteteGroupe IsNot Nothing AndAlso _HTGrouperLigne(monEnteteGroupe.NoLigneColonne) And Not bDepliGroupe Then
                            monEnteteGroupe.ReductionAgrandissement(True, False)
                        End If
                        monEnteteGroupe = monEntete
                        bDepliGroupe = False
                    End If
                    For iNoColonne As Integer = 1 To _NombreColonnes
                        If Me.Controls.Find("UcCellules" & iNoLigne & "_" & iNoColonne, True).Length > 0 Then
                            monCtrl = Me.Controls.Find("UcCellules" & iNoLigne & "_" & iNoColonne, True)(0)

                            If monCtrl IsNot Nothing Then
                                ' A checkbox counts as answered when its numeric IDQuestion has a
                                ' stored answer whose Libelle, in upper case, is not "NON".
                                If monCtrl.TypeCellule = ZendaTro.DonneesRubriques.eTypeChoix.CaseACocher Then
                                    If IsNumeric(monCtrl.IDQuestion) Then
                                        ' Determiner si case coche OUI ou non
                                        If Dordabex.Communs.Communs.monCalculateur.ReponsesAuxQuestions.ContainsKey(CInt(monCtrl.IDQuestion)) Then
                                            ' OrElse stops further lookups once one answer has
                                            ' been found in the group.
                                            bDepliGroupe = bDepliGroupe OrElse Dordabex.Communs.Communs.monCalculateur.ReponsesAuxQuestions(CInt(monCtrl.IDQuestion)).Libelle.ToUpper <> "NON"
                                        End If
                                    End If
                                ElseIf monCtrl.TypeCellule = ZendaTro.DonneesRubriques.eTypeChoix.Input Then
                                    Dim resultat As String = String.Empty
                                    ' Determiner s'il a une donnee saisie
                                    bDepliGroupe = bDepliGroupe OrElse Dordabex.Communs.Communs.monCalculateur.RenvoiValeur(CInt(monCtrl.IDDonnee), ZendaTro.DonneesRubriques.eTypeChoix.Input, resultat, 0) AndAlso Not String.IsNullOrEmpty(resultat)
                                End If
                            End If
                        End If
                    Next


                End If
            Next
            ' The loop only closes a group when the next group header is reached, so the last
            ' group is handled here.
            If monEnteteGroupe IsNot Nothing AndAlso _HTGrouperLigne(monEnteteGroupe.NoLigneColonne) And Not bDepliGroupe Then
                monEnteteGroupe.ReductionAgrandissement(True, False)
            End If
            Me.Show()
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "UCSaisieTableau.ReduireTout", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Erreur)
        End Try

    End Sub

    ''' <summary>
    ''' Sets every UcCaseACocher in the container that lies horizontally within the given header and
    ''' vertically between that header and the next group header.
    ''' </summary>
    Public Sub CocheTout(ByVal monEnteteCochee As UcSaisieEntete, ByVal Valeur As Boolean)
        Dim BasDernierGroup As Integer
        Dim BasLigne As Integer
        Dim GaucheColonne As Integer
        Dim DroitColonne As Integer
        Dim monUcCaseACocher As UcCaseACocher
        Dim monUcEnteteLigne As UcSaisieEntete
        ' Positions are converted to container coordinates so they can be compared with the
        ' container's own controls.
        BasDernierGroup = monEnteteCochee.Location.Y + Me.Location.Y
        'Recuperation de la ligne juste après le dernier groupe
        For iLigne As Integer = monEnteteCochee.NoLigneColonne + 1 To Me._NombreLignes
            If Me.Controls.Find("UcEnteteLigne" & iLigne, True).Length > 0 Then
                monUcEnteteLigne = Me.Controls.Find("UcEnteteLigne" & iLigne, True)(0)
                If monUcEnteteLigne.estGroupe Then
                    BasLigne = monUcEnteteLigne.Location.Y + Me.Location.Y
                    Exit For
                End If
            End If
        Next
        ' An Integer compared to Nothing is compared to 0, so when no later group header is found
        ' the band runs to the bottom of the table.
        If BasLigne = Nothing Then BasLigne = Me.Height + Me.Location.Y
        GaucheColonne = Me.Location.X + monEnteteCochee.Location.X
        DroitColonne = Me.Location.X + monEnteteCochee.Location.X + monEnteteCochee.Width
        For Each Ctrl As Control In Me.Conteneur.Controls
            ' Only container children whose ToString equals this exact type name are considered.
            If Ctrl.ToString = "Dordabex.UcCaseACocher" Then
                monUcCaseACocher = Ctrl
                ' All comparisons are strict, so a checkbox placed exactly on an edge of the band
                ' is left unchanged.
                If monUcCaseACocher.Location.Y > BasDernierGroup And monUcCaseACocher.Location.Y < BasLigne Then
                    If monUcCaseACocher.Location.X > GaucheColonne And monUcCaseACocher.Location.X < DroitColonne Then
                        monUcCaseACocher.Checked = Valeur
                    End If
                End If
            End If
        Next
    End Sub

End Class
