Imports ZendaTro
Imports ZendaTro.Dordabex
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs
Imports Welvovo.Shared.Utils.RIS
Imports Welvovo.Model.Entity


''' <summary>
''' Shows a client's career in one pension scheme as a grid with one row per year, from the first
''' career year up to the full-rate year, or up to the overall end year when the client is too old
''' or too young. Rows are filled from stored career records, and each one is recomputed whenever a
''' cell edit ends. Running totals of quarters and points are kept in properties: each row's old
''' value is subtracted and its new one added, and the totals are then pushed to the text boxes and
''' the shared calculator. The constructor calls AfficherComposant, which loads the records, fills
''' the grid and only then attaches the CellValueChanged handler, so loading marks nothing as
''' modified. Saving rewrites every record of the study, writes summary answers and rebuilds the
''' career periods; printing draws the grid into a bitmap and sends it to Word, and a PDF statement
''' import writes years through the same display-and-recompute path.
''' </summary>
Public Class UcCarrieresReleves
#Region "Attributes"
    ''' <summary>
    ''' The scheme being shown. A Code of "RG" switches on the 16-column layout with the
    ''' supplementary-points columns; any other code gets the 8 income and quarter columns only.
    ''' </summary>
    Private _regime As Regimes
    Private _client As ZendaTro.Client
    Private _tailleX As Integer
    Private _tailleY As Integer
    Private _anneeDebut As Integer
    Private _anneeFin As Integer
    ''' <summary>
    ''' Row indexes of the years 2000 and 2018, derived in the AnneeDebut setter. For example, a
    ''' start year of 1975 gives 25 and 43. Cell painting and the header click on CalculAuto use
    ''' them to bound the years whose points can be auto-computed.
    ''' </summary>
    Private _indexAnnee2000, _indexAnnee2018 As Integer
    ''' <summary>
    ''' Stored records keyed "client:::scheme:::year:::study". Lookups in AfficherDonnees and
    ''' MettreAJourPeriodesHT rebuild the key in exactly this format, so a change here must be made
    ''' in both places.
    ''' </summary>
    Private Property HtRelevesCarrieres As Dictionary(Of String, ReleveCarriere)
    ''' <summary>
    ''' Revaluation coefficients per year. They are indexed directly by year, so a year missing from
    ''' the lookup throws KeyNotFoundException during a row recompute. That exception is caught in
    ''' DGTableau_CellEndEdit, which resets the income to "0".
    ''' </summary>
    Private Property HTListeCoefficients As Dictionary(Of Integer, Double)
    ''' <summary>
    ''' Cap on the revalued income per year. CalculerSAM also reads the current year's entry as its
    ''' ceiling.
    ''' </summary>
    Private Property HTListePlafondSalaireRevalorise As Dictionary(Of Integer, Double)
    ''' <summary>
    ''' Minimum income needed to validate a quarter, per year. Callers check ContainsKey first and
    ''' show a message when a year is missing, leaving the minimum at 0.
    ''' </summary>
    Private Property ValidationsTrimestres As Dictionary(Of Integer, Double)
    ''' <summary>
    ''' Parent tabs control that owns the LURA dictionaries, so every scheme tab of the client reads
    ''' and fills the same lists.
    ''' </summary>
    Private Property OngletsParent As ucOnglets
    ''' <summary>
    ''' LURA revalued salaries, held by the parent control. The getter returns Nothing when there is
    ''' no parent, but the setter writes through OngletsParent without checking, so it needs a
    ''' parent.
    ''' </summary>
    Public Property ListeSalairesAnnuelsLURA As Dictionary(Of Integer, Double)
        Get
            If OngletsParent IsNot Nothing Then
                Return OngletsParent.ListeSalairesAnnuelsLURA
            End If
            Return Nothing

        End Get
        Set(value As Dictionary(Of Integer, Double))
            OngletsParent.ListeSalairesAnnuelsLURA = value
        End Set
    End Property
    ''' <summary>
    ''' The returned dictionary is the parent's own instance. MemoriserTrimestresLURA adds to and
    ''' removes from it in place, and AfficherComposant creates it for LURA clients before any such
    ''' call.
    ''' </summary>
    Public ReadOnly Property ListeTrimestresAcquisLURA() As Dictionary(Of Integer, Integer)
        Get
            If OngletsParent IsNot Nothing Then
                Return OngletsParent.ListeTrimestresAcquisLURA
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Quarters still to be acquired, per year from the current year up to AnneeFin. It is filled
    ''' by MemoriserTrimestresLURA.
    ''' </summary>
    Public ReadOnly Property ListeTrimestresAAcquerirLURA() As Dictionary(Of Integer, Integer)
        Get
            If OngletsParent IsNot Nothing Then
                Return OngletsParent.ListeTrimestresAAcquerirLURA
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Equivalent quarters per past year. It is filled alongside the acquired quarters by
    ''' MemoriserTrimestresLURA.
    ''' </summary>
    Public ReadOnly Property ListeTrimestresEquivalentsLURA() As Dictionary(Of Integer, Integer)
        Get
            If OngletsParent IsNot Nothing Then
                Return OngletsParent.ListeTrimestresEquivalentsLURA
            End If
            Return Nothing
        End Get

    End Property
    ''' <summary>
    ''' Set by CellValueChanged on the first change to any column other than Annee or Devise. It is
    ''' cleared after the initial display and after a period rebuild, and it gates that rebuild
    ''' unless the rebuild is forced.
    ''' </summary>
    Public Property Modifie As Boolean
    ''' <summary>
    ''' Year of the full-rate departure date. In the usual case it bounds the number of rows shown.
    ''' </summary>
    Public Property AnneeFinTauxPlein As Integer
    ''' <summary>
    ''' Image of the grid built by PreparationImpression. ImpressionDirecte prints it, and it is
    ''' also stored per scheme in the calculator's list of print images.
    ''' </summary>
    Private _monBitmap As Bitmap
    ''' <summary>
    ''' Number of years after the first one. The grid always has NbAnnees + 1 rows, indexed 0 to
    ''' NbAnnees.
    ''' </summary>
    Private Property NbAnnees As Integer
#End Region

#Region "Proprietes"
    ''' <summary>
    ''' The setter also refreshes the title label when the scheme is not Nothing.
    ''' </summary>
    Public Property Regime() As Regimes
        Get
            Return _regime
        End Get
        Set(ByVal value As Regimes)
            _regime = value
            If Not _regime Is Nothing Then lblTitre.Text = "Relevé de carrière pour les assurés relevant du " & _regime.Libelle

        End Set
    End Property

    Public Property Client() As ZendaTro.Client
        Get
            Return _client
        End Get
        Set(ByVal value As ZendaTro.Client)
            _client = value
        End Set
    End Property

    Public Property TailleX() As Integer
        Get
            Return _tailleX
        End Get
        Set(ByVal value As Integer)
            _tailleX = value
        End Set
    End Property

    Public Property TailleY() As Integer
        Get
            Return _tailleY
        End Get
        Set(ByVal value As Integer)
            _tailleY = value
        End Set
    End Property

    ''' <summary>
    ''' The setter recomputes the 2000 and 2018 row indexes. The constructor therefore assigns the
    ''' start year through this property rather than through the field.
    ''' </summary>
    Public Property AnneeDebut() As Integer
        Get
            Return _anneeDebut
        End Get
        Set(ByVal value As Integer)
            _anneeDebut = value
            _indexAnnee2000 = 2000 - value
            _indexAnnee2018 = 2018 - value
        End Set
    End Property

    Public Property AnneeFin() As Integer
        Get
            Return _anneeFin
        End Get
        Set(ByVal value As Integer)
            _anneeFin = value
        End Set
    End Property

    ''' <summary>
    ''' Background for the read-only computed cells. AfficherComposant sets it, using Gray when the
    ''' colour passed in is empty.
    ''' </summary>
    Private Property CouleurFond() As Color

    Private Property CouleurPolice() As Color

    ''' <summary>
    ''' Background for rows from the current year onward and for years before 2000 in the year
    ''' column. AfficherComposant uses White when the colour passed in is empty.
    ''' </summary>
    Private Property CouleurFondAlternative() As Color

    Private Property CouleurPoliceAlternative() As Color
    ''' <summary>
    ''' Column index of Salaire: 2 in the RG layout (after CalculAuto and Annee), 1 otherwise. It is
    ''' used to build the synthetic CellEndEdit arguments, whose handler only reads the row.
    ''' </summary>
    Private Property IndexColonneRevenuAnnuel As Integer
    ''' <summary>
    ''' Value of the TrimEquivalents cell captured by CellBeginEdit.
    ''' CalculerEtAfficherTrimestresTotaux subtracts it from the other-quarters total before adding
    ''' the row's current value.
    ''' </summary>
    Private Property TrimestresEquivalentsPrecedents As Integer = -1

    ''' <summary>
    ''' Sum of TrimTotaux over the displayed rows, kept up to date by differences rather than by
    ''' summing the grid again.
    ''' </summary>
    Private Property NbTrimestresTotal As Integer
    Private Property NbTrimestresAutresTotal As Integer
    ''' <summary>
    ''' Revalued income per year for clients who are not LURA, kept by
    ''' RetraiteHelper.TrierSalaireRevalorises. CalculerSAM averages over it.
    ''' </summary>
    Private Property ListeSalairesAnnuels As Dictionary(Of Integer, Double)
    Private Property TotalPointsArrcoTA As Double
    Private Property TotalPointsArrcoT2 As Double
    Private Property TotalPointsAgircTB As Double
    Private Property TotalPointsAgircTC As Double
    ''' <summary>
    ''' Quarter cap used for the row of the year AnneeFin instead of the usual 4.
    ''' </summary>
    Private Property NbTrimestresMaxDerniereAnnee As Integer

    ''' <summary>
    ''' Sums of the two point families. ActualiserLigneReleve recomputes them from the four
    ''' component totals after each automatic point calculation.
    ''' </summary>
    Private Property TotalPtsArrco As Double
    Private Property TotalPtsAgirc As Double
    ''' <summary>
    ''' Copied from the last imported statement year. It is passed to every recompute as
    ''' avecTrimestresAssimiles, which lets assimilated quarters be raised to keep a year's previous
    ''' total.
    ''' </summary>
    Private Property PossedePotentiellementTrimestresAssimiles As Boolean
#End Region

#Region "Methodes"
    ''' <summary>
    ''' The start and end years come from the global current client's birth year and the global
    ''' calculator, not from monClient. OngletsParent must be set before AfficherComposant runs,
    ''' because LURA clients need the parent's dictionaries.
    ''' </summary>
    Public Sub New(ByVal monRegime As Regimes, ByVal monClient As ZendaTro.Client, ByVal maTailleX As Integer, ByVal maTailleY As Integer, ByVal CouleurFond As Color, ByVal CouleurPolice As Color, ByVal CouleurFondAlternative As Color, ByVal CouleurPoliceAlternative As Color, ByVal mesInfosBulles As String, ucOngletsParent As ucOnglets)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        Dim aInfosBulles() As String

        ' Any failure is logged and swallowed, which leaves the control only partly built.
        Try
            OngletsParent = ucOngletsParent
            AnneeDebut = RetraiteHelper.ObtenirAnneeDebutReleveCarriere(ClientEnCours.DateNaissance.Year, monRegime)
            _anneeFin = RetraiteHelper.ObtenirAnneeFinReleveCarriere(ClientEnCours.DateNaissance.Year, monCalculateur)
            ' Only the year of the full-rate date is kept. It is compared with the year of each
            ' row.
            _AnneeFinTauxPlein = FonctionsRetraite.ObtenirDateDepartTauxPlein(monCalculateur).Year
            _regime = monRegime
            If Not _regime Is Nothing Then lblTitre.Text = "Relevé de carrière pour les assurés relevant du " & _regime.Libelle
            _client = monClient
            _tailleX = maTailleX
            _tailleY = maTailleY

            ' ------------------------- Infos Bulles vides -------------------------
            For Each monTrim As DataGridViewColumn In DGTableau.Columns
                ' All tooltips are cleared first, so columns with no matching tooltip piece show
                ' none.
                monTrim.ToolTipText = String.Empty
            Next
            ' Tooltip pieces are separated by ":::" and assigned by position to the designer's
            ' column order. AfficherComposant later re-adds the same column objects, so the
            ' tooltips stay on them.
            aInfosBulles = Split(mesInfosBulles, ":::")

            For uneInfo As Integer = 0 To aInfosBulles.Length - 1
                DGTableau.Columns(uneInfo).ToolTipText = aInfosBulles(uneInfo)
            Next uneInfo
            ' ----------------------------------------------------------------------
            AfficherComposant(CouleurFond, CouleurPolice, CouleurFondAlternative, CouleurPoliceAlternative)

        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.New")
        End Try
    End Sub
    ''' <summary>
    ''' Affiche et remplit le composant
    ''' </summary>
    ''' <param name="maCouleurFond">couleur de fond des cellules</param>
    ''' <param name="maCouleurPolice">couleur de la police des cellules</param>
    ''' <param name="maCouleurFondAlternative">couleur de fond alternative</param>
    ''' <param name="maCouleurPoliceAlternative">couleur de police alternative</param>
    Private Sub AfficherComposant(ByVal maCouleurFond As Color, ByVal maCouleurPolice As Color, ByVal maCouleurFondAlternative As Color, ByVal maCouleurPoliceAlternative As Color)
        ' Resolves the four colours, computes the number of rows, chooses the column layout for
        ' the scheme, sizes the control, then loads and displays the records. The grid column
        ' styles below take the colours exactly as passed, while the later row shading uses the
        ' properties resolved here.
        Try
            If maCouleurFond.IsEmpty Then
                Me.CouleurFond = Color.Gray
            Else
                Me.CouleurFond = maCouleurFond
            End If
            If maCouleurPolice.IsEmpty Then
                Me.CouleurPolice = Color.Black
            Else
                Me.CouleurPolice = maCouleurPolice
            End If
            If maCouleurFondAlternative.IsEmpty Then
                Me.CouleurFondAlternative = Color.White
            Else
                Me.CouleurFondAlternative = maCouleurFondAlternative
            End If
            If maCouleurPoliceAlternative.IsEmpty Then
                Me.CouleurPoliceAlternative = Color.Black
            Else
                Me.CouleurPoliceAlternative = maCouleurPoliceAlternative
            End If
            Dim couleursColonnes As Color = Color.FromArgb(224, 224, 224)
            ' The totals are reset because AfficherLigneReleve adds each record's values to them.
            NbTrimestresTotal = 0
            NbTrimestresAutresTotal = 0
            ListeSalairesAnnuels = New Dictionary(Of Integer, Double)
            ' The LURA dictionaries are created on the parent only when missing, so entries
            ' written by other scheme tabs are kept.
            If FonctionsRetraite.EstClientLURA(ClientEnCours.DateNaissance.Year) Then
                If OngletsParent.ListeSalairesAnnuelsLURA Is Nothing Then
                    OngletsParent.ListeSalairesAnnuelsLURA = New Dictionary(Of Integer, Double)
                End If
                If OngletsParent.ListeTrimestresAcquisLURA Is Nothing Then
                    OngletsParent.ListeTrimestresAcquisLURA = New Dictionary(Of Integer, Integer)
                End If

                If OngletsParent.ListeTrimestresAAcquerirLURA Is Nothing Then
                    OngletsParent.ListeTrimestresAAcquerirLURA = New Dictionary(Of Integer, Integer)
                End If
                If OngletsParent.ListeTrimestresEquivalentsLURA Is Nothing Then
                    OngletsParent.ListeTrimestresEquivalentsLURA = New Dictionary(Of Integer, Integer)
                End If
            End If
            ' Too old or too young clients get every year up to the overall end year instead of
            ' stopping at the full-rate year.
            Dim estVieux As Boolean = FonctionsRetraite.EstOuSeraVieux(monCalculateur)
            Dim estTropJeune As Boolean = FonctionsRetraite.EstTropJeune(monCalculateur)

            NbTrimestresMaxDerniereAnnee = RetraiteHelper.CalculerNombreTrimestresMaxDerniereAnnee(monCalculateur)
            ' Three per-year lookups, fetched from the helper by their keys and used for
            ' revaluation, capping and quarter validation.
            HTListeCoefficients = RetraiteHelper.ObtenirValeursRechercheParAnnee("15")
            HTListePlafondSalaireRevalorise = RetraiteHelper.ObtenirValeursRechercheParAnnee("16")
            Me.ValidationsTrimestres = RetraiteHelper.ObtenirValeursRechercheParAnnee("30")

            ' Nombre d'années affichées sur le relevé : de l'année de début jusqu'à l'année du taux plein ("_AnneeFinTauxPlein"),
            ' sauf si l'assuré est ou sera trop vieux, ou trop jeune, auquel cas jusqu'à l'année de fin globale du diagnostic (anneeFin).
            If Not estVieux And Not estTropJeune Then
                ' For example, a start year of 1980 and a full-rate year of 2042 give NbAnnees =
                ' 62, so 63 rows from 1980 to 2042.
                NbAnnees = _AnneeFinTauxPlein - _anneeDebut
            Else
                NbAnnees = _anneeFin - _anneeDebut
            End If

            ' The handler is detached while columns and rows are rebuilt, so filling the grid
            ' neither marks the record modified nor triggers recomputes. It is re-attached at the
            ' end of this method.
            RemoveHandler DGTableau.CellValueChanged, AddressOf DGTableau_CellValueChanged
            ' Column order matters: cell painting relies on column indexes 0, 9 and 10–15, and the
            ' StatutCadre branch reads column 0 as CalculAuto. Both only hold in the RG layout.
            DGTableau.Columns.Clear()
            If _regime.Code = "RG" Then
                IndexColonneRevenuAnnuel = 2
                Me.DGTableau.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CalculAuto, Me.Annee, Me.Salaire, Me.Devise, Me.SalaireReval, Me.TrimCotises, Me.TrimAssimiles, Me.TrimEquivalents, Me.TrimTotaux, Me.StatutCadre, Me.PointsArrcoTA, Me.PointsArrcoT2, Me.PointsAgircTB, Me.PointsAgircTC, Me.TotalPointsArrco, Me.TotalPointsAgirc})
            Else
                IndexColonneRevenuAnnuel = 1
                Me.DGTableau.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Annee, Me.Salaire, Me.Devise, Me.SalaireReval, Me.TrimCotises, Me.TrimAssimiles, Me.TrimEquivalents, Me.TrimTotaux})
            End If

            ' The height allows 20 pixels per row plus a fixed margin. For example, NbAnnees = 62
            ' gives 40 + 63 × 20 + 120 + 25 = 1445.
            _tailleY = 40 + (NbAnnees + 1) * 20 + 120 + 25

            Me.Size = New Size(_tailleX, _tailleY)
            ' Keeps the results panel, 256 by 106 as designed, at the bottom right corner of the
            ' resized control.
            pnlResultats.Location = New System.Drawing.Point((_tailleX - 256), TailleY - 106)
            pnlImpressionNbTrim.Visible = False
            pnlImpressionNbAutresTrim.Visible = False
            ' The label of the average-income total comes from the scheme when it defines one.
            If Not String.IsNullOrEmpty(_regime.LibelleRAM) Then
                lblSAM.Text = _regime.LibelleRAM
            Else
                lblSAM.Text = "Revenu annuel moyen"
            End If
            If _regime.Code = "RG" Then
                Me.DGTableau.Columns("StatutCadre").HeaderCell.Style.BackColor = couleursColonnes
                Me.DGTableau.Columns("PointsArrcoTA").HeaderCell.Style.BackColor = couleursColonnes
                Me.DGTableau.Columns("PointsArrcoT2").HeaderCell.Style.BackColor = couleursColonnes
                Me.DGTableau.Columns("PointsAgircTB").HeaderCell.Style.BackColor = couleursColonnes
                Me.DGTableau.Columns("PointsAgircTC").HeaderCell.Style.BackColor = couleursColonnes
                Me.DGTableau.Columns("TotalPointsArrco").HeaderCell.Style.BackColor = couleursColonnes
                Me.DGTableau.Columns("TotalPointsAgirc").HeaderCell.Style.BackColor = couleursColonnes
            End If
            ' Computed columns get the background passed in, marking them as read-only output.
            Me.DGTableau.Columns("Annee").DefaultCellStyle.BackColor = maCouleurFond
            Me.DGTableau.Columns("SalaireReval").DefaultCellStyle.BackColor = maCouleurFond
            Me.DGTableau.Columns("TrimCotises").DefaultCellStyle.BackColor = maCouleurFond
            Me.DGTableau.Columns("TrimTotaux").DefaultCellStyle.BackColor = maCouleurFond

            If _regime.Code = "RG" Then
                ' Point columns stay white in the RG layout so they look editable; CalculAuto
                ' later greys individual cells.
                Me.DGTableau.Columns("PointsArrcoTA").DefaultCellStyle.BackColor = Color.White
                Me.DGTableau.Columns("PointsArrcoT2").DefaultCellStyle.BackColor = Color.White
                Me.DGTableau.Columns("PointsAgircTB").DefaultCellStyle.BackColor = Color.White
                Me.DGTableau.Columns("PointsAgircTC").DefaultCellStyle.BackColor = Color.White
                Me.DGTableau.Columns("TotalPointsArrco").DefaultCellStyle.BackColor = Color.White
                Me.DGTableau.Columns("TotalPointsAgirc").DefaultCellStyle.BackColor = Color.White
            End If
            tbNbTrimestres.BackColor = maCouleurFond
            tbSAM.BackColor = maCouleurFond

            pnlImpressionNbTrim.BackColor = maCouleurFond
            pnlImpressionNbAutresTrim.BackColor = maCouleurFond
            pnlImpressionSAM.BackColor = maCouleurFond

            Me.DGTableau.Columns("Annee").DefaultCellStyle.ForeColor = maCouleurPolice
            Me.DGTableau.Columns("SalaireReval").DefaultCellStyle.ForeColor = maCouleurPolice
            Me.DGTableau.Columns("TrimCotises").DefaultCellStyle.ForeColor = maCouleurPolice
            Me.DGTableau.Columns("TrimTotaux").DefaultCellStyle.ForeColor = maCouleurPolice

            If _regime.Code = "RG" Then
                Me.DGTableau.Columns("PointsArrcoTA").DefaultCellStyle.ForeColor = Color.Black
                Me.DGTableau.Columns("PointsArrcoT2").DefaultCellStyle.ForeColor = Color.Black
                Me.DGTableau.Columns("PointsAgircTB").DefaultCellStyle.ForeColor = Color.Black
                Me.DGTableau.Columns("PointsAgircTC").DefaultCellStyle.ForeColor = Color.Black
                Me.DGTableau.Columns("TotalPointsArrco").DefaultCellStyle.ForeColor = Color.Black
                Me.DGTableau.Columns("TotalPointsAgirc").DefaultCellStyle.ForeColor = Color.Black
            End If
            tbNbTrimestres.ForeColor = maCouleurPolice
            tbSAM.ForeColor = maCouleurPolice
            ' Chargement des relevés individuel de la carrière depuis l'apparition de la modale
            ChargerHtRelevesCarrieres()
            AfficherDonnees()
            ' Cleared here because the cell writes above count as loading, not as user changes.
            Me.Modifie = False
            AddHandler DGTableau.CellValueChanged, AddressOf DGTableau_CellValueChanged
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.AfficherComposant()")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one stored record into its row and folds its values into the running totals. The row
    ''' is the year minus AnneeDebut; for example, 1998 with a start year of 1975 is row 23, and a
    ''' year before AnneeDebut gives a negative index that throws. Quarter totals are adjusted by
    ''' the difference from the cell's previous content, so writing the same year twice does not
    ''' double count them. The point totals are only ever added to.
    ''' </summary>
    Private Sub AfficherLigneReleve(ByVal monReleveCarriere As ReleveCarriere)
        Dim intPrecedenteValeur As Integer = 0
        Dim intPrecedenteValeurEquivalents As Integer = 0
        Dim indexLigne As Integer = monReleveCarriere.Annee - AnneeDebut
        ' The income is written as text with two decimals.
        DGTableau.Rows(indexLigne).Cells("Salaire").Value = Format(monReleveCarriere.Salaire, "0.00")
        ' The revalued income is shown as text with a " €" suffix.
        DGTableau.Rows(indexLigne).Cells("SalaireReval").Value = monReleveCarriere.SalaireRevalorise & " €"
        DGTableau.Rows(indexLigne).Cells("TrimCotises").Value = monReleveCarriere.TrimCotises
        DGTableau.Rows(indexLigne).Cells("TrimAssimiles").Value = monReleveCarriere.TrimAssimiles
        ' The previous content is read before it is overwritten. An empty or non-numeric cell
        ' leaves the previous value at 0.
        Integer.TryParse(DGTableau.Rows(indexLigne).Cells("TrimEquivalents").Value, intPrecedenteValeurEquivalents)
        DGTableau.Rows(indexLigne).Cells("TrimEquivalents").Value = monReleveCarriere.TrimEquivalents
        Integer.TryParse(DGTableau.Rows(indexLigne).Cells("TrimTotaux").Value, intPrecedenteValeur)
        DGTableau.Rows(indexLigne).Cells("TrimTotaux").Value = monReleveCarriere.TrimTotaux
        If _regime.Code = "RG" Then
            DGTableau.Rows(indexLigne).Cells("StatutCadre").Value = monReleveCarriere.StatutCadre
            DGTableau.Rows(indexLigne).Cells("PointsArrcoTA").Value = monReleveCarriere.PointsArrcoTA
            DGTableau.Rows(indexLigne).Cells("PointsArrcoT2").Value = monReleveCarriere.PointsArrcoT2
            DGTableau.Rows(indexLigne).Cells("PointsAgircTB").Value = monReleveCarriere.PointsAgircTB
            DGTableau.Rows(indexLigne).Cells("PointsAgircTC").Value = monReleveCarriere.PointsAgircTC
            DGTableau.Rows(indexLigne).Cells("TotalPointsArrco").Value = monReleveCarriere.TotalPointsArrco
            DGTableau.Rows(indexLigne).Cells("TotalPointsAgirc").Value = monReleveCarriere.TotalPointsAgirc
            TotalPointsArrcoTA += monReleveCarriere.PointsArrcoTA
            TotalPointsArrcoT2 += monReleveCarriere.PointsArrcoT2
            TotalPointsAgircTB += monReleveCarriere.PointsAgircTB
            TotalPointsAgircTC += monReleveCarriere.PointsAgircTC
            TotalPtsArrco += monReleveCarriere.TotalPointsArrco
            TotalPtsAgirc += monReleveCarriere.TotalPointsAgirc
        End If
        ' For example, a row that held 2 total quarters and now gets 4 raises the total by 2.
        NbTrimestresTotal -= intPrecedenteValeur
        NbTrimestresTotal += monReleveCarriere.TrimTotaux
        NbTrimestresAutresTotal -= intPrecedenteValeurEquivalents
        NbTrimestresAutresTotal += monReleveCarriere.TrimEquivalents
    End Sub
    ''' <summary>
    ''' Affiche les valeurs dans le composant
    ''' </summary>
    Private Sub AfficherDonnees()
        ' Fills every row: stored values when a record exists for that year, zeros otherwise. It
        ' then shades the rows from the current year onward and greys the point cells outside
        ' 2000–2018, and finally refreshes the totals once.
        Dim monReleveCarriere As ReleveCarriere
        Try
            ' Setting RowCount creates one empty row per year, ready to be filled by index.
            Me.DGTableau.RowCount = NbAnnees + 1
            For indexAnnee = 0 To NbAnnees
                DGTableau.Rows(indexAnnee).Cells("Annee").Value = (AnneeDebut + indexAnnee)
                ' Years before 2002 are shown in francs, later years in euros. The same boundary
                ' decides the conversion in CalculerSalaireAnnuelRevalorise.
                If (AnneeDebut + indexAnnee) < 2002 Then
                    DGTableau.Rows(indexAnnee).Cells("Devise").Value = "F"
                Else
                    DGTableau.Rows(indexAnnee).Cells("Devise").Value = "€"
                End If

                ' The study number is part of the key, so records from another study of the same
                ' client are never shown.
                If HtRelevesCarrieres.ContainsKey(Client.Code & ":::" & Regime.Code & ":::" & AnneeDebut + indexAnnee & ":::" & EtudeCourante.Numero) Then
                    monReleveCarriere = HtRelevesCarrieres(Client.Code & ":::" & Regime.Code & ":::" & AnneeDebut + indexAnnee & ":::" & EtudeCourante.Numero)
                    AfficherLigneReleve(monReleveCarriere)
                    ' The helper returns the list with this year's revalued income and quarters
                    ' folded in. The result is reassigned because the call may return a different
                    ' instance.
                    ListeSalairesAnnuels = RetraiteHelper.TrierSalaireRevalorises(monReleveCarriere.Annee, monReleveCarriere.SalaireRevalorise, monReleveCarriere.TrimTotaux, ListeSalairesAnnuels)
                    If FonctionsRetraite.EstClientLURA(ClientEnCours.DateNaissance.Year) Then
                        Dim salaireAnnuel As Double = monReleveCarriere.Salaire
                        Dim trimestresAssimiles As Integer = monReleveCarriere.TrimAssimiles
                        Dim trimestresEquivalents As Integer = monReleveCarriere.TrimEquivalents
                        ' The coefficient and cap are indexed directly, so for a LURA client every
                        ' stored year must exist in both lookups.
                        Dim salaireAnnuelRevaloriseLURA As Double = RetraiteHelper.CalculerSalaireAnnuelRevaloriseLURA(monReleveCarriere.SalaireRevalorise, monReleveCarriere.Annee, HTListePlafondSalaireRevalorise(monReleveCarriere.Annee), HTListeCoefficients(monReleveCarriere.Annee), monReleveCarriere.CodeRegime, monReleveCarriere.CodeClient, Client.DateNaissance.Year, EtudeCourante.Numero, salaireAnnuel, trimestresAssimiles, trimestresEquivalents)
                        Dim minimumTrimestre As Double

                        ' When no minimum is known for the year, the user is told and the LURA
                        ' quarters stay those of the record.
                        If Not ValidationsTrimestres.ContainsKey(monReleveCarriere.Annee) Then
                            MsgBox("Le salaire minimum pour valider un trimestre n'est pas référencé pour l'année " & monReleveCarriere.Annee)
                        Else
                            minimumTrimestre = ValidationsTrimestres(monReleveCarriere.Annee)
                        End If

                        Dim trimestresTotaux As Integer = monReleveCarriere.TrimTotaux
                        If minimumTrimestre > 0 Then trimestresTotaux = RetraiteHelper.CalculerTrimestresTotauxLURA(monReleveCarriere.Annee, salaireAnnuel, trimestresAssimiles, minimumTrimestre, AnneeFin, NbTrimestresMaxDerniereAnnee)
                        MemoriserTrimestresLURA(monReleveCarriere.Annee, trimestresTotaux, trimestresEquivalents)
                        ListeSalairesAnnuelsLURA = RetraiteHelper.TrierSalaireRevalorises(monReleveCarriere.Annee, salaireAnnuelRevaloriseLURA, trimestresTotaux, ListeSalairesAnnuelsLURA)
                    End If
                Else
                    ' Years with no record start at zero. In the RG layout they are also marked as
                    ' executive (StatutCadre = 1).
                    DGTableau.Rows(indexAnnee).Cells("Salaire").Value = 0
                    DGTableau.Rows(indexAnnee).Cells("SalaireReval").Value = "0 €"
                    DGTableau.Rows(indexAnnee).Cells("TrimCotises").Value = 0
                    DGTableau.Rows(indexAnnee).Cells("TrimAssimiles").Value = 0
                    DGTableau.Rows(indexAnnee).Cells("TrimEquivalents").Value = 0
                    DGTableau.Rows(indexAnnee).Cells("TrimTotaux").Value = 0
                    If _regime.Code = "RG" Then
                        DGTableau.Rows(indexAnnee).Cells("StatutCadre").Value = 1
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").Value = 0
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").Value = 0
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").Value = 0
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").Value = 0
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").Value = 0
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").Value = 0
                    End If
                End If

                ' Rows from the current year onward are shaded only when the grid stops at the
                ' full-rate year.
                If Not FonctionsRetraite.EstOuSeraVieux(monCalculateur) AndAlso Not FonctionsRetraite.EstTropJeune(monCalculateur) Then
                    ' With NbAnnees = full-rate year − start year, this reduces to "row year ≥
                    ' current year". For example, start 1980, full rate 2042 and current year 2024
                    ' give the threshold 62 − 19 = 43, so rows 44 to 62 (2024 to 2042) are shaded.
                    If indexAnnee > NbAnnees - (_AnneeFinTauxPlein - Now.Year + 1) Then
                        DGTableau.Rows(indexAnnee).Cells("Annee").Style.BackColor = Me.CouleurFondAlternative
                        DGTableau.Rows(indexAnnee).Cells("SalaireReval").Style.BackColor = Me.CouleurFondAlternative
                        DGTableau.Rows(indexAnnee).Cells("TrimCotises").Style.BackColor = Me.CouleurFondAlternative
                        DGTableau.Rows(indexAnnee).Cells("TrimTotaux").Style.BackColor = Me.CouleurFondAlternative
                        If _regime.Code = "RG" Then
                            DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").Style.BackColor = Me.CouleurFondAlternative
                            DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").Style.BackColor = Me.CouleurFondAlternative
                            DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").Style.BackColor = Me.CouleurFondAlternative
                            DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").Style.BackColor = Me.CouleurFondAlternative
                            DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").Style.BackColor = Me.CouleurFondAlternative
                            DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").Style.BackColor = Me.CouleurFondAlternative
                        End If

                        DGTableau.Rows(indexAnnee).Cells("Annee").Style.ForeColor = Me.CouleurPoliceAlternative
                        DGTableau.Rows(indexAnnee).Cells("SalaireReval").Style.ForeColor = Me.CouleurPoliceAlternative
                        DGTableau.Rows(indexAnnee).Cells("TrimCotises").Style.ForeColor = Me.CouleurPoliceAlternative
                        DGTableau.Rows(indexAnnee).Cells("TrimTotaux").Style.ForeColor = Me.CouleurPoliceAlternative
                        If _regime.Code = "RG" Then
                            DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").Style.ForeColor = Me.CouleurPoliceAlternative
                            DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").Style.ForeColor = Me.CouleurPoliceAlternative
                            DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").Style.ForeColor = Me.CouleurPoliceAlternative
                            DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").Style.ForeColor = Me.CouleurPoliceAlternative
                            DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").Style.ForeColor = Me.CouleurPoliceAlternative
                            DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").Style.ForeColor = Me.CouleurPoliceAlternative
                        End If
                    End If
                End If

                If _regime.Code = "RG" Then
                    ' Before 2000 the automatic point calculation is locked, and the points stay
                    ' for manual entry.
                    If AnneeDebut + indexAnnee < 2000 Then
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("Annee").Style.BackColor = Me.CouleurFondAlternative
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").Style.ForeColor = Color.Gray
                        DGTableau.Rows(indexAnnee).Cells("Annee").Style.ForeColor = Me.CouleurPoliceAlternative
                    ElseIf AnneeDebut + indexAnnee > 2018 Then
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("CalculAuto").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").ReadOnly = True
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").Value = ""
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").Value = ""
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").Value = ""
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").Value = ""
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").Value = ""
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").Value = ""
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").Style.BackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoTA").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsArrcoT2").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTB").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("PointsAgircTC").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsArrco").Style.SelectionBackColor = Color.LightGray
                        DGTableau.Rows(indexAnnee).Cells("TotalPointsAgirc").Style.SelectionBackColor = Color.LightGray
                    End If
                End If
            Next indexAnnee
            ' The totals are written once after all rows rather than after each record.
            ActualiserTotauxReleve()
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.AfficherComposant()")
        End Try
    End Sub

    ''' <summary>
    ''' In the RG layout, hides the CalculAuto check box outside 2000–2018 by filling the cell grey
    ''' and marking it handled, so the default painting is skipped. It also draws a separator above
    ''' the 2000 row and a double border before column 9, and removes the borders of columns 10–15
    ''' after 2018.
    ''' </summary>
    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DGTableau.CellPainting
        If e.RowIndex >= 0 AndAlso e.RowIndex < DGTableau.Rows.Count AndAlso e.ColumnIndex <> -1 Then
            If _regime.Code = "RG" Then
                ' Compares rows with the precomputed 2000 and 2018 row indexes. For example, with
                ' a start year of 1975 the rows below 25 and above 43 get no check box.
                If e.ColumnIndex = 0 AndAlso e.RowIndex > -1 AndAlso (e.RowIndex < _indexAnnee2000 OrElse e.RowIndex > _indexAnnee2018) Then
                    e.Graphics.FillRectangle(Brushes.LightGray, e.CellBounds)
                    e.Handled = True
                    Return
                ElseIf e.ColumnIndex = 0 AndAlso e.RowIndex = _indexAnnee2000 Then
                    e.AdvancedBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.Single
                    Return
                ElseIf e.ColumnIndex = 9 Then
                    e.AdvancedBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.InsetDouble
                ElseIf e.RowIndex > _indexAnnee2018 AndAlso e.ColumnIndex >= 10 AndAlso e.ColumnIndex <= 15 Then
                    e.AdvancedBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.None
                    e.AdvancedBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Calcule le nombre de trimestres totaux pour la ligne concernée. Affiche et retourne nombre de trimestres totaux.
    ''' </summary>
    ''' <param name="indexLigne">Ligne concernée par le calcul du nombre de ligne</param>
    ''' <returns>Nombre de trimestres totaux</returns>
    Private Function CalculerEtAfficherTrimestresTotaux(ByVal indexLigne As Integer, avecTrimestresAssimiles As Boolean) As Integer
        ' On commence par mettre un maximum à 4 trimestres
        Dim nbMaxTrimestres As Integer = 4

        ' On any failure the error is logged and 0 is returned; the totals may then be partly
        ' updated.
        Try
            ' Sauf si l'annee testée (déterminé par le fait que l'indexLigne soit le max) est l'année de référence, auquel cas on 
            ' récupère le nombre de trimestres de la dernière année examinée.
            If indexLigne = AnneeFin - AnneeDebut Then
                nbMaxTrimestres = NbTrimestresMaxDerniereAnnee
            End If
            ' The previous total is read before it is overwritten, so the running total can be
            ' corrected by the difference.
            Dim intPrecedenteValeur As Integer = DGTableau.Rows(indexLigne).Cells("TrimTotaux").Value

            ' Vérification de cohérence des trimestres cotisés/assimilés/totaux.
            If intPrecedenteValeur > (CInt(DGTableau.Rows(indexLigne).Cells("TrimCotises").Value) + CInt(DGTableau.Rows(indexLigne).Cells("TrimAssimiles").Value)) Then
                If avecTrimestresAssimiles Then
                    ' For example, a previous total of 4 with 1 contributed and 0 assimilated
                    ' quarters gives 3 assimilated quarters, and the total stays 4. Without the
                    ' flag the total would drop to 1.
                    DGTableau.Rows(indexLigne).Cells("TrimAssimiles").Value = intPrecedenteValeur - CInt(DGTableau.Rows(indexLigne).Cells("TrimCotises").Value)
                End If
            End If
            ' The total is contributed plus assimilated quarters, capped. For example, 3 + 2 with
            ' a cap of 4 gives 4.
            nbMaxTrimestres = Math.Min(CInt(DGTableau.Rows(indexLigne).Cells("TrimCotises").Value) + CInt(DGTableau.Rows(indexLigne).Cells("TrimAssimiles").Value), nbMaxTrimestres)
            DGTableau.Rows(indexLigne).Cells("TrimTotaux").Value = nbMaxTrimestres

            ' Rows after the year AnneeFin are shown but not counted in the totals.
            If indexLigne <= AnneeFin - AnneeDebut Then
                NbTrimestresTotal -= intPrecedenteValeur
                NbTrimestresTotal += nbMaxTrimestres

                ' The subtracted value is the one captured by CellBeginEdit for a TrimEquivalents
                ' cell; it is used once, for the row being edited, and then cleared.
                If TrimestresEquivalentsPrecedents >= 0 Then
                    NbTrimestresAutresTotal -= TrimestresEquivalentsPrecedents
                    NbTrimestresAutresTotal += CInt(DGTableau.Rows(indexLigne).Cells("TrimEquivalents").Value)
                End If
            End If
            TrimestresEquivalentsPrecedents = -1

            Return nbMaxTrimestres
        Catch ex As Exception
            LoggingManager.LogException(ex, String.Format("ucReleveCarriere.CalculerEtAfficherTrimestresTotaux (ligne : {0})", indexLigne))
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Recomputes one row from its income, in this order: contributed quarters, revalued income,
    ''' total quarters, the revalued-income list, then the LURA lists. Total quarters read the
    ''' TrimCotises cell, so that cell must be written first. Nothing is done when there is no
    ''' current study.
    ''' </summary>
    Private Sub CalculerLigneReleve(ByVal indexLigne As Integer, ByVal salaireAnnuel As Double, avecTrimestresAssimiles As Boolean)
        Dim montantMinimumTrimestre As Double
        Dim salaireAnnuelRevalorise As Double
        If EtudeCourante IsNot Nothing Then
            If Not ValidationsTrimestres.ContainsKey(AnneeDebut + indexLigne) Then
                MsgBox("Le salaire minimum pour valider un trimestre n'est pas référencé pour l'année " & AnneeDebut + indexLigne)
            Else
                montantMinimumTrimestre = ValidationsTrimestres(AnneeDebut + indexLigne)
            End If
            ' The helper derives contributed quarters from the income and the year's minimum, with
            ' the last year capped by NbTrimestresMaxDerniereAnnee; with no minimum the cell keeps
            ' its quarters.
            If montantMinimumTrimestre > 0 Then
                Dim resultatTrimestresCotises As Integer = RetraiteHelper.CalculerTrimestresCotises(salaireAnnuel, (AnneeDebut + indexLigne), montantMinimumTrimestre, Me.AnneeFin, NbTrimestresMaxDerniereAnnee)
                DGTableau.Rows(indexLigne).Cells("TrimCotises").Value = resultatTrimestresCotises
            End If

            ' Filled by reference by CalculerSalaireAnnuelRevalorise, and only for LURA clients;
            ' otherwise they stay 0.
            Dim salaireAnnuelRevaloriseLURA As Double = 0
            Dim salaireAnnuelLURA As Double = 0
            Dim trimestresAssimilesLURA As Integer = 0
            Dim trimestresEquivalentsLURA As Integer = 0

            salaireAnnuelRevalorise = CalculerSalaireAnnuelRevalorise(salaireAnnuel, AnneeDebut + indexLigne, salaireAnnuelRevaloriseLURA, salaireAnnuelLURA, trimestresAssimilesLURA, trimestresEquivalentsLURA)
            ' The revalued income is stored as display text with a " €" suffix, like the stored
            ' records.
            DGTableau.Rows(indexLigne).Cells("SalaireReval").Value = salaireAnnuelRevalorise & " €"
            Dim trimestresTotaux As Integer = CalculerEtAfficherTrimestresTotaux(indexLigne, avecTrimestresAssimiles)
            ListeSalairesAnnuels = RetraiteHelper.TrierSalaireRevalorises(AnneeDebut + indexLigne, salaireAnnuelRevalorise, trimestresTotaux, ListeSalairesAnnuels)
            If FonctionsRetraite.EstClientLURA(ClientEnCours.DateNaissance.Year) Then
                ' The row's assimilated and equivalent quarters are added on top of whatever the
                ' LURA revaluation call returned through these variables.
                trimestresAssimilesLURA += CInt(DGTableau.Rows(indexLigne).Cells("TrimAssimiles").Value)
                trimestresEquivalentsLURA += CInt(DGTableau.Rows(indexLigne).Cells("TrimEquivalents").Value)
                Dim trimestresTotauxLURA As Integer = trimestresTotaux
                If montantMinimumTrimestre > 0 Then trimestresTotauxLURA = RetraiteHelper.CalculerTrimestresTotauxLURA(AnneeDebut + indexLigne, salaireAnnuelLURA, trimestresAssimilesLURA, montantMinimumTrimestre, Me.AnneeFin, NbTrimestresMaxDerniereAnnee)
                MemoriserTrimestresLURA(AnneeDebut + indexLigne, trimestresTotauxLURA, trimestresEquivalentsLURA)
                ListeSalairesAnnuelsLURA = RetraiteHelper.TrierSalaireRevalorises(AnneeDebut + indexLigne, salaireAnnuelRevaloriseLURA, trimestresTotauxLURA, ListeSalairesAnnuelsLURA)

            End If
        End If

    End Sub
    ''' <summary>
    ''' Files a year's LURA quarters by time. Years before the current year go to the acquired and
    ''' equivalent lists; years from the current year up to AnneeFin go to the to-acquire list;
    ''' later years are dropped. For example, with 2024 as the current year and an AnneeFin of 2040,
    ''' 2023 is acquired, 2030 is to acquire and 2041 is ignored. Each entry is removed before it is
    ''' added, so a recompute replaces the year's value.
    ''' </summary>
    Private Sub MemoriserTrimestresLURA(anneeReleve As Integer, totalTrimestresAnneeLURA As Integer, trimestresEquivalentsLURA As Integer)
        If anneeReleve < Now.Year Then

            If ListeTrimestresAcquisLURA.ContainsKey(anneeReleve) Then
                ListeTrimestresAcquisLURA.Remove(anneeReleve)
            End If
            ListeTrimestresAcquisLURA.Add(anneeReleve, totalTrimestresAnneeLURA)
            If ListeTrimestresEquivalentsLURA.ContainsKey(anneeReleve) Then
                ListeTrimestresEquivalentsLURA.Remove(anneeReleve)
            End If
            ListeTrimestresEquivalentsLURA.Add(anneeReleve, trimestresEquivalentsLURA)
        Else
            If anneeReleve <= AnneeFin Then
                If ListeTrimestresAAcquerirLURA.ContainsKey(anneeReleve) Then
                    ListeTrimestresAAcquerirLURA.Remove(anneeReleve)
                End If
                ListeTrimestresAAcquerirLURA.Add(anneeReleve, totalTrimestresAnneeLURA)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recalcule et affiche les opérations suivantes :
    ''' - Calcule des points selon le statut cadre
    ''' - Calcule le nombre de trimestres totaux
    ''' </summary>
    Private Sub ActualiserLigneReleve(ByVal indexLigne As Integer, ByVal salaireAnnuel As Double, avecTrimestresAssimiles As Boolean)

        ' Income, quarters and revalued income are recomputed first. The points below use the same
        ' income.
        CalculerLigneReleve(indexLigne, salaireAnnuel, avecTrimestresAssimiles)

        If _regime.Code = "RG" Then
            ' Points are computed only in the RG layout, only with CalculAuto checked, and only
            ' for years from 2000 up to the year before the current one.
            If CBool(DGTableau.Rows(indexLigne).Cells("CalculAuto").Value) Then
                Dim anneeReleve As Integer = AnneeDebut + indexLigne

                ' Pour les années à partir de 2000, la saisie manuelle des points est empêchée, mais on doit tout de même actualiser les points totaux.
                If anneeReleve >= 2000 Then
                    If anneeReleve < DateTime.Now.Year Then
                        ' The row's old points are removed from the totals before the new ones are
                        ' added, keeping the totals equal to the sum of the grid.
                        Dim anciennePointsArrcoTA As Double = DGTableau.Rows(indexLigne).Cells("PointsArrcoTA").Value
                        Dim anciennePointsArrcoT2 As Double = DGTableau.Rows(indexLigne).Cells("PointsArrcoT2").Value
                        Dim anciennePointsAgircTB As Double = DGTableau.Rows(indexLigne).Cells("PointsAgircTB").Value
                        Dim anciennePointsAgircTC As Double = DGTableau.Rows(indexLigne).Cells("PointsAgircTC").Value
                        TotalPointsArrcoTA -= anciennePointsArrcoTA
                        TotalPointsArrcoT2 -= anciennePointsArrcoT2
                        TotalPointsAgircTB -= anciennePointsAgircTB
                        TotalPointsAgircTC -= anciennePointsAgircTC

                        ' The executive flag decides which point types the calculator produces for
                        ' this year.
                        Dim estCadre As Boolean = DGTableau.Rows(indexLigne).Cells("StatutCadre").Value

                        Dim pointsTA As Double = CalculerPointsArrcoAgirc(anneeReleve, salaireAnnuel, estCadre, DorvoTor.eTypePointArrcoAgirc.ArrcoTA)
                        Dim pointsT2 As Double = CalculerPointsArrcoAgirc(anneeReleve, salaireAnnuel, estCadre, DorvoTor.eTypePointArrcoAgirc.ArrcoT2)
                        Dim pointsTB As Double = CalculerPointsArrcoAgirc(anneeReleve, salaireAnnuel, estCadre, DorvoTor.eTypePointArrcoAgirc.AgircTB)
                        Dim pointsTC As Double = CalculerPointsArrcoAgirc(anneeReleve, salaireAnnuel, estCadre, DorvoTor.eTypePointArrcoAgirc.AgircTC)

                        DGTableau.Rows(indexLigne).Cells("PointsArrcoTA").Value = pointsTA
                        DGTableau.Rows(indexLigne).Cells("PointsArrcoT2").Value = pointsT2
                        DGTableau.Rows(indexLigne).Cells("PointsAgircTB").Value = pointsTB
                        DGTableau.Rows(indexLigne).Cells("PointsAgircTC").Value = pointsTC
                        ' Each row total is the sum of its two tranches, matching how the overall
                        ' totals are rebuilt below.
                        DGTableau.Rows(indexLigne).Cells("TotalPointsArrco").Value = pointsTA + pointsT2
                        DGTableau.Rows(indexLigne).Cells("TotalPointsAgirc").Value = pointsTB + pointsTC

                        TotalPointsArrcoTA += pointsTA
                        TotalPointsArrcoT2 += pointsT2
                        TotalPointsAgircTB += pointsTB
                        TotalPointsAgircTC += pointsTC

                        TotalPtsArrco = TotalPointsArrcoTA + TotalPointsArrcoT2
                        TotalPtsAgirc = TotalPointsAgircTB + TotalPointsAgircTC
                    End If
                End If
            End If
        End If

        ' The totals are refreshed after every row update, whatever the scheme.
        ActualiserTotauxReleve()
    End Sub
    ''' <summary>
    ''' Calcule les points Arrco ou Agirc selon les données saisies
    ''' </summary>
    ''' <param name="anneeReleve">Année concernée par le calcul.</param>
    ''' <param name="salaireAnnuel">Revenu annuel de l'année</param>
    ''' <param name="estCadre">Statut cadre de l'année</param>
    ''' <param name="typePoint">Type de points à calculer</param>
    Private Function CalculerPointsArrcoAgirc(ByVal anneeReleve As Integer, ByVal salaireAnnuel As Double, ByVal estCadre As Boolean, ByVal typePoint As DorvoTor.eTypePointArrcoAgirc) As Double
        ' Computes one kind of points by putting the executive status ("Oui" or "Non"), the income
        ' and the year into the calculator's temporary answers, forcing a recalculation, and
        ' evaluating the rubric chosen by the point type. The text result is parsed and rounded to
        ' two decimals away from zero; for example, 12.345 becomes 12.35. Text that does not
        ' parse, an unknown point type, or any exception gives 0.
        Dim pointsArrcoAgirc As Double = 0
        Dim resultatCalcul As String = String.Empty
        Try
            Dim reponseStatutCadre As String = "Oui"
            If Not estCadre Then
                reponseStatutCadre = "Non"
            End If

            monCalculateur.TempReponsesAuxQuestions.Item(1435) = New ZendaTro.Reponse("1435", ClientEnCours.Code, EtudeCourante.Numero(), reponseStatutCadre, "", Date.Now, "", False)
            monCalculateur.TempReponsesAuxQuestions.Item(1433) = New ZendaTro.Reponse("1433", ClientEnCours.Code, EtudeCourante.Numero(), salaireAnnuel.ToString, "", Date.Now, "", False)
            monCalculateur.TempReponsesAuxQuestions.Item(1434) = New ZendaTro.Reponse("1434", ClientEnCours.Code, EtudeCourante.Numero(), anneeReleve.ToString, "", Date.Now, "", False)
            ' Forces the calculator to recompute with the temporary answers instead of reusing
            ' earlier results.
            monCalculateur.forcerrecalcul = True

            Select Case typePoint
                Case DorvoTor.eTypePointArrcoAgirc.ArrcoTA
                    monCalculateur.CalculRubrique(385963, resultatCalcul, 385963)
                Case DorvoTor.eTypePointArrcoAgirc.ArrcoT2
                    monCalculateur.CalculRubrique(385976, resultatCalcul, 385976)
                Case DorvoTor.eTypePointArrcoAgirc.AgircTB
                    monCalculateur.CalculRubrique(386008, resultatCalcul, 386008)
                Case DorvoTor.eTypePointArrcoAgirc.AgircTC
                    monCalculateur.CalculRubrique(386344, resultatCalcul, 386344)
                Case Else
                    Return 0
            End Select
            monCalculateur.forcerrecalcul = False

            If Double.TryParse(resultatCalcul, pointsArrcoAgirc) Then
                Return Math.Round(pointsArrcoAgirc, 2, MidpointRounding.AwayFromZero)
            Else
                Return 0
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucReleveCarriere.CalculerPointsArrcoAgirc")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Actualise les totaux du relevé : nombre de trimestres totaux et autres trimestres
    ''' </summary>
    Private Sub ActualiserTotauxReleve()
        ' Shows the quarter totals and copies them into the calculator data under the codes the
        ' scheme defines. Other quarters are copied only when the scheme defines a data code for
        ' them.
        Me.tbNbTrimestres.Text = NbTrimestresTotal
        monCalculateur.HtDonnees(_regime.DonneeNbTrimestres.codeDonnee).valeurNumerique = NbTrimestresTotal
        Me.txtTotalAutresTrimestres.Text = NbTrimestresAutresTotal
        If _regime.DonneeAutresTrimestres IsNot Nothing Then
            monCalculateur.HtDonnees(_regime.DonneeAutresTrimestres.codeDonnee).valeurNumerique = NbTrimestresAutresTotal
        End If
    End Sub

    ''' <summary>
    ''' Computes the average income over the best years and writes it to the calculator data and,
    ''' when the scheme asks for it, to a summary answer. It also saves the total number of quarters
    ''' worked, then uses the LURA list for LURA clients and this control's own list otherwise,
    ''' keeping only years before AnneeFin. The number of years is prorated from the quarters before
    ''' the helper computes the average, with the current year's cap as the ceiling.
    ''' </summary>
    Public Function CalculerSAM() As Double
        Dim sam As Double
        ' Récupère le nombre de meilleures années à retenir.
        Dim nombreMeilleuresAnnees As Integer = RetraiteHelper.ObtenirNombreMeilleuresAnnees(ClientEnCours.DateNaissance.Year, _regime.Code)
        ' Récupère le nombre total de trimestres.
        Dim trimestresTotauxTravailles As Integer = RetraiteHelper.ObtenirNombreTrimestresTravailles(ClientEnCours.Code, AnneeFin)
        AffecterNombreTotalTrimestresTravailles(trimestresTotauxTravailles)
        Dim dicoSalairesAAppliquer As Dictionary(Of Integer, Double)

        If FonctionsRetraite.EstClientLURA(Client.DateNaissance.Year) Then
            dicoSalairesAAppliquer = ListeSalairesAnnuelsLURA
        Else
            dicoSalairesAAppliquer = ListeSalairesAnnuels
        End If
        ' Counts the listed years before the end year. This count is passed to the proration
        ' helper.
        Dim nombreAnnesTravailleesAvantAnneeDepart As Integer = dicoSalairesAAppliquer.Where(Function(kvp) kvp.Key < Me.AnneeFin).Count
        Dim nombreAnneesProratise As Integer = RetraiteHelper.CalculerNombreAnneesProratise(nombreMeilleuresAnnees, trimestresTotauxTravailles, NbTrimestresTotal, nombreAnnesTravailleesAvantAnneeDepart, ClientEnCours.DateNaissance.Year)

        ' The ceiling is the current calendar year's cap, so that year must exist in the lookup.
        Dim valeurPlafondEnCoursSSI As Double = HTListePlafondSalaireRevalorise(Now.Year)
        sam = RetraiteHelper.CalculerSAM(nombreMeilleuresAnnees, nombreAnneesProratise, (From kvp In dicoSalairesAAppliquer Where kvp.Key < Me.AnneeFin).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value), valeurPlafondEnCoursSSI)
        ' A NaN result fails the comparison too, so a negative or undefined average becomes 0.
        If Not (sam >= 0) Then sam = 0

        monCalculateur.HtDonnees(_regime.DonneeSalaireAnnuelMoyen.codeDonnee).valeurNumerique = sam
        ' Ecriture du résultat du calcul dans la base de données
        If _regime.QuestionSAMSynthese IsNot Nothing Then
            ' Falls back to the client's latest study when no study is open. With no study at all,
            ' the answer is not written.
            Dim numeroEtude As Integer?
            If EtudeCourante IsNot Nothing Then
                numeroEtude = EtudeCourante.Numero
            Else
                numeroEtude = ZendaTro.Etude.ObtenirNumeroDerniereEtudeDordabex(_client.Code)
            End If
            If numeroEtude.HasValue Then
                ' The stored answer is rounded up to a whole amount; for example, 1234.2 is stored
                ' as "1235". The value returned keeps its decimals.
                Dim maReponse As New ZendaTro.Reponse(_regime.QuestionSAMSynthese.CodeQuestion, _client.Code, numeroEtude, Math.Ceiling(sam).ToString, "", Now)
                maReponse.modifie = True

                ' Update du Dico. Il faut qu'il reste cohérent avec le dico HT lors de la sauvegarde.
                ' On fait donc les memes choses car la sauvegarde se fait sur le HT mais la recuperation sur le dico
                ' (il faut supprimer avant l'enregistrement l'element du dico si il existe puis le MAJ avec c'est valeur) 
                If monCalculateur.ReponsesAuxQuestions.ContainsKey(_regime.QuestionSAMSynthese.CodeQuestion) Then
                    monCalculateur.ReponsesAuxQuestions.Remove(_regime.QuestionSAMSynthese.CodeQuestion)
                End If
                monCalculateur.ReponsesAuxQuestions.Add(_regime.QuestionSAMSynthese.CodeQuestion, maReponse)
            End If
        End If
        Return sam
    End Function
    ''' <summary>
    ''' Calcule de salaire annuel revalorisé
    ''' </summary>
    Private Function CalculerSalaireAnnuelRevalorise(ByVal salaireAnnuel As Double, ByVal anneeReleve As Integer, ByRef salaireAnnuelRevaloriseLURA As Double, ByRef salaireAnnuelLURA As Double, ByRef trimestresAssimilesLURA As Integer, ByRef trimestresEquivalentsLURA As Integer) As Double
        ' Converts francs for years before 2002, applies the year's coefficient and caps the
        ' result at the year's cap. For example, 100000 francs with a coefficient of 1.2 gives
        ' about 18293.88 €, which a cap of 17000 lowers to 17000. For LURA clients it also fills
        ' the ByRef outputs from the helper.
        Dim salaireAnnuelRevalorise As Double = 0

        Dim plafondSalaireAnnee As Double = CDbl(Me.HTListePlafondSalaireRevalorise(anneeReleve))
        Dim coeffRevalorisation As Double = CDbl(Me.HTListeCoefficients(anneeReleve))
        If anneeReleve < 2002 Then
            ' The product is formatted with the culture's currency format before being assigned
            ' back to a Double, so it is rounded to that format's decimals.
            salaireAnnuelRevalorise = String.Format("{0:c}", salaireAnnuel / 6.55957 * coeffRevalorisation)
        Else
            salaireAnnuelRevalorise = String.Format("{0:c}", salaireAnnuel * coeffRevalorisation)
        End If        ' 6.55957 = taux de conversion Francs <=> Euros
        ' The cap is applied after rounding. The capped value is the one passed to the LURA helper
        ' below.
        If salaireAnnuelRevalorise > plafondSalaireAnnee Then salaireAnnuelRevalorise = plafondSalaireAnnee
        If FonctionsRetraite.EstClientLURA(ClientEnCours.DateNaissance.Year) Then
            salaireAnnuelLURA = salaireAnnuel
            salaireAnnuelRevaloriseLURA = RetraiteHelper.CalculerSalaireAnnuelRevaloriseLURA(salaireAnnuelRevalorise, anneeReleve, plafondSalaireAnnee, coeffRevalorisation, Regime.Code, ClientEnCours.Code, ClientEnCours.DateNaissance.Year, EtudeCourante.Numero, salaireAnnuelLURA, trimestresAssimilesLURA, trimestresEquivalentsLURA)
        End If


        Return salaireAnnuelRevalorise
    End Function

    ''' <summary>
    ''' Stores the total quarters worked in the calculator's answer 806, creating that answer for
    ''' the current study when missing. The answer is removed and re-added so the dictionary holds
    ''' the updated instance, and Update then saves it.
    ''' </summary>
    Private Sub AffecterNombreTotalTrimestresTravailles(ByVal nbTrimestresTravailles As Integer)
         Dim maReponse As ZendaTro.Reponse

         If monCalculateur.ReponsesAuxQuestions.ContainsKey(806) Then
             ' on retire l'enregistrement et on le remet à jour
             maReponse = monCalculateur.ReponsesAuxQuestions(806)
             monCalculateur.ReponsesAuxQuestions.Remove(806)
         Else
             maReponse = New ZendaTro.Reponse("806", _client.Code, EtudeCourante.Numero, "0", "", Date.Now)
         End If

         maReponse.Libelle = nbTrimestresTravailles
         maReponse.modifie = True
         monCalculateur.ReponsesAuxQuestions.Add(806, maReponse)
         maReponse.Update()
    End Sub


    ''' <summary>
    ''' Replaces every saved record of this scheme, client and study with the non-empty grid rows.
    ''' It then writes the acquired and to-acquire quarter totals and, in the RG layout, the point
    ''' sums by period as calculator answers. When a study is open it reloads the records and forces
    ''' a rebuild of the career periods. It returns False only when an exception escapes; a failed
    ''' row insert is reported and the loop continues.
    ''' </summary>
    Public Function SauvegarderReleve() As Boolean
        Try
            Dim trimAcquis As Integer = 0
            Dim trimAAcquerir As Integer = 0
            Dim monReleveCarriere As ReleveCarriere
            Dim maReponse As ZendaTro.Reponse
            Dim sommePointsArrcoTA As Double
            Dim sommePointsArrcoT2 As Double
            Dim sommePointsAgircTB As Double
            Dim sommePointsAgircTC As Double

            Dim sommePointsArrcoTA_2012_2018 As Double
            Dim sommePointsArrcoT2_2012_2018 As Double
            Dim sommePointsAgircTB_2012_2018 As Double
            Dim sommePointsAgircTC_2012_2018 As Double

            Dim sommePointsArrcoTA_plus2018 As Double
            Dim sommePointsArrcoT2_plus2018 As Double
            Dim sommePointsAgircTB_plus2018 As Double
            Dim sommePointsAgircTC_plus2018 As Double

            ' Falls back to the client's latest study. The delete and the inserts use that same
            ' number.
            Dim numeroEtude As Integer?
            If EtudeCourante IsNot Nothing Then
                numeroEtude = EtudeCourante.Numero
            Else
                numeroEtude = ZendaTro.Etude.ObtenirNumeroDerniereEtudeDordabex(_client.Code)
            End If
            ' Everything for the study is deleted first, so rows cleared in the grid disappear
            ' from storage.
            ReleveCarriere.DeleteReleveCarriere(_regime.Code, ClientEnCours.Code, 0,, numeroEtude)

            For i = 0 To DGTableau.RowCount - 1

                ' The test is on cell text, so only the exact text "0" counts as empty. A year is
                ' saved as soon as its income, assimilated quarters or equivalent quarters differ
                ' from that text.
                If CStr(DGTableau.Rows(i).Cells("Salaire").Value) <> "0" OrElse CStr(DGTableau.Rows(i).Cells("TrimAssimiles").Value) <> "0" OrElse CStr(DGTableau.Rows(i).Cells("TrimEquivalents").Value) <> "0" Then
                    monReleveCarriere = New ReleveCarriere(DGTableau.Rows(i).Cells("Annee").Value, _regime.Code, _client.Code)
                    monReleveCarriere.Salaire = DGTableau.Rows(i).Cells("Salaire").Value
                    monReleveCarriere.SalaireRevalorise = DGTableau.Rows(i).Cells("SalaireReval").Value
                    monReleveCarriere.TrimCotises = DGTableau.Rows(i).Cells("TrimCotises").Value
                    monReleveCarriere.TrimAssimiles = DGTableau.Rows(i).Cells("TrimAssimiles").Value
                    monReleveCarriere.TrimEquivalents = DGTableau.Rows(i).Cells("TrimEquivalents").Value
                    monReleveCarriere.TrimTotaux = DGTableau.Rows(i).Cells("TrimTotaux").Value

                    If _regime.Code = "RG" Then
                        monReleveCarriere.StatutCadre = DGTableau.Rows(i).Cells("StatutCadre").Value
                        ' SAUVEGARDE DES POINTS AVANT 2019 UNIQUEMENT, CAR MODIFICATION DES POINTS ARRCO/AGIRC
                        If monReleveCarriere.Annee < 2019 Then
                            ' Points are saved only for years before 2019, so the "plus2018" sums
                            ' below only receive years after the current year and before 2019.
                            monReleveCarriere.PointsArrcoTA = DGTableau.Rows(i).Cells("PointsArrcoTA").Value
                            monReleveCarriere.PointsArrcoT2 = DGTableau.Rows(i).Cells("PointsArrcoT2").Value
                            monReleveCarriere.PointsAgircTB = DGTableau.Rows(i).Cells("PointsAgircTB").Value
                            monReleveCarriere.PointsAgircTC = DGTableau.Rows(i).Cells("PointsAgircTC").Value
                            monReleveCarriere.TotalPointsArrco = DGTableau.Rows(i).Cells("TotalPointsArrco").Value
                            monReleveCarriere.TotalPointsAgirc = DGTableau.Rows(i).Cells("TotalPointsAgirc").Value
                            ' The sums are split into years before 2012, years from 2012 to the
                            ' current year, and later years. For example, with 2024 as the current
                            ' year, 2015 falls in the middle sum.
                            If monReleveCarriere.Annee < 2012 Then
                                sommePointsArrcoTA += monReleveCarriere.PointsArrcoTA
                                sommePointsArrcoT2 += monReleveCarriere.PointsArrcoT2
                                sommePointsAgircTB += monReleveCarriere.PointsAgircTB
                                sommePointsAgircTC += monReleveCarriere.PointsAgircTC
                            ElseIf monReleveCarriere.Annee >= 2012 Then
                                If monReleveCarriere.Annee < DateTime.Now.Year + 1 Then
                                    sommePointsArrcoTA_2012_2018 += monReleveCarriere.PointsArrcoTA
                                    sommePointsArrcoT2_2012_2018 += monReleveCarriere.PointsArrcoT2
                                    sommePointsAgircTB_2012_2018 += monReleveCarriere.PointsAgircTB
                                    sommePointsAgircTC_2012_2018 += monReleveCarriere.PointsAgircTC
                                Else
                                    sommePointsArrcoTA_plus2018 += monReleveCarriere.PointsArrcoTA
                                    sommePointsArrcoT2_plus2018 += monReleveCarriere.PointsArrcoT2
                                    sommePointsAgircTB_plus2018 += monReleveCarriere.PointsAgircTB
                                    sommePointsAgircTC_plus2018 += monReleveCarriere.PointsAgircTC
                                End If
                            End If
                        End If
                    End If
                    monReleveCarriere.NumEtude = numeroEtude
                    ' calcul du nombre total de trimestres acquis et du total des trimestres à acquérir
                    If monReleveCarriere.Annee < DateTime.Now.Year Then
                        trimAcquis += monReleveCarriere.TrimTotaux
                    ElseIf monReleveCarriere.Annee <= AnneeFin Then
                        trimAAcquerir += monReleveCarriere.TrimTotaux
                    End If

                    ' An insert returning -1 is reported for that year only, and the remaining
                    ' rows are still saved.
                    If monReleveCarriere.InsertReleveCarriere = -1 Then
                        MsgBox("Erreur lors de l'enregistrement pour la ligne " & monReleveCarriere.Annee)
                    End If
                End If
            Next i

            ' enregistrement des totaux
            If numeroEtude.HasValue Then
                ' Total des trimestres acquis
                If _regime.QuestionTrimAcquisSynthese IsNot Nothing Then
                    ' The old acquired total is always removed, but the new one is added only when
                    ' it is positive, so a career with no past quarters ends with no answer.
                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(_regime.QuestionTrimAcquisSynthese.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_regime.QuestionTrimAcquisSynthese.CodeQuestion)
                    End If
                    maReponse = New ZendaTro.Reponse(_regime.QuestionTrimAcquisSynthese.CodeQuestion, _client.Code, numeroEtude, trimAcquis, "", Date.Now)
                    maReponse.modifie = True
                    If trimAcquis > 0 Then
                        monCalculateur.ReponsesAuxQuestions.Add(_regime.QuestionTrimAcquisSynthese.CodeQuestion, maReponse)
                    End If
                End If
                ' Total des trimestres à acquérir

                If _regime.QuestionTrimAAcquerirSynthese IsNot Nothing Then
                    ' The to-acquire total is always replaced, even when it is 0.
                    maReponse = New ZendaTro.Reponse(_regime.QuestionTrimAAcquerirSynthese.CodeQuestion, _client.Code, numeroEtude, trimAAcquerir, "", Date.Now)
                    maReponse.modifie = True
                    If monCalculateur.ReponsesAuxQuestions.ContainsKey(_regime.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                        monCalculateur.ReponsesAuxQuestions.Remove(_regime.QuestionTrimAAcquerirSynthese.CodeQuestion)
                    End If
                    monCalculateur.ReponsesAuxQuestions.Add(_regime.QuestionTrimAAcquerirSynthese.CodeQuestion, maReponse)
                End If

                If _regime.Code = "RG" Then
                    monCalculateur.AffecterValeurAUneReponse(732, sommePointsArrcoTA, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(1437, sommePointsArrcoT2, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(734, sommePointsAgircTB, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(735, sommePointsAgircTC, False, _client.Code, numeroEtude, True)

                    monCalculateur.AffecterValeurAUneReponse(1240, sommePointsArrcoTA_2012_2018, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(1438, sommePointsArrcoT2_2012_2018, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(1241, sommePointsAgircTB_2012_2018, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(1242, sommePointsAgircTC_2012_2018, False, _client.Code, numeroEtude, True)

                    monCalculateur.AffecterValeurAUneReponse(1439, sommePointsArrcoTA_plus2018, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(1440, sommePointsArrcoT2_plus2018, False, _client.Code, numeroEtude, True)
                    monCalculateur.AffecterValeurAUneReponse(1441, sommePointsAgircTB_plus2018, False, _client.Code, numeroEtude, True)
                End If
            End If
            ' The records are reloaded so the period rebuild reads what was just saved. Forcer =
            ' True rebuilds the periods even if nothing was marked modified.
            If EtudeCourante IsNot Nothing Then
                ChargerHtRelevesCarrieres()
                MettreAJourPeriodesHT(monCalculateur.htCarrieres, monCalculateur.tableIndexCarrieres, True)
            End If


            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcReleveCarriere.SauvegardeReleve")
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Loads the records for the current client, scheme and study, or an empty dictionary when the
    ''' scheme or client has no code. The current study must exist, because its number is read here.
    ''' </summary>
    Private Sub ChargerHtRelevesCarrieres()
        If (_regime IsNot Nothing AndAlso Not String.IsNullOrEmpty(_regime.Code)) And (_client IsNot Nothing AndAlso Not String.IsNullOrEmpty(_client.Code)) Then
            HtRelevesCarrieres = ReleveCarriere.ListeRelevesCarrieres(_client.Code, _regime.Code, -1, EtudeCourante.Numero)
        Else
            HtRelevesCarrieres = New Dictionary(Of String, ReleveCarriere)
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the client's career periods for this scheme from the records when the record has
    ''' been modified or the rebuild is forced. It removes the old periods, walks the years from the
    ''' earliest record to AnneeFin, and merges consecutive non-empty years into one period. A
    ''' period closes on an empty or missing year, or at the previous calendar year, and its income
    ''' becomes the yearly average. The index table is regenerated in every case.
    ''' </summary>
    Private Sub MettreAJourPeriodesHT(ByRef htCarrieresPeriodes As Hashtable, ByRef maDataTable As DataTable, Optional ByRef Forcer As Boolean = False)
        ' Mise à jour des périodes de carrière à partir des relevés de carrière saisis
        Dim codeEtude As Integer

        Dim carrieresTemp As CarrieresPeriodes = Nothing
        Dim alpaAnnee As Date
        Dim nbAnneesIntitule As Integer

        Try
            Dim numeroEtude As Integer?
            If EtudeCourante IsNot Nothing Then
                numeroEtude = EtudeCourante.Numero
            Else
                numeroEtude = ZendaTro.Etude.ObtenirNumeroDerniereEtudeDordabex(_client.Code)
            End If

            ' Without a change and without Forcer, only the index table is regenerated below.
            If _Modifie Or Forcer Then
                If numeroEtude.HasValue Then
                    ' codeEtude stays 0 when there is no study, and record keys are then looked up
                    ' with study 0.
                    codeEtude = numeroEtude.Value
                End If
                Dim anneeMin As Integer = ReleveCarriere.ObtenirAnneeMinOuMaxReleve(False, ClientEnCours.Code, Regime.Code, codeEtude)
                Dim anneeMax As Integer = AnneeFin

                ' The filter is built by concatenating the client and scheme codes into the
                ' expression.
                Dim toutesLesCarrieres() As DataRow = maDataTable.Select("Client = '" & ClientEnCours.Code & "' AND Regime ='" & Regime.Code & "'")

                If toutesLesCarrieres.Length > 0 Then
                    ' on efface les carrieres pour les reconstruire avec les données du relevé
                    For Each rowSupp As DataRow In toutesLesCarrieres
                        ' The scheme's periods are all removed first, so periods that no longer
                        ' match any record do not survive.
                        htCarrieresPeriodes.Remove(rowSupp("CleCarriere"))
                    Next rowSupp
                End If

                For anneeEvaluee = anneeMin To anneeMax
                    ' The date is converted from text. Day and month are both 1, so the result is
                    ' the same whatever the day/month order of the culture.
                    alpaAnnee = "01/01/" + CStr(anneeEvaluee)


                    Dim relevecarriereClePourCarrieres As ReleveCarriere = Nothing
                    If Me.HtRelevesCarrieres.ContainsKey(Me.Client.Code & ":::" & Me.Regime.Code & ":::" & CStr(anneeEvaluee) & ":::" & codeEtude) Then
                        relevecarriereClePourCarrieres = Me.HtRelevesCarrieres(Me.Client.Code & ":::" & Me.Regime.Code & ":::" & CStr(anneeEvaluee) & ":::" & codeEtude)
                    End If

                    If carrieresTemp Is Nothing Then ' il n'y a pas de periode en cours
                        If relevecarriereClePourCarrieres IsNot Nothing Then ' il y a un releve pour l'annee en cours
                            ' A year opens a period only when its total quarters, revalued income
                            ' or equivalent quarters are non-zero.
                            If relevecarriereClePourCarrieres.TrimTotaux <> 0 OrElse relevecarriereClePourCarrieres.SalaireRevalorise <> 0 OrElse relevecarriereClePourCarrieres.TrimEquivalents <> 0 Then
                                ' on a pas de periode en cours mais/et on a un releve avec des informations donc creation d'une periode
                                carrieresTemp = New CarrieresPeriodes(ClientEnCours.Code, Me._regime, alpaAnnee, alpaAnnee)
                                carrieresTemp.Revenus = relevecarriereClePourCarrieres.Salaire
                                carrieresTemp.NbTrimestres = relevecarriereClePourCarrieres.TrimTotaux
                                carrieresTemp.TrimCotises = relevecarriereClePourCarrieres.TrimCotises
                                carrieresTemp.TrimAssimiles = relevecarriereClePourCarrieres.TrimAssimiles
                                carrieresTemp.TrimEquivalents = relevecarriereClePourCarrieres.TrimEquivalents
                                carrieresTemp.NumEtude = numeroEtude.Value
                                If _regime.Code = "RG" Then
                                    carrieresTemp.PointsArrcoTA = relevecarriereClePourCarrieres.PointsArrcoTA
                                    carrieresTemp.PointsArrcoT2 = relevecarriereClePourCarrieres.PointsArrcoT2
                                    carrieresTemp.PointsAgircTB = relevecarriereClePourCarrieres.PointsAgircTB
                                    carrieresTemp.PointsAgircTC = relevecarriereClePourCarrieres.PointsAgircTC
                                    carrieresTemp.TotalPointsArrco = relevecarriereClePourCarrieres.TotalPointsArrco
                                    carrieresTemp.TotalPointsAgirc = relevecarriereClePourCarrieres.TotalPointsAgirc
                                End If
                            End If
                        End If
                    ElseIf relevecarriereClePourCarrieres Is Nothing OrElse (relevecarriereClePourCarrieres.TrimTotaux = 0 AndAlso relevecarriereClePourCarrieres.SalaireRevalorise = 0 AndAlso relevecarriereClePourCarrieres.TrimEquivalents = 0) Then
                        ' une periode est en cours et il n'y a pas de relevé pour l'année en cours ou il y en a un mais vide 
                        ' donc on calcule le salaire moyen annuel de la periode et on la sauvegarde 
                        nbAnneesIntitule = carrieresTemp.DateFin.Year - carrieresTemp.DateDebut.Year + 1
                        ' For example, 2010 at 20000 and 2011 at 22000, followed by an empty 2012,
                        ' give one period from 2010 to 2011 with an income of 42000 / 2 = 21000.
                        carrieresTemp.Revenus /= nbAnneesIntitule
                        ' on supprime cette periode du hashtable si elle existe deja puis on la recree
                        If htCarrieresPeriodes.ContainsKey(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & codeEtude) Then
                            htCarrieresPeriodes.Remove(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & codeEtude)
                        End If
                        htCarrieresPeriodes.Add(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & codeEtude, carrieresTemp)
                        carrieresTemp = Nothing
                    Else
                        'il y a une periode en cours et des infos dans l'annee en cours donc modification de la periode
                        carrieresTemp.DateFin = alpaAnnee
                        ' Income is summed while the period runs and divided by its number of
                        ' years when it closes.
                        carrieresTemp.Revenus += relevecarriereClePourCarrieres.Salaire
                        carrieresTemp.NbTrimestres += relevecarriereClePourCarrieres.TrimTotaux
                        carrieresTemp.TrimCotises += relevecarriereClePourCarrieres.TrimCotises
                        carrieresTemp.TrimAssimiles += relevecarriereClePourCarrieres.TrimAssimiles
                        carrieresTemp.TrimEquivalents += relevecarriereClePourCarrieres.TrimEquivalents
                        carrieresTemp.NumEtude = numeroEtude.Value
                        If _regime.Code = "RG" Then
                            carrieresTemp.PointsArrcoTA += relevecarriereClePourCarrieres.PointsArrcoTA
                            carrieresTemp.PointsArrcoT2 += relevecarriereClePourCarrieres.PointsArrcoT2
                            carrieresTemp.PointsAgircTB += relevecarriereClePourCarrieres.PointsAgircTB
                            carrieresTemp.PointsAgircTC += relevecarriereClePourCarrieres.PointsAgircTC
                            carrieresTemp.TotalPointsArrco += relevecarriereClePourCarrieres.TotalPointsArrco
                            carrieresTemp.TotalPointsAgirc += relevecarriereClePourCarrieres.TotalPointsAgirc
                        End If
                    End If
                    If carrieresTemp IsNot Nothing Then
                        ' si la periode n'a pas été ajoutée et qu'elle doit l'etre 
                        ' car le dernier releve de carriere est celui de l'année passée
                        If alpaAnnee.Year = Now.Year - 1 Then
                            ' on cloture la periode en cours
                            nbAnneesIntitule = carrieresTemp.DateFin.Year - carrieresTemp.DateDebut.Year + 1
                            carrieresTemp.Revenus /= nbAnneesIntitule
                            ' on supprime cette periode du hashtable si elle existe deja puis on la recree
                            If htCarrieresPeriodes.ContainsKey(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & carrieresTemp.NumEtude) Then
                                htCarrieresPeriodes.Remove(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & carrieresTemp.NumEtude)
                            End If
                            htCarrieresPeriodes.Add(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & carrieresTemp.NumEtude, carrieresTemp)
                            carrieresTemp = Nothing
                        End If
                    End If
                Next anneeEvaluee
                ' A period still open after the last year is closed and added here.
                If carrieresTemp IsNot Nothing Then
                    nbAnneesIntitule = carrieresTemp.DateFin.Year - carrieresTemp.DateDebut.Year + 1
                    carrieresTemp.Revenus /= nbAnneesIntitule
                    htCarrieresPeriodes.Add(carrieresTemp.ClientID & ":::" & carrieresTemp.LeRegime.Code & ":::" & carrieresTemp.DateDebut.Year & ":::" & carrieresTemp.NumEtude, carrieresTemp)
                End If

            End If
            maDataTable = CarrieresPeriodes.creetableIndex(htCarrieresPeriodes)
            ' Reset here because the periods now match the saved records.
            _Modifie = False
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.MettreAJourPeriodesHT")

        End Try
    End Sub

#Region "Impression"

    ''' <summary>
    ''' The bitmap must be built before printing, since ImpressionDirecte only prints _monBitmap.
    ''' </summary>
    Private Sub btnImprimer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImprimer.Click
        PreparationImpression()

        ImpressionDirecte()
    End Sub

    ''' <summary>
    ''' Prints the prepared bitmap through Word: it checks that Word is present and that a bitmap
    ''' exists, creates a document, inserts the image, prints, and closes Word without saving. A
    ''' progress panel is shown during the steps and hidden in every case. On an exception the error
    ''' is logged and shown, and Word is closed.
    ''' </summary>
    Private Function ImpressionDirecte() As Boolean
        ' On crée la classe pour l'impression Word.
        Dim monGestionEditionsWord As New GestionEditionsWord

        pnlImpressionEnCours.Visible = True
        pnlImpressionEnCours.Size = New Size(_tailleX - 10, 70)
        pnlImpressionEnCours.Location = New System.Drawing.Point(5, 260)
        lblImpressionEnCours.Text = "Vérification des éléments." & vbNewLine & "Veuillez Patienter..."
        ' DoEvents lets the progress panel repaint before the blocking Word calls.
        Application.DoEvents()

        Try
            ' Vérification de la présence de Word.
            If Not monGestionEditionsWord.VerifierWord() Then
                ' Without Word nothing is printed, and the function falls through to return False.
                MessageBoxONYX("Microsoft Word n'est pas installé sur ce poste", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Vérification du bitmap : s'il n'est pas créé, on n'imprime pas.
                If _monBitmap Is Nothing Then
                    MsgBox("La photo du relevé de carrières n'existe pas. L'impression est annulée")
                    Return False
                End If

                lblImpressionEnCours.Text = "Préparation de l'impression." & vbNewLine & "Veuillez Patienter..."
                Application.DoEvents()

                ' Création du nouveau document.
                If monGestionEditionsWord.NouveauDocument() Then
                    Application.DoEvents()

                    ' Insertion de la photo.
                    monGestionEditionsWord.InsererImage(_monBitmap)

                    lblImpressionEnCours.Text = "Lancement de l'impression." & vbNewLine & "Veuillez Patienter..."
                    Application.DoEvents()

                    ' Impression en arrière-plan.
                    monGestionEditionsWord.ImpressionWordEnCours()

                    ' Fermeture de Word sans sauvegarde.
                    monGestionEditionsWord.FermerWord(True)
                    Return True
                Else
                    MsgBox("Création impossible")
                    Application.DoEvents()

                    MsgBox("Erreur lors de la génération")
                    Return False
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.btnImprimer_Click")
            MessageBoxONYX("Erreur lors de la génération de l'édition : " & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            monGestionEditionsWord.FermerWord(True)
            Return False
        Finally
            pnlImpressionEnCours.Visible = False
            Application.DoEvents()
        End Try
    End Function

    ''' <summary>
    ''' Draws the title, the whole grid and the results panel into one bitmap. It then restores the
    ''' screen layout and stores the bitmap in the calculator's print list under the scheme code,
    ''' replacing any earlier image for that scheme. A drawing failure is logged by the inner
    ''' handler, and the restoring steps still run.
    ''' </summary>
    Public Sub PreparationImpression()
        ' Préparation de l'impression, création du Bitmap dans cette procédure, indépendante de l'impression proprement dite.
        Try
            ' Pour éviter que la bordure entoure tout le panel "DGTableau", on masque directement le bouton imprimer, quitte à le réafficher ensuite.
            btnImprimer.Visible = False
            pnlImpressionNbTrim.Visible = True
            pnlImpressionNbAutresTrim.Visible = True
            
            ' The totals are copied to labels for the image, and their panels are shown only while
            ' drawing.
            lblImpressionNbTrim.Text = tbNbTrimestres.Text
            lblImpressionNbAutresTrim.Text = txtTotalAutresTrimestres.Text

            ' Mettre le fond du formulaire à blanc pour ne pas avoir de bord gris à l'impression.
            BackColor = System.Drawing.Color.White

            ' The selection colours are saved here and restored after drawing, so the selected row
            ' does not appear highlighted in the print.
            Dim selectionBackColor As Color = DGTableau.DefaultCellStyle.SelectionBackColor, selectionForeColor As Color = DGTableau.DefaultCellStyle.SelectionForeColor
            DGTableau.DefaultCellStyle.SelectionBackColor = Color.Transparent
            DGTableau.DefaultCellStyle.SelectionForeColor = Color.Black

            lblImpressionEnCours.Visible = False
            pnlImpressionEnCours.Visible = False
            Application.DoEvents()

            ' Remplir la grille jusqu'au dernier élément.
            Dim tailleGrille As Size = DGTableau.Size
            Try
                ' Agrandir le DataGrid.
                ' ---------------------
                DGTableau.Height = (DGTableau.RowTemplate.Height * DGTableau.RowCount) + 50

                ' Bitmap de mon DGTableau(size = size du DGTableau).
                ' --------------------------------------------------
                _monBitmap = New Bitmap(DGTableau.Width + 5, DGTableau.Height + 150)

                ' Alimentation du bitmap avec le pnlTitre et DGTableau.
                ' -----------------------------------------------------
                DGTableau.DrawToBitmap(_monBitmap, New Rectangle(1, 30, DGTableau.Width, DGTableau.Height))
                pnlTitre.DrawToBitmap(_monBitmap, New Rectangle(1, 0, pnlTitre.Width, pnlTitre.Height))

                ' The results panel is drawn under the grid, 296 pixels in from its right edge and
                ' 40 pixels below its height.
                pnlResultats.DrawToBitmap(_monBitmap, New Rectangle(DGTableau.Width - 296, DGTableau.Height + 40, pnlResultats.Width, pnlResultats.Height))

            Catch ex As Exception
                LoggingManager.LogException(ex, "UcReleveCarriere.PreparationImpression (DrawToBitmap)")
            End Try

            ' Transmission du bitmap au composant gestionEditionsWord.
            ' --------------------------------------------------------
            DGTableau.Size = New Size(tailleGrille.Width, tailleGrille.Height)

            pnlImpressionEnCours.Visible = True
            DGTableau.DefaultCellStyle.SelectionBackColor = selectionBackColor
            DGTableau.DefaultCellStyle.SelectionForeColor = selectionForeColor

            If monCalculateur.HtListeImpressionsReleves Is Nothing Then monCalculateur.HtListeImpressionsReleves = New Hashtable

            ' An earlier image for the same scheme is removed before adding, because Hashtable.Add
            ' throws on a duplicate key.
            If monCalculateur.HtListeImpressionsReleves.Item(Regime.Code) IsNot Nothing Then
                monCalculateur.HtListeImpressionsReleves.Remove(Regime.Code)
            End If
            monCalculateur.HtListeImpressionsReleves.Add(Regime.Code, _monBitmap)

            btnImprimer.Visible = True
            pnlImpressionNbTrim.Visible = False
            pnlImpressionNbAutresTrim.Visible = False

            ' Remise du fond du ucReleveCarriere à Transparent.
            BackColor = System.Drawing.Color.Transparent
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcReleveCarriere.PreparationImpression")
        Finally
            ' The progress panel is hidden whatever happened, even though it was shown just above.
            pnlImpressionEnCours.Visible = False
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' When focus leaves the control, the pending edit is committed and the end-of-edit recompute
    ''' is replayed for the last row that began editing, so an income typed just before leaving is
    ''' taken into account.
    ''' </summary>
    Private Sub UcCarrieresReleves_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave
        DGTableau.CommitEdit(DataGridViewDataErrorContexts.CurrentCellChange)
        DGTableau_CellEndEdit(DGTableau, New DataGridViewCellEventArgs(IndexColonneRevenuAnnuel, RowIndexCourant))
    End Sub
    ''' <summary>
    ''' Whatever column was edited, the row's Salaire cell is parsed and reformatted, and the row is
    ''' recomputed. For the current or a future year with a positive income, the income is then
    ''' projected onto every later row at the rate typed in tbTauxProjection. Text that is not a
    ''' number, or is not positive, becomes "0" and the row is recomputed with 0.
    ''' </summary>
    Private Sub DGTableau_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DGTableau.CellEndEdit
        Dim dbl As Double = 0
        Try
            ' Contrôle du contenu de la cellule : 0 si différent de nombre supérieur à 0.
            ' -----------------------------------------------------------------------------------
            Dim laCellule = DGTableau.Rows(e.RowIndex).Cells("Salaire").Value
            ' Dots are turned into commas before parsing, so "1234.5" reads as 1234.5 under a
            ' comma-decimal culture.
            If laCellule IsNot Nothing AndAlso Double.TryParse(Replace(laCellule.ToString, ".", ","), dbl) AndAlso dbl > 0 Then
                DGTableau.Rows(e.RowIndex).Cells("Salaire").Value = String.Format("{0:f2}", dbl)
            Else
                DGTableau.Rows(e.RowIndex).Cells("Salaire").Value = "0"
            End If

            ActualiserLigneReleve(e.RowIndex, dbl, PossedePotentiellementTrimestresAssimiles)

            ' Propagation automatique du taux d'évolution des revenus en saisie manuelle
            Dim anneeEnCour As Integer = DGTableau.Rows(e.RowIndex).Cells("Annee").Value
            If anneeEnCour >= DateTime.Now.Year AndAlso dbl > 0 Then
                ' Propagation : appliquer un taux d'évolution décidé par l'utilisateur dans le champ de saisie "tbTauxProjection"
                Dim anneeDebutSimulation As Integer = e.RowIndex + (AnneeDebut + NbAnnees - anneeEnCour)
                Dim indexAnneeTauxProjectionDonnee As Double = 0
                If Not String.IsNullOrEmpty(tbTauxProjection.Text) Then
                    ' A rate that does not parse leaves 0, which copies the income unchanged into
                    ' later years.
                    Double.TryParse(Replace(tbTauxProjection.Text, ".", ","), indexAnneeTauxProjectionDonnee)
                End If
                Cursor.Current = Cursors.WaitCursor
                For i = e.RowIndex + 1 To anneeDebutSimulation
                    ' The last written row is remembered, so it is selected at the end and
                    ' replayed on Leave.
                    RowIndexCourant = i
                    ' Each year grows from the previous one, rounded to two decimals. For example,
                    ' 30000 at 2 % gives 30600.00 and then 31212.00.
                    DGTableau.Rows(i).Cells("Salaire").Value = String.Format("{0:f2}", dbl * (100 + indexAnneeTauxProjectionDonnee) / 100)
                    dbl = CDbl(DGTableau.Rows(i).Cells("Salaire").Value)
                    ActualiserLigneReleve(i, dbl, PossedePotentiellementTrimestresAssimiles)
                Next i
                Cursor.Current = Cursors.Default

                DGTableau.Rows(RowIndexCourant).Selected = True

            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.DGTableau_CellEndEdit")
            ' On any failure the income is reset to "0" without recomputing the row.
            DGTableau.Rows(e.RowIndex).Cells("Salaire").Value = "0"
        End Try
    End Sub

    ''' <summary>
    ''' Row where editing last began or where projection last wrote. Leave replays the recompute on
    ''' it.
    ''' </summary>
    Private Property RowIndexCourant As Integer
    ''' <summary>
    ''' Attached and detached by AfficherComposant rather than through Handles, so loading the grid
    ''' does not run it. The first change to a column other than Annee or Devise marks the record
    ''' modified. CalculAuto and StatutCadre changes lock or unlock the point cells and replay the
    ''' end-of-edit recompute; quarter cells are clamped to 0–4.
    ''' </summary>
    Private Sub DGTableau_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        Dim nomColonne As String
        nomColonne = DGTableau.Columns(e.ColumnIndex).Name
        If Not _Modifie AndAlso e.RowIndex > -1 Then
            If Not nomColonne = "Annee" AndAlso Not nomColonne = "Devise" Then _Modifie = True
        End If

        If nomColonne = "CalculAuto" Then
            Dim fondCellule As Color = Color.White
            Dim policeCellule As Color = Color.Black

            ' When checked, the point cells become read-only and are coloured as computed. When
            ' unchecked, they become editable and are reset to 0.
            Dim estCalculAuto As Boolean = CBool(DGTableau(e.ColumnIndex, e.RowIndex).Value)
            DGTableau.Rows(e.RowIndex).Cells("PointsArrcoTA").ReadOnly = estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("PointsArrcoT2").ReadOnly = estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").ReadOnly = estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").ReadOnly = estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsArrco").ReadOnly = estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").ReadOnly = estCalculAuto
            If estCalculAuto Then
                fondCellule = Me.CouleurFond
                policeCellule = Me.CouleurPolice
            Else
                fondCellule = Color.White
                policeCellule = Color.Black

                ' Each of these writes runs this handler again; for these columns only the
                ' modified check applies.
                DGTableau.Rows(e.RowIndex).Cells("PointsArrcoTA").Value = 0
                DGTableau.Rows(e.RowIndex).Cells("PointsArrcoT2").Value = 0
                DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").Value = 0
                DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").Value = 0
                DGTableau.Rows(e.RowIndex).Cells("TotalPointsArrco").Value = 0
                DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").Value = 0
            End If

            DGTableau.Rows(e.RowIndex).Cells("PointsArrcoTA").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsArrcoT2").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsArrco").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").Style.BackColor = fondCellule

            DGTableau.Rows(e.RowIndex).Cells("PointsArrcoTA").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsArrcoT2").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsArrco").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").Style.ForeColor = policeCellule

            DGTableau.CommitEdit(DataGridViewDataErrorContexts.CurrentCellChange)

            ' Replaying the end of edit recomputes the row's points and totals with the new
            ' setting.
            DGTableau_CellEndEdit(DGTableau, New DataGridViewCellEventArgs(IndexColonneRevenuAnnuel, e.RowIndex))
            DGTableau.Invalidate()
            Exit Sub
        ElseIf nomColonne = "StatutCadre" Then
            Dim fondCellule As Color = Color.White
            Dim policeCellule As Color = Color.Black
            Dim estCadre As Boolean = CBool(DGTableau(e.ColumnIndex, e.RowIndex).Value)
            ' Reads column 0 as CalculAuto, which holds only in the RG layout.
            Dim estCalculAuto As Boolean = CBool(DGTableau(0, e.RowIndex).Value)
            ' Agirc cells can be edited only for an executive year without automatic calculation.
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").ReadOnly = Not estCadre OrElse estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").ReadOnly = Not estCadre OrElse estCalculAuto
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").ReadOnly = Not estCadre OrElse estCalculAuto
            If Not estCadre OrElse estCalculAuto Then
                fondCellule = Me.CouleurFond
                policeCellule = Me.CouleurPolice
            Else
                fondCellule = Color.White
                policeCellule = Color.Black
            End If
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").Style.BackColor = fondCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTB").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("PointsAgircTC").Style.ForeColor = policeCellule
            DGTableau.Rows(e.RowIndex).Cells("TotalPointsAgirc").Style.ForeColor = policeCellule
            DGTableau.CommitEdit(DataGridViewDataErrorContexts.CurrentCellChange)

            DGTableau_CellEndEdit(DGTableau, New DataGridViewCellEventArgs(IndexColonneRevenuAnnuel, e.RowIndex))
            DGTableau.Invalidate()
            Exit Sub
        ElseIf nomColonne = "TrimAssimiles" OrElse nomColonne = "TrimEquivalents" Then
            ' TRIMESTRES ASSIMILES : entier et <= 4 par nature
            If IsNumeric(DGTableau(e.ColumnIndex, e.RowIndex).Value) AndAlso CInt(DGTableau(e.ColumnIndex, e.RowIndex).Value) >= 0 Then
                ' For example, 7 becomes 4. The write runs this handler once more with a value
                ' already in range.
                DGTableau(e.ColumnIndex, e.RowIndex).Value = Math.Min(CInt(DGTableau(e.ColumnIndex, e.RowIndex).Value), 4)
            Else
                ' Text that is not a number, or a negative number, becomes 0.
                DGTableau(e.ColumnIndex, e.RowIndex).Value = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the row being edited and the old equivalent quarters before the edit changes them.
    ''' The end-of-edit recompute uses both.
    ''' </summary>
    Private Sub DGTableau_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DGTableau.CellBeginEdit
        Dim nomColonne As String = DGTableau.Columns(e.ColumnIndex).Name
        RowIndexCourant = e.RowIndex
        If nomColonne = "TrimEquivalents" Then
            If IsNumeric(DGTableau(e.ColumnIndex, e.RowIndex).Value) Then
                TrimestresEquivalentsPrecedents = CInt(DGTableau(e.ColumnIndex, e.RowIndex).Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking a CalculAuto cell from row 1 up to the year 2000 shows a notice about manual point
    ''' entry. Clicking the header instead toggles the check box on every row from the year 2000 to
    ''' the year 2018.
    ''' </summary>
    Private Sub DGTableau_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGTableau.CellContentClick
        Dim messageAvertissementPoints As String = "Avant 1999, l'Arrco était organisé en 44 régimes, chacun disposant de ses propres valeurs de points et de ses salaires de référence." & Environment.NewLine & _
                                                   "Pour cette période, vous pouvez saisir manuellement les points, année par année, pour qu’ils soient pris automatiquement en compte ensuite dans les calculs du diagnostic retraite."
        If DGTableau.Columns(e.ColumnIndex).Name = "CalculAuto" Then
            Dim nIgnRow As Integer = e.RowIndex
            If nIgnRow > 0 AndAlso nIgnRow < _indexAnnee2000 Then
                MessageBoxONYX(messageAvertissementPoints, "Avertissement", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf nIgnRow = -1 Then ' clic sur le header 
                Cursor.Current = Cursors.WaitCursor
                ' définition de l'état
                Dim etat As Boolean = Not CBool(Me.DGTableau(e.ColumnIndex, _indexAnnee2000).Value)
                ' on passe l'état à toutes les lignes de 2000 à 2018
                For i As Integer = Me._indexAnnee2000 To Math.Min(Me._indexAnnee2018, Me.NbAnnees)
                    ' Each assignment fires CellValueChanged, which recomputes that row's points.
                    Me.DGTableau.Rows(i).Cells(e.ColumnIndex).Value = etat
                Next

                Me.DGTableau.Invalidate()
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Committing on every dirty change makes a check box click raise CellValueChanged immediately
    ''' instead of when the cell is left.
    ''' </summary>
    Private Sub DGTableau_CurrentCellDirtyStateChanged(sender As Object, e As System.EventArgs) Handles DGTableau.CurrentCellDirtyStateChanged
        If DGTableau.IsCurrentCellDirty Then
            DGTableau.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub
#End Region

#Region "Import d'un RIS"
    ''' <summary>
    ''' Imports a statement PDF into the grid. Confirmation is asked first when stored records exist
    ''' for this client, scheme and study. Format validity is checked both before and after
    ''' extraction, and the integration result text is shown. The imported rows are not saved here.
    ''' </summary>
    Private Sub BtnImporterRIS_Click(sender As Object, e As EventArgs) Handles btnImporterRIS.Click
        Try


            If HtRelevesCarrieres.Count = 0 OrElse (HtRelevesCarrieres.Count > 0 AndAlso MessageBoxONYX($"Votre relevé de carrière contient déjà des données. {Environment.NewLine}Si vous importer un RIS, vous risquez d'écraser ces données.{Environment.NewLine}Voulez-vous continuer ?",
                                                                                      "Avertissement : Relevé de carrière non vierge",
                                                                                      MessageBoxButtons.YesNo,
                                                                                      MessageBoxIcon.Question) = DialogResult.Yes
                ) Then ' si le relevé contient déjà des données, l'utilisateur doit confirmer l'import
                If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                    Cursor.Current = Cursors.WaitCursor
                    Dim pdfPath As String = OpenFileDialog1.FileName
                    Dim fichier As FichierRIS = New FichierRIS(pdfPath)
                    If (fichier.FormatValide) Then
                        ' Groups the MSA and general-scheme lines, matching the acronym test in
                        ' IntegrerCarrieresAuReleve.
                        fichier.OptionGrouperMSAetRG = True
                        Dim carrieres As Dictionary(Of Tuple(Of Integer, String), AnneeCarriere) = fichier.ExtraireCarriere()

                        If (fichier.FormatValide) Then
                            MessageBoxONYX(IntegrerCarrieresAuReleve(carrieres), "Import RIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' Leaving here skips the invalid-format message below, which is
                            ' reached only when either validity check fails.
                            Exit Sub
                        End If
                    End If
                    MessageBoxONYX($"Le format du fichier sélectionné n'est pas reconnu. {Environment.NewLine}Assurez-vous de bien utiliser un Relevé Individuel de Situation, au format PDF, fourni par le site InfosRetraite.fr {Environment.NewLine}(et non une version scannée, par exemple.)", "Format du fichier invalide ou non reconnu", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UcCarrieresReleves.BtnImporterRIS_Click")
        Finally
            ' The wait cursor is reset even when the dialog is cancelled or an error occurs.
            Cursor.Current = Cursors.Default
        End Try


    End Sub
    ''' <summary>
    ''' Writes each statement year that belongs to this scheme into its row, then recomputes that
    ''' row from its income as if it had been typed. It returns a success text, an abort text, or
    ''' the exception message. Rows written before an abort or an exception stay in the grid.
    ''' </summary>
    Private Function IntegrerCarrieresAuReleve(carrieres As Dictionary(Of Tuple(Of Integer, String), AnneeCarriere)) As String
        Dim resultat As String = "Import terminé avec succès"

        Try
            ' The statement uses "SSICO" for the ORGANIC and AVA schemes; every other scheme is
            ' matched on its own code.
            Dim acronymeRIS As String = If(Me.Regime.Code = "ORGANIC" OrElse Me.Regime.Code = "AVA", "SSICO", Me.Regime.Code)
            For Each c As AnneeCarriere In carrieres.Values
                ' AndAlso binds tighter than OrElse, so a year matches either on its acronym or as
                ' MSA while the scheme is RG.
                If c.Regime.Acronyme = acronymeRIS OrElse c.Regime.Acronyme = "MSA" AndAlso acronymeRIS = "RG" Then
                    Dim releve As New ReleveCarriere(c.Annee, c.Regime.Acronyme, Me.Client.Code)
                    releve.Salaire = c.RevenusAnnuel.Value
                    ' The flag is overwritten on each matched year, so the last matched year
                    ' decides whether assimilated quarters may be raised in later recomputes.
                    Me.PossedePotentiellementTrimestresAssimiles = c.PossedePotentiellementTrimestresAssimiles
                    releve.TrimTotaux = c.Trimestres
                    releve.NumEtude = EtudeCourante.Numero()
                    releve.TotalPointsArrco = c.PointsArrco
                    ' The statement's Arrco points go into both the first tranche and the Arrco
                    ' total.
                    releve.PointsArrcoTA = c.PointsArrco
                    releve.PointsAgircTB = c.PointsAgircTB
                    releve.PointsAgircTC = c.PointsAgircTC
                    releve.TotalPointsAgirc = c.TotalPointsAgirc
                    releve.StatutCadre = c.EstCadre
                    ' A year before the start of the grid stops the import with a message to check
                    ' the client's birth date.
                    If c.Annee - Me.AnneeDebut < 0 Then
                        Return $"Import interrompu, suite à une erreur : {Environment.NewLine}Assurez-vous que Relevé Individuel de Situation est cohérent avec la date de naissance saisie sur la fiche client."
                    End If
                    Me.AfficherLigneReleve(releve)
                    ' The recompute may replace the imported quarters. For example, 4 imported
                    ' quarters with an income worth 2 give 2 assimilated quarters when the flag is
                    ' set, so the total stays 4, but a total of 2 otherwise.
                    Me.ActualiserLigneReleve(c.Annee - Me.AnneeDebut, releve.Salaire, Me.PossedePotentiellementTrimestresAssimiles)
                End If
            Next

        Catch ex As Exception
            ' The exception message becomes the text shown to the user.
            resultat = ex.Message
        End Try
        Return resultat
    End Function
#End Region

End Class
