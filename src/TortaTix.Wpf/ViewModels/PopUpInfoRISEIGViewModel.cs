/*
 * Handles the close button of an information pop-up: it closes the shared modal, records a page
 * view for it, and sends the time those two calls took as an event.
 */
using TortaTix.Wpf.Views;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using MvvmDialogs.FrameworkDialogs.OpenFile;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpInfoRISEIGViewModel : ViewModelBase
    {
        private RelayCommand _CloseCommand;

        public RelayCommand CloseCommand => _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));

        private void ExecuteCloseCommand()
        {
            var sw = System.Diagnostics.Stopwatch.StartNew();
            ViewModelLocator.ModalVM.CloseModal();
            // The page view is recorded only when the pop-up is closed, not when it opens.
            App.InsightHelper.TrackPageView(new PageViewTelemetry("PopUpInfoRISEIG"));
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpInfoRISEIGViewModel/ExecuteCloseCommand"), sw.Elapsed.TotalSeconds);
        }
    }
}
