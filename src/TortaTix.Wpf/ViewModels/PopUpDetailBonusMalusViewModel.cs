/*
 * Fills the bonus/penalty detail popup with three amounts taken from a hypothesis result and
 * closes the popup window on request. Init must run first: it stores the window that CloseCommand
 * closes and sets the three display strings. Each amount is looked up by a fixed rubric id,
 * converted with ConversionHelper and formatted as currency. Opening and closing are both reported
 * to Application Insights.
 */
using TortaTix.Wpf.Views.Windows;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Diagnostics;
using Microsoft.ApplicationInsights.DataContracts;
using System.Linq;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpDetailBonusMalusViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// This is null until Init runs, so CloseCommand can only work after Init.
        /// </summary>
        private BonusMalusDetails BonusMalusDetailsWindow;
        
        private RelayCommand _CloseCommand; 

        public const string DroitsPersonnelsTotalBMPropertyName = "DroitsPersonnelsTotalBM";
        public const string DroitsPersonnelsTotalPropertyName = "DroitsPersonnelsTotal";
        public const string BMDifferentielPropertyName = "BMDifferentiel";

        #region Properties

        public RelayCommand CloseCommand
        {
            get => _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
        }

        private string _DroitsPersonnelsTotalBM = "";
        public string DroitsPersonnelsTotalBM
        {
            get => _DroitsPersonnelsTotalBM;
            set
            {
                if (_DroitsPersonnelsTotalBM == value)
                    return;

                _DroitsPersonnelsTotalBM = value;

                RaisePropertyChanged(DroitsPersonnelsTotalBMPropertyName);
            }
        }

        private string _DroitsPersonnelsTotal= "";
        public string DroitsPersonnelsTotal
        {
            get => _DroitsPersonnelsTotal;
            set
            {
                if (_DroitsPersonnelsTotal == value)
                    return;

                _DroitsPersonnelsTotal = value;

                RaisePropertyChanged(DroitsPersonnelsTotalPropertyName);
            }
        }

        private string _BMDifferentiel = "";
        public string BMDifferentiel
        {
            get => _BMDifferentiel;
            set
            {
                if (_BMDifferentiel == value)
                    return;

                _BMDifferentiel = value;

                RaisePropertyChanged(BMDifferentielPropertyName);
            }
        }

        #endregion

        #region Private method
        private void ExecuteCloseCommand()
        {
            // The stopwatch measures only the Close call, and that duration is sent with the
            // event.
            var stopWatch = Stopwatch.StartNew();
            BonusMalusDetailsWindow.Close();
            stopWatch.Stop();

            var tlm = new EventTelemetry("PopUpDetailBonusMalusViewModel/ExecuteCloseCommand");
            App.InsightHelper.TrackEvent(tlm, stopWatch.Elapsed.TotalSeconds);
        }
        #endregion

        #region Public methods
        /// <summary>
        /// ResultatEtude is not used in the body. Only resultatHypothese and the window drive the
        /// display.
        /// </summary>
        public void Init(Etude ResultatEtude, ResultatHypothese resultatHypothese, BonusMalusDetails bonusMalusDetailsWindow)
        {
            var tlm = new PageViewTelemetry("BonusMalusDetails");
            App.InsightHelper.TrackPageView(tlm);

            BonusMalusDetailsWindow = bonusMalusDetailsWindow;
         
            // A rubric with this id that is missing, or has a null Valeur, leaves the total as
            // null rather than zero. Values are shown as currency with two decimals in the current
            // culture; for example, 1234.5 appears as 1 234,50 € under a French culture.
            string Droit_personne = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == 275702)?.Valeur;
            DroitsPersonnelsTotal = Droit_personne != null ? ConversionHelper.ConvertStringToDec(Droit_personne).ToString("C2") : null;
            // This follows the same lookup-and-format path as above, for the total including
            // bonus/penalty.
            var BMDroitsPersonnelsTotal = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == 451570)?.Valeur;
            DroitsPersonnelsTotalBM = BMDroitsPersonnelsTotal != null ? ConversionHelper.ConvertStringToDec(BMDroitsPersonnelsTotal).ToString("C2") : null;
            // The difference is read as its own rubric and is not computed from the two totals
            // above.
            var DiffBM = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == 451573)?.Valeur;
            BMDifferentiel = DiffBM != null ? ConversionHelper.ConvertStringToDec(DiffBM).ToString("C2") : null;
        }
        #endregion
    }
}
