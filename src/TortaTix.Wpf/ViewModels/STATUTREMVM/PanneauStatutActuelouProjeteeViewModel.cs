/*
 * Drives the panel where the user chooses whether the study compares the current status with a
 * projected one. Init stores the study as Item and hooks the current situation and every base
 * question of the shared director view model, so each change re-runs validation and refreshes both
 * buttons. The buttons stay disabled until a legal form is chosen and that view model reports the
 * form valid. The yes path marks the study as compared, saves and moves on; the no path clears the
 * compared situation, revalidates, saves and moves on. VisibilityRegimeFiscal mirrors the director
 * view model through its PropertyChanged event.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using log4net;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PanneauStatutActuelouProjeteeViewModel : NavigationFrameViewModel<Welvovo.Model.STATUTREM.EtudeSrem>
    {
        private readonly IDataService _dataService;
        private readonly IWebDataService _webDataService;
        private readonly INotificationService _notificationService;
        /// <summary>
        /// Name passed to RaisePropertyChanged by the setter below; it must match the property name
        /// for bindings to update.
        /// </summary>
        public const string VisibilityStatutsActuelOuProjeteePropertyName = "VisibilityStatutsActuelOuProjetee";
        private Visibility _visibilityStatutsActuelOuProjetee;
        private bool _estFormulaireValide;
        private Visibility _visibilityRegimeFiscal;
        private readonly IDialogService _dialogService;
        private RelayCommand _buttonOuiCommand;
        private RelayCommand _buttonNonCommand;
        /// <summary>
        /// Cached answer returned by CanExecuteButtonCommand for both buttons. Only
        /// UpdateCanExecuteAsync sets it, and it starts false, so both buttons stay disabled until
        /// that method finds a legal form and a valid form.
        /// </summary>
        private bool _canExecuteButtons;
        public Visibility VisibilityStatutsActuelOuProjetee
        {
            get
            {
                return _visibilityStatutsActuelOuProjetee;
            }

            set
            {
                if (_visibilityStatutsActuelOuProjetee == value)
                {
                    return;
                }

                _visibilityStatutsActuelOuProjetee = value;

                RaisePropertyChanged(VisibilityStatutsActuelOuProjeteePropertyName);
            }
        }
        /// <summary>
        /// Changing the value also makes both commands re-query; UpdateCanExecuteAsync raises
        /// CanExecuteChanged again after it stores the new cached flag.
        /// </summary>
        public bool EstFormulaireValide
        {
            get { return _estFormulaireValide; }
            set
            {
                if (_estFormulaireValide != value)
                {
                    _estFormulaireValide = value;
                    RaisePropertyChanged(nameof(EstFormulaireValide));
                    ButtonOuiCommand.RaiseCanExecuteChanged();
                    ButtonNonCommand.RaiseCanExecuteChanged();
                }
            }
        }
        public Visibility VisibilityRegimeFiscal
        {
            get
            {
                return _visibilityRegimeFiscal;
            }

            set
            {
                if (_visibilityRegimeFiscal == value)
                {
                    return;
                }
                _visibilityRegimeFiscal = value;
                RaisePropertyChanged(nameof(VisibilityRegimeFiscal));
            }
        }
        /// <summary>
        /// Copies the director view model's value; the subscription in the constructor calls this
        /// again each time that value changes.
        /// </summary>
        public void UpdateVisibility()
        {
            VisibilityRegimeFiscal = ViewModelLocator.StatutRemStatutDirigeantVM.VisibilityRegimeFiscal;
        }
        public PanneauStatutActuelouProjeteeViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService,IDialogService dialogService)
        {
            _dataService = dataService;
            _webDataService = webDataService;
            _notificationService = notificationService;
            _dialogService = dialogService;

            // The handler filters on the property name so only VisibilityRegimeFiscal changes are
            // copied; the call after the subscription sets the initial value.
            ViewModelLocator.StatutRemStatutDirigeantVM.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == nameof(ViewModelLocator.StatutRemStatutDirigeantVM.VisibilityRegimeFiscal))
                {
                    UpdateVisibility();
                }
            };
            UpdateVisibility();
        }

        /// <summary>
        /// Must run before the buttons are used, since the commands and the handlers below read
        /// Item.
        /// </summary>
        public void Init(EtudeSrem etudeSrem)
        {
            Item = etudeSrem;
            Item.SituationActuelle.PropertyChanged += SituationActuelle_PropertyChanged;

            CheckCanExecute();
            // Not awaited: Init returns before validation ends, and the buttons update when
            // IsValid completes.
            UpdateCanExecuteAsync();
            var questionsBase = ViewModelLocator.StatutRemStatutDirigeantVM.Model.AllQuestionsBase;
            foreach (var question in questionsBase)
            {
                // Any change to a base question re-runs the full validation.
                question.PropertyChanged += async (s, e) => { await UpdateCanExecuteAsync(); };
            }
        }

        /// <summary>
        /// Refreshes the buttons only once a legal form and tax regime is chosen, recomputing the
        /// cached flag before CanExecuteChanged is raised.
        /// </summary>
        private async void SituationActuelle_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal != null)
            {
                await UpdateCanExecuteAsync();
            }
        }

        /// <summary>
        /// The CanExecute results are not used; the RaiseCanExecuteChanged calls make bound buttons
        /// query CanExecuteButtonCommand again.
        /// </summary>
        private void CheckCanExecute()
        {
            ButtonOuiCommand.CanExecute(null);
            ButtonOuiCommand.RaiseCanExecuteChanged();
            ButtonNonCommand.CanExecute(null);
            ButtonNonCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Created on first access and shares its can-execute rule with ButtonNonCommand, so both
        /// buttons are enabled or disabled together.
        /// </summary>
        public RelayCommand ButtonOuiCommand
        {
            get
            {
                return _buttonOuiCommand
                    ?? (_buttonOuiCommand = new RelayCommand(async () =>
                    {
                        ExecuteButtonOuiCommand();
                    },
                    CanExecuteButtonCommand));
            }
        }

        /// <summary>
        /// EstAvecComparaison is set before saving so the saved study records the choice; the
        /// duration sent to telemetry, in seconds, covers the save and the navigation.
        /// </summary>
        private async void ExecuteButtonOuiCommand()
        {
            var stopWatch = Stopwatch.StartNew();

            Item.EstAvecComparaison = true;
            await SauvegarderEtude();
            ExecuteButtonSuivantCommand();
            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{GetType().Name}/BoutonOptimiserStatut/AvecComparaison"), stopWatch.Elapsed.TotalSeconds);
            return;
        }
        /// <summary>
        /// EstValidee receives the save result, which picks the notification text. An exception is
        /// logged and not rethrown, so the caller carries on; the finally block restores the cursor
        /// on every path.
        /// </summary>
        public async Task SauvegarderEtude()
        {
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
            try
            {
                EstValidee = await StatutRemHelper.Sauvegarder(Item, _dataService);
                if (EstValidee)
                {
                    _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
                    return;
                }

                _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", "/TortaTix;component/images/warning.png");
                return;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }

        public RelayCommand ButtonNonCommand
        {
            get
            {
                return _buttonNonCommand
                    ?? (_buttonNonCommand = new RelayCommand(async () =>
                    {
                        ExecuteButtonNonCommandAsync();
                    },
                    CanExecuteButtonCommand));
            }
        }

        /// <summary>
        /// With no Item or no legal form, the buttons are disabled without asking the director view
        /// model to validate.
        /// </summary>
        private async Task UpdateCanExecuteAsync()
        {
            if (Item?.SituationActuelle.FormeJuridiqueEtRegimeFiscal != null)
            {
                EstFormulaireValide = await ViewModelLocator.StatutRemStatutDirigeantVM.IsValid();
                _canExecuteButtons = EstFormulaireValide;
            }
            else
            {
                _canExecuteButtons = false;
            }
            ButtonOuiCommand.RaiseCanExecuteChanged();
            ButtonNonCommand.RaiseCanExecuteChanged();
        }

        private bool CanExecuteButtonCommand()
        {
            return _canExecuteButtons;
        }


        /// <summary>
        /// When the tax regime list id is 2, only a message is shown and the study is left
        /// untouched.
        /// </summary>
        private async void ExecuteButtonNonCommandAsync()
        {

            if (Item != null && Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal != null && Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal == 2)
            {
                _dialogService.ShowMessageBox(this, "Une stratégie d'optimisation de la rémunération n'est réalisable qu'en forme sociétaire. Cette démarche n'a pas de sens dans le cadre des entreprises ayant opté pour l'IR.", string.Empty, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
            }
            else
            {
                var stopWatch = Stopwatch.StartNew();
                // Only a hypothesis with a non-zero Id is passed to SupprimerHypothese before the
                // compared situation is replaced by an empty Situation.
                if (Item.SituationComparee.HypotheseEnCours.Id != 0)
                {
                    _dataService.SupprimerHypothese(Item.SituationComparee.HypotheseEnCours);
                }
                Item.SituationComparee = new Welvovo.Model.STATUTREM.Situation();
                Item.EstAvecComparaison = false;

                // The compared situation is already cleared and EstAvecComparaison set to false
                // here, so an incomplete form keeps those changes in memory; returning early also
                // skips the telemetry event.
                var isValid = await ViewModelLocator.StatutRemStatutDirigeantVM.IsValid();
                if (isValid)
                {
                    await SauvegarderEtude();
                    ExecuteButtonSuivantCommand();
                }
                else
                {
                    _dialogService.ShowMessageBox(this, "Vous devez remplir toutes les questions obligatoires", "Saisie incomplète", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                    return;
                }
                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{GetType().Name}/BoutonOptimiserStatut/SansComparaison"), stopWatch.Elapsed.TotalSeconds);
            }
        }
        /// <summary>
        /// Marks the current step validated and stops the director model listening to its base
        /// questions before MoveNextCommand runs, so navigation starts with the step already
        /// validated.
        /// </summary>
        public void ExecuteButtonSuivantCommand()
        {
            Mouse.OverrideCursor = null;
            Item.DernierEcransSauvegarder = "StatutREM_StatutDir";
            ViewModelLocator.StatutREMVM.CurrentContent.EstValidee = true;
            ViewModelLocator.StatutRemStatutDirigeantVM.Model.StopEcouteQuestionsBase();
            ViewModelLocator.StatutREMVM.MoveNextCommand.Execute(null);
        }
    }
}
