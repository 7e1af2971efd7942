/*
 * Drives a wizard step where the user either types a known budget envelope (question 479) or has
 * it rebuilt as the sum of the other visible amount questions, and can pick a pay constraint.
 * NavigateLoaded loads the questions, wraps them in a ModelEcran6RAP, restores the constraint, the
 * free amount and the open panel from the study shared with StatutREMVM, and then subscribes to
 * every question so form validity is recomputed. While the "unknown" panel is open, each model
 * change re-runs CalculRAP and rewrites every filled amount with a trailing euro sign. The next
 * button validates the form, writes the constraint and the envelope into Item, and calls
 * StatutRemHelper.CalculEtSauvegarde; only on success does it move the wizard forward. Two further
 * buttons open popups and send their duration to Application Insights.
 */
using DevExpress.Mvvm.Native;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.STATUTREM.Ecran6RAP;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using Syncfusion.UI.Xaml.Grid;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class StatutRemReconstitutionEnveloppeViewModel : EcranQuestionsViewModel<EtudeSrem>
    {
        private readonly IDataService _dataService;
        private readonly INotificationService _notificationService;

        private readonly IDialogService _dialogService;

        /// <summary>
        /// The notification, data and dialog services are kept here for this screen; the web
        /// services only go to the base class.
        /// </summary>
        public StatutRemReconstitutionEnveloppeViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService, IDialogService dialogService) : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            _notificationService = notificationService;
            _dataService = dataService;
            _dialogService = dialogService;
        }

        /// <summary>
        /// Set while validation, calculation and save are awaited, so a second click on the next
        /// button during those awaits skips the work. It is cleared on save failure, on an
        /// exception and after every run, so the user can always retry.
        /// </summary>
        private bool _calculsLancés;

        #region Commandes
        private RelayCommand _buttonPrecedentCommand;

        private RelayCommand _buttonSuivantCommand;

        private RelayCommand _buttonRelireNoteCommand;

        private RelayCommand _buttonEnSavoirPlusCommand;

        public RelayCommand ButtonPrecedentCommand
        {
            get { return _buttonPrecedentCommand ?? (_buttonPrecedentCommand = new RelayCommand(ExecuteButtonPrecedentCommand)); }
        }
        
        /// <summary>
        /// Starts true. NavigateLoaded recomputes it once and then again on every property change
        /// of any question.
        /// </summary>
        private bool _estFormulaireValide = true;

        public bool EstFormulaireValide
        {
            get
            {
                return _estFormulaireValide;
            }
            set
            {
                if (_estFormulaireValide != value)
                {
                    _estFormulaireValide = value;
                    RaisePropertyChanged(nameof(EstFormulaireValide));
                }
            }
        }

        /// <summary>
        /// Goes back through the wizard's own command; nothing is written to Item.
        /// </summary>
        private void ExecuteButtonPrecedentCommand()
        {
            ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
        }

        public RelayCommand ButtonSuivantCommand
        {
            get
            {
                return _buttonSuivantCommand ?? (_buttonSuivantCommand = new RelayCommand(async () =>
                {                   
                    // With the known panel open, a zero amount is rejected before the question's
                    // own error state is checked, so the zero message wins when both apply. The
                    // euro sign is trimmed first because the result text can carry it.
                    if (MontantEnveloppeConnuExpanded)
                    {
                        if(ConversionHelper.ConvertStringToDouble(QuestionMontantEnveloppe479Connu.Result.TrimEnd('€')) == 0)
                        {
                            _dialogService.ShowMessageBox(this, $"Le montant du budget doit etre supérieur à 0", "Saisie incomplète", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                            return;
                        } else if(QuestionMontantEnveloppe479Connu.EnErreur)
                        {
                            _dialogService.ShowMessageBox(this, $"{QuestionMontantEnveloppe479Connu.Error}", "Saisie incomplète", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                            return;
                        }
                    }

                    // With neither panel open there is no envelope to store, so the handler
                    // returns before the window is dimmed.
                    if (!MontantEnveloppeConnuExpanded && !MontantEnveloppeInconnuExpanded)
                    {
                        return;
                    }

                    // Dims the main window and shows the busy text; the opacity is restored at the
                    // end of the handler.
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                    
                    TextIsBusy = "Calcul en cours...";
                    IsBusy = true;

                    if (!_calculsLancés)
                    {
                        _calculsLancés = true;

                        // EstValidee is shared with Model_PropertyChanged, which re-runs IsValid
                        // while it is false.
                        EstValidee = await IsValid();

                        if (EstValidee)
                        {
                            try
                            {
                                // A study with no constraint is saved as RienSaufSalaireActuel.
                                // The free amount is copied only for Libre, so a value left in
                                // MontantRemuLibre under another constraint is not stored.
                                if (Item.ContrainteRemuneration == null)
                                {
                                    Item.ContrainteRemuneration = EContrainteRemuneration.RienSaufSalaireActuel;
                                }
                                else if (Item.ContrainteRemuneration == EContrainteRemuneration.ChoixLibre)
                                {
                                    Item.RemunerationLibre = MontantRemuLibre;
                                }

                                // Both flags are always written as a pair, so exactly one is true
                                // in the saved study. The amount goes into the response with code
                                // 479. First throws when that response is missing, and the catch
                                // below then shows the message.
                                if (MontantEnveloppeConnuExpanded)
                                {
                                    Item.MontantEnveloppeConnu = true;
                                    Item.MontantEnveloppeInconnu = false;
                                    var result = QuestionMontantEnveloppe479Connu.Result.TrimEnd('€');
                                    // Round-trips the text through double. double.ToString() uses
                                    // the current culture, so the stored value is a plain number
                                    // in that culture's format, without the euro sign.
                                    result = ConversionHelper.ConvertStringToDouble(result).ToString();
                                    Item.Reponses.First(rep => rep.CodeQuestion == 479).Valeur = result;
                                }
                                else if (MontantEnveloppeInconnuExpanded)
                                {
                                    Item.MontantEnveloppeInconnu = true;
                                    Item.MontantEnveloppeConnu = false;
                                    var result = QuestionMontantEnveloppe479Inconnu.Result.TrimEnd('€');
                                    result = ConversionHelper.ConvertStringToDouble(result).ToString();
                                    Item.Reponses.First(rep => rep.CodeQuestion == 479).Valeur = result;
                                }

                                // Records this screen as the last one saved, under the same key
                                // used to load its questions in NavigateLoaded.
                                Item.DernierEcransSauvegarder = "StatutREM_RecEnv";

                                // The helper receives Item, aps, the data service and the
                                // constraint. Its boolean result replaces EstValidee and decides
                                // whether the wizard advances.
                                EstValidee = await StatutRemHelper.CalculEtSauvegarde(Item, aps, _dataService, Item.ContrainteRemuneration);
                                
                                if (EstValidee)
                                {
                                    _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", @"/TortaTix;component/images/information.png");
                                    IsBusy = false;
                                    TextIsBusy = string.Empty;

                                    this.Model.StopEcouteQuestionsBase();

                                    // Navigation happens only after a successful save, with the
                                    // busy overlay already cleared.
                                    ViewModelLocator.StatutREMVM.MoveNextCommand.Execute(null);


                                    App.InsightHelper.TrackEtudeStatutRem(Item);

                                }
                                else
                                {
                                    _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", @"/TortaTix;component/images/warning.png");
                                    IsBusy = false;
                                    TextIsBusy = string.Empty;
                                    // On a failed save the screen stays put and the flag is
                                    // cleared so the user can click again.
                                    _calculsLancés = false;
                                }

                            }
                            catch (Exception e)
                            {
                                LogHelper.MessageError(e);
                                IsBusy = false;
                                TextIsBusy = string.Empty;
                                _calculsLancés = false;
                                // Any exception from the constraint, envelope or save steps is
                                // logged and its message shown in a dialog.
                                _dialogService.ShowMessageBox(this, $"{e.Message}", "Probleme calcul", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                            }
                        }
                        // Cleared after every pass, including when validation failed and nothing
                        // was saved.
                        _calculsLancés = false;
                        IsBusy = false;
                        TextIsBusy = string.Empty;
                    }

                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }));
            }
        }

        
        public RelayCommand ButtonRelireNoteCommand
        {
            get
            {
                return _buttonRelireNoteCommand ?? (_buttonRelireNoteCommand = new RelayCommand(ExecuteButtonRelireNoteCommand));
            }
        }

        public RelayCommand ButtonEnSavoirPlusCommand
        {
            get
            {
                return _buttonEnSavoirPlusCommand ?? (_buttonEnSavoirPlusCommand = new RelayCommand(ExecuteButtonEnSavoirPlusCommand));
            }
        }

        #region Commandes les Cards

        private RelayCommand<string> _contraintesCheckedCommand;

        /// <summary>
        /// The cards pass the constraint's enum name as the command parameter.
        /// </summary>
        public RelayCommand<string> ContraintesCheckedCommand
        {
            get
            {
                return _contraintesCheckedCommand ?? (_contraintesCheckedCommand = new RelayCommand<string>(ExecuteContraintesCheckedCommand));
            }
        }

        #endregion


        #endregion

        #region Events

        private bool EstPremierChargement = true;

        #endregion

        #region Properties

        #region Cards

        public const string ContraintesCheckedPropertyName = "ContraintesChecked";

        private bool _ContraintesChecked = false;
        /// <summary>
        /// Unchecking resets the constraint to RienSaufSalaireActuel and the free amount to 0, so a
        /// constraint hidden by the unchecked card is not saved. Checking alone leaves the
        /// constraint unchanged.
        /// </summary>
        public bool ContraintesChecked
        {
            get
            {
                return _ContraintesChecked;
            }
            set
            {
                if (_ContraintesChecked == value)
                {
                    return;
                }
                _ContraintesChecked = value;
                if (!ContraintesChecked)
                {
                    Item.ContrainteRemuneration = EContrainteRemuneration.RienSaufSalaireActuel;
                    MontantRemuLibre = 0;
                }
                RaisePropertyChanged(ContraintesCheckedPropertyName);
            }
        }

        /// <summary>
        /// Toggles a constraint. Clicking the card that is already selected (HasFlag is true)
        /// resets to RienSaufSalaireActuel with a 0 amount; clicking another replaces it. If
        /// parsing fails, c keeps the enum's zero value, for which HasFlag is always true, so the
        /// click resets the constraint. With no constraint set, any click also resets it rather
        /// than selecting the card.
        /// </summary>
        private void ExecuteContraintesCheckedCommand(string contrainteRemuneration)
        {
            Enum.TryParse(contrainteRemuneration, out EContrainteRemuneration c);
            if (Item.ContrainteRemuneration != null && Item.ContrainteRemuneration.HasValue)
            {
                if (!(Item.ContrainteRemuneration.Value).HasFlag(c))
                {
                    Item.ContrainteRemuneration = c;
                }
                else
                {
                    Item.ContrainteRemuneration = EContrainteRemuneration.RienSaufSalaireActuel;
                    MontantRemuLibre = 0;
                }
            }
            else
            {
                Item.ContrainteRemuneration = EContrainteRemuneration.RienSaufSalaireActuel;
                MontantRemuLibre = 0;
            }
        }


        public const string MontantRemuLibrePropertyName = "MontantRemuLibre";

        private int _montantRemuLibre = 0;
        /// <summary>
        /// Bound to the free-pay input. It reaches Item.RemunerationLibre only when the next button
        /// runs under the Libre constraint.
        /// </summary>
        public int MontantRemuLibre
        {
            get
            {
                return _montantRemuLibre;
            }
            set
            {
                if (_montantRemuLibre == value)
                {
                    return;
                }

                _montantRemuLibre = value;
                RaisePropertyChanged(MontantRemuLibrePropertyName);
            }
        }

        #endregion
        public const string MontantEnveloppeConnuExpandedPropertyName = "MontantEnveloppeConnuExpanded";

        private bool _montantEnveloppeConnuExpanded = false;
        /// <summary>
        /// NavigateLoaded opens exactly one of the two panels, depending on
        /// Item.MontantEnveloppeInconnu.
        /// </summary>
        public bool MontantEnveloppeConnuExpanded
        {
            get
            {
                return _montantEnveloppeConnuExpanded;
            }
            set
            {
                if (_montantEnveloppeConnuExpanded == value)
                {
                    return;
                }

                _montantEnveloppeConnuExpanded = value;
                RaisePropertyChanged(MontantEnveloppeConnuExpandedPropertyName);
            }
        }

        public const string MontantEnveloppeInconnuExpandedPropertyName = "MontantEnveloppeInconnuExpanded";

        private bool _MontantEnveloppeInconnuExpanded = false;
        /// <summary>
        /// Opening the panel fills the computed sum into QuestionMontantEnveloppe479Inconnu.
        /// Closing it writes "0" into every visible, enabled and loaded question and into question
        /// 479 of the model. Both branches use Model, so this setter needs NavigateLoaded to have
        /// built it.
        /// </summary>
        public bool MontantEnveloppeInconnuExpanded
        {
            get
            {
                return _MontantEnveloppeInconnuExpanded;
            }
            set
            {
                if (_MontantEnveloppeInconnuExpanded == value)
                {
                    return;
                }

                _MontantEnveloppeInconnuExpanded = value;
                if (MontantEnveloppeInconnuExpanded)
                {
                    CalculRAP();
                }
                else
                {
                    Model.AllQuestionsBase.Where(qb => qb.Visibility == Visibility.Visible && qb.IsEnabled && qb.IsLoaded).ForEach(question =>
                    {
                        question.Result = "0";
                    });

                    Model.AllQuestionsBase.First(question => question.QuestionId == 479).Result = "0";
                }
                RaisePropertyChanged(MontantEnveloppeInconnuExpandedPropertyName);
            }
        }

        #region Les questions
        public const string QuestionMontantEnveloppe479InconnuPropertyName = "QuestionMontantEnveloppe479Inconnu";

        private QuestionBase _questionMontantEnveloppe479Inconnu;
        /// <summary>
        /// A second control created from the same EcranQuestions as the known-envelope question, so
        /// the computed sum is displayed apart from the typed amount. At save time either one feeds
        /// response 479.
        /// </summary>
        public QuestionBase QuestionMontantEnveloppe479Inconnu
        {
            get
            {
                return _questionMontantEnveloppe479Inconnu;
            }
            set
            {
                if (_questionMontantEnveloppe479Inconnu == value)
                {
                    return;
                }
                _questionMontantEnveloppe479Inconnu = value;
                RaisePropertyChanged(QuestionMontantEnveloppe479InconnuPropertyName);

            }

        }

        public const string QuestionMontantEnveloppe479ConnuPropertyName = "QuestionMontantEnveloppe479Connu";

        private QuestionBase _QuestionMontantEnveloppe479Connu;
        public QuestionBase QuestionMontantEnveloppe479Connu
        {
            get
            {
                return _QuestionMontantEnveloppe479Connu;
            }
            set
            {
                if (_QuestionMontantEnveloppe479Connu == value)
                {
                    return;
                }
                _QuestionMontantEnveloppe479Connu = value;
                RaisePropertyChanged(QuestionMontantEnveloppe479ConnuPropertyName);

            }

        }

        #endregion
        #endregion

        /// <summary>
        /// Built in NavigateLoaded from all question groups. It is null before the first load.
        /// </summary>
        private ModelEcran6RAP Model;

        #region Methodes
        /// <summary>
        /// The order matters. Questions are loaded before the model is built, display conditions
        /// are computed before required questions are counted, the saved amount is restored before
        /// the panels open, and question handlers are attached last.
        /// </summary>
        public override async void NavigateLoaded()
        {
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TextIsBusy = "Chargement des questions...";
            IsBusy = true;

            Item = ViewModelLocator.StatutREMVM.Item;
            await FillEcranQuestionsDatas(_dataService, "StatutREM_RecEnv", ETypeQuestionGroup.Normal, Item.SituationActuelle);
            // First throws if the screen has no question 479. The unknown-panel control depends on
            // this question's attached EcranQuestions.
            QuestionMontantEnveloppe479Connu = LesQuestions.First(qb => qb.QuestionId == 479);
            QuestionMontantEnveloppe479Inconnu = CreateControlsQuestions(_dataService, new List<EcranQuestions> { QuestionMontantEnveloppe479Connu.AttachedEcranQuestion }, "StatutREM_RecEnv").FirstOrDefault();

            // Keyed by QuestionId across all groups; ToDictionary throws if two groups share an
            // id.
            Model = new ModelEcran6RAP()
            {
                DicoQuestions = LesQuestionsGroup.SelectMany(qg => qg.Questions.Cast<QuestionBase>()).ToDictionary(x => x.QuestionId, y => y),
            };
            
            Model.PropertyChanged += Model_PropertyChanged;

            // Visibility must be known first, because the next line only counts visible required
            // questions.
            await CalculerConditionsAffichageStatutRem(Item.SituationActuelle.HypotheseEnCours);
            // True when every visible required question has a result. The saved known amount is
            // restored only when this is false.
            EstPremierChargement = !LesQuestions.Any(qb => qb.Obligatoire && qb.Visibility == Visibility.Visible && String.IsNullOrEmpty(qb.Result));

            // When question 1980 is visible, its result has every minus sign removed; "-1200"
            // becomes "1200".
            var rappelContratActuel2True = Model.AllQuestionsBase.FirstOrDefault(qb => qb.Visibility == Visibility.Visible && qb.QuestionId == 1980);
            if (rappelContratActuel2True != null)
            {
                rappelContratActuel2True.Result = rappelContratActuel2True.Result?.Replace("-", "");
            }
            
            if (!EstPremierChargement)
            {
                if (Item.MontantEnveloppeConnu != null && Item.MontantEnveloppeConnu == true)
                {
                    var q479 = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 479);
                    if (q479 != null)
                    {
                        QuestionMontantEnveloppe479Connu.Result = q479.Valeur;
                    }
                }
            }

            IsBusy = false;
            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

            _calculsLancés = false;

            // Setting ContraintesChecked to true does not touch the constraint, so the saved one
            // survives. Setting it to false on a fresh view model is a no-op because the field
            // already starts false.
            if (Item.ContrainteRemuneration != null && Item.ContrainteRemuneration != EContrainteRemuneration.RienSaufSalaireActuel)
            {
                ContraintesChecked = true;
                if (Item.RemunerationLibre != null)
                {
                    MontantRemuLibre = Item.RemunerationLibre.Value;
                }
            }
            else
            {
                ContraintesChecked = false;
            }

            // Opening the unknown panel runs CalculRAP through its setter. Otherwise the known
            // panel opens, so exactly one panel ends up open.
            if (Item.MontantEnveloppeInconnu != null && Item.MontantEnveloppeInconnu == true)
            {
                MontantEnveloppeInconnuExpanded = true;
            }
            else
            {
                MontantEnveloppeConnuExpanded = true;
            }

            // One validity check covers the whole restored state before the per-question handlers
            // exist.
            EstFormulaireValide = await IsValid();

            foreach (var qb in Model.AllQuestionsBase)
            {
                // Any property change on any question triggers a full IsValid pass.
                qb.PropertyChanged += async (s, e) =>
                {
                    EstFormulaireValide = await IsValid();
                };
            }
        }

        /// <summary>
        /// Reacts when the model reports a question change. Exceptions are logged because this
        /// async void handler has no caller to pass them to.
        /// </summary>
        private async void Model_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            try
            {
                if (Model.QuestionBaseChanged != null || e.PropertyName == "QuestionBaseChanged")
                {
                    if (MontantEnveloppeInconnuExpanded)
                    {
                        CalculRAP();
                        // Every non-empty result is rewritten through FormatResult, so amounts
                        // show a single trailing " €".
                        foreach (var qb in Model.DicoQuestions.Values)
                        {
                            if (!string.IsNullOrEmpty(qb.Result))
                            {
                                FormatResult(qb, qb.Result);
                            }
                        }
                    }
                    // Validation re-runs only while EstPremierChargement is true or the last
                    // result was invalid.
                    if (EstPremierChargement || !EstValidee)
                    {
                        var estValider = await IsValid().ConfigureAwait(false);
                        EstValidee = estValider;
                    }
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
            }
            return;
        }

        /// <summary>
        /// Sums the absolute values of every visible question except 479 and writes the total into
        /// the unknown-envelope control. For example, visible results "1200" and "-300" give 1200 +
        /// 300 = 1500, written as "1500". Unlike the reset in MontantEnveloppeInconnuExpanded, this
        /// ignores IsEnabled and IsLoaded.
        /// </summary>
        private void CalculRAP()
        {
            var result = 0.0;
            foreach (var qb in Model.AllQuestionsBase.Where(qb => qb.Visibility == Visibility.Visible && qb.QuestionId != 479 && qb.Result != null))
            {
                result += Math.Abs(ConversionHelper.ConvertStringToDouble(qb.Result.TrimEnd('€')));
            }
            QuestionMontantEnveloppe479Inconnu.Result = result.ToString();
        }

        /// <summary>
        /// The elapsed seconds until ShowPopUpRAP returns are sent with the telemetry event.
        /// </summary>
        private void ExecuteButtonRelireNoteCommand()
        {
            var watch = System.Diagnostics.Stopwatch.StartNew();
            ShowPopUpRAP();
            watch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("StatutRemReconstitutionEnveloppeViewModel/BoutonPopUpRap"), watch.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Same timing pattern as the note button, under a separate event name.
        /// </summary>
        private void ExecuteButtonEnSavoirPlusCommand()
        {
            var watch = System.Diagnostics.Stopwatch.StartNew();
            ShowPopUpAideRAP();
            watch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("StatutRemReconstitutionEnveloppeViewModel/BoutonEnSavoirPlusRap"), watch.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Counts each opening of the note as a metric, then dims the main window around the popup
        /// call.
        /// </summary>
        public void ShowPopUpRAP()
        {
            App.InsightHelper.TrackMetric("StatutRem", "OuvertureNoteReconstitutionRAP", 1);

            var popupRAP = new ucPopupReconstitutionEnveloppe();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            popupRAP.AfficherPopUpRAP();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Dims the main window around the help popup; no metric is sent for this one.
        /// </summary>
        public void ShowPopUpAideRAP()
        {
            var popupAide = new ucPopupAideReconstitutionEnveloppe();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            popupAide.AfficherPopUp();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Trims euro signs, then trailing spaces, before appending " €", so repeated calls do not
        /// stack signs. For example, "1500 €" becomes "1500 " and then "1500", and is written back
        /// as "1500 €".
        /// </summary>
        private void FormatResult(QuestionBase question, string result)
        {
            result = result.TrimEnd('€');
            result = result.TrimEnd();
            question.Result = result + " €";
        }

        #endregion
    }
}
