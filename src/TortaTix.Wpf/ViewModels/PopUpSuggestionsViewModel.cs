/*
 * Collects a free-text suggestion and an anonymity flag from a popup window, reports them to
 * Application Insights, then closes the window and confirms to the user. The window is not created
 * here: Init must hand it over before either command runs, since both commands close it through
 * that field. Sending always clears the text, closes the window, restores the main window's
 * opacity and then shows a confirmation message box. An empty suggestion still sends a timed event
 * under the same name, just without the text and the anonymity flag.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.Views.UserControls;
using MvvmDialogs;
using System.Windows;
using System.Collections.Generic;
using Welvovo.Controls.Base.Extensions;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpSuggestionsViewModel : ViewModelBase
    {
        /// <summary>
        /// Window supplied by Init and closed by ExecuteCloseCommand; it stays null until Init is
        /// called.
        /// </summary>
        private PopUpSuggestions PopUpSuggestionsWindow;

        private readonly IDialogService _dialogService;

        /// <summary>
        /// The <see cref="TextSuggestion" /> property's name.
        /// </summary>
        public const string TextSuggestionPropertyName = "TextSuggestion";

        /// <summary>
        /// Sets and gets the TextSuggestion property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _textSuggestion = string.Empty;
        public string TextSuggestion
        {
            get
            {
                return _textSuggestion;
            }

            set
            {
                if (_textSuggestion == value)
                {
                    return;
                }

                _textSuggestion = value;
                RaisePropertyChanged(TextSuggestionPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedAnonyme" /> property's name.
        /// </summary>
        public const string IsCheckedAnonymePropertyName = "IsCheckedAnonyme";

        /// <summary>
        /// Sets and gets the IsCheckedAnonyme property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private bool _isCheckedAnonymePropertyName;
        public bool IsCheckedAnonyme
        {
            get
            {
                return _isCheckedAnonymePropertyName;
            }

            set
            {
                if (_isCheckedAnonymePropertyName == value)
                {
                    return;
                }

                _isCheckedAnonymePropertyName = value;
                RaisePropertyChanged(IsCheckedAnonymePropertyName);
            }
        }

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        private RelayCommand _CloseCommand;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                // Created on first access and cached, so every binding gets the same command
                // instance.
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
            // Closes the window handed to Init first, then asks the main window view model to
            // reset its opacity.
            PopUpSuggestionsWindow.Close();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Gets the EnvoyerSuggestionsCommand.
        /// </summary>
        private RelayCommand _envoyerSuggestionsCommand;

        /// <summary>
        /// Gets the EnvoyerSuggestionsCommand.
        /// </summary>
        public RelayCommand EnvoyerSuggestionsCommand
        {
            get
            {
                return _envoyerSuggestionsCommand
                    ?? (_envoyerSuggestionsCommand = new RelayCommand(
                                          () => ExecuteEnvoyerSuggestionsCommand()));
            }
        }

        /// <summary>
        /// Method to invoke when the Command is executed.
        /// </summary>
        private void ExecuteEnvoyerSuggestionsCommand()
        {
            // The stopwatch is stopped just before the telemetry call, so the reported duration
            // covers only reading the inputs and building the properties.
            var stopWatch = System.Diagnostics.Stopwatch.StartNew();        

            // Event properties are a string dictionary, so the flag is sent as "True" or "False".
            var strAnonyme = IsCheckedAnonyme.ToString();

            var strSuggestion = this.TextSuggestion;

            // Null or empty text takes the else branch, which sends only the duration with no
            // properties; whitespace-only text still counts as a suggestion and is sent.
            if (!string.IsNullOrEmpty(strSuggestion))
            {
                var eventProperties = new Dictionary<string, string>
                                      {
                                          { "Suggestion", strSuggestion},
                                          { "Anonymisation", strAnonyme}
                                      };
                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpSuggestionsViewModel/ExecuteEnvoyerSuggestionsCommand"), eventProperties, stopWatch.Elapsed.TotalSeconds);
            }
            else
            {
                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpSuggestionsViewModel/ExecuteEnvoyerSuggestionsCommand"), stopWatch.Elapsed.TotalSeconds);
            }

            // Cleared so the next opening with this view model starts with an empty box; the
            // anonymity flag is not reset and keeps its last value.
            this.TextSuggestion = string.Empty;

            //Message of validation

            ExecuteCloseCommand();

            // Shown after the popup has closed, with this view model passed as the owner to the
            // dialog service; the call returns once the user dismisses it.
            this._dialogService.ShowMessageBox(this, "Votre message a bien été envoyé, merci de nous avoir fait part de votre retour d'expérience.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK);
        }

        /// <summary>
        /// Initializes a new instance of the PopUpSuggestionsViewModel class.
        /// </summary>
        public PopUpSuggestionsViewModel(IDialogService dialogService)
        {
            this._dialogService = dialogService;
        }
     

        /// <summary>
        /// Must be called with the popup window before CloseCommand or EnvoyerSuggestionsCommand
        /// executes, because both use this field.
        /// </summary>
        public void Init(PopUpSuggestions popUpSuggestionsWindow)
        {
            this.PopUpSuggestionsWindow = popUpSuggestionsWindow;
            
        }

    }
}
