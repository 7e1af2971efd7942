Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' Lets the user move a client's studies between an available list and an export list, then writes
''' the client, those studies and their reports, career records, career periods and answers to an
''' XML file or an Excel workbook, and reads such a file back into the database. The host must call
''' ObtenirClientEnCours, then ChargeEtudes, then FillListesEtudes, because the list handlers and
''' the export read clientEnCours and the ListeEtudes/ListeEtudesAExporter pair. Each list of Etude
''' objects is mirrored by a list of display strings, and the number before the first hyphen of a
''' string is how a selection is mapped back to a study. Import backs up the local database and
''' reads the file into a DataSet whose table names match the export's sheet and table names. It
''' then converts each table into the ListeXxxImport entity lists and inserts them under a freshly
''' read client code and study numbers.
''' </summary>
Public Class ucImportExportClient

#Region " ENVIRONNEMENT WINDOWS "

    ''' <summary>
    ''' Alimentation du client en cours
    ''' </summary>
    Public Sub ObtenirClientEnCours(unClient As Client)
        ' Only stores the reference; nothing is loaded until ChargeEtudes runs.
        clientEnCours = unClient
    End Sub

    ''' <summary>
    ''' Initialisation des controles.
    ''' </summary>
    Public Sub InitNomClient()
        ' The label keeps its previous text when there is no client or the client's name is empty.
        If Not clientEnCours Is Nothing Then
            If clientEnCours.Nom <> String.Empty Then
                lblNomClient.Text = "> Client sélectionné : " + clientEnCours.Nom
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filled by ObtenirDonneesDepuisDataSet from the imported DataSet and consumed by
    ''' btImport_Click; each of these lists is replaced on every import.
    ''' </summary>
    Private ListeClientImport As New List(Of Client)
    Private ListeEtudesImport As New List(Of Etude)
    Private ListeRapportsEtudeImport As New List(Of EtudeRapport)
    Private ListeCarriereRelevesImport As New List(Of ReleveCarriere)
    Private ListeCarrierePeriodesImport As New List(Of CarrieresPeriodes)
    Private ListeReponsesImport As New List(Of Reponse)
    ''' <summary>
    ''' Set only by btnRechercher_Click; while it still holds the String.Empty instance from this
    ''' declaration, btImport_Click refuses to run.
    ''' </summary>
    Private FileImportPath As String = String.Empty
    Private ClientEnCours As Client
    ''' <summary>
    ''' Reused by every DonneNomLogiciel call, which overwrites it each time.
    ''' </summary>
    Private dtRapports As DataSet

    ''' <summary>
    ''' Rebuilds both ListBoxes from ListeEtudes and ListeEtudesAExporter, each sorted by study
    ''' date. Each label has the form number-software-date-name, for example 12-
    ''' (Bonus)-&lt;date&gt;-Etude sans nom for study 12 with no name, and the button handlers split
    ''' on the hyphen and read the first part back as the study number.
    ''' </summary>
    Public Sub FillListesEtudes()

        If ListeEtudes.Count > 0 Then
            ' OrderBy returns a new list, so after sorting the property refers to a different List
            ' instance than before.
            ListeEtudes = ListeEtudes.OrderBy(Function(obj) obj.DateEtude).ToList()
        End If
        If listeEtudesAExporter.Count > 0 Then
            listeEtudesAExporter = listeEtudesAExporter.OrderBy(Function(obj) obj.DateEtude).ToList()
        End If

        ' The string lists are cleared and refilled in place, so the same List instances are bound
        ' again below.
        ListeEtudesAExporterStr.Clear()
        listeEtudesStr.Clear()

        ' Unbinding first makes the later assignment of the same List instance rebind and show the
        ' refreshed items.
        lbEtudeAExporter.DataSource = Nothing
        lbEtudes.DataSource = Nothing

        Dim uneEtude As Etude
        Dim labelEtude As String
        'remplissage de la liste etudesStr
        For Each uneEtude In ListeEtudes
            labelEtude = uneEtude.Libelle
            If String.IsNullOrEmpty(labelEtude) Then labelEtude = "Etude sans nom"
            ' DonneNomLogiciel queries the reports again for every study listed, so the cost grows
            ' with the number of studies.
            Dim etudeStr As String = uneEtude.Numero.ToString & "-" & DonneNomLogiciel(uneEtude.Numero) & "-" & uneEtude.DateEtude & "-" & labelEtude
            listeEtudesStr.Add(etudeStr)
        Next

        'remplissage de la liste etudesAExporterStr
        For Each etudeAExporter As Etude In listeEtudesAExporter
            Dim labelEtudeAExporter As String = etudeAExporter.Libelle
            If String.IsNullOrEmpty(labelEtudeAExporter) Then labelEtudeAExporter = "Etude sans nom"
            Dim etudeStr As String = etudeAExporter.Numero.ToString & "-" & DonneNomLogiciel(etudeAExporter.Numero) & "-" & etudeAExporter.DateEtude & "-" & labelEtudeAExporter
            ListeEtudesAExporterStr.Add(etudeStr)
        Next

        ' With no DisplayMember or ValueMember set, SelectedValue of these ListBoxes is the label
        ' string itself, which is what the button handlers parse.
        lbEtudes.DataSource = listeEtudesStr
        lbEtudeAExporter.DataSource = listeEtudesAExporterStr

    End Sub

    ''' <summary>
    ''' Returns a bracketed software name, prefixed with a space, by looking at the code of the
    ''' first report row of the given study. The report list is fetched for the whole client using
    ''' the same rights split as ChargeEtudes; without either right the DataSet is empty and the
    ''' result falls back to Optimum.
    ''' </summary>
    Private Function DonneNomLogiciel(numEtude As Integer) As String

        If DorvoTor.ProfilCourant.DroitModifRapports OrElse DorvoTor.ProfilCourant.DroitSupprRapports Then
            dtRapports = Editions.ListeEdition(clientEnCours.Code, -1, True, False, Editions.ETypeRapport.Tous)
        ElseIf DorvoTor.ProfilCourant.DroitModifProjets OrElse DorvoTor.ProfilCourant.DroitSupprProjets Then
            dtRapports = Editions.ListeEdition(clientEnCours.Code, -1, False, True, Editions.ETypeRapport.Tous)
        Else
            dtRapports = New DataSet
        End If

        Dim nomLogiciel As String = String.Empty
        Dim drNomRapport As DataRow() = Nothing
        ' An empty DataSet or an empty first table leaves drNomRapport as Nothing, which leads to
        ' the Optimum fallback below.
        If dtRapports.Tables.Count > 0 AndAlso dtRapports.Tables(0).Rows.Count > 0 Then
            ' The filter compares the ER_numEtude column with the number as text, for example
            ' ER_numEtude='12'.
            drNomRapport = dtRapports.Tables(0).Select("ER_numEtude='" & numEtude & "'")
        End If

        ' Only the first matching report decides the name, and the tests run in order, so a code
        ' containing both STATUT and CONJ gives Choix du Statut because STATUT is tested first.
        If Not drNomRapport Is Nothing AndAlso drNomRapport.Length > 0 AndAlso String.IsNullOrEmpty(nomLogiciel) Then
            If CStr(drNomRapport(0)("ER_codeFiche")).Contains("BONUS") Then
                nomLogiciel = " (Bonus)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")).Contains("STATUT") Then
                nomLogiciel = " (Choix du Statut)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")) = "SLIDES" OrElse CStr(drNomRapport(0)("ER_codeFiche")).Contains("OPT") Then
                nomLogiciel = " (Optimum)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")).StartsWith("AP_") OrElse CStr(drNomRapport(0)("ER_codeFiche")).Contains("_AP") OrElse CStr(drNomRapport(0)("ER_codeFiche")).Contains("Audit_Prevoyance") Then
                nomLogiciel = " (Audit Prévoyance)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")).Contains("ERE") Then
                nomLogiciel = " (Epargne Retraite Entreprise)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")).Contains("RETRAI") OrElse CStr(drNomRapport(0)("ER_codeFiche")).Contains("BR_") OrElse CStr(drNomRapport(0)("ER_codeFiche")).Contains("BRCE") OrElse CStr(drNomRapport(0)("ER_codeFiche")).Contains("RET") Then
                nomLogiciel = " (Stratégie Retraite)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")).Contains("EXP") Then
                nomLogiciel = " (Retraite Express)"
            ElseIf CStr(drNomRapport(0)("ER_codeFiche")).Contains("CONJ") Then
                nomLogiciel = " (Statut du conjoint)"
            Else
                nomLogiciel = " (logiciel indéterminé)"
            End If
        End If

        ' A study with no report row, or a user without report or project rights, is labelled
        ' Optimum.
        If String.IsNullOrEmpty(nomLogiciel) Then nomLogiciel = " (Optimum)"

        Return nomLogiciel

    End Function

    ''' <summary>
    ''' Loads the current client's studies into ListeEtudes according to the profile's rights:
    ''' report rights load studies of every type, project rights load only studies of type etudes,
    ''' and no right gives an empty list. Nothing changes when no client is set, and
    ''' FillListesEtudes must be called afterwards to show the result.
    ''' </summary>
    Public Sub ChargeEtudes()

        If Not clientEnCours Is Nothing Then
            If DorvoTor.ProfilCourant.DroitModifRapports OrElse DorvoTor.ProfilCourant.DroitSupprRapports Then
                ListeEtudes = Etude.ListeEtude(clientEnCours.Code, 0, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.tous, Nothing).ToArray().Cast(Of Etude)().ToList()
            ElseIf DorvoTor.ProfilCourant.DroitModifProjets OrElse DorvoTor.ProfilCourant.DroitSupprProjets Then
                ListeEtudes = Etude.ListeEtude(clientEnCours.Code, 0, False, True, True, False, False, True, Nothing, Etude.eTypeEtude.DORDABEX, Nothing).ToArray().Cast(Of Etude)().ToList()
            Else
                ListeEtudes = New List(Of Etude)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves the selected study from the available list to the export list, reloading it from the
    ''' database by its number rather than reusing the listed object.
    ''' </summary>
    Private Sub btVersExport_Click(sender As Object, e As EventArgs) Handles btVersExport.Click

        If Not lbEtudes.SelectedItem Is Nothing Then

            ' The number is the text before the first hyphen of the label, for example 12 from 12-
            ' (Bonus)-..., which relies on labels built by FillListesEtudes.
            Dim numEtude As Integer = CInt(lbEtudes.SelectedValue.ToString.Split("-"c)(0))
            Dim etudeSelectionnee As Etude = ObtenirListeEtudesDepuisDataTable(Etude.SelectEtude(clientEnCours.Code, numEtude, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.tous, Nothing).Tables(0)).FirstOrDefault
            listeEtudesAExporter.Add(etudeSelectionnee)
            ' Removal is by number, so the listed object does not have to be the same instance as
            ' the reloaded one.
            Dim etudeARetirer As Etude = Me.ListeEtudes.Where(Function(obj) obj.Numero = numEtude).FirstOrDefault
            Me.ListeEtudes.Remove(etudeARetirer)

            FillListesEtudes()
            lblCptEtudesAExporter.Text = "> Nb d'études : " & listeEtudesAExporter.Count
            ' Checking the box raises CheckedChanged, which then finds an empty ListeEtudes to
            ' move and so only redraws the lists.
            If ListeEtudes.Count = 0 Then Me.ckhExporterTout.Checked = True

        End If

    End Sub

    ''' <summary>
    ''' Mirror of btVersExport_Click: the study is reloaded by number and added back to the
    ''' available list.
    ''' </summary>
    Private Sub btVersEtudes_Click(sender As Object, e As EventArgs) Handles btVersEtudes.Click

        If Not lbEtudeAExporter.SelectedItem Is Nothing Then

            Dim numEtude As Integer = CInt(lbEtudeAExporter.SelectedValue.ToString.Split("-"c)(0))
            Dim etudeSelectionnee As Etude = ObtenirListeEtudesDepuisDataTable(Etude.SelectEtude(clientEnCours.Code, numEtude, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.tous, Nothing).Tables(0)).FirstOrDefault
            ListeEtudes.Add(etudeSelectionnee)
            Dim etudeARetirer As Etude = Me.ListeEtudesAExporter.Where(Function(obj) obj.Numero = numEtude).FirstOrDefault
            Me.ListeEtudesAExporter.Remove(etudeARetirer)

            FillListesEtudes()
            lblCptEtudesAExporter.Text = "> Nb d'études : " & listeEtudesAExporter.Count
            ' Unchecking would raise CheckedChanged and move every study still in the export list
            ' back, so the handler is detached while the box is unchecked here.
            If ckhExporterTout.Checked = True Then
                RemoveHandler ckhExporterTout.CheckedChanged, AddressOf ckhExporterTout_CheckedChanged
                Me.ckhExporterTout.Checked = False
                AddHandler ckhExporterTout.CheckedChanged, AddressOf ckhExporterTout_CheckedChanged
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves all studies in one direction: checked moves everything to the export list, unchecked
    ''' moves everything back. It also runs when btVersExport_Click checks the box in code.
    ''' </summary>
    Private Sub ckhExporterTout_CheckedChanged(sender As Object, e As EventArgs) Handles ckhExporterTout.CheckedChanged

        If ckhExporterTout.Checked Then
            ListeEtudesAExporter.AddRange(ListeEtudes)
            ListeEtudes.Clear()
        Else
            ListeEtudes.AddRange(listeEtudesAExporter)
            ListeEtudesAExporter.Clear()
        End If

        FillListesEtudes()
        lblCptEtudesAExporter.Text = "> Nb d'études : " & listeEtudesAExporter.Count

    End Sub

    ''' <summary>
    ''' Collects the client row and, for each study in the export list, its study row, reports,
    ''' career records per regime, career periods per regime and answers. Each kind is gathered into
    ''' one table by cloning the schema of the first query result and importing rows from every
    ''' query. That table goes to a worksheet when Excel is chosen or into ds_MAJ when XML is
    ''' chosen. Exceptions are logged and reported to the user with a generic message.
    ''' </summary>
    Private Sub btExport_Click(sender As Object, e As EventArgs) Handles btExport.Click

        Try
            Cursor.Current = Cursors.WaitCursor
            ' DoEvents lets the wait cursor appear before the long export starts.
            Application.DoEvents()

            Dim dtClientEnCours As DataSet
            Dim dtEdition As DataSet
            Dim dtEtudeAExporter As DataSet
            Dim dtRapportEtudes As DataSet
            Dim dtCarrieresReleves As DataSet
            Dim listeRegime As ArrayList
            Dim dtCarrieresPeriodes As DataSet
            Dim dtReponses As DataSet
            ' Gathers every table for the XML output; it stays unused when Excel is chosen.
            Dim ds_MAJ As DataSet = New DataSet("Export")

            Dim strRepertoire As String = "C:\\Users"
            Dim fb = New FolderBrowserDialog()
            ' Cancelling the folder dialog ends the export before anything is queried.
            If fb.ShowDialog() = DialogResult.OK Then
                If Not fb.SelectedPath Is String.Empty Then
                    strRepertoire = fb.SelectedPath
                End If
            Else
                Exit Sub
            End If


            'Export Excel
            Dim workbook As XLWorkbook
            ' Created for both formats but only saved when Excel is chosen.
            workbook = New XLWorkbook()

            'Ajout de la feuille Client
            dtClientEnCours = Client.SelectClient(clientEnCours.Code, Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, Nothing)
            If Not dtClientEnCours Is Nothing Then
                If dtClientEnCours.Tables.Count > 0 AndAlso dtClientEnCours.Tables(0).Rows.Count > 0 Then
                    If rdbExcel.Checked Then
                        ' Sheet names match the table names ObtenirDonneesDepuisDataSet looks up,
                        ' because ImportDonneesDepuisExcel names each DataTable after its
                        ' worksheet.
                        workbook.Worksheets.Add(dtClientEnCours.Tables(0), "Clients")
                    ElseIf rdbXML.Checked Then
                        ds_MAJ.Merge(dtClientEnCours)
                    End If
                End If
            End If

            'Ajout de la feuille Etudes
            dtEtudeAExporter = New DataSet()
            ' With an empty export list this loop never runs, no table is created and no Etudes
            ' data is written.
            For Each etud As Etude In ListeEtudesAExporter
                dtEdition = Etude.SelectEtude(clientEnCours.Code, etud.Numero, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.tous, Nothing)
                If Not dtEtudeAExporter Is Nothing Then
                    ' The first query's table is cloned for its schema only, so later ImportRow
                    ' calls copy rows into a table with the same columns.
                    If dtEtudeAExporter.Tables.Count = 0 Then dtEtudeAExporter.Tables.Add(dtEdition.Tables(0).Clone())
                    If dtEdition.Tables(0).Rows.Count > 0 Then
                        For Each dr As DataRow In dtEdition.Tables(0).Rows
                            ' ImportRow copies the row and its values into this table, leaving the
                            ' source DataSet untouched.
                            dtEtudeAExporter.Tables(0).ImportRow(dr)
                        Next
                    End If
                End If
            Next

            If Not dtEtudeAExporter Is Nothing AndAlso dtEtudeAExporter.Tables.Count > 0 AndAlso dtEtudeAExporter.Tables(0).Rows.Count > 0 Then
                If rdbExcel.Checked Then
                    workbook.Worksheets.Add(dtEtudeAExporter.Tables(0), "Etudes")
                ElseIf rdbXML.Checked Then
                    ds_MAJ.Merge(dtEtudeAExporter)
                End If
            End If

            'Ajout de la feuille Rapports Etudes : éditions
            dtRapportEtudes = New DataSet("Rapports Etudes")
            For Each etud As Etude In ListeEtudesAExporter
                ' Only reports of type Rapport are exported here, while DonneNomLogiciel looks at
                ' every type.
                dtEdition = Editions.ListeEdition(clientEnCours.Code, etud.Numero, True, False, Editions.ETypeRapport.Rapport)
                If Not dtRapportEtudes Is Nothing Then
                    If dtRapportEtudes.Tables.Count = 0 Then dtRapportEtudes.Tables.Add(dtEdition.Tables(0).Clone())
                    If dtEdition.Tables(0).Rows.Count > 0 Then
                        For Each dr As DataRow In dtEdition.Tables(0).Rows
                            dtRapportEtudes.Tables(0).ImportRow(dr)
                        Next
                    End If
                End If
            Next

            If Not dtRapportEtudes Is Nothing AndAlso dtRapportEtudes.Tables.Count > 0 AndAlso dtRapportEtudes.Tables(0).Rows.Count > 0 Then
                If rdbExcel.Checked Then
                    workbook.Worksheets.Add(dtRapportEtudes.Tables(0), "Rapports Etudes")
                ElseIf rdbXML.Checked Then
                    ds_MAJ.Merge(dtRapportEtudes)
                    ' Renamed so that the XML table carries the Rapports Etudes name the import
                    ' looks up.
                    ds_MAJ.Tables("Table").TableName = "Rapports Etudes"
                End If
            End If

            'Ajout de la feuille Carrieres Releves
            If ListeEtudesAExporter.Count > 0 Then 'S'il y a des études
                dtCarrieresReleves = New DataSet
                ' Every regime is queried for every study, so 3 studies and 10 regimes give 30
                ' queries for records and another 30 for periods.
                listeRegime = Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
                For Each Etud As Etude In ListeEtudesAExporter
                    For Each leRegime As Regimes In listeRegime
                        dtEdition = ReleveCarriere.SelectRelevesCarrieres(clientEnCours.Code, leRegime.Code, -1, -1, -1, -1, -1, clientEnCours.Bdd, -1, Etud.Numero, ReleveCarriere.eTypeCarriere.LesDeux)
                        If Not dtCarrieresReleves Is Nothing Then
                            If dtCarrieresReleves.Tables.Count = 0 Then dtCarrieresReleves.Tables.Add(dtEdition.Tables(0).Clone())
                            If dtEdition.Tables(0).Rows.Count > 0 Then
                                For Each dr As DataRow In dtEdition.Tables(0).Rows
                                    dtCarrieresReleves.Tables(0).ImportRow(dr)
                                Next
                            End If
                        End If
                    Next
                Next

                If Not dtCarrieresReleves Is Nothing AndAlso dtCarrieresReleves.Tables.Count > 0 AndAlso dtCarrieresReleves.Tables(0).Rows.Count > 0 Then
                    If rdbExcel.Checked Then
                        workbook.Worksheets.Add(dtCarrieresReleves.Tables(0), "Carrieres Releves")
                    ElseIf rdbXML.Checked Then
                        ds_MAJ.Merge(dtCarrieresReleves)
                        ' Renamed from CarrieresReleves to the spaced name that the import looks
                        ' up.
                        ds_MAJ.Tables("CarrieresReleves").TableName = "Carrieres Releves"
                    End If
                End If

                'Ajout des carrieresPeriodes
                dtCarrieresPeriodes = New DataSet
                For Each Etud As Etude In ListeEtudesAExporter
                    For Each leRegime As Regimes In listeRegime
                        'Selection des carrieresPeriodes
                        dtEdition = CarrieresPeriodes.SelectCarrieresPeriodes(clientEnCours.Code, leRegime, -1, -1, Nothing, Etud.Numero)

                        If Not dtCarrieresPeriodes Is Nothing Then
                            If dtCarrieresPeriodes.Tables.Count = 0 Then dtCarrieresPeriodes.Tables.Add(dtEdition.Tables(0).Clone())
                            If dtEdition.Tables(0).Rows.Count > 0 Then
                                For Each dr As DataRow In dtEdition.Tables(0).Rows
                                    dtCarrieresPeriodes.Tables(0).ImportRow(dr)
                                Next
                            End If
                        End If
                    Next
                Next

                If Not dtCarrieresPeriodes Is Nothing AndAlso dtCarrieresPeriodes.Tables.Count > 0 AndAlso dtCarrieresPeriodes.Tables(0).Rows.Count > 0 Then
                    If rdbExcel.Checked Then
                        workbook.Worksheets.Add(dtCarrieresPeriodes.Tables(0), "Carrieres Periodes")
                    ElseIf rdbXML.Checked Then
                        ds_MAJ.Merge(dtCarrieresPeriodes)
                        ' Renamed from CarrieresPeriodes to the spaced name that the import looks
                        ' up.
                        ds_MAJ.Tables("CarrieresPeriodes").TableName = "Carrieres Periodes"
                    End If
                End If

                'Ajout des réponses
                dtReponses = New DataSet
                For Each eTud As Etude In ListeEtudesAExporter
                    ' One query per study; unlike records and periods, answers are not split by
                    ' regime.
                    dtEdition = Reponse.SelectReponse(Nothing, ClientEnCours.Code, eTud.Numero, Nothing, Nothing, False, Nothing, True, False)

                    If Not dtReponses Is Nothing Then
                        If dtReponses.Tables.Count = 0 Then dtReponses.Tables.Add(dtEdition.Tables(0).Clone())
                        If dtEdition.Tables(0).Rows.Count > 0 Then
                            For Each dr As DataRow In dtEdition.Tables(0).Rows
                                dtReponses.Tables(0).ImportRow(dr)
                            Next
                        End If
                    End If
                Next

                If Not dtReponses Is Nothing AndAlso dtReponses.Tables.Count > 0 AndAlso dtReponses.Tables(0).Rows.Count > 0 Then
                    If rdbExcel.Checked Then
                        workbook.Worksheets.Add(dtReponses.Tables(0), "Reponses")
                    ElseIf rdbXML.Checked Then
                        ds_MAJ.Merge(dtReponses)
                    End If
                End If
            End If

            'Export
            Dim horodatage As String = DateTime.Now.ToString
            ' The current time text is made usable in a file name by turning colons, slashes and
            ' spaces into underscores; its exact form depends on the current culture.
            horodatage = horodatage.Replace(":", "_")
            horodatage = horodatage.Replace("/", "_")
            horodatage = horodatage.Replace(" ", "_")
            ' The client's name goes into the file name unchanged, so it must not contain
            ' characters that Windows forbids in file names.
            Dim cheminFichier As String = strRepertoire & Path.DirectorySeparatorChar & "Export_de_" & ClientEnCours.Nom & "_" & horodatage

            If rdbExcel.Checked Then
                cheminFichier = cheminFichier & ".xlsx"

                workbook.SaveAs(cheminFichier)

                MessageBox.Show("L'export au format Excel (.xlsx) s'est déroulé correctement.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If

            If rdbXML.Checked Then
                cheminFichier = cheminFichier & ".xml"

                ds_MAJ.AcceptChanges()
                ' WriteSchema embeds the table schema in the file, so ReadXml in Auto mode on
                ' import restores the column types instead of reading every value as text.
                ds_MAJ.WriteXml(cheminFichier, XmlWriteMode.WriteSchema)

                MessageBox.Show("L'export au format XML s'est déroulé correctement.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucImportExport.btExport_Click", LoggingManager.eTypeLogApplication.Defaut)
            MessageBox.Show("Une erreur s'est produite lors de l'export.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

        ' Restores the normal cursor after a completed export or a logged exception.
        Cursor.Current = Cursors.Default
        Application.DoEvents()

    End Sub



    ''' <summary>
    ''' Lets the user pick an .xml or .xlsx file and only records its path; nothing is read until
    ''' btImport_Click runs.
    ''' </summary>
    Private Sub btnRechercher_Click(sender As Object, e As EventArgs) Handles btnRechercher.Click
        'Openning a file 

        Dim fc As New OpenFileDialog()

        fc.Title = "Choisir un fichier XML ou Excel (.xlsx) à importer"
        fc.InitialDirectory = "C:\\"
        fc.DefaultExt = "xml"
        fc.Filter = "xml files (*.xml)|*.xml|Excel files (*.xlsx)|*.xlsx"
        fc.FilterIndex = 1
        If fc.ShowDialog() = DialogResult.OK Then
            If Not fc.FileName Is String.Empty Then
                FileImportPath = fc.FileName
                ' Shows the full path after the > marker that the other status labels also use.
                lblNomFichier.Text = ">" & FileImportPath
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the import: back up the database, read the file into a DataSet, convert it to entity
    ''' lists, resolve a possible existing client, then insert the client, the studies and their
    ''' child rows. Any exception is logged with its message and reported to the user with a generic
    ''' message; nothing here removes rows already inserted before the failure.
    ''' </summary>
    Private Sub btImport_Click(sender As Object, e As EventArgs) Handles btImport.Click

        Try
            Cursor.Current = Cursors.WaitCursor
            Application.DoEvents()

            ' Identity check against String.Empty; it stops the import while FileImportPath still
            ' holds its initial value.
            If FileImportPath Is String.Empty Then
                MessageBox.Show("Pas de fichier sélectionné pour l'import", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Runs before the file is read at all, so a backup copy exists even if the import
            ' later fails.
            Call SauvegardeBaseDeDonnees()

            ' récupération de l'extension du fichier à lire
            Dim extension = System.IO.Path.GetExtension(FileImportPath)

            Dim dsImport As DataSet = New DataSet
            If Not extension Is Nothing Then
                ' On vérifie l'extension du fichier
                Select Case extension
                    ' Accepted extensions fall through to the reading below; any other extension
                    ' ends the import.
                    Case ".xml", ".xlsx" ' si le fichier est bien un fichier XML ou Excel, alors on continue l'import
                    Case Else
                        MessageBox.Show("Ce type de fichier n'est pas pris en charge. Veuillez choisir un fichier .xml ou Excel .xlsx", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        Exit Sub
                End Select

                If extension = ".xlsx" Then
                    Dim workbook As XLWorkbook = New XLWorkbook(FileImportPath)
                    If Not workbook Is Nothing Then
                        Dim worksheet As IXLWorksheet
                        worksheet = Nothing
                        ' TryGetWorksheet leaves worksheet as Nothing when the sheet is absent,
                        ' and ImportDonneesDepuisExcel then returns Nothing, so a missing sheet
                        ' simply adds no table.
                        workbook.TryGetWorksheet("Clients", worksheet)
                        Dim dtClient As DataTable = ImportDonneesDepuisExcel(worksheet)
                        If Not dtClient Is Nothing Then dsImport.Tables.Add(dtClient)

                        worksheet = Nothing
                        workbook.TryGetWorksheet("Etudes", worksheet)
                        Dim dtEtude As DataTable = ImportDonneesDepuisExcel(worksheet)
                        If Not dtEtude Is Nothing Then dsImport.Tables.Add(dtEtude)

                        worksheet = Nothing
                        workbook.TryGetWorksheet("Rapports Etudes", worksheet)
                        Dim dtRapportEtude As DataTable = ImportDonneesDepuisExcel(worksheet)
                        If Not dtRapportEtude Is Nothing Then dsImport.Tables.Add(dtRapportEtude)

                        worksheet = Nothing
                        workbook.TryGetWorksheet("Carrieres Releves", worksheet)
                        Dim dtCarriereReleves As DataTable = ImportDonneesDepuisExcel(worksheet)
                        If Not dtCarriereReleves Is Nothing Then dsImport.Tables.Add(dtCarriereReleves)

                        worksheet = Nothing
                        workbook.TryGetWorksheet("Carrieres Periodes", worksheet)
                        Dim dtCarrierePeriodes As DataTable = ImportDonneesDepuisExcel(worksheet)
                        If Not dtCarrierePeriodes Is Nothing Then dsImport.Tables.Add(dtCarrierePeriodes)

                        worksheet = Nothing
                        workbook.TryGetWorksheet("Reponses", worksheet)
                        Dim dtReponses As DataTable = ImportDonneesDepuisExcel(worksheet)
                        If Not dtReponses Is Nothing Then dsImport.Tables.Add(dtReponses)
                    Else
                        MessageBox.Show("Ce fichier Excel n'a pas pu être lu correctement. Veuillez vérifier que le fichier que vous tentez d'importer est conforme et possède la même structure de données que les fichiers exportés.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    End If

                ElseIf extension = ".xml" Then

                    ' Returns Nothing on a read failure or when there is no Clients row, which the
                    ' message below reports.
                    dsImport = ImportDonneesDepuisXML()
                    If dsImport Is Nothing Then
                        MessageBox.Show("Ce fichier XML n'a pas pu être lu correctement. Veuillez vérifier que le fichier que vous tentez d'importer est conforme et possède la même structure de données que les fichiers exportés.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        Exit Sub
                    End If

                End If

                'on transfère les données à insérer dans le dataset MAJ dans des listes génériques
                Call ObtenirDonneesDepuisDataSet(dsImport)

                'on récupère le client au global
                Dim listeClients As ArrayList = Client.ListeClient(Nothing, Client.eChampsRecherche.Aucun, dsImport.Tables("Clients").Rows(0)("cl_nom").ToString(), dsImport.Tables("Clients").Rows(0)("cl_prenom").ToString(), Nothing, dsImport.Tables("Clients").Rows(0)("cl_codePostal").ToString(), False, Date.MinValue, Date.MinValue, "cl_dateNaissance", Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)

                ' The existing-client check looks up clients by the last name, first name and
                ' postal code of the first imported client row, then compares the birth date of
                ' the first match only.
                If Not listeClients Is Nothing AndAlso listeClients.Count > 0 Then
                    Dim clientGlobal As Client = listeClients.Item(0)

                    ' Yes deletes the matched client before the imported one is inserted, No keeps
                    ' both, and Cancel stops before anything is inserted.
                    If clientGlobal.DateNaissance = CDate(dsImport.Tables("Clients").Rows(0)("cl_dateNaissance")) Then
                        Dim answer As DialogResult = MessageBox.Show("Le fichier que vous allez importer contient un client déjà existant actuellement. Cliquez sur Oui pour remplacer ou Non pour insérer en tant que doublon.", "Import/Export - Dordabex", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                        If answer = DialogResult.Yes Then
                            'REMPLACER LE CLIENT EN SUPPRIMANT L'ANCIEN
                            clientGlobal.Delete()
                        ElseIf answer = DialogResult.No Then
                            'ON IMPORTE SANS REMPLACER L'ANCIEN
                        ElseIf answer = DialogResult.Cancel Then
                            Exit Sub
                        End If
                    End If
                End If

                ' After the loop this holds the code of the last inserted client, and every study
                ' and child row below is attached to it.
                Dim codeClient As String = String.Empty

                'on insère le client et récupère son code client
                For Each clientImport As Client In ListeClientImport
                    clientImport.Insert()
                    ' Code is read back after Insert and is what links the studies and child rows
                    ' to this client.
                    codeClient = clientImport.Code
                Next

                ' Inserts an additional empty study of type etudes, dated now, for the imported
                ' client before the imported studies.
                Dim nouvelleEtude As Etude = New Etude(codeClient, -1, DateTime.Now, String.Empty, String.Empty, String.Empty, False, False, 0, 0, String.Empty, Nothing, Etude.eTypeEtude.DORDABEX, "")
                nouvelleEtude.Insert()

                ' Holds the number of the study just inserted; the child rows of the current
                ' iteration are attached to it.
                Dim numEtude As Integer = -1

                ' Child rows grouped by the study number read from the file.
                Dim rapportsParEtude = ListeRapportsEtudeImport.ToLookup(Function(obj) obj.NumEtude)
                Dim relevesParEtude = ListeCarriereRelevesImport.ToLookup(Function(obj) obj.NumEtude)
                Dim periodesParEtude = ListeCarrierePeriodesImport.ToLookup(Function(obj) obj.NumEtude)
                Dim reponsesParEtude = ListeReponsesImport.ToLookup(Function(obj) obj.NumeroEtude)

                'on insère l'étude avec son client et récupère son numéro d'étude
                For Each etudeImport As Etude In ListeEtudesImport
                    etudeImport.CodeClient = codeClient
                    Dim numEtudeOrigine As Integer = etudeImport.Numero
                    etudeImport.Insert()
                    ' Numero is read back after Insert and becomes the study number for the child
                    ' rows inserted in this iteration.
                    numEtude = etudeImport.Numero

                    'Import des rapports étude liés
                    For Each rapportImport As EtudeRapport In rapportsParEtude(numEtudeOrigine)
                        rapportImport.CodeClient = codeClient
                        rapportImport.NumEtude = numEtude
                        rapportImport.Insert()
                    Next


                    'Import des carrieres releves
                    For Each releveImport As ReleveCarriere In relevesParEtude(numEtudeOrigine)
                        releveImport.CodeClient = codeClient
                        releveImport.NumEtude = numEtude
                        releveImport.InsertReleveCarriere(Nothing)
                    Next

                    'Import des carrieres periodes
                    For Each carrierePeriodes As CarrieresPeriodes In periodesParEtude(numEtudeOrigine)
                        carrierePeriodes.ClientID = codeClient
                        carrierePeriodes.NumEtude = numEtude
                        carrierePeriodes.InsertCarrieresPeriodes()
                    Next


                    'Import des réponses
                    For Each reponseImport As Reponse In reponsesParEtude(numEtudeOrigine)
                        reponseImport.CodeClient = codeClient

                        ' Answers read with study number -1 keep -1; all others are moved to the
                        ' new study number.
                        If reponseImport.NumeroEtude <> -1 Then
                            reponseImport.NumeroEtude = numEtude
                        End If

                        reponseImport.Insert()
                    Next

                Next

                'Import des réponses sans étude
                For Each reponseImport As Reponse In reponsesParEtude(-1)
                    reponseImport.CodeClient = codeClient
                    reponseImport.Insert()
                Next
            End If

            ' If no client was read, Item(0) throws and the generic error path runs instead of
            ' this message.
            MessageBox.Show("L'import du client " + ListeClientImport.Item(0).Nom + " " + ListeClientImport.Item(0).Prenom + " s'est déroulé correctement.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            ' Set only after the success message, so the property becomes True only once an import
            ' reaches this point.
            aImporte = True
        Catch ex As Exception
            LoggingManager.LogException("Une erreur s'est produite lors de l'import." & ex.Message, "ucImportExport.btImport_Click")
            MessageBox.Show("Une erreur s'est produite lors de l'import.", "Import/Export - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try

        Cursor.Current = Cursors.Default
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Converts each known table of the imported DataSet into its entity list, looking tables up by
    ''' the names the export writes: Clients, Etudes, Rapports Etudes, Carrieres Releves, Carrieres
    ''' Periodes and Reponses. A missing table leaves its list empty because each list is cleared
    ''' first.
    ''' </summary>
    Private Sub ObtenirDonneesDepuisDataSet(dsDonnees As DataSet)
        ' récupération des Clients 
        ListeClientImport.Clear()
        Dim dtClient As DataTable = dsDonnees.Tables("Clients")
        ' The converter returns a new list that replaces the cleared one.
        If Not dtClient Is Nothing Then ListeClientImport = ObtenirListeClientDepuisDataTable(dtClient)

        ' récupération des Etudes
        ListeEtudesImport.Clear()
        Dim dtEtude As DataTable = dsDonnees.Tables("Etudes")
        If Not dtEtude Is Nothing Then ListeEtudesImport = ObtenirListeEtudesDepuisDataTable(dtEtude)

        ' récupération des RapportsEtudes 
        ListeRapportsEtudeImport.Clear()
        Dim dtRapportsEtudes As DataTable = dsDonnees.Tables("Rapports Etudes")
        If Not dtRapportsEtudes Is Nothing Then ListeRapportsEtudeImport = ObtenirListeRapportEtudesDepuisDataTable(dtRapportsEtudes)

        ' récupération des ReleveCarriere 
        ListeCarriereRelevesImport.Clear()
        Dim dtCarriereRelevesEtudes As DataTable = dsDonnees.Tables("Carrieres Releves")
        If Not dtCarriereRelevesEtudes Is Nothing Then ListeCarriereRelevesImport = ObtenirListeReleveCarriereDepuisDataTable(dtCarriereRelevesEtudes)

        ' récupération des CarrierePeriodes 
        ListeCarrierePeriodesImport.Clear()
        Dim dtCarrierePeriodes As DataTable = dsDonnees.Tables("Carrieres Periodes")
        If Not dtCarrierePeriodes Is Nothing Then ListeCarrierePeriodesImport = ObtenirListePeriodesCarriereDepuisDataTable(dtCarrierePeriodes)

        ' récupération des Réponses 
        ListeReponsesImport.Clear()
        Dim dtReponses As DataTable = dsDonnees.Tables("Reponses")
        If Not dtReponses Is Nothing Then ListeReponsesImport = ObtenirListeReponsesDepuisDataTable(dtReponses)

    End Sub

#Region "Fonctions d'import DataTable - liste"

    ''' <summary>
    ''' Builds one Reponse per row. CStr and CBool throw on DBNull, so every column except the
    ''' creation date must hold a value; the exception reaches btImport_Click's handler.
    ''' </summary>
    Private Function ObtenirListeReponsesDepuisDataTable(dtReponses As DataTable) As List(Of Reponse)
        Dim listeReponses As New List(Of Reponse)
        Dim uneReponse As Reponse

        For Each dr As DataRow In dtReponses.Rows
            uneReponse = New Reponse()
            uneReponse.CodeQuestion = CStr(dr("rp_codeQuestion"))
            uneReponse.CodeClient = CStr(dr("rp_codeClient"))
            uneReponse.NumeroEtude = CInt(dr("rp_numeroEtude"))
            uneReponse.Libelle = CStr(dr("rp_reponse"))
            uneReponse.Commentaire = CStr(dr("rp_commentaire"))
            ' Rows from Excel hold text, and an empty cell gives an empty string that CDate cannot
            ' parse, so both DBNull and empty values are skipped.
            If Not IsDBNull(dr("rp_dateCreation")) AndAlso Not String.IsNullOrEmpty(CStr(dr("rp_dateCreation"))) Then
                uneReponse.DateCreation = CDate(dr("rp_dateCreation"))
            End If
            uneReponse.UtilisateurCreation = CStr(dr("rp_utilCreation"))
            uneReponse.ImprimeCommentaire = CBool(dr("rp_imprimeCommentaire"))

            listeReponses.Add(uneReponse)
        Next

        Return listeReponses
    End Function

    ''' <summary>
    ''' Builds one CarrieresPeriodes per row, resolving the regime from its stored code through
    ''' Regimes.ObtenirRegime. Dates may be DBNull or empty and a DBNull study number gives -1;
    ''' every other column must hold a value that CStr, CDbl or CInt accept.
    ''' </summary>
    Private Function ObtenirListePeriodesCarriereDepuisDataTable(dtCarrierePeriodes As DataTable) As List(Of CarrieresPeriodes)
        Dim listeCarrierePeriodes As New List(Of CarrieresPeriodes)
        Dim carrierePeriodes As CarrieresPeriodes

        For Each dr As DataRow In dtCarrierePeriodes.Rows
            carrierePeriodes = New CarrieresPeriodes()
            carrierePeriodes.ClientID = CStr(dr("cp_ClientID"))
            carrierePeriodes.LeRegime = Regimes.ObtenirRegime(CStr(dr("cp_Regime")))

            If Not IsDBNull(dr("cp_DateDebut")) AndAlso Not String.IsNullOrEmpty(CStr(dr("cp_DateDebut"))) Then
                carrierePeriodes.DateDebut = CDate(dr("cp_DateDebut"))
            End If

            If Not IsDBNull(dr("cp_DateFin")) AndAlso Not String.IsNullOrEmpty(CStr(dr("cp_DateFin"))) Then
                carrierePeriodes.DateFin = CDate(dr("cp_DateFin"))
            End If

            carrierePeriodes.Revenus = CDbl(dr("cp_Revenus"))
            carrierePeriodes.NbTrimestres = CInt(dr("cp_NbTrimestres"))
            carrierePeriodes.LibelleOption1 = CStr(dr("cp_LibelleOption1"))
            carrierePeriodes.TypeOption1 = CType(CInt(dr("cp_TypeOption1")), CarrieresPeriodes.eTypeOption)
            carrierePeriodes.ReponseOption1 = CStr(dr("cp_ReponseOption1"))
            carrierePeriodes.LibelleOption2 = CStr(dr("cp_LibelleOption2"))
            carrierePeriodes.TypeOption2 = CType(CInt(dr("cp_TypeOption2")), CarrieresPeriodes.eTypeOption)
            carrierePeriodes.ReponseOption2 = CStr(dr("cp_ReponseOption2"))
            carrierePeriodes.LibelleOption3 = CStr(dr("cp_LibelleOption3"))
            carrierePeriodes.TypeOption3 = CType(CInt(dr("cp_TypeOption3")), CarrieresPeriodes.eTypeOption)
            carrierePeriodes.ReponseOption3 = CStr(dr("cp_ReponseOption3"))
            carrierePeriodes.TrimCotises = CInt(dr("cp_TrimCotises"))
            carrierePeriodes.TrimAssimiles = CInt(dr("cp_TrimAssimiles"))
            carrierePeriodes.TrimEquivalents = CInt(dr("cp_TrimEquivalents"))

            If Not IsDBNull(dr("cp_NumEtude")) Then
                carrierePeriodes.NumEtude = (CInt(dr("cp_NumEtude")))
            Else
                carrierePeriodes.NumEtude = -1
            End If

            listeCarrierePeriodes.Add(carrierePeriodes)
        Next

        Return listeCarrierePeriodes
    End Function

    ''' <summary>
    ''' Builds one ReleveCarriere per row from year, regime code and client ID through the
    ''' constructor. Salaries and quarter counts must hold values, while the study number (DBNull
    ''' gives -1), the cadre status and the four points columns may be DBNull.
    ''' </summary>
    Private Function ObtenirListeReleveCarriereDepuisDataTable(dtCarriereReleves As DataTable) As List(Of ReleveCarriere)

        Dim listeReleveCarriere As New List(Of ReleveCarriere)
        Dim unReleve As ReleveCarriere

        For Each dr As DataRow In dtCarriereReleves.Rows
            unReleve = New ReleveCarriere(CInt(dr("cr_Annee")), CStr(dr("cr_Regime")), CStr(dr("cr_ClientID")), Nothing)
            unReleve.Salaire = CDbl(dr("cr_Salaire"))
            unReleve.SalaireRevalorise = CDbl(dr("cr_SalaireReval"))
            unReleve.TrimCotises = CInt(dr("cr_TrimCotises"))
            unReleve.TrimAssimiles = CInt(dr("cr_TrimAssimiles"))
            unReleve.TrimEquivalents = CInt(dr("cr_TrimEquivalents"))
            unReleve.TrimTotaux = CInt(dr("cr_TrimTotaux"))

            If Not IsDBNull(dr("cr_numEtude")) Then
                unReleve.NumEtude = (CInt(dr("cr_numEtude")))
            Else
                unReleve.NumEtude = -1
            End If

            If Not IsDBNull(dr("cr_StatutCadre")) Then unReleve.StatutCadre = CBool(dr("cr_StatutCadre"))
            If Not IsDBNull(dr("cr_PointsArrcoTA")) Then unReleve.PointsArrcoTA = CDbl(dr("cr_PointsArrcoTA"))
            If Not IsDBNull(dr("cr_PointsArrcoT2")) Then unReleve.PointsArrcoT2 = CDbl(dr("cr_PointsArrcoT2"))
            If Not IsDBNull(dr("cr_PointsAgircTB")) Then unReleve.PointsAgircTB = CDbl(dr("cr_PointsAgircTB"))
            If Not IsDBNull(dr("cr_PointsAgircTC")) Then unReleve.PointsAgircTC = CDbl(dr("cr_PointsAgircTC"))

            listeReleveCarriere.Add(unReleve)
        Next

        Return listeReleveCarriere
    End Function

    ''' <summary>
    ''' Builds one EtudeRapport per row; all seven columns must be non-null. NumEtude and CodeClient
    ''' read here are overwritten by btImport_Click before insertion.
    ''' </summary>
    Private Function ObtenirListeRapportEtudesDepuisDataTable(dtRapportEtudes As DataTable) As List(Of EtudeRapport)
        Dim listeRapportEtude As New List(Of EtudeRapport)
        Dim rapportEtude As EtudeRapport

        For Each dr As DataRow In dtRapportEtudes.Rows
            rapportEtude = New EtudeRapport
            rapportEtude.NumEtude = CInt(dr("ER_numEtude"))
            rapportEtude.CodeClient = CStr(dr("ER_codeClient"))
            rapportEtude.CodeFiche = CStr(dr("ER_codeFiche"))
            rapportEtude.TypeFiche = CInt(dr("ER_typeFiche"))
            rapportEtude.Rapport = CStr(dr("ER_rapport"))
            rapportEtude.Projet = CBool(dr("ER_projet"))
            rapportEtude.TypeRapport = CInt(dr("ER_TypeRapport"))

            listeRapportEtude.Add(rapportEtude)
        Next

        Return listeRapportEtude
    End Function

    ''' <summary>
    ''' Shared by the import and by the two list buttons, which pass the table returned by
    ''' Etude.SelectEtude for a single study. Only et_date may be DBNull or empty; the type column
    ''' is cast to Etude.eTypeEtude.
    ''' </summary>
    Private Function ObtenirListeEtudesDepuisDataTable(dtEtudes As DataTable) As List(Of Etude)
        Dim listeEtudesLues As New List(Of Etude)
        Dim uneEtude As Etude

        For Each dr As DataRow In dtEtudes.Rows
            uneEtude = New Etude
            uneEtude.CodeClient = CStr(dr("et_codeClient"))
            uneEtude.Numero = CInt(dr("et_numero"))
            If Not IsDBNull(dr("et_date")) AndAlso Not String.IsNullOrEmpty(CStr(dr("et_date"))) Then
                uneEtude.DateEtude = CDate(dr("et_date"))
            End If
            uneEtude.Commentaire = CStr(dr("et_commentaire"))
            uneEtude.Utilisateur = CStr(dr("et_utilisateur"))
            uneEtude.FichierRapport = CStr(dr("et_fichierRapport"))
            uneEtude.EnCours = CBool(dr("et_enCours"))
            uneEtude.Demarree = CBool(dr("et_demarree"))
            uneEtude.NumeroTranche = CInt(dr("et_numeroTranche"))
            uneEtude.NumeroSousTranche = CInt(dr("et_numeroSousTranche"))
            uneEtude.CodeSousTranche = CStr(dr("et_codeSousTranche"))
            uneEtude.typeEtude = CType(CInt(dr("et_typeEtude")), Etude.eTypeEtude)

            listeEtudesLues.Add(uneEtude)
        Next

        Return listeEtudesLues
    End Function

    ''' <summary>
    ''' Builds one Client per row. Most text columns must be non-null because CStr throws on DBNull;
    ''' the four date columns, the spouse and the social security number may be missing.
    ''' </summary>
    Private Function ObtenirListeClientDepuisDataTable(dtClient As DataTable) As List(Of Client)
        Dim listeClients As New List(Of Client)
        Dim unClient As Client
        For Each dr As DataRow In dtClient.Rows
            unClient = New Client()
            unClient.Code = CStr(dr("cl_code"))
            unClient.Adresse = CStr(dr("cl_adresse"))
            unClient.Adresse2 = CStr(dr("cl_adresse2"))
            unClient.Nom = CStr(dr("cl_nom"))
            unClient.Prenom = CStr(dr("cl_prenom"))
            unClient.Civilite = CStr(dr("cl_civilite"))
            unClient.Ville = CStr(dr("cl_ville"))
            unClient.CodePostal = CStr(dr("cl_codePostal"))
            unClient.LieuNaissance = CStr(dr("cl_lieuNaissance"))
            unClient.Telephone = CStr(dr("cl_telephone"))
            unClient.Portable = CStr(dr("cl_portable"))
            unClient.Fax = CStr(dr("cl_fax"))
            unClient.Pays = CStr(dr("cl_pays"))
            unClient.Email = CStr(dr("cl_email"))
            unClient.Web = CStr(dr("cl_web"))
            unClient.UtilisateurCreation = CStr(dr("cl_utilCreation"))

            If Not IsDBNull(dr("cl_dateModif")) AndAlso Not String.IsNullOrEmpty(CStr(dr("cl_dateModif"))) Then
                unClient.DateModification = CDate(dr("cl_dateModif"))
            End If

            If Not IsDBNull(dr("cl_dateDerniereEtude")) AndAlso Not String.IsNullOrEmpty(CStr(dr("cl_dateDerniereEtude"))) Then
                unClient.DateDerniereEtude = CDate(dr("cl_dateDerniereEtude"))
            End If

            unClient.Societe = CStr(dr("cl_societe"))

            If Not IsDBNull(dr("cl_dateCreationSociete")) AndAlso Not String.IsNullOrEmpty(CStr(dr("cl_dateCreationSociete"))) Then
                unClient.DateCreationSociete = CDate(dr("cl_dateCreationSociete"))
            End If

            If Not IsDBNull(dr("cl_dateNaissance")) AndAlso Not String.IsNullOrEmpty(CStr(dr("cl_dateNaissance"))) Then
                unClient.DateNaissance = CDate(dr("cl_dateNaissance"))
            End If

            unClient.Sexe = CBool(dr("cl_sexe"))

            If Not IsDBNull(dr("cl_conjoint")) AndAlso CStr(dr("cl_conjoint")) <> String.Empty Then
                ' The spouse is looked up by its code in the local database and the first result
                ' is used; a spouse that does not exist here is left unset.
                Dim conjoints As ArrayList = Client.ListeClient(CStr(dr("cl_conjoint")), Client.eChampsRecherche.Aucun, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)
                If Not conjoints Is Nothing AndAlso conjoints.Count > 0 Then unClient.Conjoint = CType(conjoints(0), Client)
            End If

            ' cas particuliers de la création des indexes : À NE PAS SUPPRIMER SINON ERREUR ON INSERT
            If Not IsDBNull(dr("cl_numeroSecu")) Then
                unClient.NumeroSecu = CStr(dr("cl_numeroSecu"))
            End If

            listeClients.Add(unClient)
        Next

        Return listeClients
    End Function

#End Region

#Region "Import Excel et XML"

    ''' <summary>
    ''' Backing fields for the four public lists; the setters are private so only this control
    ''' replaces the lists, although callers can still modify the lists they get.
    ''' </summary>
    Private _listeEtudesStr As New List(Of String)
    Private _listeEtudes As New List(Of Etude)
    Private _listeEtudesAExporterStr As New List(Of String)
    Private _listeEtudesAExporter As New List(Of Etude)
    Private _aImporte As Boolean = False

    ''' <summary>
    ''' Studies of the current client not yet chosen for export, shown through ListeEtudesStr.
    ''' </summary>
    Public Property ListeEtudes As List(Of Etude)
        Get
            Return _listeEtudes
        End Get
        Private Set(value As List(Of Etude))
            _listeEtudes = value
        End Set
    End Property

    Public Property ListeEtudesStr As List(Of String)
        Get
            Return _listeEtudesStr
        End Get
        Private Set(value As List(Of String))
            _listeEtudesStr = value
        End Set
    End Property

    ''' <summary>
    ''' Studies chosen for export; btExport_Click iterates this list for every kind of data it
    ''' writes.
    ''' </summary>
    Public Property ListeEtudesAExporter As List(Of Etude)
        Get
            Return _listeEtudesAExporter
        End Get
        Private Set(value As List(Of Etude))
            _listeEtudesAExporter = value
        End Set
    End Property

    Public Property ListeEtudesAExporterStr As List(Of String)
        Get
            Return _listeEtudesAExporterStr
        End Get
        Private Set(value As List(Of String))
            _listeEtudesAExporterStr = value
        End Set
    End Property

#Region "Import"

    ''' <summary>
    ''' Tells the host whether an import ran as far as its success message.
    ''' </summary>
    Public Property aImporte As Boolean
        Get
            Return _aImporte
        End Get
        Private Set(value As Boolean)
            _aImporte = value
        End Set
    End Property

    ''' <summary>
    ''' Turns a worksheet into a DataTable named after the sheet: the first row gives the column
    ''' names and every later row becomes one DataRow whose values are stored as text. Returns
    ''' Nothing for a missing sheet or on any error, for example when two header cells hold the same
    ''' text and Columns.Add throws.
    ''' </summary>
    Private Function ImportDonneesDepuisExcel(worksheet As IXLWorksheet) As DataTable
        Try
            If worksheet Is Nothing Then Return Nothing

            Dim dtDonnees As DataTable = New DataTable(worksheet.Name)
            Dim firstRow As Boolean = True

            For Each row As IXLRow In worksheet.Rows()
                If firstRow Then
                    For Each cell As IXLCell In row.Cells()
                        ' These are plain string columns, so every value read later is text that
                        ' the converters must parse.
                        dtDonnees.Columns.Add(cell.Value.ToString())
                    Next
                    firstRow = False
                Else
                    ' The new row starts empty; any column not written below keeps DBNull.
                    dtDonnees.Rows.Add()

                    Dim nbCol As Integer = 0
                    If Not row Is Nothing Then
                        ' FirstCellUsed is Nothing for a blank row, which is then kept with every
                        ' column DBNull.
                        Dim firstCell As IXLCell = row.FirstCellUsed()
                        If Not firstCell Is Nothing Then
                            nbCol = firstCell.Address.ColumnNumber - 1
                            For Each cell As IXLCell In row.Cells(firstCell.Address.ColumnNumber, row.LastCellUsed().Address.ColumnNumber)
                                dtDonnees.Rows(dtDonnees.Rows.Count() - 1)(nbCol) = cell.Value.ToString()
                                nbCol = nbCol + 1
                            Next
                        End If
                    End If
                End If
            Next

            Return dtDonnees
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucImportExport.ImportDonneesDepuisExcel", LoggingManager.eTypeLogApplication.Defaut)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads FileImportPath as XML into a new DataSet, using the embedded schema or inferring one.
    ''' Any read error is logged and gives Nothing, as does a file without a non-empty Clients
    ''' table, so the caller can rely on Clients having at least one row.
    ''' </summary>
    Private Function ImportDonneesDepuisXML() As DataSet
        Try
            Dim dsImport As DataSet = New DataSet
            Dim parametresLecture As New System.Xml.XmlReaderSettings()
            ' Prohibit makes the reader throw when the document contains a DTD, and a Nothing
            ' resolver stops it from fetching external resources.
            parametresLecture.DtdProcessing = System.Xml.DtdProcessing.Prohibit
            parametresLecture.XmlResolver = Nothing
            Using lecteur As System.Xml.XmlReader = System.Xml.XmlReader.Create(FileImportPath, parametresLecture)
                dsImport.ReadXml(lecteur, XmlReadMode.Auto)
            End Using

            If dsImport.Tables("Clients") Is Nothing Then
                Return Nothing
            ElseIf dsImport.Tables("Clients").Rows.Count = 0 Then
                Return Nothing
            End If

            Return dsImport
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucImportExport.ImportDonneesDepuisXML", LoggingManager.eTypeLogApplication.Defaut)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the Access database file into PathUserData as a numbered .dbo backup before an
    ''' import, keeping up to five copies. Other database types get no backup. Errors are logged and
    ''' swallowed, so the import continues without a backup.
    ''' </summary>
    Private Sub SauvegardeBaseDeDonnees()
        Try
            If DorvoTor.ObjFichierConfig.BDPilote = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then
                Dim cheminBDFichierSource As String = String.Empty
                Dim cheminBDFichierDestinationMaj As String = String.Empty

                Dim nomFichierBase = DorvoTor.ObjFichierConfig.BDNomBase

                ' The source is the base file inside the configured server folder; the destination
                ' is built by appending to PathUserData directly, so PathUserData is expected to
                ' end with a separator.
                cheminBDFichierSource = DorvoTor.ObjFichierConfig.BDServeur & Path.DirectorySeparatorChar & nomFichierBase
                cheminBDFichierDestinationMaj = DorvoTor.PathUserData + nomFichierBase

                ' Every .dbo file in the folder is counted, whatever its base name.
                Dim tab As String() = Directory.GetFiles(DorvoTor.PathUserData)
                Dim countFichier As Integer = 0

                For Each item As String In tab
                    ' récupération de l'extension du fichier à lire
                    Dim extension = System.IO.Path.GetExtension(item)
                    If extension = ".dbo" Then countFichier += 1
                Next

                ' With exactly five backups, copy 1 (the oldest) is deleted, then 2 becomes 1, 3
                ' becomes 2, 4 becomes 3 and 5 becomes 4, counting up so that no move lands on a
                ' file not yet shifted.
                If countFichier = 5 Then
                    For i = 1 To 5
                        If i = 1 Then
                            System.IO.File.Delete(DorvoTor.PathUserData + Path.GetFileNameWithoutExtension(cheminBDFichierDestinationMaj) & i.ToString & ".dbo")
                        Else
                            System.IO.File.Move(DorvoTor.PathUserData + Path.GetFileNameWithoutExtension(cheminBDFichierDestinationMaj) & i.ToString & ".dbo", DorvoTor.PathUserData + Path.GetFileNameWithoutExtension(cheminBDFichierDestinationMaj) & (i - 1).ToString & ".dbo")
                        End If
                    Next
                End If

                ' Worked example: with 3 copies the new file is <base>4.dbo; after rotating 5
                ' copies it is <base>5.dbo, so number 5 always holds the newest.
                If countFichier < 5 Then
                    cheminBDFichierDestinationMaj = DorvoTor.PathUserData + Path.GetFileNameWithoutExtension(cheminBDFichierDestinationMaj) & (countFichier + 1).ToString & ".dbo"
                Else
                    cheminBDFichierDestinationMaj = DorvoTor.PathUserData + Path.GetFileNameWithoutExtension(cheminBDFichierDestinationMaj) & 5.ToString & ".dbo"
                End If

                ' Copie de sauvegarde de la base avant l'import
                If File.Exists(cheminBDFichierSource) Then
                    ' File.Copy without overwrite throws if the destination already exists; the
                    ' Catch then logs it and no backup is made.
                    File.Copy(cheminBDFichierSource, cheminBDFichierDestinationMaj)
                End If

            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucImportExport.SauvegardeBaseDeDonnees", LoggingManager.eTypeLogApplication.Defaut)
        End Try
    End Sub

#End Region


#End Region

#End Region

End Class
