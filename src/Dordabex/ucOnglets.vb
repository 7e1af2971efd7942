Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.Dordabex.Calculateur
Imports ZendaTro.Dordabex.FonctionsRetraite
Imports Dordabex.Communs

''' <summary>
''' Builds the tab strip of the main window, with one ucQuestions panel per tab, and runs the
''' career-statement saving and summary steps as the user moves between tabs. AjouterOnglet creates
''' each tab and records its panel in a table keyed by tab position. The tab-change handlers save a
''' statement tab when it is left, and rebuild the summary grid when the tab tagged BRCE_RE_SY is
''' selected. SauvegarderOngletsCarrieres, SynthetiserCarrieresPeriodesLURA and
''' MemoriserDonneesQuestionsLURA pass SAM and quarter figures to the shared calculator
''' monCalculateur. That calculator, the current client and the current study come from
''' FenetrePrincipale and Communs. Most methods log exceptions through LoggingManager and do not
''' rethrow them.
''' </summary>
Public Class ucOnglets
    ''' <summary>
    ''' Maps a tab position, stored as an Integer key, to the ucQuestions panel that AjouterOnglet
    ''' placed on that tab.
    ''' </summary>
    Private _maListeUcQuestions As Hashtable
    'liste des écrans dejà récupérés en bd
    Private _maListeEcrans As ArrayList


    'stockage des données temporaires utiles à certaines questions LURA
    Public Property ListeSalairesAnnuelsLURA As Dictionary(Of Integer, Double)
    ''' <summary>
    ''' SauvegarderOngletsCarrieres sums the values of this dictionary and of the next two, and uses
    ''' the entry count of ListeSalairesAnnuelsLURA as the number of years. This class never creates
    ''' any of the four dictionaries, so they must be assigned before a LURA summary runs.
    ''' </summary>
    Public Property ListeTrimestresAcquisLURA As Dictionary(Of Integer, Integer)
    Public Property ListeTrimestresAAcquerirLURA As Dictionary(Of Integer, Integer)
    Public Property ListeTrimestresEquivalentsLURA As Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Liste Des Questions Mémorisées
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property maListeUcQuestions() As Hashtable
        Get
            ' Returns the table itself. Code that adds to or removes from it changes the table
            ' that AjouterOnglet fills.
            Return _maListeUcQuestions
        End Get
        Set(ByVal value As Hashtable)
            ' Replacing the table means that later AjouterOnglet calls add their entries to the
            ' new table. Entries already added to the old table are not carried over.
            _maListeUcQuestions = value
        End Set
    End Property

    ''' <summary>
    ''' Liste Des Ecrans Dejà Présentés
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property maListeEcrans() As ArrayList
        Get
            Return _maListeEcrans
        End Get
        Set(ByVal value As ArrayList)
            _maListeEcrans = value
        End Set
    End Property

    ''' <summary>
    ''' Liste des onglets du contrôle
    ''' </summary>
    ''' <returns>Une collection de UltraTab</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ListeOnglets As Infragistics.Win.UltraWinTabControl.UltraTabsCollection
        Get
            ' The other methods in this class walk this collection to reach the panel placed on
            ' each tab.
            Return MonControleOnglets.Tabs
        End Get
    End Property

    ''' <summary>
    ''' retourne le numéro de l'onglet actif
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NoOngletActif() As Integer
        Get
            ' Needs a selected tab, because SelectedTab is read without a check for Nothing.
            Return MonControleOnglets.SelectedTab.Index
        End Get
    End Property

    ''' <summary>
    ''' Constructeur
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _maListeUcQuestions = New Hashtable
        ' Both lists are created here, before any tab exists, so that AjouterOnglet can record its
        ' panel as soon as the first tab is added.
        _maListeEcrans = New ArrayList
    End Sub

    ''' <summary>
    ''' Ajoute un onglet au contrôle des onglets de la fenêtre principale
    ''' </summary>
    ''' <param name="NomOnglet">Nom de l'onglet </param>
    ''' <param name="couleurOnglet">Couleur de rendu de l'onglet</param>
    ''' <param name="CodeOnglet">Code de l'onglet </param>
    ''' <remarks></remarks>
    Public Sub AjouterOnglet(ByVal NomOnglet As String, ByVal couleurOnglet As Color, ByVal AvecSeparateur As Boolean, ByVal CodeOnglet As String)
        ' A failure anywhere below is logged and swallowed. If it happens after Tabs.Add, the new
        ' tab stays on screen with no entry in the panel table.
        Try
            'création d'un controle de question
            Dim monController As New ucQuestions
            'paramétrage du controle de question
            monController.Name = "Panelquestion" & MonControleOnglets.Tabs.Count
            'Couleur de fond du controle
            monController.BackColor = Color.White
            'maximisation du controle

            monController.Dock = DockStyle.Fill
            ' AutoScroll lets a long list of questions scroll inside its own tab, and the padding
            ' keeps the questions away from the tab edges.
            monController.AutoScroll = True
            monController.Padding = New Padding(20, 10, 10, 20)

            'Ajout d'un séparateur de carrière pour les onglets "Carrière" 
            If AvecSeparateur Then
                ' Called only when the caller asks for a separator. The separator is added to the
                ' panel before the panel is placed on its tab.
                monController.AjouteSeparateurCarrieres()
            End If

            'Ajout de l'onglet au contrôle
            MonControleOnglets.Tabs.Add(MonControleOnglets.Tabs.Count)
            'paramétrage de l'onglet

            'couleur
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).ClientAreaAppearance.BackColor = Color.White

            'Ajout du controle de question à l'id de l'onglet
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).TabPage.Controls.Add(monController)

            ' The tab code is kept in Tag, where OngletActifSynthese and EstOngletReleveCarriere
            ' read it. The key given to Tabs.Add is the tab count before the add, so the key
            ' equals the tab's position. For example, with three tabs already present, the new tab
            ' gets key 3 and panel name Panelquestion3.
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Tag = CodeOnglet

            ' If an image resource named from the lowercase code exists, the image carries the
            ' label. The tab then gets a fixed width of 100 and no text. Otherwise a generic
            ' background image is used and the name is shown, padded with two spaces on each side.
            If My.Resources.ResourceManager.GetObject("bt_" & CodeOnglet.ToLower & "_on") IsNot Nothing Then
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.ImageBackground = CType(My.Resources.ResourceManager.GetObject("bt_" & CodeOnglet.ToLower & "_on"), Image)
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).FixedWidth = 100
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Text = String.Empty
            Else
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.ImageBackground = My.Resources.bt_actif
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Text = "  " & NomOnglet & "  "
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.ForeColor = Color.FromArgb(135, 136, 138)
            End If


            ' The selected look is set to white everywhere, and its border is made transparent, so
            ' that only the stretched background image marks the active tab.
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BorderColor3DBase = Color.White
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BorderColor = Color.White
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.ForeColorDisabled = Color.White
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BackColor = Color.White
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BackColor2 = Color.White
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Stretched
            ' Unselected-state image, chosen by the same naming rule with the suffix _off. When a
            ' specific image is found, the tab text is cleared again.
            If My.Resources.ResourceManager.GetObject("bt_" & CodeOnglet.ToLower & "_off") IsNot Nothing Then
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ImageBackground = CType((My.Resources.ResourceManager.GetObject("bt_" & CodeOnglet.ToLower & "_off")), Image)
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).FixedWidth = 100
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Text = String.Empty
            Else
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ImageBackground = My.Resources.bt_inactif
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Text = "  " & NomOnglet & "  "
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ForeColor = Color.FromArgb(135, 136, 138)
            End If

            'couleurs des bordures onglets non sélectionnés
            '-----------------------------------------------
            'suppression du cadre autour de l'onglet sélectionné
            'récup couleur onglets sélectionnés à partir des images

            If CodeOnglet = "BRCE_RE_SY" Then
                ' Only the summary tab keeps the default border alpha in its unselected state.
                ' Every other tab gets a transparent border in the branch below.
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BorderAlpha = Infragistics.Win.Alpha.Default
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BorderColor3DBase = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BorderColor = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ForeColorDisabled = Color.Green
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BackColor = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BackColor2 = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Stretched
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BackColor = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).SelectedAppearance.BackColor2 = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).ClientAreaAppearance.BackColor = Color.White
            Else
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BorderColor3DBase = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BorderColor = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ForeColorDisabled = Color.Green
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BackColor = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.BackColor2 = Color.White
                MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Appearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Stretched

            End If


            'ajout de l'onglet au tableau des controles questions actifs
            _maListeUcQuestions.Add(MonControleOnglets.Tabs.Count - 1, monController)

        Catch ex As Exception
            ' A duplicate key also ends up here, because Hashtable.Add throws when a position is
            ' already present in the table.
            LoggingManager.LogException(ex, "ucOnglets.AjouterOnglet")
        End Try
    End Sub

    ''' <summary>
    '''  Renvoie si l'onglet actif est 'Synthèse Etude' OU 'Synthèse Retraites'
    ''' </summary>
    ''' <returns>Boolean indiquant si l'onglet actif est 'Synthèse Etude'</returns>
    ''' <remarks>Créé pour le plan du guide</remarks>
    Public Function OngletActifSynthese() As Boolean
        ' True only when the active tab's Tag is exactly BRCE_RE_SY. A tab with no tag gives
        ' False.
        Return MonControleOnglets.ActiveTab.Tag IsNot Nothing AndAlso Not MonControleOnglets.ActiveTab.Tag Is Nothing AndAlso MonControleOnglets.ActiveTab.Tag.ToString = "BRCE_RE_SY"
    End Function

    ''' <summary>
    ''' Renvoie si l'onglet passé en paramètre est un onglet de la rubrique 'Relevé de carrière'
    ''' </summary>
    ''' <param name="tab"> onglet à tester</param>
    ''' <returns>Boolean indiquant si l'onglet testé est un onglet de la rubrique 'Relevé de carrière'</returns>
    ''' <remarks>Créé pour le plan du guide</remarks>
    Public Function EstOngletReleveCarriere(ByVal tab As Infragistics.Win.UltraWinTabControl.UltraTab) As Boolean
        ' A statement tab is any tab whose code starts with BRCE_RE, except the summary tab
        ' BRCE_RE_SY, which shares that prefix.
        Return Not tab.Tag Is Nothing AndAlso CStr(tab.Tag).StartsWith("BRCE_RE") AndAlso (Not tab.Tag Is Nothing) AndAlso tab.Tag.ToString <> "BRCE_RE_SY"
    End Function

    ''' <summary>
    ''' Gestion de l'affichage de l'onglet suivant dans le contrôle d'onglet
    ''' </summary>
    ''' <remarks></remarks>
    Public Function OngletSuivant() As Boolean
        ' Relies on tab keys matching tab positions, as AjouterOnglet sets them. On the last tab,
        ' nothing is selected and the result is False. If an exception is logged, the function
        ' falls through and returns the Boolean default, False.
        Try
            'détermination de l'onglet à afficher
            If CInt(MonControleOnglets.ActiveTab.Key) < MonControleOnglets.Tabs.Count - 1 Then
                ' Selecting the next tab raises SelectedTabChanged and ActiveTabChanged, so moving
                ' forward can save a statement tab or build the summary.
                MonControleOnglets.Tabs(CInt(MonControleOnglets.ActiveTab.Key) + 1).Selected = True
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.OngletSuivant")
        End Try
    End Function

    Public Function OngletPrecedent() As Boolean
        Try
            ' On the first tab (key 0) nothing moves and False is returned. An exception also ends
            ' with False, because no value is returned after the log.
            If CInt(MonControleOnglets.ActiveTab.Key) > 0 Then
                'détermination de l'onglet à afficher
                MonControleOnglets.Tabs(CInt(MonControleOnglets.ActiveTab.Key) - 1).Selected = True
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.OngletPrecedent")
        End Try
    End Function

    Public Sub OngletDernier()
        Try
            ' With no tabs, the index is -1 and the lookup throws, which is only logged.
            MonControleOnglets.Tabs(MonControleOnglets.Tabs.Count - 1).Selected = True
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.OngletDernier")
        End Try

    End Sub

    Public Function RenvoieTitreOngletActif() As String
        Try
            ' The text can be empty for tabs shown with a specific image, or padded with two
            ' spaces on each side, because AjouterOnglet builds it that way.
            If MonControleOnglets.ActiveTab IsNot Nothing Then
                Return (MonControleOnglets.ActiveTab.Text)
            Else
                Return ""
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.RenvoieTitreOngletActif")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' The summary grid is created on the first visit to the summary tab and reused on every later
    ''' visit.
    ''' </summary>
    Friend WithEvents uctabsynthese As ucTableaux

    ''' <summary>
    '''  Evènement de changement de l'onglet actif : sauvegarde en BD des données de la rubrique 'Relevé de carrière'
    ''' </summary>
    ''' <remarks>Créé pour le plan du guide</remarks>
    Private Sub MonControleOnglets_ActiveTabChanged(sender As Object, e As Global.Infragistics.Win.UltraWinTabControl.ActiveTabChangedEventArgs) Handles MonControleOnglets.ActiveTabChanged

        ' Saves the tab being left, so statement edits are stored before any other tab reads them.
        If e.PreviousActiveTab IsNot Nothing AndAlso EstOngletReleveCarriere(e.PreviousActiveTab) Then
            SauvegarderOngletCarriere(e.PreviousActiveTab)
        End If
    End Sub

    ''' <summary>
    ''' Evènement de sélection d'un onglet
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MonControleOnglets_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Global.Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles MonControleOnglets.SelectedTabChanged
        ' Set only when the grid is created in this call. It ensures the grid is attached to the
        ' summary panel a single time.
        Dim bypass As Boolean = False
        Try
            ' All the work below runs only when the newly selected tab is the summary tab. Any
            ' other selection only passes through the Finally block.
            If OngletActifSynthese() Then
                FenetrePrincipale.Cursor = Cursors.WaitCursor
                FenetrePrincipale.lblFinChargement.Text = "Sauvegardes et calculs liés à vos relevés en cours..."
                ' Centres the wait panel in the main window. For example, a width of 1000 and a
                ' panel width of 400 give x = 300. The Double result is converted to Integer.
                FenetrePrincipale.pnlFinChargement.Location = New System.Drawing.Point(CType((FenetrePrincipale.Width - FenetrePrincipale.pnlFinChargement.Width) / 2, Integer), CType((FenetrePrincipale.Height - FenetrePrincipale.pnlFinChargement.Height) / 2, Integer))
                FenetrePrincipale.pnlFinChargement.Visible = True
                FenetrePrincipale.pnlFinChargement.BringToFront()
                FenetrePrincipale.BloquerBtnBas(True)
                ' Lets the wait panel and the cursor paint before the long save and calculation,
                ' which run on the UI thread.
                Application.DoEvents()

                'affichage de l'onglet des synthèses
                Try
                    ' The grid width follows this control's width minus 18 at creation time. Its
                    ' left, top and right anchors then keep that margin when the control is
                    ' resized.
                    If uctabsynthese Is Nothing Then
                        uctabsynthese = New ucTableaux
                        uctabsynthese.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
                        uctabsynthese.BackColor = Color.White
                        uctabsynthese.Location = New System.Drawing.Point(8, 45)
                        uctabsynthese.Name = "uctabsynthese"
                        uctabsynthese.Size = New Size(Me.Width - 18, 470)
                        bypass = True
                    End If
                Catch ex As Exception
                    LoggingManager.LogException(ex, "UcOnglet.MonControleOnglets_SelectedTabChanged 1 : " & ex.Source & " - " & ex.StackTrace)
                End Try

                ' correction de l'anomalie 209
                'la synthese intervient dans l'ordre du calacul des pensions et gere les infos / na etant jamais passée sur l'onglet relevé avant
                'lancement du calcul est possible que les données relevés ne soient pas enregistrer en carrière periode sauf toggerToutesdonnes... utilisée plus bas
                SauvegarderOngletsCarrieres(Me)

                ' CREATION DE LA SYNTHESE
                Try
                    ' Only the first ucQuestions panel on the summary tab receives the grid. The
                    ' loop then exits.
                    For Each ctl As Control In e.Tab.TabPage.Controls
                        If ctl.GetType Is GetType(ucQuestions) Then
                            If bypass Then ctl.Controls.Add(uctabsynthese)
                            ' The grid is reloaded on every visit, so it shows the figures just
                            ' produced by SauvegarderOngletsCarrieres.
                            uctabsynthese.chargefiche(FenetrePrincipale.UcRapports1.TableauDeSynthese())
                            Exit For
                        End If
                    Next ctl
                Catch ex As Exception
                    LoggingManager.LogException(ex, "UcOnglet.MonControleOnglets_SelectedTabChanged 2 : " & ex.Source & " - " & ex.StackTrace)
                End Try

                ' Resets the label to a generic loading message, so the next display of the panel
                ' does not show the summary text.
                FenetrePrincipale.pnlFinChargement.Visible = False
                FenetrePrincipale.lblFinChargement.Text = "Finalisation de la récupération des données nécessaires à l'étude ..."
                FenetrePrincipale.Cursor = Cursors.Default
                FenetrePrincipale.DebloquerBtnBas(True)
                Application.DoEvents()

            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.MonControleOnglets_SelectedTabChanged (Exception Générale) : " & ex.Source & " - " & ex.StackTrace)
        Finally
            ' Repeats the cleanup, so the buttons and cursor come back even when an exception
            ' skipped the lines above. It runs on every tab change, not just on the summary tab.
            FenetrePrincipale.pnlFinChargement.Visible = False
            FenetrePrincipale.Cursor = Cursors.Default
            FenetrePrincipale.DebloquerBtnBas(True)
            Application.DoEvents()

        End Try
    End Sub

    ''' <summary>
    ''' Création/Accumulation des données SAM vu qu'elle est identique pour touts les régimes pour la LURA
    ''' </summary>
    ''' <param name="mettreAJourUcCarrierePeriodes"></param>
    ''' <remarks></remarks>
    Public Sub SynthetiserCarrieresPeriodesLURA(mettreAJourUcCarrierePeriodes As Boolean)

        Try
            ' Does nothing unless the client's birth year makes them a LURA client.
            If EstClientLURA(ClientEnCours.DateNaissance.Year) Then
                Dim listeUcCarrierePeriodes As List(Of ucCarrierePeriodes)
                Dim valeurTrimestresAcquis As Integer
                Dim valeurTrimestresAAcquerir As Integer
                Dim valeurTrimestresEquivalents As Integer
                Dim i As Integer

                'récupération des controles de carrière périodes de toutes les régimes
                listeUcCarrierePeriodes = New List(Of ucCarrierePeriodes)
                ' On each tab, only the first ucQuestions panel is searched. Types are matched by
                ' their full name, so only controls of exactly that type are found.
                For i = 0 To Me.ListeOnglets.Count - 1
                    For Each c As Control In Me.ListeOnglets(i).TabPage.Controls
                        If c.GetType.FullName = "Dordabex.ucQuestions" Then
                            For Each acteur As Control In c.Controls
                                If acteur.GetType.FullName = "Dordabex.ucCarrierePeriodes" Then
                                    ' The four regimes listed here share one SAM under LURA, so
                                    ' their quarters are pooled. Career controls for any other
                                    ' regime are ignored.
                                    If CType(acteur, ucCarrierePeriodes).LeRegime.Code = "RG" OrElse
                                        CType(acteur, ucCarrierePeriodes).LeRegime.Code = "ORGANIC" OrElse
                                        CType(acteur, ucCarrierePeriodes).LeRegime.Code = "AVA" OrElse
                                        CType(acteur, ucCarrierePeriodes).LeRegime.Code = "SA_MSA" Then

                                        'le régime LURA qui gère les données SAM est celui choisi en date de validation, pas nécessairement "RG"
                                        listeUcCarrierePeriodes.Add(CType(acteur, ucCarrierePeriodes))
                                    End If
                                End If
                            Next
                            Exit For
                        End If
                    Next
                Next

                Dim regimeLURA = CType(Communs.monCalculateur.HtListeRegimes("LURA"), Regimes)

                ' When asked, each control first reloads its figures from the calculator's career
                ' table, so the sums use current data. The totals add up across regimes. For
                ' example, RG with 100 acquired quarters and SA_MSA with 20 gives 120, and
                ' equivalents add the past and future counts of each control.
                For Each controlCarrierePeriode In listeUcCarrierePeriodes
                    If mettreAJourUcCarrierePeriodes Then
                        'mise à jour des données du UcCarrierePeriode
                        controlCarrierePeriode.mettreAJourHT(Communs.monCalculateur.htCarrieres, Communs.monCalculateur.tableIndexCarrieres, False)
                    End If
                    'stockage du nombre de trimestres acquis
                    valeurTrimestresAcquis += controlCarrierePeriode.ValeurTrimestresAcquis
                    'stockage du nombre de trimestres à acquérir 
                    valeurTrimestresAAcquerir += controlCarrierePeriode.ValeurTrimestresAAcquerir
                    'stockage du nombre de trimestres équivalents
                    valeurTrimestresEquivalents += controlCarrierePeriode.ValeurTrimestresEquivalentsPasses + controlCarrierePeriode.ValeurTrimestresEquivalentsFuturs
                Next

                ' SAM, year count and rubric codes are passed as Nothing.
                ' MemoriserDonneesQuestionsLURA therefore skips the proration data and the display
                ' rubrics, and the SAM step receives no amount.
                MemoriserDonneesQuestionsLURA(Nothing, valeurTrimestresAcquis, valeurTrimestresAAcquerir, valeurTrimestresEquivalents, Nothing, Nothing)

            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.SynthetiserCarrieresPeriodesLURA")
        End Try


    End Sub

    ''' <summary>
    ''' sauvegarde de l'onglet valide? en base de données
    ''' </summary>
    ''' <param name="onglet"></param>
    ''' <remarks></remarks>
    Private Sub SauvegarderOngletCarriere(ByVal onglet As Infragistics.Win.UltraWinTabControl.UltraTab)
        ' Only the first ucQuestions panel on the tab is searched. Every statement control found
        ' in it is saved, but only if it reports changes.
        For Each c As Control In onglet.TabPage.Controls
            If c.GetType.FullName = "Dordabex.ucQuestions" Then
                For Each unControl As Control In c.Controls
                    If unControl.GetType.FullName = "Dordabex.UcCarrieresReleves" Then
                        Dim unUcCarrieresReleves As UcCarrieresReleves = CType(unControl, UcCarrieresReleves)
                        'sauvegarde de l'onglet valide? en base de données
                        If unUcCarrieresReleves.Modifie Then unUcCarrieresReleves.SauvegarderReleve()
                    End If
                Next
                Exit For
            End If
        Next
    End Sub

    Private Sub SauvegarderOngletsCarrieres(ByVal onglets As ucOnglets)
        Try
            Dim listeUcCarrieresReleves As List(Of UcCarrieresReleves)
            Dim dicoCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String)
            listeUcCarrieresReleves = New List(Of UcCarrieresReleves)
            ' Statement controls are collected in tab order. The LURA branch below depends on this
            ' order, because it takes the first one collected.
            For i = 0 To onglets.ListeOnglets.Count - 1
                For Each c As Control In onglets.ListeOnglets(i).TabPage.Controls
                    If c.GetType.FullName = "Dordabex.ucQuestions" Then
                        For Each unControl As Control In c.Controls
                            If unControl.GetType.FullName = "Dordabex.UcCarrieresReleves" Then
                                listeUcCarrieresReleves.Add(CType(unControl, UcCarrieresReleves))
                            End If
                        Next
                        Exit For
                    End If
                Next
            Next
            ' The variable is passed to InitialiserResultatsCalculsSAMsPensions and then to
            ' MemoriserDonneesQuestionsLURA. That method computes the display rubrics only when
            ' the variable is not Nothing.
            dicoCodesRubriquesAffichageSAMs = Nothing
            InitialiserResultatsCalculsSAMsPensions(monCalculateur, dicoCodesRubriquesAffichageSAMs)
            ' vu que le calcul à la volée dans l'onglet 1 ne stocke pas les codes de donnée, récupération des données dans le calculateur
            ' pour reporter ces données dans les questions correspondantes de l'onglet Descriptif
            If EstClientLURA(ClientEnCours.DateNaissance.Year) Then
                'SAM globale
                Dim UcCarriereRelevesRG As UcCarrieresReleves = listeUcCarrieresReleves(0)
                ' Under LURA, the first statement control collected computes the single global
                ' SAM. With no statement control at all, the index throws. The rest of this
                ' method, including the career update at the end, is then skipped and the
                ' exception is logged.
                Dim samTotale As Double = UcCarriereRelevesRG.CalculerSAM()
                ' Quarter totals are the sums over all entries of the LURA dictionaries. The year
                ' count is the number of salary entries, so salaries for 2000 to 2024 give 25.
                MemoriserDonneesQuestionsLURA(samTotale, ListeTrimestresAcquisLURA.Values.Sum, ListeTrimestresAAcquerirLURA.Values.Sum, ListeTrimestresEquivalentsLURA.Values.Sum, ListeSalairesAnnuelsLURA.Count, dicoCodesRubriquesAffichageSAMs)

                ' Pensions are calculated once, on the regime and full-rate end year of that first
                ' control. The True argument is passed on to the calculator as given.
                CalculerSAMsPensions(monCalculateur, UcCarriereRelevesRG.Regime, ClientEnCours.DateNaissance.Year, ClientEnCours.Code, UcCarriereRelevesRG.AnneeFinTauxPlein, True, EtudeCourante.Numero)
            End If

            ' Outside LURA, each statement control computes its own SAM and pension. For every
            ' client, each control then gets the display flag set and its print preparation run.
            For Each UcCarriereReleves In listeUcCarrieresReleves
                If Not EstClientLURA(ClientEnCours.DateNaissance.Year) Then
                    'SAM individuelle
                    UcCarriereReleves.CalculerSAM()
                    CalculerSAMsPensions(monCalculateur, UcCarriereReleves.Regime, ClientEnCours.DateNaissance.Year, ClientEnCours.Code, UcCarriereReleves.AnneeFinTauxPlein, True, EtudeCourante.Numero)
                End If

                ' The display flag is set to 1 both in the regime's own data and in the
                ' calculator's entry for the same code, so both sources agree.
                If UcCarriereReleves.Regime.DonneeAffichageReleveCarriere IsNot Nothing Then
                    UcCarriereReleves.Regime.DonneeAffichageReleveCarriere.valeurNumerique = 1
                    monCalculateur.HtDonnees(UcCarriereReleves.Regime.DonneeAffichageReleveCarriere.codeDonnee).valeurNumerique = 1
                End If

                UcCarriereReleves.PreparationImpression()
            Next

            ' Runs last, after every SAM and pension step, so the stored career periods include
            ' the figures set above.
            CarrieresPeriodes.mettreAJour(monCalculateur.htCarrieres, ClientEnCours.Code, EtudeCourante.Numero)

        Catch ex As Exception
            LoggingManager.LogException(ex, "UcOnglet.SauvegarderOngletsCarrieres")
        End Try
    End Sub

    Private Sub ucOnglets_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        ' The Tag of this control instance selects what happens when focus leaves it. Carrieres
        ' refreshes and pools the LURA quarters, and Relevés saves the statement tab that is still
        ' active. Any other tag does nothing.
        If (CType(sender, ucOnglets).Tag IsNot Nothing) AndAlso (CType(sender, ucOnglets).Tag.ToString = "Carrieres") Then
            SynthetiserCarrieresPeriodesLURA(True)

        ElseIf (CType(sender, ucOnglets).Tag IsNot Nothing) AndAlso (CType(sender, ucOnglets).Tag.ToString = "Relevés") Then

            ' Needed because leaving the whole control does not change its active tab, so
            ' ActiveTabChanged never saves that tab.
            If EstOngletReleveCarriere(CType(sender, ucOnglets).MonControleOnglets.ActiveTab) Then
                SauvegarderOngletCarriere(CType(sender, ucOnglets).MonControleOnglets.ActiveTab)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the LURA figures into the calculator as question answers and data values, then stores
    ''' the SAM. Each existing answer is removed before the new one is added, so calling this method
    ''' again replaces answers instead of hitting a duplicate key.
    ''' </summary>
    Private Sub MemoriserDonneesQuestionsLURA(sam As Double?, valeurTrimestresAcquis As Integer, valeurTrimestresAAcquerir As Integer, valeurTrimestresEquivalents As Integer, nbAnneesPrisesEnCompte As Integer?, listeCodesRubriquesAffichageSAMs As Dictionary(Of Integer, String))
        Try
            Dim reponse As Reponse

            'Question LH05000
            Dim regimeLURA = CType(monCalculateur.HtListeRegimes("LURA"), Regimes)
            If regimeLURA.QuestionTrimAcquisSynthese IsNot Nothing Then
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(regimeLURA.QuestionTrimAcquisSynthese.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Remove(regimeLURA.QuestionTrimAcquisSynthese.CodeQuestion)
                End If
                reponse = New Reponse(regimeLURA.QuestionTrimAcquisSynthese.CodeQuestion, ClientEnCours.Code, EtudeCourante.Numero, valeurTrimestresAcquis, "",
                                      Now(), "", False, Nothing)
                reponse.modifie = True
                ' The acquired-quarters answer is added only when the count is above zero, so a
                ' zero count leaves that question unanswered. The other two answers are always
                ' added.
                If valeurTrimestresAcquis > 0 Then monCalculateur.ReponsesAuxQuestions.Add(regimeLURA.QuestionTrimAcquisSynthese.CodeQuestion, reponse)

            End If

            'Question LH05100
            If regimeLURA.QuestionTrimAAcquerirSynthese IsNot Nothing Then
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(regimeLURA.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Remove(regimeLURA.QuestionTrimAAcquerirSynthese.CodeQuestion)
                End If
                reponse = New Reponse(regimeLURA.QuestionTrimAAcquerirSynthese.CodeQuestion, ClientEnCours.Code, EtudeCourante.Numero, valeurTrimestresAAcquerir, "",
                                      Now(), "", False, Nothing)
                reponse.modifie = True
                monCalculateur.ReponsesAuxQuestions.Add(regimeLURA.QuestionTrimAAcquerirSynthese.CodeQuestion, reponse)
            End If

            ' Stockage nb trimestres valides ACTUEL et N0 dans le HT
            If regimeLURA.DonneeNbTrimestres IsNot Nothing Then
                ' The values dictionary is created when missing, so the ACTUEL and N0 keys can be
                ' assigned. Assigning through the indexer overwrites any earlier value.
                If monCalculateur.HtDonnees(regimeLURA.DonneeNbTrimestres.codeDonnee).ValeursNumeriques Is Nothing Then
                    monCalculateur.HtDonnees(regimeLURA.DonneeNbTrimestres.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
                End If

                ' The quarter count stored is acquired plus to-acquire. For example, 120 acquired
                ' and 8 to acquire give 128, written as the main value and under both ACTUEL and
                ' N0.
                monCalculateur.HtDonnees(regimeLURA.DonneeNbTrimestres.codeDonnee).valeurNumerique = valeurTrimestresAcquis + valeurTrimestresAAcquerir
                monCalculateur.HtDonnees(regimeLURA.DonneeNbTrimestres.codeDonnee).ValeursNumeriques("ACTUEL") = valeurTrimestresAcquis + valeurTrimestresAAcquerir
                monCalculateur.HtDonnees(regimeLURA.DonneeNbTrimestres.codeDonnee).ValeursNumeriques("N0") = valeurTrimestresAcquis + valeurTrimestresAAcquerir
            End If

            ' Stockage nb trimestres équivalents ACTUEL et N0 dans le HT
            If regimeLURA.DonneeAutresTrimestres IsNot Nothing Then
                If monCalculateur.HtDonnees(regimeLURA.DonneeAutresTrimestres.codeDonnee).ValeursNumeriques Is Nothing Then
                    monCalculateur.HtDonnees(regimeLURA.DonneeAutresTrimestres.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
                End If

                ' Equivalent quarters are stored under the same three slots as the quarter count,
                ' without adding anything to them.
                monCalculateur.HtDonnees(regimeLURA.DonneeAutresTrimestres.codeDonnee).valeurNumerique = valeurTrimestresEquivalents
                monCalculateur.HtDonnees(regimeLURA.DonneeAutresTrimestres.codeDonnee).ValeursNumeriques("ACTUEL") = valeurTrimestresEquivalents
                monCalculateur.HtDonnees(regimeLURA.DonneeAutresTrimestres.codeDonnee).ValeursNumeriques("N0") = valeurTrimestresEquivalents
            End If

            'stockage de l'information de proratisation si calcul de la SAM 
            If nbAnneesPrisesEnCompte IsNot Nothing Then

                ' Stockage dans le HT (ACTUEL et N0)
                If regimeLURA.DonneeProrataAnnees IsNot Nothing Then
                    If monCalculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).ValeursNumeriques Is Nothing Then
                        monCalculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
                    End If

                    ' Written only when a year count is supplied, which happens on the SAM path of
                    ' SauvegarderOngletsCarrieres and not on the quarter-only path of
                    ' SynthetiserCarrieresPeriodesLURA.
                    monCalculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).valeurNumerique = nbAnneesPrisesEnCompte.Value
                    monCalculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).ValeursNumeriques("ACTUEL") = nbAnneesPrisesEnCompte.Value
                    monCalculateur.HtDonnees(regimeLURA.DonneeProrataAnnees.codeDonnee).ValeursNumeriques("N0") = nbAnneesPrisesEnCompte.Value
                End If

            End If

            'Question LH05200
            If regimeLURA.QuestionTrimEquivalents IsNot Nothing Then
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(regimeLURA.QuestionTrimEquivalents.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Remove(regimeLURA.QuestionTrimEquivalents.CodeQuestion)
                End If
                reponse = New Reponse(regimeLURA.QuestionTrimEquivalents.CodeQuestion, ClientEnCours.Code, EtudeCourante.Numero, valeurTrimestresEquivalents, "",
                                      Now(), "", False, Nothing)
                reponse.modifie = True
                ' After this answer, the SAM is stored, and the display rubrics are computed only
                ' when the study has no pension years yet and rubric codes were supplied.
                monCalculateur.ReponsesAuxQuestions.Add(regimeLURA.QuestionTrimEquivalents.CodeQuestion, reponse)
            End If

            'sauvegarde du montant SAM en BD et dans le HT si elle a été calculée 
            MemoriserSAMLURA(monCalculateur, ClientEnCours.Code, EtudeCourante.Numero, sam)

            'Calcul des montants Retraites de base et complémentaire
            If NbAnneesPensionsEtudeEnCours = 0 AndAlso listeCodesRubriquesAffichageSAMs IsNot Nothing Then CalculerRubriquesAffichageSAMs(monCalculateur, regimeLURA.Code, listeCodesRubriquesAffichageSAMs)

        Catch ex As Exception
            ' A failure is logged without undoing earlier steps, so answers and data written
            ' before the failure stay in the calculator.
            LoggingManager.LogException(ex, "UcOnglet.MemoriserDonneesQuestionsLURA")
        End Try

    End Sub


End Class
