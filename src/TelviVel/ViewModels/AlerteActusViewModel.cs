/*
 * Loads alert rows from an ASMX service at construction, trying one server and then the other
 * after a WebException. Each row becomes an Actus item plus up to three document links, and a full
 * copy of the items is kept for later filtering. The date range properties, ToutVoir and the
 * active-item setter rebuild the displayed list and the active item's links from those saved
 * lists. Choosing an item sends a telemetry event and a video address through the messenger.
 * Choosing a link turns its path into a web address, opens it and stamps the user's record. The
 * view learns of errors, clearing and closing only through messenger tokens.
 */
using Microsoft.ApplicationInsights.DataContracts;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Windows;
using System.Windows.Input;
using System.IO;
using ZendaTro;
using DataTable = System.Data.DataTable;
using TelviVel;
using Welvovo.Windows8AppUtils;
using TelviVel.sitewelvovo;
using TelviVel.Services;
using TelviVel.Model;
using ZendaTro.Welvovo.Core;
using System.Text;


namespace TelviVel.ViewModels
{
    public class AlerteActusViewModel : ViewModelBase
    {
        /// <summary>
        /// Taken from the application at construction and read again in SendEventTrackingTelemetry
        /// while it is still null, so events are dropped until the helper exists.
        /// </summary>
        ApplicationInsightHelper applicationInsightHelper;
        //Membres 
        private IDataService _dataService;
        /// <summary>
        /// Result of BDDSelectAL; only its ALERTES table is read.
        /// </summary>
        private DataSet dsAlertes;
        public UtilisateurModel _utilisateurCourant;
        private WebClient wb = new WebClient();
        private FileLinkActu _theFileLinkSelected;
        /// <summary>
        /// Every document link of every loaded item. The theActiveActu setter filters it by NumActu
        /// into theFileLinkList, so it must stay complete whatever the date filter shows.
        /// </summary>
        private List<FileLinkActu> theAllFileLinkList = new List<FileLinkActu>();
        /// <summary>
        /// Unfiltered copy of the loaded items, filled at the end of the constructor.
        /// SelectActusByDate and ToutVoir always rebuild theActusList from this copy, never from
        /// the list currently shown.
        /// </summary>
        private List<Actus> saveActusList = new List<Actus>();
        private bool _isVideoVisible;
        private bool _isNoActu;


        //Commandes
        public RelayCommand LoadFileCommand { get; set; }
        public RelayCommand LoadVideoCommand { get; set; }
        public RelayCommand CloseAlerteActusCommand { get; set; }
        public ICommand SelectedItemChangedCommand { get; set; }
        public ICommand GotFocusCommand { get; set; }
        public RelayCommand ToutVoirCommand { get; set; }


        /// <summary>
        /// Both ends start at now, so the range covers one day and SelectActusByDate leaves the
        /// list untouched until one end moves to another day.
        /// </summary>
        private DateTime dateDebut = DateTime.Now;
        public DateTime DateDebut
        {
            get { return dateDebut; }
            set
            {
                // A start later than the end is dropped with no change notification. Example: with
                // the end on day 10, choosing day 12 as the start leaves dateDebut as it was. The
                // comparison uses .Date, so the time of day never blocks a same-day choice.
                if (value.Date <= DateFin.Date)
                {
                    dateDebut = value;
                    // The filter runs before the notification, so listeners see the new start with
                    // the list already rebuilt.
                    SelectActusByDate();
                    RaisePropertyChanged(() => DateDebut);
                }
            }
        }
        private DateTime dateFin = DateTime.Now;
        public DateTime DateFin
        {
            get { return dateFin; }
            set
            {
                // Mirrors the DateDebut guard: an end before the start is ignored and raises no
                // notification.
                if (value.Date >= DateDebut.Date)
                {
                    dateFin = value;
                    SelectActusByDate();
                    RaisePropertyChanged(() => DateFin);
                }
            }
        }

        public UtilisateurModel UtilisateurCourant
        {
            get { return _utilisateurCourant; }
            set
            {
                _utilisateurCourant = value;
                RaisePropertyChanged(() => UtilisateurCourant);
            }
        }

        private ObservableCollection<Actus> _theActusList = new ObservableCollection<Actus>();
        /// <summary>
        /// The setter replaces the whole collection instead of editing it, and it notifies only
        /// when a different instance is assigned.
        /// </summary>
        public ObservableCollection<Actus> theActusList
        {
            get { return _theActusList; }
            set
            {
                if (value != _theActusList)
                {
                    _theActusList = value;
                    RaisePropertyChanged("theActusList");
                }
            }
        }

        private List<FileLinkActu> _theFileLinkList = new List<FileLinkActu>();
        /// <summary>
        /// Holds the active item's links only. It is always rebuilt as a new list, so the reference
        /// check in the setter raises the notification every time.
        /// </summary>
        public List<FileLinkActu> theFileLinkList
        {
            get { return _theFileLinkList; }
            set
            {
                if (value != _theFileLinkList)
                {
                    _theFileLinkList = value;
                    RaisePropertyChanged("theFileLinkList");
                }
            }
        }

        public FileLinkActu theFileLinkSelected
        {
            get { return _theFileLinkSelected; }
            set
            {
                if (value != _theFileLinkSelected)
                {
                    _theFileLinkSelected = value;
                    // Assigning a link opens it at once. Assigning null also runs the command, and
                    // LoadFile then returns straight away. Assigning the link already selected
                    // does nothing, so the same document opens again only after another selection.
                    LoadFileCommand.Execute(string.Empty); 
                    RaisePropertyChanged("theFileLinkSelected");
                }
            }
        }
        private Actus _theActiveActu = new Actus();

        public Actus theActiveActu
        {
            get { return _theActiveActu; }
            set
            {
                if (value != _theActiveActu)
                {
                    // Null is ignored, so clearing the selection in the view keeps the previous
                    // item active and its links listed.
                    if (value == null)
                        return;

                    // The Id of an item and the NumActu of a link both come from the AA_ID column.
                    var q = theAllFileLinkList.Where(obj => obj.NumActu == value.Id);

                    if (q != null)
                        theFileLinkList = new List<FileLinkActu>(q);

                    _theActiveActu = value;
                    // Clearing the link here means the previous item's selected document never
                    // carries over; LoadFile returns at once on null.
                    theFileLinkSelected = null;
                    // LoadVideo reads _theActiveActu, so it must run after the assignment above.
                    LoadVideo();
                    // The event name is the item's short date string, a slash, then its title.
                    if (_theActiveActu != null) SendEventTrackingTelemetry(_theActiveActu.Date + "/" + _theActiveActu.Title);
                    RaisePropertyChanged("theActiveActu");
                }
            }
        }
        
        /// <summary>
        /// Disposes the WebClient that raised the completed event.
        /// </summary>
        void Wb_DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            (sender as WebClient).Dispose();
        }
        public bool IsVideoVisible
        {
            get { return _isVideoVisible; }
            set
            {
                if (value != _isVideoVisible)
                {
                    _isVideoVisible = value;
                    RaisePropertyChanged("IsVideoVisible");
                }
            }
        }

        public bool IsNotVideoVisible
        {
            // Always the negation of IsVideoVisible.
            get { return IsVideoVisible ? false : true; }
        }

        public bool IsNoActu
        {
            get { return _isNoActu; }
            set
            {
                if (value != _isNoActu)
                {
                    _isNoActu = value;
                    RaisePropertyChanged("IsNoActu");
                    // IsActu has no field of its own, so its notification is raised here together
                    // with IsNoActu.
                    RaisePropertyChanged("IsActu");
                }
            }
        }

        public bool IsActu
        {
            get { return !IsNoActu; }
        }

        /// <summary>
        /// Loads everything synchronously. The commands are created first because setters used
        /// during loading execute LoadFileCommand.
        /// </summary>
        public AlerteActusViewModel(IDataService aDateService)
        {
            this._dataService = aDateService;
            applicationInsightHelper = App.theApplicationInsightHelper;
            this.UtilisateurCourant = this._dataService.GetUtilisateur();

            this.LoadFileCommand = new RelayCommand(LoadFile);
            this.LoadVideoCommand = new RelayCommand(LoadVideo);
            this.CloseAlerteActusCommand = new RelayCommand(CloseAlerteActus);
            SelectedItemChangedCommand = new RelayCommand<Actus>(ExecuteSelectedItemChanged);
            ToutVoirCommand = new RelayCommand(ToutVoir);
            GotFocusCommand = new RelayCommand(GotFocusSearchBox);

            DataRow[] Rows = null;
            try
            {
                Service1 monWebService = _dataService.GetWebService();
                // Proxy and credentials are applied before the URL is chosen. PreAuthenticate is
                // turned on only when a proxy login is configured.
                monWebService.Proxy = Proxy.CreerProxy(false, null);
                if (DorvoTor.myCredentialCache != null)
                    monWebService.Credentials = DorvoTor.myCredentialCache;
                if (!string.IsNullOrEmpty(DorvoTor.ObjFichierConfig.LoginProxy))
                    monWebService.PreAuthenticate = true;

                if (monWebService != null)
                {
                    // The shared ServeurAlternatifActif flag picks the first server to call, and
                    // the catch below then tries the other one.
                    if (DorvoTor.ServeurAlternatifActif)
                        monWebService.Url = "http://telechargements.welvovo.example/Alertes/WSAlertes/Service1.asmx";
                    else
                        monWebService.Url = "http://www.welvovo.example/Alertes/WSAlertes/Service1.asmx";

                    int r = 0;
                    dsAlertes = new DataSet();
                    try
                    {
                        // Only a WebException leads to the second attempt. Any other failure goes
                        // to the outer catch and is logged there.
                        dsAlertes = monWebService.BDDSelectAL();
                    }
                    catch (WebException ex)
                    {
                        LoggingManager.LogException(ex, "frmAlertes.frmAlertes_Load WS.BDDSelectAL 1ere tentative : ECHEC");
                        // The retry always targets the server that was not tried first. If it
                        // fails too, dsAlertes stays the empty DataSet created above, which has no
                        // ALERTES table.
                        if (!(DorvoTor.ServeurAlternatifActif))
                        {
                            monWebService.Url = "http://telechargements.welvovo.example/Alertes/WSAlertes/Service1.asmx";
                            try
                            {
                                dsAlertes = monWebService.BDDSelectAL();
                            }
                            catch (Exception e)
                            {
                                LoggingManager.LogException(e, "AlertesActusViewModel Constructor SERVEUR ALTERNATIF : ECHEC");
                            }
                        }
                        else
                        {
                            monWebService.Url = "http://www.welvovo.example/Alertes/WSAlertes/Service1.asmx";
                            try
                            {
                                dsAlertes = monWebService.BDDSelectAL();
                            }
                            catch (Exception e)
                            {
                                LoggingManager.LogException(e, "AlertesActusViewModel Constructor SERVEUR PRINCIPAL : ECHEC");
                            }
                        }
                    }
                    // et en cas de ""null"" donc d'échec de connexion on prévient l'utilisateur (suites logiques : licence et suite )
                    if (dsAlertes == null)
                    {
                        MessengerInstance.Send<string>("Erreur post-connexion à la base de donnée. Veuillez contacter Welvovo", "displayMessageBoxExclamation");
                    }
                    DataTable MiseAJour = new DataTable();
                    // The indexer returns null when the table is absent, and the Select calls
                    // below then throw into the outer catch, which logs the exception.
                    MiseAJour = dsAlertes.Tables["ALERTES"];


                    // filtrage dataset

                    DataRow ligne = null;
                    DataRow[] filtre = MiseAJour.Select("AA_TYPE='Active'");

                    // Unless TestProduction is exactly OUI, only rows whose AA_TYPE is Active or
                    // Archivée are kept. With OUI, every row is listed whatever its type.
                    if (DorvoTor.ObjFichierConfig.TestProduction != "OUI")
                    {
                        Rows = MiseAJour.Select("AA_TYPE='Archivée' OR AA_TYPE='Active'");
                    }
                    else
                    {
                        Rows = MiseAJour.Select();
                    }

                    int Total = Rows.Length;
                    theActusList.Clear();
                    theAllFileLinkList.Clear();

                    // With no rows, IsNoActu is set and the constructor returns before
                    // saveActusList is filled, so ToutVoir later also reports no items.
                    if (Total == 0)
                    {
                        IsNoActu = true;
                        return; ;
                    }


                    // pour chq news
                    for (r = 0; r <= Total - 1; r++)
                    {
                        ligne = Rows[r];
                        // on crée et on déclare les var de travail
                        int IDActu = -1;
                        // A database null is DBNull.Value, never null, so the is-int test is what
                        // leaves Id at -1 for a missing or non-integer AA_ID.
                        if (ligne["AA_ID"] != null && ligne["AA_ID"] is int)
                            IDActu = Convert.ToInt32(ligne["AA_ID"]);

                        string dateActu = string.Empty;
                        // A missing creation date leaves Date empty. SelectActusByDate parses this
                        // string back, so it relies on the current culture's short date format.
                        if (ligne["AA_DATECREA"] != null && ligne["AA_DATECREA"] is DateTime)
                            dateActu = Convert.ToDateTime(ligne["AA_DATECREA"]).ToShortDateString();

                        string sujetActu = string.Empty;
                        // DBNull.ToString gives an empty string, so missing text becomes empty
                        // instead of null.
                        if (ligne["AA_DESC"] != null)
                            sujetActu = ligne["AA_DESC"].ToString();

                        string titreActu = string.Empty;
                        if (ligne["AA_TITRE"] != null)
                        {
                            titreActu = ligne["AA_TITRE"].ToString();
                            // Newlines become spaces, so the title, which also goes into the
                            // telemetry event name, stays on one line.
                            titreActu = titreActu.Replace("\n", " ");
                        }


                        string videoActu = string.Empty;
                        if (ligne["AA_VIDEO"] != null)
                            videoActu = ligne["AA_VIDEO"].ToString();

                        Actus theActu = new Actus();
                        theActu.Id = IDActu;
                        theActu.Title = titreActu;
                        theActu.Date = dateActu;
                        theActu.Content = sujetActu;
                        theActu.Video = videoActu;
                        theActusList.Add(theActu);

                        // Reads up to three documents per row, from AA_DOC0 to AA_DOC2, with their
                        // titles in AA_TITLE_DOC0 to AA_TITLE_DOC2.
                        for (int k = 0; k <= 2; k++)
                        {
                            string theCurrentDoc = "AA_DOC" + k.ToString();
                            // Field<string> maps DBNull to null, so only document columns holding
                            // a value count. A document also needs a non-empty title, or it is
                            // skipped.
                            if (ligne.Field<string>(theCurrentDoc) != null)
                            {
                                string theCurrentTitle = "AA_TITLE_DOC" + k.ToString();
                                if (!string.IsNullOrEmpty(ligne.Field<string>(theCurrentTitle)))
                                {
                                    var filelink = new FileLinkActu();
                                    // NumActu reads AA_ID directly, so it equals the Id of the
                                    // item built above whenever that column holds an int.
                                    filelink.NumActu = ligne.Field<int>("AA_ID");
                                    filelink.Title = ligne.Field<string>(theCurrentTitle);
                                    filelink.Link = ligne.Field<string>(theCurrentDoc);
                                    if (!string.IsNullOrEmpty(filelink.Link))
                                    {

                                        FileInfo info = new FileInfo(filelink.Link);
                                        // FileInfo is used only for its extension. The extension
                                        // keeps its leading dot and its case, and the comparison
                                        // is exact. Example: a path ending report.pdf gets the pdf
                                        // note, while report.PDF and report.xlsx get no note.
                                        if (info.Extension == ".pdf")
                                        {
                                            filelink.Title += " (fichier au format pdf)";
                                        }
                                        else if (info.Extension == ".docx")
                                        {
                                            filelink.Title += " (fichier au format Word docx)";
                                        }
                                    }
                                    else
                                    {
                                        // An empty path still makes a link, whose title says the
                                        // file is missing. Selecting it leads LoadFile to report
                                        // the file as not found.
                                        filelink.Title += " (fichier absent - contactez Welvovo)";
                                    }
                                    theAllFileLinkList.Add(filelink);
                                }
                            }

                        }


                    }
                    // FIN TRAVAUX SUR LE DATATABLE
                    if (theActusList != null && theActusList.Any())
                    {
                        // on sauvegarde la liste complete des actualité
                        saveActusList = theActusList.ToList<Actus>();
                        // theActiveActu is still the instance created with its field, so this
                        // keeps only the links whose NumActu equals that instance's Id.
                        theFileLinkList = new List<FileLinkActu>(theAllFileLinkList.Where(obj => obj.NumActu == theActiveActu.Id));
                        theFileLinkSelected = null; ;
                    }                  
                }
                else
                {
                   // Reached when the data service gives no web service object.
                   NoActusMessage();
                }

            }
            catch (System.Net.WebException WbEx)
            {
                // The whole exception, including its message and stack trace, is added to the text
                // shown to the user.
                MessengerInstance.Send<string>("Web Service inaccessible..." + WbEx, "displayMessageBoxExclamation");
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "AlerteActusViewModel constructor : ");
            }
        }

        private void NoActusMessage()
        {
            MessengerInstance.Send<string>("Base de données introuvable ou connexion impossible...", "displayMessageBoxExclamation");
        }

        private void GotFocusSearchBox()
        {
            MessengerInstance.Send<string>(string.Empty, "clearSearchBox");
        }

        private void ExecuteSelectedItemChanged(Actus aActu)
        {
            theActiveActu = aActu;
        }

        private void SelectActusByDate()
        {
            // Does nothing when both ends fall on the same day. Otherwise it starts again from
            // saveActusList and keeps items whose parsed Date lies in the inclusive range; an
            // item without a date is left out.
            // Example: a start on day 3 and an end on day 5 keep the items dated 3, 4 and 5.
            if (dateDebut.Date != dateFin.Date)
            {
                theActusList = new ObservableCollection<Actus>(saveActusList);
                theActusList = new System.Collections.ObjectModel.ObservableCollection<Actus>
                            (theActusList.Where(obj => !string.IsNullOrEmpty(obj.Date) && DateTime.Parse(obj.Date).Date >= DateDebut.Date && DateTime.Parse(obj.Date).Date <= DateFin.Date));
            }
        }

        private void ToutVoir()
        {
            if (!(saveActusList.Any())) { IsNoActu = true; }
            else { IsNoActu = false; }
            // Reinitialisation des dates
            DateFin = DateTime.Now;
            DateDebut = DateTime.Now;
            // reinitialisation du clavier
            MessengerInstance.Send<string>(string.Empty, "clearSearchBox");
            // on recharge tout.
            theActusList = new ObservableCollection<Actus>(saveActusList);
            // blindage pour acceder au premier élément de suite sans cliquer et éviter une erreur si null
            theActiveActu = theActusList.FirstOrDefault<Actus>();
        }

        /// <summary>
        /// Checks only that a web service object exists; it does not repeat the constructor's load.
        /// Without a service it reports that there are no items.
        /// </summary>
        public void InitActus()
        {
            // Blindage sur la webservice
            if (this._dataService.GetWebService() != null)
            {
                ToutVoir();
            }
            else
            {
                IsNoActu = true;
                NoActusMessage();
            }
        }


        void CloseAlerteActus()
        {
            // The view is cleaned first, then the showUC message is sent.
            MessengerInstance.Send<string>(string.Empty, "cleanAlerteActuView");
            MessengerInstance.Send<string>(string.Empty, "showUC");

        }



        void LoadVideo()
        {
            try
            {
                StringBuilder url = new StringBuilder();
                // The translated address is sent on the loadVideo token without the web-address
                // check that LoadFile makes.
                url.Append(TraduireAdresseServeurWeb(theActiveActu.Video));
                MessengerInstance.Send<string>(url.ToString(), "loadVideo");

            }
            catch (System.Exception ex)
            {
                LoggingManager.LogException(ex, "AlerteActusViwModel.LoadVideo : ");
            }
        }

        #region Application Insights


        /// <summary>
        /// Reads the shared helper again when it was missing at construction. If it is still null,
        /// the event is dropped without any message.
        /// </summary>
        public void SendEventTrackingTelemetry(string eventMsg)
        {
            if (applicationInsightHelper == null)
            {
                applicationInsightHelper = App.theApplicationInsightHelper;
            }

            if (applicationInsightHelper != null)
            {
                EventTelemetry eventTelemetry = new EventTelemetry(eventMsg);
                applicationInsightHelper.TrackEvent(eventTelemetry);
            }
        }


        #endregion



        /// <summary>
        /// Runs on every change of theFileLinkSelected. Only http or https addresses are opened.
        /// DateLogiciel14 is stamped and saved only after Process.Start returns, which records that
        /// the user opened a document.
        /// </summary>
        void LoadFile()
        {
            try
            {
                if (theFileLinkSelected == null)
                    return;

                try
                {
                    string adresseFichier = TraduireAdresseServeurWeb(theFileLinkSelected.Link);
                    if (!EstAdresseWeb(adresseFichier))
                    {
                        MessengerInstance.Send<string>("Fichier " + theFileLinkSelected.Link + " introuvable", "displayMessageBoxExclamation");
                        return;
                    }
                    // With a URL, Process.Start hands it to the default web browser.
                    Process.Start(adresseFichier);
                    UtilisateurCourant.unUtilisateur.DateLogiciel14 = DateTime.Now;
                    UtilisateurCourant.unUtilisateur.Update();
                }
                catch
                {
                    // The bare catch turns any failure in this block, including one from Update,
                    // into the same not-found message.
                    MessengerInstance.Send<string>("Fichier " + theFileLinkSelected.Link + " introuvable", "displayMessageBoxExclamation");
                }
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "frmAlertes.Fichier_Click");
            }
        }

        /// <summary>
        /// Accepts only absolute http or https URIs. Relative paths, file paths and other schemes
        /// return false.
        /// </summary>
        private static bool EstAdresseWeb(string adresse)
        {
            Uri uri;
            return Uri.TryCreate(adresse, UriKind.Absolute, out uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps);
        }

        /// <summary>
        /// A path whose folder ends in uploads is rewritten to the same file name in the uploads
        /// folder of the active web server, and any other path is returned unchanged. Example: a
        /// server path ending in uploads plus note.pdf becomes the active server's uploads address
        /// followed by note.pdf.
        /// </summary>
        private string TraduireAdresseServeurWeb(string adresseLocaleServeur)
        {
            string serveurWebAdresse = String.Empty;
            string nomFichierAdresseLocale = String.Empty;
            try
            {
                //Récupérer le nom du fichier à traduire
                string cheminFichierAdresseLocale = System.IO.Path.GetDirectoryName(adresseLocaleServeur); ;
                nomFichierAdresseLocale = System.IO.Path.GetFileName(adresseLocaleServeur);
                // EndsWith is case-sensitive, so a folder named Uploads is left as it is. For a
                // null or root path GetDirectoryName returns null, and the resulting exception
                // falls into the catch, which returns the input.
                if (cheminFichierAdresseLocale.EndsWith("uploads"))
                {
                    //Si adresse serveur alternatif
                    if (DorvoTor.ServeurAlternatifActif)
                    {
                        return "http://telechargements.welvovo.example/Alertes/uploads/" + nomFichierAdresseLocale;
                    }
                    else
                    {
                        return "http://www.welvovo.example/Alertes/uploads/" + nomFichierAdresseLocale;
                    }
                }
                else
                {
                    return adresseLocaleServeur;
                }
            }
            catch (Exception e)
            {
                LoggingManager.LogException(e, "AlerteActusViewModel.TraduireAdresseServeurWeb");
                return adresseLocaleServeur;
            }
        }

        /// <summary>
        /// Creates or overwrites the file and writes the whole array. On any failure it prints the
        /// exception to the console and returns false.
        /// </summary>
        public bool ByteArrayToFile(string _FileName, byte[] _ByteArray)
        {
            try
            {
                System.IO.FileStream _FileStream = new System.IO.FileStream(_FileName, System.IO.FileMode.Create, System.IO.FileAccess.Write);

                _FileStream.Write(_ByteArray, 0, _ByteArray.Length);

                _FileStream.Close();

                return true;
            }
            catch (Exception _Exception)
            {
                Console.WriteLine("Exception caught in process: {0}", _Exception.ToString());
            }
            return false;
        }


        public override void Cleanup()
        {
            base.Cleanup();
        }
    }
}
