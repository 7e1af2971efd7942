Imports ZendaTro.Welvovo.Core

''' <summary>
''' Définis les règles RAM à mettre en place pour le régime
''' </summary>
Public Class Regimes

#Region "Propriétés"
    ''' <summary>
    ''' Public code of the scheme. The setter keeps at most 10 characters, and UpdateRegimes
    ''' uses the stored value to find the row to change. The setter reads value.Length, so
    ''' assigning Nothing throws a NullReferenceException.
    ''' </summary>
    Public Property Code As String
        Get
            Return _code
        End Get
        Set(value As String)
            ' Longer input is cut, not rejected. For example, "ABCDEFGHIJKL" (12 characters)
            ' is stored as "ABCDEFGHIJ". A value of exactly 10 characters is kept as it is.
            If value.Length > 10 Then
                _code = value.Substring(0, 10)
            Else
                _code = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backing field for Code. The constructor writes it directly, so the 10-character cap is
    ''' applied only when the value goes through the property setter, as RetourneRegime does.
    ''' </summary>
    Private _code As String

    ''' <summary>
    ''' Group identifier, capped at 10 characters like Code. Saved to reg_GroupeID, and
    ''' SelectRegimes can filter on it as an exact match.
    ''' </summary>
    Public Property GroupeID As String
        Get
            Return _groupeID
        End Get
        Set(value As String)
            ' The same 10-character cut as Code: "GROUPE-RETRAITE" (15 characters) becomes
            ' "GROUPE-RET".
            If value.Length > 10 Then
                _groupeID = value.Substring(0, 10)
            Else
                _groupeID = value
            End If
        End Set
    End Property
    Private _groupeID As String

    ''' <summary>
    ''' Display label, capped at 250 characters. SelectRegimes matches it with LIKE and uses it
    ''' as the second sort key after Ordre.
    ''' </summary>
    Public Property Libelle As String
        Get
            Return _libelle
        End Get
        Set(value As String)
            ' Only the first 250 characters are kept. A 300-character label loses its last 50
            ' characters before it reaches the database.
            If value.Length > 250 Then
                _libelle = value.Substring(0, 250)
            Else
                _libelle = value
            End If
        End Set
    End Property
    Private _libelle As String

    ''' <summary>
    ''' Free text with no length cap in the setter. RetourneRegime sets it to String.Empty when
    ''' the column is missing or NULL, so a loaded scheme never carries Nothing here.
    ''' </summary>
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property
    Private _description As String

    ''' <summary>
    ''' Filled by RetourneRegime from the reg_Question column. InsertRegimes and UpdateRegimes
    ''' do not list that column, so a change to this property is not written by them.
    ''' </summary>
    Public Property MaQuestionValidation As Question
        Get
            Return _QuestionValidation
        End Get
        Set(value As Question)
            _QuestionValidation = value
        End Set
    End Property
    Private _QuestionValidation As Question

    ''' <summary>
    ''' Sort key: SelectRegimes orders by reg_Ordre first. It also filters on it, where -1 means
    ''' "no filter", so a scheme stored with Ordre -1 cannot be searched by order.
    ''' </summary>
    Public Property Ordre As Integer
        Get
            Return _ordre
        End Get
        Set(value As Integer)
            _ordre = value
        End Set
    End Property
    Private _ordre As Integer

    ''' <summary>
    ''' Libéllé à ajouter devant le descriptif de chaque rubrique pour savoir si elle doit être ajoutée au calcul RAM ou NON
    ''' </summary>
    Public Property LibelleRAM As String
        Get
            Return _libelleRAM
        End Get
        Set(value As String)
            ' Cut to 50 characters. For example, a 60-character prefix keeps only its first
            ' 50. The constructor's LibelleSAM argument lands in the backing field without
            ' this cut.
            If value.Length > 50 Then
                _libelleRAM = value.Substring(0, 50)
            Else
                _libelleRAM = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backing field for LibelleRAM. It is saved to reg_LibelleRAM and, like the other text
    ''' fields, passes through ObjGestionBD.DoubleLesQuotes when the SQL is built.
    ''' </summary>
    Private _libelleRAM As String

    ''' <summary>
    ''' Donnée SAM à utiliser
    ''' </summary>
    Public Property DonneeSalaireAnnuelMoyen As DonneesReferences
        Get
            Return _donneeSalaireAnnuelMoyen
        End Get
        Set(value As DonneesReferences)
            _donneeSalaireAnnuelMoyen = value
        End Set
    End Property
    ''' <summary>
    ''' Each DonneesReferences link is persisted only by its codeDonnee, concatenated as a bare
    ''' number, or as SQL NULL when the property is Nothing. RetourneRegime rebuilds it from
    ''' that number.
    ''' </summary>
    Private _donneeSalaireAnnuelMoyen As DonneesReferences

    ''' <summary>
    ''' Donnée Nb trimestre à valider
    ''' </summary>
    Public Property DonneeNbTrimestres As DonneesReferences
        Get
            Return _donneeNbTrimestres
        End Get
        Set(value As DonneesReferences)
            _donneeNbTrimestres = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_DonneeTrimestresValides. On read it is restored only when the column is
    ''' non-null and numeric; otherwise the property stays Nothing.
    ''' </summary>
    Private _donneeNbTrimestres As DonneesReferences

    ''' <summary>
    ''' Donnée Nb autres trimestres
    ''' </summary>
    Public Property DonneeAutresTrimestres As DonneesReferences
        Get
            Return _donneeAutresTrimestres
        End Get
        Set(value As DonneesReferences)
            _donneeAutresTrimestres = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_DonneeAutresTrim with the same NULL-or-code rule as the other reference
    ''' links.
    ''' </summary>
    Private _donneeAutresTrimestres As DonneesReferences

    ''' <summary>
    ''' Donnée SAM NRCO à utiliser
    ''' </summary>
    Public Property DonneeSalaireAnnuelMoyenNRCO As DonneesReferences
        Get
            Return _donneeSalaireAnnuelMoyenNRCO
        End Get
        Set(value As DonneesReferences)
            _donneeSalaireAnnuelMoyenNRCO = value
        End Set
    End Property
    ''' <summary>
    ''' The NRCO set of three links (salary, quarters, other quarters) mirrors the first set
    ''' column for column, with NRCO-suffixed database columns in both insert and update.
    ''' </summary>
    Private _donneeSalaireAnnuelMoyenNRCO As DonneesReferences

    ''' <summary>
    ''' Donnée Nb trimestre NRCO à valider
    ''' </summary>
    Public Property DonneeNbTrimestresNRCO As DonneesReferences
        Get
            Return _donneeNbTrimestresNRCO
        End Get
        Set(value As DonneesReferences)
            _donneeNbTrimestresNRCO = value
        End Set
    End Property
    Private _donneeNbTrimestresNRCO As DonneesReferences

    ''' <summary>
    ''' Donnée Nb autres trimestres
    ''' </summary>
    Public Property DonneeAutresTrimestresNRCO As DonneesReferences
        Get
            Return _donneeAutresTrimestresNRCO
        End Get
        Set(value As DonneesReferences)
            _donneeAutresTrimestresNRCO = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_DonneeAutresTrimNRCO. Loading falls back to a bare DonneesReferences
    ''' holding only the code when RetourneRegime runs with DonneesSimples True.
    ''' </summary>
    Private _donneeAutresTrimestresNRCO As DonneesReferences

    ''' <summary>
    ''' Scheme colour. It is persisted as the single integer from Color.ToArgb and rebuilt with
    ''' Color.FromArgb, so alpha, red, green and blue survive the round trip.
    ''' </summary>
    Public Property Couleur As Color
        Get
            Return _couleur
        End Get
        Set(value As Color)
            _couleur = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor sets this from an integer ARGB value. The default argument 0 gives
    ''' Color.FromArgb(0), which has alpha 0 and is therefore fully transparent.
    ''' </summary>
    Private _couleur As Color

    ''' <summary>
    ''' Question permettant de se positionner sur l'année de départ future du régime
    ''' </summary>
    Public Property QuestionFuture As Question
        Get
            Return _questionFuture
        End Get
        Set(value As Question)
            _questionFuture = value
        End Set
    End Property
    ''' <summary>
    ''' Every Question link is persisted as its CodeQuestion text, or as a quoted empty string
    ''' when the property is Nothing. Because RetourneRegime loads question columns only when
    ''' IsNumeric is True, an empty string reads back as Nothing.
    ''' </summary>
    Private _questionFuture As Question

    ''' <summary>
    ''' Question de synthèse permettant d'avoir le nb de trimestres acquis sur le régime
    ''' </summary>
    Public Property QuestionTrimAcquisSynthese As Question
        Get
            Return _questionTrimAcquisSynthese
        End Get
        Set(value As Question)
            _questionTrimAcquisSynthese = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_QTrimAcquisSynthese. A full load takes element 0 of Question.ListeQuestion
    ''' for that code, so an unknown code makes the whole row load fail.
    ''' </summary>
    Private _questionTrimAcquisSynthese As Question

    ''' <summary>
    ''' Question de synthèse permettant d'avoir le nb de trimestres à acquérir sur le régime
    ''' </summary>
    Public Property QuestionTrimAAcquerirSynthese As Question
        Get
            Return _questionTrimAAcquerirSynthese
        End Get
        Set(value As Question)
            _questionTrimAAcquerirSynthese = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_QTrimAAcquerirSynthese, following the same empty-string-when-absent and
    ''' numeric-only-on-read rules as the other questions.
    ''' </summary>
    Private _questionTrimAAcquerirSynthese As Question

    ''' <summary>
    ''' Question de synthèse permettant d'avoir le nb de trimestres équivalents acquis sur le régime
    ''' </summary>
    Public Property QuestionTrimEquivalents As Question
        Get
            Return _questionTrimEquivalents
        End Get
        Set(value As Question)
            _questionTrimEquivalents = value
        End Set
    End Property
    Private _questionTrimEquivalents As Question


    ''' <summary>
    ''' Question de synthèse permettant d'avoir le SAM sur le régime
    ''' </summary>
    Public Property QuestionSAMSynthese As Question
        Get
            Return _questionSAMSynthese
        End Get
        Set(value As Question)
            _questionSAMSynthese = value
        End Set
    End Property
    Private _questionSAMSynthese As Question

    ''' <summary>
    ''' Question de synthèse permettant d'avoir l'annee de liquidation sur le régime
    ''' </summary>
    Public Property QuestionRegLiquide As Question
        Get
            Return _questionRegLiquide
        End Get
        Set(value As Question)
            _questionRegLiquide = value
        End Set
    End Property
    ''' <summary>
    ''' The constructor always starts this at Nothing. Only the setter or RetourneRegime (from
    ''' reg_QRegimeLiquide) gives it a value.
    ''' </summary>
    Private _questionRegLiquide As Question

    ''' <summary>
    ''' Question de synthèse permettant de faire la jonction entre 2 régimes de fin de carrière
    ''' </summary>
    Public Property QuestionRegComplLiquide1 As Question
        Get
            Return _questionRegComplLiquide1
        End Get
        Set(value As Question)
            _questionRegComplLiquide1 = value
        End Set
    End Property
    ''' <summary>
    ''' The two ComplLiquide questions go to separate columns, reg_QRegimeComplLiquide1 and
    ''' reg_QRegimeComplLiquide2, and are handled independently everywhere.
    ''' </summary>
    Private _questionRegComplLiquide1 As Question

    ''' <summary>
    ''' Question de synthèse permettant de faire la jonction entre 2 régimes de fin de carrière
    ''' </summary>
    Public Property QuestionRegComplLiquide2 As Question
        Get
            Return _questionRegComplLiquide2
        End Get
        Set(value As Question)
            _questionRegComplLiquide2 = value
        End Set
    End Property
    Private _questionRegComplLiquide2 As Question

    ''' <summary>
    ''' Question permettant de se situer dans l'employeur que le régime en cours
    ''' </summary>
    Public Property QuestionMemeEmployeur As Question
        Get
            Return _questionMemeEmployeur
        End Get
        Set(value As Question)
            _questionMemeEmployeur = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_QRegimeMemeEmployeur. It is paired with the display rubric
    ''' RubAffichageQMemeEmployeur, but the two are saved and loaded separately.
    ''' </summary>
    Private _questionMemeEmployeur As Question

    ''' <summary>
    ''' Question permettant de se situer dans l'employeur différent que le régime en cours
    ''' </summary>
    Public Property QuestionAutreEmployeur As Question
        Get
            Return _questionAutreEmployeur
        End Get
        Set(value As Question)
            _questionAutreEmployeur = value
        End Set
    End Property
    Private _questionAutreEmployeur As Question


    ''' <summary>
    ''' si une rubrique d'affichage est précisée alors seul le total de cette rubrique sera affiché dans l'écran de préconisation
    ''' </summary>
    Public Property RubAffichage As DonneesRubriques
        Get
            Return _rubAffichage
        End Get
        Set(value As DonneesRubriques)
            _rubAffichage = value
        End Set
    End Property
    ''' <summary>
    ''' Every DonneesRubriques link is saved as its codeRubrique number or as SQL NULL. On read
    ''' a value of 0 or less is ignored, so a stored 0 comes back as Nothing and the next update
    ''' writes NULL.
    ''' </summary>
    Private _rubAffichage As DonneesRubriques

    ''' <summary>
    ''' si une rubrique préconisation est précisée alors seul le total de cette rubrique sera affiché dans l'écran de préconisation
    ''' </summary>
    Public Property RubPreconisation As DonneesRubriques
        Get
            Return _rubPreconisation
        End Get
        Set(value As DonneesRubriques)
            _rubPreconisation = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_RubPreconisation. It is loaded through DonneesRubriques.ListeRubrique in
    ''' full mode, or as a stub carrying only the code in simple mode.
    ''' </summary>
    Private _rubPreconisation As DonneesRubriques

    ''' <summary>
    ''' si une rubrique Limite est précisée alors cette rubrique fonctionne comme Préconisation mais par borne : c'est à dire qu'on affiche une 1ere rubrique PRestationBrute puis une 2eme Limite et les bornes déclarées
    ''' </summary>
    Public Property RubLimite As DonneesRubriques
        Get
            Return _rubLimite
        End Get
        Set(value As DonneesRubriques)
            _rubLimite = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_RubLimite with the same positive-code rule as the other rubrics.
    ''' </summary>
    Private _rubLimite As DonneesRubriques

    ''' <summary>
    ''' si une rubrique d'affichage est précisée alors seul le total de cette rubrique sera affiché dans l'écran des rubriques par régime - secrétariat
    ''' </summary>
    Public Property RubAffichageQMemeEmployeur As DonneesRubriques
        Get
            Return _rubAffichageQMemeEmployeur
        End Get
        Set(value As DonneesRubriques)
            _rubAffichageQMemeEmployeur = value
        End Set
    End Property
    ''' <summary>
    ''' RetourneRegime assigns this backing field directly rather than the property. The two are
    ''' equivalent because the setter only stores the value.
    ''' </summary>
    Private _rubAffichageQMemeEmployeur As DonneesRubriques

    ''' <summary>
    ''' si une rubrique d'affichage est précisée alors seul le total de cette rubrique sera affiché dans l'écran des rubriques par régime - secrétariat
    ''' </summary>
    Public Property RubAffichageQAutreEmployeur As DonneesRubriques
        Get
            Return _rubAffichageQAutreEmployeur
        End Get
        Set(value As DonneesRubriques)
            _rubAffichageQAutreEmployeur = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_RubAffichageQAutreEmployeur, following the same positive-code rule as
    ''' RubAffichageQMemeEmployeur.
    ''' </summary>
    Private _rubAffichageQAutreEmployeur As DonneesRubriques

    ''' <summary>
    ''' Donnée Affichage relevé de carrière
    ''' </summary>
    Public Property DonneeAffichageReleveCarriere As DonneesReferences
        Get
            Return _donneeAffichageReleveCarriere
        End Get
        Set(value As DonneesReferences)
            _donneeAffichageReleveCarriere = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_donneeAffichageReleveCarriere. It is the second-to-last value in the
    ''' INSERT value list and must stay aligned with its column there.
    ''' </summary>
    Private _donneeAffichageReleveCarriere As DonneesReferences

    ''' <summary>
    ''' Donnée Annee Future
    ''' </summary>
    Public Property DonneeAnneeFuture As DonneesReferences
        Get
            Return _donneeAnneeFuture
        End Get
        Set(value As DonneesReferences)
            _donneeAnneeFuture = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in reg_donneeAnneeFuture and read back with the usual non-null-and-numeric check.
    ''' </summary>
    Private _donneeAnneeFuture As DonneesReferences


    ''' <summary>
    ''' Reference-data link saved to reg_donneeProrataAnnees. It is the last column of both the
    ''' INSERT and the UPDATE, and it is NULL when Nothing.
    ''' </summary>
    Public Property DonneeProrataAnnees As DonneesReferences
        Get
            Return _DonneeProrataAnnees
        End Get
        Set(value As DonneesReferences)
            _DonneeProrataAnnees = value
        End Set
    End Property
    Private _DonneeProrataAnnees As DonneesReferences

#End Region

#Region "Constructeur"
    ''' <summary>
    ''' Constructeur
    ''' </summary>
    Public Sub New(Optional monCode As String = "" _
                   , Optional monGroupeID As String = "" _
                   , Optional monLibelle As String = "" _
                   , Optional maDescription As String = "" _
                   , Optional maQuestion As Question = Nothing _
                   , Optional MonOrdre As Integer = 0 _
                   , Optional LibelleSAM As String = "" _
                   , Optional DonneeSalaireAnnuel As DonneesReferences = Nothing _
                   , Optional DonneeTrimestres As DonneesReferences = Nothing _
                   , Optional maCouleur As Integer = 0 _
                   , Optional DonneeTrimestresAutres As DonneesReferences = Nothing _
                   , Optional MaQuestionFuture As Question = Nothing _
                   , Optional MaQuestionTrimAcquisSynthese As Question = Nothing _
                   , Optional MaQuestionTrimAAcquerirSynthese As Question = Nothing _
                   , Optional MaQuestionSAMSynthese As Question = Nothing _
                   , Optional MaQuestionTrimEquivalents As Question = Nothing _
                   , Optional DonneeSalaireAnnuelNRCO As DonneesReferences = Nothing _
                   , Optional DonneeTrimestresNRCO As DonneesReferences = Nothing _
                   , Optional DonneeTrimestresAutresNRCO As DonneesReferences = Nothing _
                   , Optional donneeAnneeFuture As DonneesReferences = Nothing _
                   , Optional donneeAffichageReleveCarriere As DonneesReferences = Nothing _
                   , Optional donneeProrataAnnees As DonneesReferences = Nothing)

        ' Arguments are written straight into the backing fields, so the length caps in the
        ' Code, GroupeID, Libelle and LibelleRAM setters are not applied here. A 12-character
        ' monCode is kept whole.
        _code = monCode
        _groupeID = monGroupeID
        _libelle = monLibelle
        ' The validation question comes from maQuestion and is not written by InsertRegimes or
        ' UpdateRegimes.
        _QuestionValidation = maQuestion
        _description = maDescription
        _ordre = MonOrdre
        _libelleRAM = LibelleSAM
        _donneeSalaireAnnuelMoyen = DonneeSalaireAnnuel
        _donneeNbTrimestres = DonneeTrimestres
        _donneeAutresTrimestres = DonneeTrimestresAutres
        ' maCouleur is read as a packed ARGB integer. Passing the result of a previous ToArgb
        ' call, such as -5189177, restores the same opaque colour.
        _couleur = Color.FromArgb(maCouleur)
        _questionFuture = MaQuestionFuture
        _questionTrimAcquisSynthese = MaQuestionTrimAcquisSynthese
        _questionTrimAAcquerirSynthese = MaQuestionTrimAAcquerirSynthese
        _questionTrimEquivalents = MaQuestionTrimEquivalents
        _questionSAMSynthese = MaQuestionSAMSynthese
        ' These ten links have no constructor argument. They start as Nothing, which means an
        ' empty question code or a NULL rubric when the object is saved.
        _questionRegLiquide = Nothing
        _questionRegComplLiquide1 = Nothing
        _questionRegComplLiquide2 = Nothing
        _questionMemeEmployeur = Nothing
        _questionAutreEmployeur = Nothing
        _rubAffichage = Nothing
        _rubPreconisation = Nothing
        _rubLimite = Nothing
        _rubAffichageQMemeEmployeur = Nothing
        _rubAffichageQAutreEmployeur = Nothing
        _donneeSalaireAnnuelMoyenNRCO = DonneeSalaireAnnuelNRCO
        _donneeNbTrimestresNRCO = DonneeTrimestresNRCO
        _donneeAutresTrimestresNRCO = DonneeTrimestresAutresNRCO
        ' The last three links go through their property setters. Those setters only assign
        ' the field, so the effect matches the direct field writes above.
        Me.DonneeAnneeFuture = donneeAnneeFuture
        Me.DonneeAffichageReleveCarriere = donneeAffichageReleveCarriere
        Me.DonneeProrataAnnees = donneeProrataAnnees

    End Sub
#End Region

#Region "Insert d'un régime"

    ''' <summary>
    ''' Ajoute un nouvel régime
    ''' </summary>
    Public Function InsertRegimes() As Integer

        ' Builds one INSERT covering all 31 stored columns from the current field values. Any
        ' exception, including one raised while concatenating, is logged and turned into -1.
        Try
            ' Column names listed here must stay in the same order as the values appended
            ' below. Inserting or moving one without the other shifts every later value into
            ' the wrong column.
            Dim maRequete As String = "INSERT INTO Regimes("
            maRequete &= " reg_codeRegime"
            maRequete &= ", reg_Libelle"
            maRequete &= ", reg_Description"
            maRequete &= ", reg_GroupeID"
            maRequete &= ", reg_Ordre "
            maRequete &= ", reg_LibelleRAM"
            maRequete &= ", reg_DonneeSalaireMoyen"
            maRequete &= ", reg_DonneeTrimestresValides"
            maRequete &= ", reg_DonneeAutresTrim"
            maRequete &= ", reg_Couleur"
            maRequete &= ", reg_QuestionFuture"
            maRequete &= ", reg_QTrimAcquisSynthese"
            maRequete &= ", reg_QTrimAAcquerirSynthese"
            maRequete &= ", reg_QTrimEquivalents"
            maRequete &= ", reg_QSAMSynthese"
            maRequete &= ", reg_QRegimeLiquide"
            maRequete &= ", reg_QRegimeComplLiquide1"
            maRequete &= ", reg_QRegimeComplLiquide2"
            maRequete &= ", reg_QRegimeMemeEmployeur"
            maRequete &= ", reg_QRegimeAutreEmployeur"
            maRequete &= ", reg_RubAffichage"
            maRequete &= ", reg_RubPreconisation"
            maRequete &= ", reg_RubLimite"
            maRequete &= ", reg_RubAffichageQMemeEmployeur"
            maRequete &= ", reg_RubAffichageQAutreEmployeur"
            maRequete &= ", reg_DonneeSalaireMoyenNRCO"
            maRequete &= ", reg_DonneeTrimestresValidesNRCO"
            maRequete &= ", reg_DonneeAutresTrimNRCO"
            maRequete &= ", reg_donneeAffichageReleveCarriere"
            maRequete &= ", reg_donneeAnneeFuture"
            maRequete &= ", reg_donneeProrataAnnees"
            maRequete &= ") VALUES ("
            ' The value list starts with the four text fields, each passed through
            ' ObjGestionBD.DoubleLesQuotes, in the same order as reg_codeRegime, reg_Libelle,
            ' reg_Description and reg_GroupeID above.
            maRequete &= ObjGestionBD.DoubleLesQuotes(_code)
            maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_libelle)
            maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_description)
            maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_groupeID)
            ' Ordre is appended as a plain number without quoting, for example ", 3".
            maRequete &= ", " & _ordre
            maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_libelleRAM)

            ' For each reference link, either its numeric codeDonnee or the literal NULL is
            ' written, so the column count stays fixed whether or not the link is set.
            If _donneeSalaireAnnuelMoyen IsNot Nothing Then
                maRequete &= ", " & _donneeSalaireAnnuelMoyen.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If

            If _donneeNbTrimestres IsNot Nothing Then
                maRequete &= ", " & _donneeNbTrimestres.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If

            If _donneeAutresTrimestres IsNot Nothing Then
                maRequete &= ", " & _donneeAutresTrimestres.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If
            ' The colour becomes a signed integer. For example, red 176, green 209, blue 199
            ' at full alpha gives ToArgb -5189177, which is what the column receives.
            maRequete &= ", " & _couleur.ToArgb

            ' Absent questions are written as a quoted empty string rather than NULL. This
            ' differs from the reference and rubric links, which use NULL.
            If _questionFuture IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionFuture.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionTrimAcquisSynthese IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionTrimAcquisSynthese.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionTrimAAcquerirSynthese IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionTrimAAcquerirSynthese.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionTrimEquivalents IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionTrimEquivalents.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionSAMSynthese IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionSAMSynthese.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionRegLiquide IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionRegLiquide.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionRegComplLiquide1 IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionRegComplLiquide1.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionRegComplLiquide2 IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionRegComplLiquide2.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionMemeEmployeur IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionMemeEmployeur.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionAutreEmployeur IsNot Nothing Then
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes(_questionAutreEmployeur.CodeQuestion)
            Else
                maRequete &= ", " & ObjGestionBD.DoubleLesQuotes("")
            End If
            ' Rubrics follow the NULL-or-code rule. The five rubric values appear in the same
            ' order as reg_RubAffichage through reg_RubAffichageQAutreEmployeur in the column
            ' list.
            If _rubAffichage IsNot Nothing Then
                maRequete &= ", " & _rubAffichage.codeRubrique
            Else
                maRequete &= ", " & "NULL"
            End If
            If _rubPreconisation IsNot Nothing Then
                maRequete &= ", " & _rubPreconisation.codeRubrique
            Else
                maRequete &= ", " & "NULL"
            End If
            If _rubLimite IsNot Nothing Then
                maRequete &= ", " & _rubLimite.codeRubrique
            Else
                maRequete &= ", " & "NULL"
            End If
            If _rubAffichageQMemeEmployeur IsNot Nothing Then
                maRequete &= ", " & _rubAffichageQMemeEmployeur.codeRubrique
            Else
                maRequete &= ", " & "NULL"
            End If
            If _rubAffichageQAutreEmployeur IsNot Nothing Then
                maRequete &= ", " & _rubAffichageQAutreEmployeur.codeRubrique
            Else
                maRequete &= ", " & "NULL"
            End If
            ' The three NRCO reference values come next, in the same order as their columns.
            If _donneeSalaireAnnuelMoyenNRCO IsNot Nothing Then
                maRequete &= ", " & _donneeSalaireAnnuelMoyenNRCO.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If
            If _donneeNbTrimestresNRCO IsNot Nothing Then
                maRequete &= ", " & _donneeNbTrimestresNRCO.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If
            If _donneeAutresTrimestresNRCO IsNot Nothing Then
                maRequete &= ", " & _donneeAutresTrimestresNRCO.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If

            ' The last three values must follow the column order
            ' reg_donneeAffichageReleveCarriere, reg_donneeAnneeFuture,
            ' reg_donneeProrataAnnees, which differs from the order of their constructor
            ' arguments.
            If _donneeAffichageReleveCarriere IsNot Nothing Then
                maRequete &= ", " & _donneeAffichageReleveCarriere.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If

            If _donneeAnneeFuture IsNot Nothing Then
                maRequete &= ", " & _donneeAnneeFuture.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If

            If _DonneeProrataAnnees IsNot Nothing Then
                maRequete &= ", " & _DonneeProrataAnnees.codeDonnee
            Else
                maRequete &= ", " & "NULL"
            End If

            ' Closes the VALUES list. At this point 31 values have been appended to match the
            ' 31 columns.
            maRequete &= ")"

            ' Returns whatever ObjGestionBD.ExecuteRequete returns for the statement, with the
            ' same arguments UpdateRegimes uses.
            Return ObjGestionBD.ExecuteRequete(maRequete, "", 30, True)

        Catch ex As Exception
            ' The failure is logged under the method's name, and -1 becomes the return value
            ' in place of the ExecuteRequete result.
            LoggingManager.LogException(ex, "Regimes.InsertRegimes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Mise à jour d'un régime
    ''' </summary>
    Public Function UpdateRegimes() As Integer

        ' Rewrites every stored column except reg_codeRegime for the row whose code equals the
        ' current Code. Properties left as Nothing overwrite existing links with NULL or an
        ' empty question code.
        Try
            Dim maRequete As String = "UPDATE Regimes"
            maRequete &= " SET"
            ' Assignments are built as "column = value" pairs, so here order does not matter,
            ' unlike in InsertRegimes. The code itself is not in the SET list because it
            ' identifies the row.
            maRequete &= " reg_Libelle = " & ObjGestionBD.DoubleLesQuotes(_libelle)
            maRequete &= ", reg_Description = " & ObjGestionBD.DoubleLesQuotes(_description)
            maRequete &= ", reg_GroupeID = " & ObjGestionBD.DoubleLesQuotes(_groupeID)
            maRequete &= ", reg_Ordre = " & _ordre
            maRequete &= ", reg_LibelleRAM = " & ObjGestionBD.DoubleLesQuotes(_libelleRAM)
            ' A reference link that is Nothing clears the stored link to NULL rather than
            ' leaving the old value.
            If _donneeSalaireAnnuelMoyen IsNot Nothing Then
                maRequete &= ", reg_DonneeSalaireMoyen = " & _donneeSalaireAnnuelMoyen.codeDonnee
            Else
                maRequete &= ", reg_DonneeSalaireMoyen = " & "NULL"
            End If
            If _donneeNbTrimestres IsNot Nothing Then
                maRequete &= ", reg_DonneeTrimestresValides = " & _donneeNbTrimestres.codeDonnee
            Else
                maRequete &= ", reg_DonneeTrimestresValides = " & "NULL"
            End If
            If _donneeAutresTrimestres IsNot Nothing Then
                maRequete &= ", reg_DonneeAutresTrim = " & _donneeAutresTrimestres.codeDonnee
            Else
                maRequete &= ", reg_DonneeAutresTrim = " & "NULL"
            End If
            ' The colour is written as its ToArgb integer, the same encoding InsertRegimes
            ' uses.
            maRequete &= ", reg_Couleur = " & _couleur.ToArgb
            ' A missing question stores a quoted empty string, which RetourneRegime later
            ' treats as no question because it is not numeric.
            If _questionFuture IsNot Nothing Then
                maRequete &= ", reg_questionFuture = " & ObjGestionBD.DoubleLesQuotes(_questionFuture.CodeQuestion)
            Else
                maRequete &= ", reg_questionFuture = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionTrimAcquisSynthese IsNot Nothing Then
                maRequete &= ", reg_QTrimAcquisSynthese = " & ObjGestionBD.DoubleLesQuotes(_questionTrimAcquisSynthese.CodeQuestion)
            Else
                maRequete &= ", reg_QTrimAcquisSynthese = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionTrimAAcquerirSynthese IsNot Nothing Then
                maRequete &= ", reg_QTrimAAcquerirSynthese = " & ObjGestionBD.DoubleLesQuotes(_questionTrimAAcquerirSynthese.CodeQuestion)
            Else
                maRequete &= ", reg_QTrimAAcquerirSynthese = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionTrimEquivalents IsNot Nothing Then
                maRequete &= ", reg_QTrimEquivalents = " & ObjGestionBD.DoubleLesQuotes(_questionTrimEquivalents.CodeQuestion)
            Else
                maRequete &= ", reg_QTrimEquivalents = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionSAMSynthese IsNot Nothing Then
                maRequete &= ", reg_QSAMSynthese = " & ObjGestionBD.DoubleLesQuotes(_questionSAMSynthese.CodeQuestion)
            Else
                maRequete &= ", reg_QSAMSynthese = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionRegLiquide IsNot Nothing Then
                maRequete &= ", reg_QRegimeLiquide = " & ObjGestionBD.DoubleLesQuotes(_questionRegLiquide.CodeQuestion)
            Else
                maRequete &= ", reg_QRegimeLiquide = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionRegComplLiquide1 IsNot Nothing Then
                maRequete &= ", reg_QRegimeComplLiquide1 = " & ObjGestionBD.DoubleLesQuotes(_questionRegComplLiquide1.CodeQuestion)
            Else
                maRequete &= ", reg_QRegimeComplLiquide1 = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionRegComplLiquide2 IsNot Nothing Then
                maRequete &= ", reg_QRegimeComplLiquide2 = " & ObjGestionBD.DoubleLesQuotes(_questionRegComplLiquide2.CodeQuestion)
            Else
                maRequete &= ", reg_QRegimeComplLiquide2 = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionMemeEmployeur IsNot Nothing Then
                maRequete &= ", reg_QRegimeMemeEmployeur = " & ObjGestionBD.DoubleLesQuotes(_questionMemeEmployeur.CodeQuestion)
            Else
                maRequete &= ", reg_QRegimeMemeEmployeur = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            If _questionAutreEmployeur IsNot Nothing Then
                maRequete &= ", reg_QRegimeAutreEmployeur = " & ObjGestionBD.DoubleLesQuotes(_questionAutreEmployeur.CodeQuestion)
            Else
                maRequete &= ", reg_QRegimeAutreEmployeur = " & ObjGestionBD.DoubleLesQuotes("")
            End If
            ' Rubrics are cleared to NULL when Nothing. A rubric loaded from a stored 0 is
            ' Nothing, so saving it replaces the 0 with NULL.
            If _rubAffichage IsNot Nothing Then
                maRequete &= ", reg_RubAffichage = " & _rubAffichage.codeRubrique
            Else
                maRequete &= ", reg_RubAffichage = " & "NULL"
            End If
            If _rubPreconisation IsNot Nothing Then
                maRequete &= ", reg_RubPreconisation = " & _rubPreconisation.codeRubrique
            Else
                maRequete &= ", reg_RubPreconisation = " & "NULL"
            End If
            If _rubLimite IsNot Nothing Then
                maRequete &= ", reg_RubLimite = " & _rubLimite.codeRubrique
            Else
                maRequete &= ", reg_RubLimite = " & "NULL"
            End If
            If _rubAffichageQMemeEmployeur IsNot Nothing Then
                maRequete &= ", reg_RubAffichageQMemeEmployeur = " & _rubAffichageQMemeEmployeur.codeRubrique
            Else
                maRequete &= ", reg_RubAffichageQMemeEmployeur = " & "NULL"
            End If
            If _rubAffichageQAutreEmployeur IsNot Nothing Then
                maRequete &= ", reg_RubAffichageQAutreEmployeur = " & _rubAffichageQAutreEmployeur.codeRubrique
            Else
                maRequete &= ", reg_RubAffichageQAutreEmployeur = " & "NULL"
            End If
            ' The NRCO links follow the same NULL-or-code rule as their non-NRCO counterparts.
            If _donneeSalaireAnnuelMoyenNRCO IsNot Nothing Then
                maRequete &= ", reg_DonneeSalaireMoyenNRCO = " & _donneeSalaireAnnuelMoyenNRCO.codeDonnee
            Else
                maRequete &= ", reg_DonneeSalaireMoyenNRCO = " & "NULL"
            End If
            If _donneeNbTrimestresNRCO IsNot Nothing Then
                maRequete &= ", reg_DonneeTrimestresValidesNRCO = " & _donneeNbTrimestresNRCO.codeDonnee
            Else
                maRequete &= ", reg_DonneeTrimestresValidesNRCO = " & "NULL"
            End If
            If _donneeAutresTrimestresNRCO IsNot Nothing Then
                maRequete &= ", reg_DonneeAutresTrimNRCO = " & _donneeAutresTrimestresNRCO.codeDonnee
            Else
                maRequete &= ", reg_DonneeAutresTrimNRCO = " & "NULL"
            End If
            If _donneeAffichageReleveCarriere IsNot Nothing Then
                maRequete &= ", reg_donneeAffichageReleveCarriere = " & _donneeAffichageReleveCarriere.codeDonnee
            Else
                maRequete &= ", reg_donneeAffichageReleveCarriere = " & "NULL"
            End If
            If _donneeAnneeFuture IsNot Nothing Then
                maRequete &= ", reg_donneeAnneeFuture = " & _donneeAnneeFuture.codeDonnee
            Else
                maRequete &= ", reg_donneeAnneeFuture = " & "NULL"
            End If
            If _DonneeProrataAnnees IsNot Nothing Then
                maRequete &= ", reg_donneeProrataAnnees = " & _DonneeProrataAnnees.codeDonnee
            Else
                maRequete &= ", reg_donneeProrataAnnees = " & "NULL"
            End If
            ' The WHERE clause uses the current _code. If no row has that code, nothing
            ' changes.
            maRequete &= " WHERE reg_codeRegime = " & ObjGestionBD.DoubleLesQuotes(_code)

            ' Returns the ExecuteRequete result, or -1 from the catch below if building or
            ' running the statement throws.
            Return ObjGestionBD.ExecuteRequete(maRequete, "", 30, True)

        Catch ex As Exception
            ' The failure is logged under "Regimes.UpdateRegimes" and the method returns -1.
            LoggingManager.LogException(ex, "Regimes.UpdateRegimes", LoggingManager.eTypeLogApplication.Log_Seul)
            Return -1
        End Try

    End Function
#End Region

#Region "Select d'un régime"
    ''' <summary>
    ''' Sélection des régimes à partir de critères donnés en paramètre
    ''' Les critères non précisés ne seront pas utilisés
    ''' </summary>
    Public Shared Function SelectRegimes(Optional monCode As String = "" _
                                         , Optional monLibelle As String = "" _
                                         , Optional monGroupeID As String = "" _
                                         , Optional monDescriptif As String = "" _
                                         , Optional monNumeroQuestion As String = "" _
                                         , Optional monOrdre As Integer = -1) As DataSet

        ' Shared query builder. Each non-empty string criterion adds one AND condition, and
        ' the rows come back as a DataSet, or Nothing on failure.
        Dim requete As String = String.Empty
        Dim dts As DataSet = Nothing

        requete &= "SELECT *"
        ' The fixed first condition means every optional filter below can start with " AND"
        ' without tracking whether it is the first.
        requete &= " FROM Regimes WHERE reg_codeRegime <> " & Communs.DoubleLesQuotes("")
        If Not String.IsNullOrEmpty(monCode) Then
            ' Code is an exact match. ObtenirRegime relies on this filter to fetch a single
            ' scheme.
            requete &= " AND reg_codeRegime = " & Communs.DoubleLesQuotes(monCode)
        End If
        If Not String.IsNullOrEmpty(monLibelle) Then
            ' Label and description are wrapped in % before quoting, so they match anywhere in
            ' the text. For example, "RET" produces a LIKE pattern of %RET%.
            requete &= " AND reg_libelle LIKE " & Communs.DoubleLesQuotes("%" & monLibelle & "%")
        End If
        If Not String.IsNullOrEmpty(monGroupeID) Then
            requete &= " AND reg_GroupeID = " & Communs.DoubleLesQuotes(monGroupeID)
        End If
        If Not String.IsNullOrEmpty(monDescriptif) Then
            requete &= " AND reg_Description LIKE " & Communs.DoubleLesQuotes("%" & monDescriptif & "%")
        End If
        If Not String.IsNullOrEmpty(monNumeroQuestion) Then
            ' Filters on the reg_Question column, the same column RetourneRegime reads into
            ' MaQuestionValidation.
            requete &= " AND reg_Question = " & Communs.DoubleLesQuotes(monNumeroQuestion)
        End If
        ' -1 is the "not given" sentinel, so any other integer, including 0, becomes an exact
        ' filter on reg_Ordre.
        If Not monOrdre = -1 Then
            requete &= " AND reg_Ordre = " & monOrdre
        End If
        ' Results are sorted by order, then by label, and ListeRegimes keeps this sequence.
        requete &= " ORDER BY reg_Ordre, reg_libelle"

        ' The query is built before the Try, so the catch below can include the full SQL text
        ' in the log.
        Try
            ' dts is passed to ExecuteSelect with the table name "Regimes" and returned only
            ' when that call reports success. A False result gives Nothing.
            If ObjGestionBD.ExecuteSelect(requete, dts, "Regimes", "", 30) Then
                Return (dts)
            End If
            Return Nothing
        Catch ex As Exception
            ' The log entry carries the SQL that failed, and the caller receives Nothing.
            LoggingManager.LogException(ex, "Regimes.SelectRegimes : " & requete, LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Retourne la liste des régimes
    ''' </summary>
    Public Shared Function ListeRegimes(Optional codeRegime As String = Nothing, Optional LibelleRegime As String = Nothing, Optional IDGroupeRegime As String = Nothing, Optional DonneesSimples As Boolean = False) As ArrayList

        ' Returns an ArrayList of Regimes objects that match up to three criteria, in the
        ' order from SelectRegimes. A failure yields an empty list, never Nothing.
        Dim retour As New ArrayList

        Try
            ' Only code, label and group are forwarded. Description, question and order
            ' filters stay at their defaults. Nothing arguments count as empty and add no
            ' condition.
            Dim ds As DataSet = Regimes.SelectRegimes(codeRegime, LibelleRegime, IDGroupeRegime)
            ' If SelectRegimes returned Nothing, reading its tables throws, and the catch
            ' below turns that into an empty list.
            For i = 0 To ds.Tables("Regimes").Rows.Count - 1
                Dim monresultat As New Regimes
                ' RetourneRegime returns Nothing for a row it cannot convert. That Nothing is
                ' added to the list as an element, so callers may meet empty entries.
                monresultat = RetourneRegime(ds.Tables(0).Rows(i), DonneesSimples)
                retour.Add(monresultat)
            Next
            Return retour
        Catch ex As Exception
            LoggingManager.LogException(ex, "Regimes.ListeRegimes", LoggingManager.eTypeLogApplication.Log_Seul)
            ' Any exception discards the partly filled list and returns a new empty one.
            Return New ArrayList
        End Try
    End Function

    ''' <summary>
    ''' Obtenir un régime par son code unique
    ''' </summary>
    ''' <param name="codeRegime">Code unique du régime à récupérer</param>
    ''' <returns>Objet Regimes ou Nothing</returns>
    Public Shared Function ObtenirRegime(codeRegime As String) As Regimes
        ' Without this guard, SelectRegimes would apply no code filter and the first scheme of
        ' the whole table would be returned.
        If String.IsNullOrEmpty(codeRegime) Then Return Nothing
        Dim ds As DataSet = SelectRegimes(codeRegime)
        ' The DataSet is checked for Nothing, for at least one table and for at least one row
        ' before any row is touched, so a missing scheme gives Nothing rather than an
        ' exception.
        If ds IsNot Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            ' Only the first row is used, with full loading of linked objects because
            ' DonneesSimples keeps its default of False.
            Return RetourneRegime(ds.Tables(0).Rows(0))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Retourne un objet regimes à partir d'un dataTable
    ''' </summary>
    ''' <param name="DonneesSimples">Si True, ne récupère que les données basiques sans les sous-objets complexes (Questions, Rubriques, etc.)</param>
    Public Shared Function RetourneRegime(marow As System.Data.DataRow, Optional DonneesSimples As Boolean = False) As Regimes

        ' Builds a Regimes from one row. In full mode each linked question, reference value
        ' and rubric is loaded through its own list lookup, taking element 0. In simple mode a
        ' bare object holding only the stored code is created instead.
        Dim monresultat As New Regimes
        Try
            ' A row without a code is not a usable scheme, so the method returns Nothing
            ' before reading anything else.
            If Not Convert.IsDBNull(marow("reg_codeRegime")) Then
                ' Assigning through the property applies the 10-character cut, so an over-long
                ' stored code is shortened in the object.
                monresultat.Code = marow("reg_codeRegime")
            Else
                Return Nothing
            End If
            If Not Convert.IsDBNull(marow("reg_GroupeID")) Then
                monresultat.GroupeID = marow("reg_GroupeID")
            End If
            If Not Convert.IsDBNull(marow("reg_Libelle")) Then
                monresultat.Libelle = marow("reg_Libelle")
            End If
            ' reg_Description is the only column checked for existence. Every other column
            ' must be present in the row, or indexing it throws and the whole row yields
            ' Nothing.
            If marow.Table.Columns.Contains("reg_Description") AndAlso Not Convert.IsDBNull(marow("reg_Description")) Then
                monresultat.Description = marow("reg_Description")
            Else
                monresultat.Description = String.Empty
            End If
            ' The validation question is loaded through Question.ListeQuestion only in full
            ' mode, and without the IsNumeric check used for the other questions.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_Question")) Then
                Dim maQuestion As List(Of Question) = Question.ListeQuestion(marow("reg_Question"))
                ' Exactly one match is required. With no match or several matches, a new
                ' Question holding only the stored code is used instead, so this lookup never
                ' fails on indexing.
                If maQuestion.Count = 1 Then
                    monresultat.MaQuestionValidation = maQuestion(0)
                Else
                    monresultat.MaQuestionValidation = New Question
                    monresultat.MaQuestionValidation.CodeQuestion = CType(marow("reg_Question"), String)
                End If
            ElseIf Not Convert.IsDBNull(marow("reg_Question")) Then
                ' Simple mode skips the lookup and keeps only the code in a new Question.
                monresultat.MaQuestionValidation = New Question
                monresultat.MaQuestionValidation.CodeQuestion = CType(marow("reg_Question"), String)
            End If
            ' Ordre stays 0 when the column is NULL.
            If Not Convert.IsDBNull(marow("reg_Ordre")) Then
                monresultat.Ordre = marow("reg_Ordre")
            End If
            If Not Convert.IsDBNull(marow("reg_LibelleRAM")) Then
                monresultat.LibelleRAM = marow("reg_LibelleRAM")
            End If
            ' Reference links need a non-null numeric value. In full mode the first item from
            ' DonneesReferences.ListeDonnee for that code is taken, and an empty result makes
            ' the (0) index throw.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_DonneeSalaireMoyen")) AndAlso IsNumeric(marow("reg_DonneeSalaireMoyen")) Then
                monresultat.DonneeSalaireAnnuelMoyen = DonneesReferences.ListeDonnee(marow("reg_DonneeSalaireMoyen"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_DonneeSalaireMoyen")) AndAlso IsNumeric(marow("reg_DonneeSalaireMoyen")) Then
                ' Simple mode builds a DonneesReferences carrying only codeDonnee, converted
                ' to Integer, without querying reference data.
                monresultat.DonneeSalaireAnnuelMoyen = New DonneesReferences
                monresultat.DonneeSalaireAnnuelMoyen.codeDonnee = CType(marow("reg_DonneeSalaireMoyen"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_DonneeTrimestresValides")) AndAlso IsNumeric(marow("reg_DonneeTrimestresValides")) Then
                monresultat.DonneeNbTrimestres = DonneesReferences.ListeDonnee(marow("reg_DonneeTrimestresValides"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_DonneeTrimestresValides")) AndAlso IsNumeric(marow("reg_DonneeTrimestresValides")) Then
                monresultat.DonneeNbTrimestres = New DonneesReferences
                monresultat.DonneeNbTrimestres.codeDonnee = CType(marow("reg_DonneeTrimestresValides"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_DonneeAutresTrim")) AndAlso IsNumeric(marow("reg_DonneeAutresTrim")) Then
                monresultat.DonneeAutresTrimestres = DonneesReferences.ListeDonnee(marow("reg_DonneeAutresTrim"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_DonneeAutresTrim")) AndAlso IsNumeric(marow("reg_DonneeAutresTrim")) Then
                monresultat.DonneeAutresTrimestres = New DonneesReferences
                monresultat.DonneeAutresTrimestres.codeDonnee = CType(marow("reg_DonneeAutresTrim"), Integer)
            End If
            ' A numeric colour is unpacked from its ARGB integer, for example -5189177 gives
            ' red 176, green 209, blue 199 at full alpha.
            If Not Convert.IsDBNull(marow("reg_Couleur")) AndAlso IsNumeric(marow("reg_Couleur")) Then
                monresultat.Couleur = System.Drawing.Color.FromArgb(CType(marow("reg_Couleur"), Integer))
            Else
                ' NULL or non-numeric colours fall back to an opaque colour with red 176,
                ' green 209, blue 199.
                monresultat.Couleur = System.Drawing.Color.FromArgb(CInt(176), CInt(209), CInt(199))
            End If
            ' Question links are loaded only when the stored text is numeric. An empty string
            ' or NULL leaves QuestionFuture as Nothing. In full mode a code with no matching
            ' question throws on (0) and the row yields Nothing.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QuestionFuture")) AndAlso IsNumeric(marow("reg_QuestionFuture")) Then
                monresultat.QuestionFuture = Question.ListeQuestion(marow("reg_QuestionFuture"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QuestionFuture")) AndAlso IsNumeric(marow("reg_QuestionFuture")) Then
                monresultat.QuestionFuture = New Question
                monresultat.QuestionFuture.CodeQuestion = marow("reg_QuestionFuture").ToString()
            End If
            ' The same two-branch pattern applies to each remaining question column: full
            ' lookup when DonneesSimples is False, code-only stub when it is True, and nothing
            ' when the value is not numeric.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QTrimAcquisSynthese")) AndAlso IsNumeric(marow("reg_QTrimAcquisSynthese")) Then
                monresultat.QuestionTrimAcquisSynthese = Question.ListeQuestion(marow("reg_QTrimAcquisSynthese"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QTrimAcquisSynthese")) AndAlso IsNumeric(marow("reg_QTrimAcquisSynthese")) Then
                monresultat.QuestionTrimAcquisSynthese = New Question
                monresultat.QuestionTrimAcquisSynthese.CodeQuestion = marow("reg_QTrimAcquisSynthese").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QTrimAAcquerirSynthese")) AndAlso IsNumeric(marow("reg_QTrimAAcquerirSynthese")) Then
                monresultat.QuestionTrimAAcquerirSynthese = Question.ListeQuestion(marow("reg_QTrimAAcquerirSynthese"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QTrimAAcquerirSynthese")) AndAlso IsNumeric(marow("reg_QTrimAAcquerirSynthese")) Then
                monresultat.QuestionTrimAAcquerirSynthese = New Question
                monresultat.QuestionTrimAAcquerirSynthese.CodeQuestion = marow("reg_QTrimAAcquerirSynthese").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QTrimEquivalents")) AndAlso IsNumeric(marow("reg_QTrimEquivalents")) Then
                monresultat.QuestionTrimEquivalents = Question.ListeQuestion(marow("reg_QTrimEquivalents"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QTrimEquivalents")) AndAlso IsNumeric(marow("reg_QTrimEquivalents")) Then
                monresultat.QuestionTrimEquivalents = New Question
                monresultat.QuestionTrimEquivalents.CodeQuestion = marow("reg_QTrimEquivalents").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QSAMSynthese")) AndAlso IsNumeric(marow("reg_QSAMSynthese")) Then
                monresultat.QuestionSAMSynthese = Question.ListeQuestion(marow("reg_QSAMSynthese"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QSAMSynthese")) AndAlso IsNumeric(marow("reg_QSAMSynthese")) Then
                monresultat.QuestionSAMSynthese = New Question
                monresultat.QuestionSAMSynthese.CodeQuestion = marow("reg_QSAMSynthese").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QRegimeLiquide")) AndAlso IsNumeric(marow("reg_QRegimeLiquide")) Then
                monresultat.QuestionRegLiquide = Question.ListeQuestion(marow("reg_QRegimeLiquide"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QRegimeLiquide")) AndAlso IsNumeric(marow("reg_QRegimeLiquide")) Then
                monresultat.QuestionRegLiquide = New Question
                monresultat.QuestionRegLiquide.CodeQuestion = marow("reg_QRegimeLiquide").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QRegimeComplLiquide1")) AndAlso IsNumeric(marow("reg_QRegimeComplLiquide1")) Then
                monresultat.QuestionRegComplLiquide1 = Question.ListeQuestion(marow("reg_QRegimeComplLiquide1"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QRegimeComplLiquide1")) AndAlso IsNumeric(marow("reg_QRegimeComplLiquide1")) Then
                monresultat.QuestionRegComplLiquide1 = New Question
                monresultat.QuestionRegComplLiquide1.CodeQuestion = marow("reg_QRegimeComplLiquide1").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QRegimeComplLiquide2")) AndAlso IsNumeric(marow("reg_QRegimeComplLiquide2")) Then
                monresultat.QuestionRegComplLiquide2 = Question.ListeQuestion(marow("reg_QRegimeComplLiquide2"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QRegimeComplLiquide2")) AndAlso IsNumeric(marow("reg_QRegimeComplLiquide2")) Then
                monresultat.QuestionRegComplLiquide2 = New Question
                monresultat.QuestionRegComplLiquide2.CodeQuestion = marow("reg_QRegimeComplLiquide2").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QRegimeMemeEmployeur")) AndAlso IsNumeric(marow("reg_QRegimeMemeEmployeur")) Then
                monresultat.QuestionMemeEmployeur = Question.ListeQuestion(marow("reg_QRegimeMemeEmployeur"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QRegimeMemeEmployeur")) AndAlso IsNumeric(marow("reg_QRegimeMemeEmployeur")) Then
                monresultat.QuestionMemeEmployeur = New Question
                monresultat.QuestionMemeEmployeur.CodeQuestion = marow("reg_QRegimeMemeEmployeur").ToString()
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_QRegimeAutreEmployeur")) AndAlso IsNumeric(marow("reg_QRegimeAutreEmployeur")) Then
                monresultat.QuestionAutreEmployeur = Question.ListeQuestion(marow("reg_QRegimeAutreEmployeur"))(0)
            ElseIf Not Convert.IsDBNull(marow("reg_QRegimeAutreEmployeur")) AndAlso IsNumeric(marow("reg_QRegimeAutreEmployeur")) Then
                monresultat.QuestionAutreEmployeur = New Question
                monresultat.QuestionAutreEmployeur.CodeQuestion = marow("reg_QRegimeAutreEmployeur").ToString()
            End If

            ' Rubric columns also require a value above 0. For example, a stored 0 or -1
            ' leaves RubAffichage as Nothing in both modes.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_RubAffichage")) AndAlso IsNumeric(marow("reg_RubAffichage")) AndAlso CType(marow("reg_RubAffichage"), Integer) > 0 Then
                ' In full mode the first rubric returned by DonneesRubriques.ListeRubrique for
                ' the code is used. An empty result throws and the catch returns Nothing for
                ' the row.
                monresultat.RubAffichage = DonneesRubriques.ListeRubrique(marow("reg_RubAffichage"), Nothing, Nothing, Nothing, 0, 0, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Rubrique, -1, Date.MinValue, False, Nothing)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_RubAffichage")) AndAlso IsNumeric(marow("reg_RubAffichage")) AndAlso CType(marow("reg_RubAffichage"), Integer) > 0 Then
                ' In simple mode only codeRubrique is set on a new DonneesRubriques.
                monresultat.RubAffichage = New DonneesRubriques
                monresultat.RubAffichage.codeRubrique = CType(marow("reg_RubAffichage"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_RubPreconisation")) AndAlso IsNumeric(marow("reg_RubPreconisation")) AndAlso CType(marow("reg_RubPreconisation"), Integer) > 0 Then
                monresultat.RubPreconisation = DonneesRubriques.ListeRubrique(marow("reg_RubPreconisation"), Nothing, Nothing, Nothing, 0, 0, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Rubrique, -1, Date.MinValue, False, Nothing)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_RubPreconisation")) AndAlso IsNumeric(marow("reg_RubPreconisation")) AndAlso CType(marow("reg_RubPreconisation"), Integer) > 0 Then
                monresultat.RubPreconisation = New DonneesRubriques
                monresultat.RubPreconisation.codeRubrique = CType(marow("reg_RubPreconisation"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_RubLimite")) AndAlso IsNumeric(marow("reg_RubLimite")) AndAlso CType(marow("reg_RubLimite"), Integer) > 0 Then
                monresultat.RubLimite = DonneesRubriques.ListeRubrique(marow("reg_RubLimite"), Nothing, Nothing, Nothing, 0, 0, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Rubrique, -1, Date.MinValue, False, Nothing)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_RubLimite")) AndAlso IsNumeric(marow("reg_RubLimite")) AndAlso CType(marow("reg_RubLimite"), Integer) > 0 Then
                monresultat.RubLimite = New DonneesRubriques
                monresultat.RubLimite.codeRubrique = CType(marow("reg_RubLimite"), Integer)
            End If

            ' The two same-employer and other-employer rubrics are written to the backing
            ' fields directly. This behaves the same as the properties because their setters
            ' only assign.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_RubAffichageQMemeEmployeur")) AndAlso IsNumeric(marow("reg_RubAffichageQMemeEmployeur")) AndAlso CType(marow("reg_RubAffichageQMemeEmployeur"), Integer) > 0 Then
                monresultat._rubAffichageQMemeEmployeur = DonneesRubriques.ListeRubrique(marow("reg_RubAffichageQMemeEmployeur"), Nothing, Nothing, Nothing, 0, 0, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Rubrique, -1, Date.MinValue, False, Nothing)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_RubAffichageQMemeEmployeur")) AndAlso IsNumeric(marow("reg_RubAffichageQMemeEmployeur")) AndAlso CType(marow("reg_RubAffichageQMemeEmployeur"), Integer) > 0 Then
                monresultat._rubAffichageQMemeEmployeur = New DonneesRubriques
                monresultat._rubAffichageQMemeEmployeur.codeRubrique = CType(marow("reg_RubAffichageQMemeEmployeur"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_RubAffichageQAutreEmployeur")) AndAlso IsNumeric(marow("reg_RubAffichageQAutreEmployeur")) AndAlso CType(marow("reg_RubAffichageQAutreEmployeur"), Integer) > 0 Then
                monresultat._rubAffichageQAutreEmployeur = DonneesRubriques.ListeRubrique(marow("reg_RubAffichageQAutreEmployeur"), Nothing, Nothing, Nothing, 0, 0, DonneesRubriques.eTypeChoix.Rubrique, DonneesRubriques.eTypeChoix.Rubrique, -1, Date.MinValue, False, Nothing)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_RubAffichageQAutreEmployeur")) AndAlso IsNumeric(marow("reg_RubAffichageQAutreEmployeur")) AndAlso CType(marow("reg_RubAffichageQAutreEmployeur"), Integer) > 0 Then
                monresultat._rubAffichageQAutreEmployeur = New DonneesRubriques
                monresultat._rubAffichageQAutreEmployeur.codeRubrique = CType(marow("reg_RubAffichageQAutreEmployeur"), Integer)
            End If
            ' The NRCO reference links use the same checks as the first set, so a NULL column
            ' leaves the property as Nothing.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_DonneeSalaireMoyenNRCO")) AndAlso IsNumeric(marow("reg_DonneeSalaireMoyenNRCO")) Then
                monresultat.DonneeSalaireAnnuelMoyenNRCO = DonneesReferences.ListeDonnee(marow("reg_DonneeSalaireMoyenNRCO"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_DonneeSalaireMoyenNRCO")) AndAlso IsNumeric(marow("reg_DonneeSalaireMoyenNRCO")) Then
                monresultat.DonneeSalaireAnnuelMoyenNRCO = New DonneesReferences
                monresultat.DonneeSalaireAnnuelMoyenNRCO.codeDonnee = CType(marow("reg_DonneeSalaireMoyenNRCO"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_DonneeTrimestresValidesNRCO")) AndAlso IsNumeric(marow("reg_DonneeTrimestresValidesNRCO")) Then
                monresultat.DonneeNbTrimestresNRCO = DonneesReferences.ListeDonnee(marow("reg_DonneeTrimestresValidesNRCO"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_DonneeTrimestresValidesNRCO")) AndAlso IsNumeric(marow("reg_DonneeTrimestresValidesNRCO")) Then
                monresultat.DonneeNbTrimestresNRCO = New DonneesReferences
                monresultat.DonneeNbTrimestresNRCO.codeDonnee = CType(marow("reg_DonneeTrimestresValidesNRCO"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_DonneeAutresTrimNRCO")) AndAlso IsNumeric(marow("reg_DonneeAutresTrimNRCO")) Then
                monresultat.DonneeAutresTrimestresNRCO = DonneesReferences.ListeDonnee(marow("reg_DonneeAutresTrimNRCO"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_DonneeAutresTrimNRCO")) AndAlso IsNumeric(marow("reg_DonneeAutresTrimNRCO")) Then
                monresultat.DonneeAutresTrimestresNRCO = New DonneesReferences
                monresultat.DonneeAutresTrimestresNRCO.codeDonnee = CType(marow("reg_DonneeAutresTrimNRCO"), Integer)
            End If
            ' Annee future is read from reg_donneeAnneeFuture with the usual numeric guard.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_donneeAnneeFuture")) AndAlso IsNumeric(marow("reg_donneeAnneeFuture")) Then
                monresultat.DonneeAnneeFuture = DonneesReferences.ListeDonnee(marow("reg_donneeAnneeFuture"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_donneeAnneeFuture")) AndAlso IsNumeric(marow("reg_donneeAnneeFuture")) Then
                monresultat.DonneeAnneeFuture = New DonneesReferences
                monresultat.DonneeAnneeFuture.codeDonnee = CType(marow("reg_donneeAnneeFuture"), Integer)
            End If
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_donneeAffichageReleveCarriere")) AndAlso IsNumeric(marow("reg_donneeAffichageReleveCarriere")) Then
                monresultat.DonneeAffichageReleveCarriere = DonneesReferences.ListeDonnee(marow("reg_donneeAffichageReleveCarriere"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_donneeAffichageReleveCarriere")) AndAlso IsNumeric(marow("reg_donneeAffichageReleveCarriere")) Then
                monresultat.DonneeAffichageReleveCarriere = New DonneesReferences
                monresultat.DonneeAffichageReleveCarriere.codeDonnee = CType(marow("reg_donneeAffichageReleveCarriere"), Integer)
            End If
            ' Prorata years is the last column read, under the same rules as the other
            ' reference links.
            If Not DonneesSimples AndAlso Not Convert.IsDBNull(marow("reg_donneeProrataAnnees")) AndAlso IsNumeric(marow("reg_donneeProrataAnnees")) Then
                monresultat.DonneeProrataAnnees = DonneesReferences.ListeDonnee(marow("reg_donneeProrataAnnees"), Nothing, Nothing, 0, Nothing, DonneesReferences.eNatureDonnee.Rien, Nothing, Date.MinValue, False)(0)
            ElseIf Not Convert.IsDBNull(marow("reg_donneeProrataAnnees")) AndAlso IsNumeric(marow("reg_donneeProrataAnnees")) Then
                monresultat.DonneeProrataAnnees = New DonneesReferences
                monresultat.DonneeProrataAnnees.codeDonnee = CType(marow("reg_donneeProrataAnnees"), Integer)
            End If

            ' Reached only when every column read and lookup succeeded.
            Return monresultat
        Catch ex As Exception
            ' Any failure during the conversion, such as a missing column, a failed cast or an
            ' empty lookup result, discards the partial object. The error is logged and
            ' Nothing is returned.
            LoggingManager.LogException(ex, "Regimes.RetourneRegime", LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function
#End Region

End Class
