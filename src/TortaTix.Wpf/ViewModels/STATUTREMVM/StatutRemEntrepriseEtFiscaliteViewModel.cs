/*
 * Runs the screen for the company's financial and tax parameters of an EtudeSrem study. On load it
 * fills the "StatutREM_EntEtFiscalite" question groups against the current situation. It then
 * builds a ModelEcran4EntreprEtFisc over all the questions and listens to its PropertyChanged, so
 * changed answers are written back into Item.SituationActuelle. Next saves the study. Only after a
 * successful save does it mark the step valid, stop listening and advance the parent StatutREMVM.
 * Previous moves back without saving.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.STATUTREM.Ecran4EntreprEtFiscalite;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.Command;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class StatutRemEntrepriseEtFiscaliteViewModel : EcranQuestionsViewModel<EtudeSrem>
    {
        #region Base
        private readonly INotificationService _notificationService;
        /// <summary>
        /// Null until NavigateLoaded builds it, so the change handler and
        /// ExecuteButtonSuivantCommand assume loading has finished.
        /// </summary>
        private ModelEcran4EntreprEtFisc Model;
        #endregion Base

        #region Comamnds        
        private RelayCommand _buttonSuivantCommand;
        #endregion Comamnds        

        #region Prop

        /// <summary>
        /// Plain auto-property: the view learns of changes only through the explicit
        /// RaisePropertyChanged in AfficherQuestionSimulationComplete.
        /// </summary>
        public Visibility afficherQuestionSimComplete { get; set; }

        #endregion Prop

        public StatutRemEntrepriseEtFiscaliteViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService)
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            _notificationService = notificationService;
        }


        /// <summary>
        /// Because this is async void, the caller cannot wait for loading. IsBusy stays true until
        /// the question fill completes and the rest of the method runs.
        /// </summary>
        public async override void NavigateLoaded()
        {

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            this.TextIsBusy = "Chargement des questions...";
            this.IsBusy = true;

            this.Title = "Paramètre financiers de l'entreprise";

            await this.FillEcranQuestionsDatas(_dataService, "StatutREM_EntEtFiscalite", ETypeQuestionGroup.Normal, Item.SituationActuelle);

            //ajout les événements pour générer les événements des changements des questions
            this.Model = new ModelEcran4EntreprEtFisc();
            // Built after FillEcranQuestionsDatas so the groups exist. Questions from every group
            // are flattened and keyed by QuestionId, and a QuestionId that appears twice makes
            // ToDictionary throw.
            this.Model.DicoQuestions = LesQuestionsGroup.SelectMany(qg => qg.Questions.Cast<QuestionBase>()).ToDictionary(x => x.QuestionId, y => y);
            this.Model.PropertyChanged += ModelEcranStatutRem_PropertyChanged;

            // Only question 450 is made editable, and only when it is present; otherwise
            // FirstOrDefault yields null and the step is skipped.
            var question1 = (QuestionNumerique)LesQuestions.FirstOrDefault(p => p.QuestionId == 450);

            if (question1 != null)
                question1.EstModifiable = true;
            //fini les changement personalisés

            this.IsBusy = false;
            this.TextIsBusy = string.Empty;


            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

            AfficherQuestionSimulationComplete();

        }

        private void ModelEcranStatutRem_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Exceptions raised while writing an answer into the situation are logged and
            // swallowed, so they do not reach the view.
            try
            {
                if (Model.QuestionBaseChanged != null && e.PropertyName == "QuestionBaseChanged")
                    StatutRemHelper.SaveReponseInSituation(Model.QuestionBaseChanged.QuestionId, Model.QuestionBaseChanged.Result, this.Item.SituationActuelle);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
            }
        }

        /// <summary>
        /// Click bonton suivant
        /// </summary>
        public RelayCommand ButtonSuivantCommand
        {
            get
            {
                // The wait cursor set inside this async lambda is cleared when the
                // command finishes, whatever the outcome of the save.
                return _buttonSuivantCommand ?? (_buttonSuivantCommand = new RelayCommand(async () =>
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    try
                    {
                        //Registre le dernier écran sauvgarder
                        Item.DernierEcransSauvegarder = "StatutREM_EntEtFiscalite";

                        // The screen name is set before saving so the saved study carries it.
                        // Sauvegarder's result becomes EstValidee and selects either the success
                        // or the warning notification.
                        this.EstValidee = await StatutRemHelper.Sauvegarder(this.Item, _dataService);

                        if (this.EstValidee)
                        {
                            _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
                            ExecuteButtonSuivantCommand();
                        }
                        else
                            _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", "/TortaTix;component/images/warning.png");                        
                    }
                    catch (Exception e)
                    {
                        LogHelper.MessageError(e);
                        _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", "/TortaTix;component/images/warning.png");
                    }
                    finally
                    {
                        Mouse.OverrideCursor = null;
                    }
                }));
            }
        }

        private void ExecuteButtonSuivantCommand()
        {
            // Marks the parent's current step valid before MoveNextCommand runs.
            ViewModelLocator.StatutREMVM.CurrentContent.EstValidee = true;

            //On arrete l'écoute sur ses questions 
            Model.StopEcouteQuestionsBase();

            ViewModelLocator.StatutREMVM.MoveNextCommand.Execute(null);
            //dans tous les cas gerer le changement de  curseurs.
            Mouse.OverrideCursor = null;
        }

        private RelayCommand _buttonPrecedentCommand;
        /// <summary>
        /// Click bonton précedent
        /// </summary>
        public RelayCommand ButtonPrecedentCommand
        {
            get { return _buttonPrecedentCommand ?? (_buttonPrecedentCommand = new RelayCommand(ExecuteButtonPrecedentCommand)); }
        }

        private void ExecuteButtonPrecedentCommand()
        {
            // Goes back without saving and without stopping the model's listening.
            ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
        }


        ///Permet de savoir si l'étude est simu complete
        private void AfficherQuestionSimulationComplete()
        {

            // Reads EstSimulationComplete from the parent view model's study, not from this
            // screen's Item. False collapses the question; any other value shows it.
            if (ViewModelLocator.StatutREMVM.Item.EstSimulationComplete == false)
            {   //cache
                this.afficherQuestionSimComplete = System.Windows.Visibility.Collapsed;
            }
            else
            {   //Affiche
                this.afficherQuestionSimComplete = System.Windows.Visibility.Visible;
            }


            RaisePropertyChanged("afficherQuestionSimComplete");
        }
    }
}
