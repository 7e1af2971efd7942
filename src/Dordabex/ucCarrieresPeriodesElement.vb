Imports ZendaTro
Imports ZendaTro.DorvoTor
Imports ZendaTro.CarrieresPeriodes
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs.Communs

''' <summary>
''' Screen block for one period of a career: the Designer half lays out the fields, and this half
''' keeps backing fields in step with the text boxes, checks typed years and quarter counts against
''' the career bounds and the other quarter types, recomputes the derived quarters, and reports
''' changes to the owning ucCarrierePeriodes through its Modifié flag and SupprimerPeriode.
''' Future-career periods also read answers from monCalculateur and write their end year back into
''' its HtDonnees table.
''' </summary>
Public Class ucCarrieresPeriodesElement
    Inherits System.Windows.Forms.UserControl

#Region "Variables"
    ''' <summary>
    ''' Regime the period belongs to; tbDate2_LostFocus reads its DonneeAnneeFuture to know where to
    ''' store a future career's end year.
    ''' </summary>
    Private _leRegime As Regimes
    ''' <summary>
    ''' Past or future career. It decides which year range is accepted, whether the income row is
    ''' shown, whether the delete icon appears and whether retirement-month deductions apply.
    ''' </summary>
    Private _typeCarriere As etypeCarriere
    ''' <summary>
    ''' Lowest year accepted by both date checks. It stays 0 until set, and for past careers only
    ''' the caller sets it, so it must be assigned before the user edits a year; otherwise the range
    ''' test rejects every entry.
    ''' </summary>
    Private _anneeMiniCarriere As Integer
    ''' <summary>
    ''' Highest year accepted by both date checks; like the minimum, it is left at 0 for past
    ''' careers unless the caller assigns it.
    ''' </summary>
    Private _anneeMaxiCarriere As Integer
    ''' <summary>
    ''' Last accepted start year. tbDate1_LostFocus compares the box text with it to skip work when
    ''' nothing changed.
    ''' </summary>
    Private _dateDebut As Integer
    ''' <summary>
    ''' Last accepted end year. It is set to 0 when the end box is emptied, which disables the
    ''' per-box quarter limits that require both years to be non-zero.
    ''' </summary>
    Private _dateFin As Integer
    Private _trimCotises As Integer
    Private _trimAssimiles As Integer
    Private _trimEquivalents As Integer
    ''' <summary>
    ''' Total shown in the read-only box, always computed here as contributed plus assimilated
    ''' quarters; equivalent quarters are not added.
    ''' </summary>
    Private _nbTrimestres As Integer
    Private _Revenus As Double
    ''' <summary>
    ''' Input kind for each optional row, which picks the editor shown and how ReponseOptionN reads
    ''' and writes the answer.
    ''' </summary>
    Private _typeOption1 As eTypeOption
    Private _typeOption2 As eTypeOption
    Private _typeOption3 As eTypeOption
    Private _couleurFond As Integer
    Private _couleurPolice As Integer
    ''' <summary>
    ''' Owning list control, used to delete this period and to raise its Modifié flag after every
    ''' accepted change.
    ''' </summary>
    Private _Conteneur As ucCarrierePeriodes
    Private _aideTrimCotises As String
    Private _aideTrimAssimiles As String
    Private _aideTrimEquivalents As String
    Private _aideTrimTotaux As String
    Private _aideRevenus As String
    Private _aideOption1 As String
    Private _aideOption2 As String
    Private _aideOption3 As String
    ''' <summary>
    ''' Month used to deduct quarters from the final year of a future career. It is filled only in
    ''' the constructor, from answer 764 or defaulting to 1, and stays 0 for past careers.
    ''' </summary>
    Private _moisDepartRetraite As Integer
#End Region
#Region "Propriétés"
    ''' <summary>
    ''' Propriété exposant le régime duquel la période est issue
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property LeRegime() As Regimes
        Get
            Return _leRegime
        End Get
        Set(ByVal Valeur As Regimes)
            _leRegime = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le type de carrière relié à cette période
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TypeCarriere() As etypeCarriere
        Get
            Return _typeCarriere
        End Get
        Set(ByVal Valeur As etypeCarriere)
            _typeCarriere = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété en écriture seule exposant l'année de début mini de cotisations 
    ''' </summary>
    ''' <param name="Valeur"></param>
    ''' <remarks></remarks>
    Public WriteOnly Property AnneeMiniCarriere As Integer
        Set(ByVal Valeur As Integer)
            _anneeMiniCarriere = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété en écriture seule exposant l'année de fin maxi de cotisations 
    ''' </summary>
    ''' <param name="Valeur"></param>
    ''' <remarks></remarks>
    Public WriteOnly Property AnneeMaxiCarriere As Integer
        Set(ByVal Valeur As Integer)
            _anneeMaxiCarriere = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'année de début de la période
    ''' </summary>
    ''' <value>Année sur 4 caractères</value>
    ''' <remarks></remarks>
    Public Property DateDebut As Integer
        Get
            Return _dateDebut
        End Get
        Set(ByVal Valeur As Integer)
            _dateDebut = Valeur
            ' Writing the box along with the field means a later tbDate1_LostFocus sees the text
            ' equal to _dateDebut and does not re-validate a value set by code.
            tbDate1.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'année de fin de la période
    ''' </summary>
    ''' <value>Année sur 4 caractères</value>
    ''' <remarks></remarks>
    Public Property DateFin As Integer
        Get
            Return _dateFin
        End Get
        Set(ByVal Valeur As Integer)
            _dateFin = Valeur
            ' Same pairing as DateDebut, so tbDate2_LostFocus skips its checks for an end year set
            ' by code.
            tbDate2.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le nombre de trimestres cotisés sur la période
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property TrimCotises As Integer
        Get
            Return _trimCotises
        End Get
        Set(ByVal Valeur As Integer)
            _trimCotises = Valeur
            ' The quarter LostFocus handlers compare box text with the backing field, so setting
            ' both together keeps them from treating a coded value as a user edit.
            txtTrimCotises.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le nombre de trimestres assimilés sur la période
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property TrimAssimiles As Integer
        Get
            Return _trimAssimiles
        End Get
        Set(ByVal Valeur As Integer)
            _trimAssimiles = Valeur
            txtTrimAssimilés.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le nombre de trimestres équivalents sur la période
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property TrimEquivalents As Integer
        Get
            Return _trimEquivalents
        End Get
        Set(ByVal Valeur As Integer)
            _trimEquivalents = Valeur
            txtTrimEquivalents.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le nombre de trimestres total sur la période
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property NbTrimestres As Integer
        Get
            Return _nbTrimestres
        End Get
        Set(ByVal Valeur As Integer)
            _nbTrimestres = Valeur
            ' Text box is read-only; this setter is the only way the displayed total changes.
            tbTrimestres.Text = Valeur
        End Set
    End Property


    ''' <summary>
    ''' Propriété exposant le montant des revenus pleins sur la période
    ''' </summary>
    ''' <value>Double</value>
    ''' <remarks></remarks>
    Public Property Revenus As Double
        Get
            Return _Revenus
        End Get
        Set(ByVal Valeur As Double)
            _Revenus = Valeur
            ' The "#,#" format drops decimals by rounding and shows an empty box for 0, so an
            ' income of 0 displays as nothing and 1234.6 displays as 1235 with the culture's group
            ' separator.
            tbRevenus.Text = _Revenus.ToString("#,#")
        End Set
    End Property


    ''' <summary>
    ''' Propriété exposant le libellé de la donnée optionnelle 1 de la période
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property LibelleOption1 As String
        Get
            ' Label text doubles as the row's on/off switch: RaffraichirControle hides the whole
            ' row when it is empty.
            Return lblOption1.Text
        End Get
        Set(ByVal Valeur As String)
            lblOption1.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Getter dédié à l'enregistrement des revenus
    ''' </summary>
    ''' <value>Controle des revenus</value>
    ''' <returns>Retourne le champ revenus (champ masqué) de la période</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ChampRevenus As MaskedTextBox
        Get
            ' Gives callers direct access to the income box so they can read or save its raw text.
            Return tbRevenus
        End Get
    End Property

    ''' <summary>
    ''' Propriété exposant le type de saisie relatif à la donnée option 1
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TypeOption1 As eTypeOption
        Get
            Return _typeOption1
        End Get
        Set(ByVal Valeur As eTypeOption)
            _typeOption1 = Valeur
            ' Exactly one of the three stacked editors in the option panel is made visible; the
            ' designer places all three at the same spot, so this choice is what the user sees.
            ' Whole number, amount and percentage share the plain text box, travel time uses the
            ' masked editor, yes/no uses the check box. Any other value leaves visibility
            ' unchanged.
            Select Case Valeur
                Case eTypeOption.Entier
                    tbOption1.Visible = True
                    mtbOption1.Visible = False
                    chkOption1.Visible = False
                Case eTypeOption.typeMontant
                    tbOption1.Visible = True
                    mtbOption1.Visible = False
                    chkOption1.Visible = False
                Case eTypeOption.typePourcentage
                    tbOption1.Visible = True
                    mtbOption1.Visible = False
                    chkOption1.Visible = False
                Case eTypeOption.typeTempsTrajet
                    tbOption1.Visible = False
                    mtbOption1.Visible = True
                    chkOption1.Visible = False
                Case eTypeOption.Booleen
                    tbOption1.Visible = False
                    mtbOption1.Visible = False
                    chkOption1.Visible = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant la réponse associée à la donnée option 1 de la période
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property ReponseOption1 As String
        Get
            Dim maReponse As String
            ' The answer is read from whichever editor matches the type, so the type must be set
            ' before reading.
            Select Case TypeOption1
                Case eTypeOption.Booleen
                    ' A check box answer becomes the string "True" or "False" through the implicit
                    ' Boolean-to-String conversion, which the setter below accepts back.
                    maReponse = chkOption1.Checked
                Case eTypeOption.typeTempsTrajet
                    maReponse = mtbOption1.Text
                Case Else
                    maReponse = tbOption1.Text
            End Select
            Return maReponse
        End Get
        Set(ByVal Valeur As String)
            Select Case TypeOption1
                Case eTypeOption.Booleen
                    ' Only "true" or "false" in any letter case are parsed; any other text
                    ' unchecks the box rather than keeping its old state.
                    If Valeur.ToLower = "true" Or Valeur.ToLower = "false" Then
                        chkOption1.Checked = CBool(Valeur)
                    Else
                        chkOption1.Checked = False
                    End If
                Case eTypeOption.typeTempsTrajet 'semblerait que l'utilisation des textbox soit cassée
                    ' A value that IsDate rejects is ignored and the masked editor keeps its
                    ' previous text.
                    If IsDate(Valeur) Then
                        mtbOption1.Text = Valeur
                    End If
                Case eTypeOption.typeMontant, eTypeOption.Entier
                    ' Non-numeric text is dropped for whole-number and amount options, keeping the
                    ' previous entry; percentage falls to Case Else and takes any text unchecked.
                    If IsNumeric(Valeur) Then
                        tbOption1.Text = Valeur
                    End If
                Case Else
                    tbOption1.Text = Valeur
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le libellé de la donnée optionnelle 2 de la période
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property LibelleOption2 As String
        Get
            Return lblOption2.Text
        End Get
        Set(ByVal Valeur As String)
            lblOption2.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le type de saisie relatif à la donnée option 2
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TypeOption2 As eTypeOption
        Get
            Return _typeOption2
        End Get
        Set(ByVal Valeur As eTypeOption)
            _typeOption2 = Valeur
            ' Same editor selection as TypeOption1, applied to the second option panel.
            Select Case Valeur
                Case eTypeOption.Entier
                    tbOption2.Visible = True
                    mtbOption2.Visible = False
                    chkOption2.Visible = False
                Case eTypeOption.typeMontant
                    tbOption2.Visible = True
                    mtbOption2.Visible = False
                    chkOption2.Visible = False
                Case eTypeOption.typePourcentage
                    tbOption2.Visible = True
                    mtbOption2.Visible = False
                    chkOption2.Visible = False
                Case eTypeOption.typeTempsTrajet
                    tbOption2.Visible = False
                    mtbOption2.Visible = True
                    chkOption2.Visible = False
                Case eTypeOption.Booleen
                    tbOption2.Visible = False
                    mtbOption2.Visible = False
                    chkOption2.Visible = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant la réponse associée à la donnée option 2 de la période
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property ReponseOption2 As String
        Get
            Dim maReponse As String
            ' Same reading rules as ReponseOption1, for the second option.
            Select Case TypeOption2
                Case eTypeOption.Booleen
                    maReponse = chkOption2.Checked
                Case eTypeOption.typeTempsTrajet
                    maReponse = mtbOption2.Text
                Case Else
                    maReponse = tbOption2.Text
            End Select
            Return maReponse
        End Get
        Set(ByVal Valeur As String)
            ' Same parsing rules as ReponseOption1's setter, for the second option.
            Select Case TypeOption2
                Case eTypeOption.Booleen
                    If Valeur.ToLower = "true" Or Valeur.ToLower = "false" Then
                        chkOption2.Checked = CBool(Valeur)
                    Else
                        chkOption2.Checked = False
                    End If
                Case eTypeOption.typeTempsTrajet
                    If IsDate(Valeur) Then
                        mtbOption2.Text = Valeur
                    End If
                Case eTypeOption.typeMontant, eTypeOption.Entier
                    If IsNumeric(Valeur) Then
                        tbOption2.Text = Valeur
                    End If
                Case Else
                    tbOption2.Text = Valeur
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le libellé de la donnée optionnelle 3 de la période
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property LibelleOption3 As String
        Get
            Return lblOption3.Text
        End Get
        Set(ByVal Valeur As String)
            lblOption3.Text = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant le type de saisie relatif à la donnée option 3
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TypeOption3 As eTypeOption
        Get
            Return _typeOption3
        End Get
        Set(ByVal Valeur As eTypeOption)
            _typeOption3 = Valeur
            ' Same editor selection as TypeOption1, applied to the third option panel.
            Select Case Valeur
                Case eTypeOption.Entier
                    tbOption3.Visible = True
                    mtbOption3.Visible = False
                    chkOption3.Visible = False
                Case eTypeOption.typeMontant
                    tbOption3.Visible = True
                    mtbOption3.Visible = False
                    chkOption3.Visible = False
                Case eTypeOption.typePourcentage
                    tbOption3.Visible = True
                    mtbOption3.Visible = False
                    chkOption3.Visible = False
                Case eTypeOption.typeTempsTrajet
                    tbOption3.Visible = False
                    mtbOption3.Visible = True
                    chkOption3.Visible = False
                Case eTypeOption.Booleen
                    tbOption3.Visible = False
                    mtbOption3.Visible = False
                    chkOption3.Visible = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant la réponse associée à la donnée option 3 de la période
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property ReponseOption3 As String
        Get
            Dim maReponse As String
            ' Same reading rules as ReponseOption1, for the third option.
            Select Case TypeOption3
                Case eTypeOption.Booleen
                    maReponse = chkOption3.Checked
                Case eTypeOption.typeTempsTrajet
                    maReponse = mtbOption3.Text
                Case Else
                    maReponse = tbOption3.Text
            End Select
            Return maReponse
        End Get
        Set(ByVal Valeur As String)
            ' Same parsing rules as ReponseOption1's setter, for the third option.
            Select Case TypeOption3
                Case eTypeOption.Booleen
                    If Valeur.ToLower = "true" Or Valeur.ToLower = "false" Then
                        chkOption3.Checked = CBool(Valeur)
                    Else
                        chkOption3.Checked = False
                    End If
                Case eTypeOption.typeTempsTrajet
                    If IsDate(Valeur) Then
                        mtbOption3.Text = Valeur
                    End If
                Case eTypeOption.typeMontant, eTypeOption.Entier
                    If IsNumeric(Valeur) Then
                        tbOption3.Text = Valeur
                    End If
                Case Else
                    tbOption3.Text = Valeur
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant la couleur de fond de la période
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property CouleurFond As Integer
        Get
            Return _couleurFond
        End Get
        Set(ByVal Valeur As Integer)
            ' Stored only; RaffraichirControle reads it and sets the inner panel to white when it
            ' is non-zero.
            _couleurFond = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant la couleur de police de caractère dans le bouton
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property CouleurPolice As Integer
        Get
            Return _couleurPolice
        End Get
        Set(value As Integer)
            _couleurPolice = value
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur les Trimestres Cotises
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideTrimCotises As String
        Get
            Return _aideTrimCotises
        End Get
        Set(ByVal Valeur As String)
            _aideTrimCotises = Valeur
            ' The help icon for the quarter rows follows the text at once: a null or empty help
            ' string hides it.
            pbAideCotises.Visible = Not String.IsNullOrEmpty(_aideTrimCotises)
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur les Trimestres assimiles
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideTrimAssimiles As String
        Get
            Return _aideTrimAssimiles
        End Get
        Set(ByVal Valeur As String)
            _aideTrimAssimiles = Valeur
            pbAideAssimiles.Visible = Not String.IsNullOrEmpty(_aideTrimAssimiles)
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur les Trimestres equivalents
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideTrimEquivalents As String
        Get
            Return _aideTrimEquivalents
        End Get
        Set(ByVal Valeur As String)
            _aideTrimEquivalents = Valeur
            pbAideEquivalents.Visible = Not String.IsNullOrEmpty(_aideTrimEquivalents)
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur les Trimestres totaux
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideTrimTotaux As String
        Get
            Return _aideTrimTotaux
        End Get
        Set(ByVal Valeur As String)
            _aideTrimTotaux = Valeur
            pbAideTotaux.Visible = Not String.IsNullOrEmpty(_aideTrimTotaux)
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur les revenus
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideRevenus As String
        Get
            Return _aideRevenus
        End Get
        Set(ByVal Valeur As String)
            ' Unlike the quarter help setters, this one does not touch the icon; the income help
            ' icon is shown or hidden only when RaffraichirControle runs.
            _aideRevenus = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur l'option 1
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideOption1 As String
        Get
            Return _aideOption1
        End Get
        Set(ByVal Valeur As String)
            ' Stored only; the option help icons become visible through RaffraichirControle, so it
            ' must run after the help text is set.
            _aideOption1 = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur l'option 2
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideOption2 As String
        Get
            Return _aideOption2
        End Get
        Set(ByVal Valeur As String)
            _aideOption2 = Valeur
        End Set
    End Property

    ''' <summary>
    ''' Propriété exposant l'aide sur l'option 3
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks></remarks>
    Public Property AideOption3 As String
        Get
            Return _aideOption3
        End Get
        Set(ByVal Valeur As String)
            _aideOption3 = Valeur
        End Set
    End Property
#End Region
    ''' <summary>
    ''' All optional settings default so a caller can create a bare past-career block; the option
    ''' types default to percentage, which uses the plain text box.
    ''' </summary>
    Sub New(monConteneur As ucCarrierePeriodes, Optional ByVal monRegime As Regimes = Nothing, Optional ByVal MonTypeCarrieres As etypeCarriere = etypeCarriere.Passée, Optional ByVal monLibelleOption1 As String = "", Optional ByVal monTypeReponse1 As eTypeOption = eTypeOption.typePourcentage, Optional ByVal monLibelleOption2 As String = "", Optional ByVal monTypeReponse2 As eTypeOption = eTypeOption.typePourcentage, Optional ByVal monLibelleOption3 As String = "", Optional ByVal monTypeReponse3 As eTypeOption = eTypeOption.typePourcentage, Optional ByVal maCouleurFond As Integer = 0, Optional ByVal maCouleurPolice As Integer = 0)

        ' Cet appel est requis par le concepteur.
        Me.InitializeComponent()
        ' Kept before any handler can run, because the date and quarter handlers call back into
        ' the container.
        _Conteneur = monConteneur
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        If Not monRegime Is Nothing Then
            _leRegime = monRegime
        End If
        Me.TypeCarriere = MonTypeCarrieres
        Me.BackColor = Color.Transparent
        ' Labels are set before the types so both are in place when the caller later runs
        ' RaffraichirControle to hide empty rows.
        Me.LibelleOption1 = monLibelleOption1
        Me.LibelleOption2 = monLibelleOption2
        Me.LibelleOption3 = monLibelleOption3
        Me.TypeOption1 = monTypeReponse1
        Me.TypeOption2 = monTypeReponse2
        Me.TypeOption3 = monTypeReponse3
        _couleurFond = maCouleurFond
        _couleurPolice = maCouleurPolice
        pnlCadre.BackColor = Color.Transparent

        ' A future career is filled in automatically: it starts this year and cannot start
        ' earlier, and its end year comes from saved answers.
        If TypeCarriere = etypeCarriere.Future Then
            DateDebut = Now.Year
            AnneeMiniCarriere = Now.Year
            ' Answer 765 supplies the end year when present; otherwise the end defaults to birth
            ' year plus 90, for example 1970 + 90 = 2060.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(765) Then
                Dim maReponse As Reponse = CType(monCalculateur.ReponsesAuxQuestions(765), Reponse)
                tbDate2.Text = maReponse.Libelle
            Else
                tbDate2.Text = ClientEnCours.DateNaissance.Year + 90
            End If
            ' Answer 764 supplies the retirement month only when numeric; a non-numeric answer
            ' leaves the month at 0, which the deduction rules treat like months 1 to 3.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(764) Then
                Dim maReponse As Reponse = CType(monCalculateur.ReponsesAuxQuestions(764), Reponse)
                If IsNumeric(maReponse.Libelle) Then
                    _moisDepartRetraite = CInt(maReponse.Libelle)
                End If
            Else
                _moisDepartRetraite = 1
            End If
            ' The end year also becomes the upper bound, so later entries cannot go past it.
            AnneeMaxiCarriere = CInt(tbDate2.Text)
            ' Setting _dateFin to the box text makes tbDate2_LostFocus see no change, skip its
            ' validation and go straight to recomputing the quarters.
            _dateFin = CInt(tbDate2.Text)
            If Not _Conteneur Is Nothing Then
                ' Only when the container is enabled are the three quarter boxes zeroed and the
                ' quarters computed from the two years; a disabled container keeps empty boxes and
                ' zero quarters.
                If _Conteneur.Enabled Then
                    txtTrimAssimilés.Text = "0"
                    txtTrimCotises.Text = "0"
                    txtTrimEquivalents.Text = "0"
                    tbDate2_LostFocus(Nothing, Nothing)
                End If
            End If
        End If
        ' Only past-career periods can be deleted by the user; the future-career block has no
        ' delete icon.
        imgSupprimer.Visible = TypeCarriere = etypeCarriere.Passée
    End Sub

#Region "Methodes"
    ''' <summary>
    ''' Méthode ayant pour but de rafraichir la visiblité des contrôles en fonction des musques déjà affichés
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RaffraichirControle()
        ' Vertical space freed so far, in 26-pixel steps, one per hidden row; each visible row
        ' below is moved up by the total so the rows stay packed.
        Dim monOffset As Integer = 0
        Try
            'Gestion des revenus annuels pour la carriere Passee (visibles uniquement pour la future)
            If TypeCarriere <> etypeCarriere.Future Then
                lblRevenusAnnuels.Visible = False
                tbRevenus.Visible = False
                lblEuros.Visible = False
                pbAideRevenus.Visible = False
                monOffset = 26
            Else
                lblRevenusAnnuels.Visible = True
                tbRevenus.Visible = True
                lblEuros.Visible = True
                pbAideRevenus.Visible = Not String.IsNullOrEmpty(_aideRevenus)
            End If

            ' An option row with an empty label is hidden and adds 26 to the offset; a labelled
            ' row is moved up by the offset gathered above it. Example: a past career with option
            ' 1 empty brings option 2 up by 52, from y=197 to y=145.
            If String.IsNullOrEmpty(lblOption1.Text) Then
                lblOption1.Visible = False
                pnlOption1.Visible = False
                pbAideOption1.Visible = False
                monOffset += 26
            Else
                lblOption1.Visible = True
                pnlOption1.Visible = True
                pbAideOption1.Visible = Not String.IsNullOrEmpty(_aideOption1)
                ' Moves are relative to the current positions, so every call shifts the visible
                ' rows up again by the same amounts.
                lblOption1.Location = New System.Drawing.Point(lblOption1.Location.X, lblOption1.Location.Y - monOffset)
                pnlOption1.Location = New System.Drawing.Point(pnlOption1.Location.X, pnlOption1.Location.Y - monOffset)
                pbAideOption1.Location = New System.Drawing.Point(pbAideOption1.Location.X, pbAideOption1.Location.Y - monOffset)
            End If

            ' The second and third rows follow the same hide-or-shift rule as the first, using the
            ' offset built up by the rows above.
            If String.IsNullOrEmpty(lblOption2.Text) Then
                lblOption2.Visible = False
                pnlOption2.Visible = False
                pbAideOption2.Visible = False
                monOffset += 26
            Else
                lblOption2.Visible = True
                pnlOption2.Visible = True
                pbAideOption2.Visible = Not String.IsNullOrEmpty(_aideOption2)
                lblOption2.Location = New System.Drawing.Point(lblOption2.Location.X, lblOption2.Location.Y - monOffset)
                pnlOption2.Location = New System.Drawing.Point(pnlOption2.Location.X, pnlOption2.Location.Y - monOffset)
                pbAideOption2.Location = New System.Drawing.Point(pbAideOption2.Location.X, pbAideOption2.Location.Y - monOffset)
            End If

            If String.IsNullOrEmpty(lblOption3.Text) Then
                lblOption3.Visible = False
                pnlOption3.Visible = False
                pbAideOption3.Visible = False
                monOffset += 26
            Else
                lblOption3.Visible = True
                pnlOption3.Visible = True
                pbAideOption3.Visible = Not String.IsNullOrEmpty(_aideOption3)
                lblOption3.Location = New System.Drawing.Point(lblOption3.Location.X, lblOption3.Location.Y - monOffset)
                pnlOption3.Location = New System.Drawing.Point(pnlOption3.Location.X, pnlOption3.Location.Y - monOffset)
                pbAideOption3.Location = New System.Drawing.Point(pbAideOption3.Location.X, pbAideOption3.Location.Y - monOffset)
            End If

            'Redimensionnement du cadre
            pnlCadre.Size = New Size(322, 267 - monOffset)
            ' Each container shrinks by the full offset. Example: income, option 1 and option 3
            ' hidden gives an offset of 78, so the frame becomes 189 high, the inner panel 187 and
            ' the block 202.
            pnlElement.Size = New Size(320, 265 - monOffset)
            Me.Size = New Size(340, 280 - monOffset)

            If _couleurFond <> 0 Then
                pnlElement.BackColor = Color.White
            End If

        Catch ex As Exception
            ' Any error is logged and swallowed, so the layout may stay partly updated while the
            ' screen keeps running.
            LoggingManager.LogException(ex, "UcCarrieresPeriodesElement.RaffraichirControle", LoggingManager.eTypeLogApplication.Defaut)
        End Try
    End Sub

    ''' <summary>
    ''' Méthode permettant de vérifier que le contenu de l'option passée en paramètre est cohérent avec le type de champ
    ''' </summary>
    ''' <param name="NumeroOption">Entier définissant le numéro de l'option à contrôler</param>
    ''' <remarks></remarks>
    Private Sub VerifieContenuOption(ByVal NumeroOption As Integer)
        ' Only the plain text box of an option is checked; the masked editor and the check box are
        ' not validated here.
        Dim Unchamps As TextBox
        Dim LibelleOption As String
        Dim maTypeOption As eTypeOption
        ' Numbers other than 2 and 3, including 0, fall back to option 1.
        Select Case NumeroOption
            Case 2
                Unchamps = tbOption2
                LibelleOption = LibelleOption2
                maTypeOption = _typeOption2
            Case 3
                Unchamps = tbOption3
                LibelleOption = LibelleOption3
                maTypeOption = _typeOption3
            Case Else
                Unchamps = tbOption1
                LibelleOption = LibelleOption1
                maTypeOption = _typeOption1
        End Select
        If Not String.IsNullOrEmpty(Unchamps.Text) Then
            ' Percentage and other types are accepted as typed; only whole-number and amount
            ' options are checked.
            Select Case maTypeOption
                Case eTypeOption.Entier
                    If Not String.IsNullOrEmpty(Unchamps.Text) And Not IsNumeric(Unchamps.Text) Then
                        ' On a bad entry the message is shown, the text is selected and focus goes
                        ' back to the box so the user corrects it.
                        MsgBox("La valeur " & LibelleOption & " doit être un nombre entier")
                        Unchamps.SelectAll()
                        Unchamps.Focus()
                    ElseIf Not String.IsNullOrEmpty(Unchamps.Text) Then
                        ' A numeric entry is rewritten through CInt, so a fractional value is
                        ' rounded to a whole number, halves going to the even neighbour.
                        Unchamps.Text = CInt(Unchamps.Text)
                    End If
                Case eTypeOption.typeMontant
                    If Not IsNumeric(Unchamps.Text) And Not String.IsNullOrEmpty(Unchamps.Text) Then
                        ' Amounts are only checked for being numeric; the text is not reformatted.
                        MsgBox("La valeur " & LibelleOption & " doit être un nombre")
                        Unchamps.SelectAll()
                        Unchamps.Focus()
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Méthode privée déterminant si le nombre passé en paramètre est entier ou décimal
    ''' </summary>
    ''' <param name="original">Double</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function IsDecimal(ByVal original As Double) As Boolean
        ' Tells whole from fractional by comparing with Math.Floor: 1234.5 gives 0.5 and True,
        ' 1234 gives 0 and False; for negatives, -2.5 floors to -3 and also gives True.
        Dim truncated As Double = Math.Floor(original)
        Return original - truncated > 0

    End Function

#End Region

#Region "Gestion des contrôles"
    ''' <summary>
    ''' Procédure privée déclenchée lors du click sur le bouton supprimer
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub imgSupprimer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imgSupprimer.Click
        ' The container removes this block; this control does nothing more itself.
        _Conteneur.SupprimerPeriode(Me)
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à la sortie du contrôle Date 1
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub tbDate1_LostFocus(sender As Object, e As EventArgs) Handles tbDate1.LostFocus
        ' An empty box or one still holding the accepted start year does nothing, so leaving the
        ' field without a change never re-runs the checks.
        If Not String.IsNullOrEmpty(tbDate1.Text) AndAlso tbDate1.Text <> CStr(_dateDebut) Then

            If IsNumeric(tbDate1.Text) Then
                ' A valid start must lie within the career bounds, fit the career type (past:
                ' before the current year; future: the current year or later) and not exceed a
                ' numeric end year. Each failure shows a message, reselects the box and exits
                ' without saving.
                If CInt(tbDate1.Text) >= _anneeMiniCarriere AndAlso CInt(tbDate1.Text) <= _anneeMaxiCarriere Then
                    Select Case TypeCarriere
                        Case etypeCarriere.Passée
                            If CInt(tbDate1.Text) >= Now.Year Then
                                MsgBox("L'année saisie ne correspond pas à une carrière passée")
                                tbDate1.SelectAll()
                                tbDate1.Focus()
                                Exit Sub
                            End If
                        Case etypeCarriere.Future
                            If CInt(tbDate1.Text) < Now.Year Then
                                MsgBox("L'année saisie ne correspond pas à une carrière future")
                                tbDate1.SelectAll()
                                tbDate1.Focus()
                                Exit Sub
                            End If
                    End Select

                    If IsNumeric(tbDate2.Text) AndAlso CInt(tbDate1.Text) > CInt(tbDate2.Text) Then
                        MsgBox("L'année de début d'une carrière ne peut pas être supérieure à l'année de fin")
                        tbDate1.SelectAll()
                        tbDate1.Focus()
                        Exit Sub
                    End If

                Else
                    MsgBox("L'année saisie n'appartient pas à la période d'activité")
                    tbDate1.SelectAll()
                    tbDate1.Focus()
                    Exit Sub


                End If
            Else
                If Not String.IsNullOrEmpty(tbDate1.Text) Then
                    MsgBox("Date de début incorrecte")
                    tbDate1.SelectAll()
                    tbDate1.Focus()
                    Exit Sub
                End If
            End If

            ' Saving through DateDebut also rewrites the box text so the next LostFocus sees no
            ' change.
            DateDebut = CInt(tbDate1.Text)
            ' With both years past 1900 the quarters are fitted to the new span of (end - start +
            ' 1) * 4. Example 2010 to 2014 gives 20; with 6 assimilated and 4 equivalent,
            ' contributed becomes 20 - 6 - 4 = 10 and the total 6 + 10 = 16.
            If IsNumeric(tbDate1.Text) AndAlso IsNumeric(tbDate2.Text) AndAlso CInt(tbDate1.Text) > 1900 AndAlso CInt(tbDate2.Text) > 1900 Then
                ' Assimilated quarters are capped at the whole span first, then equivalents at
                ' what remains, so contributed cannot go negative before the final-year deduction.
                If TrimAssimiles > ((DateFin - DateDebut) + 1) * 4 Then
                    TrimAssimiles = ((DateFin - DateDebut) + 1) * 4
                End If
                If TrimEquivalents > (((DateFin - DateDebut) + 1) * 4) - TrimAssimiles Then
                    TrimEquivalents = (((DateFin - DateDebut) + 1) * 4) - TrimAssimiles
                End If
                ' DateFin here is the last accepted end year held in _dateFin, not the raw text of
                ' the end box.
                TrimCotises = RecalculerTrimestresCotises(DateDebut, DateFin, TrimAssimiles + TrimEquivalents, _moisDepartRetraite, TypeCarriere)
                NbTrimestres = TrimAssimiles + TrimCotises
                _Conteneur.Modifié = True
            Else
                ' Without two usable years the quarters are reset to zero and the container is not
                ' flagged as modified.
                TrimAssimiles = 0
                TrimEquivalents = 0
                TrimCotises = 0
                NbTrimestres = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à la sortie du contrôle Date 2
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Public Sub tbDate2_LostFocus(sender As Object, e As EventArgs) Handles tbDate2.LostFocus
        ' An empty end box skips validation: the end year becomes 0 and a future career writes 0
        ' into the calculator data before the quarters are recomputed.
        If Not String.IsNullOrEmpty(tbDate2.Text) Then
            If IsNumeric(tbDate2.Text) Then
                ' Checks run only when the text differs from the accepted end year; an unchanged
                ' year, as when the constructor calls this handler, goes straight to the
                ' recomputation.
                If tbDate2.Text <> CStr(_dateFin) Then

                    ' A valid end must lie within the career bounds, fit the career type and not
                    ' fall before a numeric start year; each failure shows a message, refocuses
                    ' the box and exits without saving.
                    If CInt(tbDate2.Text) >= _anneeMiniCarriere AndAlso CInt(tbDate2.Text) <= _anneeMaxiCarriere Then
                        Select Case TypeCarriere
                            Case etypeCarriere.Passée
                                If CInt(tbDate2.Text) >= Now.Year Then
                                    MsgBox("L'année saisie ne correspond pas à une carrière passée")
                                    tbDate2.SelectAll()
                                    tbDate2.Focus()
                                    Exit Sub
                                End If
                            Case etypeCarriere.Future
                                If CInt(tbDate2.Text) < Now.Year Then
                                    MsgBox("L'année saisie ne correspond pas à une carrière future")
                                    tbDate2.SelectAll()
                                    tbDate2.Focus()
                                    Exit Sub
                                End If
                        End Select

                        If IsNumeric(tbDate1.Text) AndAlso CInt(tbDate2.Text) < CInt(tbDate1.Text) Then
                            MsgBox("L'année de fin d'une carrière ne peut pas être inférieure à l'année de début")
                            tbDate2.SelectAll()
                            tbDate2.Focus()
                            Exit Sub
                        End If

                    Else
                        MsgBox("L'année saisie n'appartient pas à la période d'activité")
                        tbDate2.SelectAll()
                        tbDate2.Focus()
                        Exit Sub


                    End If
                End If
                ' The field is set directly, not through DateFin, so the box text is left exactly
                ' as typed.
                _dateFin = CInt(tbDate2.Text)

                If TypeCarriere = etypeCarriere.Future Then
                    If Not _leRegime.DonneeAnneeFuture Is Nothing Then
                        ' A future career's end year is also written into the calculator's data
                        ' table under the regime's code, so other parts of the simulation see the
                        ' new end year.
                        monCalculateur.HtDonnees(_leRegime.DonneeAnneeFuture.codeDonnee).valeurNumerique = CInt(tbDate2.Text)
                    End If
                End If
            Else
                ' Non-numeric end text is refused and focus returns to the box; nothing is
                ' recomputed.
                MsgBox("Date de fin incorrecte")
                tbDate2.SelectAll()
                tbDate2.Focus()
                Exit Sub
            End If
        Else
            _dateFin = 0
            If TypeCarriere = etypeCarriere.Future Then
                If Not _leRegime.DonneeAnneeFuture Is Nothing Then
                    monCalculateur.HtDonnees(_leRegime.DonneeAnneeFuture.codeDonnee).valeurNumerique = 0
                End If
            End If
        End If
        Dim maDateDebut As Integer
        Dim maDateFin As Integer
        ' 1900 is a fallback that fails the "> 1900" test in RaffraichirDonneesPeriode, so
        ' unusable years make the quarters reset to zero.
        maDateDebut = 1900
        maDateFin = 1900
        If IsNumeric(tbDate1.Text) AndAlso IsNumeric(tbDate2.Text) Then
            maDateDebut = CInt(tbDate1.Text)
            maDateFin = CInt(tbDate2.Text)
        End If
        RaffraichirDonneesPeriode(maDateDebut, maDateFin)

    End Sub

    ''' <summary>
    ''' Méthode privée permettant de recalculer automatiquement les données de la période en fonction des dates 
    ''' </summary>
    ''' <param name="anneeDebut"></param>
    ''' <param name="anneeFin"></param>
    ''' <remarks></remarks>
    Private Sub RecalculerDonneesPeriode(ByVal anneeDebut As Integer, ByVal anneeFin As Integer)
        ' Assimilated quarters over the span are cut to the full span;
        ' RecalculerTrimestresAssimiles returns exactly (end - start + 1) * 4.
        If TrimAssimiles > ((anneeFin - anneeDebut) + 1) * 4 Then
            TrimAssimiles = RecalculerTrimestresAssimiles(anneeDebut, anneeFin)
        End If
        If TrimEquivalents > ((anneeFin - anneeDebut) + 1) * 4 - TrimAssimiles Then
            ' Equivalent quarters over what remains are cut to the span minus assimilated, so the
            ' two together never exceed the span.
            TrimEquivalents = RecalculerTrimestresEquivalents(anneeDebut, anneeFin) - TrimAssimiles
        End If
        ' Contributed quarters fill the rest of the span, minus the final-year deduction that
        ' RecalculerTrimestresCotises applies to future careers.
        TrimCotises = RecalculerTrimestresCotises(anneeDebut, anneeFin, TrimAssimiles + TrimEquivalents, _moisDepartRetraite, TypeCarriere)

        NbTrimestres = TrimAssimiles + TrimCotises
    End Sub

    ''' <summary>
    ''' Fonction calculant le nombre de trimestres assimilés total en fonction des années de cotisations
    ''' </summary>
    ''' <param name="anneeDebut"></param>
    ''' <param name="anneeFin"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RecalculerTrimestresAssimiles(ByVal anneeDebut As Integer, ByVal anneeFin As Integer) As Integer
        ' Four quarters per calendar year, both ends included: 2010 to 2014 gives 20. An end
        ' before the start gives zero or a negative number.
        Return ((anneeFin - anneeDebut) + 1) * 4

    End Function
    ''' <summary>
    ''' Fonction calculant le nombre de trimestres équivalents total en fonction des années de cotisations
    ''' </summary>
    ''' <param name="anneeDebut"></param>
    ''' <param name="anneeFin"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RecalculerTrimestresEquivalents(ByVal anneeDebut As Integer, ByVal anneeFin As Integer) As Integer
        ' Same four-per-year span count as the assimilated version, used as the ceiling for
        ' equivalents.
        Return ((anneeFin - anneeDebut) + 1) * 4

    End Function
    ''' <summary>
    ''' Fonction calculant le nombre de trimestres cotisés total en fonction des années de cotisations
    ''' </summary>
    ''' <param name="anneeDebut"></param>
    ''' <param name="anneeFin"></param>
    ''' <param name="autresTrimestres"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RecalculerTrimestresCotises(ByVal anneeDebut As Integer, ByVal anneeFin As Integer, ByVal autresTrimestres As Integer, ByVal moisDepartRetraite As Integer, ByVal typeCarriere As etypeCarriere) As Integer
        ' Starts from the whole span minus the quarters already given to other types. Example:
        ' 2025 to 2030 is 24 quarters; with 4 others, 20 remain.
        Dim monTrimestreCotise As Integer = (((anneeFin - anneeDebut) + 1) * 4) - autresTrimestres
        Dim maReponse As Reponse = Nothing
        ' Without a stored answer 146, no deduction is applied, whatever the career type.
        If monCalculateur.ReponsesAuxQuestions.ContainsKey(146) Then
            maReponse = CType(monCalculateur.ReponsesAuxQuestions(146), Reponse)
        End If

        If Not maReponse Is Nothing Then
            ' For a future career whose answer 146 is not "MSA (Exploitant agricole)", the final
            ' year loses quarters by retirement month: months up to 3 lose 4, up to 6 lose 3, up
            ' to 9 lose 2, later months lose 1. Example: 20 quarters and month 5 give 17.
            If maReponse.Libelle <> "MSA (Exploitant agricole)" AndAlso typeCarriere = etypeCarriere.Future Then
                If moisDepartRetraite <= 3 Then
                    monTrimestreCotise -= 4
                ElseIf moisDepartRetraite <= 6 Then
                    monTrimestreCotise -= 3
                ElseIf moisDepartRetraite <= 9 Then
                    monTrimestreCotise -= 2
                Else
                    monTrimestreCotise -= 1
                End If
                If monTrimestreCotise < 0 Then monTrimestreCotise = 0
            End If
        End If
        Return monTrimestreCotise

    End Function

    ''' <summary>
    ''' Méthode privée permettant de raffraichir les données de la période lorsque les dates changent
    ''' </summary>
    ''' <param name="anneeDebut"></param>
    ''' <param name="anneeFin"></param>
    ''' <remarks></remarks>
    Private Sub RaffraichirDonneesPeriode(ByVal anneeDebut As Integer, ByVal anneeFin As Integer)
        ' Only the "> 1900" test uses the arguments; the recomputation itself uses the stored
        ' DateDebut and DateFin.
        If anneeDebut > 1900 AndAlso anneeFin > 1900 Then
            RecalculerDonneesPeriode(DateDebut, DateFin)
            _Conteneur.Modifié = True
        Else
            TrimAssimiles = 0
            TrimEquivalents = 0
            TrimCotises = 0
            NbTrimestres = 0
        End If

    End Sub

    ''' <summary>
    ''' Handles a typed contributed count: empty, unchanged or non-numeric text is left as is and
    ''' nothing is saved.
    ''' </summary>
    Private Sub txtTrimCotises_LostFocus(sender As Object, e As EventArgs) Handles txtTrimCotises.LostFocus
        If Not String.IsNullOrEmpty(txtTrimCotises.Text) Then
            If txtTrimCotises.Text <> CStr(_trimCotises) Then
                If IsNumeric(txtTrimCotises.Text) Then
                    ' A single count may not exceed the span of (end - start + 1) * 4; the limit
                    ' applies only once both years are non-zero.
                    If (_dateDebut <> 0 And _dateFin <> 0) AndAlso CInt(txtTrimCotises.Text) > (((_dateFin - _dateDebut) + 1) * 4) Then
                        MsgBox("Le nombre de trimestres saisi ne peut être supérieur au nombre de trimestres de la carrière.")
                        txtTrimCotises.SelectAll()
                        txtTrimCotises.Focus()
                    Else
                        ' The combined check against the other two types runs next; only if it
                        ' passes is the value kept and the container flagged.
                        If CalculerTrimestrestotaux(txtTrimCotises) = True Then
                            TrimCotises = CInt(txtTrimCotises.Text)
                            _Conteneur.Modifié = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the contributed handler, applied to the assimilated box.
    ''' </summary>
    Private Sub txtTrimAssimilés_LostFocus(sender As Object, e As EventArgs) Handles txtTrimAssimilés.LostFocus
        If Not String.IsNullOrEmpty(txtTrimAssimilés.Text) Then
            If txtTrimAssimilés.Text <> CStr(_trimAssimiles) Then
                If IsNumeric(txtTrimAssimilés.Text) Then
                    If (_dateDebut <> 0 And _dateFin <> 0) AndAlso CInt(txtTrimAssimilés.Text) > (((_dateFin - _dateDebut) + 1) * 4) Then
                        MsgBox("Le nombre de trimestres saisi ne peut être supérieur au nombre de trimestres de la carrière.")
                        txtTrimAssimilés.SelectAll()
                        txtTrimAssimilés.Focus()
                    Else
                        If CalculerTrimestrestotaux(txtTrimAssimilés) = True Then
                            TrimAssimiles = CInt(txtTrimAssimilés.Text)
                            _Conteneur.Modifié = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the contributed handler, applied to the equivalent box.
    ''' </summary>
    Private Sub txtTrimEquivalents_LostFocus(sender As Object, e As EventArgs) Handles txtTrimEquivalents.LostFocus
        If Not String.IsNullOrEmpty(txtTrimEquivalents.Text) Then
            If txtTrimEquivalents.Text <> CStr(_trimEquivalents) Then
                If IsNumeric(txtTrimEquivalents.Text) Then
                    If (_dateDebut <> 0 And _dateFin <> 0) AndAlso CInt(txtTrimEquivalents.Text) > (((_dateFin - _dateDebut) + 1) * 4) Then
                        MsgBox("Le nombre de trimestres saisi ne peut être supérieur au nombre de trimestres de la carrière.")
                        txtTrimEquivalents.SelectAll()
                        txtTrimEquivalents.Focus()
                    Else
                        If CalculerTrimestrestotaux(txtTrimEquivalents) = True Then
                            TrimEquivalents = CInt(txtTrimEquivalents.Text)
                            _Conteneur.Modifié = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks that the edited box plus the stored values of the other two types stay within the
    ''' span, then copies all three boxes into their properties. The box is found by its Name, so
    ''' renaming these designer controls would stop the sum from being taken.
    ''' </summary>
    Private Function CalculerTrimestrestotaux(ByRef maTextBox As TextBox) As Boolean
        'Calcul du nombre de trimestres total cotisés + assimilés + equivalents
        Dim resultat As Integer
        Dim reussi As Boolean
        ' Most quarters the three types may hold together, before any final-year cut.
        Dim nbTrimMax As Integer = (((_dateFin - _dateDebut) + 1) * 4)
        ' For a future career with a stored answer 987 and an answer 146 other than "MSA
        ' (Exploitant agricole)", the limit is cut by the retirement month of answer 987: after
        ' September 1, after June 2, after March 3, otherwise 4. Example: 2025 to 2030 with an
        ' August date gives 24 - 2 = 22.
        If TypeCarriere = etypeCarriere.Future AndAlso monCalculateur.ReponsesAuxQuestions.ContainsKey(987) AndAlso monCalculateur.ReponsesAuxQuestions.ContainsKey(146) AndAlso monCalculateur.ReponsesAuxQuestions(146).Libelle <> "MSA (Exploitant agricole)" Then
            Dim maReponse As Reponse = monCalculateur.ReponsesAuxQuestions(987)
            If IsDate(maReponse.Libelle) Then
                Dim maDateDepartRetraite As Date = CDate(maReponse.Libelle)
                If maDateDepartRetraite.Month > 9 Then
                    nbTrimMax -= 1
                ElseIf maDateDepartRetraite.Month > 6 Then
                    nbTrimMax -= 2
                ElseIf maDateDepartRetraite.Month > 3 Then
                    nbTrimMax -= 3
                Else
                    nbTrimMax -= 4
                End If
            End If

        End If
        Select Case maTextBox.Name
            Case "txtTrimAssimilés"
                If IsNumeric(txtTrimAssimilés.Text) Then
                    ' Only the edited box is read from its text; the other two come from the
                    ' properties, so unsaved text in those boxes is not counted.
                    resultat = TrimCotises + CInt(txtTrimAssimilés.Text) + TrimEquivalents
                Else
                    resultat = TrimCotises + TrimEquivalents
                End If

            Case "txtTrimCotises"
                If IsNumeric(txtTrimCotises.Text) Then
                    resultat = CInt(txtTrimCotises.Text) + TrimAssimiles + TrimEquivalents
                Else
                    resultat = TrimAssimiles + TrimEquivalents
                End If

            Case "txtTrimEquivalents"
                If IsNumeric(txtTrimEquivalents.Text) Then
                    resultat = TrimCotises + TrimAssimiles + CInt(txtTrimEquivalents.Text)
                Else
                    resultat = TrimCotises + TrimAssimiles
                End If


        End Select
        ' When the sum is too high, all three boxes are reset from the saved properties and focus
        ' returns to the edited box, so the rejected entry is discarded.
        If (_dateDebut <> 0 And _dateFin <> 0) AndAlso resultat > nbTrimMax Then
            MsgBox("Le nombre de trimestres total ne peut être supérieur au nombre de trimestres de la carrière. (Attention, si la dernière année d'activité n'est pas complète, le nombre de trimestres pour l'année est inférieur à 4.)")
            txtTrimAssimilés.Text = TrimAssimiles
            txtTrimCotises.Text = TrimCotises
            txtTrimEquivalents.Text = TrimEquivalents
            maTextBox.SelectAll()
            maTextBox.Focus()
            reussi = False
        Else
            ' Every box is copied back, with a non-numeric or negative value stored as 0.
            If IsNumeric(txtTrimEquivalents.Text) AndAlso CInt(txtTrimEquivalents.Text) >= 0 Then
                TrimEquivalents = CInt(txtTrimEquivalents.Text)
            Else
                TrimEquivalents = 0
            End If
            If IsNumeric(txtTrimAssimilés.Text) AndAlso CInt(txtTrimAssimilés.Text) >= 0 Then
                TrimAssimiles = CInt(txtTrimAssimilés.Text)
            Else
                TrimAssimiles = 0
            End If
            If IsNumeric(txtTrimCotises.Text) AndAlso CInt(txtTrimCotises.Text) >= 0 Then
                TrimCotises = CInt(txtTrimCotises.Text)
            Else
                TrimCotises = 0
            End If
            _Conteneur.Modifié = True
            ' The total counts contributed plus assimilated quarters only; equivalents are left
            ' out.
            NbTrimestres = TrimCotises + TrimAssimiles
            reussi = True
        End If

        Return reussi
    End Function


    ''' <summary>
    ''' Procédure déclenchée au relâchement d'une touche dans le contrôle Revenus
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">KeyEventArgs</param>
    ''' <remarks></remarks>
    Private Sub tbRevenus_KeyUp(sender As Object, e As KeyEventArgs) Handles tbRevenus.KeyUp
        ' Formatting runs on each key release except Tab, so the text is regrouped while the user
        ' types.
        If e.KeyCode <> Keys.Tab Then

            ' Text still ending with "," is left alone so a decimal comma being typed is not
            ' removed; four characters or more are needed before regrouping.
            If Not String.IsNullOrEmpty(tbRevenus.Text) AndAlso Not tbRevenus.Text.EndsWith(",") AndAlso IsNumeric(tbRevenus.Text) AndAlso tbRevenus.Text.Length > 3 Then

                Dim monRevenu As Double = CDbl(tbRevenus.Text)
                ' A fractional amount is regrouped with one decimal digit only when its whole part
                ' passes 999; a whole amount is always regrouped. The caret goes to the end so
                ' typing continues after the last digit.
                If IsDecimal(monRevenu) Then
                    If Math.Floor(monRevenu) > 999 Then
                        tbRevenus.Text = CDbl(tbRevenus.Text).ToString("#,#.#")
                        tbRevenus.SelectionStart = tbRevenus.Text.Length

                    End If
                Else
                    tbRevenus.Text = CDbl(tbRevenus.Text).ToString("#,#")
                    tbRevenus.SelectionStart = tbRevenus.Text.Length
                End If
            End If
        End If
    End Sub

    Private Sub tbRevenus_LostFocus(sender As Object, e As EventArgs) Handles tbRevenus.LostFocus
        ' Non-numeric text is not saved and the container is not flagged. A numeric value goes
        ' through Revenus, which reformats the box without decimals.
        If IsNumeric(tbRevenus.Text) Then
            Revenus = CDbl(tbRevenus.Text)
            _Conteneur.Modifié = True
        End If
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à la sortie du contrôle Option 1
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub tbOption1_LostFocus(sender As Object, e As EventArgs) Handles tbOption1.LostFocus
        ' Each option text box is checked against its option's type as focus leaves it.
        VerifieContenuOption(1)

    End Sub

    ''' <summary>
    ''' Procédure déclenchée à la sortie du contrôle Option 2
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub tbOption2_LostFocus(sender As Object, e As EventArgs) Handles tbOption2.LostFocus
        VerifieContenuOption(2)

    End Sub

    ''' <summary>
    ''' Procédure déclenchée à la sortie du contrôle Option 3
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub tbOption3_LostFocus(sender As Object, e As EventArgs) Handles tbOption3.LostFocus
        VerifieContenuOption(3)

    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Trimestres cotises
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideCotises_Click(sender As Object, e As EventArgs) Handles pbAideCotises.Click
        ' Help opens as a modal window, so the block waits until it is closed; the icon is only
        ' visible when the help text is set.
        Dim maFormAide As New frmAide() With {.aide = _aideTrimCotises, .titre = "Aide des trimestres cotisés"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Trimestres assimiles
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideAssimiles_Click(sender As Object, e As EventArgs) Handles pbAideAssimiles.Click
        Dim maFormAide As New frmAide() With {.aide = _aideTrimAssimiles, .titre = "Aide des trimestres assimilés"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Trimestres equivalents
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideEquivalents_Click(sender As Object, e As EventArgs) Handles pbAideEquivalents.Click
        Dim maFormAide As New frmAide() With {.aide = _aideTrimEquivalents, .titre = "Aide des trimestres équivalents"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Trimestres total
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideTotaux_Click(sender As Object, e As EventArgs) Handles pbAideTotaux.Click
        ' The total-quarters help uses its own title but works like the other help icons.
        Dim maFormAide As New frmAide() With {.aide = _aideTrimTotaux, .titre = "Aide des trimestres validés"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Revenus
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideRevenus_Click(sender As Object, e As EventArgs) Handles pbAideRevenus.Click
        ' The income help icon is made visible only by RaffraichirControle, and only for future
        ' careers with help text.
        Dim maFormAide As New frmAide() With {.aide = _aideRevenus, .titre = "Aide des revenus moyens"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Option 1
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideOption1_Click(sender As Object, e As EventArgs) Handles pbAideOption1.Click
        ' Option help windows share the generic "Aide" title because the option labels vary from
        ' one regime to another.
        Dim maFormAide As New frmAide() With {.aide = _aideOption1, .titre = "Aide"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Option 2
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideOption2_Click(sender As Object, e As EventArgs) Handles pbAideOption2.Click
        Dim maFormAide As New frmAide() With {.aide = _aideOption2, .titre = "Aide"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

    ''' <summary>
    ''' Procédure déclenchée à lorsque l'utilisateur clique sur le bouton "aide" du contrôle Option 3
    ''' </summary>
    ''' <param name="sender">Objet</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Private Sub pbAideOption3_Click(sender As Object, e As EventArgs) Handles pbAideOption3.Click
        Dim maFormAide As New frmAide() With {.aide = _aideOption3, .titre = "Aide"}
        maFormAide.ShowDialog()
        maFormAide.Dispose()
    End Sub

#End Region


End Class
