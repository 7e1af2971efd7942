/*
 * Imports client records from one sheet of an Excel workbook and saves each one. SelectDocument
 * takes a path and FillClasseurCombo lists the workbook's sheets in ExcelTables. FillDataGrid
 * reads the sheet named by SelectedClasseur into DsTiers and shows it through dTable. That step
 * also turns on the import and template commands through IsLancerImportsEnabled. EffectuerImport
 * then reads the rows of DsTiers by column position and inserts a Client for each. When the client
 * has no study it adds one, and it adds a gender answer to question 336, with any failures
 * collected in RemarquesList.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using System.Data.OleDb;
using System.Windows.Input;
using System.Windows.Forms;
using System.Windows;
using System.Data;
using ZendaTro;

namespace TelviVel.ViewModels
{
    public class ImportClientsViewModel : ViewModelBase
    {

        #region properties
        ApplicationInsightHelper applicationInsightHelper;
         

        /// <summary>
        /// Both LancerImportCommand and LoadModelExcelCommand read this field as their can-execute
        /// test. Setting it raises no notification, so buttons follow it only when WPF re-queries
        /// the commands. FillDataGrid sets it once a sheet has loaded.
        /// </summary>
        private bool IsLancerImportsEnabled;
        private bool isRemarquesLstVisible;
        private bool isCbClasseurEnabled;

        /// <summary>
        /// Sets and gets the SelectDocumentCommand property.
        /// </summary>
        public RelayCommand SelectDocumentCommand { get; set; }

        /// <summary>
        /// Sets and gets the LancerImportCommand property.
        /// </summary>
        public RelayCommand LancerImportCommand { get; set; }

        /// <summary>
        /// Sets and gets the FillDataGridCommand property.
        /// </summary>
        public RelayCommand FillDataGridCommand { get; set; }

        /// <summary>
        /// Sets and gets the LoadModelExcelCommand property.
        /// </summary>
        public RelayCommand LoadModelExcelCommand { get; set; }

        /// <summary>
        /// Sets and gets the TexCheminExcell property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string TexCheminExcell
        {
            get { return _texCheminExcell; }
            set
            {
                _texCheminExcell = value;
                RaisePropertyChanged(() => TexCheminExcell);
            }
        }
        string _texCheminExcell = string.Empty;

        /// <summary>
        /// Sets and gets the SelectedClasseur property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string SelectedClasseur
        {
            get { return _selectedClasseur; }
            set
            {
                _selectedClasseur = value;
                RaisePropertyChanged(() => SelectedClasseur);
            }
        }
        string _selectedClasseur = string.Empty;

        /// <summary>
        /// Sets and gets the IsRemarquesLstVisible property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsRemarquesLstVisible
        {
            get { return isRemarquesLstVisible; }
            set
            {
                isRemarquesLstVisible = value;
                RaisePropertyChanged(() => IsRemarquesLstVisible);
            }
        }

        /// <summary>
        /// Sets and gets the IsCbClasseurEnabled property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsCbClasseurEnabled
        {
            get { return isCbClasseurEnabled; }
            set
            {
                isCbClasseurEnabled = value;
                RaisePropertyChanged(() => IsCbClasseurEnabled);
            }
        }

        /// <summary>
        /// Holds the same DataTable instance as DsTiers.Tables[0], so clearing DsTiers also empties
        /// the rows the grid shows.
        /// </summary>
        DataTable _dTable;
        /// <summary>
        /// Sets and gets the dTable property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public DataTable dTable
        {
            get { return _dTable; }
            set
            {
                _dTable = value;
                RaisePropertyChanged(() => dTable);
            }
        }

        /// <summary>
        /// Holds the rows EffectuerImport reads. FillDataGrid replaces it on each load, so the
        /// import always uses the sheet loaded last, not what the combo shows now.
        /// </summary>
        DataSet DsTiers = new DataSet();

 
        /// <summary>
        /// Gets the OLE DB Tables schema rows of the opened workbook, one row per sheet or named
        /// range.
        /// </summary>
        DataTable _excelTables = new DataTable();
        /// <summary>
        /// Sets and gets the ExcelTables property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public DataTable ExcelTables
        {
            get { return _excelTables; }
            set
            {
                _excelTables = value;
                RaisePropertyChanged(() => ExcelTables);
            }
        }

        List<string> _remarquesList = new List<string>();
        /// <summary>
        /// Sets and gets the RemarquesList property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<string> RemarquesList
        {
            get { return _remarquesList; }
            set
            {
                _remarquesList = value;

                // The visibility flag follows whether the assigned list has items: an empty list
                // hides it, one remark shows it.
                if (_remarquesList.Any())
                {
                    IsRemarquesLstVisible = true;
                }
                else
                {
                    IsRemarquesLstVisible = false;
                }

                RaisePropertyChanged(() => RemarquesList);
            }
        }


        #endregion

        #region constructor
        /// <summary>
        /// Initializes a new instance of the ImportClientsViewModel class.
        /// </summary>
        public ImportClientsViewModel()
        {

            SelectDocumentCommand = new RelayCommand(SelectDocument);
            FillDataGridCommand = new RelayCommand(FillDataGrid);

            // Importing and opening the template both wait for a sheet to load, because both
            // can-execute tests return the same field.
            LancerImportCommand = new RelayCommand(EffectuerImport, canLancerImport);
            LoadModelExcelCommand = new RelayCommand(LoadModelExcel, canSelectModel);

            applicationInsightHelper = App.theApplicationInsightHelper;

        }
        #endregion

        #region methods
        private bool canSelectModel()
        {
            return IsLancerImportsEnabled;
        }

        private bool canLancerImport()
        {
            return IsLancerImportsEnabled;
        }

        /// <summary>
        /// Méthode permettant d'ouvrir le document modèle d'importation de clients
        /// </summary>
        void LoadModelExcel()
        {
            try
            {

                // PathApplicationData is joined to the file name with no separator added, so it
                // must already end with one. Process.Start opens the template with the program the
                // shell has for .xlsx.
                System.Diagnostics.Process.Start(ZendaTro.DorvoTor.PathApplicationData + @"Modele_Import_Clients.xlsx");

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message + " : " + ZendaTro.DorvoTor.PathApplicationData + @"Modele_Import_Clients.xlsx", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Hand);

            }


        }

        /// <summary>
        /// Méthode appellée lors du bouton sélectionner le fichier
        /// </summary>
        void SelectDocument()
        {
            // Méthode appellée pour l'ouverture du fichier lorsque le bouton sélectionner le fichier est appuyé
 
            OpenFileDialog TmpdfOpenfile = new OpenFileDialog();
            TmpdfOpenfile.RestoreDirectory = true;
            TmpdfOpenfile.Title = "Sélectionnez le fichier Excel des Tiers à importer";
            TmpdfOpenfile.DefaultExt = "xlsx";
            TmpdfOpenfile.Filter = "Excel documents (*.xlsx)|*.xlsx";
            // The dialog's result is ignored and only FileName is checked.
            TmpdfOpenfile.ShowDialog();

            // On cancel FileName is empty, so any earlier path stays in TexCheminExcell and the
            // sheet list is read again from that earlier file.
            if (!string.IsNullOrEmpty(TmpdfOpenfile.FileName))
            {
                TexCheminExcell = TmpdfOpenfile.FileName;
            }

            if (!string.IsNullOrEmpty(TexCheminExcell))
            {
                FillClasseurCombo();
            }

        }

        void FillClasseurCombo()
        {
            
            OleDbConnection TmpConnexion = null;

            try
            {

                // à la création de l'importation afficher les onglets de l'excel
                TmpConnexion = new OleDbConnection(@"Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + TexCheminExcell + ";Extended Properties='Excel 12.0;HDR=Yes;IMEX=1';");
                TmpConnexion.Open();
                // The "TABLE" restriction in the fourth position keeps only table entries, which
                // is how the provider reports sheets and named ranges.
                ExcelTables = TmpConnexion.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" });
                IsCbClasseurEnabled = true;

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message, "TortaTix", MessageBoxButton.OK, MessageBoxImage.Hand);
                // Any failure, such as a missing provider or a locked file, disables the combo so
                // no sheet can be picked from a stale list.
                IsCbClasseurEnabled = false;

            }
            finally
            {

                if (TmpConnexion != null)
                    TmpConnexion.Close();
            }

        }

        public void FillDataGrid()
        {
            // Méthode appelée lors du clique sur remplir la grille

            OleDbConnection TmpConnexion = null;
            try
            {

                // Both a file path and a sheet name are needed, otherwise nothing happens and no
                // message is shown.
                if (!string.IsNullOrEmpty(TexCheminExcell) & !string.IsNullOrEmpty(SelectedClasseur))
                {
                    ZendaTro.DorvoTor.eVersionMsOffice eversion = 0;
                    eversion = ZendaTro.DorvoTor.VersionMsExcel();
                    // Only these three installed Excel versions pass. Any other value shows the
                    // message and returns, and finally still runs with the connection left null.
                    if (eversion == DorvoTor.eVersionMsOffice.v2007 || eversion == DorvoTor.eVersionMsOffice.v2010 || eversion == DorvoTor.eVersionMsOffice.vSup)
                    {

                        // HDR=Yes uses the sheet's first row as column names and leaves it out of
                        // the data. IMEX=1 makes the provider read mixed-type columns as text.
                        TmpConnexion = new OleDbConnection(@"Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + TexCheminExcell + ";" + "Extended Properties=" + "\"" + "Excel 12.0;HDR=Yes;IMEX=1" + "\"" + ";");
                    }
                    else
                    {
                        System.Windows.MessageBox.Show("L'TortaTix nécessite la version 2007 d'Excel au minimum pour réaliser cette opération.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                        return;
                    }
                    TmpConnexion.Open();
                    OleDbDataAdapter dadapter = new OleDbDataAdapter();
                    // The sheet name goes between brackets exactly as selected. A name such as
                    // "Clients$" becomes "Select * From [Clients$]".
                    dadapter.SelectCommand = new OleDbCommand("Select * From [" + SelectedClasseur.ToString() + "]", TmpConnexion);
                    // A new DataSet is made each time, so Tables[0] is always the single "client"
                    // table just filled.
                    DsTiers = new DataSet();
                    dadapter.Fill(DsTiers, "client");
                    dTable = DsTiers.Tables[0];

                    // Reached only after a successful fill, even when the sheet has zero rows.
                    // EffectuerImport then reports that there is nothing to import.
                    IsLancerImportsEnabled = true;
                }

            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.Message);
            }
            finally
            {
                if (TmpConnexion != null)
                {
                    TmpConnexion.Close();
                }

            }

        }

        void EffectuerImport()
        {
            
            // Both controls are disabled while the loop runs and the wait cursor is sent over the
            // "changeCursorImport" token. The finally block restores the cursor and re-enables
            // both on every exit path.
            IsLancerImportsEnabled = false;
            IsCbClasseurEnabled = false;

            int iCpt = 0;
            int iNbLignes = 0;
            Client c  = null;
            int result = 0;
            bool bImportRealise = true;

            // changer le curseur
            MessengerInstance.Send(System.Windows.Input.Cursors.Wait, "changeCursorImport");

            // Remarks from a previous import are removed before this run adds its own.
            RemarquesList.Clear();

            try
            {

                // Uses DsTiers rather than dTable, though both point to the same table after
                // FillDataGrid.
                iNbLignes = DsTiers.Tables[0].Rows.Count;
                if (iNbLignes > 0)
                {
                    // Each row is handled in turn. An exception on any row ends the whole loop,
                    // and clients inserted before it are not removed here.
                    for (iCpt = 0; iCpt <= iNbLignes - 1; iCpt++)
                    {

                        c = new Client();

                        // Columns are read by position: the integer value of each eColonneImport
                        // member is the column index. The sheet's column order must therefore
                        // match that enum, whatever the header texts say.
                        c.Civilite = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Civilité].ToString().Trim();
                        // Only "H" after trimming and case folding counts as true. For example " h
                        // " gives true, while "F", "M" or an empty cell give false.
                        if (DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Sexe].ToString().ToUpper().Trim() == "H")
                        {
                            c.Sexe = true;
                        }
                        else
                        {
                            c.Sexe = false;
                        }
                        
                        c.Nom = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Nom].ToString().Trim();
                        c.Prenom = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Prénom].ToString().Trim();

                        DateTime dtNaissance;
                        dtNaissance = new DateTime();

                        // A cell that does not parse with the current culture, such as an empty
                        // cell or free text, leaves DateTime's default value. No remark is added
                        // for it.
                        if (DateTime.TryParse(DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.DateNaissance].ToString().Trim(), out dtNaissance))
                        {
                            c.DateNaissance = dtNaissance;
                        }
                        else
                        {
                            c.DateNaissance = new DateTime();
                        }

                        c.LieuNaissance = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.LieuNaissance].ToString().Trim();

                        c.Adresse = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Adresse1].ToString().Trim();
                        c.Adresse2 = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Adresse2].ToString().Trim();
                        c.CodePostal = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.CodePostal].ToString().Trim();
                        c.Ville = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Ville].ToString().Trim();
                        c.Telephone = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.TéléphoneFixe].ToString().Trim();
                        c.Portable = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.TéléphonePortable].ToString().Trim();
                        c.Fax = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.TéléphoneFax].ToString().Trim();
                        c.Email = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.EMail].ToString().Trim();
                        c.Web = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.SiteWEB].ToString().Trim();
                        c.Societe = DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.Société].ToString().Trim();

                        DateTime dtCreationSoc;
                        dtCreationSoc = new DateTime();

                        if (DateTime.TryParse(DsTiers.Tables[0].Rows[iCpt][(int)eColonneImport.DateCreationSociété].ToString().Trim(), out dtCreationSoc))
                        {
                            c.DateCreationSociete = dtCreationSoc;
                        }
                        else
                        {
                            c.DateCreationSociete = new DateTime();
                        }

                        // The client is inserted first, since the study and the answer both use
                        // the c.Code it carries afterwards.
                        result = c.Insert();

                        // pour chaque client créer directement l'étude correspondante s'il n'y en a pas.
                        if (result >= 1 && Etude.ListeEtude(c.Code, -1, false).Count == 0)
                        {
                            // A "GC" study is created only when the client insert succeeded and
                            // ListeEtude finds none for this client code, so a client imported
                            // again does not get a second study.
                            Etude etude = new Etude(c.Code, -1, DateTime.Now, null, null, null, false, false, 0, 0, null
                                            , null, Etude.eTypeEtude.GC, string.Empty);
                            result = etude.Insert();
                        }


                        // result holds the study insert's return when a study was just created,
                        // otherwise the client insert's. Any value below 1 records a remark and
                        // marks the whole import as failed.
                        if ( result < 1)
                        {
                            RemarquesList.Add("Problème pour insérer le client : " + c.Nom);
                            bImportRealise = false;

                        }
                        else
                        {

                            // on ajoute la sexupalité
                            string strSexe = string.Empty;

                            if (c.Sexe == true)
                            {
                                strSexe = "Un Homme";
                            }
                            else
                            {
                                strSexe = "Une Femme";

                            }

                            // Saves the gender as text answer "336" for the client, marked with
                            // "IMPORT" as its source. This answer is skipped when the previous
                            // insert failed.
                            Reponse rep = new Reponse("336", c.Code, -1, strSexe, string.Empty , DateTime.Now, "IMPORT", false);
                            result = rep.Insert();

                            if (result < 1)
                            {
                                RemarquesList.Add("Problème pour insérer la valeur de la question 336 : (" + strSexe + ") de " + c.Nom);
                                bImportRealise = false;

                            }

                        }

                        
                    }

                    // After the loop iCpt equals the row count. With 3 rows the message reports 3
                    // clients, and it is shown only when no insert failed.
                    if (bImportRealise)
                    {

                        System.Windows.MessageBox.Show("Import terminé avec succès " + iCpt.ToString() + " client(s) importé(s).", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                    else
                    {
                        RemarquesList.Add("Import non réalisé.");
                        System.Windows.MessageBox.Show("Import non réalisé.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Hand);

                    }

                }
                else
                {
                    System.Windows.MessageBox.Show("Aucun tiers à importer.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                }

            }
            catch (Exception ex)
            {

                // Catches failures such as an empty DsTiers, where Tables[0] throws, and failures
                // raised inside a row. The message is the only report, and RemarquesList gets no
                // entry.
                System.Windows.MessageBox.Show("Problème lors de l'import des clients :" + ex.Message, "TortaTix", MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            finally
            {
                // changer le curseur
                MessengerInstance.Send((System.Windows.Input.Cursor)null, "changeCursorImport");

                // Re-enabled even after an exception, so the same sheet can be imported again
                // without reloading it.
                IsLancerImportsEnabled = true;
                IsCbClasseurEnabled = true;
                RemarquesList = new List<string>(RemarquesList);
            }
        }

        /// <summary>
        /// la méthode init appelée par le code behind pour réinitialiser l'affichage
        /// </summary>
        public void Init()
        {
            // The two flags are written through their properties, so PropertyChanged is raised
            // for them here, like SelectedClasseur and TexCheminExcell below.
            IsRemarquesLstVisible = false;
            IsCbClasseurEnabled = false;
            IsLancerImportsEnabled = false;
            RemarquesList.Clear();

            // DataSet.Clear removes rows but keeps tables. The grid's dTable, being the same
            // table, is emptied, and a later import finds zero rows.
            DsTiers.Clear();
            ExcelTables.Clear();
            SelectedClasseur = string.Empty;
            TexCheminExcell = string.Empty;

        }

        public override void Cleanup()
        {
            // Clean up if needed
            base.Cleanup();
        }
        #endregion

    }
}
