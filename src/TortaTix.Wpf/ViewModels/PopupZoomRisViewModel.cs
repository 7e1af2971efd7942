/*
 * Drives a two-stage report popup: it first shows Generer and Annuler, then, once
 * ExecuteGenererCommand has asked the career table's view model to build the anomaly report, it
 * swaps them for Terminer and Poursuivre and rewrites the message. Whether Poursuivre is enabled
 * depends on the product codes of the current user from NavigationService. Every exit (Annuler,
 * Poursuivre, Terminer) goes through Close, which closes the shared modal held by
 * ViewModelLocator.ModalVM and sends telemetry. The bindable properties share one setter pattern,
 * so the view is only notified when a value really changes.
 */
using TortaTix.Wpf.Navigation;
namespace TortaTix.Wpf.ViewModels
{
    #region

    using CommunityToolkit.Mvvm.Input;
    using System;
    using System.Linq;
    using System.Windows;

    #endregion

    public class PopupZoomRisViewModel : NavigationViewModel
    {
        /// <summary>
        /// Each command field stays null until its property is first read; the property then
        /// creates the RelayCommand and caches it, so bindings always get the same instance.
        /// </summary>
        private RelayCommand _annulerCommand;

        private RelayCommand _genererCommand;

        private RelayCommand _poursuivreCommand;

        private RelayCommand _terminerCommand;

        #region IsBusy

        /// <summary>
        ///   The <see cref = "IsBusy" /> property's name.
        /// </summary>
        public const string IsBusyPropertyName = "IsBusy";

        /// <summary>
        /// Set to true for the duration of report generation and back to false once the popup has
        /// switched to its finished state.
        /// </summary>
        private bool _isBusy;

        #endregion

        #region EstAnnule

        /// <summary>
        ///   The <see cref = "EstAnnule" /> property's name.
        /// </summary>
        public const string EstAnnulePropertyName = "EstAnnule";

        /// <summary>
        /// Only Annuler sets this to true. Because it is public, it can still be read after the
        /// popup closes, to tell a cancel apart from Poursuivre, which also closes without
        /// navigating.
        /// </summary>
        private bool _estAnnule;

        #endregion

        #region VisibilityAnnulerButton

        /// <summary>
        ///   The <see cref = "VisibilityAnnulerButton" /> property's name.
        /// </summary>
        public const string VisibilityAnnulerButtonPropertyName = "VisibilityAnnulerButton";

        /// <summary>
        /// No initializer, so this starts at default(Visibility), which is Visible. Annuler
        /// therefore shows in the first stage, while Poursuivre and Terminer start Collapsed.
        /// </summary>
        private Visibility _visibilityAnnulerButton;

        #endregion

        #region VisibilityPoursuivreButton

        /// <summary>
        ///   The <see cref = "VisibilityPoursuivreButton" /> property's name.
        /// </summary>
        public const string VisibilityPoursuivreButtonPropertyName = "VisibilityPoursuivreButton";

        private Visibility _visibilityPoursuivreButton = Visibility.Collapsed;

        #endregion

        #region VisibilityTerminerButton

        /// <summary>
        ///   The <see cref = "VisibilityTerminerButton" /> property's name.
        /// </summary>
        public const string VisibilityTerminerButtonPropertyName = "VisibilityTerminerButton";

        private Visibility _visibilityTerminerButton = Visibility.Collapsed;

        #endregion

        #region VisibilityGenererButton

        /// <summary>
        ///   The <see cref = "VisibilityGenererButton" /> property's name.
        /// </summary>
        public const string VisibilityGenererButtonPropertyName = "VisibilityGenererButton";

        /// <summary>
        /// Like Annuler, this starts Visible by default and is collapsed once the report has been
        /// generated.
        /// </summary>
        private Visibility _visibilityGenererButton;

        #endregion

        #region IsEnabledBttnPoursuivre

        /// <summary>
        ///   The <see cref = "IsEnabledBttnPoursuivre" /> property's name.
        /// </summary>
        public const string IsEnabledBttnPoursuivrePropertyName = "IsEnabledBttnPoursuivre";

        /// <summary>
        /// Starts enabled. Only ExecuteGenererCommand changes it, after the report exists, so
        /// before generation the button is merely collapsed, not disabled.
        /// </summary>
        private bool _isEnabledBttnPoursuivre = true;

        #endregion

        #region PopUpToolTipBttnPoursuivre

        /// <summary>
        ///   The <see cref = "PopUpToolTipBttnPoursuivre" /> property's name.
        /// </summary>
        public const string PopUpToolTipBttnPoursuivrePropertyName = "PopUpToolTipBttnPoursuivre";

        /// <summary>
        /// This class only ever assigns false here, and only on the enabled branch of the licence
        /// check.
        /// </summary>
        private bool _popUpToolTipBttnPoursuivre;

        #endregion

        #region Text

        /// <summary>
        ///   The <see cref = "Text" /> property's name.
        /// </summary>
        public const string TextPropertyName = "Text";

        /// <summary>
        /// This first-stage message is replaced by the completion message at the end of
        /// ExecuteGenererCommand.
        /// </summary>
        private string _text = "Vous êtes sur le point de générer un rapport détaillé des anomalies présentes dans le relevé de carrière.";

        #endregion

        public RelayCommand AnnulerCommand => _annulerCommand
            ?? (_annulerCommand = new RelayCommand(ExecuteAnnulerCommand));

        /// <summary>
        /// EstAnnule is set before Close, so the flag is already true by the time the modal closes.
        /// </summary>
        private void ExecuteAnnulerCommand()
        {
            EstAnnule = true;
            Close();
        }

        public RelayCommand GenererCommand => _genererCommand
            ?? (_genererCommand = new RelayCommand(ExecuteGenererCommand));

        /// <summary>
        /// The method is async void so it can be bound to a RelayCommand. The await lets the report
        /// be built while the busy state and dimmed window are already on screen.
        /// </summary>
        private async void ExecuteGenererCommand()
        {
            // Times the whole generation sequence, including the fixed pause, and the total is
            // reported in seconds at the end.
            var stopwatch = System.Diagnostics.Stopwatch.StartNew();

            // Dims the main window. It is paired with ResetWindowOpacity below, so both calls must
            // stay on the same path.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            IsBusy = true;

            // The report is only created when the career area currently shows a
            // TableauCarriereViewModel. Otherwise this step is skipped, but the popup still moves
            // to its finished state.
            if (ViewModelLocator.CarriereVM.CurrentContent is TableauCarriereViewModel carriereVM)
            {
                try
                {
                    await carriereVM.CreateRapportZoomRis();
                }
                catch (Exception ex)
                {
                    TortaTix.Wpf.Helpers.LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                    ViewModelLocator.MainWindowVM.IsBusy = false;
                    IsBusy = false;
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    return;
                }
            }

            // Blocks the current thread for 500 ms after the report step and before the message
            // and buttons change.
            System.Threading.Thread.Sleep(500);

            // The message is built with Environment.NewLine so it displays on four lines: the
            // result, the save-and-home option, "ou", and the continue option.
            Text = "Vous venez de terminer l'analyse du RIS :" + Environment.NewLine +
                "Enregistrez votre rapport et revenez à l'accueil " + Environment.NewLine + "ou" +
                Environment.NewLine +
                "Poursuivez votre étude afin de chiffrer les droits à retraite futurs de votre client.";

            // These four assignments switch the popup to its second stage, hiding Generer and
            // Annuler and showing Terminer and Poursuivre.
            VisibilityGenererButton = Visibility.Collapsed;
            VisibilityAnnulerButton = Visibility.Collapsed;
            VisibilityTerminerButton = Visibility.Visible;
            VisibilityPoursuivreButton = Visibility.Visible;

            // ToList takes one snapshot of the user's products, so both Any scans below read the
            // same list.
            var logicielsUser = Navigation.NavigationService.Instance.GetUser().Logiciel.ToList();

            // Disables the button only when code 21 is present and code 1 is absent. For example,
            // {21} disables it, while {21, 1}, {5} and an empty list all enable it.
            if(logicielsUser.Any(log => log.CodeLogiciel == 21) && !logicielsUser.Any(log => log.CodeLogiciel == 1))
            {
                // The tooltip flag is left unchanged on this branch, so it keeps whatever value it
                // already had.
                IsEnabledBttnPoursuivre = false;
            }
            else
            {
                IsEnabledBttnPoursuivre = true;
                PopUpToolTipBttnPoursuivre = false;
            }

            // Clears the busy state and restores the window opacity only after the stage switch
            // and licence check, so the user never sees the intermediate state.
            IsBusy = false;

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

            stopwatch.Stop();
            // The event is named PopupZoomRisViewModel/ExecuteGenererCommand, and the elapsed
            // seconds are passed along with it.
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"{nameof(PopupZoomRisViewModel)}/{nameof(ExecuteGenererCommand)}"), stopwatch.Elapsed.TotalSeconds);
        }

        public RelayCommand PoursuivreCommand => _poursuivreCommand
            ?? (_poursuivreCommand = new RelayCommand(ExecutePoursuivreCommand));

        /// <summary>
        /// Poursuivre closes the popup without navigating, so the user stays on the current page
        /// and EstAnnule stays false.
        /// </summary>
        private void ExecutePoursuivreCommand()
        {
            Close();
        }

        public RelayCommand TerminerCommand => _terminerCommand
            ?? (_terminerCommand = new RelayCommand(ExecuteTerminerCommand));

        private void ExecuteTerminerCommand()
        {
            // Navigation home is requested before Close, so it starts while the modal is still
            // open.
            NavigationService.Instance.GoHome();
            this.Close();
        }

        /// <summary>
        ///   Sets and gets the IsBusy property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                // Returning early on an equal value skips PropertyChanged. Every setter below uses
                // the same guard, so bindings are not refreshed by writes that change nothing.
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;
                RaisePropertyChanged(IsBusyPropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the EstAnnule property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool EstAnnule
        {
            get => _estAnnule;
            set
            {
                if (_estAnnule == value)
                {
                    return;
                }

                _estAnnule = value;
                RaisePropertyChanged(EstAnnulePropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the VisibilityAnnulerButton property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public Visibility VisibilityAnnulerButton
        {
            get => _visibilityAnnulerButton;
            set
            {
                if (_visibilityAnnulerButton == value)
                {
                    return;
                }

                _visibilityAnnulerButton = value;
                RaisePropertyChanged(VisibilityAnnulerButtonPropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the VisibilityPoursuivreButton property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public Visibility VisibilityPoursuivreButton
        {
            get => _visibilityPoursuivreButton;
            set
            {
                if (_visibilityPoursuivreButton == value)
                {
                    return;
                }

                _visibilityPoursuivreButton = value;
                RaisePropertyChanged(VisibilityPoursuivreButtonPropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the VisibilityTerminerButton property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public Visibility VisibilityTerminerButton
        {
            get => _visibilityTerminerButton;
            set
            {
                if (_visibilityTerminerButton == value)
                {
                    return;
                }

                _visibilityTerminerButton = value;
                RaisePropertyChanged(VisibilityTerminerButtonPropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the VisibilityGenererButton property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public Visibility VisibilityGenererButton
        {
            get => _visibilityGenererButton;
            set
            {
                if (_visibilityGenererButton == value)
                {
                    return;
                }

                _visibilityGenererButton = value;
                RaisePropertyChanged(VisibilityGenererButtonPropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the IsEnabledBttnPoursuivre property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsEnabledBttnPoursuivre
        {
            get => _isEnabledBttnPoursuivre;
            set
            {
                if (_isEnabledBttnPoursuivre == value)
                {
                    return;
                }

                _isEnabledBttnPoursuivre = value;
                RaisePropertyChanged(IsEnabledBttnPoursuivrePropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the PopUpToolTipBttnPoursuivre property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool PopUpToolTipBttnPoursuivre
        {
            get => _popUpToolTipBttnPoursuivre;
            set
            {
                if (_popUpToolTipBttnPoursuivre == value)
                {
                    return;
                }

                _popUpToolTipBttnPoursuivre = value;
                RaisePropertyChanged(PopUpToolTipBttnPoursuivrePropertyName);
            }
        }

        /// <summary>
        ///   Sets and gets the Text property.
        ///   Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string Text
        {
            get => _text;
            set
            {
                // For strings, == compares contents, so assigning an identical message raises no
                // notification.
                if (_text == value)
                {
                    return;
                }

                _text = value;
                RaisePropertyChanged(TextPropertyName);
            }
        }

        /// <summary>
        /// Shared exit for all three exit commands. It closes the modal, records a page view named
        /// PopupZoomRis at close time rather than at opening, and reports in seconds how long those
        /// two steps took.
        /// </summary>
        public void Close()
        {
            var stopwatch = System.Diagnostics.Stopwatch.StartNew();
            ViewModelLocator.ModalVM.CloseModal();
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("PopupZoomRis"));
            stopwatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"{nameof(PopupZoomRisViewModel)}/{nameof(Close)}"), stopwatch.Elapsed.TotalSeconds);
        }
    }
}
