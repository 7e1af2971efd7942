/*
 * Drives the screen where the user records the leader's current legal form, tax regime,
 * affiliation regime and co-management answer. NavigateLoaded loads the questions, wraps them in a
 * ModelEcran2RemuDir keyed by question id and subscribes to its PropertyChanged, so every later
 * answer goes through EcranRemStatutDirigeantModel_PropertyChanged. That handler switches on the
 * changed question's id and writes answers into Item.SituationActuelle. It calls ChoixRegimeFiscal
 * to narrow the tax-regime options to those the chosen form's lists allow, and calls
 * ReInitComparaison whenever a compared situation already has a legal form. Every path that is not
 * cut short ends by recomputing the display conditions of the current hypothesis.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using TortaTix.Wpf.Helpers;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Choice = Welvovo.Controls.Base.ControlesUtilisateur.Questions.Choice;
using GalaSoft.MvvmLight.Command;
using Syncfusion.Data;
using Syncfusion.Data.Extensions;
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.Ecran2RemunerationDir;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;


namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    /// <summary>
    /// Item, LesQuestions and LesQuestionsGroup are not declared here and come through the base
    /// class. Several lookups below use First on LesQuestions, so questions 1429 and 1968 must be
    /// among the loaded questions or those calls throw.
    /// </summary>
    public class StatutRemStatutDirigeantViewModel :
        EcranQuestionsViewModel<Welvovo.Model.STATUTREM.EtudeSrem>
    {

        #region Model

        /// <summary>
        /// The <see cref="Model" /> property's name.
        /// </summary>
        public const string ModelPropertyName = "Model";

        /// <summary>
        /// Stays null until NavigateLoaded builds it, and the handler below reads it on every
        /// change.
        /// </summary>
        private ModelEcran2RemuDir _model;

        public StatutRemStatutDirigeantViewModel(IDataService dataService,
            IWebDataService webDataService, 
            INotificationService notificationService,
            IDataWebApiService dataWebApiService) : 
            base(dataService, webDataService, notificationService, dataWebApiService)
        {
        }

        /// <summary>
        /// Gets the Model property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ModelEcran2RemuDir Model
        {
            get
            {
                return _model;
            }

            set
            {
                // Assigning the instance already held raises no PropertyChanged, so bindings are
                // only refreshed for a new model.
                if (_model == value)
                {
                    return;
                }

                _model = value;
                RaisePropertyChanged(ModelPropertyName);
            }
        }
        #endregion

        /// <summary>
        /// These strings are passed to RaisePropertyChanged and must match the property names
        /// exactly, or bound views will not refresh.
        /// </summary>
        public const string VisibilityRegimeFiscalPropertyName = "VisibilityRegimeFiscal";
        public const string VisibilityTextSELAS_SELAFAPropertyName = "VisibilityTextSELAS_SELAFA";
        public const string VisibilityTextEIPropertyName = "VisibilityTextEI";



        #region VisibilityRegimeFiscal 
        /// <summary>
        /// Hidden keeps the tax-regime area's layout space while it is invisible, whereas the two
        /// text blocks below start Collapsed and take no space.
        /// </summary>
        Visibility _visibilityRegimeFiscal = Visibility.Hidden;

        public Visibility VisibilityRegimeFiscal
        {
            get { return _visibilityRegimeFiscal; }
            set
            {
                if (_visibilityRegimeFiscal == value)
                {
                    return;
                }

                _visibilityRegimeFiscal = value;
                RaisePropertyChanged(VisibilityRegimeFiscalPropertyName);
            }
        }
        #endregion

        #region VisibilityTextSELAS_SELAFA 
        Visibility _visibilityTextSELAS_SELAFA = Visibility.Collapsed;

        public Visibility VisibilityTextSELAS_SELAFA
        {
            get { return _visibilityTextSELAS_SELAFA; }
            set
            {
                if (_visibilityTextSELAS_SELAFA == value)
                {
                    return;
                }

                _visibilityTextSELAS_SELAFA = value;
                RaisePropertyChanged(VisibilityTextSELAS_SELAFAPropertyName);
            }
        }
        #endregion

        #region VisibilityTextEI
        Visibility _visibilityTextEI = Visibility.Collapsed;

        public Visibility VisibilityTextEI
        {
            get { return _visibilityTextEI; }
            set
            {
                if (_visibilityTextEI == value)
                {
                    return;
                }

                _visibilityTextEI = value;
                RaisePropertyChanged(VisibilityTextEIPropertyName);
            }
        }
        #endregion


        #region ButtonInfoCommand

        /// <summary>
        /// Gets the ButtonInfoCommand.
        /// </summary>
        public RelayCommand ButtonInfoCommand
        {
            get
            {
                return _buttonInfoCommand
                    ?? (_buttonInfoCommand = new RelayCommand(ExecuteButtonInfoCommand));
            }
        }

        private RelayCommand _buttonInfoCommand;
        #endregion


        #region ExecuteButtonInfoCommand
        /// <summary>
        /// Dims the main window for as long as the decision-tree popup is open. ShowDialog blocks
        /// until the popup closes, so the opacity is only restored afterwards.
        /// </summary>
        private void ExecuteButtonInfoCommand()
        {
            var popUpArbreDeDecisionSimplifie = new ucPopupArbreDeDecisionSimplifie();

            ViewModelLocator.PopupArbreDeDecisionSimplifieVM.Init(popUpArbreDeDecisionSimplifie);

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            popUpArbreDeDecisionSimplifie.ShowDialog();

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }
        #endregion

        /// <summary>
        /// Runs when the screen is shown. The steps are ordered: the questions must be loaded
        /// before the model dictionary is built, and the saved answers must be restored before the
        /// display rules and the side panel read the situation.
        /// </summary>
        public override async void NavigateLoaded()
        {
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TextIsBusy = "Chargement des questions...";
            IsBusy = true;

            Title = "I / Statut du dirigeant et forme juridique";


            // Fills LesQuestionsGroup and LesQuestions with the "StatutREM_StatutDir" questions
            // for the current situation. Everything below depends on it having finished.
            await FillEcranQuestionsDatas(_dataService, "StatutREM_StatutDir", Item.SituationActuelle, ETypeQuestionGroup.Normal);

            // ToDictionary throws if two groups hold questions with the same QuestionId, so
            // question ids must be unique across the screen.
            this.Model = new ModelEcran2RemuDir
            {
                DicoQuestions = LesQuestionsGroup.SelectMany(qg => qg.Questions.Cast<QuestionBase>()).ToDictionary((QuestionBase x) => x.QuestionId, y => y)

            };

            // Subscribing only after the model is fully built means that setting up the dictionary
            // never triggers the answer handler. Each visit creates a new model and subscribes to
            // that new instance.
            this.Model.PropertyChanged += EcranRemStatutDirigeantModel_PropertyChanged;



            VisibilityTextSELAS_SELAFA = Visibility.Collapsed;

            // Both values are required, because ChoixRegimeFiscal reads FormeJuridiqueChoisie
            // without checking it. With a saved regime, for example IdDansLaListe 2, the form's
            // option 2 is restored. Otherwise the regime area stays hidden until a form is chosen.
            if (Item.SituationActuelle.FormeJuridiqueChoisie != null && Item.SituationActuelle.RegimeFiscalChoisi != null)
            {
                VisibilityRegimeFiscal = Visibility.Visible;
                ChoixRegimeFiscal((int)Item.SituationActuelle.RegimeFiscalChoisi.IdDansLaListe);
            }
            else
            {
                VisibilityRegimeFiscal = Visibility.Hidden;
            }



            // Applies display styling using the co-management flag restored with the situation.
            StatutRemHelper.StyleControleAffichagePart(LesQuestions, Item.SituationActuelle, Item.SituationActuelle.EstCoGerance);

            await CalculerConditionsAffichageStatutRem(Item.SituationActuelle.HypotheseEnCours);

            ViewModelLocator.PanneauStatutActuelouProjeteeVM.Init(Item);
            IsBusy = false;
            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();


        }


        /// <summary>
        /// Receives every change on Model and works from Model.QuestionBaseChanged, the question
        /// the user just answered. Exceptions are logged and not rethrown, so a failed step leaves
        /// the rest of that change unapplied.
        /// </summary>
        internal async void EcranRemStatutDirigeantModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            try
            {
                // Once QuestionBaseChanged has been set, this condition is true for any property
                // change on the model, not just for that property.
                if ((Model.QuestionBaseChanged != null) || (e.PropertyName == "QuestionBaseChanged"))
                {
                    // Question 1968 is looked up before the switch, whatever question changed. If
                    // it is absent, First throws and the catch below ends the handling of that
                    // change.
                    var individuTns = (QuestionOptions)LesQuestions.First(q => q.QuestionId == 1968);
                    switch (Model.QuestionBaseChanged.QuestionId)
                    {
                        case 36:
                            {
                                var formeJuridique = ((QuestionOptions)Model.QuestionBaseChanged).SelectedChoice.IdChoice;

                                // Choosing a legal form replaces the whole current situation with
                                // an empty one whose hypothesis is typed Actuel, so all earlier
                                // answers in it are dropped.
                                Item.SituationActuelle = new Situation() { HypotheseEnCours = new Hypothese() { TypeSituation = ResultatStatutRem.ETypesSituation.ACTUELLE } };

                                // Clears the affiliation-regime combobox (146), because its
                                // previous answer belonged to the discarded situation.
                                var regFiscal = (QuestionCombobox)LesQuestions.FirstOrDefault(qb => qb.QuestionId == 146);
                                if (regFiscal != null)
                                {
                                    regFiscal.SelectedChoice = new Choice();
                                    regFiscal.Result = null;
                                }

                                // The side panel is re-initialised while the new situation has no
                                // legal form yet. The form is only set on the situation further
                                // down.
                                ViewModelLocator.PanneauStatutActuelouProjeteeVM.Init(Item);

                                if (Item.SituationComparee.FormeJuridiqueChoisie != null)
                                {
                                    ReInitComparaison();
                                }


                                // Looks up the full legal-form record for the chosen option id.
                                // The record is used below without a null check.
                                var resultListFJ = _dataService.GetFormeJuridiqueById(formeJuridique);

                                Item.SituationActuelle.FormeJuridiqueChoisie = resultListFJ;


                                // Form ids 9 and 10 show the SELAS/SELAFA text. Id 11 hides the EI
                                // text, and every other form shows it.
                                if (resultListFJ.Id == 10 || resultListFJ.Id == 9)
                                {
                                    VisibilityTextSELAS_SELAFA = Visibility.Visible;
                                }
                                else
                                {
                                    VisibilityTextSELAS_SELAFA = Visibility.Collapsed;
                                }

                                if (resultListFJ.Id == 11)
                                {
                                    VisibilityTextEI = Visibility.Collapsed;
                                }
                                else
                                {
                                    VisibilityTextEI = Visibility.Visible;
                                }

                                // Saves the form id from the form's first allowed list as the
                                // answer to question 36. A form with no lists makes this throw,
                                // and the catch then logs it.
                                var fjrLists = Item.SituationActuelle.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists;
                                var idformeJuridique =
                                    fjrLists
                                        .FirstOrDefault()
                                        .IdDansLaListeFormeJuridique;

                                StatutRemHelper.SaveReponseInSituation(36, idformeJuridique.ToString(), Item.SituationActuelle);

                                // Called with 0, so the regime is only picked automatically when
                                // the form allows a single regime. Otherwise the tax-regime
                                // selection is cleared and the user must choose.
                                ChoixRegimeFiscal();

                            }
                            break;
                        case 1429:
                            {
                                if (((QuestionOptions)Model.QuestionBaseChanged).SelectedChoice != null)
                                {
                                    int choixRegFiscal = ((QuestionOptions)Model.QuestionBaseChanged).SelectedChoice.IdChoice;

                                    // Acts only while the pointer is over the options and a
                                    // non-zero choice exists for an already chosen form. Every
                                    // other change returns early.
                                    if (((QuestionOptions)Model.QuestionBaseChanged).IsMouseOver && choixRegFiscal != 0 && Item.SituationActuelle.FormeJuridiqueChoisie != null)
                                    {
                                        ChoixRegimeFiscal(choixRegFiscal);

                                        // Overrides the question 36 answer that ChoixRegimeFiscal
                                        // just saved. Choice 1 with the EI form saves 17, and
                                        // choice 2 saves 16 for any form. Choice 1 with another
                                        // form keeps the value saved by ChoixRegimeFiscal.
                                        if (
                                            choixRegFiscal == 1
                                            && Item.SituationActuelle.FormeJuridiqueChoisie.Id == Convert.ToInt32(EFORME_JURIDIQUE.EI))
                                        {
                                            StatutRemHelper.SaveReponseInSituation(36, 17.ToString(), Item.SituationActuelle);
                                        }
                                        else if (choixRegFiscal == 2)
                                        {

                                            StatutRemHelper.SaveReponseInSituation(36, 16.ToString(), Item.SituationActuelle);

                                        }

                                        // Changing the regime invalidates a comparison that was
                                        // built on the previous situation.
                                        if (Item.SituationComparee.FormeJuridiqueChoisie != null)
                                        {

                                            ReInitComparaison();
                                        }

                                    }
                                    else
                                    {
                                        // Returning here skips both the display refresh and the
                                        // recalculation of conditions after the switch.
                                        return;
                                    }
                                }
                            }
                            break;
                        case 1968:
                            {
                                // Only the exact result "Oui" counts as co-management. Any other
                                // value, including null, sets it to false.
                                if (individuTns.Result == "Oui")
                                    Item.SituationActuelle.EstCoGerance = true;
                                else
                                {
                                    Item.SituationActuelle.EstCoGerance = false;
                                }

                                // The co-management note opens each time the answer is set to yes.
                                if (Item.SituationActuelle.EstCoGerance)
                                    OuvrirPopUpCogerance();

                            }
                            break;
                        case 146:
                            {
                                var regFiscal = (QuestionCombobox)Model.QuestionBaseChanged;

                                // An unselected or zero choice leaves the saved answer and
                                // RegimeAffiliationTNS unchanged.
                                if (regFiscal.SelectedChoice != null && regFiscal.SelectedChoice.IdChoice != 0)
                                {
                                    int idReponseQuestion = regFiscal.SelectedChoice.IdChoice;
                                    StatutRemHelper.SaveReponseInSituation(146, idReponseQuestion.ToString(), Item.SituationActuelle);

                                    // The affiliation regime is resolved from list 4 using the
                                    // chosen option's position in that list.
                                    Item.SituationActuelle.RegimeAffiliationTNS = _dataService.GetTypeReponseListeByIdListeAndIdDansLaListe(4L, idReponseQuestion);
                                }
                            }
                            break;
                    }

                    // The question fields are only re-laid out once a form and regime pair is
                    // known, and only for the listed question ids. The display conditions are
                    // recalculated for every change.
                    if (Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal != null)
                    {
                        if (Model.QuestionBaseChanged.QuestionId == 36 ||
                                Model.QuestionBaseChanged.QuestionId == 146 ||
                                Model.QuestionBaseChanged.QuestionId == 1429 ||
                                Model.QuestionBaseChanged.QuestionId == 1966 ||
                                Model.QuestionBaseChanged.QuestionId == 472 ||
                                Model.QuestionBaseChanged.QuestionId == 1968 ||
                                Model.QuestionBaseChanged.QuestionId == 673
                             )
                        {

                            StatutRemHelper.AffichagePart(LesQuestions, Item.SituationActuelle);
                            StatutRemHelper.StyleControleAffichagePart(LesQuestions, Item.SituationActuelle, Item.SituationActuelle.EstCoGerance);
                        }

                    }
                    await CalculerConditionsAffichageStatutRem(Item.SituationActuelle.HypotheseEnCours);
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
            }
        }

        #region Methodes
        /// <summary>
        /// Shows the tax-regime options and enables only those the current legal form allows, then
        /// records the form and regime pair in the situation. It has three cases. If the form has
        /// exactly one list, that pair is forced. Otherwise a non-zero id picks the list whose
        /// regime matches it. Otherwise the selection is cleared. FormeJuridiqueChoisie must
        /// already be set.
        /// </summary>
        public void ChoixRegimeFiscal(int idChoixRegimeFiscale = 0)
        {
            VisibilityRegimeFiscal = Visibility.Visible;

            var questionRegimeFiscal = (QuestionOptions)LesQuestions.First(qb => qb.QuestionId == 1429);

            // Clears help texts and re-enables every option first, so restrictions left from a
            // previously chosen form do not carry over.
            questionRegimeFiscal.Choices.Cast<Choice>().ForEach(choice => { choice.Aide = null; });

            questionRegimeFiscal.SetAllChoicesEnabled();

            var fjrLists = Item.SituationActuelle.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists;

            // With a single allowed pair the user has no choice. The matching option is selected
            // and every other option is disabled, with AideRegFiscIndisponible shown as its help
            // text.
            if (fjrLists.Count == 1)
            {
                Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal = fjrLists.First();
                Item.SituationActuelle.FormeJuridiqueTypeReponseList = Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                Item.SituationActuelle.RegimeFiscalChoisi = Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;

                // First throws if no option has the list's IdDansLaListeRegimeFiscal, so the
                // question's option ids must match the regime ids in the form's lists.
                questionRegimeFiscal.SelectedChoice =
                    questionRegimeFiscal.Choices.Cast<Choice>().First(
                        choice => choice.IdChoice == Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal);

                //désactiver le reste
                questionRegimeFiscal.Choices.Cast<Choice>().Where(choice => choice.IdChoice != questionRegimeFiscal.SelectedChoice.IdChoice).ForEach(choice =>
                {
                    choice.IsEnabledChoice = false;
                    choice.Aide = Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.AideRegFiscIndisponible;
                });

                Item.SituationActuelle.FormeJuridiqueEtFiscalText = Item.SituationActuelle.FormeJuridiqueTypeReponseList.Libelle;
            }
            else if (idChoixRegimeFiscale != 0)
            {
                // idChoixRegimeFiscale must equal the IdDansLaListeRegimeFiscal of one of the
                // form's lists, because the result is dereferenced on the next line. For example,
                // with lists for regimes 1 and 2, passing 2 selects the second list.
                Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal =
                    fjrLists.FirstOrDefault(
                        p => p.IdDansLaListeRegimeFiscal == idChoixRegimeFiscale);
                Item.SituationActuelle.FormeJuridiqueTypeReponseList = Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                Item.SituationActuelle.RegimeFiscalChoisi = Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;

                Item.SituationActuelle.FormeJuridiqueEtFiscalText = Item.SituationActuelle.FormeJuridiqueTypeReponseList.Libelle;
            }
            else
            {
                // No regime is known yet, so the option is reset and the summary text falls back
                // to the form's acronym.
                questionRegimeFiscal.SelectedChoice = new Choice();
                questionRegimeFiscal.Result = null;
                Item.SituationActuelle.FormeJuridiqueEtFiscalText = Item.SituationActuelle.FormeJuridiqueChoisie.Acronyme;
            }

            // Whenever a pair is known, both the regime (1429) and the form (36) answers are saved
            // from it, so the two stay consistent with each other.
            if (Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal != null)
            {
                var idReg = Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal.ToString();
                StatutRemHelper.SaveReponseInSituation(1429, idReg, Item.SituationActuelle);
                StatutRemHelper.SaveReponseInSituation(36, Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeFormeJuridique.ToString(), Item.SituationActuelle);
            }

        }

        /// <summary>
        /// Dims the main window around the co-management popup and restores the opacity once
        /// AfficherPopup returns.
        /// </summary>
        public void OuvrirPopUpCogerance()
        {
            var popupCogerance = new PopupNoteCogerance();
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            popupCogerance.AfficherPopup(popupCogerance);
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

        }

        /// <summary>
        /// Discards the compared situation: removes its hypothesis from storage and from the study,
        /// then starts an empty compared situation.
        /// </summary>
        private void ReInitComparaison()
        {
            // Only a hypothesis with a non-zero Id is passed to SupprimerHypothese.
            if (Item.SituationComparee.HypotheseEnCours.Id != 0)
            {
                _dataService.SupprimerHypothese(Item.SituationComparee.HypotheseEnCours);
            }
            // Removes the first hypothesis typed Compare from the study's list, so the in-memory
            // study no longer holds the deleted comparison.
            var hypotheseAsuppr =
                     this.Item.
                     Hypothese.FirstOrDefault(p => p.TypeSituation.GetValueOrDefault() == ResultatStatutRem.ETypesSituation.COMPAREE);
            this.Item.Hypothese.Remove(hypotheseAsuppr);

            // Because the new compared situation has no legal form, later changes do not call this
            // method again until a comparison is rebuilt.
            Item.SituationComparee = new Situation();
        }
        #endregion

    }
}
