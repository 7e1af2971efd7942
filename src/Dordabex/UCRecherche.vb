Imports ZendaTro
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Grouping
Imports ZendaTro.Welvovo
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs
Imports System.ComponentModel
''' <summary>
''' Lets advisors search clients and browse each client's studies as nested rows of a Syncfusion
''' grouping grid, and act on either level. charge attaches the grid events, runs a search and
''' configures the grid. FillDatas builds dsResult from a filtered client query plus the studies of
''' every client, each labelled by DonneNomLogiciel, linked by cl_code and et_codeClient so studies
''' show as a nested "Etudes" table. Opening a client goes through SelectionClient, which saves the
''' running study and flushes the calculator's cached data before switching ClientEnCours and
''' navigating the main window. The Actions combo on study rows dispatches to rename, duplicate or
''' delete; renaming enables child editing and relies on the lost-focus handler to save the label
''' and lock editing again.
''' </summary>
Public Class UCRecherche
    ''' <summary>
    ''' Set True by RenommerEtude; the lost-focus handler saves the editor text as a study label
    ''' only while this is True.
    ''' </summary>
    Private isLibelleEtudeModifie As Boolean = False
    ''' <summary>
    ''' Code of the client last chosen through SelectionClient or the delete button; SelectionClient
    ''' compares it with ClientEnCours.Code to decide whether to warn about a running study.
    ''' </summary>
    Private _codeClientSelectionne As String

    ''' <summary>
    ''' Study number recorded by RenommerEtude for the row being renamed; the lost-focus handler
    ''' reloads the study by this number. It stays -1 until a rename records one.
    ''' </summary>
    Private numEtudeSelectionnee As Integer = -1
    ''' <summary>
    ''' Study chosen by a double-click on a study row; SelectionClient makes it current once the
    ''' switch is confirmed and the running study has been saved.
    ''' </summary>
    Private _etudeSelectionnee As Etude = Nothing
    ''' <summary>
    ''' Client table returned by Client.SelectClient, with every client's study rows merged in and
    ''' the Clients_To_Etudes relation added; bound to the grid. FillDatas replaces it on every
    ''' reload.
    ''' </summary>
    Private dsResult As DataSet

    ''' <summary>
    ''' Overwritten by each DonneNomLogiciel call with the report list of one client, and read only
    ''' inside that call.
    ''' </summary>
    Private dtRapports As DataSet

    ''' <summary>
    ''' Handlers attached here with AddHandler, unlike the Handles clauses elsewhere, are live only
    ''' once charge has run.
    ''' </summary>
    Public Overloads Sub charge(ByVal ecranPrecedent As String)
        AddHandler gridClients.QueryCellStyleInfo, AddressOf gridClients_QueryCellStyleInfo
        AddHandler Me.gridClients.TableControlResizingColumns, AddressOf gridClients_TableControlResizingColumns
        AddHandler Me.gridClients.TableControlResizingRows, AddressOf gridClients_TableControlResizingRows

        ' Modify and Delete stay disabled until a cell click enables them in
        ' gridClients_TableControlCellClick.
        bModifierClient.Enabled = False
        bSupprimerClient.Enabled = False

        ' Fills dsResult with the current filter values; FillAndInitDatagrid below calls FillDatas
        ' again before applying the column layout.
        Me.btnRechercher_Click(Nothing, Nothing)
        Me.txtCodePostal.mask = "99999"

        ' Column settings address the "Clients" table and Relations(0), so they are applied only
        ' after FillDatas has bound data with the relation.
        Me.FillAndInitDatagrid()

        ' The calculator reloads its data only when a previous screen name is passed; an empty or
        ' Nothing name skips it.
        If Not String.IsNullOrEmpty(ecranPrecedent) Then
            communs.monCalculateur.ChargeDonnees()
        End If
    End Sub

#Region "Selection Client"
    ''' <summary>
    ''' Switches the application to a client. When a started study belongs to another loaded client,
    ''' the user must confirm first. On confirmation or no conflict, it saves the running study,
    ''' writes back and clears the calculator's cached answers and career periods, then either
    ''' clears ClientEnCours and opens the creation screen (Nouveau) or reloads the client by code
    ''' and opens its identity screen. Declining changes nothing except _codeClientSelectionne.
    ''' </summary>
    Private Sub SelectionClient(ByVal CodeClient As String,
                                ByVal Nouveau As Boolean)
        Try
            _codeClientSelectionne = CodeClient
            Dim bok As Boolean = False

            ' Example: ClientEnCours.Code "A1" with EtudeDemarree True; choosing "B2" prompts,
            ' choosing "A1" sets bok directly. A new client passes code "", which differs from any
            ' loaded code, so creating one during a started study also prompts.
            If ClientEnCours IsNot Nothing AndAlso _
               EtudeDemarree AndAlso Not _codeClientSelectionne = ClientEnCours.Code Then
                bok = (MessageBoxONYX("Un autre client est déja en cours d'étude, êtes vous sur de vouloir interrompre l'étude en cours ?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes)
            Else
                bok = True
            End If

            If bok Then
                ' Saved before ClientEnCours is replaced, so the study is stored under the client
                ' it belongs to.
                If EtudeDemarree Then
                    Lecteur.sauveEtudeEncours(False)
                End If
                ' Cached answers are written back and then cleared, so the next client does not
                ' inherit them.
                If monCalculateur IsNot Nothing AndAlso monCalculateur.ReponsesAuxQuestions IsNot Nothing Then
                    Reponse.mettreAjour(monCalculateur.ReponsesAuxQuestions, -2, Nothing)
                    monCalculateur.ReponsesAuxQuestions = Nothing
                End If
                ' Career periods are stored under ClientEnCours.Code and EtudeCourante.Numero, so
                ' this must run before ClientEnCours is reassigned below.
                If monCalculateur IsNot Nothing AndAlso monCalculateur.htCarrieres IsNot Nothing AndAlso ClientEnCours IsNot Nothing AndAlso EtudeCourante IsNot Nothing Then
                    CarrieresPeriodes.mettreAJour(monCalculateur.htCarrieres, ClientEnCours.Code, EtudeCourante.Numero)
                    monCalculateur.htCarrieres = Nothing
                End If

                If _etudeSelectionnee IsNot Nothing Then
                    communs.EtudeCourante = _etudeSelectionnee
                End If

                If Nouveau Then
                    ClientEnCours = Nothing
                    FenetrePrincipale.Menu_Click(FenetrePrincipale.lblcreationclient, Nothing)
                Else
                    ' The client is reloaded in full by its code; indexing (0) raises on an empty
                    ' result, and the Catch below reports it.
                    ClientEnCours = CType(Client.ListeClient(_codeClientSelectionne, -1, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)(0), Client)
                    FenetrePrincipale.Menu_Click(FenetrePrincipale.lblSignaletique, Nothing)
                End If
            End If
        Catch ex As Exception
            MessageBoxONYX("Erreur dans dgClients_CellDoubleClick " & vbCr & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try
    End Sub


    ''' <summary>
    ''' The table descriptor name tells which level was double-clicked: a client row opens that
    ''' client; a study row loads the study and opens its parent client, which makes it
    ''' EtudeCourante.
    ''' </summary>
    Private Sub gridClients_TableControlCellDoubleClick(sender As Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlCellClickEventArgs) _
      Handles gridClients.TableControlCellDoubleClick

        Try
            If e.TableControl.TableDescriptor.Name = "Clients" Then
                SelectionClient(gridClients.Table.CurrentRecord("cl_code").ToString, False)
            End If

            If e.TableControl.TableDescriptor.Name = "Etudes" Then
                ' For a study row the current element belongs to the nested table, and its
                ' ParentRecord is the client row holding cl_code.
                Dim strCodeClient As String = gridClients.Table.CurrentElement.ParentRecord("cl_code").ToString
                ' The cast fails when the current element is not a GridNestedTable; the Catch
                ' below then shows a message and logs the exception.
                Dim numEtudesel As Integer = CInt(CType(gridClients.Table.CurrentElement, GridNestedTable).ChildTable.ParentTable.CurrentRecord("et_numero"))
                Dim listeEtudes As ArrayList = Etude.ListeEtude(strCodeClient, numEtudesel, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)

                If listeEtudes IsNot Nothing AndAlso listeEtudes.Count > 0 Then
                    ' SelectionClient makes this study current only after saving the running
                    ' study and career periods, and only on confirmation; an empty list leaves
                    ' the previous EtudeCourante in place.
                    _etudeSelectionnee = CType(listeEtudes(0), Etude)
                End If

                SelectionClient(strCodeClient, False)
                _etudeSelectionnee = Nothing

            End If
        Catch ex As Exception
            MessageBoxONYX("Impossible de selectionner un client", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            LoggingManager.LogException(ex, "UCRecherche.gridClients_TableControlCellDoubleClick", 0) 'On trace l'erreur
        End Try

    End Sub


#End Region

#Region "Init"

#Region "Remplissage du datagrid"
    ''' <summary>
    ''' Reloads the data, then applies every presentation setting: colours, sorting, single
    ''' selection, the Actions combo on study rows, widths, headers, read-only levels and hidden
    ''' columns. Any exception, such as a column name missing from the data, is only logged, so the
    ''' grid keeps whatever settings were applied before the failure.
    ''' </summary>
    Private Sub FillAndInitDatagrid()
        Try
            FillDatas()
            gridClients.ThemesEnabled = False
            gridClients.TableControl.HScrollBehavior = GridScrollbarMode.Disabled
            Dim mycolor As Color = Color.FromArgb(135, 136, 138)
            gridClients.Appearance.AnyHeaderCell.BackColor = mycolor
            gridClients.Appearance.AnyHeaderCell.TextColor = Color.White

            gridClients.Appearance.AnyRecordFieldCell.TextColor = mycolor
            gridClients.TableOptions.SelectionBackColor = Color.FromArgb(135, 136, 138)
            gridClients.TableOptions.SelectionTextColor = Color.Black

            gridClients.TableOptions.AllowSortColumns = True
            gridClients.TableOptions.AllowDragColumns = False

            gridClients.TableOptions.ListBoxSelectionMode = System.Windows.Forms.SelectionMode.One

            gridClients.ShowRowHeaders = False
            ' Relations(0) is the Clients_To_Etudes relation added in FillDatas, and its child
            ' descriptor describes study rows. "Actions" is an unbound field: it has no dataset
            ' column and exists only to host the combo.
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.UnboundFields.Add("Actions")

            Dim myCol As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection()
            ' These texts must match the Case labels in
            ' gridClients_TableControlCurrentCellCloseDropDown exactly; an entry with no matching
            ' label does nothing when chosen.
            myCol.AddRange(New String() {"Renommer", "Dupliquer", "Supprimer"})

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.CellType = "ComboBox"
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.Description = "Renommer"
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.TextColor = Color.Blue
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.WrapText = False
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Center
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Width = 100
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.ChoiceList = myCol

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.CellAppearance = Syncfusion.Windows.Forms.Grid.GridCellAppearance.Raised
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.CellValue = "combo"
            ' Exclusive limits the combo to the listed choices, so the close handler only receives
            ' one of the three texts.
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Actions").Appearance.AnyRecordFieldCell.DropDownStyle = GridDropDownStyle.Exclusive

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("et_libelle").Width = 300

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("et_date").Width = 140

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("Logiciel").Width = 170

            gridClients.TableDescriptor.Columns("cl_nom").Width = 150
            gridClients.TableDescriptor.Columns("cl_prenom").Width = 150
            gridClients.TableDescriptor.Columns("cl_ville").Width = 150
            gridClients.TableDescriptor.Columns("cl_codePostal").Width = 130
            gridClients.TableDescriptor.Columns("cl_dateDerniereEtude").Width = 130

            'Définition libellé des colonnes
            gridClients.TableDescriptor.Columns("cl_nom").HeaderText = " Nom"
            gridClients.TableDescriptor.Columns("cl_prenom").HeaderText = "Prenom"
            gridClients.TableDescriptor.Columns("cl_ville").HeaderText = "Ville"
            gridClients.TableDescriptor.Columns("cl_codePostal").HeaderText = "Code Postal"
            gridClients.TableDescriptor.Columns("cl_dateDerniereEtude").HeaderText = "Date de dernière étude"

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("et_date").HeaderText = "Date"
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("et_libelle").HeaderText = "Intitulé"

            'Allow|Add /delete/edit lines
            gridClients.TableDescriptor.AllowNew = False
            gridClients.TableDescriptor.AllowEdit = False
            gridClients.TableDescriptor.AllowRemove = False

            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.AllowNew = False
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.AllowEdit = False
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.AllowRemove = False


            gridClients.TopLevelGroupOptions.ShowCaption = False
            gridClients.NestedTableGroupOptions.ShowCaption = False

            ' Cells activate only on double-click, so a single click just selects and enables the
            ' buttons.
            If gridClients.TableModel.Options.ActivateCurrentCellBehavior <> Syncfusion.Windows.Forms.Grid.GridCellActivateAction.DblClickOnCell Then
                gridClients.TableModel.Options.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.DblClickOnCell
            End If

            gridClients.TableDescriptor.Columns("cl_dateDerniereEtude").Appearance.AnyRecordFieldCell.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.Columns("et_date").Appearance.AnyRecordFieldCell.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide

            gridClients.TopLevelGroupOptions.ShowAddNewRecordBeforeDetails = False
            gridClients.TopLevelGroupOptions.ShowAddNewRecordAfterDetails = False

            gridClients.NestedTableGroupOptions.ShowAddNewRecordBeforeDetails = False
            gridClients.NestedTableGroupOptions.ShowAddNewRecordAfterDetails = False

            ' Removing a column from VisibleColumns only hides it; the handlers still read cl_code
            ' through CurrentRecord("cl_code").
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_code")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_civilite")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_adresse")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_adresse2")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_lieuNaissance")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_telephone")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_portable")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_fax")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_pays")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_email")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_web")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_utilCreation")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_utilModif")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_annulation")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_dateCreation")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_dateCreationSociete")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_dateModif")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_societe")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_dateNaissance")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_sexe")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_conjoint")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_numeroSecu")
            gridClients.TableDescriptor.VisibleColumns.Remove("cl_nomprenom")

            ' et_numero is hidden but still read by the duplicate, delete and rename code to
            ' identify the study.
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_numero")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_commentaire")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_utilisateur")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_fichierRapport")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_enCours")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_demarree")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_numeroTranche")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_numeroSousTranche")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_codeSousTranche")
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.VisibleColumns.Remove("et_typeEtude")

            ' Vision Client
            If ObjParametresClient.VisibiliteFicheClient AndAlso ProfilCourant IsNot Nothing _
            AndAlso Not ProfilCourant.DroitAdmin AndAlso Not ProfilCourant.DroitVoirTousLesClients Then
                bModifierClient.Enabled = False
                bSupprimerClient.Enabled = False
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlRecherche.RempliDatagrid", 0) 'On trace l'erreur
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Only closes reported as PopupCloseType.None run an action. The chosen text picks the
    ''' operation; rename needs the row index and table control to move the editor, while duplicate
    ''' and delete read the selection from gridClients.Table.CurrentElement.
    ''' </summary>
    Private Sub gridClients_TableControlCurrentCellCloseDropDown(sender As Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlPopupClosedEventArgs) _
       Handles gridClients.TableControlCurrentCellCloseDropDown
        If e.Inner.PopupCloseType = PopupCloseType.None Then

            Dim myCell = e.TableControl.CurrentCell

            If TypeOf myCell.Renderer Is GridComboBoxCellRenderer Then
                Dim textComboBox As String = CType(myCell.Renderer, GridComboBoxCellRenderer).ListBoxPart.SelectedItem.ToString()
                Select Case textComboBox
                    Case "Renommer"
                        RenommerEtude(myCell.RowIndex, e.TableControl)
                    Case "Dupliquer"
                        DupliquerEtude()
                    Case "Supprimer"
                        SupprimerEtude()
                End Select
                ' Redraws the combo cell after the action has run.
                e.TableControl.CurrentCell.Refresh()


            End If
        End If

    End Sub

    ''' <summary>
    ''' Attached in charge; shows every selected record in bold, at both the client and the study
    ''' level.
    ''' </summary>
    Private Sub gridClients_QueryCellStyleInfo(sender As Object, e As GridTableCellStyleInfoEventArgs)
        If e.TableCellIdentity.DisplayElement.Kind = DisplayElementKind.Record Then
            If e.TableCellIdentity.DisplayElement.GetRecord().IsSelected() Then
                e.Style.Font.Bold = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds dsResult in three steps: filtered client query, study rows for every client merged
    ''' in, then the relation and binding. Studies are loaded for all clients returned by an
    ''' unfiltered ListeClient call, not just the filtered ones; the relation is created without
    ''' constraints, so study rows of unlisted clients are kept but never shown.
    ''' </summary>
    Private Sub FillDatas()
        ' A missing profile is derived from the current user's default role; with neither present,
        ' ProfilCourant stays Nothing and the unrestricted query runs.
        If ProfilCourant Is Nothing AndAlso UtilisateurCourant IsNot Nothing Then
            ProfilCourant = Profil.renvoiProfil(UtilisateurCourant.RoleParDefaut)
        End If

        ' For restricted profiles, the last argument receives a list holding only the current
        ' user's login; otherwise it receives Nothing.
        If ObjParametresClient.VisibiliteFicheClient AndAlso ProfilCourant IsNot Nothing _
            AndAlso Not ProfilCourant.DroitAdmin AndAlso Not ProfilCourant.DroitVoirTousLesClients Then
            Dim lstUtilisateurs As New ArrayList()

            lstUtilisateurs.Add(UtilisateurCourant.Login)

            dsResult = Client.SelectClient(Nothing, 0, txtNom.Text.Trim, Nothing, txtVille.Text.Trim, txtCodePostal.Text.Trim, False, ucDateDebut.LaDate, ucDateFin.LaDate, Nothing, Nothing, txtsociete.Text.Trim, ucDateCreationSocieteDebut.LaDate, ucDateCreationSocieteFin.LaDate, Nothing, lstUtilisateurs)
        Else
            dsResult = Client.SelectClient(Nothing, 0, txtNom.Text.Trim, Nothing, txtVille.Text.Trim, txtCodePostal.Text.Trim, False, ucDateDebut.LaDate, ucDateFin.LaDate, Nothing, Nothing, txtsociete.Text.Trim, ucDateCreationSocieteDebut.LaDate, ucDateCreationSocieteFin.LaDate, Nothing, Nothing)
        End If

        'Récupération des études pour tous les clients
        Dim lstClients As List(Of Client) = New List(Of Client)(Client.ListeClient(Nothing, 0, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True).ToArray().Cast(Of Client)())

        For Each objClient As Client In lstClients
            Dim dtEtudes As DataSet = Etude.SelectEtude(objClient.Code, 0, False, Nothing, Nothing, True, False, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)
            ' The Logiciel column is added before the merge, so the merged study table carries it
            ' for the grid's Logiciel column.
            dtEtudes.Tables(0).Columns.Add("Logiciel", GetType(String))

            Dim nomLogiciel As String = String.Empty

            For Each dr As DataRow In dtEtudes.Tables(0).Rows
                ' Column index 1 of each study row is passed as the study number; DonneNomLogiciel
                ' runs one report query per study row.
                nomLogiciel = DonneNomLogiciel(dr(1), objClient.Code)
                dr("Logiciel") = nomLogiciel
            Next

            ' Merge combines tables by name, so the studies of all clients accumulate in a single
            ' table; the relation below requires that table to be named "Etudes".
            dsResult.Merge(dtEtudes)
        Next

        'Remplissage du datagrid
        If dsResult.Tables("Etudes") IsNot Nothing Then
            dsResult.Relations.Add("Clients_To_Etudes", dsResult.Tables("Clients").Columns("cl_code"), dsResult.Tables("Etudes").Columns("et_codeClient"), False)
            dsResult.Relations(0).Nested = True
        End If
        dsResult.DataSetName = "Liste des Clients avec leurs Etudes"

        ' Binding the Clients table lets the grid show the related study rows as the nested
        ' "Etudes" table that the double-click handler tests for by name.
        Me.gridClients.DataSource = dsResult.Tables("Clients")

    End Sub

    Dim UnboundValues As New Hashtable

#End Region

    ''' <summary>
    ''' Labels a study with the software that produced its report, using the first report row with
    ''' that study number. Report rights are tested before project rights, which decide the list
    ''' queried; a profile with neither queries nothing. Codes are matched in a fixed order and the
    ''' first match wins; without a matching report row, the running software's name is used. Every
    ''' label starts with a space.
    ''' </summary>
    Private Function DonneNomLogiciel(ByVal numEtude As Integer, ByVal codeClientSelectionne As String) As String
        Dim nomLogiciel As String = String.Empty

        If ProfilCourant.DroitModifRapports OrElse ProfilCourant.DroitSupprRapports Then
            dtRapports = Editions.ListeEdition(codeClientSelectionne, -1, True, False, Editions.ETypeRapport.Tous)
        ElseIf ProfilCourant.DroitModifProjets OrElse ProfilCourant.DroitSupprProjets Then
            dtRapports = Editions.ListeEdition(codeClientSelectionne, -1, False, True, Editions.ETypeRapport.Tous)
        Else
            ' An empty DataSet has no tables, so rows stays Nothing and the fallback below
            ' applies.
            dtRapports = New DataSet()
        End If

        Dim rows As DataRow() = Nothing

        If dtRapports.Tables.Count > 0 AndAlso dtRapports.Tables(0).Rows.Count > 0 Then
            ' The number is compared as quoted text: numEtude 3 builds the filter ER_numEtude='3'.
            rows = dtRapports.Tables(0).Select("ER_numEtude='" & numEtude & "'")
        End If

        If rows IsNot Nothing AndAlso rows.Length > 0 AndAlso String.IsNullOrEmpty(nomLogiciel) Then
            ' Order matters because the tests are case-sensitive substring checks: "BONUS_RET" is
            ' labelled Bonus du dirigeant since BONUS is tested first, and "RET_EXP" becomes
            ' Stratégie Retraite because RET is tested before EXP. Only "SLIDES" needs an exact
            ' match.
            If CStr(rows(0)("ER_codeFiche")).Contains("BONUS") Then
                nomLogiciel = " Bonus du dirigeant"
            ElseIf CStr(rows(0)("ER_codeFiche")).Contains("STATUT") Then
                nomLogiciel = " Choix du Statut"
            ElseIf CStr(rows(0)("ER_codeFiche")) = "SLIDES" OrElse CStr(rows(0)("ER_codeFiche")).Contains("OPT") Then
                nomLogiciel = " Stratégie de Rémunération"
            ElseIf CStr(rows(0)("ER_codeFiche")).StartsWith("AP_") OrElse CStr(rows(0)("ER_codeFiche")).Contains("_AP") OrElse CStr(rows(0)("ER_codeFiche")).Contains("Audit_Prevoyance") Then
                nomLogiciel = " Audit Prévoyance"
            ElseIf CStr(rows(0)("ER_codeFiche")).Contains("ERE") Then
                nomLogiciel = " Epargne Retraite Entreprise"
            ElseIf CStr(rows(0)("ER_codeFiche")).Contains("RETRAI") OrElse CStr(rows(0)("ER_codeFiche")).Contains("BR_") OrElse CStr(rows(0)("ER_codeFiche")).Contains("BRCE") _
                OrElse CStr(rows(0)("ER_codeFiche")).Contains("RET") Then
                nomLogiciel = " Stratégie Retraite"
            ElseIf CStr(rows(0)("ER_codeFiche")).Contains("EXP") Then
                nomLogiciel = " Retraite Express"
            ElseIf CStr(rows(0)("ER_codeFiche")).Contains("CONJ") Then
                nomLogiciel = " Statut du conjoint"
            Else
                ' A report whose code fits no rule gets this label rather than the fallback name.
                nomLogiciel = " logiciel indéterminé"
            End If
        End If

        ' Reached when no report row matched, for example with the empty DataSet above.
        If String.IsNullOrEmpty(nomLogiciel) Then nomLogiciel = " " & NomLogicielEnCours

        Return nomLogiciel
    End Function

#Region "Désactiver la possibilité de redimensionner les colonnes"
    ''' <summary>
    ''' Both resize handlers are attached in charge; setting Cancel blocks every drag resize, so the
    ''' widths set in FillAndInitDatagrid stay fixed.
    ''' </summary>
    Private Sub gridClients_TableControlResizingRows(sender As Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlResizingRowsEventArgs)
        e.Inner.Cancel = True
    End Sub

    Private Sub gridClients_TableControlResizingColumns(sender As Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlResizingColumnsEventArgs)
        e.Inner.Cancel = True
    End Sub
#End Region
#Region "Button Rechercher"
    ''' <summary>
    ''' Also called with Nothing arguments from charge, the Enter key handler and client deletion;
    ''' sender and e are not used.
    ''' </summary>
    Private Sub btnRechercher_Click(sender As System.Object, e As System.EventArgs) Handles btnRechercher.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.FillDatas()
            Me.Cursor = Cursors.[Default]
        Catch ex As Exception
            LoggingManager.LogException(ex, "pnlRecherche.btnRechercher_Click", 0) 'On trace l'erreur
        End Try
    End Sub
#End Region

#Region "Button Modifier"
    ''' <summary>
    ''' With a current client record, that client is opened. Otherwise the selection is taken to be
    ''' a study row and handled like the study branch of the double-click handler: load the study,
    ''' then open its parent client.
    ''' </summary>
    Private Sub bModifierClient_Click(sender As System.Object, e As System.EventArgs) Handles bModifierClient.Click
        Try
            If gridClients.Table.CurrentRecord IsNot Nothing Then
                SelectionClient(gridClients.Table.CurrentRecord("cl_code").ToString, False)
            Else
                If gridClients.Table.CurrentElement IsNot Nothing Then
                    Dim strCodeClient As String = gridClients.Table.CurrentElement.ParentRecord("cl_code").ToString
                    Dim numEtudesel As Integer = CInt(CType(gridClients.Table.CurrentElement, GridNestedTable).ChildTable.ParentTable.CurrentRecord("et_numero"))
                    Dim listeEtudes As ArrayList = Etude.ListeEtude(strCodeClient, numEtudesel, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)

                    If listeEtudes IsNot Nothing AndAlso listeEtudes.Count > 0 Then
                        _etudeSelectionnee = CType(listeEtudes(0), Etude)
                    End If

                    SelectionClient(strCodeClient, False)
                    _etudeSelectionnee = Nothing
                End If
            End If

        Catch ex As Exception
            MessageBoxONYX("Impossible de selectionner un client", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            LoggingManager.LogException(ex, "UCRecherche.bModifierClient_Click", 0) 'On trace l'erreur
        End Try
    End Sub
#End Region

#Region "Button Supprimer"
    ''' <summary>
    ''' The confirmation comes first. Without a current client record nothing is deleted, but
    ''' ClientEnCours is still cleared and the list reloaded.
    ''' </summary>
    Private Sub bSupprimerClient_Click(sender As System.Object, e As System.EventArgs) Handles bSupprimerClient.Click
        If MessageBoxONYX("Etes vous sur de vouloir supprimer ce client ?", "", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = Windows.Forms.DialogResult.OK Then
            If gridClients.Table.CurrentRecord IsNot Nothing Then
                _codeClientSelectionne = gridClients.Table.CurrentRecord("cl_code").ToString
                ' ClientEnCours holds the client to delete and is reset to Nothing below, so no
                ' client stays loaded after any deletion.
                ClientEnCours = CType(Client.ListeClient(_codeClientSelectionne, -1, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)(0), Client)
                If ClientEnCours IsNot Nothing Then
                    ClientEnCours.Delete()
                End If
            End If
            ClientEnCours = Nothing
            Me.btnRechercher_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region "Button Nouveau"
    ''' <summary>
    ''' An empty code with Nouveau True makes SelectionClient clear ClientEnCours and open the
    ''' creation screen, after the usual save and confirmation.
    ''' </summary>
    Private Sub bnouveauClient_Click(sender As System.Object, e As System.EventArgs) Handles bnouveauClient.Click
        Try
            SelectionClient("", True)
        Catch ex As Exception
            MessageBoxONYX("Impossible de selectionner un client", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            LoggingManager.LogException(ex, "UCRecherche.bnouveauClient_Click", 0) 'On trace l'erreur
        End Try
    End Sub
#End Region

#Region "KeyPress"


    ''' <summary>
    ''' Enter in any filter field runs the search; ChrW(Keys.Enter) is the carriage return character
    ''' the key produces.
    ''' </summary>
    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNom.KeyPress, _
                                                                                                                txtVille.KeyPress, _
                                                                                                                txtsociete.KeyPress, _
                                                                                                                txtCodePostal.KeyPress, _
                                                                                                                ucDateDebut.KeyPress, _
                                                                                                                ucDateFin.KeyPress, _
                                                                                                                ucDateCreationSocieteDebut.KeyPress, _
                                                                                                                ucDateCreationSocieteFin.KeyPress

        If e.KeyChar = ChrW(Keys.Enter) Then
            Me.btnRechercher_Click(sender, e)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' With a client record current, the modal dialog is preloaded with that client and its
    ''' studies; otherwise it opens with study lists only. The grid is rebuilt only when the dialog
    ''' reports aImporte.
    ''' </summary>
    Private Sub ButtonImportExportClient_Click(sender As System.Object, e As System.EventArgs) Handles ButtonImportExportClient.Click

        Dim frmImport As New frmImportExportClient
        If Me.gridClients.Table.CurrentRecord IsNot Nothing Then

            Dim ObjClient As Client
            ObjClient = CType(Client.ListeClient(Me.gridClients.Table.CurrentRecord("cl_code").ToString, -1, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)(0), Client)

            frmImport.UcImportExportClient1.ObtenirClientEnCours(ObjClient)
            frmImport.UcImportExportClient1.InitNomClient()

            frmImport.UcImportExportClient1.ChargeEtudes()
            frmImport.UcImportExportClient1.FillListesEtudes()

            ' On affiche du form de sélection de dossiers
            frmImport.ShowDialog()
            pnlDupliquer.Visible = False
            ' Lets pending repaints run once the modal dialog has closed.
            Application.DoEvents()
        Else
            frmImport.UcImportExportClient1.ChargeEtudes()
            frmImport.UcImportExportClient1.FillListesEtudes()
            ' On affiche du form de sélection de dossiers
            frmImport.ShowDialog()
        End If

        ' Rebuild sequence shared with duplicate and delete: show a waiting form, pump messages so
        ' it paints, detach the grid from the old dsResult, let FillAndInitDatagrid reload and
        ' reconfigure it, then close the form.
        If frmImport.UcImportExportClient1.aImporte Then

            Dim f As New MessageForm()
            f.lblmsg.Text = "La liste des Clients va se mettre à jour, veuillez patienter..."
            f.Show()
            Application.DoEvents()
            Me.Cursor = Cursors.WaitCursor
            Me.gridClients.DataSource = Nothing
            Me.FillAndInitDatagrid()
            f.Close()
            Application.DoEvents()
            Me.Cursor = Cursors.Default

        End If
        frmImport.Dispose()

    End Sub

    ''' <summary>
    ''' Any click that leaves a current element, client or study, enables Modify and Delete unless
    ''' the profile is restricted; this handler never disables them.
    ''' </summary>
    Private Sub gridClients_TableControlCellClick(sender As Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlCellClickEventArgs) Handles gridClients.TableControlCellClick
        Try
            If gridClients.Table.CurrentElement IsNot Nothing AndAlso Not (ObjParametresClient.VisibiliteFicheClient AndAlso ProfilCourant IsNot Nothing _
            AndAlso Not ProfilCourant.DroitAdmin AndAlso Not ProfilCourant.DroitVoirTousLesClients) Then
                bModifierClient.Enabled = True
                bSupprimerClient.Enabled = True
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "UCRecherche.gridClients_TableControlCellClick", 0) 'On trace l'erreur
        End Try
    End Sub

  
    ''' <summary>
    ''' btDupliquer sits in pnlDupliquer, which starts hidden; it duplicates the selected study like
    ''' the Actions combo does.
    ''' </summary>
    Private Sub btDupliquer_Click(sender As System.Object, e As System.EventArgs) Handles btDupliquer.Click
        Try
            Me.DupliquerEtude()
        Catch ex As Exception
            LoggingManager.LogException(ex, "UCRecherche.btDupliquer_Click", 0) 'On trace l'erreur
        End Try
    End Sub

    ''' <summary>
    ''' Requires a study row: the cast to GridNestedTable fails on a client row and the exception is
    ''' only logged. The modal dialog is preloaded with the parent client and the study number, and
    ''' the grid is rebuilt only when it reports aDuplique.
    ''' </summary>
    Private Sub DupliquerEtude()
        Try
            If gridClients.Table.CurrentElement IsNot Nothing Then
                Dim frmDuplication As New frmDuplicationDossier
                Dim ObjClient As Client
                Dim numeroEtude As Integer = -1
                numeroEtude = CInt(CType(gridClients.Table.CurrentElement, GridNestedTable).ChildTable.ParentTable.CurrentRecord("et_numero"))

                ObjClient = CType(Client.ListeClient(Me.gridClients.Table.CurrentElement.ParentRecord("cl_code").ToString, -1, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)(0), Client)
                frmDuplication.UcDuplicationDossier1.ObtenirClientEnCours(ObjClient)
                frmDuplication.UcDuplicationDossier1.InitNomClient()
                frmDuplication.UcDuplicationDossier1.ChargeEtudes(numeroEtude)

                ' On affiche du form de sélection de dossiers
                frmDuplication.ShowDialog()

                If frmDuplication.UcDuplicationDossier1.aDuplique Then
                    Dim f As New MessageForm()
                    f.lblmsg.Text = "La liste des Clients va se mettre à jour, veuillez patienter..."
                    f.Show()
                    Application.DoEvents()
                    Me.Cursor = Cursors.WaitCursor
                    Me.gridClients.DataSource = Nothing
                    Me.FillAndInitDatagrid()
                    f.Close()
                    Application.DoEvents()
                    Me.Cursor = Cursors.Default
                End If
                frmDuplication.Dispose()

            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "UCRecherche.DupliquerEtude", 0) 'On trace l'erreur
        End Try
    End Sub

    ''' <summary>
    ''' Deletes in a fixed order: the study's reports first, its answers only if that succeeds, and
    ''' the study row only if answer deletion returns more than -1 (a return of 0 still proceeds);
    ''' then the grid is rebuilt. When answer deletion returns -1, nothing further happens and no
    ''' message appears.
    ''' </summary>
    Private Sub SupprimerEtude()
        Dim objEtude As Etude = Nothing
        Try
            If gridClients.Table.CurrentElement IsNot Nothing Then
                ' A client row as current element fails this cast, and the general Catch shows the
                ' error message.
                Dim numeroEtude As Integer = CInt(CType(gridClients.Table.CurrentElement, GridNestedTable).ChildTable.ParentTable.CurrentRecord("et_numero"))

                Dim objClient As Client = CType(Client.ListeClient(Me.gridClients.Table.CurrentElement.ParentRecord("cl_code").ToString, -1, Nothing, Nothing, Nothing, Nothing, False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True)(0), Client)
                Dim listeEtudes As ArrayList = Etude.ListeEtude(objClient.Code, numeroEtude, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)
                If listeEtudes IsNot Nothing AndAlso listeEtudes.Count > 0 Then
                    objEtude = listeEtudes(0)
                End If

                If objEtude IsNot Nothing Then
                    ' The prompt shows the study's label and short date so the user can check
                    ' which study will be removed.
                    If MessageBoxONYX(String.Format("Voulez-vous vraiment supprimer cette étude ({0} - {1}) ?", objEtude.Libelle, objEtude.DateEtude.ToShortDateString()), "Suppression étude", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Me.Cursor = Cursors.WaitCursor

                        If Editions.SuppressionRapport(numeroEtude, objClient.Code, "") Then
                            If Reponse.SuppressionReponsesEtude(objClient.Code, numeroEtude, Nothing) > -1 Then
                                objEtude.Delete()
                                Dim f As New MessageForm()
                                f.lblmsg.Text = "La liste des Clients va se mettre à jour, veuillez patienter..."
                                f.Show()
                                Application.DoEvents()
                                Me.Cursor = Cursors.WaitCursor
                                Me.gridClients.DataSource = Nothing
                                Me.FillAndInitDatagrid()
                                f.Close()

                            End If
                        Else
                            MessageBoxONYX("Une erreur est survenue lors de la suppression.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                    End If
                Else
                    MessageBoxONYX("Aucune étude n'est sélectionnée.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
                ' Lets the message box or rebuilt grid repaint before the cursor is reset in
                ' Finally.
                Application.DoEvents()
            End If
        Catch ex As TimeoutException
            'On ne trace pas le message d'erreur car il s'agit d'une erreur remontée explicitement par le programme
        Catch ex As Exception
            MessageBoxONYX("Une erreur est survenue lors de la suppression.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            LoggingManager.LogException(ex, "UCRecherche.SupprimerEtude", 0) 'On trace l'erreur
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Starts an in-place rename: enables editing of study rows, moves the current cell to column
    ''' index 2 of the chosen row with focus, records the study number and places the caret at the
    ''' end of the text. Nothing is saved here; the lost-focus handler writes the label.
    ''' </summary>
    Private Sub RenommerEtude(ByVal currentRowIndex As Integer, ByVal tableControl As GridTableControl)
        Try

            pnlDupliquer.Visible = False
            Application.DoEvents()

            'Pour permettre l'édition de la ligne fille
            isLibelleEtudeModifie = True
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.AllowEdit = True

            tableControl.CurrentCell.MoveTo(currentRowIndex, 2, GridSetCurrentCellOptions.SetFocus)

            Dim currentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = tableControl.CurrentCell


            ' The study record is found through the display element at the current cell's row;
            ' when it is Nothing, numEtudeSelectionnee keeps its previous value, -1 at first.
            Dim currentChildRecord As Syncfusion.Grouping.Record = tableControl.Table.DisplayElements(currentCell.RowIndex).ParentRecord

            If currentChildRecord IsNot Nothing Then
                'On vient sélectionner l'étude qui était en cours de modification
                numEtudeSelectionnee = CInt(currentChildRecord.GetValue("et_numero"))
            End If

            ' The caret goes to the end of the existing label instead of selecting it, so typing
            ' appends.
            If TypeOf tableControl.CurrentCell.Renderer Is GridTextBoxCellRenderer Then
                Dim txt As GridTextBoxCellRenderer = TryCast(TryCast(tableControl.CurrentCell.Renderer, Syncfusion.Windows.Forms.Grid.GridTextBoxCellRenderer), GridTextBoxCellRenderer)
                txt.TextBox.SelectionStart = txt.TextBox.Text.Length
            End If

        Catch ex As Exception
            MessageBoxONYX("Une erreur est survenue lors de la suppression.", "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            LoggingManager.LogException(ex, "UCRecherche.RenommerEtude", 0) 'On trace l'erreur
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs whenever the current cell's editor loses focus but acts only after a rename has
    ''' started. It locks study editing again, reloads the study by the parent client code and
    ''' numEtudeSelectionnee, and saves the editor's text as the new label; if the study is not
    ''' found, nothing is saved.
    ''' </summary>
    Private Sub gridClients_TableControlCurrentCellControlLostFocus(sender As Object, e As Syncfusion.Windows.Forms.Grid.Grouping.GridTableControlControlEventArgs) _
    Handles gridClients.TableControlCurrentCellControlLostFocus
        If isLibelleEtudeModifie Then
            isLibelleEtudeModifie = False
            gridClients.TableDescriptor.Relations(0).ChildTableDescriptor.AllowEdit = False

            ' Récupération de l'étude dont on a changé de libellé
            Dim listeEtudes As ArrayList = Etude.ListeEtude(gridClients.Table.CurrentElement.ParentRecord("cl_code").ToString, numEtudeSelectionnee, False, Nothing, Nothing, True, True, False, Nothing, Etude.eTypeEtude.DORDABEX, Nothing)
            If Not listeEtudes Is Nothing AndAlso listeEtudes.Count > 0 Then
                Dim objEtude As Etude = CType(listeEtudes(0), Etude)
                objEtude.Libelle = e.Inner.Control.Text ' récup du nouveau libellé de l'étude
                objEtude.Update() ''update de la db
            End If
        End If
    End Sub

End Class
