/*
 * Records the adviser's social-security branch on the StatutREMVM view model and closes the popup
 * held in PopupChoix, which must be assigned before either command runs. The first button stores
 * "MSA". The second stores "AUTRES" and then opens the simplified question-tree dialog modally,
 * unless the user's stored display choice for "QuestionArbreSimplifie" is ticked. Each command
 * reports its duration to Application Insights.
 */
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PopupChoixBrancheViewModel : ViewModelBase
    {
        #region Base
        private readonly IDataService _dataService;

        /// <summary>
        /// Set by whoever opens the popup; both commands call Close on it, so it must not be null
        /// when a button is clicked.
        /// </summary>
        public PopupChoixGenerique PopupChoix;
       

        #endregion Base

        private RelayCommand _buttonChoixUnCommand;
        private RelayCommand _buttonChoixDeuxCommand;


        public PopupChoixBrancheViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }


        public RelayCommand ButtonChoixUnCommand
        {
            get
            {
                // Created on first read and cached, so every binding gets the same command
                // instance.
                return _buttonChoixUnCommand ?? (_buttonChoixUnCommand = new RelayCommand(ExecuteButtonChoixUnCommand));
            }
        }

        private void ExecuteButtonChoixUnCommand()
        {
            Stopwatch stopWatch = Stopwatch.StartNew();

            ViewModelLocator.StatutREMVM.BrancheChoisie = "MSA";

            PopupChoix.Close();

            stopWatch.Stop();
            // Timing covers only the assignment and Close, because the popup is closed before the
            // stopwatch stops.
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupChoixBrancheViewModel/BrancheChoisie/MSA"), stopWatch.Elapsed.TotalSeconds);
        }

        public RelayCommand ButtonChoixDeuxCommand
        {
            get
            {
                return _buttonChoixDeuxCommand ?? (_buttonChoixDeuxCommand = new RelayCommand(ExecuteButtonChoixDeuxCommand));
            }
        }

        
        private void ExecuteButtonChoixDeuxCommand()
        {
            Stopwatch stopWatch = Stopwatch.StartNew();

            ViewModelLocator.StatutREMVM.BrancheChoisie = "AUTRES";
            var user = Navigation.NavigationService.Instance.GetUser();
            // The lookup is keyed on the current user's Id and the screen name, and it runs while
            // the popup is still open.
            var choixAffichageUser = _dataService.GetChoixAffichageUserByUserAndEcran(user.Id, "QuestionArbreSimplifie");
            PopupChoix.Close();

            if (choixAffichageUser == null)
            {
                // With no stored choice the user is treated as unticked, so the dialog is shown;
                // this default object is only passed to Init, not saved here.
                choixAffichageUser = new ChoixAffichageUser() { IdUser = user.Id, EstCoche = false, NomEcran = "QuestionArbreSimplifie" };
            }

            if (choixAffichageUser.EstCoche == false)
            {
               
                var boite = new ucPopupQuestionArbreSimplifie();
                ViewModelLocator.PopupQuestionArbreSimplifieVM.Init(boite, choixAffichageUser);
                // ShowDialog blocks until the dialog closes, so the duration tracked below
                // includes the time spent in it.
                boite.ShowDialog();
            }

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupChoixBrancheViewModel/BrancheChoisie/AUTRES"), stopWatch.Elapsed.TotalSeconds);
        }

    }
}
