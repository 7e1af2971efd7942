/*
 * Checks at startup whether a newer release of the application exists and, if so, makes a download
 * link visible. The constructor loads the parameter row and then calls LoadMaj. LoadMaj settles
 * the running version, then asks IsMajDispo, which goes through IsMajHttpDispo and
 * ObtenirVersionMaj to compare the web service's version against it. The fields MajLink and
 * VersionMaj are the shared state: the check fills them, and LoadMaj and DownloadMajCommand read
 * them afterwards. Separately, the view model listens to a static message-box event and dims the
 * window while a box is shown.
 */
using Welvovo.Model.Entity;
using TortaTix.Wpf.Extensions;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model;
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Ioc;
using CommunityToolkit.Mvvm.Input;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows;
using DataModelHttp = TortaTix.Wpf.ServiceWelvovoClients;

namespace TortaTix.Wpf.ViewModels
{
    public class DemarrageViewModel : ViewModelBase
    {
        private readonly IDataService _dataService;
        /// <summary>
        /// Starts as the executing assembly's version. LoadMaj then overwrites it with the App
        /// assembly's version, and IsMajLocaleDispo raises it as it finds newer files, so it is the
        /// bar that a candidate version must exceed.
        /// </summary>
        private Version VersionCourante = Assembly.GetExecutingAssembly().GetName().Version;
        private ObservableCollection<MajInfo> _InfosMaj;
        private RelayCommand _downloadMajCommand;

        // this observable property will be a bound property of the element
        public const string WindowOpacityPropertyName = "WindowOpacity";
        private double _WindowOpacity = 1.0;

        // this observable property will be a bound property of the element
        public const string TextMajPropertyName = "TextMaj";
        private string _textMaj = string.Empty;
        /// <summary>
        /// Empty means no update was found; a non-empty value is the target that
        /// ExecuteDownloadMajCommand opens.
        /// </summary>
        private string MajLink { get; set; }
        public string CodeClientWelvovo { get; private set; }
        private string MdpWelvovo { get; set; }
        private Parametres _parametres;
        private Visibility _visibilityMaj;

        public string Version => Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private Version VersionMaj { get; set; }

        public ObservableCollection<MajInfo> InfosMaj
        {
            get => _InfosMaj;
            set
            {
                if (value != _InfosMaj)
                {
                    _InfosMaj = value;
                    RaisePropertyChanged("InfosMaj");
                }
            }
        }

        public RelayCommand DownloadMajCommand
        {
            // The command is created on first access and reused afterwards, so bindings always get
            // the same instance.
            get => _downloadMajCommand ?? (_downloadMajCommand = new RelayCommand(ExecuteDownloadMajCommand));
        }

        /// <summary>
        /// Initializes a new instance of the DemarrageViewModel class.
        /// </summary>
        public DemarrageViewModel(IDataService dataService)
        {
            // The data service receives the client list before any parameters are read. First()
            // throws if GetParametres returns no row.
            var listClientsService = SimpleIoc.Default.GetInstance<IListClientsService>();
            dataService.SetDatas(listClientsService.Clients);
            _dataService = dataService;
            _parametres = _dataService.GetParametres().First();
            LoadMaj();
            // The subscription is made on a static event, so the handler stays registered for as
            // long as the event source holds it.
            IDialogServiceExtension.MessageBoxDisplayed += IDialogServiceExtension_MessageBoxDisplayed;
        }


        /// <summary>
        /// Check the availability of the software update
        /// </summary>
        private async void LoadMaj()
        {
            // The download area stays hidden unless a newer version is confirmed and the HideMAJ
            // setting allows it to be shown.
            VisibilityMaj = Visibility.Hidden;

            // This runs before any comparison, so every check measures against the App assembly
            // version. If reading that version fails, the value set by the field initializer is
            // kept.
            ObtenirVersionCommercialeActuelle(ref VersionCourante);
            CodeClientWelvovo = _dataService.GetParametres().First().CodeClientWelvovo;
            MdpWelvovo = _dataService.GetParametres().First().MdpWelvovo;

            // A missing HideMAJ key counts as "false". The value is lowercased before the test, so
            // "True" or "TRUE" also suppress the update, while any other text such as "yes" does
            // not.
            var HideMAJ = ConfigHelper.GetParametresV2()
                .ToList()
                .FirstOrDefault(p => p.Key == "HideMAJ").Value ?? "false";

            if (IsMajDispo() && HideMAJ.ToLower() != "true")
            {
                // VersionMaj was set during IsMajDispo, so the information list belongs to the
                // version that was just detected.
                InfosMaj = new ObservableCollection<MajInfo>(_dataService.GetMajInfos(VersionMaj));
                VisibilityMaj = Visibility.Visible;
                // Each entry adds its Outil, a line break, its Libelle and another line break, one
                // entry after another.
                StringBuilder sb = new StringBuilder();
                // Build nw informations
                foreach (MajInfo info in InfosMaj)
                    sb.Append(info.Outil + ": " + Environment.NewLine + info.Libelle + Environment.NewLine);

                TextMaj = "Télécharger la mise à jour";
                var messageInfo = sb.ToString();
            }
        }

        /// <summary>
        /// Indique s'il y a une mise à jour disponible
        /// </summary>
        /// <returns></returns>
        private bool IsMajDispo()
        {
            string cheminMaj = "https://downloads.example/telechargementMajVNext.ashx";

            if (IsCheminHttp(cheminMaj)) {
                return IsMajHttpDispo(cheminMaj);
            }
            else {
                return IsMajLocaleDispo(cheminMaj);
            }
        }

        /// <summary>
        /// Determine if a more recent version is avalaible
        /// </summary>
        /// <param name="cheminMaj">path for the new version installer folder</param>
        /// <returns>return true if a new version is avalaible</returns>
        private bool IsMajLocaleDispo(string cheminMaj)
        {
            // Both fields are reset first, so a run that finds nothing returns false with an empty
            // MajLink.
            MajLink = string.Empty; VersionMaj = new Version();

            string[] filePaths = Directory.GetFiles(cheminMaj);
            foreach (var filePath in filePaths)
            {
                Version versionFichier = ObtenirVersion(filePath);
                // VersionMaj keeps the newest file above the current version, so a later file wins
                // only if it is newer than every file accepted before it.
                if (versionFichier > VersionCourante && versionFichier > VersionMaj)
                {
                    MajLink = filePath;
                    VersionMaj = versionFichier;
                }
            }

            return MajLink != string.Empty;
        }

        /// <summary>
        /// Obtenir la version en fonction du nom de fichier
        /// </summary>
        /// <param name="nomFichier"></param>
        /// <returns></returns>
        private Version ObtenirVersion(string nomFichier)
        {
            Version FileVersion;
            // Example: "Setup_2.4.1.msi" gives the text between the last '_' and the last '.',
            // which is "2.4.1", and so Version 2.4.1. A name without '_' gives 0.0.
            if (nomFichier.LastIndexOf('_') >= 0)
            {
                try
                {
                    FileVersion = new Version(nomFichier.Substring(
                        nomFichier.LastIndexOf('_') + 1,
                        nomFichier.LastIndexOf('.') - nomFichier.LastIndexOf('_') - 1));
                }
                catch
                {
                    // A name with no '.' after the last '_', or with text that is not a version,
                    // throws here and falls back to 0.0. A version of 0.0 never beats the current
                    // one.
                    FileVersion = new Version();
                }
            }
            else
            {
                return new Version();
            }

            return FileVersion;
        }
        private bool IsCheminHttp(string adresse)
        {
            return adresse.StartsWith("http://") || adresse.StartsWith(@"https://");
        }

        /// <summary>
        /// Determine si une nouvelle version est disponible
        /// </summary>
        /// <param name="cheminMaj">url de la nouvelle version</param>
        /// <returns>Indique si une nouvelle version est disponible</returns>
        private bool IsMajHttpDispo(string cheminMaj)
        {
            MajLink = string.Empty;
            VersionMaj = ObtenirVersionMaj();
            if (VersionMaj > VersionCourante)
            {
                // The link adds the stored client parameters and the three-component version, for
                // example v=1.2.4, to the update address.
                MajLink = string.Format("{0}?cc={1}&p={2}&v={3}", cheminMaj, Uri.EscapeDataString(CodeClientWelvovo ?? string.Empty), Uri.EscapeDataString(MdpWelvovo ?? string.Empty), VersionMaj.ToString(3));
            }

            return MajLink != string.Empty;
        }

        /// <summary>
        /// Obtenir la version de la mise à jour(from service WEB)
        /// </summary>
        /// <returns></returns>
        private Version ObtenirVersionMaj()
        {
            try
            {
                DataModelHttp.ServiceWelvovoClientsClient service = new DataModelHttp.ServiceWelvovoClientsClient();

                //On utilise systématiquement le proxy par défaut. MAJ du proxy sera ensuite réalisé via l'url de télécharge .Etant donné le ref URL utilisé 
                //lors de l'accés au service Web le programme sera correctement mis à jour sans crash
                ((System.ServiceModel.BasicHttpBinding)service.Endpoint.Binding).UseDefaultWebProxy = true;

                var listConfig = ConfigHelper.GetParametresV2().ToList();
                // A PortProxy value that is not numeric throws here and ends in the catch, so no
                // update is reported.
                int port = Convert.ToInt32(listConfig.FirstOrDefault(p => p.Key == "PortProxy").Value);
                var adresseProxy = listConfig.FirstOrDefault(p => p.Key == "AdresseProxy");

                // When AdresseProxy has a value, System.Net.WebRequest.DefaultWebProxy is replaced
                // for the whole process, including later web requests made elsewhere.
                if (adresseProxy.Value!=null)
                    System.Net.WebRequest.DefaultWebProxy = ProxyHelper.CreerProxy(
                        adresseProxy.Value,
                        port,
                        listConfig.FirstOrDefault(p => p.Key == "LoginProxy").Value,
                        listConfig.FirstOrDefault(p => p.Key == "MdpProxy").Value,
                        listConfig.FirstOrDefault(p => p.Key == "DomainProxy").Value
                        );

                Version version = service.ObtenirVersionVNextMajDisponible(_parametres.CodeClientWelvovo, _parametres.MdpWelvovo, false);
                // The revision is dropped, so the value always has exactly three components before
                // IsMajHttpDispo compares it.
                return new Version(version.Major, version.Minor, version.Build);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                LogHelper.MessageInfo($"ucMaj.ObtenirVersionMaj()");
                // Any failure, whether in configuration, the proxy or the service call, returns
                // 0.0. That value is never greater than the current version, so the update stays
                // hidden.
                return new Version();
            }
        }
        private void ObtenirVersionCommercialeActuelle(ref Version version)
        {
            try
            {
                // The assembly version is assigned through the ref parameter. If this throws, the
                // caller's variable keeps its previous value.
                version = typeof(App).Assembly.GetName().Version;
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo($"LoginViewModel.ObtenirVersionComercialeActuelle()");
                LogHelper.MessageError(ex);
            }
        }

        /// <summary>
        /// Download the software update
        /// </summary>
        private void ExecuteDownloadMajCommand()
        {
            // Passing the link to Process.Start lets the shell open it with the default handler
            // for that address.
            Process.Start(new ProcessStartInfo(MajLink));
        }

        /// <summary>
        /// Gets the WindowOpacity property.
        /// </summary>
        public double WindowOpacity
        {
            get => _WindowOpacity;
            private set
            {
                // Notifications are raised only on a real change, so setting the same opacity
                // again does not disturb the bindings.
                if (_WindowOpacity == value) return;
                
                _WindowOpacity = value;
                RaisePropertyChanged(WindowOpacityPropertyName);
            }
        }

        /// <summary>
        /// Reset de WindowOpacity property
        /// </summary>
        public void ResetWindowOpacity()
        {
            WindowOpacity = 1.0;
        }

        /// <summary>
        /// Change WindowOpacity
        /// </summary>
        public void ChangeWindowOpacity()
        {
            WindowOpacity = 0.7;
        }

        /// <summary>
        /// Determine si on doit afficher la mise à jour
        /// </summary>
        public Visibility VisibilityMaj
        {
            get => _visibilityMaj;
            private set
            {
                _visibilityMaj = value;
                // This setter has no equality check, so every assignment raises a notification,
                // including LoadMaj's initial Hidden.
                this.RaisePropertyChanged(() => VisibilityMaj);
            }
        }

        /// <summary>
        /// Sets and gets the TextMaj property.
        /// </summary>
        public string TextMaj
        {
            get => _textMaj;
            set
            {
                if(_textMaj == value) return;

                _textMaj = value;
                RaisePropertyChanged(TextMajPropertyName);
            }
        }

        /// <summary>
        /// A value of true dims the window to 0.7 while a message box is open; false restores full
        /// opacity.
        /// </summary>
        private void IDialogServiceExtension_MessageBoxDisplayed(bool isDisplayed)
        {
            if (isDisplayed)
                ChangeWindowOpacity();
            else
                ResetWindowOpacity();
        }
    }
}
