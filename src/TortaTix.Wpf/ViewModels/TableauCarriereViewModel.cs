/*
 * Backs the career-record grid of a study: it holds year-by-year rows in Carriere, imports them
 * from RIS, Agirc-Arrco and CARSAT PDF statements, shares quarters out between rows of one year,
 * totals quarters and points, flags missing or short years, saves the study and builds the Zoom
 * RIS PDF report. Imports normalise the rows, then recompute totals and validation. Carriere keeps
 * only rows whose regime group fits _gpesRegimes; the other imported rows go to
 * Item.AnneeCarrieres, and AnneesCarriereAutres is unioned with Carriere for gap checks, reports
 * and saving. Many steps are virtual hooks, and sibling view models are updated through
 * ViewModelLocator.
 */
using TortaTix.Wpf.Views.Windows;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Extensions;
using Syncfusion.UI.Xaml.Grid.Converter;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Implementations;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels;
using Welvovo.Controls.Base;
using Welvovo.Model.CalculPointsArccoAgirc;
using Welvovo.Model.Entity;
using Welvovo.Shared.Utils.RIS;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using HtmlAgilityPack;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.Win32;
using MvvmDialogs;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using Syncfusion.Pdf;
using Syncfusion.UI.Xaml.Charts;
using Syncfusion.UI.Xaml.Grid;
using Syncfusion.XlsIO;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using static MoreLinq.Extensions.DistinctByExtension;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using Welvovo.Model;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// The constructor is protected, so only subclasses are built. Each passes its own
    /// EGroupeRegimes filter, which decides which imported rows land in its Carriere grid and which
    /// go to Item.AnneeCarrieres.
    /// </summary>
    public class TableauCarriereViewModel : NavigationFrameViewModel<Etude>
    {
        #region Declaration

        protected const int AGE_MINIMUM_LEGAL_CARRIERE = 0;
        protected readonly IDataService _dataService;
        protected readonly IWebDataService _webDataService;
        protected readonly IDialogService _dialogService;
        protected readonly INotificationService _notificationService;
        protected readonly IDocumentService _documentService;

        public const string DataWebApiServicePropertyName = "DataWebApiService";
        /// <summary>
        /// Supplies ValeursValidationTrimestreCotise, the revenue thresholds behind every
        /// CalculerTrimestres call in this class, and it is passed to the revaluation and points
        /// helpers. The setter raises a change notice only when a different instance is assigned.
        /// </summary>
        private IDataWebApiService _dataWebApiService;
        public IDataWebApiService DataWebApiService
        {
            get => _dataWebApiService;
            set
            {
                if (_dataWebApiService == value)
                {
                    return;
                }
                _dataWebApiService = value;
                RaisePropertyChanged(DataWebApiServicePropertyName);
            }
        }

        /// <summary>
        /// The row that CompareAc compares against. ExecuteDeleteAnneeCarriereCommand sets it back
        /// to null, so a removed row can never count as a match.
        /// </summary>
        protected Welvovo.Model.Entity.AnneeCarriere _lastAnneeCarriere;

        /// <summary>
        /// The client's birth date, loaded in NavigateLoaded and passed to
        /// TableauCarriereHelper.CalculerRevenuRevalorise. It stays null until a study is loaded,
        /// or when the client has no birth date.
        /// </summary>
        protected DateTime? _dateNaissance;
        /// <summary>
        /// Flag set fixed by the subclass. During a RIS import, a row whose regime group is
        /// contained in these flags goes into Carriere; any other row replaces its same-year,
        /// same-regime match in Item.AnneeCarrieres.
        /// </summary>
        protected readonly EGroupeRegimes _gpesRegimes;

        /// <summary>
        /// Gets a value indicating whether is an import of Ris was initiated.
        /// </summary>
        /// <value>
        /// <c>true</c> if [an import is in progress]; otherwise, <c>false</c>.
        /// </value>
        protected bool _ImportEnCours { get; set; }

        /// <summary>
        /// Path of the last imported PDF after it was copied into App.PathRapports. SauvegarderRdC
        /// turns it into a Document record when the study is saved, and IsValid empties it
        /// afterwards, so each copied file is recorded at most once per save.
        /// </summary>
        private string ImportRISFilePath = string.Empty;

        /// <summary>
        /// Stores the injected services. It also subscribes this instance to messages of type
        /// Tuple&lt;AnneeCarriere, Type&gt;, but only those sent with the token "AnneeCarriere à
        /// comparer". Each such message is handed to the virtual AfficherToastDupliquerLigne hook.
        /// </summary>
        protected TableauCarriereViewModel(IDataService dataService, IWebDataService webDataService, IDataWebApiService dataWebApiService, IDialogService dialogService, INotificationService notificationService, EGroupeRegimes gpesRegimes, IDocumentService documentService)
        {
            _dataService = dataService;
            _webDataService = webDataService;
            _dataWebApiService = dataWebApiService;
            _dialogService = dialogService;
            _notificationService = notificationService;
            _gpesRegimes = gpesRegimes;
            _documentService = documentService;

            Messenger.Default.Register<Tuple<AnneeCarriere, Type>>(this, "AnneeCarriere à comparer", AfficherToastDupliquerLigne);
        }


        public const string MinYearsValuePropertyName = "MinYearsValue";
        /// <summary>
        /// Defaults to 80 years before the current year, and NavigateLoaded replaces it with the
        /// birth year, or 1920 when no birth date is set. ExecuteValidateCommand raises edited
        /// years up to this floor, and IsValid rejects rows below it.
        /// </summary>
        private int _minYearsValue = DateTime.Now.Year - 80;
        public int MinYearsValue
        {
            get => _minYearsValue;
            set
            {
                if (_minYearsValue == value)
                {
                    return;
                }
                _minYearsValue = value;
                RaisePropertyChanged(MinYearsValuePropertyName);
            }
        }

        public const string MaxYearsValuePropertyName = "MaxYearsValue";
        /// <summary>
        /// The last year a row may carry, which is the year before the current one.
        /// ExecuteAddAnneeCarriereCommand refuses to duplicate a row already at this year, and
        /// IsValid rejects rows above it.
        /// </summary>
        private int _maxYearsValue = DateTime.Now.Year - 1;
        public int MaxYearsValue
        {
            get => _maxYearsValue;
            set
            {
                if (_maxYearsValue == value)
                {
                    return;
                }
                _maxYearsValue = value;
                RaisePropertyChanged(MaxYearsValuePropertyName);
            }
        }

        public const string RegimesPropertyName = "Regimes";
        private List<Welvovo.Model.Entity.Regime> _regimes;
        public List<Welvovo.Model.Entity.Regime> Regimes
        {
            get
            {
                return _regimes;
            }
            set
            {
                if (_regimes == value)
                {
                    return;
                }
                _regimes = value;
                RaisePropertyChanged(RegimesPropertyName);
            }
        }



        public const string TotalTrimestresPropertyName = "TotalTrimestres";
        /// <summary>
        /// Held as text because the view shows it as is. CalculerTotalTrimestres writes the capped
        /// per-year sum into it through string interpolation.
        /// </summary>
        private string _TotalTrimestres = "";
        public string TotalTrimestres
        {
            get
            {
                return _TotalTrimestres;
            }
            set
            {
                if (_TotalTrimestres == value)
                {
                    return;
                }
                _TotalTrimestres = value;
                RaisePropertyChanged(TotalTrimestresPropertyName);
            }
        }

        public const string TotalTrimestresAssimilesPropertyName = "TotalTrimestresAssimiles";
        private int _totalTrimestresAssimiles;
        public int TotalTrimestresAssimiles
        {
            get
            {
                return _totalTrimestresAssimiles;
            }
            set
            {
                if (_totalTrimestresAssimiles == value)
                {
                    return;
                }
                // The combined total is computed from both backing fields and has no setter. Each
                // part's setter therefore also raises TotalTrimestresAssimilesOuEquivalents, so a
                // binding to the sum refreshes when either part changes.
                _totalTrimestresAssimiles = value;
                RaisePropertyChanged(TotalTrimestresAssimilesPropertyName);
                RaisePropertyChanged(TotalTrimestresAssimilesOuEquivalentsPropertyName);
            }
        }

        public const string TotalTrimestresEquivalentsPropertyName = "TotalTrimestresEquivalents";
        private int _totalTrimestresEquivalents;
        public int TotalTrimestresEquivalents
        {
            get
            {
                return _totalTrimestresEquivalents;
            }
            set
            {
                if (_totalTrimestresEquivalents == value)
                {
                    return;
                }
                _totalTrimestresEquivalents = value;
                RaisePropertyChanged(TotalTrimestresEquivalentsPropertyName);
                RaisePropertyChanged(TotalTrimestresAssimilesOuEquivalentsPropertyName);
            }
        }

        public const string TotalTrimestresAssimilesOuEquivalentsPropertyName = "TotalTrimestresAssimilesOuEquivalents";
        /// <summary>
        /// Sum of the two totals. Each total is already capped at 4 per year on its own, so this
        /// sum can exceed 4 for a year holding both assimilated and equivalent quarters.
        /// </summary>
        public int TotalTrimestresAssimilesOuEquivalents => _totalTrimestresAssimiles + _totalTrimestresEquivalents;

        /// <summary>
        /// Rows kept outside Carriere that are unioned with it for gap detection, the Zoom RIS
        /// report, FiltrerCarriere and the save in IsValid. It must be non-null before any of those
        /// run, because LINQ Union throws on a null source.
        /// </summary>
        protected ObservableCollection<AnneeCarriere> AnneesCarriereAutres { get; set; }

        public const string CarrierePropertyName = "Carriere";
        /// <summary>
        /// ImporterPointsAgircArrco replaces this collection wholesale with the one returned by the
        /// extractor. The setter raises the change notice so the grid rebinds to the new instance
        /// rather than to the discarded one.
        /// </summary>
        private ObservableCollection<AnneeCarriere> _carriere;
        public ObservableCollection<AnneeCarriere> Carriere
        {
            get
            {
                return _carriere;
            }
            set
            {
                if (_carriere == value)
                {
                    return;
                }
                _carriere = value;
                RaisePropertyChanged(CarrierePropertyName);
            }
        }


        /// <summary>
        /// Lancement des TextBox Points dans la première grille de points LURA du RDC
        /// </summary>
        protected virtual void EnabledPointsTxt()
        { }

        public const string IsTotauxPointsTxtEnabledPropertyName = "IsTotauxPointsTxtEnabled";
        private bool _IsTotauxPointsTxtEnabled;
        public bool IsTotauxPointsTxtEnabled
        {
            get
            {
                return _IsTotauxPointsTxtEnabled;
            }
            set
            {
                if (_IsTotauxPointsTxtEnabled == value)
                {
                    return;
                }
                _IsTotauxPointsTxtEnabled = value;
                RaisePropertyChanged(IsTotauxPointsTxtEnabledPropertyName);
            }
        }

        private RelayCommand<AnneeCarriere> _addAnneeCarriereCommand;
        public RelayCommand<AnneeCarriere> AddAnneeCarriereCommand
        {
            get
            {
                // Each command is created on first read and then cached. Later reads return the
                // same instance, so bindings and CanExecute subscriptions stay attached to one
                // object.
                return _addAnneeCarriereCommand
                    ?? (_addAnneeCarriereCommand = new RelayCommand<AnneeCarriere>(
                        ExecuteAddAnneeCarriereCommand));
            }
        }
        /// <summary>
        /// Appends the row that DuplicateAnneeCarriereSuivante builds from the selected row. A null
        /// selection or a row already at MaxYearsValue returns before the append, and telemetry is
        /// sent only when a row is actually added.
        /// </summary>
        private void ExecuteAddAnneeCarriereCommand(AnneeCarriere anneeCarriere)
        {
            var stopWatch = Stopwatch.StartNew();

            if (anneeCarriere == null || anneeCarriere.Annee == MaxYearsValue)
                return;

            Carriere.Add(anneeCarriere.DuplicateAnneeCarriereSuivante(null));

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(AddAnneeCarriereCommand)}"), stopWatch.Elapsed.TotalSeconds);
        }

        private RelayCommand<AnneeCarriere> _deleteAnneeCarriereCommand;
        public RelayCommand<AnneeCarriere> DeleteAnneeCarriereCommand
        {
            get
            {
                return _deleteAnneeCarriereCommand
                    ?? (_deleteAnneeCarriereCommand = new RelayCommand<AnneeCarriere>(
                        ExecuteDeleteAnneeCarriereCommand));
            }
        }
        private void ExecuteDeleteAnneeCarriereCommand(AnneeCarriere anneeCarriere)
        {
            var stopWatch = Stopwatch.StartNew();

            // Removes the row from the grid collection only; Item.AnneeCarrieres is not touched
            // here. _lastAnneeCarriere is reset, so the next CompareAc call cannot match the
            // removed row.
            Carriere.Remove(anneeCarriere);
            _lastAnneeCarriere = null;

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(DeleteAnneeCarriereCommand)}"),
                stopWatch.Elapsed.TotalSeconds);
        }

        private RelayCommand _EffacerTableauCarriereCommand;
        public RelayCommand EffacerTableauCarriereCommand
        {
            get
            {
                return _EffacerTableauCarriereCommand ?? (_EffacerTableauCarriereCommand = new RelayCommand(() =>
                {
                    // Nothing is removed unless the user answers Yes. Any other answer leaves both
                    // Item.AnneeCarrieres and Carriere as they were.
                    if (_dialogService.ShowMessageBox(this,
                            "Êtes-vous sûr de vouloir supprimer toutes les années carrières passées saisies ?",
                            "Espace Welvovo", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.None) == MessageBoxResult.Yes)
                    {
                        // The grid rows are first removed from Item.AnneeCarrieres while Carriere
                        // is still filled. Clearing Carriere first would leave nothing to
                        // enumerate, and the stale rows would remain in the study.
                        foreach (var annee in Carriere)
                        {
                            Item.AnneeCarrieres.Remove(annee);
                        }

                        Carriere.Clear();
                        // Passing null asks the points hook to recompute every total, now that the
                        // grid is empty.
                        GetTotauxPoints(null);
                    }
                }));
            }
        }

        protected RelayCommand _openSaisieExpressCommand;
        private RelayCommand _importCommand;
        public RelayCommand ImportCommand
        {
            get
            {
                return _importCommand
                    ?? (_importCommand = new RelayCommand(
                                          ExecuteImportCommand));
            }
        }
        /// <summary>
        /// The overwrite prompt appears only when the grid already has rows. The file dialog opens
        /// only after a Yes, or when the grid is empty. Any exception is logged, reported as a
        /// non-fatal exception and rethrown. The finally block always clears IsBusy, restores the
        /// window opacity and sends the duration.
        /// </summary>
        private void ExecuteImportCommand()
        {
            var stopWatch = Stopwatch.StartNew();
            try
            {
                IsBusy = true;
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                string fileName = string.Empty;
                // Reads as Count == 0 || (Count > 0 && answer == Yes), since && binds tighter than
                // ||. With an empty grid no question is asked. With three rows, a No answer makes
                // importer false and the file dialog is skipped.
                bool? importer = Carriere.Count == 0
                                 || Carriere.Count > 0
                                 && _dialogService.ShowMessageBox(this,
                                                  "Votre relevé de carrière contient déjà des données. Si vous importez un RIS, vous allez d'écraser ces données. Voulez-vous continuer ?",
                                                  "Avertissement : Relevé de carrière non vierge",
                                                  MessageBoxButton.YesNo,
                                                  MessageBoxImage.Warning,
                                                  MessageBoxResult.None) == MessageBoxResult.Yes;

                var settings = new OpenFileDialogSettings
                {
                    InitialDirectory =
                                       Environment.GetFolderPath(
                                           Environment.SpecialFolder.Personal),
                    Filter = "Documents PDF (*.pdf)|*.pdf",
                    Title = "Document PDF à importer",
                    FileName = fileName
                };

                if (importer == true)
                {
                    if (_dialogService.ShowOpenFileDialog(this, settings) == true)
                    {
                        fileName = settings.FileName;
                    }
                }

                // Both collections are emptied before parsing starts. A rejected or failed import
                // therefore leaves the grid empty rather than restoring the previous rows.
                if (!string.IsNullOrEmpty(fileName))
                {
                    // Reset Carriere
                    Item.AnneeCarrieres.Clear();
                    Carriere.Clear();
                    ImporterCarriere(fileName);
                }
                else
                {
                    // Reached on a No answer, on a cancelled file dialog, or on an empty file
                    // name. All three cases show the same cancellation notice.
                    _notificationService.Show(string.Empty, "L'import  a été annulé par l'utilisateur", "/TortaTix;component/images/information.png");
                }
            }
            catch (Exception e)
            {
                // The format places the message, then the exception source, then the stack trace,
                // each on its own line. The argument order in the call differs from the order in
                // the output.
                TortaTix.Wpf.Helpers.LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, e.Message, e.StackTrace, e.Source));
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }
            finally
            {
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(ImportCommand)}"),
                    stopWatch.Elapsed.TotalSeconds);
            }
        }

        private RelayCommand _zoomRISCommand;
        public RelayCommand ZoomRISCommand
        {
            get
            {
                return _zoomRISCommand
                    ?? (_zoomRISCommand = new RelayCommand(ExecuteZoomRISCommand));
            }
        }
        /// <summary>
        /// The report needs at least one row across Carriere and AnneesCarriereAutres. With none, a
        /// message is shown and the popup is not opened.
        /// </summary>
        private void ExecuteZoomRISCommand()
        {
            if (!Carriere.Union(AnneesCarriereAutres).ToList().Any())
            {
                _dialogService.ShowMessageBox(this, "Attention, le rapport ne peut être généré que lorsque la carrière passée a été complétée !",
                    "Zoom Carrière", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                return;
            }

            ModalViewModel viewModel = ViewModelLocator.ModalVM;
            PopupZoomRisViewModel control = new PopupZoomRisViewModel();
            // The shared modal window hosts a fresh PopupZoomRisViewModel. The dialog service is
            // then cast to its concrete DialogService type to reach the ShowDialog overload that
            // takes the extra bool argument.
            viewModel.ViewModelControl = control;
            viewModel.Title = "Zoom Carrière";

            ((TortaTix.Wpf.Services.Implementations.DialogService)_dialogService).ShowDialog<ModalWindow>(this, viewModel, false);
        }

        /// <summary>
        /// Builds the Zoom RIS report. It validates the combined rows and collects their errors,
        /// asks the web service for two rubriques, and computes acquired quarters and an anomaly
        /// rate, which are saved on the client. It then renders two chart PNGs, fills the HTML
        /// template, converts it to PDF, saves it and opens it. The main window's busy flag is
        /// lowered before the PDF conversion starts.
        /// </summary>
        public async Task CreateRapportZoomRis()
        {
            ViewModelLocator.MainWindowVM.IsBusy = true;
            ViewModelLocator.MainWindowVM.SpinnerText = "Rapport en cours de construction...";

            // Union removes duplicates by AnneeCarriere equality, so a row present in both
            // collections is counted once in every statistic below.
            List<AnneeCarriere> carriereTemp = Carriere.Union(AnneesCarriereAutres).ToList();
            // The list overload of ValiderCarriere sorts a copy but writes external errors onto
            // the same row objects. GetErrors then copies those errors into each row's Errors
            // list, which the anomaly count reads, so these two calls must come in this order.
            ValiderCarriere(carriereTemp);
            this.GetErrors(carriereTemp);

            Client client = _dataService.GetClient(Item.IdClient);

            // Formats the study answers, the combined rows, a default Hypothese and the client for
            // the web calculation. Only the two rubriques listed next are requested.
            CalculRetraiteJsonFormatter calculRetraite = new CalculRetraiteJsonFormatter(Item.Reponses, carriereTemp, new Hypothese(), client, false, 0, Item);
            calculRetraite.GetReponsesClient(client);
            calculRetraite.LesRubriquesACalculer = new List<TortaTix.Wpf.Asserts.JsonFormatter.RubriqueACalculer>
            {
                new TortaTix.Wpf.Asserts.JsonFormatter.RubriqueACalculer(119473),
                new TortaTix.Wpf.Asserts.JsonFormatter.RubriqueACalculer(446542),
            };

            var rubriques = await _webDataService.ValidateRubriques(calculRetraite);
            // Only the first returned rubrique is used, and it is converted to an int for
            // NombreTrimestresTxPlein. With no result, the value already stored on the client is
            // kept.
            if (rubriques != null && rubriques.Any())
            {
                client.NombreTrimestresTxPlein = ConversionHelper.ConvertStringToInt(rubriques[0].Valeur);
            }

            // The career end is the highest year present. It bounds the grouping below and sets
            // the 31 December reference date given to GetTrimestresEcimes.
            int dateFinCarriere = carriereTemp.OrderBy(ac => ac.Annee).Last().Annee;
            // Keeps the rows up to the last year, leaves out the MSA_CES and MSA_CC_S acronyms,
            // and keeps a row only when its regime's quarter type is contained in COTISE |
            // ASSIMILE. The rows are then grouped by year in ascending order.
            var newTrimestresList = carriereTemp.Where(obj => obj.Annee <= dateFinCarriere
                                                              && obj.Regime.Acronyme != "MSA_CES"
                                                              && obj.Regime.Acronyme != "MSA_CC_S"
                                                              && (ETypeTrimestres.Cotisés | ETypeTrimestres.Assimilés).HasFlag(obj.Regime.TypeTrimestresDuRegime))
                                              .GroupBy(obj => obj.Annee)
                                              .OrderBy(obj => obj.Key).ToList();
            client.NombreTrimestresAcquis = (int?)RetraiteHelper.GetTrimestresEcimes(new DateTime(dateFinCarriere, 12, 31), newTrimestresList);

            // Cast to float so that the division below is not an integer division. With an int, 5
            // / 20 would give 0 instead of 0.25.
            var countAll = (float)carriereTemp.Count;
            // Counts error strings, not rows, so one row can add several. Errors that start with
            // "Le revenu est égal au PASS" are left out.
            var countErrors = carriereTemp.Where(ac => ac.Errors.Any())
                                          .SelectMany(ac => ac.Errors)
                                          .Where(err => !err.StartsWith("Le revenu est égal au PASS"))
                                          .Count();
            // Percentage rounded to an integer. With 20 rows and 5 counted errors, 5 / 20 × 100 =
            // 25. With 30 errors over 20 rows it reaches 150, which the next line stores on the
            // client as 100.
            var txAnomaliesRis = Math.Round((countErrors / countAll) * 100, 0);
            client.TxAnomaliesRis = txAnomaliesRis < 100 ? (int)txAnomaliesRis : 100;

            _dataService.SauvegarderClientAvecAdresse(client);

            // Bar chart data: the first column is the acquired quarters, the second the quarters
            // needed for the full rate. CreateGraphics reads them by index 0 and 1.
            List<ObjectChartZoomRis> datas = new List<ObjectChartZoomRis>
            {
                new ObjectChartZoomRis{XProperty=string.Empty, YProperty=client.NombreTrimestresAcquis.Value },
                new ObjectChartZoomRis{XProperty=string.Empty, YProperty=client.NombreTrimestresTxPlein.Value}
            };

            // Donut data: the first slice is the share without anomalies, floored at 0, and the
            // second is the anomaly rate. The second slice is not capped, so at 150 the slices are
            // 0 and 150.
            List<ObjectChartZoomRis> datas2 = new List<ObjectChartZoomRis>
            {
                new ObjectChartZoomRis{XProperty=string.Empty, YProperty= (int)(100-txAnomaliesRis >= 0 ? 100 - txAnomaliesRis : 0) },
                new ObjectChartZoomRis{XProperty=string.Empty, YProperty= (int)txAnomaliesRis}
            };

            this.CreateGraphics(ETypeOfChart.zoomRISBarChart, datas);
            this.CreateGraphics(ETypeOfChart.zoomRISDonutChart, datas2);

            string templateUri = "TortaTix.Wpf.Rapports.ZOOMRIS.RapportZoomRis.html";
            string fileName = "RapportZoomRis";
            // Working folder for the HTML report. The chart images go to App.PathRapports +
            // "Temp\\ZoomRis\\", built by plain concatenation in CreateGraphics.
            string folderPath = Path.Combine(App.PathRapports, "temp/ZoomRIS");


            // The document service reads the rows from Item. Item.AnneeCarrieres is therefore
            // replaced by the combined list before the template is filled.
            Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(carriereTemp);

            DocumentsHelpers.CopyFonts();

            HtmlDocument doc = _documentService.CreerDocumentHtml(templateUri, fileName, Item,
                null, ETypesDeDocument.ZOOMRIS, zoomRIS: true);

            // Copies the report's static resources from the Rapports\ZoomRIS folder under the
            // application base directory into the working folder, next to the generated HTML, so
            // the page's relative references resolve.
            var dirToCopy = new StringBuilder();
            dirToCopy.Append(AppDomain.CurrentDomain.BaseDirectory);
            dirToCopy.Append("\\Rapports\\ZoomRIS");

            DirectoryInfo dirInfo = new DirectoryInfo(dirToCopy.ToString());
            DirectoryInfo folder = new DirectoryInfo(folderPath);
            DocumentsHelpers.CopyDirectory(dirInfo, folder);

            string pathRapport = Path.Combine(folderPath.ToString(), fileName + ".html");

            Document document = new Document
            {
                DateCreation = DateTime.Now,
                IdClient = Item.IdClient,
                IdEtude = Item.Id,
                NomDocument = pathRapport,
            };

            // IdEtude is read again from Item.Id after SauvegarderEtude, so the HTML document
            // record carries the study Id as it stands once the study is saved.
            _dataService.SauvegarderEtude(Item, true, false);
            document.IdEtude = Item.Id;
            _documentService.SauvegarderDocumentHtml(doc, document);

            ViewModelLocator.MainWindowVM.IsBusy = false;
            // The 10 is passed to ConvertirHtmlEnPdf along with the portrait orientation. A null
            // result means the conversion failed and leads to the error message further down.
            PdfDocument pdf = _documentService.ConvertirHtmlEnPdf(pathRapport, PdfPageOrientation.Portrait, 10);
            if (pdf != null)
            {
                // Final name is RapportZoomRis_{clientId}_{studyId}.pdf under
                // App.PathRapports\SR\ZoomRIS. Directory.CreateDirectory does nothing when the
                // folder already exists.
                document.NomDocument = Path.Combine(string.Concat(App.PathRapports, "\\SR\\ZoomRIS"), (fileName + "_" + client.Id.ToString() + "_" + Item.Id.ToString() + ".pdf"));
                document.IdClient = client.Id;
                document.IdEtude = Item.Id;
                document.TypeDoc = (int)ETypesDeDocument.TypePdfComp;

                System.IO.Directory.CreateDirectory(string.Concat(App.PathRapports, "\\SR\\ZoomRIS"));
                if (!_documentService.SauvegarderDocumentPdf(pdf, document))
                {
                    _dialogService.ShowMessageBox(this, "Une erreur s'est produite lors de la sauvegarde du document, veuillez recommencer. Si le problème persiste contactez Welvovo", "Erreur de sauvegarde", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                    return;
                }

                // Opens the saved PDF with its default program through the shell.
                Process.Start(document.NomDocument);
            }
            else
            {
                _dialogService.ShowMessageBox(this, "Une erreur s'est produite lors de la conversion du document en PDF. Si le problème persiste contactez Welvovo", "Erreur de conversion PDF", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
            }
        }
        /// <summary>
        /// Rebuilds each row's Errors list from all of its ExternalErrors. The lists are cleared
        /// first, so repeated calls do not pile up. A message that appears under several keys is
        /// added only once.
        /// </summary>
        private void GetErrors(List<AnneeCarriere> carriereTemp)
        {
            carriereTemp
                .ForEach(ac => ac.Errors.Clear());

            foreach (AnneeCarriere ac in carriereTemp)
            {
                if (ac.ExternalErrors.Values.Any(v => v.Any()))
                {
                    foreach (List<string> value in ac.ExternalErrors.Values.Where(v => v.Any()))
                    {
                        value.ForEach(error =>
                        {
                            if (!ac.Errors.Contains(error))
                            {
                                ac.Errors.Add(error);
                            }
                        });
                    }
                }
            }
        }

        /// <summary>
        /// Renders one off-screen Syncfusion chart to a PNG named after the chart type, for example
        /// zoomRISBarChart.png. It stores the path on CarriereVM for the report template to use.
        /// datas must hold at least two items, read by index 0 and 1.
        /// </summary>
        private void CreateGraphics(ETypeOfChart typeOfChart, List<ObjectChartZoomRis> datas)
        {
            string templatefolder = "Temp\\ZoomRis\\";

            // Plain concatenation, so App.PathRapports must end with a path separator for the
            // images to land in a Temp\ZoomRis subfolder.
            string folderPath = App.PathRapports + templatefolder;
            if (!Directory.Exists(folderPath))
            {
                Directory.CreateDirectory(folderPath);
            }

            switch (typeOfChart)
            {
                case ETypeOfChart.zoomRISBarChart:

                    // Each value gets its own series, so the two columns can have separate colours
                    // and label styles.
                    List<ObjectChartZoomRis> items = new List<ObjectChartZoomRis>();
                    items.Add(datas[0]);

                    List<ObjectChartZoomRis> items2 = new List<ObjectChartZoomRis>();
                    items2.Add(datas[1]);

                    ColumnSeries columnRdc = new ColumnSeries()
                    {
                        ItemsSource = items,
                        XBindingPath = "XProperty",
                        YBindingPath = "YProperty",
                        Interior = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#ecf7f7")),
                        StrokeThickness = 0
                    };

                    // The value label sits above the column, and the 85-unit top margin moves it
                    // down into the bar. Its colour is the opposite of the bar's fill so that it
                    // stays readable.
                    var verticalAxisColumn = new ChartAdornmentInfo
                    {
                        ShowLabel = true,
                        Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#282a40")),
                        FontSize = 45,
                        AdornmentsPosition = AdornmentsPosition.Top,
                        Margin = new Thickness(0, 85, 0, 0),
                        Background = Brushes.Transparent
                    };

                    columnRdc.AdornmentsInfo = verticalAxisColumn;

                    ColumnSeries columnTxPlein = new ColumnSeries()
                    {
                        ItemsSource = items2,
                        XBindingPath = "XProperty",
                        YBindingPath = "YProperty",
                        Interior = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#282a40")),
                        StrokeThickness = 0
                    };

                    var verticalAxisColumn2 = new ChartAdornmentInfo()
                    {
                        ShowLabel = true,
                        Foreground = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#ecf7f7")),
                        FontSize = 45,
                        AdornmentsPosition = AdornmentsPosition.Top,
                        Margin = new Thickness(0, 85, 0, 0),
                        Background = Brushes.Transparent
                    };

                    columnTxPlein.AdornmentsInfo = verticalAxisColumn2;

                    SfChart sfChart = new SfChart()
                    {
                        FontFamily = (FontFamily)Application.Current.Resources["PoliceDemi"],
                        Legend = null,
                        Background = Brushes.Transparent,
                        Width = 500,
                        Height = 700,
                    };

                    sfChart.Series.Add(columnRdc);
                    sfChart.Series.Add(columnTxPlein);


                    sfChart.Foreground = Brushes.Transparent;
                    // The chart is never added to a visual tree, so WPF lays it out only through
                    // these explicit Measure and Arrange calls. Without them Save would render an
                    // empty image.
                    sfChart.Measure(new Size(sfChart.Width, sfChart.Height));
                    sfChart.Arrange(new Rect(0, 0, sfChart.Width, sfChart.Height));
                    // The value axis is hidden and both sets of grid lines are turned off. Only
                    // the bars and their labels appear in the image.
                    sfChart.SecondaryAxis.Visibility = Visibility.Collapsed;
                    sfChart.SecondaryAxis.IncludeStripLineRange = false;
                    sfChart.SecondaryAxis.ShowGridLines = false;
                    sfChart.PrimaryAxis.ShowGridLines = false;

                    string imagefilenameTrimGraph = folderPath + typeOfChart.ToString() + ".png";
                    sfChart.Save(folderPath + typeOfChart.ToString() + ".png");
                    ViewModelLocator.CarriereVM.PathTrimestresGraph = imagefilenameTrimGraph;

                    break;

                case ETypeOfChart.zoomRISDonutChart:

                    // Both values go into one doughnut series. The custom palette colours them in
                    // list order: light for the share without anomalies, dark for the anomaly
                    // share.
                    List<ObjectChartZoomRis> datasDonutChart = new List<ObjectChartZoomRis>() { datas[0], datas[1] };

                    DoughnutSeries doughnutSeries = new DoughnutSeries()
                    {
                        ItemsSource = datasDonutChart,
                        XBindingPath = "XProperty",
                        YBindingPath = "YProperty",
                        ColorModel = new ChartColorModel { CustomBrushes = new List<Brush>() { new SolidColorBrush((Color)ColorConverter.ConvertFromString("#ecf7f7")), new SolidColorBrush((Color)ColorConverter.ConvertFromString("#282a40")) } },
                        Palette = ChartColorPalette.Custom
                    };

                    SfChart sfChartDonut = new SfChart()
                    {
                        FontFamily = (FontFamily)Application.Current.Resources["PoliceDemi"],
                        Legend = null,
                        Background = Brushes.Transparent,
                        Width = 500,
                        Height = 700,
                    };

                    sfChartDonut.Series.Add(doughnutSeries);

                    sfChartDonut.Measure(new Size(sfChartDonut.Width, sfChartDonut.Height));
                    sfChartDonut.Arrange(new Rect(0, 0, sfChartDonut.Width, sfChartDonut.Height));

                    string filenameDonut = folderPath + typeOfChart.ToString() + ".png";
                    sfChartDonut.Save(filenameDonut);
                    ViewModelLocator.CarriereVM.PathPourcentageAnomalieGraph = filenameDonut;

                    break;
            }
        }

        private RelayCommand _ImportAgircArrcoCommand;
        public RelayCommand ImportAgircArrcoCommand => _ImportAgircArrcoCommand ?? (_ImportAgircArrcoCommand = new RelayCommand(ExecuteImportAgircArrcoCommand));
        public const string IsBusyAgircArrcoPropertyName = "IsBusyAgircArrco";
        private bool _IsBusyAgircArrco = false;
        public bool IsBusyAgircArrco
        {
            get
            {
                return _IsBusyAgircArrco;
            }
            set
            {
                if (_IsBusyAgircArrco == value)
                {
                    return;
                }
                _IsBusyAgircArrco = value;
                RaisePropertyChanged(IsBusyAgircArrcoPropertyName);
            }
        }
        /// <summary>
        /// Same pattern as the RIS import, but it never asks to overwrite: an information message
        /// is always shown first, then the file dialog. Busy state, opacity, logging and telemetry
        /// are handled as in ExecuteImportCommand.
        /// </summary>
        private void ExecuteImportAgircArrcoCommand()
        {
            var stopWatch = Stopwatch.StartNew();
            try
            {
                IsBusyAgircArrco = true;
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                string fileName = string.Empty;

                _dialogService.ShowMessageBox(this,
                    "L'import des points Agirc-Arrco vient en complément de l'import ou de la saisie d'un relevé de carrière." + Environment.NewLine + "Si des points sont déjà présents, ils seront remplacés par ceux qui seront importés.",
                    "Avertissement : Import complémentaire des points Agirc-Arrco",
                    MessageBoxButton.OK,
                    MessageBoxImage.Asterisk,
                    MessageBoxResult.None);

                var settings = new OpenFileDialogSettings
                {
                    InitialDirectory =
                                      Environment.GetFolderPath(
                                          Environment.SpecialFolder.Personal),
                    Filter = "Documents PDF (*.pdf)|*.pdf",
                    Title = "Document PDF à importer",
                    FileName = fileName
                };

                if (_dialogService.ShowOpenFileDialog(this, settings) == true)
                {
                    fileName = settings.FileName;
                }

                if (!string.IsNullOrEmpty(fileName))
                {
                    ImporterPointsAgircArrco(fileName);
                }
                else
                {
                    _notificationService.Show(string.Empty, "L'import  a été annulé par l'utilisateur", "/TortaTix;component/images/information.png");
                }
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, e.Message, e.StackTrace, e.Source));
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }
            finally
            {
                IsBusyAgircArrco = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(ImportAgircArrcoCommand)}"),
                    stopWatch.Elapsed.TotalSeconds);
            }
        }

        private RelayCommand _ImportReleveCARSATCommand;
        public RelayCommand ImportReleveCARSATCommand => _ImportReleveCARSATCommand ?? (_ImportReleveCARSATCommand = new RelayCommand(ExecuteImportReleveCARSATCommand));
        public const string IsBusyReleveCARSATPropertyName = "IsBusyReleveCARSAT";
        private bool _IsBusyReleveCARSAT;
        public bool IsBusyReleveCARSAT
        {
            get
            {
                return _IsBusyReleveCARSAT;
            }
            set
            {
                if (_IsBusyReleveCARSAT == value)
                {
                    return;
                }
                _IsBusyReleveCARSAT = value;
                RaisePropertyChanged(IsBusyReleveCARSATPropertyName);
            }
        }
        /// <summary>
        /// Shows the CARSAT information message, then the file dialog, and passes the chosen path
        /// to ImporterReleveCARSAT. A cancelled dialog only shows a notice. Exceptions are logged
        /// and rethrown, and the finally block resets the busy flag and the window opacity.
        /// </summary>
        private void ExecuteImportReleveCARSATCommand()
        {
            var stopWatch = Stopwatch.StartNew();
            try
            {
                IsBusyReleveCARSAT = true;
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                string fileName = string.Empty;
                var settings = new OpenFileDialogSettings
                {
                    InitialDirectory =
                                      Environment.GetFolderPath(
                                          Environment.SpecialFolder.Personal),
                    Filter = "Documents PDF (*.pdf)|*.pdf",
                    Title = "Document PDF à importer",
                    FileName = fileName
                };
                _dialogService.ShowMessageBox(this,
                    "L'import du relevé CARSAT vient en complément de l'import ou de la saisie d'un relevé de carrière." + Environment.NewLine + "les revenus déjà présents seront remplacés par ceux qui seront importés.",
                    "Avertissement : Import complémentaire du relevé CARSAT",
                    MessageBoxButton.OK,
                    MessageBoxImage.Asterisk,
                    MessageBoxResult.None);
                if (_dialogService.ShowOpenFileDialog(this, settings) == true)
                {
                    fileName = settings.FileName;
                }
                if (!string.IsNullOrEmpty(fileName))
                {
                    ImporterReleveCARSAT(fileName);
                }
                else
                {
                    _notificationService.Show(string.Empty, "L'import a été annulé par l'utilisateur", "/TortaTix;component/images/information.png");
                }
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, e.Message, e.StackTrace, e.Source));
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }
            finally
            {
                IsBusyReleveCARSAT = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(ExecuteImportReleveCARSATCommand)}"),
                    stopWatch.Elapsed.TotalSeconds);
            }
        }

        protected RelayCommand<SfDataGrid> _ExportRdcCommand;
        public RelayCommand<SfDataGrid> ExportRdcCommand
        {
            get
            {
                return _ExportRdcCommand
                    ?? (_ExportRdcCommand = new RelayCommand<SfDataGrid>(
                                           ExecuteExportRdcCommand));
            }
        }
        /// <summary>
        /// Builds the workbook from the grid, removes more columns, then asks where to save.
        /// Syncfusion column indexes start at 1 and later columns shift left after each deletion.
        /// So (7, 2) refers to the sheet as it stands after (3, 2) has already removed two columns.
        /// </summary>
        protected virtual void ExecuteExportRdcCommand(SfDataGrid dataGridRdC)
        {
            var stopWatch = Stopwatch.StartNew();
            try
            {
                IWorkbook workbook = CreateFichierExport(dataGridRdC);

                IWorksheet worksheet = workbook.Worksheets[0];
                worksheet.DeleteColumn(3, 2);
                worksheet.DeleteColumn(7, 2);

                SaveFichierExport(workbook);

                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(ExecuteExportRdcCommand)}"),
                    stopWatch.Elapsed.TotalSeconds);
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);

                throw;
            }
        }

        /// <summary>
        /// Création d'un fochier pour export de la data grid des Reléves de carrières
        /// </summary>
        /// <param name="dataGridRdC"></param>
        /// <return>IWorkbook</return>
        protected virtual IWorkbook CreateFichierExport(SfDataGrid dataGridRdC)
        {
            // Template columns bound to "Regime" are remapped to "Regime.Nom" so the exporter
            // writes the regime name. This changes the live grid column's MappingName, and it
            // stays changed after the export.
            ExcelExportingOptions excelOptions;
            foreach (var column in dataGridRdC.Columns)
            {
                if (column is GridTemplateColumn columnTemplate)
                {
                    if (columnTemplate.MappingName == "Regime")
                    {
                        columnTemplate.MappingName = "Regime.Nom";
                    }
                }
            }
            // Stacked headers and merged cells are exported as they appear in the grid, and the
            // "Id" column is left out entirely.
            excelOptions = new ExcelExportingOptions();
            excelOptions.ExportStackedHeaders = true;
            excelOptions.ExportMergedCells = true;
            excelOptions.ExcludeColumns.Add("Id");
            IWorkbook workbook = dataGridRdC.ExportToExcel(dataGridRdC.View, excelOptions).Excel.Workbooks[0];
            IWorksheet worksheet = workbook.Worksheets[0];
            worksheet.UsedRange.AutofitColumns();
            // Removes two columns starting at column 2 once the columns have been auto-fitted. The
            // export command removes further columns from the result.
            worksheet.DeleteColumn(2, 2);

            return workbook;
        }

        /// <summary>
        /// sauvegarde du fichier pour export
        /// </summary>
        /// <param name="workbook"></param>
        protected virtual void SaveFichierExport(IWorkbook workbook)
        {
            // FilterIndex is 1-based: 1 writes CSV with a semicolon separator, 2 writes xlsx as
            // Excel 2010 and 3 writes xlsx as Excel 2013. The xlsx versions are written through
            // the stream the dialog opens, which is disposed once written.
            SaveFileDialog sfd = new SaveFileDialog
            {
                FilterIndex = 1,
                Filter = "Fichier CSV(*.csv)|*.csv" + "| Fichier Excel 2007 à 2010(*.xlsx)|*.xlsx" + "|Fichier Excel 2013(*.xlsx)|*.xlsx"
            };
            sfd.FileName = "Relevé de carrière";
            sfd.InitialDirectory = "c:\\";
            sfd.RestoreDirectory = true;
            if (sfd.ShowDialog() == true)
            {
                if (sfd.FilterIndex == 1)
                {
                    workbook.SaveAs(sfd.FileName, ";");
                }
                else
                {
                    using (Stream stream = sfd.OpenFile())
                    {
                        if (sfd.FilterIndex == 2)
                            workbook.Version = ExcelVersion.Excel2010;
                        else
                            workbook.Version = ExcelVersion.Excel2013;
                        workbook.SaveAs(stream);
                    }
                }
                // The offer to open the file appears only after a save. Yes opens the file with
                // its default program.
                if (MessageBox.Show("Voulez-vous ouvrir le fichier ?", "Le fichier a été créé",
                    MessageBoxButton.YesNo, MessageBoxImage.Asterisk) == MessageBoxResult.Yes)
                {
                    Process.Start(sfd.FileName);
                }
            }
        }

        private RelayCommand<AnneeCarriere> _CalculerPointsArccoAgircCommand;
        public RelayCommand<AnneeCarriere> CalculerPointsArccoAgircCommand
        {
            get
            {
                return _CalculerPointsArccoAgircCommand
                    ?? (_CalculerPointsArccoAgircCommand = new RelayCommand<AnneeCarriere>(CalculerPointsArccoAgirc));
            }
        }

        /// <summary>
        /// Chooses the extractor by the RIS type detected on the file. The result is keyed by
        /// (year, label) tuples. Estimations and unknown types return null, clear FormatValide, and
        /// for estimations fill the message the caller shows.
        /// </summary>
        private Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireCarriere(FichierRIS fichierATraiter, string pdfFile, ref string message)
        {
            Dictionary<Tuple<int, string>, AnneeCarriere> carrieres = null;

            switch (fichierATraiter.GetTypeFichierRis())
            {
                case ETypeFichierRis.AncienRis:
                    carrieres = fichierATraiter.ExtraireCarriere();
                    break;
                case ETypeFichierRis.Ris2021:
                case ETypeFichierRis.Ris2023:
                    // GIPA and LURA statements are opened again as ExtractionRIS. The reassignment
                    // only changes this method's parameter; the caller's later FormatValide check
                    // still reads the FichierRIS it created.
                    fichierATraiter = new ExtractionRIS(pdfFile);
                    carrieres = ((ExtractionRIS)fichierATraiter).ExtraireCarriere();
                    break;
                case ETypeFichierRis.EstimationRetraite:
                    message = "Le fichier sélectionné est une estimation de retraite et non un Relevé Individuel de Situation. " + Environment.NewLine + Environment.NewLine + "Souhaitez-vous afficher la procédure pour obtenir votre RIS ?";
                    fichierATraiter.FormatValide = false;
                    break;
                default:
                    fichierATraiter.FormatValide = false;
                    break;
            }

            return carrieres;
        }

        /// <summary>
        /// Parses the RIS, merges it through IntegrerCarrieresAuReleve and reports the result. A
        /// valid file is copied into App.PathRapports and recorded for the next save. An invalid
        /// one offers the RIS procedure document. The wait cursor and _ImportEnCours are reset in
        /// finally even when an exception is rethrown.
        /// </summary>
        private void ImporterCarriere(string pdfFile)
        {
            bool fileIsValid = true;
            string insertionResult = null;

            try
            {
                Mouse.OverrideCursor = Cursors.Wait;
                _ImportEnCours = true;
                var fichierATraiter = new FichierRIS(pdfFile);
                if (fichierATraiter.FormatValide)
                {
                    // Set before extraction, with the option turned off.
                    fichierATraiter.OptionGrouperMSAetRG = false;
                    bool erreurAnneeSouhaite = false;
                    Dictionary<Tuple<int, string>, AnneeCarriere> carrieres = ExtraireCarriere(fichierATraiter, pdfFile, ref insertionResult);

                    // Checked a second time because ExtraireCarriere clears FormatValide for
                    // estimations and unrecognised types after the object was built.
                    if (fichierATraiter.FormatValide)
                    {
                        insertionResult = IntegrerCarrieresAuReleve(carrieres, ref erreurAnneeSouhaite);

                        // A date inconsistency reported by the merge is shown as a warning instead
                        // of the success popup. fileIsValid stays true, so the PDF is still copied
                        // below.
                        if (erreurAnneeSouhaite)
                        {
                            _dialogService.ShowMessageBox(this, insertionResult, "Import RIS", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.None);
                        }
                        else
                        {
                            #region Message information

                            PopUpInfoImportRisViewModel viewModel = ViewModelLocator.PopUpInfoImportRisVM;
                            ModalViewModel modalViewModel = ViewModelLocator.ModalVM;
                            modalViewModel.ViewModelControl = viewModel;
                            modalViewModel.Title = "Import RIS terminé avec succès";

                            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                            _dialogService.ShowDialog<ModalWindow>(this, modalViewModel);
                            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                            #endregion

                            _notificationService.Show("Import RIS", insertionResult, "/TortaTix;component/images/information.png");
                        }
                    }
                    else
                    {
                        fileIsValid = false;
                    }
                }
                else
                {
                    fileIsValid = false;
                }

                if (fileIsValid)
                {
                    var nom = _dataService.GetClient(Item.IdClient).Nom;
                    var prenom = _dataService.GetClient(Item.IdClient).Prenom;
                    // The copy is named Doc_RIS.{name first-name}.{client Id}.{study Id}.pdf.
                    // File.Copy with overwrite true replaces an earlier import for the same study.
                    string nomDocument = Path.Combine(App.PathRapports, $"Doc_RIS.{nom + " " + prenom}.{Item.IdClient}.{Item.Id}.pdf");

                    File.Copy(pdfFile, nomDocument, true);
                    ImportRISFilePath = nomDocument;
                }
                else
                {
                    // Shows the estimation message when ExtraireCarriere set one, otherwise the
                    // generic format message. Yes opens Documents\Doc_RIS.pdf from the application
                    // folder.
                    if (_dialogService.ShowMessageBox(this, insertionResult ?? "Le format du fichier sélectionné n'est pas reconnu. " + Environment.NewLine + "Vérifiez que ce n'est pas un scan et que vous avez bien utilisé la procédure indiquée." + Environment.NewLine + Environment.NewLine + "Souhaitez-vous afficher la procédure pour obtenir votre RIS ?", "Format du fichier invalide ou non reconnu",
                                                      MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.None) == MessageBoxResult.Yes)
                    {
                        Process.Start(AppDomain.CurrentDomain.BaseDirectory + $"\\Documents\\Doc_RIS.pdf");
                    }
                }
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, e.Message, e.StackTrace, e.Source));
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }
            finally
            {
                _ImportEnCours = false;
                Mouse.OverrideCursor = null;
            }
        }
        /// <summary>
        /// Merges Agirc-Arrco points from a points statement into the current rows. The extractor
        /// receives Carriere and returns the collection that replaces it. The rows are then
        /// completed and validated, totals are recomputed, and the outcome depends on the
        /// extractor's FormatValide flag.
        /// </summary>
        private void ImporterPointsAgircArrco(string pdfFile)
        {
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;
                _ImportEnCours = true;
                ExtractionRIS extractionRis = new ExtractionRIS(pdfFile);
                Carriere = extractionRis.ExtrairePointsAgircArrco(Carriere, extractionRis.GetTypeFichierRis());

                // Only regimes of the ARRCO_AGIRC group are loaded, so a new row whose acronym
                // belongs to another group ends with a null Regime and a null IdRegime.
                var listRegimes = _dataService.GetRegimeList(EGroupeRegimes.ARRCO_AGIRC);
                foreach (var ac in Carriere)
                {
                    // The pre-2019 conversion runs on every row in the grid, not only on the rows
                    // the extractor created.
                    ConvertirPointsAgirc(ac);
                    // IdRegime 0 marks a row that came from the statement rather than from the
                    // grid. Such a row gets the study and client Ids, a regime looked up by
                    // acronym, and the Periodes career type.
                    if (ac.IdRegime == 0)
                    {
                        ac.IdClient = Item.IdClient;
                        ac.IdEtude = Item.Id;
                        ac.Regime = listRegimes.FirstOrDefault(r => r.Acronyme == ac.Regime?.Acronyme);
                        ac.IdRegime = ac.Regime?.Id;
                        ac.TypeCarriere = ETypeCarriere.Periodes;
                    }

                    ValiderPointsRevenu(ac);
                }

                GetTotauxPoints(null);
                if (extractionRis.FormatValide)
                {
                    _notificationService.Show("Import RIS", "Import réalisé avec succès !", "/TortaTix;component/images/information.png");
                }

                if (!extractionRis.FormatValide)
                {
                    if (_dialogService.ShowMessageBox(this, "Le format du fichier sélectionné n'est pas reconnu. " + Environment.NewLine + "Vérifiez que ce n'est pas un scan et que c'est bien un relevé de Points Agirc-Arrco conforme." + Environment.NewLine + Environment.NewLine + "Souhaitez-vous afficher la procédure pour obtenir votre Relevé de points Agirc-Arrco ?", "Format du fichier invalide ou non reconnu",
                        MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.None) == MessageBoxResult.Yes)
                    {
                        Process.Start(AppDomain.CurrentDomain.BaseDirectory + $"\\Documents\\Doc_Releve-Agirc-Arrco.pdf");
                    }
                }
                else
                {
                    // On success the PDF is copied into the reports folder under a name built from
                    // the client and study, overwriting any earlier copy. The path is kept for
                    // SauvegarderRdC.
                    var nom = _dataService.GetClient(Item.IdClient).Nom;
                    var prenom = _dataService.GetClient(Item.IdClient).Prenom;
                    Document doc = new Document()
                    {
                        NomDocument = Path.Combine(App.PathRapports, $"Doc_Releve-Agirc-Arrco.{nom} {prenom}.{Item.IdClient}.{Item.Id}.pdf"),
                        DateCreation = DateTime.Now,
                        IdClient = Item.IdClient,
                        IdEtude = Item.Id,
                        TypeDoc = (int)ETypesDeDocument.TypePdfComp,
                    };

                    File.Copy(pdfFile, doc.NomDocument, true);
                    ImportRISFilePath = doc.NomDocument;
                }
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, e.Message, e.StackTrace, e.Source));
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }
            finally
            {
                _ImportEnCours = false;
                Mouse.OverrideCursor = null;
            }
        }
        /// <summary>
        /// Rebuilds the grid from a CARSAT statement. The extractor merges the statement with the
        /// current rows. The grid is cleared and refilled only with rows of the SALARIES group,
        /// each revalued and given its share of quarters. Totals and full validation then run
        /// before the success notice or the format warning.
        /// </summary>
        private void ImporterReleveCARSAT(string pdfFile)
        {
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;
                _ImportEnCours = true;

                var listRegimes = _dataService.GetRegimeList(EGroupeRegimes.SALARIES | EGroupeRegimes.ARRCO_AGIRC);
                ExtractionRIS extractionRis = new ExtractionRIS(pdfFile);
                // Copied into a new collection before Carriere.Clear(), because the merged rows
                // are read again while the grid is refilled.
                var listeAnneeCarriere = new ObservableCollection<AnneeCarriere>(extractionRis.ExtraireReleveCARSAT(Carriere));
                Carriere.Clear();
                // Rows go in by year, and within a year by falling revenue. Higher-revenue rows of
                // a year are therefore distributed and added first.
                foreach (var ac in listeAnneeCarriere.OrderBy(a => a.Annee).ThenByDescending(a => a.RevenusAnnuel))
                {
                    if (ac.IdRegime == 0)
                    {
                        ac.IdClient = Item.IdClient;
                        ac.IdEtude = Item.Id;
                        ac.Regime = listRegimes.FirstOrDefault(r => r.Acronyme == ac.Regime?.Acronyme);
                        ac.IdRegime = ac.Regime?.Id;
                        ac.TypeCarriere = ETypeCarriere.Periodes;
                    }

                    // Revaluation and quarter distribution use the full merged list, including
                    // rows that the SALARIES filter will leave out of the grid.
                    TableauCarriereHelper.CalculerRevenuRevalorise(ac, _dateNaissance, _dataWebApiService, listeAnneeCarriere);
                    // HasFlag keeps a row when its group is contained in SALARIES. Rows of any
                    // other group are dropped from the grid here.
                    if (ac.Regime != null && EGroupeRegimes.SALARIES.HasFlag(ac.Regime.IdGroupeRegimes))
                    {
                        TableauCarriereHelper.DistribuerTrimestres(listeAnneeCarriere, ac, _dataWebApiService.ValeursValidationTrimestreCotise, null);
                        Carriere.Add(ac);
                        ValiderPointsRevenu(ac);
                    }
                }

                GetTotauxPoints(null);
                CalculerTotalTrimestres(null);

                this.ValiderCarriere();

                if (extractionRis.FormatValide)
                {
                    _notificationService.Show("Import Relevé CARSAT", "Import réalisé avec succès !", "/TortaTix;component/images/information.png");
                }

                if (!extractionRis.FormatValide)
                {
                    if (_dialogService.ShowMessageBox(this, "Le format du fichier sélectionné n'est pas reconnu. " + Environment.NewLine + "Vérifiez que ce n'est pas un scan et que c'est bien un relevé CARSAT conforme." + Environment.NewLine + Environment.NewLine + "Souhaitez-vous afficher la procédure pour obtenir votre Relevé CARSAT ?", "Format du fichier invalide ou non reconnu",
                        MessageBoxButton.YesNo, MessageBoxImage.Warning, MessageBoxResult.None) == MessageBoxResult.Yes)
                    {
                        Process.Start(AppDomain.CurrentDomain.BaseDirectory + $"\\Documents\\Doc_CARSAT.pdf");
                    }
                }
                else
                {
                    var nom = _dataService.GetClient(Item.IdClient).Nom;
                    var prenom = _dataService.GetClient(Item.IdClient).Prenom;
                    Document doc = new Document()
                    {
                        NomDocument = Path.Combine(App.PathRapports, $"Releve-CARSAT.{nom} {prenom}.{Item.IdClient}.{Item.Id}.pdf"),
                        DateCreation = DateTime.Now,
                        IdClient = Item.IdClient,
                        IdEtude = Item.Id,
                        TypeDoc = (int)ETypesDeDocument.TypePdfComp,
                    };

                    File.Copy(pdfFile, doc.NomDocument, true);
                    ImportRISFilePath = doc.NomDocument;
                }
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, e.Message, e.StackTrace, e.Source));
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }
            finally
            {
                _ImportEnCours = false;
                Mouse.OverrideCursor = null;
            }
        }
        /// <summary>
        /// Replaces each parsed regime stub with the stored Regime of the same acronym, across the
        /// five groups listed, and sets the Periodes career type. An unknown acronym leaves Regime
        /// and IdRegime null, and IntegrerCarrieresAuReleve then skips the row.
        /// </summary>
        private void ConvertirRegimeRIS(Dictionary<Tuple<int, string>, AnneeCarriere> carrieres)
        {
            var listRegimes = _dataService.GetRegimeList(EGroupeRegimes.SALARIES | EGroupeRegimes.ARRCO | EGroupeRegimes.Reg_MSA | EGroupeRegimes.GARDE_ENFANTS | EGroupeRegimes.ARRCO_AGIRC);

            foreach (AnneeCarriere anneeDeCarriere in carrieres.Values)
            {
                anneeDeCarriere.Regime = listRegimes.FirstOrDefault(r => r.Acronyme == anneeDeCarriere.Regime?.Acronyme);
                anneeDeCarriere.IdRegime = anneeDeCarriere.Regime?.Id;
                anneeDeCarriere.TypeCarriere = ETypeCarriere.Periodes;
                // For a row whose IdRegime is 10, the entries of the same year keyed CHOMAGE,
                // MATERNITE, MALADIE, INVALIDITE or SERVICE are gathered. Their quarters are
                // pooled only when there is more than one.
                if (anneeDeCarriere.IdRegime == 10)
                {
                    var chomageTemp = carrieres.Where(x => x.Key.Item1 == anneeDeCarriere.Annee
                                                           && (x.Key.Item2 == "CHOMAGE" || x.Key.Item2 == "MATERNITE" || x.Key.Item2 == "MALADIE" || x.Key.Item2 == "INVALIDITE" || x.Key.Item2 == "SERVICE"));
                    // The sum is taken before the zeroing loop, which also zeroes this row when it
                    // is among the matches, and the total is then put back on this row. For
                    // example, CHOMAGE 2 and MALADIE 1 give 3 on this row and 0 on the other.
                    if (chomageTemp.Count() > 1)
                    {
                        int chomageTotalTrim = chomageTemp.Sum(ac => ac.Value.Trimestres);
                        foreach (var item in chomageTemp.Select(ac => ac.Value))
                        {
                            item.Trimestres = 0;
                        }

                        anneeDeCarriere.Trimestres = chomageTotalTrim;
                    }
                }
            }
        }

        /// <summary>
        /// Before 2019, for RG, SA_MSA and CHOMAGE rows, the Agirc TB and TC points are multiplied
        /// by the fixed coefficient and rounded to two decimals away from zero. For example, 100
        /// points give 34.7791548, which rounds to 34.78.
        /// </summary>
        private void ConvertirPointsAgirc(AnneeCarriere anneeDeCarriere)
        {
            if (anneeDeCarriere.Annee < 2019) // Conversion points Agirc en points Arrco suite à la réforme
            {
                if (anneeDeCarriere.Regime.Acronyme == "RG" || anneeDeCarriere.Regime.Acronyme == "SA_MSA" || anneeDeCarriere.Regime.Acronyme == "CHOMAGE")
                {
                    anneeDeCarriere.PointsAgircTB = Math.Round(anneeDeCarriere.PointsAgircTB * 0.347791548, 2, MidpointRounding.AwayFromZero);
                    anneeDeCarriere.PointsAgircTC = Math.Round(anneeDeCarriere.PointsAgircTC * 0.347791548, 2, MidpointRounding.AwayFromZero);
                    // The combined figure adds the row's PointsArrco and its TotalPointsAgirc as
                    // they stand at this point.
                    anneeDeCarriere.PointsAgircArrco = anneeDeCarriere.PointsArrco + anneeDeCarriere.TotalPointsAgirc;
                }
            }
        }

        /// <summary>
        /// Before 2002, revenue entered in euros is converted to francs with the helper, which uses
        /// DateDebut, and the currency becomes Franc. Calling it again does nothing, because the
        /// currency check then fails.
        /// </summary>
        private void ConvertirRevenusEnFrancs(AnneeCarriere anneeDeCarriere)
        {
            if (anneeDeCarriere.Annee < 2002) // Les Revenus avant le 01 janvier 2002 sont en Francs
            {
                if (anneeDeCarriere.Monnaie == Welvovo.Model.Entity.Monnaies.EUR)
                {
                    anneeDeCarriere.RevenusAnnuel = TableauCarriereHelper.ConvertirEnFrancInf2002(anneeDeCarriere.DateDebut, (double)anneeDeCarriere.RevenusAnnuel);
                    anneeDeCarriere.Monnaie = Welvovo.Model.Entity.Monnaies.FRF;
                }
            }
        }

        /// <summary>
        /// Removes from the grid every row with the same year and IdRegime as the incoming one, so
        /// the imported row replaces it. ToList copies the matches first, because removing from
        /// Carriere while the lazy query enumerates it would throw.
        /// </summary>
        private void SupprimerDoublons(AnneeCarriere anneeDeCarriere)
        {
            var doublons = Carriere.Where(a => a.Annee == anneeDeCarriere.Annee
                                               && (
                                               a.IdRegime == anneeDeCarriere.IdRegime
                                               ));

            if (doublons.Any())
            {
                foreach (var anneeDeCarriereItem in doublons.ToList())
                {
                    Carriere.Remove(anneeDeCarriereItem);
                }
            }
        }

        /// <summary>
        /// Merges parsed rows into the record and returns the text to show. Regimes are resolved
        /// first and the year range is checked against the birth year. Each row with a regime is
        /// then converted, deduplicated, given quarters and placed in Carriere or
        /// Item.AnneeCarrieres. Totals and validation follow. Any exception, including one from an
        /// empty input, is logged and its message returned.
        /// </summary>
        private string IntegrerCarrieresAuReleve(Dictionary<Tuple<int, string>, AnneeCarriere> carrieres, ref bool erreurAnneeSouhaite)
        {
            string message = "Import terminé avec succès";

            try
            {
                // Built from the same row objects as the dictionary, so the regime and quarter
                // changes made later are visible to DistribuerTrimestres through this list.
                ObservableCollection<AnneeCarriere> listeAnneeCarriere = new ObservableCollection<AnneeCarriere>(carrieres.Values);

                ConvertirRegimeRIS(carrieres);

                var listOrderBy = carrieres.Values.OrderBy(a => a.Annee);
                AnneeCarriere premiereAnnee = listOrderBy.FirstOrDefault();
                AnneeCarriere derniereAnnee = listOrderBy.LastOrDefault();
                // Despite its name, this holds the first career year. The offset is that year
                // minus the birth year. With no birth date the subtraction is null, the offset
                // becomes 1920, and only the future-year test below can fail.
                int dateNaissance = premiereAnnee.Annee;
                int anneeCorrespondanteAnneesDebutFinCarriere = (dateNaissance - Item.IdClientNavigation?.DateDeNaissance?.Year) ?? 1920;

                // In effect this fires when the first year comes before the birth year, or when
                // the last year is later than the current year. For example, birth 1960 and a
                // first row of 1958 give an offset of -2.
                if ((anneeCorrespondanteAnneesDebutFinCarriere < 0 && anneeCorrespondanteAnneesDebutFinCarriere < derniereAnnee.Annee) || derniereAnnee.Annee > DateTime.Now.Year)
                {
                    // A buy-back line ("Rachats") can carry an out-of-range year. The first such
                    // row, or else the last, is moved to the birth year, or 1920 with no birth
                    // date, instead of stopping the import.
                    if (premiereAnnee.Employeur != null && premiereAnnee.Employeur.Contains("Rachats"))
                    {
                        premiereAnnee.Annee = Item.IdClientNavigation?.DateDeNaissance?.Year ?? 1920;
                    }
                    else if (derniereAnnee.Employeur != null && derniereAnnee.Employeur.Contains("Rachats"))
                    {
                        derniereAnnee.Annee = Item.IdClientNavigation?.DateDeNaissance?.Year ?? 1920;
                    }
                    else
                    {
                        // The flag makes ImporterCarriere show this text as a warning. Nothing is
                        // merged, and the grid stays as it was cleared before the import.
                        erreurAnneeSouhaite = true;
                        return $"Import interrompu, suite à une incohérence de dates : {Environment.NewLine}Assurez-vous que Relevé Individuel de Situation est cohérent avec la date de naissance saisie sur la fiche client.";
                    }
                }

                // Rows whose acronym matched no regime are skipped, so they reach neither
                // collection.
                foreach (var anneeDeCarriere in carrieres.Values.Where(ac => ac.Regime != null))
                {
                    anneeDeCarriere.IdEtude = Item.Id;
                    anneeDeCarriere.IdClient = Item.IdClient;

                    ConvertirPointsAgirc(anneeDeCarriere);
                    // Duplicates are removed before this row is added, so an older grid row with
                    // the same year and regime is replaced and never kept next to it.
                    SupprimerDoublons(anneeDeCarriere);
                    ConvertirRevenusEnFrancs(anneeDeCarriere);
                    TableauCarriereHelper.DistribuerTrimestres(listeAnneeCarriere, anneeDeCarriere, _dataWebApiService.ValeursValidationTrimestreCotise, null);

                    // A row whose group is contained in _gpesRegimes belongs to this grid. Any
                    // other row replaces its same-year, same-regime match in the study's list.
                    // Remove with a null argument, when nothing matches, simply returns false.
                    if (_gpesRegimes.HasFlag(anneeDeCarriere.Regime.IdGroupeRegimes))
                    {
                        Carriere.Add(anneeDeCarriere);
                    }
                    else
                    {
                        Item.AnneeCarrieres.Remove(Item.AnneeCarrieres.FirstOrDefault(ac => ac.Annee == anneeDeCarriere.Annee
                                                                   && ac.IdRegime == anneeDeCarriere.IdRegime));
                        Item.AnneeCarrieres.Add(anneeDeCarriere);
                    }

                    ValiderPointsRevenu(anneeDeCarriere);
                }

                // The union of the grid and the study rows is what gets attached and filtered.
                // Totals and validation then run on the grid and its own sources.
                var carriereComplete = new ObservableCollection<AnneeCarriere>(Carriere.Union(Item.AnneeCarrieres));

                TableauCarriereHelper.RattacherAnneeCarrieresAutresSituationsAUnRegime(carriereComplete, null);
                FiltrerCarriere(carriereComplete);
                GetTotauxPoints(null);
                CalculerTotalTrimestres(null);
                ValiderCarriere();
            }
            catch (Exception e)
            {
                message = e.Message;
                erreurAnneeSouhaite = true;
                TortaTix.Wpf.Helpers.LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
            return message;
        }

        /// <summary>
        /// Marks whether the aligned-regimes, MSA and liberal-professions views have rows, using
        /// the helper's condition for each. The base version reads AnneesCarriereAutres rather than
        /// its argument; subclasses may override it.
        /// </summary>
        protected virtual void FiltrerCarriere(ObservableCollection<AnneeCarriere> carriereComplete)
        {
            ViewModelLocator.TableauCarriereRegimesAlignesVM.ContientDonnees = AnneesCarriereAutres.Any(ac => TableauCarriereHelper.ConditionLURA(ac));
            ViewModelLocator.PointsRegimeMsaVM.ContientDonnees = AnneesCarriereAutres.Any(ac => TableauCarriereHelper.ConditionMSA(ac));
            ViewModelLocator.PointsRegimesLiberauxVM.ContientDonnees = AnneesCarriereAutres.Any(ac => TableauCarriereHelper.ConditionPL(ac));
        }

        /// <summary>
        /// Invoked with null to revalidate the whole grid, or with a four-item object array: the
        /// edited row, recalculate-quarters flag, manual-quarters flag and compute-points flag.
        /// </summary>
        private RelayCommand<object> _validateCommand;
        /// <summary>
        /// Lancer à la validation de chaque ligne de la grille de cariere
        /// </summary>
        public RelayCommand<object> ValidateCommand
        {
            get
            {
                return _validateCommand
                    ?? (_validateCommand = new RelayCommand<object>(
                                          obj => ExecuteValidateCommand(obj)));
            }
        }
        /// <summary>
        /// With no parameter, only the missing-year check and the totals run. Otherwise it
        /// normalises the edited row, revalues its revenue, and may compute its points. Outside
        /// imports it shares quarters out with the other rows of its year, then validates the row
        /// and refreshes the totals. Exceptions are logged and not rethrown.
        /// </summary>
        protected virtual void ExecuteValidateCommand(object parameter)
        {
            var stopWatch = Stopwatch.StartNew();
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;

                AnneeCarriere anneeCarriereTraitee = null;
                if (parameter == null)
                {
                    ValiderAnneesCarriere();
                    CalculerTotalTrimestres(anneeCarriereTraitee);
                    GetTotauxPoints(anneeCarriereTraitee);
                    return;
                }
                // The casts assume the four-item array; any other shape throws here and ends in
                // the catch, so nothing is updated.
                object[] parametres = (object[])parameter;
                anneeCarriereTraitee = (AnneeCarriere)parametres[0];
                bool recalculerTrimestres = (bool)parametres[1];
                bool estTrimestresSaisieManuelle = (bool)parametres[2];
                bool calculerPointsAgircArrco = (bool)parametres[3];

                // Raises a year below the floor. A new row with year 0 and a 1960 birth year
                // becomes 1960. Years above MaxYearsValue are not capped here; IsValid rejects
                // them.
                anneeCarriereTraitee.Annee = Math.Max(anneeCarriereTraitee.Annee, MinYearsValue);

                ValiderAnneesCarriere();

                anneeCarriereTraitee.IdClient = Item.IdClient;
                anneeCarriereTraitee.IdEtude = Item.Id;

                ValiderRevenuPass(anneeCarriereTraitee);
                TableauCarriereHelper.CalculerRevenuRevalorise(anneeCarriereTraitee, _dateNaissance, _dataWebApiService, Carriere);
                anneeCarriereTraitee.EstTrimestresSaisieManuelle = estTrimestresSaisieManuelle;
                // Points are computed only from 2000 onwards, only when the caller asks, and never
                // during an import, where the statement's own figures are kept.
                if (calculerPointsAgircArrco && anneeCarriereTraitee.Annee >= 2000 && !_ImportEnCours)
                {
                    this.CalculerPointsArccoAgirc(anneeCarriereTraitee);
                }

                // The attachment to another regime is cleared when the row has no regime, or when
                // its group is set and not contained in ARRCO_AGIRC. Rows of that group, or with
                // an unset group, keep it.
                if (anneeCarriereTraitee.Regime == null || (anneeCarriereTraitee.Regime.IdGroupeRegimes.HasValue &&
                    !EGroupeRegimes.ARRCO_AGIRC.HasFlag(anneeCarriereTraitee.Regime.IdGroupeRegimes)))
                {
                    anneeCarriereTraitee.IdRegimeRattachementAutreSituation = null;
                    anneeCarriereTraitee.IdRegimeRattachementAutreSituationNavigation = null;
                }

                if (anneeCarriereTraitee.Regime != null)
                {
                    RecalculPointsSuivantRegime(anneeCarriereTraitee);
                }

                // Redistribution is skipped during imports, which distribute quarters themselves.
                // anneeCarrieresTemp is a lazy query over the rows of the same year, read when
                // used.
                if (!_ImportEnCours)
                {
                    var anneeCarrieresTemp = Carriere.Where(p => p.Annee == anneeCarriereTraitee.Annee);
                    if (recalculerTrimestres)
                    {
                        RecalculerTrimestres(anneeCarriereTraitee, anneeCarrieresTemp);
                    }

                    TableauCarriereHelper.DistribuerTrimestres(Carriere, anneeCarriereTraitee, _dataWebApiService.ValeursValidationTrimestreCotise, Item);
                }

                ValiderPointsRevenu(anneeCarriereTraitee);

                // Telemetry is sent only when the row path reaches this point without throwing.
                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(TableauCarriereViewModel)}/{nameof(ValidateCommand)}"),
                    stopWatch.Elapsed.TotalSeconds);

                CalculerTotalTrimestres(anneeCarriereTraitee);
                GetTotauxPoints(anneeCarriereTraitee);
            }
            catch (Exception e)
            {
                TortaTix.Wpf.Helpers.LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
            finally
            {
                // Runs on every path, including the early return for a null parameter, and sets
                // the cursor override to the arrow.
                Mouse.OverrideCursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Refreshes the points totals of the view that owns the row's group. The switch compares
        /// exact group values, so a row carrying a combined flag matches no case and nothing is
        /// refreshed.
        /// </summary>
        private void RecalculPointsSuivantRegime(AnneeCarriere anneeCarriere)
        {
            if (anneeCarriere.Regime.IdGroupeRegimes.HasValue)
            {
                switch (anneeCarriere.Regime.IdGroupeRegimes.Value)
                {
                    case EGroupeRegimes.ARRCO:
                    case EGroupeRegimes.GARDE_ENFANTS:
                        ViewModelLocator.PointsRegimesLiberauxVM.GetTotauxPoints(anneeCarriere);
                        break;

                    case EGroupeRegimes.ARRCO_AGIRC:
                        ViewModelLocator.PointsRegimesLiberauxVM.GetTotauxPoints(anneeCarriere);
                        // For this group the revenue and the revalued revenue are zeroed, except
                        // for AVPF rows and MATERNITE rows from 2012 onwards, which keep their
                        // revenue.
                        if (anneeCarriere.Regime.Acronyme != "AVPF" &&
                            !(anneeCarriere.Regime.Acronyme == "MATERNITE" && anneeCarriere.Annee >= 2012))
                        {
                            anneeCarriere.RevenuRevalorise = 0;
                            anneeCarriere.RevenusAnnuel = 0;
                        }
                        break;

                    case EGroupeRegimes.Reg_MSA:
                        ViewModelLocator.PointsRegimeMsaVM.GetTotauxPoints(anneeCarriere);
                        break;
                }
            }
        }

        /// <summary>
        /// Splits the rows into two sets. Years containing any ARRCO_AGIRC row go, with all their
        /// rows, to the special-case set; the other years go to the contributed set. Each set is
        /// then distributed by its own routine.
        /// </summary>
        private void RepartitionTrimestre(AnneeCarriere anneeCarriere, IEnumerable<AnneeCarriere> anneeCarrieres)
        {
            List<AnneeCarriere> anneeCarriereAvecParticularitee = new List<AnneeCarriere>();
            List<AnneeCarriere> anneeCarriereCotise = new List<AnneeCarriere>();
            List<int> anneeCarriereRGM = anneeCarrieres.Where(p => p.Regime.IdGroupeRegimes == EGroupeRegimes.ARRCO_AGIRC)
                                                      .DistinctBy(p => p.Annee)
                                                      .Select(p => p.Annee)
                                                      .ToList();
            foreach (var lac in anneeCarrieres)
            {
                if (anneeCarriereRGM.Contains(lac.Annee))
                {
                    anneeCarriereAvecParticularitee.Add(lac);
                    continue;
                }

                anneeCarriereCotise.Add(lac);
            }

            RepartitionTrimestreCarriereCotiser(anneeCarriereCotise);
            RepartitionTrimestreCarriereDivers(anneeCarriereAvecParticularitee);
        }

        /// <summary>
        /// Shares quarters out for years that mix salaried rows with other situations. Each year
        /// first gives salaried rows the quarters their revenue earns. The remainder goes to the
        /// single other row when there is one, otherwise to the Id 7 row. Otherwise it is recorded
        /// for a second pass that applies per-Id limits summed over all years in the call.
        /// </summary>
        private void RepartitionTrimestreCarriereDivers(IEnumerable<AnneeCarriere> listCarriereParticuliereComplet)
        {
            // Per-Id limits paired with running counters for the whole call: the MAT pair is used
            // with Id 10, CHOM with Id 20, PAT with Id 8 and MAL with Id 9. The Id 9 limit is 2,
            // so all Id 9 rows together receive at most 2 quarters.
            int nombreMaxMATv2 = 4;
            int nombreMaxMATReparti = 0;
            int nombreMaxPATv2 = 4;
            int nombreMaxPATReparti = 0;
            int nombreMaxAVPFv2 = 0;
            int nombreMaxMALv2 = 2;
            int nombreMaxMALReparti = 0;
            int nombreMaxCHOMv2 = 4;
            int nombreMaxCHOMReparti = 0;
            List<RepartitionTrimestreParticulier> listAnneeRepartitionTrimSold = new List<RepartitionTrimestreParticulier>();
            List<AnneeCarriere> listCarriereParticuliereReport = listCarriereParticuliereComplet.ToList();

            // Each group holds all rows of one year. listCarriereParticuliereReport starts as a
            // copy of every row and shrinks as years are settled, leaving only what the second
            // pass must handle.
            foreach (var item in listCarriereParticuliereComplet.GroupBy(p => p.Annee))
            {
                // Only the salaried revenue sets the base total. For example, if the year's
                // salaried revenue reaches the threshold for 2 quarters, trimestreTotal is 2
                // whatever the other rows earned.
                double revenusSalaries = (double)item.Where(p => p.Regime.IdGroupeRegimes.Value == EGroupeRegimes.SALARIES).Sum(p => p.RevenusAnnuel);
                int trimestreTotal = item.FirstOrDefault().CalculerTrimestres(revenusSalaries, _dataWebApiService.ValeursValidationTrimestreCotise);
                int jeReMaxlaV = 4;
                var normal = item.Where(p => p.Regime.IdGroupeRegimes == EGroupeRegimes.SALARIES);
                RepartitionTrimestreAligne(trimestreTotal, normal);
                // A year already full from salaried work needs nothing else, so every other row of
                // that year is zeroed and the year leaves the second pass.
                if (trimestreTotal == 4)
                {
                    foreach (var autreAnneeCarriere in item.Where(p => p.Regime.IdGroupeRegimes.Value != EGroupeRegimes.SALARIES))
                    {
                        autreAnneeCarriere.Trimestres = 0;
                    }

                    listCarriereParticuliereReport.RemoveAll(p => p.Annee == item.Key);
                }
                else
                {
                    if (item.Count(p => p.Regime.IdGroupeRegimes != EGroupeRegimes.SALARIES) == 1)
                    {
                        // jeReMaxlaV becomes what the year still lacks. With 1 salaried quarter it
                        // is 4 - 1 = 3.
                        jeReMaxlaV -= trimestreTotal;
                        var anneeCarriere = item.FirstOrDefault(p => p.Regime.IdGroupeRegimes != EGroupeRegimes.SALARIES);
                        // For a row with regime Id 35, unCalcul is the quarter count for the whole
                        // year's revenue and deuxCalcul the count for this row's revenue alone.
                        // The row receives the gain over the salaried total only when both show it
                        // adds quarters; otherwise it gets 0.
                        if (anneeCarriere.Regime.Id == 35 /* LURA */)
                        {
                            int unCalcul = item.FirstOrDefault().CalculerTrimestres((double)item.Sum(p => p.RevenusAnnuel), _dataWebApiService.ValeursValidationTrimestreCotise);
                            int deuxCalcul = item.FirstOrDefault().CalculerTrimestres((double)anneeCarriere.RevenusAnnuel, _dataWebApiService.ValeursValidationTrimestreCotise);
                            if (unCalcul > trimestreTotal && deuxCalcul > 0)
                            {
                                anneeCarriere.Trimestres = unCalcul - trimestreTotal;
                                nombreMaxAVPFv2 += unCalcul - trimestreTotal;
                            }
                            else
                            {
                                anneeCarriere.Trimestres = 0;
                            }
                        }
                        else
                        {
                            // A non-manual row takes the whole remainder. The counter for its Id
                            // grows by that amount, so later years see less room.
                            if (anneeCarriere.EstTrimestresSaisieManuelle != true)
                            {
                                anneeCarriere.Trimestres = jeReMaxlaV;
                                switch (anneeCarriere.Regime.Id)
                                {
                                    case 8:
                                        nombreMaxPATReparti += jeReMaxlaV;
                                        break;

                                    case 9:
                                        nombreMaxMALReparti += jeReMaxlaV;
                                        break;

                                    case 10:
                                        nombreMaxMATReparti += jeReMaxlaV;
                                        break;

                                    case 20:
                                        nombreMaxCHOMReparti += jeReMaxlaV;
                                        break;
                                }
                            }
                            else
                            {
                                switch (anneeCarriere.Regime.Id)
                                {
                                    case 8:
                                        nombreMaxPATReparti += jeReMaxlaV;
                                        break;

                                    case 9:
                                        nombreMaxMALReparti += jeReMaxlaV;
                                        break;

                                    case 10:
                                        nombreMaxMATReparti += jeReMaxlaV;
                                        break;

                                    case 20:
                                        nombreMaxCHOMReparti += jeReMaxlaV;
                                        break;
                                }

                                // A manual row keeps its entered quarters, but the counter for its
                                // Id still grows by the remainder, not by the entered value.
                                jeReMaxlaV -= anneeCarriere.Trimestres;
                            }
                        }

                        // A year with a single other situation is settled here and is not handled
                        // again.
                        listCarriereParticuliereReport.RemoveAll(p => p.Annee == item.Key);
                    }
                    else if (item.Any(p => p.Regime.Id == 7))
                    {
                        // When the Id 7 row is not manual, it takes the remainder and every other
                        // non-salaried row of the year is zeroed. When it is manual, the year
                        // follows the same path as the general case below.
                        if (item.FirstOrDefault(p => p.Regime.Id == 7).EstTrimestresSaisieManuelle == false)
                        {
                            jeReMaxlaV -= trimestreTotal;
                            foreach (var anneeCarriere in item)
                            {
                                if (anneeCarriere.Regime.Id == 7)
                                {
                                    anneeCarriere.Trimestres = jeReMaxlaV;
                                }
                                else if (anneeCarriere.Regime.IdGroupeRegimes != EGroupeRegimes.SALARIES)
                                {
                                    anneeCarriere.Trimestres = 0;
                                }
                            }
                            listCarriereParticuliereReport.RemoveAll(p => p.Annee == item.Key);
                            continue;
                        }
                        else
                        {
                            // The remainder is recorded for the second pass, and the year's
                            // salaried rows are dropped from the report list. Only its other
                            // situations are handled again.
                            jeReMaxlaV -= trimestreTotal;
                            listAnneeRepartitionTrimSold.Add(new RepartitionTrimestreParticulier { Annee = item.Key, NombreTrimestre = jeReMaxlaV });
                            foreach (var anneeCarriere in normal)
                            {
                                listCarriereParticuliereReport.Remove(anneeCarriere);
                            }
                        }
                    }
                    else
                    {
                        jeReMaxlaV -= trimestreTotal;
                        listAnneeRepartitionTrimSold.Add(new RepartitionTrimestreParticulier { Annee = item.Key, NombreTrimestre = jeReMaxlaV });
                        foreach (var anneeCarriere in normal)
                        {
                            listCarriereParticuliereReport.Remove(anneeCarriere);
                        }
                    }
                }
            }

            // Rows deferred by RepartirTrimestreCasComplexe collect here with 0 quarters.
            List<AnneeCarriere> jeSuisALaBourre = new List<AnneeCarriere>();
            foreach (var item in listCarriereParticuliereReport.GroupBy(p => p.Annee))
            {
                // Only years recorded in the first pass still have rows here, so a remainder is
                // found for each. Ids 10, 20, 8 and 9 are then served in that order. nbrTri
                // carries what is left from one call to the next and is written back after each.
                RepartitionTrimestreParticulier anneerepartitiontotale = listAnneeRepartitionTrimSold.FirstOrDefault(p => p.Annee == item.Key);
                int nbrTri = anneerepartitiontotale.NombreTrimestre;
                var spid = item.FirstOrDefault(p => p.Regime.Id == 10);
                RepartirTrimestreCasComplexe(spid, listCarriereParticuliereComplet, listCarriereParticuliereReport, ref nombreMaxMATReparti, ref nombreMaxMATv2, ref nbrTri, ref jeSuisALaBourre);
                anneerepartitiontotale.NombreTrimestre = nbrTri;
                var superMam = item.FirstOrDefault(p => p.Regime.Id == 20);
                RepartirTrimestreCasComplexe(superMam, listCarriereParticuliereComplet, listCarriereParticuliereReport, ref nombreMaxCHOMReparti, ref nombreMaxCHOMv2, ref nbrTri, ref jeSuisALaBourre);
                anneerepartitiontotale.NombreTrimestre = nbrTri;
                var superMalade = item.FirstOrDefault(p => p.Regime.Id == 8);
                RepartirTrimestreCasComplexe(superMalade, listCarriereParticuliereComplet, listCarriereParticuliereReport, ref nombreMaxPATReparti, ref nombreMaxPATv2, ref nbrTri, ref jeSuisALaBourre);
                anneerepartitiontotale.NombreTrimestre = nbrTri;
                var superChomage = item.FirstOrDefault(p => p.Regime.Id == 9);
                RepartirTrimestreCasComplexe(superChomage, listCarriereParticuliereComplet, listCarriereParticuliereReport, ref nombreMaxMALReparti, ref nombreMaxMALv2, ref nbrTri, ref jeSuisALaBourre);
                anneerepartitiontotale.NombreTrimestre = nbrTri;
            }

            bool encoreEtEncore = true;
            do
            {

                if (jeSuisALaBourre.Any())
                {
                    foreach (var item in jeSuisALaBourre.ToList())
                    {
                        int nombreTrimestreLegal = listCarriereParticuliereComplet.Where(p => p.Annee == item.Annee).Sum(p => p.Trimestres);

                        if (nombreTrimestreLegal == 4)
                        {
                            item.Trimestres = 0;
                            jeSuisALaBourre.Remove(item);
                        }
                    }
                    encoreEtEncore = false;
                }
                else
                {
                    encoreEtEncore = false;
                }
            } while (encoreEtEncore);
        }


        /// <summary>
        /// Gives one special-situation row part of a year's remainder, within its per-Id limit. A
        /// row is served now when no other year still holds the same Id, or when no year with that
        /// Id lacks quarters. Otherwise it is deferred with 0. A manual row keeps its value and
        /// only reduces the remainder.
        /// </summary>
        private void RepartirTrimestreCasComplexe(AnneeCarriere carriere, IEnumerable<AnneeCarriere> listCarriereParticuliereComplet, List<AnneeCarriere> anneeCarriereAvecParticularitee, ref int trimReparti, ref int trimMax, ref int trimestreRestant, ref List<AnneeCarriere> jeDetesteLaVie)
        {
            // An exhausted remainder leaves nothing to give, so the row gets 0 and the counters
            // stay as they are.
            if (trimestreRestant == 0)
            {
                if (carriere != null) carriere.Trimestres = 0;
                return;
            }

            if (carriere != null && carriere.EstTrimestresSaisieManuelle != true)
            {
                if (trimReparti < trimMax)
                {
                    if (!anneeCarriereAvecParticularitee.Where(p => p.Regime.Id == carriere.Regime.Id && p.Annee != carriere.Annee).Any())
                    {
                        // Takes the smaller of the remainder and the room left under the limit,
                        // then updates both. With remainder 3, limit 4 and counter 2, the row gets
                        // 2, the remainder drops to 1 and the counter reaches 4.
                        carriere.Trimestres = trimestreRestant > (trimMax - trimReparti) ? trimMax - trimReparti : trimestreRestant;
                        trimestreRestant = trimestreRestant - carriere.Trimestres;
                        trimReparti = trimReparti + carriere.Trimestres;
                        return;
                    }

                    // Checks that no year containing this Id still sums below 4. The sums include
                    // quarters already given earlier in this pass.
                    if (!listCarriereParticuliereComplet.GroupBy(p => p.Annee).Where(p => p.Sum(t => t.Trimestres) < 4 && p.Any(a => a.Regime.Id == carriere.Regime.Id)).Any())
                    {
                        carriere.Trimestres = trimestreRestant > (trimMax - trimReparti) ? trimMax - trimReparti : trimestreRestant;
                        trimestreRestant = trimestreRestant - carriere.Trimestres;
                        trimReparti = trimReparti + carriere.Trimestres;
                        return;
                    }

                    // Deferred rather than served, because other years with the same Id could
                    // still need those quarters.
                    jeDetesteLaVie.Add(carriere);
                    carriere.Trimestres = 0;
                    return;
                }

                // The limit for this Id is used up, so the row is deferred with 0.
                jeDetesteLaVie.Add(carriere);
                carriere.Trimestres = 0;
                return;
            }
            // A manual row is never overwritten; its entered quarters only reduce the year's
            // remainder.
            if (carriere != null)
            {
                trimestreRestant = trimestreRestant - carriere.Trimestres;
            }
        }

        /// <summary>
        /// Gives the year's total to rows in falling order of revenue. Each row gets the smaller of
        /// what is left and what its own revenue earns. The remainder drops by each row's full
        /// earning, so it can go below zero. Any surplus left at the end goes to the top-earning
        /// row.
        /// </summary>
        private void RepartitionTrimestreAligne(int trimestreTotal, IEnumerable<AnneeCarriere> items)
        {
            int trimestresRestants = trimestreTotal;
            foreach (var anneeCarriere in items.OrderByDescending(p => p.RevenusAnnuel))
            {
                var trimestresMax = anneeCarriere.CalculerTrimestres((double)anneeCarriere.RevenusAnnuel, _dataWebApiService.ValeursValidationTrimestreCotise);
                if (trimestresRestants > 0)
                {
                    // With a total of 4 and earnings of 3 and 2, the first row gets 3, leaving 1,
                    // and the second gets 1. The remainder then becomes -1 and later rows get 0.
                    anneeCarriere.Trimestres = trimestresRestants > trimestresMax ? trimestresMax : trimestresRestants;
                    trimestresRestants -= trimestresMax;

                }
                else
                {
                    anneeCarriere.Trimestres = 0;
                }
            }

            // The total comes from pooled revenue, so it can exceed the sum of per-row earnings.
            // With 4 pooled and earnings of 2 and 1, 1 is left over and the top earner ends with
            // 3. items must not be empty when this is reached.
            if (trimestresRestants > 0)
            {
                items.OrderByDescending(p => p.RevenusAnnuel).FirstOrDefault().Trimestres += trimestresRestants;
            }
        }
        /// <summary>
        /// Répartition des trimestres sur les REGIME qui sont cotisée (-> REGIMEFAMILLE.COTISE)
        /// dans le but de prendre en compte, dans un premier temps, le foncitonnement par tranches des trimestres
        /// </summary>
        /// <param name="anneeCarriereCotise">Liste des années cotisées</param>
        private void RepartitionTrimestreCarriereCotiser(IEnumerable<AnneeCarriere> anneeCarriereCotise)
        {
            // The total comes from the summed revenue of the year, using the first row's
            // CalculerTrimestres. Years where it is 0 are left untouched, so their rows keep their
            // previous quarters.
            foreach (var anneeCarrieres in anneeCarriereCotise.GroupBy(p => p.Annee))
            {
                double revenusAnnuels = (double)anneeCarrieres.Sum(p => p.RevenusAnnuel);
                int trimestreTotal = anneeCarrieres.FirstOrDefault().CalculerTrimestres(revenusAnnuels, _dataWebApiService.ValeursValidationTrimestreCotise);
                if (trimestreTotal > 0)
                {
                    RepartitionTrimestreAligne(trimestreTotal, anneeCarrieres);
                }
            }
        }

        /// <summary>
        /// Recomputes the quarters of the rows that share the edited row's year. Salaried rows are
        /// served first and ARRCO_AGIRC rows fill what is left. A shortfall against the pooled
        /// total goes to a chosen row, and any still-open quarters go to an Id 20 row. MSA rows
        /// with no revenue or the MSA_CES or MSA_CC_S acronym are then zeroed.
        /// </summary>
        private void RecalculerTrimestres(AnneeCarriere anneeCarriere, IEnumerable<AnneeCarriere> anneeCarrieres)
        {

            // Only SALARIES and ARRCO_AGIRC rows take part. They are sorted by the numeric value
            // of their group, which sets the order of service.
            IOrderedEnumerable<AnneeCarriere> orderregims = anneeCarrieres.Where(p => p.Regime.IdGroupeRegimes == EGroupeRegimes.SALARIES || p.Regime.IdGroupeRegimes == EGroupeRegimes.ARRCO_AGIRC).OrderBy(p => p.Regime.IdGroupeRegimes.Value);

            if (orderregims != null)
            {
                double revenusTotal = 0;
                revenusTotal = (double)orderregims.Sum(p => p.RevenusAnnuel);
                double revenusSalaries = (double)orderregims.Where(p => p.Regime.IdGroupeRegimes.Value == EGroupeRegimes.SALARIES).Sum(p => p.RevenusAnnuel);
                // Two reference counts: one from the pooled revenue of the selected rows, one from
                // the salaried revenue alone. The pooled count can exceed the sum of per-row
                // counts when no single row reaches a threshold on its own.
                int trimestresTotal = anneeCarriere.CalculerTrimestres((double)revenusTotal, _dataWebApiService.ValeursValidationTrimestreCotise);

                int trimestresSalaries = anneeCarriere.CalculerTrimestres((double)revenusSalaries, _dataWebApiService.ValeursValidationTrimestreCotise);
                int trimestreTotalRepartiSalarie = 0;
                int trimestreTotalRepartiArrcoAgirc = 0;
                int trimestreTotalRestant = 4;

                foreach (var anneeCarriereRegime in orderregims)
                {
                    switch (anneeCarriereRegime.Regime.IdGroupeRegimes)
                    {
                        case EGroupeRegimes.SALARIES:
                            // Salaried rows receive their own earning in full, even when it
                            // exceeds what is left. The remainder can then go negative, and later
                            // rows of either group get nothing.
                            if (trimestreTotalRestant > 0)
                            {
                                var trimestresSalarie = anneeCarriere.CalculerTrimestres((double)anneeCarriereRegime.RevenusAnnuel, _dataWebApiService.ValeursValidationTrimestreCotise);
                                anneeCarriereRegime.Trimestres = trimestresSalarie;
                                trimestreTotalRestant -= trimestresSalarie;
                                trimestreTotalRepartiSalarie += trimestresSalarie;
                            }
                            else
                            {
                                anneeCarriereRegime.Trimestres = 0;
                            }
                            break;

                        case EGroupeRegimes.ARRCO_AGIRC:
                            var trimestresArrcoAgirc = anneeCarriere.CalculerTrimestres((double)anneeCarriereRegime.RevenusAnnuel, _dataWebApiService.ValeursValidationTrimestreCotise);
                            if (trimestreTotalRestant > 0)
                            {
                                // Capped at what is left, but the counters add the row's full
                                // earning. With 1 left and an earning of 2, the row gets 1 while 2
                                // are counted.
                                anneeCarriereRegime.Trimestres = trimestresArrcoAgirc > trimestreTotalRestant ? trimestreTotalRestant : trimestresArrcoAgirc;
                                trimestreTotalRepartiArrcoAgirc += trimestresArrcoAgirc;
                                trimestreTotalRestant -= trimestresArrcoAgirc;
                            }
                            break;
                    }
                }
                // Covers the pooled-revenue gain. For example, two salaried rows each below the
                // first threshold get 0 each; if their pooled revenue earns 1, the total of 1
                // exceeds the 0 assigned.
                if (revenusTotal > 0 && trimestresTotal > trimestreTotalRepartiSalarie + trimestreTotalRepartiArrcoAgirc)
                {
                    // When ARRCO_AGIRC rows took quarters and the salaried rows got exactly their
                    // own count, the gain goes to the Id 35 row, which is set to the total minus
                    // the salaried quarters.
                    if (trimestreTotalRepartiArrcoAgirc != 0 && trimestresSalaries == trimestreTotalRepartiSalarie)
                    {
                        var besoinhelp = orderregims.FirstOrDefault(p => p.Regime.IdGroupeRegimes.Value == EGroupeRegimes.ARRCO_AGIRC && p.Regime.Id == 35);
                        if (besoinhelp != null)
                        {
                            besoinhelp.Trimestres = trimestresTotal - trimestreTotalRepartiSalarie;
                        }
                    }
                    else
                    {
                        // Otherwise an Id 18 salaried row receives the salaried shortfall. Failing
                        // that, the first salaried row receives the gap between the total and the
                        // salaried quarters. In the example above, an Id 18 row goes from 0 to 1.
                        var besoinplushelp = orderregims.FirstOrDefault(p => p.Regime.IdGroupeRegimes.Value == EGroupeRegimes.SALARIES && p.Regime.Id == 18);
                        if (besoinplushelp != null)
                        {
                            besoinplushelp.Trimestres += trimestresSalaries - trimestreTotalRepartiSalarie;
                        }
                        else
                        {
                            var besoinplushelpplus = orderregims.FirstOrDefault(p => p.Regime.IdGroupeRegimes.Value == EGroupeRegimes.SALARIES);
                            if (besoinplushelpplus != null)
                            {
                                besoinplushelpplus.Trimestres += trimestresTotal - trimestreTotalRepartiSalarie;
                            }
                        }
                    }
                }

                // Any quarters still open up to 4 go to an ARRCO_AGIRC row with Id 20, replacing
                // its value.
                if (trimestreTotalRestant > 0)
                {
                    var dernierPeutETrePasConserve = orderregims.FirstOrDefault(p => p.Regime.IdGroupeRegimes.Value == EGroupeRegimes.ARRCO_AGIRC && p.Regime.Id == 20);
                    if (dernierPeutETrePasConserve != null)
                    {
                        dernierPeutETrePasConserve.Trimestres = trimestreTotalRestant;
                    }
                }
            }
            foreach (var anneeGardeEnfants in anneeCarrieres.Where(p => p.Regime.IdGroupeRegimes == EGroupeRegimes.GARDE_ENFANTS).ToList())
            {
                anneeGardeEnfants.Trimestres = 4;
            }

            // Applies to the edited row only.
            if (EGroupeRegimes.Reg_MSA.HasFlag(anneeCarriere.Regime.IdGroupeRegimes) && (anneeCarriere.RevenusAnnuel == 0 || anneeCarriere.Regime.Acronyme == "MSA_CES" || anneeCarriere.Regime.Acronyme == "MSA_CC_S"))
            {
                anneeCarriere.Trimestres = 0;
            }
        }

        /// <summary>
        /// Computes points only for rows with regime Id 18 or 19 and a revenue, and blocks the
        /// calling thread until the helper finishes. A null result leaves the points unchanged.
        /// Every other regime has all five points fields zeroed.
        /// </summary>
        private void CalculerPointsArccoAgirc(AnneeCarriere anneeCarriere)
        {
            if (anneeCarriere.Regime.Id == 18 || anneeCarriere.Regime.Id == 19)
            {
                if (anneeCarriere.RevenusAnnuel.HasValue)
                {
                    if (anneeCarriere.RevenusAnnuel.HasValue)
                    {
                        ResultatCalculPointsAgircArcco resultatCalcul =
                            Task.Run(() => RetraiteHelper.CalculerPointsArccoAgirc(_dataService.GetClient(Item.IdClient), Item, anneeCarriere.RevenusAnnuel.Value, anneeCarriere.Annee, anneeCarriere.EstCadre, _webDataService, _dataWebApiService)).Result;
                        if (resultatCalcul != null)
                        {
                            // PointsArrco is overwritten only for years before 2019, but the
                            // combined total below always includes TA and T2.
                            if (anneeCarriere.Annee < 2019)
                            {
                                anneeCarriere.PointsArrco = resultatCalcul.PointsArccoTA + resultatCalcul.PointsArccoT2;
                            }

                            anneeCarriere.PointsAgircTB = resultatCalcul.PointsAgircTB;
                            anneeCarriere.PointsAgircTC = resultatCalcul.PointsAgircTC;
                            anneeCarriere.TotalPointsAgirc = anneeCarriere.PointsAgircTB + anneeCarriere.PointsAgircTC;
                            anneeCarriere.PointsAgircArrco = resultatCalcul.PointsArccoTA + resultatCalcul.PointsArccoT2 + anneeCarriere.TotalPointsAgirc;
                        }
                    }
                }
            }
            else
            {
                anneeCarriere.PointsArrco = 0;
                anneeCarriere.PointsAgircTB = 0;
                anneeCarriere.PointsAgircTC = 0;
                anneeCarriere.TotalPointsAgirc = 0;
                anneeCarriere.PointsAgircArrco = 0;
            }
        }

        /// <summary>
        /// Awaitable version of the points calculation: the same regime and revenue checks, with
        /// the helper run off the calling thread. Here TotalPointsAgirc adds TB and TC.
        /// </summary>
        protected async Task CalculerPointsArccoAgircAsync(AnneeCarriere anneeCarriere)
        {
            if (anneeCarriere.Regime.Id == 18 || anneeCarriere.Regime.Id == 19)
            {
                if (anneeCarriere.RevenusAnnuel.HasValue)
                {
                    if (anneeCarriere.RevenusAnnuel.HasValue)
                    {
                        ResultatCalculPointsAgircArcco resultatCalcul =
                            await Task.Run(() => RetraiteHelper.CalculerPointsArccoAgirc(_dataService.GetClient(Item.IdClient), Item, anneeCarriere.RevenusAnnuel.Value, anneeCarriere.Annee, anneeCarriere.EstCadre, _webDataService, _dataWebApiService));
                        if (resultatCalcul != null)
                        {
                            if (anneeCarriere.Annee < 2019)
                            {
                                anneeCarriere.PointsArrco = resultatCalcul.PointsArccoTA + resultatCalcul.PointsArccoT2;
                            }

                            anneeCarriere.PointsAgircTB = resultatCalcul.PointsAgircTB;
                            anneeCarriere.PointsAgircTC = resultatCalcul.PointsAgircTC;
                            anneeCarriere.TotalPointsAgirc = anneeCarriere.PointsAgircTB + anneeCarriere.PointsAgircTC;
                            anneeCarriere.PointsAgircArrco = resultatCalcul.PointsArccoTA + resultatCalcul.PointsArccoT2 + anneeCarriere.TotalPointsAgirc;
                        }
                    }
                }
            }
            else
            {
                anneeCarriere.PointsArrco = 0;
                anneeCarriere.PointsAgircTB = 0;
                anneeCarriere.PointsAgircTC = 0;
                anneeCarriere.TotalPointsAgirc = 0;
                anneeCarriere.PointsAgircArrco = 0;
            }
            // Unlike the synchronous version, this one also runs the points validation hook on the
            // row.
            ValiderPointsRevenu(anneeCarriere);
        }

        /// <summary>
        /// Builds the three totals from the grid, plus the edited row when it is not yet in the
        /// grid, without changing Carriere. Each year counts at most 4. For example, year N with
        /// rows of 3 and 2 counts 4, and year N+1 with one row of 2 counts 2, giving 6.
        /// </summary>
        protected virtual void CalculerTotalTrimestres(AnneeCarriere anneeCarriereTraitee)
        {
            var carriere = this.Carriere.ToList();
            if (anneeCarriereTraitee != null && !carriere.Contains(anneeCarriereTraitee))
            {
                carriere.Add(anneeCarriereTraitee);
            }
            IEnumerable<IGrouping<int, AnneeCarriere>> alain = carriere.GroupBy(ac => ac.Annee);

            int totalTrimestres = alain.Sum(obj => Math.Min(obj.Sum(ac => ac.Trimestres), 4));
            // Assimilated and equivalent quarters use the regime's quarter type and are capped at
            // 4 per year on their own. Rows without a regime are left out of these two totals but
            // count in the overall one.
            int totalTrimestresAssimiles = alain.Sum(obj => Math.Min(obj.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.Assimilés).Sum(ac => ac.Trimestres), 4));
            int totalTrimestresEquivalents = alain.Sum(obj => Math.Min(obj.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.Equivalents).Sum(ac => ac.Trimestres), 4));

            TotalTrimestres = $"{totalTrimestres}";
            TotalTrimestresAssimiles = totalTrimestresAssimiles;
            TotalTrimestresEquivalents = totalTrimestresEquivalents;
        }

        /// <summary>
        /// Same totals over a list given by the caller. The edited row is appended to that list
        /// itself when missing, so the caller sees the change.
        /// </summary>
        protected virtual void CalculerTotalTrimestres(AnneeCarriere anneeCarriereTraitee, List<AnneeCarriere> carriere)
        {
            if (anneeCarriereTraitee != null && !carriere.Contains(anneeCarriereTraitee))
            {
                carriere.Add(anneeCarriereTraitee);
            }
            IEnumerable<IGrouping<int, AnneeCarriere>> alain = carriere.GroupBy(ac => ac.Annee);

            int totalTrimestres = alain.Sum(obj => Math.Min(obj.Sum(ac => ac.Trimestres), 4));
            int totalTrimestresAssimiles = alain.Sum(obj => Math.Min(obj.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.Assimilés).Sum(ac => ac.Trimestres), 4));
            int totalTrimestresEquivalents = alain.Sum(obj => Math.Min(obj.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.Equivalents).Sum(ac => ac.Trimestres), 4));

            TotalTrimestres = $"{totalTrimestres}";
            TotalTrimestresAssimiles = totalTrimestresAssimiles;
            TotalTrimestresEquivalents = totalTrimestresEquivalents;
        }

        /// <summary>
        /// Hook for subclasses; the base does nothing. It is called on the edited row and on every
        /// row in ValiderCarriere.
        /// </summary>
        protected virtual void ValiderRevenuPass(AnneeCarriere anneeCarriere)
        {
            // Do nothing
        }

        /// <summary>
        /// Hook run after nearly every change to a row; the base does nothing.
        /// </summary>
        protected virtual void ValiderPointsRevenu(AnneeCarriere anneeCarriere)
        {
            // Do nothing;
        }

        /// <summary>
        /// Hook taking the whole list, called on the aligned-regimes view model from
        /// ValiderCarriere(List); the base does nothing.
        /// </summary>
        protected virtual void ValiderPointsRevenu(AnneeCarriere anneeCarriere, List<AnneeCarriere> carriere)
        {
            // Do nothing;
        }

        /// <summary>
        /// Hook that recomputes the points totals. Null means all rows, otherwise the edited row.
        /// The base does nothing.
        /// </summary>
        protected virtual void GetTotauxPoints(AnneeCarriere anneeCarriereTraitee)
        {
            // Do nothing;
        }

        /// <summary>
        /// Runs the missing-year check, then validates each grid row and flags years that fall
        /// short of 4 quarters. The quarter sum uses the grid together with Item.AnneeCarrieres, so
        /// rows kept only in the study still count toward a year.
        /// </summary>
        protected virtual void ValiderCarriere()
        {
            var carriereComplete = new ObservableCollection<AnneeCarriere>(Carriere.Union(Item.AnneeCarrieres));

            ValiderAnneesCarriere();
            foreach (var ac in Carriere)
            {
                ValiderPointsRevenu(ac);
                ValiderRevenuPass(ac);

                // The quarter error is cleared first, so a year that now reaches 4 loses its
                // earlier message.
                ac.ClearExternalErrors(nameof(ac.Trimestres));

                if (carriereComplete.Where(a => a.Annee == ac.Annee).Sum(a => a.Trimestres) < 4)
                {
                    ac.AddExternalError(nameof(ac.Trimestres), "Cette année contient moins de 4 trimestres");
                }
            }
        }

        /// <summary>
        /// Validates a list given by the caller, such as the report's combined rows. The
        /// missing-year check runs on a sorted copy holding the same row objects. SALARIES rows
        /// then go through the aligned-regimes view model's validation, and SALARIES, ARRCO and MSA
        /// rows get the 4-quarter check. Rows of other groups are left as they are.
        /// </summary>
        protected virtual void ValiderCarriere(List<AnneeCarriere> carriere)
        {
            // Même ordonne
            var carriereValide = ValiderAnneesCarriere(carriere);

            foreach (AnneeCarriere ac in carriereValide)
            {
                switch (ac.Regime.IdGroupeRegimes)
                {
                    case EGroupeRegimes.SALARIES:
                        ViewModelLocator.TableauCarriereRegimesAlignesVM.ValiderPointsRevenu(ac, carriereValide);
                        ViewModelLocator.TableauCarriereRegimesAlignesVM.ValiderRevenuPass(ac);

                        ac.ClearExternalErrors(nameof(ac.Trimestres));

                        if (carriereValide.Where(a => a.Annee == ac.Annee).Sum(a => a.Trimestres) < 4)
                        {
                            ac.AddExternalError(nameof(ac.Trimestres), "Cette année contient moins de 4 trimestres");
                        }
                        break;

                    case EGroupeRegimes.ARRCO:
                    case EGroupeRegimes.Reg_MSA:
                        ac.ClearExternalErrors(nameof(ac.Trimestres));

                        if (carriereValide.Where(a => a.Annee == ac.Annee).Sum(a => a.Trimestres) < 4)
                        {
                            ac.AddExternalError(nameof(ac.Trimestres), "Cette année contient moins de 4 trimestres");
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Writes a message on each row for the years missing just before it. Up to one row, it
        /// only clears the year errors and returns the same list; otherwise it returns a sorted
        /// copy.
        /// </summary>
        private List<AnneeCarriere> ValiderAnneesCarriere(List<AnneeCarriere> carriere)
        {
            if (carriere.Count <= 1)
            {
                carriere.FirstOrDefault()?.ClearExternalErrors(nameof(AnneeCarriere.Annee));
                return carriere;
            }

            List<AnneeCarriere> carriereComplete = carriere.OrderBy(ac => ac.Annee).ToList();
            AnneeCarriere lastAnneeCarriere = carriereComplete.Last();
            // A marker row for the current year is appended so the loop also collects the gap
            // between the last real year and now. It is removed before returning.
            var endOfLoop = new AnneeCarriere() { Annee = DateTime.Now.Year };
            carriereComplete.Add(endOfLoop);
            int premiereAnneeCarriere = carriereComplete.Select(ac => Convert.ToInt32(ac.Annee)).FirstOrDefault();
            List<string> errorMessages = new List<string>();

            foreach (var ac in carriereComplete)
            {
                errorMessages.Clear();
                ac.ClearExternalErrors(nameof(ac.Annee));

                // The cursor starts at the first year and jumps past each row. With rows N and
                // N+3, the N+3 row receives "Année N+1 manquante" and "Année N+2 manquante". Rows
                // sharing a year add nothing.
                for (; premiereAnneeCarriere < ac.Annee; premiereAnneeCarriere++)
                {
                    errorMessages.Add($"Année {premiereAnneeCarriere} manquante");
                }

                if (errorMessages.Any())
                {
                    ac.AddRangeExternalError(nameof(ac.Annee), errorMessages);
                }

                premiereAnneeCarriere = ac.Annee + 1;
            }
            // After the loop the list holds the marker's messages: the years after the last row up
            // to the year before now. They are attached to the first row of the last real year.
            carriereComplete.FirstOrDefault(ac => ac.Annee == lastAnneeCarriere.Annee).AddRangeExternalError(nameof(AnneeCarriere.Annee), errorMessages);
            carriereComplete.Remove(endOfLoop);

            return carriereComplete;
        }

        /// <summary>
        /// Same gap check over the grid and AnneesCarriereAutres together, so a year present only
        /// in another view is not reported missing. The early exit looks at Carriere alone.
        /// </summary>
        private void ValiderAnneesCarriere()
        {
            if (Carriere.Count <= 1)
            {
                Carriere.FirstOrDefault()?.ClearExternalErrors(nameof(AnneeCarriere.Annee));
                return;
            }

            List<AnneeCarriere> carriereComplete = Carriere.Union(AnneesCarriereAutres).OrderBy(ac => ac.Annee).ToList();
            int lastAnneeCarriere = carriereComplete.Last().Annee;
            var endOfLoop = new AnneeCarriere() { Annee = DateTime.Now.Year };
            carriereComplete.Add(endOfLoop);
            int premiereAnneeCarriere = carriereComplete.Select(ac => Convert.ToInt32(ac.Annee)).FirstOrDefault();
            List<string> errorMessages = new List<string>();

            foreach (var ac in carriereComplete)
            {
                errorMessages.Clear();
                ac.ClearExternalErrors(nameof(AnneeCarriere.Annee));

                for (; premiereAnneeCarriere < ac.Annee; premiereAnneeCarriere++)
                {
                    errorMessages.Add($"Année {premiereAnneeCarriere} manquante");
                }

                if (errorMessages.Any())
                {
                    ac.AddRangeExternalError(nameof(AnneeCarriere.Annee), errorMessages);
                }

                premiereAnneeCarriere = ac.Annee + 1;
            }
            // As in the list version, the trailing missing years are attached to the first row of
            // the last year. That row can come from AnneesCarriereAutres.
            carriereComplete.FirstOrDefault(ac => ac.Annee == lastAnneeCarriere).AddRangeExternalError(nameof(AnneeCarriere.Annee), errorMessages);
            carriereComplete.Remove(endOfLoop);
        }

        /// <summary>
        /// True when no row of that year has a group contained in the combined
        /// ARRCO_AGIRC_CHOMAGE_MALADIE_GDE flags. Every row of the year must have a Regime.
        /// </summary>
        protected bool ConditionAucunRegimeMemeAnnee(int annee, System.Collections.ObjectModel.ObservableCollection<AnneeCarriere> carriere)
        {
            return !carriere.Any(ac2 => ac2.Annee == annee && EGroupeRegimes.ARRCO_AGIRC_CHOMAGE_MALADIE_GDE.HasFlag(ac2.Regime.IdGroupeRegimes));
        }

        /// <summary>
        /// Calls the helper to attach other-situation rows to a regime. Rows it returns as
        /// unattached only cause a warning and a telemetry event. Exceptions are logged and not
        /// rethrown, so saving carries on.
        /// </summary>
        protected virtual void RattacherAnneeCarrieresAutresSituationsAUnRegime(ObservableCollection<AnneeCarriere> carriere, Func<AnneeCarriere, bool> condition)
        {
            try
            {
                if (TableauCarriereHelper.RattacherAnneeCarrieresAutresSituationsAUnRegime(carriere, condition).Any())
                {
                    LogHelper.MessageWarning($"TableauCarriereViewModel.RattacherAnneeCarrieresAutresSituationsAUnRegime AnneeCarrieres NON RATTACHEES !?");
                    App.InsightHelper.TrackNonFatalExceptions(new Exception("AnneeCarrieres NON RATTACHEES !?"));
                };
            }
            catch (Exception e)
            {
                LogHelper.MessageWarning("RattacherAnneeCarrieresAutresSituationsAUnRegime" + e.Message + e.StackTrace);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }

        /// <summary>
        /// The quarters a year still lacks after its salaried rows are served. It is recorded in
        /// the first pass and consumed in the second pass.
        /// </summary>
        private class RepartitionTrimestreParticulier
        {
            public int NombreTrimestre { get; set; }
            public int Annee { get; set; }
        }

        /// <summary>
        /// Checks run before anything is written: every year inside the allowed range, every row
        /// with a regime, and no two rows sharing a year and IdRegime. The first failure shows its
        /// message and returns false. Read-only views skip the rebuild and save steps.
        /// </summary>
        public override Task<bool> IsValid()
        {
            if (Carriere.Any(item => item.Annee == 0 || item.Annee < MinYearsValue || item.Annee > MaxYearsValue))
            {
                _dialogService.ShowMessageBox(this, "Vous devez renseigner une année valide sur toutes les lignes.", "",
                                                  MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                return Task.FromResult(false);
            }

            if (Carriere.Any(item => item.Regime == null))
            {
                _dialogService.ShowMessageBox(this, "Vous devez renseigner un régime sur toutes les lignes.", "",
                                                  MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                return Task.FromResult(false);
            }

            // Duplicates are found by the pair (year, IdRegime). Two rows for year N with the same
            // regime stop the save.
            if (Carriere.GroupBy(ac => new { ac.Annee, ac.IdRegime })
                        .Any(grp => grp.Count() > 1))
            {
                _dialogService.ShowMessageBox(this, "Le relevé de carrière ne doit pas contenir de doublon (même année, même régime). Veuillez corriger votre saisie avant de poursuivre.", "",
                                                  MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                return Task.FromResult(false);
            }

            if (!IsReadOnly)
            {
                // creation reponses
                Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(AnneesCarriereAutres.Union(Carriere));
                // Item.AnneeCarrieres has just been rebuilt from AnneesCarriereAutres and the
                // grid. The rows are then attached to regimes, and the study answers are updated
                // from that list and the client record.
                this.RattacherAnneeCarrieresAutresSituationsAUnRegime(Item.AnneeCarrieres, null);

                var calculRetraite = new CalculRetraiteJsonFormatter();

                ReponseHelper.MettreAJourOuAjouterReponseEtude(
                    calculRetraite.GetReponsesReleveDeCarriere(Item.AnneeCarrieres?.ToList(), this._dataService.GetClient(Item.IdClient)), Item);
            }

            //Sauvegarde infos etude
            if (!IsReadOnly && !SauvegarderRdC())
            {
                // Shown when SauvegarderRdC fails. ImportRISFilePath is then kept, so the next
                // successful save still records the imported PDF.
                _dialogService.ShowMessageBox(this, "Une erreur s'est produite lors de la sauvegarde de l'étude en cours. Veuillez réessayer et si cela persiste, contacter Welvovo rapidement.", "",
                                                  MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                return Task.FromResult(false);
            }

            // Emptied after a save so the imported file is not recorded again next time. A
            // read-only view also reaches this line.
            ImportRISFilePath = string.Empty;

            if (!IsReadOnly)
            {
                _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");

                // Sends the saved rows to telemetry only when the grid has any.
                if (Carriere != null && Carriere.Any())
                {
                    App.InsightHelper.TrackAnneesCarrieres(Carriere.ToList(), true);
                }
            }
            return Task.FromResult(true);
        }

        /// <summary>
        /// Saves the study, then records the imported PDF as a Document when a path is pending.
        /// Returns false when there is no study, the view is read-only or the study save fails.
        /// </summary>
        private bool SauvegarderRdC()
        {
            if (Item != null && !IsReadOnly)
            {
                bool result = this._dataService.SauvegarderEtude(this.Item, true, false);

                if (result && !string.IsNullOrEmpty(ImportRISFilePath))
                {
                    var document = new Document()
                    {
                        NomDocument = ImportRISFilePath,
                        IdEtude = Item.Id,
                        DateCreation = DateTime.UtcNow,
                        TypeDoc = (int)ETypesDeDocument.TypePdfComp,
                        IdClient = Item.IdClient,
                    };

                    if (Item.Document == null)
                    {
                        Item.Document = new List<Welvovo.Model.Entity.Document>();
                    }

                    this._dataService.SauvegarderDocument(document);
                    return true;
                }

                return result;
            }
            return false;
        }

        /// <summary>
        /// Runs on each navigation to the page. It reloads the birth date, moves the year floor to
        /// the birth year, or 1920 without one, and tells the three other views whether the study
        /// holds rows matching their conditions.
        /// </summary>
        public override void NavigateLoaded()
        {

            App.InsightHelper.TrackPageView(new PageViewTelemetry("TableauCarriere"));
            base.NavigateLoaded();
            if (Item != null)
            {
                _dateNaissance = _dataService.GetClient(this.Item.IdClient).DateDeNaissance;
                MinYearsValue = _dateNaissance?.Year ?? 1920;

                ViewModelLocator.TableauCarriereRegimesAlignesVM.ContientDonnees = Item.AnneeCarrieres.Any(ac => TableauCarriereHelper.ConditionLURA(ac));
                ViewModelLocator.PointsRegimeMsaVM.ContientDonnees = Item.AnneeCarrieres.Any(ac => TableauCarriereHelper.ConditionMSA(ac));
                ViewModelLocator.PointsRegimesLiberauxVM.ContientDonnees = Item.AnneeCarrieres.Any(ac => TableauCarriereHelper.ConditionPL(ac));
            }
        }

        /// <summary>
        /// True only when a previous row is set and both rows have the same Regime by ==, the same
        /// revenue and the same quarters. It returns false once _lastAnneeCarriere has been reset
        /// by a delete.
        /// </summary>
        protected bool CompareAc(AnneeCarriere anneeCarriere)
        {
            if (_lastAnneeCarriere != null &&
                            anneeCarriere.Regime == _lastAnneeCarriere.Regime &&
                            anneeCarriere.RevenusAnnuel == _lastAnneeCarriere.RevenusAnnuel &&
                            anneeCarriere.Trimestres == _lastAnneeCarriere.Trimestres)
            {
                return true;
            }
            return false;
        }

        public enum ETypeReleveDeCarriere
        {
            LURA, PL, MSA, SYNTHESE
        }

        /// <summary>
        /// Receives the messages subscribed in the constructor under the "AnneeCarriere à comparer"
        /// token, a row together with a Type. The base does nothing; subclasses override it.
        /// </summary>
        protected virtual void AfficherToastDupliquerLigne(Tuple<AnneeCarriere, Type> objetsReceptionnes)
        {

        }
        #endregion
    }
}
