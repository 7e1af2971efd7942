/*
 * Lets the user pick a quick or a complete simulation for the shared study held by
 * ViewModelLocator.StatutREMVM. Each button sets EstSimulationComplete, then Sauvegarder records
 * the last screen and saves through StatutRemHelper. On success the breadcrumb is completed, the
 * current step is marked valid, navigation moves on and the popup closes. PopupChoix must be
 * assigned before a successful save, since CompleteCheminEtGoNext calls Close on it.
 */
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Diagnostics;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PopupChoixTypeSimulationViewModel : ViewModelBase
    {
        public PopupChoixTypeSimulationViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService)
        {
            _dataService = dataService;
            _notificationService = notificationService;
        }

        public const string PopupChoixPropertyName = "PopupChoix";
        private readonly IDataService _dataService;
        private readonly INotificationService _notificationService;
        /// <summary>
        /// The popup closed after a successful save; the setter raises PropertyChanged only when
        /// the reference changes.
        /// </summary>
        private PopupChoixGenerique _popupChoix;

        public PopupChoixGenerique PopupChoix
        {
            get => _popupChoix;
            set
            {
                if (_popupChoix == value)
                {
                    return;
                }

                _popupChoix = value;

                RaisePropertyChanged(PopupChoixPropertyName);
            }
        }

        private RelayCommand _buttonChoixUnCommand;
        public RelayCommand ButtonChoixUnCommand
        {
            get
            {
                return _buttonChoixUnCommand
                    ?? (_buttonChoixUnCommand = new RelayCommand(
                    async () =>
                    {
                        // The wait cursor is reset once the save has finished, whatever its
                        // outcome. An exception from the save is logged and not
                        // rethrown.
                        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                        try
                        {
                            ViewModelLocator.StatutREMVM.Item.EstSimulationComplete = false;
                            await Sauvegarder();
                        }

                        catch (System.Exception ex)
                        {
                            LogHelper.MessageError(ex);
                        }
                        finally
                        {
                            System.Windows.Input.Mouse.OverrideCursor = null;
                        }
                    }
                    ));
            }
        }

        private RelayCommand _buttonChoixDeuxCommand;
        public RelayCommand ButtonChoixDeuxCommand
        {
            get
            {
                return _buttonChoixDeuxCommand
                    ?? (_buttonChoixDeuxCommand = new RelayCommand(
                    async () =>
                    {
                        System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                        try
                        {
                            // Same flow as the first button, with EstSimulationComplete set to
                            // true.
                            ViewModelLocator.StatutREMVM.Item.EstSimulationComplete = true;
                            await Sauvegarder();
                        }

                        catch (System.Exception ex)
                        {
                            LogHelper.MessageError(ex);
                        }
                        finally
                        {
                            System.Windows.Input.Mouse.OverrideCursor = null;
                        }
                    }
                    ));
            }
        }
        /// <summary>
        /// The breadcrumb is completed and the step marked validated before MoveNextCommand runs;
        /// the popup closes last.
        /// </summary>
        private void CompleteCheminEtGoNext()
        {
            ViewModelLocator.StatutREMVM.CompleteCheminDeFer();

            ViewModelLocator.StatutREMVM.CurrentContent.EstValidee = true;
            ViewModelLocator.StatutREMVM.MoveNextCommand.Execute(null);
            System.Windows.Input.Mouse.OverrideCursor = null;

            PopupChoix.Close();
        }
        private async Task Sauvegarder()
        {
            var stopWatch = Stopwatch.StartNew();
            // Set before the save so the stored study records this screen as the last one saved.
            ViewModelLocator.StatutREMVM.Item.DernierEcransSauvegarder = "StatutREM_RemuDir_SituationActuelle";
            if (await StatutRemHelper.Sauvegarder(ViewModelLocator.StatutREMVM.Item, _dataService))
            {
                _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
                CompleteCheminEtGoNext();
            }
            else
            {
                _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", "/TortaTix;component/images/warning.png");
            }
            // The telemetry duration, in seconds, covers the save and, on success, the navigation.
            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{GetType().Name}/BoutonTypeSimulation/Complete"), stopWatch.Elapsed.TotalSeconds);
        }
    }
}
