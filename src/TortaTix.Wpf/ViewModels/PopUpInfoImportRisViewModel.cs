/*
 * Backs an import-information popup whose only action is closing: the close command closes the
 * shared modal through ModalVM, records a page view for the popup, and sends a timed close event
 * to Application Insights.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.Views.UserControls;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpInfoImportRisViewModel : ViewModelBase
    {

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
            // The page view is recorded at close rather than at opening, and the stopwatch spans
            // the modal close and the page-view call, so the event duration includes both.
            var stopWatch = System.Diagnostics.Stopwatch.StartNew();

            ViewModelLocator.ModalVM.CloseModal();

            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("PopUpInfoImportRis"));

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpInfoImportRisViewModel/ExecuteCloseCommand"), stopWatch.Elapsed.TotalSeconds);

        }

    }
}
