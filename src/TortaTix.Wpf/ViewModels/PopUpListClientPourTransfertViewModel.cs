/*
 * Lets the user pick a client from a searchable list and exports that client into one zip archive.
 * InitPopupClientViewModel loads ListeClients and clears the search text. RechercheClientTxt
 * drives FilteredListeClients, and the transfer command looks the chosen client up again in that
 * list. The command serializes the client to JSON, asks for a file name, writes the JSON and
 * copies the client's documents in a temporary folder, zips them beside the chosen name and
 * deletes the loose files, so the chosen folder gets only the zip. Any exception
 * along the way ends in one error message, a log entry and telemetry.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using DevExpress.Mvvm;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.Win32;
using MvvmDialogs;
using Newtonsoft.Json;
using Syncfusion.Compression;
using Syncfusion.Compression.Zip;

namespace TortaTix.Wpf.ViewModels
{
    #region Usings
    #endregion

    public class PopUpListClientPourTransfertViewModel : NavigationViewModel
    {
        private readonly IDataService dataService;
        private readonly IDialogService _dialogService;

        private RelayCommand _CloseCommand;

        private RelayCommand<ListGroupItems> _transfererClientCommand;

        public RelayCommand CloseCommand
        {
            get { return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand)); }
        }
        /// <summary>
        /// Both commands are created on first access and then reused, so bindings always see the
        /// same instance.
        /// </summary>
        public RelayCommand<ListGroupItems> TransfererClientCommand => _transfererClientCommand ?? (_transfererClientCommand = new RelayCommand<ListGroupItems>(ExecuteTransfereClientCommand));

        /// <summary>
        /// Runs the whole export for the clicked row; the popup is closed first so the save dialog
        /// and message boxes that follow are not shown behind it.
        /// </summary>
        private void ExecuteTransfereClientCommand(IListGeneric listGenericItem)
        {
            try
            {

                var stopWatch = Stopwatch.StartNew();

                Client item = (Client)listGenericItem.AttachedObject;
                ViewModelLocator.ModalVM.CloseModal();


                var idSelectedClient = item.Id;

                // The client is read again by Id from the filtered list rather than used straight
                // from the row; the JSON and file name both come from this instance.
                var client = FilteredListeClients.FirstOrDefault(cl => cl.Id == idSelectedClient);

                var json = CreerJson(client);

                // The dialog proposes the client's Nom plus ".json" in the user's documents
                // folder, and only the name chosen there decides the JSON's name and where the zip
                // goes.
                var sfd = OuvrirSaveFileDialog(client);

                List<string> listeFichiersCrees = new List<string>();

                var fichierCreesAvecSucces = false;
                // Loops until the user accepts a name or cancels the dialog; a cancel leaves the
                // flag false and ends the loop.
                while (!fichierCreesAvecSucces && sfd.ShowDialog() == true)
                {
                    var repertoire = Path.GetDirectoryName(sfd.FileName);
                    string nomFichierSansExtension = Path.GetFileNameWithoutExtension(sfd.FileName);

                    var nomDuZip = nomFichierSansExtension + ".zip";

                    // The overwrite check is on the zip, not on the chosen JSON name; for example
                    // "Dupont.json" in C:\Export is checked as C:\Export\Dupont.zip.
                    if (File.Exists(Path.Combine(repertoire, nomDuZip)))
                    {
                        var result = _dialogService.ShowMessageBox(this, "Le fichier pour le client " + nomFichierSansExtension
                            + " existe déjà, voulez-vous l'écraser ?", "Transfert Client", MessageBoxButton.YesNo, MessageBoxImage.None, MessageBoxResult.None);

                        // Answering No reopens the save dialog so another name can be chosen.
                        if (result == MessageBoxResult.No)
                        {
                            fichierCreesAvecSucces = false;
                        }
                        else
                        {
                            fichierCreesAvecSucces = true;
                        }
                    }
                    else
                    {
                        fichierCreesAvecSucces = true;
                    }
                }

                if (!fichierCreesAvecSucces)
                {
                    _dialogService.ShowMessageBox(this, "Opération annulée", "Transfert client", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                }
                else
                {
                    TraiterTransfert(client, json, sfd, listeFichiersCrees);

                    _dialogService.ShowMessageBox(this, "Le dossier zip a bien été créé", "Transfert client", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                }

                stopWatch.Stop();
                // The measured time includes the time the user spends in the dialogs and message
                // boxes.
                App.InsightHelper.TrackEvent(new EventTelemetry("PopUpListClientPourTransfertViewModel / ExecuteTransfereClientCommand"), stopWatch.Elapsed.TotalSeconds);

            }
            catch (Exception ex)
            {

                // Any failure in serialization, copying or zipping lands here; files already
                // written before the failure are left in place.
                _dialogService.ShowMessageBox(this, "La copie du ou des fichier(s) a rencontré un problème", "Transfert client", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                TortaTix.Wpf.Helpers.LogHelper.MessageError(ex);

                App.InsightHelper.TrackNonFatalExceptions(ex);
            }

        }

        /// <summary>
        /// PreserveReferencesHandling.Objects writes each shared object once with $id and $ref, so
        /// shared or circular references in the client graph do not repeat or loop.
        /// TypeNameHandling.All adds $type with a short assembly name so the concrete types can be
        /// restored on reading.
        /// </summary>
        private static string CreerJson(Client newClient)
        {
            var jsonSettings = new JsonSerializerSettings
            {
                PreserveReferencesHandling = PreserveReferencesHandling.Objects,
                TypeNameHandling = TypeNameHandling.All,
                TypeNameAssemblyFormatHandling = TypeNameAssemblyFormatHandling.Simple,
            };

            return JsonConvert.SerializeObject(newClient, Formatting.None, jsonSettings);
        }

        private SaveFileDialog OuvrirSaveFileDialog(Client newClient)
        {
            return new SaveFileDialog
            {
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                Filter = "json | *.json",
                RestoreDirectory = true,
                FileName = newClient.Nom + ".json",
                DefaultExt = "json"
            };
        }

        /// <summary>
        /// Writes the JSON under the chosen file name and copies each document that still exists
        /// on disk, both in a new temporary folder, so files of the same names in the chosen folder
        /// are left untouched; then zips them into the chosen folder. Documents whose path no
        /// longer exists are skipped silently.
        /// </summary>
        private static void TraiterTransfert(Client newClient, string json, SaveFileDialog sfd, List<string> listeFichiersCrees)
        {
            var repertoire = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(repertoire);

            var fichierJson = Path.Combine(repertoire, Path.GetFileName(sfd.FileName));
            File.WriteAllText(fichierJson, json);
            listeFichiersCrees.Add(fichierJson);


            if (newClient.Document.Any())
            {
                foreach (var doc in newClient.Document)
                {
                    var nomFichier = Path.GetFileName(doc.NomDocument);

                    if (File.Exists(doc.NomDocument))
                    {

                        var newFileName = Path.Combine(repertoire, nomFichier);
                        // A copy overwrites any file of the same name already in the temporary
                        // folder.
                        File.Copy(doc.NomDocument, newFileName, true);
                        // If two documents share a file name, the later copy replaces the earlier
                        // one and the path is listed once, so the archive never gets duplicate
                        // entries.
                        if (!listeFichiersCrees.Contains(newFileName))
                        {
                            listeFichiersCrees.Add(Path.Combine(repertoire, nomFichier));
                        }

                    }

                }
            }

            // The list always holds at least the JSON file at this point, so an archive is always
            // produced.
            CreerZipFichiers(sfd, listeFichiersCrees);
            Directory.Delete(repertoire);



        }

        /// <summary>
        /// Builds the archive with maximum compression next to the chosen file, with the same base
        /// name and a .zip extension. Once the archive is saved, every listed file is deleted,
        /// leaving only the zip.
        /// </summary>
        private static void CreerZipFichiers(SaveFileDialog sfd, List<string> listeFichiersCrees)
        {


            ZipArchive archives = new ZipArchive { DefaultCompressionLevel = CompressionLevel.Best };

            if (listeFichiersCrees.Any())
            {
                try
                {
                    foreach (var fichier in listeFichiersCrees)
                    {
                        archives.AddFile(fichier);
                    }

                    archives.Save(Path.Combine(Path.GetDirectoryName(sfd.FileName), Path.GetFileNameWithoutExtension(sfd.FileName) + ".zip"), true);
                }
                finally
                {
                    // The archive is closed before the deletes.
                    archives.Close();
                }

                foreach (var fichier in listeFichiersCrees)
                {
                    File.Delete(fichier);
                }
            }

        }

        /// <summary>
        /// Closes the popup without exporting and records how long the call took.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            var stopWatch = Stopwatch.StartNew();

            ViewModelLocator.ModalVM.CloseModal();

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpListClientPourTransfertViewModel/CloseCommand"), stopWatch.Elapsed.TotalSeconds);
        }
        #region ListeClients

        /// <summary>
        /// The <see cref="ListeClients" /> property's name.
        /// </summary>
        public const string ListeClientsPropertyName = "ListeClients";

        private ObservableCollection<Client> _listeClients = new ObservableCollection<Client>();

        /// <summary>
        /// Sets and gets the ListeClients property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ObservableCollection<Client> ListeClients
        {
            get
            {
                return _listeClients;
            }

            set
            {
                if (_listeClients == value)
                {
                    return;
                }

                _listeClients = value;
                RaisePropertyChanged(ListeClientsPropertyName);

            }
        }

        #endregion

        #region FilteredListeClients

        /// <summary>
        /// The <see cref="FilteredListeClients" /> property's name.
        /// </summary>
        public const string FilteredListeClientsPropertyName = "FilteredListeClients";

        /// <summary>
        /// Recomputed on every read: empty search text returns ListeClients itself, otherwise a new
        /// collection. Name, first name, both "Nom Prenom" and "Prenom Nom", company name and city
        /// are compared case-insensitively. Postal codes are compared as typed. For example "dupont
        /// jean" matches Nom "Dupont" with Prenom "Jean" through the combined form.
        /// </summary>
        public ObservableCollection<Client> FilteredListeClients
        {
            get
            {
                if (string.IsNullOrEmpty(RechercheClientTxt))
                {
                    return ListeClients;
                }
                else
                {
                    return new ObservableCollection<Client>(ListeClients.Where(obj =>
                    (obj.Nom.ToLower().Contains(RechercheClientTxt.ToLower())
                    )
                    || (string.IsNullOrEmpty(obj.Prenom) == false && obj.Prenom.ToLower().Contains(RechercheClientTxt.ToLower()))
                    || ((obj.Nom.ToLower() + " " + obj.Prenom?.ToLower()).Contains(RechercheClientTxt.ToLower()))
                    || ((obj.Prenom?.ToLower() + " " + obj.Nom.ToLower()).Contains(RechercheClientTxt.ToLower()))
                    || (string.IsNullOrEmpty(obj.RaisonSociale) == false && obj.RaisonSociale.ToLower().Contains(RechercheClientTxt.ToLower()))
                    || (obj.AdresseClient.Any() && (obj.AdresseClient.Any(obj2 => (string.IsNullOrEmpty(obj2.Ville.ViCodepostal) == false && obj2.Ville.ViCodepostal.Contains(RechercheClientTxt)))))
                    || (obj.AdresseClient.Any() && (obj.AdresseClient.Any(obj2 => (string.IsNullOrEmpty(obj2.Ville.ViCommune) == false && obj2.Ville.ViCommune.ToLower().Contains(RechercheClientTxt.ToLower())))))
                    ));
                }
            }
        }
        #endregion

        #region RechercheClientTxt

        /// <summary>
        /// The <see cref="RechercheClientTxt" /> property's name.
        /// </summary>
        public const string RechercheClientTxtPropertyName = "RechercheClientTxt";

        private string _rechercheClientTxt = string.Empty;

        /// <summary>
        /// Sets and gets the RechercheClientTxt property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string RechercheClientTxt
        {
            get
            {
                return _rechercheClientTxt;
            }

            set
            {
                if (_rechercheClientTxt == value)
                {
                    return;
                }

                _rechercheClientTxt = value;
                RaisePropertyChanged(RechercheClientTxtPropertyName);

                // FilteredListeClients has no backing field, so this notification is what makes
                // the view read the filter again.
                RaisePropertyChanged(FilteredListeClientsPropertyName);

            }
        }
        #endregion

        #region Constructor
        public PopUpListClientPourTransfertViewModel(IDataService _dataService, IDialogService dialogService)
        {
            dataService = _dataService;
            _dialogService = dialogService;
        }
        #endregion

        /// <summary>
        /// Must run before the popup is shown: it fills the list from the data service's client
        /// values and resets the search so the full list appears.
        /// </summary>
        public void InitPopupClientViewModel()
        {
            ListeClients = new ObservableCollection<Client>(dataService.ListeClientsWithEtudes.Select(cl => cl.Value).ToList());

            RechercheClientTxt = string.Empty;
        }
    }
}
