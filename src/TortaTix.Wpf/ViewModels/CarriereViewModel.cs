/*
 * Hosts the career-record step as a tab container. It registers three child views (aligned schemes
 * table, liberal-scheme points, MSA points) and forwards read-only state, validation, next
 * navigation and the zoom command to them or to the current tab. On load it caps each child's
 * maximum year at last year. From the user's software licences it then decides whether the shared
 * zoom banner shows and whether the extra-data button is enabled, and the service decides whether
 * the delegation button appears. Moving next or leaving the page hides the banner on the shared
 * NavigationService.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using DevExpress.Mvvm.Native;
using TortaTix.Wpf.Asserts;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using Syncfusion.UI.Xaml.Charts;

namespace TortaTix.Wpf.ViewModels
{
    public class CarriereViewModel : TabNavigationViewModel<Etude>
    {
        #region fields

        /// <summary>
        /// Kept to query the delegation button's visibility on load; it is also handed to the base
        /// class.
        /// </summary>
        private readonly IDataService _dataService;

        #endregion

        #region public constructors

        public CarriereViewModel(IDataService dataService, IWebDataService webDataService, IDialogService dialogService) : base(dataService)
        {
            

            _dataService = dataService;
            // Exposes the singleton navigation service to the view; NavigateLoaded and
            // OnNavigateFrom change its zoom banner.
            Service = NavigationService.Instance;

            Title = "Relevé de Carrière";

            // Children are registered with the IsReadOnly value current at construction;
            // ReadOnlyChanged keeps them in step afterwards.
            InitChildsViewModels();
        }

        #endregion

        /// <summary>
        /// Geck pour l'affichage du graph
        /// </summary>
        public NavigationService Service { get; }

        /// <summary>
        /// Geck pour l'affichage du graph
        /// </summary>
        public string PathTrimestresGraph { get; set; }

        /// <summary>
        /// Geck pour l'affichage du graph
        /// </summary>
        public string PathPourcentageAnomalieGraph { get; set; }

        /// <summary>
        /// Le nom de la propriété dépendante <see cref="IsEnabledBttnDonneesComp"/>.
        /// </summary>
        public const string LimiteZoomCarrierePropertyName = "IsEnabledBttnDonneesComp";

        /// <summary>
        /// Starts enabled. NavigateLoaded disables it only for users holding the Pack Office
        /// licence without Standard.
        /// </summary>
        private bool _isEnabledBttnDonneesComp = true;
        public bool IsEnabledBttnDonneesComp
        {
            get
            {
                return _isEnabledBttnDonneesComp;
            }

            set
            {
                if (_isEnabledBttnDonneesComp == value)
                {
                    return;
                }

                _isEnabledBttnDonneesComp = value;
                RaisePropertyChanged(LimiteZoomCarrierePropertyName);
            }
        }

        /// <summary>
        /// Le nom de la propriété dépendante <see cref="PopUpToolTipLimitationZoomVisibility"/>.
        /// </summary>
        public const string ToolTipLimitationZoomVisibilityPropertyName = "PopUpToolTipLimitationZoomVisibility";

        /// <summary>
        /// NavigateLoaded forces it to false for users who are not restricted.
        /// </summary>
        private bool _popUpToolTipLimitationZoomVisibility;
        public bool PopUpToolTipLimitationZoomVisibility
        {
            get
            {
                return _popUpToolTipLimitationZoomVisibility;
            }

            set
            {
                if (_popUpToolTipLimitationZoomVisibility == value)
                {
                    return;
                }

                _popUpToolTipLimitationZoomVisibility = value;
                RaisePropertyChanged(ToolTipLimitationZoomVisibilityPropertyName);
            }
        }

        /// <summary>
        /// Le nom de la propriété dépendante <see cref="VisibilityBoutonDelegation"/>.
        /// </summary>
        public const string VisibilityBoutonDelegationPropertyName = "VisibilityBoutonDelegation";

        /// <summary>
        /// Stays collapsed until NavigateLoaded applies the value from GetCTAVisibility.
        /// </summary>
        private Visibility _visibilityBoutonDelegation = Visibility.Collapsed;
        public Visibility VisibilityBoutonDelegation
        {
            get
            {
                return _visibilityBoutonDelegation;
            }

            set
            {
                if (_visibilityBoutonDelegation == value)
                {
                    return;
                }

                _visibilityBoutonDelegation = value;
                RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
            }
        }

        private RelayCommand _deleguerLiquidationCommand;

        /// <summary>
        /// Gets the DeleguerLiquidationCommand.
        /// </summary>
        public RelayCommand DeleguerLiquidationCommand
        {
            get
            {
                // Built once and reused. The false argument is MVVM Light's keepTargetAlive flag.
                return _deleguerLiquidationCommand
                    ?? (_deleguerLiquidationCommand = new RelayCommand(() =>
                    {
                        // Times only the launch of the external form, not the user's time in it;
                        // the seconds are sent as a telemetry metric.
                        System.Diagnostics.Stopwatch measureTime = System.Diagnostics.Stopwatch.StartNew();
                        var urlDeleguerLiquidation = "https://form.example/externaliser-missions-retraite";

                        // Shell execution is needed so that the address opens in the default
                        // browser rather than being run as a program.
                        System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo
                        {
                            FileName = urlDeleguerLiquidation,
                            UseShellExecute = true
                        });
                        measureTime.Stop();
                        App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(CarriereViewModel)}/{nameof(DeleguerLiquidationCommand)}"), measureTime.Elapsed.TotalSeconds);
                    }, false));
            }
        }

        private RelayCommand _zoomRISCommand;

        /// <summary>
        /// Gets the ZoomRISCommand.
        /// </summary>
        public RelayCommand ZoomRISCommand
        {
            get
            {
                return _zoomRISCommand
                    ?? (_zoomRISCommand = new RelayCommand(
                        ExecuteZoomRISCommand, false));
            }
        }

        /// <summary>
        /// Only the aligned-schemes table handles zoom; on the other tabs the command does nothing.
        /// </summary>
        private void ExecuteZoomRISCommand()
        {
            if (CurrentContent is TableauCarriereViewModel)
            {
                (CurrentContent as TableauCarriereViewModel).ZoomRISCommand.Execute(null);
            }
        }

        private RelayCommand _moveNext;

        /// <summary>
        /// Gets the MoveNext.
        /// </summary>
        public RelayCommand MoveNext
        {
            get
            {
                return _moveNext
                    ?? (_moveNext = new RelayCommand(
                        ExecuteMoveNext, false));
            }
        }

        /// <summary>
        /// Delegates to the parent retirement-review page, which owns step-to-step navigation.
        /// </summary>
        private void ExecuteMoveNext()
        {
            ViewModelLocator.BilanRetraiteVM.MoveNextCommand.Execute(null);
        }

        #region implemented abstract members of NavigationViewModelBase

        /// <summary>
        /// The year caps are set before the base call. If the current year is N, the child tables
        /// allow years up to N − 1.
        /// </summary>
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Carriere"));
            TextBoxSearchVisibility = Visibility.Collapsed;
            ViewModelLocator.TableauCarriereRegimesAlignesVM.MaxYearsValue = DateTime.Now.Year - 1;
            ViewModelLocator.PointsRegimesLiberauxVM.MaxYearsValue = DateTime.Now.Year - 1;
            ViewModelLocator.PointsRegimeMsaVM.MaxYearsValue = DateTime.Now.Year - 1;

            base.NavigateLoaded();

            var logicielsUtilisateur = NavigationService.Instance.GetUser().Logiciel.ToList();

            // Restricted users are those with Pack Office but without Standard. A user holding
            // both falls into the else branch: the banner is hidden and the button enabled.
            if (logicielsUtilisateur.Any(log => log.CodeLogiciel == (long)ELogiciel.ZoomCarriere /*Pack Office*/) && !logicielsUtilisateur.Any(log => log.CodeLogiciel == (long)ELogiciel.StrategieRetraite) /*standard*/)
            {
                NavigationService.Instance.VersionZoomVisibility = Visibility.Visible;
                IsEnabledBttnDonneesComp = false;
            }
            else
            {
                NavigationService.Instance.VersionZoomVisibility = Visibility.Collapsed;
                IsEnabledBttnDonneesComp = true;
                PopUpToolTipLimitationZoomVisibility = false;
            }

            VisibilityBoutonDelegation = _dataService.GetCTAVisibility();
        }

        /// <summary>
        /// Pushes the container's read-only state to every registered child.
        /// </summary>
        protected override void ReadOnlyChanged()
        {
            ViewModelList.ForEach(vm =>
            {
                vm.IsReadOnly = IsReadOnly;
            });
        }

        protected override void UnRegister(NavigationFrameViewModel<Etude> viewModel)
        {
            UnRegisterViewModel(viewModel);
        }

        /// <summary>
        /// The banner is hidden first, then the current tab and finally the container handle the
        /// move.
        /// </summary>
        public override void NavigateNext()
        {
            //Actualisation du graph
            NavigationService.Instance.VersionZoomVisibility = Visibility.Collapsed;

            CurrentContent.NavigateNext();
            base.NavigateNext();
        }

        /// <summary>
        /// Only the visible tab is validated; the other tabs are not checked here.
        /// </summary>
        public override Task<bool> IsValid()
        {
            return CurrentContent.IsValid();
        }

        /// <summary>
        /// These are the shared locator instances, the same ones whose MaxYearsValue NavigateLoaded
        /// sets.
        /// </summary>
        public override void InitChildsViewModels()
        {
            RegisterViewModel(ViewModelLocator.TableauCarriereRegimesAlignesVM, IsReadOnly, "Régimes alignés");
            RegisterViewModel(ViewModelLocator.PointsRegimesLiberauxVM, IsReadOnly, "Régimes libéraux");
            RegisterViewModel(ViewModelLocator.PointsRegimeMsaVM, IsReadOnly, "MSA");
        }

        #endregion
        /// <summary>
        /// The banner lives on the shared singleton, so it is hidden here to keep it from showing
        /// on the next page.
        /// </summary>
        public override void OnNavigateFrom()
        {
            Service.VersionZoomVisibility = Visibility.Collapsed;
            base.OnNavigateFrom();
        }
    }
}
