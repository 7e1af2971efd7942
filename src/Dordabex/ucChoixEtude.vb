Imports ZendaTro
Imports ZendaTro.DorvoTor
Imports ZendaTro.Welvovo.Core.LoggingManager
Imports Dordabex.Communs

''' <summary>
''' Builds tiles for the studies or optimisations held in the global monLogiciel collection and
''' opens the chosen one when its title is clicked. AffichageListeEtude filters the collection into
''' a DataTable that keeps each entry's position in the collection, drops hidden entries and sorts
''' by short label. It then creates one panel per entry with a picture, a clickable title and a
''' description, enables or hides them by the entry's Condition, and places up to four tiles. The
''' title label's Name carries the entry code, which etudeclick parses back to set up the study on
''' the main window and load a start window. EstChoixOptimisation, taken from the control's Name,
''' selects both the heading text and which start window opens. ListeEtude is Nothing until
''' AffichageListeEtude has run at least once.
''' </summary>
Public Class ucChoixEtude
    Private xpositionLibelleEtude As Integer = 78
    Private ypositionLibelleEtude As Integer = 131
    Private xpositionTitreEtude As Integer = 60
    Private ypositionTitreEtude As Integer = 60
    Private xpositionIcone As Integer = 30
    Private ypositionIcone As Integer = 96
    Private _listeEtude As ArrayList
    ''' <summary>
    ''' Each call to AffichageListeEtude replaces this with a new list holding the Scenario of every
    ''' tile actually shown, in the same Nom-sorted order as the tiles.
    ''' </summary>
    Public ReadOnly Property ListeEtude() As ArrayList
        Get
            Return _listeEtude
        End Get
    End Property

    ''' <summary>
    ''' True only when this instance was given the exact Name "UcChoixEtude2". It switches the
    ''' heading and makes a click open the optimisation start window instead of the study one.
    ''' </summary>
    Private ReadOnly Property EstChoixOptimisation() As Boolean
        Get
            Return Name = "UcChoixEtude2"
        End Get
    End Property

    ''' <summary>
    ''' Optimisations chooses which simulations qualify: False keeps those whose CodeSousScenario
    ''' equals CodeOutilEnCours, and True keeps those whose CodeSousScenario differs. Any exception
    ''' is logged and ends the build, leaving only the tiles added so far.
    ''' </summary>
    Public Sub AffichageListeEtude(Optional Optimisations As Boolean = False)
        Dim objscenario As Scenario
        Dim testDroit As Boolean = False
        ' Position of the current object in monLogiciel. It is stored in each row so the row can
        ' be traced back to its object after sorting.
        Dim positionListenull As Integer = 0
        ' Clearing first means a repeated call replaces the tiles instead of adding a second set.
        LibererTuiles()
        Me.Panel1.Controls.Clear()
        _listeEtude = New ArrayList()
        Try
            'MODIF 08/05/2015 Titre des simulations
            If EstChoixOptimisation OrElse EtudeFlashCourante = "ERE" Then
                ' The ERE flash study shares the optimisation heading; under tool Dordabex1 a
                ' prompt about two choices is shown instead.
                If CodeOutilEnCours = "Dordabex1" Then
                    Me.Label13.Text = "A ce stade, vous avez deux possibilités"
                Else
                    Me.Label13.Text = "Optimisations disponibles"
                End If
            Else
                Me.Label13.Text = "Simulations disponibles"
            End If

            ' The columns are created without a type, so values are stored as strings and sorting
            ' on Nom follows text order.
            Dim dtEtudes As DataTable = New DataTable("ListeEtudes")
            dtEtudes.Columns.Add("CodeDansLaListe")
            dtEtudes.Columns.Add("Nom")
            dtEtudes.Columns.Add("NumeroPicto")

            'remplissage du datatable
            If Not monLogiciel Is Nothing AndAlso monLogiciel.Count > 0 Then
                For Each obj As ObjetGraphique In monLogiciel
                    If obj.Type = "Simulation" Then
                        If (obj.CodeSousScenario = CodeOutilEnCours AndAlso Optimisations = False) OrElse (obj.CodeSousScenario <> CodeOutilEnCours AndAlso Optimisations = True) Then
                            objscenario = CType(obj, Scenario)
                            Dim drEtude As DataRow = dtEtudes.NewRow()
                            drEtude("CodeDansLaListe") = positionListenull.ToString()
                            drEtude("Nom") = objscenario.LibelleCourt
                            ' TexteResume is stored as the picture number that selects the tile
                            ' icon below.
                            drEtude("NumeroPicto") = obj.TexteResume
                            dtEtudes.Rows.Add(drEtude)
                        End If
                    End If
                    ' Counted for every object, including non-simulations and filtered ones, so
                    ' that CodeDansLaListe stays a valid index into monLogiciel.
                    positionListenull += 1
                Next
            End If

            Dim drs() As DataRow
            Dim betude As ObjetGraphique
            ' The column is added after the rows exist, so every row starts as DBNull here; only
            ' entries to hide are set to True.
            dtEtudes.Columns.Add("Invisible", Type.GetType("System.Boolean"))
            drs = dtEtudes.Select("", "Nom")
            If drs.Length > 0 Then
                For i As Integer = 0 To drs.Length - 1
                    Dim index As Integer = drs(i).Item("CodeDansLaListe")
                    betude = Communs.monLogiciel.Item(index)
                    ' INVISIBLE always hides an entry; DEBUG hides it unless the configuration has
                    ' Debug switched on.
                    If UCase(betude.Condition) = "INVISIBLE" Then
                        drs(i).Item("Invisible") = True
                    ElseIf UCase(betude.Condition) = "DEBUG" AndAlso ObjFichierConfig.Debug = False Then
                        drs(i).Item("Invisible") = True
                    End If
                Next
            End If

            ' The IS NULL filter keeps only unmarked rows, again sorted by Nom. The loop index i
            ' is therefore the tile's rank in that order, and the layout below uses it.
            drs = dtEtudes.Select("Invisible IS NULL", "Nom")
            'remplissage du tableau
            If drs.Length > 0 Then
                For i As Integer = 0 To drs.Length - 1
                    ' The stored string position is converted implicitly to an Integer to fetch
                    ' the object again from monLogiciel.
                    Dim index As Integer = drs(i).Item("CodeDansLaListe")
                    betude = Communs.monLogiciel.Item(index)
                    Dim panel As New Panel
                    panel.Name = "pnl_et" & betude.CodeScenario & "_" & betude.Code
                    panel.BackColor = Color.Transparent
                    panel.Size = New Size(350, 150)
                    Dim pic As New PictureBox
                    ' A picture number that is not numeric or matches no case falls back to the
                    ' report picture.
                    If IsNumeric(drs(i).Item("NumeroPicto")) Then
                        Select Case CType(drs(i).Item("NumeroPicto"), Integer)
                            Case Scenario.eTypePicto.picto_accueil
                                pic.Image = My.Resources.picto_accueil
                            Case Scenario.eTypePicto.picto_arco
                                pic.Image = My.Resources.picto_arco
                            Case Scenario.eTypePicto.picto_calc_gris
                                pic.Image = My.Resources.picto_calc_gris
                            Case Scenario.eTypePicto.picto_calc_jaune
                                pic.Image = My.Resources.picto_calc_jaune
                            Case Scenario.eTypePicto.picto_calc_orange
                                pic.Image = My.Resources.picto_calc_orange
                            Case Scenario.eTypePicto.picto_calc_vert_clair
                                pic.Image = My.Resources.picto_calc_vert_clair
                            Case Scenario.eTypePicto.picto_calc_vert_fonce
                                pic.Image = My.Resources.picto_calc_vert_fonce
                            Case Scenario.eTypePicto.picto_courrier
                                pic.Image = My.Resources.picto_courrier
                            Case Scenario.eTypePicto.picto_genererrapport
                                pic.Image = My.Resources.picto_genrerrapport
                            Case Scenario.eTypePicto.picto_grille
                                pic.Image = My.Resources.picto_grille
                            Case Scenario.eTypePicto.picto_perso_gris
                                pic.Image = My.Resources.picto_perso_gris
                            Case Scenario.eTypePicto.picto_ir
                                pic.Image = My.Resources.picto_ir
                            Case Scenario.eTypePicto.picto_perso_jaune
                                pic.Image = My.Resources.picto_perso_jne
                            Case Scenario.eTypePicto.picto_lettre
                                pic.Image = My.Resources.picto_lettre
                            Case Scenario.eTypePicto.picto_net
                                pic.Image = My.Resources.picto_net
                            Case Scenario.eTypePicto.picto_perso_orange
                                pic.Image = My.Resources.picto_perso_orange
                            Case Scenario.eTypePicto.picto_perso_6
                                pic.Image = My.Resources.picto_perso_6
                            Case Scenario.eTypePicto.picto_ps
                                pic.Image = My.Resources.picto_ps
                            Case Scenario.eTypePicto.picto_rap
                                pic.Image = My.Resources.picto_rap
                            Case Scenario.eTypePicto.picto_retraite
                                pic.Image = My.Resources.picto_retraite
                            Case Scenario.eTypePicto.picto_salaire
                                pic.Image = My.Resources.poictos_salaire
                            Case Scenario.eTypePicto.picto_tableau
                                pic.Image = My.Resources.picto_tableau
                            Case Scenario.eTypePicto.picto_perso_vert_clair
                                pic.Image = My.Resources.picto_perso_vert
                            Case Scenario.eTypePicto.picto_perso_vert_fonce
                                pic.Image = My.Resources.picto_perso_vert_fonce
                            Case Scenario.eTypePicto.picto_edition_orange
                                pic.Image = My.Resources.picto_edition_orange
                            Case Scenario.eTypePicto.picto_note_etude
                                pic.Image = My.Resources.picto_note_etude
                            Case Scenario.eTypePicto.picto_oeil
                                pic.Image = My.Resources.picto_oeil
                            Case Else
                                pic.Image = My.Resources.picto_genrerrapport
                        End Select
                    Else
                        pic.Image = My.Resources.picto_genrerrapport
                    End If
                    pic.Size = New Size(95, 150)
                    pic.Location = New System.Drawing.Point(0, 0)
                    pic.Visible = True
                    Me.Panel1.Controls.Add(panel)
                    panel.Controls.Add(pic)
                    objscenario = CType(betude, Scenario)
                    ' Only tiles that pass the hiding filter reach this list, so its order matches
                    ' the tiles on screen.
                    Me._listeEtude.Add(objscenario)
                    Dim label As New Label
                    panel.Controls.Add(label)
                    Dim texte As New Label
                    panel.Controls.Add(texte)
                    label.AutoSize = False
                    ' The Name is "et_" & CodeScenario & "_" & Code. etudeclick splits it on
                    ' underscores and takes the third part, so CodeScenario 12 and Code 5 give
                    ' "et_12_5" and code 5. An underscore inside CodeScenario would move that part
                    ' to a different position.
                    label.Name = "et_" & betude.CodeScenario & "_" & betude.Code
                    label.Size = New Size(245, 80)
                    label.TabIndex = 1
                    label.Text = objscenario.LibelleCourt
                    label.Font = New Font("Arial", 14)
                    label.Cursor = Cursors.Hand
                    label.TextAlign = ContentAlignment.MiddleLeft
                    label.ForeColor = Color.FromArgb(199, 209, 0)
                    label.UseCompatibleTextRendering = False

                    texte.AutoSize = False
                    texte.Width = 235
                    texte.Height = 110
                    texte.Text = objscenario.Texte
                    texte.Name = "d_" & betude.CodeScenario
                    texte.ForeColor = CouleurDuTexte
                    texte.Font = New Font("Arial", 9, FontStyle.Italic)
                    texte.UseCompatibleTextRendering = True
                    texte.AutoEllipsis = True
                    texte.Margin = New Padding(5)
                    texte.Refresh()
                    ' An entry with no display condition counts as allowed. The result only
                    ' matters for entries whose Condition is ACTIVE or DEBUG.
                    If Not betude.conditionAffichage Is Nothing Then
                        testDroit = Lecteur.calculer(betude.conditionAffichage, True, False, False)
                    Else
                        testDroit = True
                    End If
                    ' A Condition not listed here, such as an empty one, leaves all three controls
                    ' visible and enabled. A disabled title raises no Click event, so an inactive
                    ' tile cannot be opened.
                    Select Case UCase(betude.Condition)
                        Case "ACTIVE"
                            label.Enabled = testDroit
                            texte.Enabled = testDroit
                            pic.Enabled = testDroit
                        Case "INACTIVE", "NON"
                            label.Enabled = False
                            texte.Enabled = False
                            pic.Enabled = False
                        Case "INVISIBLE"
                            label.Visible = False
                            texte.Visible = False
                            pic.Visible = False
                        Case "DEBUG"
                            label.Visible = If(ObjFichierConfig.Debug, testDroit, False)
                            texte.Visible = If(ObjFichierConfig.Debug, testDroit, False)
                            pic.Visible = If(ObjFichierConfig.Debug, testDroit, False)
                    End Select
                    ' The heading is shown again on every pass and is hidden only when there is
                    ' exactly one tile.
                    Me.Label13.Visible = True
                    ' The offsets assume 350x150 panels. The two columns at centre−360 and
                    ' centre+10 leave a 20-pixel gap, and the rows at centre−160 and centre+10 do
                    ' the same. At the designer size of 725x448, one tile gets x = 362.5 − 175 =
                    ' 187.5, which converts to 188, and y = 224 − 75 = 149. Five or more tiles
                    ' match no Case and keep the location a new Panel starts with.
                    Select Case drs.Length
                        Case 1
                            panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) - (panel.Width / 2)), (Me.Panel1.Height / 2) - (panel.Height / 2))
                            Me.Label13.Visible = False
                        Case 2
                            Select Case i
                                Case 0
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) - 360), (Me.Panel1.Height / 2) - 75)
                                Case 1
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) + 10), (Me.Panel1.Height / 2) - 75)
                            End Select
                        Case 3
                            Select Case i
                                Case 0
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) - 360), (Me.Panel1.Height / 2) - 160)
                                Case 1
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) + 10), (Me.Panel1.Height / 2) - 160)
                                Case 2
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) - 180), (Me.Panel1.Height / 2) + 10)
                            End Select
                        Case 4
                            Select Case i
                                Case 0
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) - 360), (Me.Panel1.Height / 2) - 160)
                                Case 1
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) + 10), (Me.Panel1.Height / 2) - 160)
                                Case 2
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) - 360), (Me.Panel1.Height / 2) + 10)
                                Case 3
                                    panel.Location = New System.Drawing.Point(((Me.Panel1.Width / 2) + 10), (Me.Panel1.Height / 2) + 10)
                            End Select
                    End Select
                    'particularités
                    '1. Image
                    pic.Location = New System.Drawing.Point(0, 0)
                    'label
                    label.Location = New System.Drawing.Point(pic.Location.X + pic.Width + 10, pic.Location.Y)
                    'descriptif
                    texte.Location = New System.Drawing.Point(label.Location.X + 10, pic.Location.Y + label.Height)
                    ' Only the title is wired to open the study; clicks on the picture or the
                    ' description do nothing.
                    AddHandler label.Click, AddressOf etudeclick
                Next
            End If
        Catch ex As Exception
            ' The tag "listeEtude" identifies this method in the log.
            LogException(ex, "listeEtude")
        End Try
    End Sub
    Private Sub LibererTuiles()
        Dim anciens As New ArrayList()
        For Each ctrl As Control In Me.Panel1.Controls
            If ctrl.Name.StartsWith("pnl_et") Then anciens.Add(ctrl)
        Next
        For Each ancien As Control In anciens
            For Each enfant As Control In ancien.Controls
                If TypeOf enfant Is PictureBox AndAlso CType(enfant, PictureBox).Image IsNot Nothing Then
                    CType(enfant, PictureBox).Image.Dispose()
                ElseIf TypeOf enfant Is Label Then
                    enfant.Font.Dispose()
                End If
            Next
            ancien.Dispose()
        Next
    End Sub
    Private Sub etudeclick(sender As Object, e As EventArgs)
        Try
            ' The sender is always one of the title labels built above, because only those labels
            ' are given this handler.
            Dim lab As Label = CType(sender, Label)
            Dim nomEtude As String = String.Empty
            ' Two internal notes replace the title with fixed study names. If NoteInterne is
            ' Nothing, ToUpper throws; the exception is logged and no window opens.
            If Lecteur.retourneObjet(CInt(lab.Name.Split(CChar("_"))(2))).NoteInterne.ToUpper = "OPTIMUM BONUS ENTREPRISE" Then
                nomEtude = "Bonus Entreprise"
            ElseIf Lecteur.retourneObjet(CInt(lab.Name.Split(CChar("_"))(2))).NoteInterne.ToUpper = "OPTIMUM BONUS DIRIGEANT" Then
                nomEtude = "Bonus Dirigeant"
            Else
                nomEtude = lab.Text
            End If
            ' The code parsed from the label Name and the chosen name set up the study before a
            ' start window is loaded.
            FenetrePrincipale.InitialiserEtude(CInt(lab.Name.Split(CChar("_"))(2)), nomEtude)
            ' The same Name-based flag that chose the heading decides between the optimisation and
            ' the study start window.
            If EstChoixOptimisation Then
                FenetrePrincipale.ChargeFenetre(frmPrincipale.eFenetre.DebutOptimisation)
            Else
                FenetrePrincipale.ChargeFenetre(frmPrincipale.eFenetre.DebutEtude)
            End If
        Catch ex As Exception
            ' Any failure while parsing, looking up or loading is logged under this tag, and the
            ' current screen stays as it is.
            LogException(ex, "ucChoixEtude.etudeclick")
        End Try
    End Sub

End Class
