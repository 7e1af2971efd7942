Imports ZendaTro
Imports ZendaTro.Welvovo

''' <summary>
''' Copies one client study into a new study with a name the user enters, together with the study's
''' manual career statements, career periods and questionnaire answers. The host first passes the
''' client with ObtenirClientEnCours, then calls InitNomClient and ChargeEtudes, which fill the
''' labels and load into uneEtude the study to copy. The button handler reads the study and its
''' child data as DataSets, turns each table into entity lists through the private
''' Obtenir…DepuisDataTable functions, inserts the study first and then points every child record to
''' the new study number before inserting it. aDuplique tells the caller, after the dialog closes,
''' whether a copy was made.
''' </summary>
Public Class ucDuplicationDossier

    ''' <summary>
    ''' Set only by ObtenirClientEnCours; ChargeEtudes and the click handler read its Code and Bdd,
    ''' so it must be set before either of them runs.
    ''' </summary>
    Private ClientEnCours As Client
    ''' <summary>
    ''' Starts as an empty Etude, so if ChargeEtudes found no study, the click handler works with
    ''' this default object's Numero.
    ''' </summary>
    Private _uneEtude As New Etude
    Property uneEtude As Etude
        Get
            Return _uneEtude
        End Get
        Private Set(value As Etude)
            _uneEtude = value
        End Set
    End Property

    ''' <summary>
    ''' Stays False unless the whole copy completes; the handler sets it just before closing the
    ''' parent form, so the caller can read it after the dialog returns.
    ''' </summary>
    Private _aDuplique As Boolean = False
    Property aDuplique As Boolean
        Get
            Return _aDuplique
        End Get
        Private Set(value As Boolean)
            _aDuplique = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the client and updates no label, so InitNomClient must follow to show the name.
    ''' </summary>
    Sub ObtenirClientEnCours(ByVal unClient As Client)
        ClientEnCours = unClient
    End Sub

    ''' <summary>
    ''' Leaves the designer's "no client selected" text when no client is set or the client's name
    ''' is empty.
    ''' </summary>
    Sub InitNomClient()
        If Not ClientEnCours Is Nothing AndAlso ClientEnCours.Nom <> String.Empty Then
            lblNomClient.Text = "> Client sélectionné : " & ClientEnCours.Nom
        End If
    End Sub

    Sub ChargeEtudes(ByVal numEtude As Integer)

        ' Asks for the given study number, of type ETUDE, for the current client; only the first
        ' returned item is kept.
        Dim listeEtudes As ArrayList = Etude.ListeEtude(ClientEnCours.Code, numEtude, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)
        If Not listeEtudes Is Nothing AndAlso listeEtudes.Count > 0 Then
            uneEtude = listeEtudes.Item(0)
            ' For example, study 12 labelled Retraite shows "> Etude sélectionnée : 12-", then the
            ' date text, then "-Retraite".
            lblEtudesSelectionnees.Text = "> Etude sélectionnée : " & uneEtude.Numero.ToString & "-" & uneEtude.DateEtude & "-" & uneEtude.Libelle
        End If
    End Sub

    Private Sub btDupliquer_Click(sender As Object, e As EventArgs) Handles btDupliquer.Click
        Try
            ' The wait cursor followed by DoEvents lets the cursor repaint before the database
            ' work blocks the UI thread.
            Cursor.Current = Cursors.WaitCursor
            Application.DoEvents()

            ' Only an empty name is refused; a name made only of spaces passes and becomes the new
            ' study's label.
            If String.IsNullOrEmpty(txtNomEtudeDupliquer.Text) Then
                MessageBox.Show("Veuillez donner un nom à votre étude.", "Duplication d'étude - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Number of the study being copied; all four reads below filter on it together with
            ' the client code.
            Dim numeroEtudeAImporter As Integer = uneEtude.Numero

            Dim dtEtudeAImporter As DataSet = Etude.SelectEtude(ClientEnCours.Code, numeroEtudeAImporter, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)

            ' SelectRelevesCarrieres returns one regime at a time, so the manual career statements
            ' of every regime are merged into a single table.
            Dim dtReleveCarrieresAImporter As New DataSet
            Dim listeRegimes As ArrayList = Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
            For Each unRegime As Regimes In listeRegimes
                Dim dataSet As DataSet = ReleveCarriere.SelectRelevesCarrieres(ClientEnCours.Code, unRegime.Code, -1, -1, -1, -1, -1, ClientEnCours.Bdd, -1, numeroEtudeAImporter, ReleveCarriere.eTypeCarriere.LesDeux)
                If Not dtReleveCarrieresAImporter Is Nothing Then
                    ' The first regime's empty schema clone creates the merged table, and
                    ' ImportRow then copies the values of each regime's rows into it. For example,
                    ' regimes returning 2, 0 and 5 rows give one table of 7 rows.
                    If dtReleveCarrieresAImporter.Tables.Count = 0 Then
                        dtReleveCarrieresAImporter.Tables.Add(dataSet.Tables(0).Clone)
                    End If
                    If dataSet.Tables(0).Rows.Count > 0 Then
                        For Each unRow As DataRow In dataSet.Tables(0).Rows
                            dtReleveCarrieresAImporter.Tables(0).ImportRow(unRow)
                        Next
                    End If
                End If
            Next

            ' Same merge for career periods, reusing the regime list so that both loops cover the
            ' same regimes.
            Dim dtCarrierePeriodesAImporter As New DataSet
            For Each unRegime As Regimes In listeRegimes
                Dim dataSet As DataSet = CarrieresPeriodes.SelectCarrieresPeriodes(ClientEnCours.Code, unRegime, -1, -1, Nothing, numeroEtudeAImporter)
                If dtCarrierePeriodesAImporter IsNot Nothing Then
                    If dtCarrierePeriodesAImporter.Tables.Count = 0 Then
                        dtCarrierePeriodesAImporter.Tables.Add(dataSet.Tables(0).Clone)
                    End If
                    If dataSet.Tables(0).Rows.Count > 0 Then
                        For Each unRow As DataRow In dataSet.Tables(0).Rows
                            dtCarrierePeriodesAImporter.Tables(0).ImportRow(unRow)
                        Next
                    End If
                End If
            Next

            ' The answers come back from a single query for the client and study, so no per-regime
            ' merge is needed.
            Dim dtReponsesAImporter As DataSet = Reponse.SelectReponse(Nothing, ClientEnCours.Code, numeroEtudeAImporter, Nothing, Nothing, False, Nothing, False, False)

            Dim listeEtude As New List(Of Etude)
            Dim listeCarrierePeriode As New List(Of CarrieresPeriodes)
            Dim listeCarriereReleve As New List(Of ReleveCarriere)
            Dim listeReponses As New List(Of Reponse)
            ' Each table is converted only when present; otherwise its list stays empty and the
            ' matching insert loop below does nothing.
            If Not dtEtudeAImporter.Tables Is Nothing AndAlso dtEtudeAImporter.Tables.Count > 0 Then
                listeEtude = ObtenirListeEtudesDepuisDataTable(dtEtudeAImporter.Tables(0))
            End If
            If Not dtReleveCarrieresAImporter.Tables Is Nothing AndAlso dtReleveCarrieresAImporter.Tables.Count > 0 Then
                listeCarriereReleve = ObtenirListeReleveCarriereDepuisDataTable(dtReleveCarrieresAImporter.Tables(0))
            End If
            If Not dtCarrierePeriodesAImporter.Tables Is Nothing AndAlso dtCarrierePeriodesAImporter.Tables.Count > 0 Then
                listeCarrierePeriode = ObtenirListePeriodesCarriereDepuisDataTable(dtCarrierePeriodesAImporter.Tables(0))
            End If
            If Not dtReponsesAImporter.Tables Is Nothing AndAlso dtReponsesAImporter.Tables.Count > 0 Then
                listeReponses = ObtenirListeReponsesDepuisDataTable(dtReponsesAImporter.Tables(0))
            End If

            ' Stays -1 until a study row is inserted; every child record below takes this number,
            ' which is why the study must be inserted before them.
            Dim numeroNouvelleEtude As Integer = -1
            For Each uneEtudeAImporter As Etude In listeEtude
                ' Only the label changes; the other copied fields, including the source Numero,
                ' are kept as read.
                uneEtudeAImporter.Libelle = txtNomEtudeDupliquer.Text

                ' A return of 1 counts as success, and Numero read after Insert is taken as the
                ' new study's number. Any other value is logged and shown, and the handler returns
                ' with aDuplique still False.
                If (uneEtudeAImporter.Insert = 1) Then
                    numeroNouvelleEtude = uneEtudeAImporter.Numero
                Else
                    Dim LibelleErreur As String = "Une erreur est survenue lors de la duplication de l'étude : " & uneEtudeAImporter.Numero
                    Core.LoggingManager.LogException(LibelleErreur, "ucDuplicationDossier.btDupliquer_Click")
                    MessageBox.Show(LibelleErreur, "Duplication d'étude - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Exit Sub
                End If
            Next

            ' Each statement is pointed to the new study before insertion; an exception from any
            ' insert stops the copy in the Catch block.
            For Each uneRelevecarriere As ReleveCarriere In listeCarriereReleve
                uneRelevecarriere.NumEtude = numeroNouvelleEtude
                uneRelevecarriere.InsertReleveCarriere(Nothing)
            Next

            ' Periods and then answers follow the same pattern: the study number read from the
            ' source row is overwritten, then the record is inserted.
            For Each uneCarrierePeriode As CarrieresPeriodes In listeCarrierePeriode
                uneCarrierePeriode.NumEtude = numeroNouvelleEtude
                uneCarrierePeriode.InsertCarrieresPeriodes()
            Next

            For Each uneReponse As Reponse In listeReponses
                uneReponse.NumeroEtude = numeroNouvelleEtude
                uneReponse.Insert()
            Next

            MessageBox.Show("L'étude a été correctement dupliquée. La duplication porte le nom : " & txtNomEtudeDupliquer.Text, "Duplication d'étude - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

            ' Reached only after every insert loop has finished; Parent must be a
            ' frmDuplicationDossier for the cast that closes the dialog.
            aDuplique = True
            DirectCast(Parent, frmDuplicationDossier).Close()

        Catch ex As Exception
            ' Any exception from reading, converting or inserting is logged and shown; aDuplique
            ' keeps its previous value and the dialog stays open.
            Core.LoggingManager.LogException(ex, "ucDuplicationDossier.btDupliquer_Click", Nothing)
            MessageBox.Show("Une erreur est survenue lors de la duplication de l'étude : " & ex.Message, "Duplication d'étude - Dordabex", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
        ' Restores the normal cursor after both the success path and the exception path.
        Cursor.Current = Cursors.Default
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Builds one Reponse per row, copying each rp_ column only when it is not DBNull, so absent
    ''' values keep the Reponse defaults. On any error it logs and rethrows instead of returning a
    ''' partial list.
    ''' </summary>
    Private Function ObtenirListeReponsesDepuisDataTable(ByVal dtReponses As DataTable) As List(Of Reponse)
        Try

            Dim listeReponses As New List(Of Reponse)

            For Each unRow As DataRow In dtReponses.Rows
                Dim uneReponse As New Reponse

                If Not IsDBNull(unRow.Item("rp_codeQuestion")) Then
                    uneReponse.CodeQuestion = unRow.Item("rp_codeQuestion")
                End If

                If Not IsDBNull(unRow.Item("rp_codeClient")) Then
                    uneReponse.CodeClient = unRow.Item("rp_codeClient")
                End If

                If Not IsDBNull(unRow.Item("rp_numeroEtude")) Then
                    uneReponse.NumeroEtude = unRow.Item("rp_numeroEtude")
                End If

                If Not IsDBNull(unRow.Item("rp_reponse")) Then
                    uneReponse.Libelle = unRow.Item("rp_reponse")
                End If

                If Not IsDBNull(unRow.Item("rp_commentaire")) Then
                    uneReponse.Commentaire = unRow.Item("rp_commentaire")
                End If

                ' The creation date is skipped when its text is empty as well as when it is
                ' DBNull.
                If Not IsDBNull(unRow.Item("rp_dateCreation")) AndAlso Not String.IsNullOrEmpty(unRow.Item("rp_dateCreation")) Then
                    uneReponse.DateCreation = unRow.Item("rp_dateCreation")
                End If

                If Not IsDBNull(unRow.Item("rp_utilCreation")) Then
                    uneReponse.UtilisateurCreation = unRow.Item("rp_utilCreation")
                End If

                If Not IsDBNull(unRow.Item("rp_imprimeCommentaire")) Then
                    uneReponse.ImprimeCommentaire = unRow.Item("rp_imprimeCommentaire")
                End If

                listeReponses.Add(uneReponse)
            Next

            Return listeReponses
        Catch ex As Exception
            Core.LoggingManager.LogException(ex, "ucDuplicationDossier.ObtenirListeEtudesDepuisDataTable", Nothing)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds one CarrieresPeriodes per row. Only the two dates are checked for DBNull and empty
    ''' text; every other column is assigned as read.
    ''' </summary>
    Private Function ObtenirListePeriodesCarriereDepuisDataTable(ByVal dtCarrierePeriodes As DataTable) As List(Of CarrieresPeriodes)
        Dim listeCarrierePeriodes As New List(Of CarrieresPeriodes)
        For Each unRow As DataRow In dtCarrierePeriodes.Rows
            Dim uneCarrierePeriode As New CarrieresPeriodes
            uneCarrierePeriode.ClientID = unRow.Item("cp_ClientID")
            ' The regime code stored in the row is turned back into a Regimes object through
            ' Regimes.ObtenirRegime.
            uneCarrierePeriode.LeRegime = Regimes.ObtenirRegime(unRow.Item("cp_Regime"))
            If Not IsDBNull(unRow.Item("cp_DateDebut")) AndAlso Not String.IsNullOrEmpty(unRow.Item("cp_DateDebut")) Then
                uneCarrierePeriode.DateDebut = unRow.Item("cp_DateDebut")
            End If
            If Not IsDBNull(unRow.Item("cp_DateFin")) AndAlso Not String.IsNullOrEmpty(unRow.Item("cp_DateFin")) Then
                uneCarrierePeriode.DateFin = unRow.Item("cp_DateFin")
            End If
            uneCarrierePeriode.Revenus = unRow.Item("cp_Revenus")
            uneCarrierePeriode.NbTrimestres = unRow.Item("cp_NbTrimestres")
            uneCarrierePeriode.LibelleOption1 = unRow.Item("cp_LibelleOption1")
            uneCarrierePeriode.TypeOption1 = unRow.Item("cp_TypeOption1")
            uneCarrierePeriode.ReponseOption1 = unRow.Item("cp_ReponseOption1")
            uneCarrierePeriode.LibelleOption2 = unRow.Item("cp_LibelleOption2")
            uneCarrierePeriode.TypeOption2 = unRow.Item("cp_TypeOption2")
            uneCarrierePeriode.ReponseOption2 = unRow.Item("cp_ReponseOption2")
            uneCarrierePeriode.LibelleOption3 = unRow.Item("cp_LibelleOption3")
            uneCarrierePeriode.TypeOption3 = unRow.Item("cp_TypeOption3")
            uneCarrierePeriode.ReponseOption3 = unRow.Item("cp_ReponseOption3")
            uneCarrierePeriode.TrimCotises = unRow.Item("cp_TrimCotises")
            uneCarrierePeriode.TrimAssimiles = unRow.Item("cp_TrimAssimiles")
            uneCarrierePeriode.TrimEquivalents = unRow.Item("cp_TrimEquivalents")
            ' Keeps the source study number for now; the click handler overwrites it before the
            ' insert.
            uneCarrierePeriode.NumEtude = unRow.Item("cp_NumEtude")
            listeCarrierePeriodes.Add(uneCarrierePeriode)
        Next

        Return listeCarrierePeriodes
    End Function

    ''' <summary>
    ''' Builds one ReleveCarriere per row, passing year, regime and client ID to the constructor;
    ''' the executive status and the four point columns are optional and copied only when not
    ''' DBNull.
    ''' </summary>
    Private Function ObtenirListeReleveCarriereDepuisDataTable(ByVal dtCarriereReleves As DataTable) As List(Of ReleveCarriere)
        Dim listeReleveCarriere As New List(Of ReleveCarriere)
        For Each unRow As DataRow In dtCarriereReleves.Rows
            Dim uneReleveCarriere As New ReleveCarriere(unRow.Item("cr_Annee"), unRow.Item("cr_Regime"), unRow.Item("cr_ClientID"), Nothing)
            uneReleveCarriere.Salaire = unRow.Item("cr_Salaire")
            uneReleveCarriere.SalaireRevalorise = unRow.Item("cr_SalaireReval")
            uneReleveCarriere.TrimCotises = unRow.Item("cr_TrimCotises")
            uneReleveCarriere.TrimAssimiles = unRow.Item("cr_TrimAssimiles")
            uneReleveCarriere.TrimEquivalents = unRow.Item("cr_TrimEquivalents")
            uneReleveCarriere.TrimTotaux = unRow.Item("cr_TrimTotaux")
            ' Overwritten with the new study number by the click handler before insertion.
            uneReleveCarriere.NumEtude = unRow.Item("cr_numEtude")
            If Not IsDBNull(unRow.Item("cr_StatutCadre")) Then uneReleveCarriere.StatutCadre = unRow.Item("cr_StatutCadre")
            If Not IsDBNull(unRow.Item("cr_PointsArrcoTA")) Then uneReleveCarriere.PointsArrcoTA = unRow.Item("cr_PointsArrcoTA")
            If Not IsDBNull(unRow.Item("cr_PointsArrcoT2")) Then uneReleveCarriere.PointsArrcoT2 = unRow.Item("cr_PointsArrcoT2")
            If Not IsDBNull(unRow.Item("cr_PointsAgircTB")) Then uneReleveCarriere.PointsAgircTB = unRow.Item("cr_PointsAgircTB")
            If Not IsDBNull(unRow.Item("cr_PointsAgircTC")) Then uneReleveCarriere.PointsAgircTC = unRow.Item("cr_PointsAgircTC")
            listeReleveCarriere.Add(uneReleveCarriere)
        Next

        Return listeReleveCarriere
    End Function

    ''' <summary>
    ''' Maps each et_ row to an Etude and keeps the source et_numero; the click handler changes only
    ''' the label before Insert. On any error it logs and returns Nothing.
    ''' </summary>
    Private Function ObtenirListeEtudesDepuisDataTable(ByVal dtEtudes As DataTable) As List(Of Etude)
        Try

            Dim listeEtudes As New List(Of Etude)

            For Each unRow As DataRow In dtEtudes.Rows
                Dim uneEtude As New Etude
                uneEtude.CodeClient = unRow.Item("et_codeClient")
                uneEtude.Numero = unRow("et_numero")
                ' The date is skipped when it is DBNull or empty text, so the Etude keeps its
                ' default date.
                If Not IsDBNull(unRow.Item("et_date")) AndAlso Not String.IsNullOrEmpty(unRow.Item("et_date")) Then
                    uneEtude.DateEtude = unRow.Item("et_date")
                End If
                If Not IsDBNull(unRow.Item("et_commentaire")) Then
                    uneEtude.Commentaire = unRow.Item("et_commentaire")
                End If
                If Not IsDBNull(unRow.Item("et_utilisateur")) Then
                    uneEtude.Utilisateur = unRow.Item("et_utilisateur")
                End If
                If Not IsDBNull(unRow.Item("et_fichierRapport")) Then
                    uneEtude.FichierRapport = unRow.Item("et_fichierRapport")
                End If
                If Not IsDBNull(unRow.Item("et_enCours")) Then
                    uneEtude.EnCours = unRow.Item("et_enCours")
                End If
                If Not IsDBNull(unRow.Item("et_demarree")) Then
                    uneEtude.Demarree = unRow.Item("et_demarree")
                End If
                If Not IsDBNull(unRow.Item("et_numeroTranche")) Then
                    uneEtude.NumeroTranche = unRow.Item("et_numeroTranche")
                End If
                If Not IsDBNull(unRow.Item("et_numeroSousTranche")) Then
                    uneEtude.NumeroSousTranche = unRow.Item("et_numeroSousTranche")
                End If
                If Not IsDBNull(unRow.Item("et_codeSousTranche")) Then
                    uneEtude.CodeSousTranche = unRow.Item("et_codeSousTranche")
                End If
                If Not IsDBNull(unRow.Item("et_typeEtude")) Then
                    uneEtude.typeEtude = unRow.Item("et_typeEtude")
                End If
                listeEtudes.Add(uneEtude)
            Next

            Return listeEtudes
        Catch ex As Exception
            Core.LoggingManager.LogException(ex, "ucDuplicationDossier.ObtenirListeEtudesDepuisDataTable", Nothing)
            Return Nothing
        End Try

    End Function

End Class
