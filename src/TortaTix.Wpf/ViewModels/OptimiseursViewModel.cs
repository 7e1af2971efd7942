/*
 * Backs a popup of optimisation tiles whose actions are supplied from outside: Init receives the
 * window, four commands and the progressive-retirement eligibility text and flag, and exposes them
 * as bound properties. The view model never runs the optimisations itself; it only forwards the
 * caller's commands to the view. Init also subscribes to the static
 * TuileOptimiseur.CommandExecutedEvent, so whenever that event is raised the popup closes through
 * CloseCommand. Every close sends a timed telemetry event.
 */
using TortaTix.Wpf.Views.UserControls;
using TortaTix.Wpf.Views.Windows;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using System.Windows.Input;

namespace TortaTix.Wpf.ViewModels
{
    public class OptimiseursViewModel : ViewModelBase
    {
        /// <summary>
        /// Window supplied by Init and closed by ExecuteCloseCommand, so Init must run before any
        /// close.
        /// </summary>
        private Optimiseurs OptimiseursWindow;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        private RelayCommand _CloseCommand;

        /// <summary>
        /// The <see cref="AugmenterRetraiteCommand" /> property's name.
        /// </summary>
        public const string AugmenterRetraiteCommandPropertyName = "AugmenterRetraiteCommand";

        /// <summary>
        /// Sets and gets the AugmenterRetraiteCommand property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private ICommand _augmenterRetraiteCommand;

        /// <summary>
        /// The <see cref="RachatCommand" /> property's name.
        /// </summary>
        public const string RachatCommandPropertyName = "RachatCommand";

        /// <summary>
        /// Sets and gets the RachatCommand property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private ICommand _rachatCommand;

        /// <summary>
        /// The <see cref="CERCommand" /> property's name.
        /// </summary>
        public const string CERCommandPropertyName = "CERCommand";

        /// <summary>
        /// Sets and gets the CERCommand property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private ICommand _cerCommand;

        /// <summary>
        /// The <see cref="RetraiteProgressiveCommand" /> property's name.
        /// </summary>
        public const string RetraiteProgressiveCommandPropertyName = "RetraiteProgressiveCommand";

        /// <summary>
        /// Sets and gets the RetraiteProgressiveCommand property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private ICommand _retraiteProgressiveCommand;

        /// <summary>
        /// The <see cref="TextEgibiliteRetProg" /> property's name.
        /// </summary>
        public const string TextEgibiliteRetProgPropertyName = "TextEgibiliteRetProg";

        /// <summary>
        /// Sets and gets the TextEgibiliteRetProg property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private string _textEgibiliteRetProg = "";

        /// <summary>
        /// The <see cref="IsEnabledEgibiliteRetProg" /> property's name.
        /// </summary>
        public const string IsEnabledEgibiliteRetProgPropertyName = "IsEnabledEgibiliteRetProg";

        /// <summary>
        /// Sets and gets the IsEnabledEgibiliteRetProg property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private bool _isEnabledEgibiliteRetProg = true;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(
                                          ExecuteCloseCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the Command is executed.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            // The stopwatch covers only the window close.
            var stopWatch = System.Diagnostics.Stopwatch.StartNew();

            TuileOptimiseur.CommandExecutedEvent -= new TuileOptimiseur.CommandExecutedDelegate(TuileOptimiseur_CommandExecutedEvent);
            OptimiseursWindow.Close();

            stopWatch.Stop();
            // The close is reported under the event name given here, which is the string to search
            // for in telemetry.
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpDetailBonusMalusViewModel/ExecuteCloseCommand"), stopWatch.Elapsed.TotalSeconds);
        }

        public ICommand AugmenterRetraiteCommand
        {
            get
            {
                return this._augmenterRetraiteCommand;
            }

            // Private setter: only Init assigns the command, and assigning the same instance again
            // raises no PropertyChanged.
            private set
            {
                if (this._augmenterRetraiteCommand == value)
                {
                    return;
                }

                this._augmenterRetraiteCommand = value;
                this.RaisePropertyChanged(AugmenterRetraiteCommandPropertyName);
            }
        }

        public ICommand RachatCommand
        {
            get
            {
                return this._rachatCommand;
            }

            private set
            {
                if (this._rachatCommand == value)
                {
                    return;
                }

                this._rachatCommand = value;
                this.RaisePropertyChanged(RachatCommandPropertyName);
            }
        }

        public ICommand CERCommand
        {
            get
            {
                return this._cerCommand;
            }

            private set
            {
                if (this._cerCommand == value)
                {
                    return;
                }

                this._cerCommand = value;
                this.RaisePropertyChanged(CERCommandPropertyName);
            }
        }

        public ICommand RetraiteProgressiveCommand
        {
            get
            {
                return this._retraiteProgressiveCommand;
            }

            private set
            {
                if (this._retraiteProgressiveCommand == value)
                {
                    return;
                }

                this._retraiteProgressiveCommand = value;
                this.RaisePropertyChanged(RetraiteProgressiveCommandPropertyName);
            }
        }

        public string TextEgibiliteRetProg
        {
            get
            {
                return this._textEgibiliteRetProg;
            }

            set
            {
                if (this._textEgibiliteRetProg == value)
                {
                    return;
                }

                this._textEgibiliteRetProg = value;
                this.RaisePropertyChanged(TextEgibiliteRetProgPropertyName);
            }
        }

        public bool IsEnabledEgibiliteRetProg
        {
            get
            {
                return this._isEnabledEgibiliteRetProg;
            }

            set
            {
                if (this._isEnabledEgibiliteRetProg == value)
                {
                    return;
                }

                this._isEnabledEgibiliteRetProg = value;
                this.RaisePropertyChanged(IsEnabledEgibiliteRetProgPropertyName);
            }
        }

        /// <summary>
        /// estEligible decides whether the progressive-retirement tile is enabled and eligibilite
        /// is the text shown with it; the commands are stored as given, null included.
        /// </summary>
        public void Init(Optimiseurs optimiseursWindow, ICommand augmenterRetraiteCommand, ICommand rachatCommand, ICommand cerCommand, ICommand retraiteProgCommand, string eligibilite, bool estEligible)
        {
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("Optimiseurs"));

            this.IsEnabledEgibiliteRetProg = estEligible;

            this.OptimiseursWindow = optimiseursWindow;

            this.AugmenterRetraiteCommand = augmenterRetraiteCommand;
            this.RachatCommand = rachatCommand;
            this.CERCommand = cerCommand;
            this.RetraiteProgressiveCommand = retraiteProgCommand;

            this.TextEgibiliteRetProg = eligibilite;

            // The event is static, so raising it from any tile runs this handler; the subscription
            // is held once per view model until the popup closes.
            TuileOptimiseur.CommandExecutedEvent -= new TuileOptimiseur.CommandExecutedDelegate(TuileOptimiseur_CommandExecutedEvent);
            TuileOptimiseur.CommandExecutedEvent += new TuileOptimiseur.CommandExecutedDelegate(TuileOptimiseur_CommandExecutedEvent);
        }

        /// <summary>
        /// Runs CloseCommand as if the user had clicked close, so the window closes and the close
        /// event is tracked; the parameterless RelayCommand ignores the null argument.
        /// </summary>
        private void TuileOptimiseur_CommandExecutedEvent()
        {                       
            this.CloseCommand.Execute(null);           
        }
    }
}
