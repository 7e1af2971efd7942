/*
 * Offers four buttons that each open one PDF sales document stored under App.PathDocsArgusEtKits,
 * handing the file to the operating system so it opens in the program registered for its
 * extension. Every opener follows the same steps: start a stopwatch, build the full path, try the
 * launch, and on any exception show an information box, log the error and send it to Application
 * Insights as non-fatal. The elapsed seconds are then sent as a named event whether the launch
 * worked or not. Closing goes through the shared modal view model.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Windows;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Views;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using MvvmDialogs.FrameworkDialogs.SaveFile;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Graphics;
using Syncfusion.UI.Xaml.Grid;
using Syncfusion.XlsIO;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpChoixArgusCommerciauxViewModel : ViewModelBase
    {
        /// <summary>
        /// Used only to show the error box; passing this view model as owner lets the dialog
        /// service find the window bound to it.
        /// </summary>
        private readonly IDialogService _dialogService;

        private RelayCommand _closeCommand;
        private RelayCommand _retraiteSalariesCommand;
        private RelayCommand _retraiteTNSCommand;
        private RelayCommand _prevoyanceSalariesCommand;
        private RelayCommand _prevoyanceTNSCommand;

        public PopUpChoixArgusCommerciauxViewModel(IDialogService dialogService)
        {
            _dialogService = dialogService;
        }

        /// <summary>
        /// Each command is built on first read and cached in its field, so the view always binds to
        /// the same instance; none has a CanExecute, so every button stays enabled.
        /// </summary>
        public RelayCommand CloseCommand => _closeCommand ?? (_closeCommand = new RelayCommand(ExecuteCloseCommand));
        public RelayCommand RetraiteSalariesCommand => _retraiteSalariesCommand ?? (_retraiteSalariesCommand = new RelayCommand(OpenArguRetraiteSalaries));
        public RelayCommand RetraiteTNSCommand => _retraiteTNSCommand ?? (_retraiteTNSCommand = new RelayCommand(OpenArguRetraiteTNS));
        public RelayCommand PrevoyanceSalariesCommand => _prevoyanceSalariesCommand ?? (_prevoyanceSalariesCommand = new RelayCommand(OpenArguPrevoyanceSalaries));
        public RelayCommand PrevoyanceTNSCommand => _prevoyanceTNSCommand ?? (_prevoyanceTNSCommand = new RelayCommand(OpenArguPrevoyanceTNS));

        private void OpenArguRetraiteSalaries()
        {
            // The stopwatch spans building the path, the launch and any error handling, including
            // the time the message box stays open, since ShowMessageBox returns only once the box
            // is dismissed.
            var sw = System.Diagnostics.Stopwatch.StartNew();
            // Path.Combine only joins the folder and file name; a missing file is found out only
            // when Process.Start throws.
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "retraite_salaries.pdf");
            try
            {
                // Given a document path rather than an executable, Process.Start on .NET Framework
                // goes through the shell, so the PDF opens in the viewer associated with .pdf; the
                // returned Process is not kept.
                Process.Start(path);
            }
            catch (Exception ex)
            {
                // The exception is reported and then swallowed, so the command never fails to its
                // caller and the timing event below always runs.
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            // The event name ties the timing to this command, and the duration in seconds is
            // passed with it.
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixArgusCommerciauxViewModel/RetraiteSalariesCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps as the method above, for retraite_tns.pdf.
        /// </summary>
        private void OpenArguRetraiteTNS()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "retraite_tns.pdf");
            try
            {
                Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixArgusCommerciauxViewModel/RetraiteTNSCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps, for prev_salaries.pdf.
        /// </summary>
        private void OpenArguPrevoyanceSalaries()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "prev_salaries.pdf");
            try
            {
                Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixArgusCommerciauxViewModel/PrevoyanceSalariesCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps, for prev_ssi_tns.pdf.
        /// </summary>
        private void OpenArguPrevoyanceTNS()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "prev_ssi_tns.pdf");
            try
            {
                Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixArgusCommerciauxViewModel/PrevoyanceTNSCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Closing is handed to the modal view model held by ViewModelLocator; this class keeps no
        /// reference to its own window.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            ViewModelLocator.ModalVM.CloseModal();
        }
    }
}
