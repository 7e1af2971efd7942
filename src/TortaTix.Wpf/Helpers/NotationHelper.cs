/*
 * Decides whether the current user should be asked to rate a mission and, when so, shows the
 * rating dialog modally. OpenPopUpNotation reads the user's last rating for the study's mission
 * and calls ShowPopUp, which dims the main window and times the dialog.
 */
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Diagnostics;
using CommonServiceLocator;
using TortaTix.Wpf.Navigation;

namespace TortaTix.Wpf.Helpers
{
    public static class NotationHelper
    {
        /// <summary>
        /// Resolved once, when the class is first used, so the service locator must be configured
        /// before any call.
        /// </summary>
        private static readonly IDataService _dataService =
            ServiceLocator.Current.GetInstance<IDataService>();

        private static readonly IDataWebApiService _dataWebApiService =
            ServiceLocator.Current.GetInstance<IDataWebApiService>();

        public static void OpenPopUpNotation(Etude Item)
        {
            var user = NavigationService.Instance.GetUser();
            var notationEntity = _dataService.GetNotationByUserAndMission(user.Id, (int)Item.Mission);
            if (notationEntity is null)
                ShowPopUp(Item);
            else
            {
                // The dialog is due once donneeNotation months have passed, with dates only: a
                // record dated 15 March with 6 months shows it from 15 September (UTC).
                if (notationEntity.DateQuestionnement.AddMonths(_dataWebApiService.donneeNotation).Date <= DateTime.UtcNow.Date)
                {
                    ShowPopUp(Item);
                }
            }
        }

        private static void ShowPopUp(Etude Item)
        {
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            // ShowDialog blocks until the dialog closes, so the elapsed time is how long it stayed
            // open.
            var StopWatch = Stopwatch.StartNew();

            var popUpNotation = new PopUpNotation();
            ViewModelLocator.PopUpNotationVM.Init(Item, popUpNotation);
            popUpNotation.ShowDialog();

            StopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("NotationHelper/ShowPopUp"), StopWatch.Elapsed.TotalSeconds);
        }
    }
}
