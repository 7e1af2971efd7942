Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel
Imports Welvovo.Model
Imports System.Data.OleDb
Imports ZendaTro
Imports ZendaTro.DorvoTor
Imports ZendaTro.Welvovo.Core
Imports CMI_Communs = Dordabex.Communs.Communs

''' <summary>
''' Imports one tool's client spreadsheet into the client base, using a header mapping workbook that
''' links each spreadsheet column name to client fields or questionnaire codes. lancerLaMoulinette
''' loads the mapping, copies the client workbook to a temporary file through Excel, reads it over
''' OLE DB and trims it so row 0 holds the column names, then walks each client row. For every row
''' it finds or creates the client, adds a study, decides salaried versus self-employed, and builds
''' one answer per mapped column before saving them together. Per-client values picked by EstSalarie
''' live in fields that nouvelleReponse reads, so EstSalarie must run before the answers of the same
''' row. The per-tool import states are read from and written back to a hyphen-separated client
''' parameter.
''' </summary>
Public Class importFichierClient

#Region "Declaration des variables"

#End Region

#Region "Declaration des Publics"
    ''' <summary>
    ''' Results of lancerLaMoulinette; any failure while walking the rows is reported as
    ''' ilYaEudesErreurs.
    ''' </summary>
    Public Enum eEtatImport
        fichierEnteteNonTrouve = 1
        fichierClientNonTrouve = 2
        problemeInsertClient = 3
        problemeInsertEtude = 4
        problemeInsertReponse = 5
        reussi = 6
        ilYaEudesErreurs = 7

    End Enum

    ''' <summary>
    ''' Selects which rows and answers importerDonnees keeps; lancerLaMoulinette always runs with
    ''' TOUT.
    ''' </summary>
    Public Enum eModeImportation
        TOUT = 1  ' Fiche client, étudeS, réponses
        FICHECLIENTUNIQUEMENT = 2  ' uniquement les fiches clients et leurs études préliminaires
        CLIENTEXISTANTSUNIQUEMENT = 3 ' uniquement les clients existants déja
        QUESTIONSNONPRELIMINAIRES = 4 ' uniquement les réponses qui ne sont pas préliminaires
    End Enum

    ''' <summary>
    ''' One import state slot per tool; decrypterEtat fills them in the constructor, and
    ''' setEtatByName writes all ten back as a single string.
    ''' </summary>
    Public etatImportDordabex1 As CMI_Communs.EtatImport
    Public etatImportDordabex2 As CMI_Communs.EtatImport
    Public etatImportDordabex3 As CMI_Communs.EtatImport
    Public etatImportDordabex4 As CMI_Communs.EtatImport
    Public etatImportDordabex5 As CMI_Communs.EtatImport
    Public etatImportDordabex6 As CMI_Communs.EtatImport
    Public etatImportDordabex7 As CMI_Communs.EtatImport
    Public etatImportDordabex8 As CMI_Communs.EtatImport
    Public etatImportDordabex9 As CMI_Communs.EtatImport
    Public etatImportDordabex10 As CMI_Communs.EtatImport

    ''' <summary>
    ''' When set, used instead of the tool's own folder as the prefix in front of the client base
    ''' file name.
    ''' </summary>
    Public fichierClientAutiliser As String

#End Region

#Region "Declaration des Privés"
    ''' <summary>
    ''' Header mapping table read with HDR=YES, so its columns are named NomColInit, Correspondance
    ''' and one Priorite column per tool code.
    ''' </summary>
    Private enTetesFichier As New DataTable
    ''' <summary>
    ''' Client sheet after trimming: row 0 holds the spreadsheet column names, rows 1 onward hold
    ''' one client each.
    ''' </summary>
    Private DonneesClient As New DataTable
    Private _info As TextBox
    ''' <summary>
    ''' Shared by creerUnFichierTemporaire, which writes this file, and chargerDonnees, which reads
    ''' it back.
    ''' </summary>
    Private Const NOM_FICHIER_TEMPORAIRE As String = "tempcli.xls"

    ''' <summary>
    ''' Counters that only grow; nbClient counts newly created clients, nbReponses counts answers
    ''' queued for saving.
    ''' </summary>
    Public nbClient As Integer
    Public nbReponses As Integer

    ''' <summary>
    ''' Mode of the current run, read by nouveauClient and nouvelleReponse.
    ''' </summary>
    Private _modeImportation As eModeImportation
    ''' <summary>
    ''' True when the current client is treated as salaried; set per row before its answers are
    ''' built.
    ''' </summary>
    Private _regimeAffiliationCourant As Boolean
    ''' <summary>
    ''' Income read from the TNS_Revenu column of the current row, reused for the RAP answer of
    ''' Dordabex3.
    ''' </summary>
    Private _tns3_RésultatsCourant As Integer

    ''' <summary>
    ''' Each group holds a salaried value and a self-employed value read from the row, plus the
    ''' current value that EstSalarie picks between them.
    ''' </summary>
    Private _distributionCourante As String
    Private _distributionSalarie As String
    Private _distributionTNS As String

    Private _cotisationsFacultativesCourantes As String
    Private _cotisationsFacultativesSalarie As String
    Private _cotisationsFacultativesTNS As String

    Private _contraintePrestationsCourantes As String
    Private _contraintePrestationsSalarie As String
    Private _contraintePrestationsTNS As String

#End Region

#Region "Proprietes"


    Public Property info() As TextBox
        Get
            Return _info
        End Get
        Set(value As TextBox)
            _info = value
        End Set
    End Property


#End Region

#Region "Methodes Publiques"

    ''' <summary>
    ''' Constructeur
    ''' </summary>
    Public Sub New(pLabelInfo As TextBox)
        ' Runs first so the ten state slots reflect the saved parameter before any caller asks
        ' importNecessaire.
        Me.decrypterEtat()
        ' Without a TextBox, progress text goes to a private one, so the many _info.Text writes
        ' still work.
        If Not pLabelInfo Is Nothing Then
            _info = pLabelInfo
        Else
            _info = New TextBox
        End If
        nbClient = 0
        nbReponses = 0
        ' Gives created clients, studies and answers a user name when nobody is logged in.
        If String.IsNullOrEmpty(CMI_Communs.UtilisateurEnCours) Then
            CMI_Communs.UtilisateurEnCours = "Import"
        End If

    End Sub

    ''' <summary>
    ''' Lancement du traitement principal
    ''' </summary>
    Public Function lancerLaMoulinette() As eEtatImport

        Dim valRetour As eEtatImport
        Dim valReponse As Integer

        _info.Text += "Début du traitement..."
        _info.Text += vbCrLf & "Chargement des paramètres..."
        ' Chargement des fichiers d'entete et de données
        System.Windows.Forms.Application.DoEvents()


        ' The mapping must load first: nouveauClient and nouvelleReponse look up every column
        ' through it.
        If chargerEntete() = True Then
            _info.Text += vbCrLf & "Chargement du fichier client actuel..."
            System.Windows.Forms.Application.DoEvents()
            ' chargerDonnees returns 1 when at least one client row exists, 2 when the client file
            ' is missing, 3 when copying or reading fails and 0 when no client row remains.
            valReponse = chargerDonnees()
            If valReponse = 1 Then
                ' On s'occupe de l'importe
                valRetour = importerDonnees()
            Else
                ' Both 3 and 0 end as ilYaEudesErreurs, so an empty sheet reports the same result
                ' as a read failure.
                If valReponse = 2 Then
                    valRetour = eEtatImport.fichierClientNonTrouve
                Else
                    valRetour = eEtatImport.ilYaEudesErreurs
                End If

            End If
        Else
            valRetour = eEtatImport.fichierEnteteNonTrouve
        End If

        Return valRetour

    End Function


    ''' <summary>
    ''' Une import est déclarer necessaire si tout le traitement d'import de donnée n'a pas été effectué
    ''' </summary>
    Public Function importNecessaire() As Boolean

        ' A zero state for the current tool means its import has not been run.
        If Me.getEtatDordabexEncours = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Exposes the state slot of the tool named by CodeOutilEnCours.
    ''' </summary>
    Public Function EtatImport() As CMI_Communs.EtatImport
        Return (Me.getEtatDordabexEncours())

    End Function


#End Region

#Region "Fonction Privé"

    ''' <summary>
    ''' Walks every client row, creating or reusing the client, adding a study and saving all
    ''' answers of that row in one batch; any failed row sets the error flag but the loop carries
    ''' on.
    ''' </summary>
    Private Function importerDonnees(Optional PModeImportation As eModeImportation = eModeImportation.TOUT) As eEtatImport
        Dim erreur As Boolean = False
        Dim monClient As Client
        Dim monEtude As Etude
        Dim lesReponses As Dictionary(Of Integer, Reponse)
        _modeImportation = PModeImportation

        _info.Text += vbCrLf & "Lancement de l'import des données..."
        System.Windows.Forms.Application.DoEvents()

        ' Every answer needs renvoiQuestion from the calculator, so the run stops before touching
        ' the base when its questions are not loaded.
        If CMI_Communs.monCalculateur.HTQuestions Is Nothing Then
            Throw New Exception("importFichierClient.importerDonnees : Le calculateur n'est pas chargé")
        End If

        ' Starts at 1 because row 0 holds the column names used by rechercheCorrespondance and
        ' EstSalarie.
        For j As Integer = 1 To DonneesClient.Rows.Count - 1
            Application.DoEvents()
            monClient = Nothing
            ' Return codes: 1 new client, 2 existing client, 3 row without a name; 0 comes back
            ' when the insert fails or CLIENTEXISTANTSUNIQUEMENT finds no match.
            Dim retourCreationClient As Integer = Me.nouveauClient(j, monClient)

            ' Existing clients get answers too, except in FICHECLIENTUNIQUEMENT mode; for example,
            ' code 2 in TOUT mode imports, code 2 in FICHECLIENTUNIQUEMENT skips the row.
            If retourCreationClient = 1 OrElse (retourCreationClient = 2 AndAlso Not monClient Is Nothing AndAlso Not PModeImportation = eModeImportation.FICHECLIENTUNIQUEMENT) Then
                If retourCreationClient = 1 Then
                    nbClient += 1
                End If

                ' This study is added on top of the preliminary study created with a new client,
                ' so every imported row gets a fresh study.
                monEtude = Me.NouvelleEtude(CInt(monClient.Code))
                If Not monEtude Is Nothing Then
                    ' On déclare le régime d'affiliation
                    ' Ajout du 16/09/2021 : on regarde si le client est salarié
                    If CMI_Communs.CodeOutilEnCours = "Dordabex1" Then
                        'Dordabex 1 concennerne uniquement le magistrats, donc pas de salarie
                        _regimeAffiliationCourant = False
                    Else
                        ' Also loads the distribution, optional contributions and benefit
                        ' constraint values that nouvelleReponse substitutes for Dordabex3.
                        _regimeAffiliationCourant = Me.EstSalarie(monEtude.Numero, CInt(monClient.Code), j)
                    End If

                    ' The dictionary is keyed by numeric question code, so one client can hold
                    ' only one answer per question.
                    lesReponses = New Dictionary(Of Integer, Reponse)
                    ' Column order matters: a TNS_Revenu column must come before RAP, otherwise
                    ' RAP uses the income kept from the previous row.
                    For i As Integer = 0 To DonneesClient.Columns.Count - 1
                        Me.nouvelleReponse(monEtude.Numero, CInt(monClient.Code), i, j, lesReponses)

                    Next
                    Application.DoEvents()
                    If Not Reponse.mettreAjour(lesReponses, -2) Then
                        _info.Text += vbCrLf & "  Erreur lors de la sauvegarde de ses réponses du client " & monClient.Nom
                        erreur = True
                    End If
                    Application.DoEvents()
                    ' A fresh dictionary per row keeps answers of one client from being saved with
                    ' the next.
                    lesReponses = New Dictionary(Of Integer, Reponse)
                Else
                    erreur = True
                End If
            Else
                ' A row with no name (code 3) is skipped quietly; any other unhandled code counts
                ' as an error.
                If (retourCreationClient <> 3) Then
                    erreur = True
                End If

            End If
        Next

        If erreur Then
            Return eEtatImport.ilYaEudesErreurs
        Else
            Return eEtatImport.reussi
        End If

    End Function

    ''' <summary>
    ''' Reads the current row, given by i as row index with j as column, through the names in row 0.
    ''' A client is salaried when at least one net salary is above zero and both TNS1 amounts are
    ''' zero. Example: SAL1_Salaire_net1 = 25000, TNS1_Apts_Référence and TNS1_Apts_Déterminée empty
    ''' gives True and the SAL2 values; the same row with TNS1_Apts_Référence = 3 gives False and
    ''' the TNS3 values.
    ''' </summary>
    Private Function EstSalarie(codeEtudeCourante As Integer, codeClient As Integer, i As Integer) As Boolean
        Dim tns1_ref As Integer
        Dim tns1_det As Integer
        Dim tns3_salaireNet1 As Integer
        Dim tns3_salaireNet5 As Integer
        Dim valBoolReturn As Boolean
        Dim monChamp As String = String.Empty

        Try
            ' Fields are only written when their column is present, so a missing column leaves the
            ' value kept from the previous client.
            For j As Integer = 0 To DonneesClient.Columns.Count - 1
                ' Columns whose name cell is empty are ignored.
                If Not IsDBNull(DonneesClient.Rows(0).Item(j)) Then
                    monChamp = CStr(DonneesClient.Rows(0).Item(j))

                    ' Empty cells count as zero for the four amounts and as "0" for the
                    ' distribution; CInt on a non-numeric amount throws and lands in the Catch.
                    If monChamp = "TNS1_Apts_Déterminée" Then
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            tns1_det = CInt(DonneesClient.Rows(i).Item(j))
                        Else
                            tns1_det = 0
                        End If
                    ElseIf monChamp = "TNS1_Apts_Référence" Then
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            tns1_ref = CInt(DonneesClient.Rows(i).Item(j))
                        Else
                            tns1_ref = 0
                        End If
                    ElseIf monChamp = "SAL1_Salaire_net1" Then
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            tns3_salaireNet1 = CInt(DonneesClient.Rows(i).Item(j))
                        Else
                            tns3_salaireNet1 = 0
                        End If
                    ElseIf monChamp = "SAL1_Salaire_net5" Then
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            tns3_salaireNet5 = CInt(DonneesClient.Rows(i).Item(j))
                        Else
                            tns3_salaireNet5 = 0
                        End If
                    ElseIf monChamp = "TNS3_Distribution" Then
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            _distributionTNS = CStr(DonneesClient.Rows(i).Item(j))
                        Else
                            _distributionTNS = "0"
                        End If
                    ElseIf monChamp = "SAL2_Distribution" Then
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            _distributionSalarie = CStr(DonneesClient.Rows(i).Item(j))
                        Else
                            _distributionSalarie = "0"
                        End If

                    ElseIf monChamp = "TNS3_PSC" Then
                        ' Dordabex3
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            ' Same rule for the four yes/no columns: the text FAUX gives Non, any
                            ' other text gives Oui, and an empty cell gives Non.
                            Select Case CStr(DonneesClient.Rows(i).Item(j))
                                Case "FAUX"
                                    _cotisationsFacultativesTNS = "Non"
                                Case Else
                                    _cotisationsFacultativesTNS = "Oui"

                            End Select


                        Else
                            _cotisationsFacultativesTNS = "Non"
                        End If
                    ElseIf monChamp = "SAL2_PSC" Then
                        ' Dordabex3
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            Select Case CStr(DonneesClient.Rows(i).Item(j))
                                Case "FAUX"
                                    _cotisationsFacultativesSalarie = "Non"
                                Case Else
                                    _cotisationsFacultativesSalarie = "Oui"

                            End Select


                        Else
                            _cotisationsFacultativesSalarie = "Non"
                        End If
                    ElseIf monChamp = "TNS3_Optimum" Then
                        ' Dordabex3
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            Select Case CStr(DonneesClient.Rows(i).Item(j))
                                Case "FAUX"
                                    _contraintePrestationsTNS = "Non"
                                Case Else
                                    _contraintePrestationsTNS = "Oui"

                            End Select


                        Else
                            _contraintePrestationsTNS = "Non"
                        End If
                    ElseIf monChamp = "SAL2_Optimum" Then
                        ' Dordabex3
                        If Not IsDBNull(DonneesClient.Rows(i).Item(j)) Then
                            Select Case CStr(DonneesClient.Rows(i).Item(j))
                                Case "FAUX"
                                    _contraintePrestationsSalarie = "Non"
                                Case Else
                                    _contraintePrestationsSalarie = "Oui"

                            End Select


                        Else
                            _contraintePrestationsSalarie = "Non"
                        End If

                    End If

                End If
            Next

            ' Either salary alone is enough; for example net1 = 0 and net5 = 18000 still passes.
            If tns3_salaireNet1 > 0 OrElse tns3_salaireNet5 > 0 Then
                If tns1_ref = 0 AndAlso tns1_det = 0 Then
                    _distributionCourante = _distributionSalarie
                    _cotisationsFacultativesCourantes = _cotisationsFacultativesSalarie
                    _contraintePrestationsCourantes = _contraintePrestationsSalarie
                    valBoolReturn = True

                    Return valBoolReturn
                End If
            End If

            ' On est TNS
            _distributionCourante = _distributionTNS
            _cotisationsFacultativesCourantes = _cotisationsFacultativesTNS
            _contraintePrestationsCourantes = _contraintePrestationsTNS
            valBoolReturn = False

        Catch ex As Exception
            ' On failure the client is treated as self-employed and the current values are not
            ' refreshed.
            LoggingManager.LogException(ex, "ImportFichierClient.EstSalarie")
            valBoolReturn = False
        End Try

        Return valBoolReturn

    End Function

    ''' <summary>
    ''' Returns -1 when the question code appears among the controls of a client page screen of the
    ''' current tool, else 0. -1 matches the study number given to the preliminary study created in
    ''' nouveauClient.
    ''' </summary>
    Private Function estPreliminaire(pCodeQuestion As String) As Integer

        ' on regarde si pCodeQuestion correspond aux controles écrans de la sessionEnCours
        Dim maListe As List(Of ObjetGraphique).Enumerator
        For h As Integer = 0 To CMI_Communs.monLogiciel.Count - 1
            ' Only screens of the current tool are searched, so the same code can be preliminary
            ' for one tool and not for another.
            If CMI_Communs.monLogiciel.Item(h).Type = "Ecran" AndAlso CMI_Communs.monLogiciel.Item(h).CodeSousScenario = CMI_Communs.CodeOutilEnCours Then
                If CType(CMI_Communs.monLogiciel.Item(h), Scenario).TypeScenario = Scenario.eTypeScenario.PAGECLIENT Then
                    Try
                        maListe = CType(CMI_Communs.monLogiciel.Item(h), ZendaTro.Dordabex.EcranDordabexClient).controlesecrans.GetEnumerator
                        While maListe.MoveNext
                            ' The first match is enough; the Finally still disposes the enumerator
                            ' on this early return.
                            If maListe.Current.CodeQuestion = pCodeQuestion Then
                                Return -1
                            End If
                        End While
                    Finally
                        maListe.Dispose()
                    End Try

                End If
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Decides whether the import may overwrite an answer the client already has: true only when
    ''' the mapping row for that code has a nonzero value in the Priorite column of the current
    ''' tool, such as PrioriteDordabex3.
    ''' </summary>
    Private Function estPrioritaire(pCodeTorverenQuestion As String) As Boolean

        Dim rq As String
        Dim lignesEnteteCorrespondantes() As DataRow
        Try
            ' Doubling single quotes keeps a code containing a quote from breaking the DataTable
            ' filter; a null code becomes an empty filter value.
            rq = "Correspondance='" & If(pCodeTorverenQuestion, String.Empty).Replace("'", "''") & "'"
            lignesEnteteCorrespondantes = enTetesFichier.Select(rq)


            ' Only the first matching mapping row is read; no match or an empty priority means no
            ' overwrite.
            If lignesEnteteCorrespondantes.Length > 0 AndAlso Not IsDBNull(lignesEnteteCorrespondantes(0).Item("Priorite" & CMI_Communs.CodeOutilEnCours)) Then
                Return CInt(lignesEnteteCorrespondantes(0).Item("Priorite" & CMI_Communs.CodeOutilEnCours)) <> 0
            End If
            Return False


        Catch ex As Exception
            ' A missing Priorite column for the tool throws here and also means no overwrite.
            LoggingManager.LogException(ex, "ImportFichierClient.estPrioritaire")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns every Correspondance value of the mapping rows whose NomColInit equals the name in
    ''' row 0 of this column, so one spreadsheet column can feed several questions.
    ''' </summary>
    Private Function rechercheCorrespondance(pIndiceColonne As Integer) As ArrayList

        Dim rq As String
        Dim lignesEnteteCorrespondantes() As DataRow

        ' A column without a name maps to nothing.
        If IsDBNull(DonneesClient.Rows(0).Item(pIndiceColonne)) Then
            Return New ArrayList
        End If


        Dim valRetour As New ArrayList
        Dim nomColonneTrouvee As String = CStr(DonneesClient.Rows(0).Item(pIndiceColonne))
        ' Same quote doubling as in estPrioritaire so the name is safe inside the filter.
        rq = "NomColInit='" & nomColonneTrouvee.Replace("'", "''") & "'"
        lignesEnteteCorrespondantes = enTetesFichier.Select(rq)

        ' Mapping rows with an empty Correspondance are skipped, so the list can be empty even
        ' when names match.
        For i As Integer = 0 To lignesEnteteCorrespondantes.Length - 1
            If Not IsDBNull(lignesEnteteCorrespondantes(i).Item("Correspondance")) Then
                valRetour.Add(CStr(lignesEnteteCorrespondantes(i).Item("Correspondance")))
            End If

        Next


        Return valRetour

    End Function

    ''' <summary>
    ''' Builds the client from the columns mapped to the $NOM$, $PRENOM$, $RAISONSOCIALE$,
    ''' $ADRESSE$, $CODEPOSTAL$ and $VILLE$ markers, then looks for an existing client before
    ''' creating one.
    ''' </summary>
    Private Function nouveauClient(pIndiceLigne As Integer, ByRef monClient As Client) As Integer

        ' Always hands back a new object; the caller relies on it being Nothing only for rows
        ' without a name.
        monClient = New Client

        For i As Integer = 0 To DonneesClient.Columns.Count - 1

            ' Columns with no mapping give an empty list, so the (0) index throws and the empty
            ' Catch simply skips them.
            Try
                If Not IsDBNull(DonneesClient.Rows(pIndiceLigne).Item(i)) Then
                    ' The marker match ignores case because the first mapping is upper-cased;
                    ' later mappings of the same column are not used for client fields.
                    Select Case CStr(Me.rechercheCorrespondance(i)(0)).ToUpper
                        Case "$NOM$"
                            monClient.Nom = CStr(DonneesClient.Rows(pIndiceLigne).Item(i))
                        Case "$PRENOM$"
                            monClient.Prenom = CStr(DonneesClient.Rows(pIndiceLigne).Item(i))
                        Case "$RAISONSOCIALE$"
                            monClient.Societe = CStr(DonneesClient.Rows(pIndiceLigne).Item(i))
                        Case "$ADRESSE$"
                            monClient.Adresse = CStr(DonneesClient.Rows(pIndiceLigne).Item(i))
                        Case "$CODEPOSTAL$"
                            monClient.CodePostal = CStr(DonneesClient.Rows(pIndiceLigne).Item(i))
                        Case "$VILLE$"
                            monClient.Ville = CStr(DonneesClient.Rows(pIndiceLigne).Item(i))
                    End Select

                End If
            Catch

            End Try

        Next

        ' Verif du client
        If Not monClient.Nom Is Nothing Then
            Application.DoEvents()
            ' A client counts as a duplicate when name, first name and postal code match; a row
            ' that differs only by address is still the same client.
            Dim dsClient As DataSet = Client.SelectClient(Nothing, Client.eChampsRecherche.Aucun, monClient.Nom, monClient.Prenom, Nothing, monClient.CodePostal, False)
            If dsClient.Tables(0).Rows.Count > 0 Then
                ' Le client existe déja
                _info.Text += vbCrLf & "  Le client existe déja (" & monClient.Nom & " - " & monClient.Prenom & " - " & monClient.CodePostal & ")"
                ' Only the code is taken from the first match; the other fields read from the row
                ' are not written back.
                monClient.Code = CStr(dsClient.Tables(0).Rows(0).Item("cl_code"))
                Return (2)
            Else
                ' In CLIENTEXISTANTSUNIQUEMENT mode a new person is neither created nor given a
                ' return value, so the caller sees 0.
                If _modeImportation <> eModeImportation.CLIENTEXISTANTSUNIQUEMENT Then
                    ' Le client doit etre créé
                    If monClient.Insert > 0 Then
                        ' Pour chaque client on créé une étude préliminaire
                        Dim maNouvelleEtude As New Etude(monClient.Code, -1, Now, "Etude préliminaire", CMI_Communs.UtilisateurEnCours)
                        ' A failed preliminary study is only reported; the client stays created
                        ' and the row still returns 1.
                        If maNouvelleEtude.Insert() <= 0 Then
                            _info.Text += vbCrLf & "  Erreur lors de la sauvegarde du client " & monClient.Nom
                        End If


                        Return 1
                    End If
                    Return 0
                End If
            End If

        Else
            ' Without a name the row cannot be matched or created, so the client is dropped.
            Application.DoEvents()
            monClient = Nothing
            Return (3)
        End If


    End Function

    ''' <summary>
    ''' Adds an Origine study for the client so the answers of this import have a study number.
    ''' </summary>
    Private Function NouvelleEtude(pClient As Integer) As Etude

        ' Cette procédure initie une nouvelle étude suite à la création du client
        Dim monEtude As New Etude
        monEtude.CodeClient = CStr(pClient)
        ' première étude crée
        monEtude.typeEtude = Etude.eTypeEtude.Origine
        monEtude.DateEtude = Now
        monEtude.Commentaire = "Récupération des données clients"
        monEtude.Utilisateur = CMI_Communs.UtilisateurEnCours
        monEtude.Insert()
        ' Numero still at its default after Insert means the insert gave no number, and the caller
        ' treats the row as failed.
        If monEtude.Numero <> Nothing Then
            Return monEtude
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Adds to pLesReponses one answer per question mapped to the given column. Each answer is
    ''' built from the cell, converted by question type, then adjusted for the salaried or
    ''' self-employed choice made by EstSalarie. Any exception is logged and ends the remaining
    ''' mappings of this column only.
    ''' </summary>
    Private Sub nouvelleReponse(pCodeEtudeCourante As Integer, pCodeClient As Integer, pIndiceColonne As Integer, pIndiceLigne As Integer, ByRef pLesReponses As Dictionary(Of Integer, Reponse))
        Try
            ' An empty list means an unmapped column, and the loop below does nothing.
            Dim lesCorrespondances As ArrayList = Me.rechercheCorrespondance(pIndiceColonne)
            Dim maquestion As Question
            Dim importReponse As Boolean
            Dim codeEtudeLigne As Integer = pCodeEtudeCourante
            For i As Integer = 0 To lesCorrespondances.Count - 1
                importReponse = True
                pCodeEtudeCourante = codeEtudeLigne
                Dim w_codeTorverenQuestion As String = CStr(lesCorrespondances(i))
                ' Mapping codes unknown to the calculator are skipped.
                maquestion = CMI_Communs.monCalculateur.renvoiQuestion(w_codeTorverenQuestion)
                If Not maquestion Is Nothing Then
                    Dim maNouvelleReponse As New Reponse

                    ' Lire la ligne de réponses pour savoir s'il faut modifier
                    Try
                        ' Looks up an existing answer by question and client; a failed lookup is
                        ' logged and the answer is still imported.
                        Dim dsReponse As DataSet = Reponse.SelectReponse(maquestion.CodeQuestion, CStr(pCodeClient))

                        ' An existing answer is overwritten only when the mapping marks this code
                        ' as having priority for the current tool.
                        If dsReponse.Tables(0).Rows.Count > 0 Then
                            ' La réponse existe déjà : on vérifie si le nouvel import est prioritaire
                            importReponse = Me.estPrioritaire(maquestion.codewelvovo)

                        End If
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "ImportFichierClient.nouvelleReponse (select Reponse)")
                    End Try

                    ' Preliminary questions are filed under study -1 instead of the study created
                    ' for this row.
                    If importReponse Then
                        Dim etudePreliminaire As Integer = Me.estPreliminaire(maquestion.CodeQuestion)
                        If etudePreliminaire = -1 Then
                            pCodeEtudeCourante = etudePreliminaire
                        End If
                        maNouvelleReponse.NumeroEtude = pCodeEtudeCourante
                        If Not IsDBNull(DonneesClient.Rows(pIndiceLigne).Item(pIndiceColonne)) Then
                            maNouvelleReponse.Libelle = CStr(DonneesClient.Rows(pIndiceLigne).Item(pIndiceColonne))
                        End If
                        ' Only Booleen and Liste answers are converted; other types keep the raw
                        ' cell text.
                        Select Case maquestion.TypeReponse
                            ' Si la question appelle une réponse binaire (Booléenne), il faut la convertir en Oui ou Non
                            Case Question.eTypeReponse.Oui_Non
                                ' Only the text FAUX gives Non; any other text, an empty cell
                                ' included, gives Oui.
                                Select Case maNouvelleReponse.Libelle
                                    Case "FAUX"
                                        maNouvelleReponse.Libelle = "Non"
                                    Case Else
                                        maNouvelleReponse.Libelle = "Oui"
                                End Select
                            Case Question.eTypeReponse.Liste
                                ' The cell text is translated through the question's list for the
                                ' current tool.
                                maNouvelleReponse.Libelle = Question.traduireItemListe(maquestion.CodeListe, maNouvelleReponse.Libelle, CMI_Communs.CodeOutilEnCours)
                        End Select

                        maNouvelleReponse.CodeClient = CStr(pCodeClient)
                        maNouvelleReponse.DateCreation = Now
                        maNouvelleReponse.CodeQuestion = maquestion.CodeQuestion
                        maNouvelleReponse.UtilisateurCreation = CMI_Communs.UtilisateurEnCours
                        maNouvelleReponse.modifie = True

                        ' Ajout spéciDordabex 3
                        If w_codeTorverenQuestion = "TNS_Revenu" Then
                            ' A non-numeric income such as "n/a" is kept as 0; "42000" is kept as
                            ' 42000.
                            If IsNumeric(maNouvelleReponse.Libelle) Then
                                _tns3_RésultatsCourant = CInt(maNouvelleReponse.Libelle)
                            Else
                                _tns3_RésultatsCourant = 0
                            End If


                        End If
                        ' For a self-employed client of Dordabex3, RAP takes the income kept from
                        ' TNS_Revenu; for a salaried client the cell value is kept.
                        If CMI_Communs.CodeOutilEnCours = "Dordabex3" AndAlso w_codeTorverenQuestion = "RAP" Then
                            If Not _regimeAffiliationCourant Then
                                maNouvelleReponse.Libelle = _tns3_RésultatsCourant.ToString
                            End If
                        End If
                        ' Cas particulier du régime de retraite (Classemant en 140 dans Welvovo)
                        If w_codeTorverenQuestion = "TNS_RegRet" Then
                            ' TNS_RegRet also produces an answer to question 145 holding "Salarié"
                            ' or "TNS", and for a salaried client its own answer is emptied.
                            Dim maNouvelleReponse145 As New Reponse
                            If _regimeAffiliationCourant Then
                                maNouvelleReponse145.Libelle = "Salarié"
                                ' Le libellé de la réponse 140 est classée en cas de salariat
                                maNouvelleReponse.Libelle = String.Empty
                            Else
                                maNouvelleReponse145.Libelle = "TNS"
                            End If

                            maNouvelleReponse145.CodeClient = CStr(pCodeClient)
                            maNouvelleReponse145.DateCreation = Now
                            ' Key 145 is fixed, so a second TNS_RegRet mapping in the same row
                            ' makes Add throw and stops that column.
                            maNouvelleReponse145.CodeQuestion = "145"
                            maNouvelleReponse145.UtilisateurCreation = CMI_Communs.UtilisateurEnCours
                            maNouvelleReponse145.modifie = True

                            ' Question 145 gets its own preliminary check, which can switch the
                            ' study to -1 for it.
                            etudePreliminaire = Me.estPreliminaire("145")
                            If etudePreliminaire = -1 Then
                                pCodeEtudeCourante = etudePreliminaire
                            End If

                            maNouvelleReponse145.NumeroEtude = pCodeEtudeCourante

                            ' The 145 answer is queued before the mode filter below, so
                            ' QUESTIONSNONPRELIMINAIRES does not skip it.
                            pLesReponses.Add(CInt(maNouvelleReponse145.CodeQuestion), maNouvelleReponse145)
                            nbReponses += 1


                        End If

                        ' QUESTIONSNONPRELIMINAIRES keeps only answers whose study is not -1;
                        ' every other mode keeps all of them.
                        If (Not _modeImportation = eModeImportation.QUESTIONSNONPRELIMINAIRES OrElse maNouvelleReponse.NumeroEtude <> -1) Then

                            ' For Dordabex3 these three codes ignore the cell and take the current
                            ' values EstSalarie chose for this client.
                            If CMI_Communs.CodeOutilEnCours = "Dordabex3" AndAlso w_codeTorverenQuestion = "COM_Distribution" Then
                                Try
                                    maNouvelleReponse.Libelle = _distributionCourante
                                    ' A duplicate question code is swallowed here, leaving the
                                    ' first answer in place and going on with the next mapping.
                                    pLesReponses.Add(CInt(maNouvelleReponse.CodeQuestion), maNouvelleReponse)
                                    nbReponses += 1
                                Catch ex As Exception

                                End Try
                            ElseIf CMI_Communs.CodeOutilEnCours = "Dordabex3" AndAlso w_codeTorverenQuestion = "COM_Cotisations_facultatives" Then
                                Try
                                    maNouvelleReponse.Libelle = _cotisationsFacultativesCourantes
                                    pLesReponses.Add(CInt(maNouvelleReponse.CodeQuestion), maNouvelleReponse)
                                    nbReponses += 1
                                Catch ex As Exception

                                End Try


                            ElseIf CMI_Communs.CodeOutilEnCours = "Dordabex3" AndAlso w_codeTorverenQuestion = "COM_Contrainte_Prestations" Then
                                Try
                                    maNouvelleReponse.Libelle = _contraintePrestationsCourantes
                                    pLesReponses.Add(CInt(maNouvelleReponse.CodeQuestion), maNouvelleReponse)
                                    nbReponses += 1
                                Catch ex As Exception

                                End Try

                            Else

                                ' Here a duplicate question code throws into the outer Catch
                                ' instead and ends the remaining mappings of this column.
                                pLesReponses.Add(CInt(maNouvelleReponse.CodeQuestion), maNouvelleReponse)
                                nbReponses += 1

                            End If


                        End If

                    End If

                End If

            Next

        Catch ex As Exception
            LoggingManager.LogException(ex, "ImportFichierClient.nouvelleReponse")
        End Try

    End Sub

    Private Function nomFichierEntete(pLogiciel As String) As String
        ' Mapping file per tool; for "Dordabex3" it ends in Dordabex\Donnees\OPT_Entete_Dordabex3.ONX
        ' under the application data path.
        Return PathApplicationData & "Dordabex\Donnees\" & "OPT_Entete_" & pLogiciel & ".ONX"
    End Function

    ''' <summary>
    ''' Finds the client workbook of a tool by name, ignoring case; unknown names return Nothing.
    ''' </summary>
    Private Function nomFichierDonnees(pLogiciel As String) As String

        Dim appTorveren As ApplicationsTorveren
        Select Case pLogiciel.ToLower
            Case "dordabex1"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX1, True)
            Case "dordabex2"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX2, True)
            Case "dordabex3"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX3, True)
            Case "dordabex4"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX4, True)
            Case "dordabex5"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX5, True)
            Case "dordabex6"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX6, True)
            Case "dordabex7"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX7, True)
            Case "dordabex8"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX8, True)
            Case "dordabex9"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX9, True)
            Case "dordabex10"
                appTorveren = RetourneApplicationTorveren(eApplicationTorveren.DORDABEX10, True)
            Case Else
                Return Nothing
        End Select

        ' BaseClient is appended with no separator, so the prefix, either the tool folder or
        ' fichierClientAutiliser, must end with one.
        If fichierClientAutiliser Is Nothing Then
            Return RetourneChemin(appTorveren.Chemin & appTorveren.BaseClient)
        Else
            Return RetourneChemin(fichierClientAutiliser & appTorveren.BaseClient)

        End If

    End Function

    Private Function OngletExcelEntete() As String
        Return "Feuil1"
    End Function

    Private Function OngletExcelDonnees() As String
        Return "Clients"
    End Function

    Private Function chargerEntete() As Boolean

        ' HDR=YES so the mapping columns are reached by name.
        enTetesFichier = lectureFichierExcel(nomFichierEntete(CMI_Communs.CodeOutilEnCours), "YES")
        ' lectureFichierExcel returns Nothing when the file is missing or cannot be read.
        If enTetesFichier Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Copies the client workbook through Excel, reads the copy with HDR=No and trims it to a
    ''' header row followed by client rows.
    ''' </summary>
    Private Function chargerDonnees() As Integer
        Dim nomFichier As String = Me.nomFichierDonnees(CMI_Communs.CodeOutilEnCours)
        Dim nomFichierTemp As String = (PathRepertoireTemp & NOM_FICHIER_TEMPORAIRE)

        ' The existence check is on the original workbook, while the read below is on the copy.
        If Not File.Exists(nomFichier) Then
            Return 2

        ElseIf Not Me.creerUnFichierTemporaire(nomFichier) Then
            Return 3
        End If

        ' HDR=No keeps every row as data, so the leading rows can be removed by position.
        DonneesClient = lectureFichierExcel(nomFichierTemp, "No")

        If Not DonneesClient Is Nothing Then
            ' The first four rows read are dropped (five for Dordabex1 and Dordabex2), so the fifth
            ' or sixth row read becomes row 0 with the column names.
            DonneesClient.Rows.RemoveAt(0)
            DonneesClient.Rows.RemoveAt(0)
            DonneesClient.Rows.RemoveAt(0)
            DonneesClient.Rows.RemoveAt(0)
            If CMI_Communs.CodeOutilEnCours = "Dordabex1" OrElse CMI_Communs.CodeOutilEnCours = "Dordabex2" Then
                DonneesClient.Rows.RemoveAt(0)
            End If
            ' The first column is dropped, so column 0 is the second column of the sheet.
            DonneesClient.Columns.RemoveAt(0)
            ' More than one row means the name row plus at least one client.
            If DonneesClient.Rows.Count > 1 Then
                Return 1
            End If
        Else
            Return 3
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Chargement d'un fichier excel dans un datatable
    ''' </summary>
    Public Function lectureFichierExcel(pCheminFichierExcel As String, Optional HDR As String = "YES", Optional supprimerApresImport As Boolean = False, Optional NumeroFeuille As Integer = 0) As DataTable

        ' Reads one sheet, chosen by position in the provider's sheet list, into a DataTable.
        ' HDR=YES turns the first row into column names, while IMEX=1 makes the provider read
        ' mixed-type columns as text. A missing file writes a message to info and returns Nothing.
        Try

            If File.Exists(pCheminFichierExcel) Then

                'Enlever l'attribut lecture seule du fichier
                ' et le reutiliser automatiquement
                Try
                    ' A read-only flag is cleared first; failing to clear it is only logged and
                    ' the read still goes on.
                    File.SetAttributes(pCheminFichierExcel, FileAttributes.Normal)
                Catch ex As Exception
                    LoggingManager.LogException(ex, "lectureFichierExcel.IO.File.SetAttributes")
                End Try

                Dim cnx As OleDbConnection = Nothing
                Dim ds As DataSet = New DataSet()

                Try
                    Dim da As OleDbDataAdapter


                    If Not String.IsNullOrEmpty(pCheminFichierExcel) Then
                        ' ACE 12.0 is used for Excel 2007 and later, Jet 4.0 otherwise.
                        Select Case VersionMsExcel()
                            Case eVersionMsOffice.v2007
                                '' Lecture à partir d'Excel 2007
                                cnx = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & pCheminFichierExcel & ";Extended Properties=""Excel 12.0;ReadOnly=true;HDR=" & HDR & ";IMEX=1"";")
                            Case Else
                                '' Lecture à partir d'Excel 2003
                                cnx = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pCheminFichierExcel & ";Extended Properties=""Excel 8.0;ReadOnly=true;HDR=" & HDR & ";IMEX=1"";")
                        End Select
                        cnx.Open()

                        ' NumeroFeuille indexes the schema table, which lists sheets in provider
                        ' order, not necessarily tab order.
                        Dim premiereFeuille As String = cnx.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing).Rows(NumeroFeuille)("TABLE_NAME").ToString()
                        ' The range A1:IU250 caps the read at 250 rows and 255 columns; after the
                        ' trimming in chargerDonnees that leaves at most 245 clients, or 244 for
                        ' Dordabex1 and Dordabex2.
                        da = New OleDb.OleDbDataAdapter With {
                            .SelectCommand = New OleDbCommand("Select * From [" & premiereFeuille & "A1:IU250]", cnx)
                        }
                        da.Fill(ds)

                    End If
                Catch ex As Exception
                    ' The error is shown to the user as well as logged.
                    LoggingManager.LogException(ex, "importFichierClient.lectureFichierExcel")
                    MessageBox.Show(ex.Message)
                Finally
                    cnx.Close()
                End Try

                ' The delete is optional, and the copy read by chargerDonnees is not deleted here.
                If supprimerApresImport Then
                    File.Delete(pCheminFichierExcel)
                End If

                ' If Fill failed, ds has no table, so this throws and the outer Catch returns
                ' Nothing.
                Return ds.Tables(0)
            Else
                info.Text = "Le fichier de travail n'a pas été trouvé (" & pCheminFichierExcel & ")"
                Application.DoEvents()
                Return Nothing

            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Création à partir d'un fichier excel d'un fichier temporaire sans formule ... Uniquement la valeur des cellules
    ''' </summary>
    ''' <param name="nomActuel">Chemin du fichier excel d'origine</param>
    Public Function creerUnFichierTemporaire(nomActuel As String) As Boolean

        ' Uses Excel automation to copy the first worksheet of nomActuel into a new workbook saved
        ' as the shared temporary file, so OLE DB reads the copy rather than the original.
        Dim nfXls As Excel.Application = Nothing
        Dim classeurOriginal As Excel.Workbook = Nothing
        Dim classeurDestination As Excel.Workbook = Nothing
        Dim feuilleDestination As Excel.Worksheet

        Dim MissingValue As Object = Type.Missing
        Dim MissingConst As Object = System.Reflection.Missing.Value

        ' Returns True only when SaveAs completes; any failure is logged and gives False.
        Try
            'Obtient une instance d'Excel
            nfXls = New Excel.Application
            'Ouvre le document               
            classeurOriginal = nfXls.Workbooks.Open(nomActuel, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue)
            Dim feuilleOriginale As Excel.Worksheet
            ' Only the first worksheet is copied, whatever other sheets the workbook holds.
            feuilleOriginale = CType(classeurOriginal.Worksheets.Item(1), Excel.Worksheet)


            'Ouvre un nouveau Classeur
            classeurDestination = nfXls.Workbooks.Add(MissingConst)


            ' vérifie que le dossier de travail dans Temp existe
            If Not Directory.Exists(PathRepertoireTemp) Then
                ' The temporary folder is created on demand so SaveAs has a target.
                Directory.CreateDirectory(PathRepertoireTemp)
            End If

            ' Effacer le fichier de destination s'il existe 
            Dim filePath As String = PathRepertoireTemp & NOM_FICHIER_TEMPORAIRE
            ' Any copy left by an earlier run is removed before the save.
            If File.Exists(filePath) Then
                File.Delete(PathRepertoireTemp & NOM_FICHIER_TEMPORAIRE)
            End If

            ' Sélectionne la page 1 pour la transformer en page 2

            feuilleDestination = CType(classeurDestination.Sheets(1), Excel.Worksheet)

            ' The whole sheet is pasted starting at A1, so cell positions match the original.
            feuilleDestination.Select()

            feuilleDestination.Range("A1").Select()

            ' copie tout l'original dans la nouvelle page (tout)
            feuilleOriginale.Cells.Copy(feuilleDestination.Range("A1"))

            ' Unlocking and unhiding formulas keeps the copy free of the original's protection
            ' flags.
            feuilleDestination.Cells.Locked = False
            feuilleDestination.Cells.FormulaHidden = False

            ' SaveAs is called with every option left as missing, so Excel's defaults apply.
            feuilleDestination.SaveAs(PathRepertoireTemp & NOM_FICHIER_TEMPORAIRE, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue, MissingValue)

            Return True

        Catch ex As Exception
            LoggingManager.LogException(ex, "Dordabex->ImportFichierClient->creerUnFichierTemporaire")
            Return False

        Finally
            ' Both workbooks are closed and the Excel instance quit whether or not the copy
            ' succeeded.
            feuilleDestination = Nothing

            If Not classeurDestination Is Nothing Then
                classeurDestination.Close(MissingConst, MissingConst, MissingConst)
            End If
            classeurDestination = Nothing

            If Not classeurOriginal Is Nothing Then
                classeurOriginal.Close(MissingConst, MissingConst, MissingConst)
            End If
            classeurOriginal = Nothing

            If Not nfXls Is Nothing Then
                nfXls.Quit()
            End If
            nfXls = Nothing


        End Try

    End Function

    ''' <summary>
    ''' Updates one state slot by tool name, ignoring case, then stores all ten slots in the client
    ''' parameters.
    ''' </summary>
    Public Sub setEtatByName(pLogiciciel As String, pEtat As CMI_Communs.EtatImport)


        Select Case pLogiciciel.ToLower
            Case "dordabex1"
                etatImportDordabex1 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex2"
                etatImportDordabex2 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex3"
                etatImportDordabex3 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex4"
                etatImportDordabex4 = pEtat
            Case "dordabex5"
                etatImportDordabex5 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex6"
                etatImportDordabex6 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex7"
                etatImportDordabex7 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex8"
                etatImportDordabex8 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex9"
                etatImportDordabex9 = CMI_Communs.EtatImport.NonDesire
            Case "dordabex10"
                etatImportDordabex10 = CMI_Communs.EtatImport.NonDesire


        End Select
        Dim valEtatVAriable As String
        ' Ten integers in tool order 1 to 10, joined with hyphens; decrypterEtat splits this same
        ' format.
        valEtatVAriable = CInt(etatImportDordabex1).ToString & "-" & CInt(etatImportDordabex2).ToString & "-" & CInt(etatImportDordabex3).ToString & "-" & CInt(etatImportDordabex4).ToString & "-" & CInt(etatImportDordabex5).ToString & "-" & CInt(etatImportDordabex6).ToString & "-" & CInt(etatImportDordabex7).ToString & "-" & CInt(etatImportDordabex8).ToString & "-" & CInt(etatImportDordabex9).ToString & "-" & CInt(etatImportDordabex10).ToString

        ' Each call rewrites the stored string, so decrypterEtat rewrites it once per stored
        ' value.
        DorvoTor.ObjParametresClient.importDonneesDordabex = valEtatVAriable

    End Sub

    ''' <summary>
    ''' The tool comes from CodeOutilEnCours at call time, not from when this object was built.
    ''' </summary>
    Private Function getEtatDordabexEncours() As CMI_Communs.EtatImport
        Return getEtatByName(CMI_Communs.CodeOutilEnCours)
    End Function

    ''' <summary>
    ''' Rebuilds the state slots from the saved string; nothing happens when parameters are missing
    ''' or the string is empty.
    ''' </summary>
    Private Function decrypterEtat() As Boolean
        Dim tableauEtatsLogiciels() As String
        If (Not DorvoTor.ObjParametresClient Is Nothing AndAlso Not String.IsNullOrEmpty(DorvoTor.ObjParametresClient.importDonneesDordabex) = True) Then
            ' Values are taken by position: the first goes to dordabex1, the second to dordabex2 and
            ' so on.
            tableauEtatsLogiciels = DorvoTor.ObjParametresClient.importDonneesDordabex.Split("-"c)
            For i As Integer = 0 To tableauEtatsLogiciels.Length - 1
                Me.setEtatByName("dordabex" & (i + 1).ToString, CType(CInt(tableauEtatsLogiciels(i)), CMI_Communs.EtatImport))

            Next
        End If

    End Function
    ''' <summary>
    ''' Reads a state slot by tool name, ignoring case.
    ''' </summary>
    Private Function getEtatByName(pLogiciel As String) As CMI_Communs.EtatImport

        Select Case pLogiciel.ToLower
            Case "dordabex1"
                Return etatImportDordabex1
            Case "dordabex2"
                Return etatImportDordabex2
            Case "dordabex3"
                Return etatImportDordabex3
            Case "dordabex4"
                Return etatImportDordabex4
            Case "dordabex5"
                Return etatImportDordabex5
            Case "dordabex6"
                Return etatImportDordabex6
            Case "dordabex7"
                Return etatImportDordabex7
            Case "dordabex8"
                Return etatImportDordabex8
            Case "dordabex9"
                Return etatImportDordabex9
            Case "dordabex10"
                Return etatImportDordabex10

            ' Unknown tool names read as NonDesire.
            Case Else
                Return CMI_Communs.EtatImport.NonDesire
        End Select

    End Function

#End Region

End Class
