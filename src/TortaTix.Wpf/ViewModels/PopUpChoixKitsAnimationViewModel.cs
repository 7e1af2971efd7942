/*
 * Offers five buttons that each open one slide deck stored under App.PathDocsArgusEtKits through
 * the operating system's file associations. Each opener times itself, tries the launch, and on any
 * exception shows an information box naming the path, logs the error and sends it to Application
 * Insights as non-fatal; the elapsed seconds are then sent as a per-command event in every case.
 * Closing is handed to the shared modal view model.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Views;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using System;
using System.IO;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpChoixKitsAnimationViewModel : ViewModelBase
    {
        /// <summary>
        /// Used only for the error box shown when a deck cannot be launched.
        /// </summary>
        private readonly IDialogService _dialogService;

        private RelayCommand _closeCommand;
        private RelayCommand _kitCERCommand;
        private RelayCommand _KitRetBaseCommand;
        private RelayCommand _kitPrevRSICommand;
        private RelayCommand _kitRachatsCommand;
        private RelayCommand _kitSASCommand;

        public PopUpChoixKitsAnimationViewModel(IDialogService dialogService)
        {
            _dialogService = dialogService;
        }

        /// <summary>
        /// Commands are built on first access and cached; none has a CanExecute, so every button
        /// stays enabled.
        /// </summary>
        public RelayCommand CloseCommand => _closeCommand ?? (_closeCommand = new RelayCommand(ExecuteCloseCommand));
        public RelayCommand KitCERCommand => _kitCERCommand ?? (_kitCERCommand = new RelayCommand(OpenkitCER));
        public RelayCommand KitRetBaseCommand => _KitRetBaseCommand ?? (_KitRetBaseCommand = new RelayCommand(OpenkitRetBase));
        public RelayCommand KitPrevRSICommand => _kitPrevRSICommand ?? (_kitPrevRSICommand = new RelayCommand(OpenKitPrevRSI));
        public RelayCommand KitRachatsCommand => _kitRachatsCommand ?? (_kitRachatsCommand = new RelayCommand(OpenKitRachats));
        public RelayCommand KitSASCommand => _kitSASCommand ?? (_kitSASCommand = new RelayCommand(OpenKitSAS));

        private void OpenkitCER()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            // Path.Combine only joins strings; whether the file exists is found out only when
            // Process.Start throws.
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "PPT_CER.pptx");
            try
            {
                // A document path makes Process.Start go through the shell, so the deck opens in
                // the program registered for its extension; the returned Process is discarded.
                System.Diagnostics.Process.Start(path);
            }
            catch (Exception ex)
            {
                // The error is reported and swallowed, so the method always reaches the timing
                // event.
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            // The elapsed time includes how long the error box stayed open, since the box blocks
            // until dismissed.
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixKitsAnimationViewModel/KitCERCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps, for PPT_Retraite de base.PPTX; the upper-case extension still opens, as
        /// Windows matches extensions without regard to case.
        /// </summary>
        private void OpenkitRetBase()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "PPT_Retraite de base.PPTX");
            try
            {
                System.Diagnostics.Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixKitsAnimationViewModel/KitRetBaseCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps, for PPT_Prévoyance_RSI.pptx; the accented name is passed as is.
        /// </summary>
        private void OpenKitPrevRSI()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "PPT_Prévoyance_RSI.pptx");
            try
            {
                System.Diagnostics.Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixKitsAnimationViewModel/KitPrevRSICommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps, for PPT_RACHATS.pptx.
        /// </summary>
        private void OpenKitRachats()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "PPT_RACHATS.pptx");
            try
            {
                System.Diagnostics.Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixKitsAnimationViewModel/KitRachatsCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same steps; the file name contains spaces, and with the shell the whole string is taken
        /// as one path, so no quoting is needed.
        /// </summary>
        private void OpenKitSAS()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            string path = System.IO.Path.Combine(App.PathDocsArgusEtKits, "Faut-il passer en SAS.pptx");
            try
            {
                System.Diagnostics.Process.Start(path);
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "Impossible de trouver le chemin d'accès" + path, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);

                Helpers.LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpChoixKitsAnimationViewModel/KitSASCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Closes through the modal view model held by ViewModelLocator, the same one the other
        /// pop-ups use.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            ViewModelLocator.ModalVM.CloseModal();
        }
    }
}
