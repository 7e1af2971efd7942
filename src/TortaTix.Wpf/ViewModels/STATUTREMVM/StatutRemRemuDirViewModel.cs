/*
 * Drives the director-pay screen of a study. It loads one question set for the current situation
 * and, when the study has a comparison, a second set for the compared situation, both held in
 * QuestionsBySituation by ETypesSituation. NavigateLoaded builds the sets, fills the current
 * form's labels and lists, restricts the compared form and fiscal regime choices, and subscribes
 * every question to a validity check. Each set's model raises PropertyChanged into
 * QuestionSituation_PropertyChanged, which dispatches on the changed question: a new compared form
 * restarts the compared hypothesis, while an amount typed on one side is saved, its competing
 * amounts are cleared and an equivalent amount is rebuilt on the other side. The inherited
 * LesQuestions list is shared state that validation and display refreshes repoint between the two
 * sets, so its content depends on the last call. ButtonSuivantCommand validates both sets, saves
 * the study, pauses the listeners and opens the simulation-type popup.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Choice = Welvovo.Controls.Base.ControlesUtilisateur.Questions.Choice;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;
using DevExpress.Mvvm.Native;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.Ecran2RemunerationDir;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    /// <summary>
    /// Screen view model built on EcranQuestionsViewModel&lt;EtudeSrem&gt;. Item is the study being
    /// edited, and its SituationActuelle and SituationComparee are the two Situation objects that
    /// every handler below reads and writes, directly or through each model's SituationEnCours.
    /// </summary>
    public class StatutRemRemuDirViewModel : EcranQuestionsViewModel<EtudeSrem>
    {
        /// <summary>
        /// Gestionnaire d'accès aux données.
        /// </summary>
        private readonly IDataService dataService;

        /// <summary>
        /// Service de notification (toast).
        /// </summary>
        private readonly INotificationService NotificationService;

        /// <summary>
        /// Service du gestionnaire d'affichage de fenêtres.
        /// </summary>
        private readonly IDialogService _dialogService;



        /// <summary>
        /// The <see cref="QuestionsBySituation" /> property's name.
        /// </summary>
        public const string QuestionsBySituationPropertyName = "QuestionsBySituation";
        /// <summary>
        /// Replaced as a whole by GetQuestionsBySituation. It always holds SituationActuelle, but
        /// holds SituationCompareeNew only when the study has a comparison, so every line that
        /// indexes the second key depends on comparison mode.
        /// </summary>
        private Dictionary<ETypesSituation, ModelEcran2RemuDir> _questionsBySituation = new Dictionary<ETypesSituation, ModelEcran2RemuDir>();

        /// <summary>
        /// The <see cref="VisibilityRlaReconstitueSC1" /> property's name.
        /// </summary>
        public const string VisibilityRlaReconstitueSC1PropertyName = "VisibilityRlaReconstitueSC1";
        /// <summary>
        /// Left at the enum default, which is Visibility.Visible, unlike the collapsed visibility
        /// fields around it.
        /// </summary>
        private System.Windows.Visibility _visibilityRlaReconstitueSC1;

        /// <summary>
        /// The <see cref="VisibilityRlaSaisieSC1" /> property's name.
        /// </summary>
        public const string VisibilityRlaSaisieSC1PropertyName = "VisibilityRlaSaisieSC1";
        private System.Windows.Visibility _visibilityRlaSaisieSC1 = System.Windows.Visibility.Collapsed;

        /// <summary>
        /// The <see cref="VisibilityBoutonModiferSC1" /> property's name.
        /// </summary>
        public const string VisibilityBoutonModiferSC1PropertyName = "VisibilityBoutonModiferSC1";
        /// <summary>
        /// Also starts at Visibility.Visible, so the Modifier button shows while the Annuler button
        /// and the entry label start collapsed. ExecuteModifierRemCommand and
        /// ExecuteAnnulerRemCommand always switch these three together.
        /// </summary>
        private System.Windows.Visibility _visibilityBoutonModiferSC1;

        /// <summary>
        /// The <see cref="VisibilityBoutonAnnulerSC1" /> property's name.
        /// </summary>
        public const string VisibilityBoutonAnnulerSC1PropertyName = "VisibilityBoutonAnnulerSC1";
        private System.Windows.Visibility _visibilityBoutonAnnulerSC1 = System.Windows.Visibility.Collapsed;

        /// <summary>
        /// The <see cref="VisibilitySaisieLabel" /> property's name.
        /// </summary>
        public const string VisibilitySaisieLabelPropertyName = "VisibilitySaisieLabel";
        private System.Windows.Visibility _visibilitySaisieLabel = System.Windows.Visibility.Collapsed;

        /// <summary>
        /// The <see cref="VisibilityTextSELAS_SELAFA" /> property's name.
        /// </summary>
        public const string VisibilityTextSELAS_SELAFAPropertyName = "VisibilityTextSELAS_SELAFA";
        private System.Windows.Visibility _visibilityTextSELAS_SELAFA = System.Windows.Visibility.Collapsed;

        /// <summary>
        /// The <see cref="VisibilityTextEI" /> property's name.
        /// </summary>
        public const string VisibilityTextEIPropertyName = "VisibilityTextEI";
        private System.Windows.Visibility _visibilityTextEI = System.Windows.Visibility.Collapsed;

        /// <summary>
        /// The <see cref="VisibilitySeparator" /> property's name.
        /// </summary>
        public const string VisibilitySeparatorPropertyName = "VisibilitySeparator";
        private System.Windows.Visibility _visibilitySeparator = System.Windows.Visibility.Collapsed;

        /// <summary>
        /// The <see cref="MontantSaisiSC1Q625" /> property's name.
        /// </summary>
        public const string MontantSaisiSC1Q625PropertyName = "MontantSaisiSC1Q625";
        /// <summary>
        /// The three SC1 amounts are kept as the raw text typed by the user. Their setters forward
        /// the text to the MAJ methods, which store a non-zero amount as an answer of the compared
        /// situation.
        /// </summary>
        private string _montantSaisiSC1Q625 = string.Empty;

        /// <summary>
        /// The <see cref="MontantSaisiSC1Q632" /> property's name.
        /// </summary>
        public const string MontantSaisiSC1Q632PropertyName = "MontantSaisiSC1Q632";
        private string _montantSaisiSC1Q632 = string.Empty;

        /// <summary>
        /// The <see cref="MontantSaisiSC1Q1995" /> property's name.
        /// </summary>
        public const string MontantSaisiSC1Q1995PropertyName = "MontantSaisiSC1Q1995";
        private string _montantSaisiSC1Q1995 = string.Empty;

        /// <summary>
        /// The <see cref="MontantSaisiSC2Q632" /> property's name.
        /// </summary>
        public const string MontantSaisiSC2Q632PropertyName = "MontantSaisiSC2Q632";
        /// <summary>
        /// The SC2 amounts only notify the view; unlike the SC1 amounts, their setters write
        /// nothing into the situations.
        /// </summary>
        private string _montantSaisiSC2Q632 = string.Empty;

        /// <summary>
        /// The <see cref="MontantSaisiSC2Q625" /> property's name.
        /// </summary>
        public const string MontantSaisiSC2Q625PropertyName = "MontantSaisiSC2Q625";
        private string _montantSaisiSC2Q625 = string.Empty;

        /// <summary>
        /// The <see cref="StringRegimeFiscal" /> property's name.
        /// </summary>
        public const string StringRegimeFiscalPropertyName = "StringRegimeFiscal";

        /// <summary>
        /// The <see cref="ListeAvantagesStatutActuel" /> property's name.
        /// </summary>
        public const string ListeAvantagesStatutActuelPropertyName = "ListeAvantagesStatutActuel";
        /// <summary>
        /// Refilled from the data service on each NavigateLoaded; which specificity type ends up in
        /// each list is set by GetInconvenientsStatutActuel and GetAvantagesStatutActuel.
        /// </summary>
        private List<SpecificitesParFormeJuridique> _listeAvantagesStatutActuel;

        /// <summary>
        /// The <see cref="ListeInconvenientsStatutActuel" /> property's name.
        /// </summary>
        public const string ListeInconvenientsStatutActuelPropertyName = "ListeInconvenientsStatutActuel";
        private List<SpecificitesParFormeJuridique> _listeInconvenientsStatutActuel;

        /// <summary>
        /// The <see cref="VisibilityRegimeFiscalE2" /> property's name.
        /// </summary>
        public const string VisibilityRegimeFiscalE2PropertyName = "VisibilityRegimeFiscalE2";

        #region ButtonPrecedentCommand
        /// <summary>
        /// Created lazily on first read and then reused, so every binding sees the same command
        /// instance.
        /// </summary>
        private RelayCommand _buttonPrecedentCommand;
        public RelayCommand ButtonPrecedentCommand
        {
            get
            {
                return _buttonPrecedentCommand ?? (_buttonPrecedentCommand = new RelayCommand(ExecuteButtonPrecedentCommand));
            }
        }
        #endregion

        #region EstFormulaireValide
        /// <summary>
        /// Starts true. NavigateLoaded and every question change then overwrite it with the result
        /// of CheckIsValidQuestionsBySituation.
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
                // Only a real change raises PropertyChanged, so repeated checks with the same
                // outcome do not notify the view.
                if (_estFormulaireValide != value)
                {
                    _estFormulaireValide = value;
                    RaisePropertyChanged("EstFormulaireValide");
                }
            }
        }
        #endregion

        private void ExecuteButtonPrecedentCommand()
        {
            // Moving back is left to the parent StatutREMVM; nothing is validated or saved on this
            // path.
            ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
        }

        #region ButtonSuivantCommand

        /// <summary>
        ///     Command permettant d'effectuer l'action lors du clique sur le bouton "Suivant"
        /// </summary>
        private RelayCommand _buttonSuivantCommand;

        public RelayCommand ButtonSuivantCommand
        {
            get
            {
                return _buttonSuivantCommand ?? (_buttonSuivantCommand = new RelayCommand(ExecuteButtonSuivantCommand));
            }
        }

        /// <summary>
        /// Va sauvegarder les réponses de la session puis ouvre le popup de choix du type de simulation.
        /// </summary>
        private async void ExecuteButtonSuivantCommand()
        {
            // Validation covers both question sets. Saving is tried only when it passes, and an
            // incomplete form only gets a message box, with Item left unsaved.
            if (await CheckIsValidQuestionsBySituation())
            {
                // StatutRemHelper.Sauvegarder reports whether the study was stored, and EstValidee
                // is set only on that success.
                if (await StatutRemHelper.Sauvegarder(Item, dataService))
                {
                    EstValidee = true;
                    NotificationService.Show(String.Empty, "La sauvegarde de l'étude a été effectuée.",
                        "/TortaTix;component/images/information.png");

                    //Met en pause les listeners du dictionnaire de questionnaire.
                    foreach (var model in QuestionsBySituation.Values)
                    {
                        // The question listeners of each model are paused only after a successful
                        // save, just before the popup opens. After a failed save they stay active
                        // and the screen keeps reacting to edits.
                        model.StopEcouteQuestionsBase();
                    }

                    // Opens the simulation-type choice through the parent view model, with
                    // PopupChoixTypeSimulationVM as the popup content.
                    ViewModelLocator.StatutREMVM.OuvrirPopUp("simulationExpresse.jpg", "simulationComplete.jpg", "Simulation express", "Simulation complète", "Revenu disponible avant impôt", "Revenu net d'impôt", ViewModelLocator.PopupChoixTypeSimulationVM, true, true, "", "");
                }
                else
                {
                    NotificationService.Show(String.Empty, "Erreur lors de la sauvegarde de l'étude.", "/TortaTix;component/images/warning.png");
                }
            }
            else
            {
                // Shown with this view model as owner; no focus or highlight is moved to the
                // missing answers here.
                _dialogService.ShowMessageBox(this,
                    "Vous devez remplir toutes les questions obligatoires", "Saisie incomplète", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
            }
        }

        /// <summary>
        /// Points LesQuestions at the current set, appends the compared set when it exists, then
        /// lets the base IsValid check work on that combined list. LesQuestions keeps the combined
        /// content after the call, and later code that reads LesQuestions sees it until something
        /// repoints it.
        /// </summary>
        private async Task<bool> CheckIsValidQuestionsBySituation()
        {
            LesQuestions = QuestionsBySituation[ETypesSituation.ACTUELLE].AllQuestionsBase;
            if (QuestionsBySituation.ContainsKey(ETypesSituation.COMPAREE))
            {
                LesQuestions.AddRange(QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase);
            }
            return await base.IsValid();
        }

        #endregion

        #region ModifierRemCommand

        /// <summary>
        /// Command permettant d'effectuer l'action de modification de la rémunéraction de la SELAS / SELAFA
        /// </summary>
        private RelayCommand _modifierRemCommand;

        public RelayCommand ModifierRemCommand
        {
            get
            {
                return _modifierRemCommand ?? (_modifierRemCommand = new RelayCommand(ExecuteModifierRemCommand));
            }
        }

        /// <summary>
        /// Opens manual SC1 entry: the Modifier button hides, and the Annuler button and the entry
        /// label show. The amounts are left as they are until the user types.
        /// </summary>
        private void ExecuteModifierRemCommand()
        {
            VisibilityBoutonModiferSC1 = Visibility.Collapsed;
            VisibilityBoutonAnnulerSC1 = Visibility.Visible;
            VisibilitySaisieLabel = Visibility.Visible;
        }

        #endregion

        #region AnnulerRemCommand

        /// <summary>
        /// Command permettant d'effectuer l'action d'annulation de la saisie pour la rémunéraction de la SELAS / SELAFA
        /// </summary>
        private RelayCommand _annulerRemCommand;

        public RelayCommand AnnulerRemCommand
        {
            get
            {
                return _annulerRemCommand ?? (_annulerRemCommand = new RelayCommand(ExecuteAnnulerRemCommand));
            }
        }

        /// <summary>
        /// Closes manual SC1 entry. The three SC1 amounts are cleared through their setters first,
        /// then the buttons return to the Modifier state. Several amount handlers run this command
        /// whenever a rebuilt amount replaces manual input. The argument they pass is not read,
        /// because the command wraps a method without parameters.
        /// </summary>
        private void ExecuteAnnulerRemCommand()
        {
            
            MontantSaisiSC1Q625 = string.Empty;
            MontantSaisiSC1Q632 = string.Empty;
            MontantSaisiSC1Q1995 = string.Empty;
            VisibilityBoutonAnnulerSC1 = Visibility.Collapsed;
            VisibilitySaisieLabel = Visibility.Collapsed;
            VisibilityBoutonModiferSC1 = Visibility.Visible;
        }

        #endregion

        /// <summary>
        /// The setter notifies on every assignment, without comparing values. Clear in
        /// NavigateLoaded empties the same instance without any notification, and the reassignment
        /// in GetQuestionsBySituation is what tells the view.
        /// </summary>
        public Dictionary<ETypesSituation, ModelEcran2RemuDir> QuestionsBySituation
        {
            get
            {
                return this._questionsBySituation;
            }

            set
            {
                this._questionsBySituation = value;
                this.RaisePropertyChanged(QuestionsBySituationPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityRlaReconstitueSC1 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityRlaReconstitueSC1
        {
            get
            {
                return this._visibilityRlaReconstitueSC1;
            }

            set
            {
                // A write of the same value returns early, so bindings are not refreshed for
                // nothing. Every Visibility property of this class follows this pattern.
                if (this._visibilityRlaReconstitueSC1 == value)
                {
                    return;
                }

                this._visibilityRlaReconstitueSC1 = value;
                this.RaisePropertyChanged(VisibilityRlaReconstitueSC1PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityRlaSaisieSC1 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityRlaSaisieSC1
        {
            get
            {
                return this._visibilityRlaSaisieSC1;
            }

            set
            {
                if (this._visibilityRlaSaisieSC1 == value)
                {
                    return;
                }

                this._visibilityRlaSaisieSC1 = value;
                this.RaisePropertyChanged(VisibilityRlaSaisieSC1PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityBoutonModiferSC1 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityBoutonModiferSC1
        {
            get
            {
                return this._visibilityBoutonModiferSC1;
            }

            set
            {
                if (this._visibilityBoutonModiferSC1 == value)
                {
                    return;
                }

                this._visibilityBoutonModiferSC1 = value;
                this.RaisePropertyChanged(VisibilityBoutonModiferSC1PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityBoutonAnnulerSC1 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityBoutonAnnulerSC1
        {
            get
            {
                return this._visibilityBoutonAnnulerSC1;
            }

            set
            {
                if (this._visibilityBoutonAnnulerSC1 == value)
                {
                    return;
                }

                this._visibilityBoutonAnnulerSC1 = value;
                this.RaisePropertyChanged(VisibilityBoutonAnnulerSC1PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilitySaisieLabel property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilitySaisieLabel
        {
            get
            {
                return this._visibilitySaisieLabel;
            }

            set
            {
                if (this._visibilitySaisieLabel == value)
                {
                    return;
                }

                this._visibilitySaisieLabel = value;
                this.RaisePropertyChanged(VisibilitySaisieLabelPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityTextSELAS_SELAFA property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityTextSELAS_SELAFA
        {
            get
            {
                return this._visibilityTextSELAS_SELAFA;
            }

            set
            {
                if (this._visibilityTextSELAS_SELAFA == value)
                {
                    return;
                }

                this._visibilityTextSELAS_SELAFA = value;
                this.RaisePropertyChanged(VisibilityTextSELAS_SELAFAPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityTextEI property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityTextEI
        {
            get
            {
                return this._visibilityTextEI;
            }

            set
            {
                if (this._visibilityTextEI == value)
                {
                    return;
                }

                this._visibilityTextEI = value;
                this.RaisePropertyChanged(VisibilityTextEIPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilitySeparator property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilitySeparator
        {
            get
            {
                return this._visibilitySeparator;
            }

            set
            {
                if (this._visibilitySeparator == value)
                {
                    return;
                }

                this._visibilitySeparator = value;
                this.RaisePropertyChanged(VisibilitySeparatorPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the MontantSaisiSC1Q625 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string MontantSaisiSC1Q625
        {
            get
            {
                return this._montantSaisiSC1Q625;
            }

            set
            {
                if (this._montantSaisiSC1Q625 == value)
                {
                    return;
                }

                this._montantSaisiSC1Q625 = value;
                this.RaisePropertyChanged(MontantSaisiSC1Q625PropertyName);

                // The change is raised first, then the text is pushed into the compared
                // situation's answers. That call reads QuestionsBySituation[SituationCompareeNew],
                // so setting an SC1 amount requires the compared set to be loaded.
                MAJMontantSaisiSC1Q625();
            }
        }

        /// <summary>
        /// Sets and gets the MontantSaisiSC1Q632 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string MontantSaisiSC1Q632
        {
            get
            {
                return this._montantSaisiSC1Q632;
            }

            set
            {
                if (this._montantSaisiSC1Q632 == value)
                {
                    return;
                }

                this._montantSaisiSC1Q632 = value;
                this.RaisePropertyChanged(MontantSaisiSC1Q632PropertyName);

                // Same flow as MontantSaisiSC1Q625: the new text goes to the compared situation's
                // net amount answer through MAJMontantSaisiSC1Q632.
                MAJMontantSaisiSC1Q632();
            }
        }

        /// <summary>
        /// Sets and gets the MontantSaisiSC1Q1995 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string MontantSaisiSC1Q1995
        {
            get
            {
                return this._montantSaisiSC1Q1995;
            }

            set
            {
                if (this._montantSaisiSC1Q1995 == value)
                {
                    return;
                }

                this._montantSaisiSC1Q1995 = value;
                this.RaisePropertyChanged(MontantSaisiSC1Q1995PropertyName);

                // Same flow, storing the text as the compared situation's
                // MontantRemunerationBrutSc1Q1995 answer.
                MAJMontantSaisiSC1Q1995();
            }
        }

        /// <summary>
        /// Sets and gets the MontantSaisiSC2Q632 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string MontantSaisiSC2Q632
        {
            get
            {
                return this._montantSaisiSC2Q632;
            }

            set
            {
                if (this._montantSaisiSC2Q632 == value)
                {
                    return;
                }

                this._montantSaisiSC2Q632 = value;
                // No answer is saved for this amount; only the view is told about the change.
                this.RaisePropertyChanged(MontantSaisiSC2Q632PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the MontantSaisiSC2Q625 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string MontantSaisiSC2Q625
        {
            get
            {
                return this._montantSaisiSC2Q625;
            }

            set
            {
                if (this._montantSaisiSC2Q625 == value)
                {
                    return;
                }

                this._montantSaisiSC2Q625 = value;
                this.RaisePropertyChanged(MontantSaisiSC2Q625PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the StringRegimeFiscal property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _stringRegimeFiscal = "";
        /// <summary>
        /// Holds the phrase that AddIntituleCompletRegimeFiscal builds from the current fiscal
        /// regime.
        /// </summary>
        public string StringRegimeFiscal
        {
            get
            {
                return this._stringRegimeFiscal;
            }

            set
            {
                if (this._stringRegimeFiscal == value)
                {
                    return;
                }

                this._stringRegimeFiscal = value;
                this.RaisePropertyChanged(StringRegimeFiscalPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the ListeAvantagesStatutActuel property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public List<SpecificitesParFormeJuridique> ListeAvantagesStatutActuel
        {
            get
            {
                return this._listeAvantagesStatutActuel;
            }
            set
            {
                if (this._listeAvantagesStatutActuel == value)
                {
                    return;
                }

                this._listeAvantagesStatutActuel = value;
                this.RaisePropertyChanged(ListeAvantagesStatutActuelPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the ListeInconvenientsStatutActuel property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public List<SpecificitesParFormeJuridique> ListeInconvenientsStatutActuel
        {
            get
            {
                return this._listeInconvenientsStatutActuel;
            }

            set
            {
                if (this._listeInconvenientsStatutActuel == value)
                {
                    return;
                }

                this._listeInconvenientsStatutActuel = value;
                this.RaisePropertyChanged(ListeInconvenientsStatutActuelPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the VisibilityRegimeFiscalE2 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private System.Windows.Visibility _visibilityRegimeFiscalE2 = System.Windows.Visibility.Hidden;

        /// <summary>
        /// Starts Hidden, which in WPF keeps the block's layout space. NavigateLoaded and
        /// ChoixRegimeFiscal then switch it between Visible and Collapsed.
        /// </summary>
        public System.Windows.Visibility VisibilityRegimeFiscalE2
        {
            get
            {
                return this._visibilityRegimeFiscalE2;
            }

            set
            {
                if (this._visibilityRegimeFiscalE2 == value)
                {
                    return;
                }

                this._visibilityRegimeFiscalE2 = value;
                this.RaisePropertyChanged(VisibilityRegimeFiscalE2PropertyName);
            }
        }

        /// <summary>
        /// ViewModel liée à l'e2-2 du statut rémunération.
        /// </summary>
        /// <param name="dataService"></param>
        /// <param name="webDataService"></param>
        /// <param name="notificationService"></param>
        /// <param name="dataWebApiService"></param>
        /// <param name="dialogService"></param>
        public StatutRemRemuDirViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService, IDialogService dialogService) : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            // The base receives every service except the dialog service, which this screen uses
            // only for its incomplete-input message.
            this.dataService = dataService;
            this.NotificationService = notificationService;
            this._dialogService = dialogService;
        }

        /// <summary>
        /// Runs each time the screen is shown. It dims the main window and shows a busy text while
        /// both question sets load, then computes labels, lists and visibility, applies the
        /// comparison limits, and restores the window. The base load, the first validity check and
        /// the question subscriptions come last. The method is async void, so its caller does not
        /// wait for it; the busy flag is what covers the load.
        /// </summary>
        public override async void NavigateLoaded()
        {
            /* Questions */
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TextIsBusy = "Chargement des questions...";
            IsBusy = true;
            // The old sets are emptied before reloading. GetQuestionsBySituation then replaces the
            // dictionary with a new instance.
            QuestionsBySituation.Clear();
            await GetQuestionsBySituation();

            /* Réponses */
            AddIntituleCompletRegimeFiscal();
            // These two lookups and the fiscal phrase before them dereference the current
            // situation's chosen legal form and fiscal regime without checks, so both must be set
            // before the screen opens.
            GetAvantagesStatutActuel();
            GetInconvenientsStatutActuel();
            /* Logique d'affichage */
            VisibilityTextSELAS_SELAFA = Visibility.Collapsed;

            // A compared form that is already chosen keeps the compared section open. This branch
            // reads the compared question set, which exists only in comparison mode.
            if (Item.SituationComparee.FormeJuridiqueChoisie != null)
            {
                // When both sides are TNS, the compared question keyed 146 is locked. It must be a
                // QuestionCombobox for the cast to succeed.
                if (Item.SituationComparee.StatutSocialChoisi == StatutSocial.TNS && Item.SituationActuelle.StatutSocialChoisi == StatutSocial.TNS)
                {
                    ((QuestionCombobox)(QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[146])).IsEnabled = false;
                }

                VisibilityRegimeFiscalE2 = System.Windows.Visibility.Visible;
                // If manual SC1 entry was open, entry mode is closed but the typed amounts are
                // kept. Otherwise the three SC1 amounts are reset through their setters.
                if (VisibilityBoutonAnnulerSC1 == Visibility.Visible)
                {
                    VisibilityBoutonAnnulerSC1 = Visibility.Collapsed;
                    VisibilitySaisieLabel = Visibility.Collapsed;
                    VisibilityBoutonModiferSC1 = Visibility.Visible;
                }
                else
                {
                    MontantSaisiSC1Q625 = string.Empty;
                    MontantSaisiSC1Q632 = string.Empty;
                    MontantSaisiSC1Q1995 = string.Empty;
                }
            }
            else
            {
                // With no compared form, the fiscal regime block is collapsed and manual entry is
                // cancelled, which also clears the SC1 amounts.
                VisibilityRegimeFiscalE2 = System.Windows.Visibility.Collapsed;
                AnnulerRemCommand.Execute(ETypesSituation.COMPAREE);
            }

            // The choice limits need the compared question set, which exists only when
            // EstAvecComparaison is true.
            if (Item.EstAvecComparaison.Value)
            {
                LimiterComparaisonsPossibles();
            }

            IsBusy = false;
            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

            base.NavigateLoaded();
            // The first validity check runs after the base load, and the subscriptions below are
            // added only afterwards. As a result, the answers filled in while loading do not reach
            // Question_PropertyChanged.
            EstFormulaireValide = await CheckIsValidQuestionsBySituation();

            foreach (var model in QuestionsBySituation.Values)
            {
                foreach (var question in model.AllQuestionsBase)
                {
                    // Every question of both sets reports any property change to
                    // Question_PropertyChanged, which reruns the full validity check.
                    question.PropertyChanged += Question_PropertyChanged;
                }
            }
        }

        /// <summary>
        /// Any property change of any question reruns CheckIsValidQuestionsBySituation. Each run
        /// awaits on its own, so when changes come quickly, the run that finishes last decides
        /// EstFormulaireValide.
        /// </summary>
        private async void Question_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            EstFormulaireValide = await CheckIsValidQuestionsBySituation();
        }

        /// <summary>
        /// Méthode qui va récupérer, à partir de la BD, tous les avantages de la forme juridique actuelle.
        /// </summary>
        private void GetInconvenientsStatutActuel()
        {
            // Fetches the specificities of the current legal form by its Id and keeps those whose
            // linked specificity has type EType.Avantage, storing them in
            // ListeAvantagesStatutActuel. Every row needs IdSpecificiteNavigation loaded for the
            // filter to read its type.
            ListeAvantagesStatutActuel = dataService.GetSpecificiteParFormeJuridiques(Item.SituationActuelle.FormeJuridiqueChoisie.Id)
                .Where(spe => spe.IdSpecificiteNavigation.Type == EType.Avantage)
                .ToList();
        }

        /// <summary>
        /// Méthode qui va récupérer, à partir de la BD, tous les inconvénients de la forme juridique actuelle.
        /// </summary>
        private void GetAvantagesStatutActuel()
        {
            // Same query on the current form, keeping the EType.Inconvenient rows and storing them
            // in ListeInconvenientsStatutActuel.
            ListeInconvenientsStatutActuel = dataService.GetSpecificiteParFormeJuridiques(Item.SituationActuelle.FormeJuridiqueChoisie.Id)
                .Where(spe => spe.IdSpecificiteNavigation.Type == EType.Inconvenient)
                .ToList();
        }

        private void AddIntituleCompletRegimeFiscal()
        {
            // The label is compared exactly with "IS". Any other label, including another letter
            // case, gives the income-tax phrase.
            if (Item.SituationActuelle.RegimeFiscalChoisi.Libelle == "IS")
            {
                StringRegimeFiscal = "l'impôt sur les sociétés";
            }
            else
            {
                StringRegimeFiscal = "l'impôt sur le revenu";
            }
        }

        /// <summary>
        /// Méthode métier qui permet de limiter le choix de la forme juridique compare en fonction de la forme juridique actuelle du client
        /// </summary>
        private void LimiterComparaisonsPossibles()
        {
            // Each entry maps a current form's acronym to two lists of positions. Item1 indexes
            // the compared legal-form choices of question 36, and Item2 indexes the compared
            // fiscal-regime choices of question 1429. These are positions in the lists, not choice
            // ids, so they depend on the order in which those choices are built.
            Dictionary<string, Tuple<List<int>, List<int>>> Comparaison = new Dictionary<string, Tuple<List<int>, List<int>>>();

            // Actuelle SARL
            Comparaison.Add("SARL", new Tuple<List<int>, List<int>>(new List<int>() { 2, 3, 4, 5, 6, 9 }, new List<int>() { 0 }));

            // Actuelle SELARL
            Comparaison.Add("SELARL", new Tuple<List<int>, List<int>>(
                new List<int>() { 2, 3, 4, 5, 6, 9 },
                new List<int>() { 0 }));

            // Actuelle SA
            Comparaison.Add("SA", new Tuple<List<int>, List<int>>(new List<int>() { 0, 1, 2, 3, 4, 9 }, new List<int>() { 0 }));

            // Actuelle SAS
            Comparaison.Add("SAS", new Tuple<List<int>, List<int>>(new List<int>() { 0, 1, 2 }, new List<int>()));

            // Actuelle SASU
            Comparaison.Add("SASU", new Tuple<List<int>, List<int>>(new List<int>() { 0, 1, 2, 5, 6, 7, 8 }, new List<int>()));

            // Actuelle SELAFA
            Comparaison.Add("SELAFA", new Tuple<List<int>, List<int>>(
                new List<int>() { 0, 1, 2, 3, 4, 7, 8, 9 },
                new List<int>() { 0 }));

            // Actuelle SELAS
            Comparaison.Add("SELAS", new Tuple<List<int>, List<int>>(
                new List<int>() { 0, 1, 2, 3, 4, 7, 8, 9 },
                new List<int>() { 0 }));

            // Actuelle EURL 
            Comparaison.Add("EURL", new Tuple<List<int>, List<int>>(new List<int>() { 0, 1, 3, 4, 5, 6, 7, 8, 9 },
                new List<int>() { 0 }));

            // Actuelle SELARLU
            Comparaison.Add("SELARLU", new Tuple<List<int>, List<int>>(new List<int>() { 0, 1, 3, 4, 5, 6, 7, 8, 9 },
                new List<int>() { 0 }));

            // Actuelle EI
            Comparaison.Add("EI", new Tuple<List<int>, List<int>>(new List<int>() { 0, 1, 5, 6, 7, 8 }, new List<int>()));


            // The acronym is the key into the table. An acronym absent from it skips the table
            // step but still goes through the EI and IS rule below.
            var StatutActuel = this.Item.SituationActuelle.FormeJuridiqueChoisie.Acronyme;

            // Both choice collections are cast to List<Choice> so they can be indexed by position,
            // and the casts fail if the questions hold another collection type. Both questions are
            // read from the compared set.
            List<Choice> ChoicesComparee = (List<Choice>)((QuestionOptions)this.QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[36]).Choices;
            List<Choice> ChoicesRegimeFiscalComparee = (List<Choice>)((QuestionOptions)this.QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[1429]).Choices;

            Tuple<List<int>, List<int>> ComparaisonPossible;
            // On effectue la requête si le statut actuel est bien dans notre dico de choix.
            if (Comparaison.TryGetValue(StatutActuel, out ComparaisonPossible))
            {
                // Désactive les choix de formes juridiques compare en fonction du status actuel du client.
                foreach (var Comparee in ComparaisonPossible.Item1)
                {
                    // For a current SAS, positions 0, 1 and 2 of the form choices are disabled.
                    // Its Item2 is empty, so the table disables no fiscal regime choice, and the
                    // rule below then disables fiscal position 1 because SAS is not EI. A position
                    // past the end of a list throws. Nothing in this method enables a choice
                    // again.
                    ChoicesComparee[Comparee].IsEnabledChoice = false;
                }
                // Désactive les choix de régime fiscal compare en fonction du status actuel du client.
                foreach (var Comparee in ComparaisonPossible.Item2)
                {
                    ChoicesRegimeFiscalComparee[Comparee].IsEnabledChoice = false;
                }
            }

            // A current EI taxed at IS gets extra limits: fiscal position 0 is disabled and, when
            // an affiliation regime is known, one more form position is disabled. Example: EI at
            // IS whose affiliation label contains "SSI" ends with form positions 0, 1, 4, 5, 6, 7
            // and 8 disabled, which leaves 2, 3 and 9 among positions 0 to 9. Any other current
            // form disables fiscal position 1 instead.
            if (this.Item.SituationActuelle.FormeJuridiqueChoisie.Acronyme == "EI" && this.Item.SituationActuelle.RegimeFiscalChoisi.Libelle == "IS")
            {
                ChoicesRegimeFiscalComparee[0].IsEnabledChoice = false;
                if (this.Item.SituationActuelle.RegimeAffiliationTNS != null)
                {
                    /* SSI */
                    if (this.Item.SituationActuelle.RegimeAffiliationTNSLibelle.Contains("SSI"))
                    { 
                        // The two label tests are complements, so exactly one of form positions 4
                        // and 3 is disabled.
                        ChoicesComparee[4].IsEnabledChoice = false;
                    }
                    /* CIPAV */
                    if (!this.Item.SituationActuelle.RegimeAffiliationTNSLibelle.Contains("SSI"))
                    {
                        ChoicesComparee[3].IsEnabledChoice = false;
                    }
                }
            }
            else
            {
                ChoicesRegimeFiscalComparee[1].IsEnabledChoice = false;
            }
        }

        /// <summary>
        /// Walks dictionary.Keys with the default equality comparer and returns the zero-based
        /// position of keyToFind, or -1 when it is absent. Example: with keys enumerated as A, B,
        /// C, searching for C returns 2. The position follows the dictionary's enumeration order,
        /// which Dictionary does not promise to keep stable.
        /// </summary>
        public int GetIndexOfKey<TKey, TValue>(Dictionary<TKey, TValue> dictionary, TKey keyToFind)
        {

            int index = 0;
            foreach (TKey key in dictionary.Keys)
            {
                if (EqualityComparer<TKey>.Default.Equals(key, keyToFind))
                {
                    return index;
                }
                index++;
            }
            return -1;
        }


        /// <summary>
        /// Va initialiser le dictionnaire des questions par situations.
        /// </summary>
        /// <returns></returns>
        private async Task GetQuestionsBySituation()
        {
            // The sets are built into a local dictionary, and QuestionsBySituation is assigned
            // once at the end, so observers see a single replacement with both sets already in
            // place.
            var questionsBySituation = new Dictionary<ETypesSituation, ModelEcran2RemuDir>();

            // FillModelSituationData fills the inherited LesQuestionsGroup and reads it straight
            // away, so the two situations are loaded one after the other, each awaited before the
            // next starts.
            var AllQuestionsActuelleModel = await FillModelSituationData(Item.SituationActuelle, "StatutREM_RemuDir_SituationActuelle", ETypesSituation.ACTUELLE);

            questionsBySituation.Add(ETypesSituation.ACTUELLE, AllQuestionsActuelleModel);

            if (Item.EstAvecComparaison.Value)
            {

                // A compared situation with no answers in its current hypothesis is replaced by a
                // blank Situation whose hypothesis is tagged SituationCompareeNew. The replacement
                // object carries only that hypothesis.
                if (Item.SituationComparee.HypotheseEnCours.Reponses.Count == 0)
                {
                    Item.SituationComparee = new Situation() { HypotheseEnCours = new Hypothese() { TypeSituation = ETypesSituation.COMPAREE } };
                }

                var allQuestionCompare = await FillModelSituationData(Item.SituationComparee, "StatutREM_RemuDir_SituationComparee", ETypesSituation.COMPAREE);
                questionsBySituation.Add(ETypesSituation.COMPAREE, allQuestionCompare);

                // After loading, LesQuestions points at the compared set. Without a comparison, it
                // keeps whatever it held before.
                LesQuestions = allQuestionCompare.AllQuestionsBase;
            }

            QuestionsBySituation = questionsBySituation;
        }
        /// <summary>
        /// Central dispatcher for changes raised by the ModelEcran2RemuDir models; a sender of any
        /// other type is ignored. It switches on the QuestionId of the model's QuestionBaseChanged,
        /// saves or rebuilds the affected answers, then recomputes display conditions for
        /// structural questions and asks the Suivant command to requery. As an async void handler,
        /// overlapping changes can interleave at each await.
        /// </summary>
        private async void QuestionSituation_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var model = sender as ModelEcran2RemuDir;

            if (model != null)
            {
                if (model.QuestionBaseChanged != null || e.PropertyName == "QuestionBaseChanged")
                {
                    // This variable holds the compared set, or null when the study has no
                    // comparison. It is passed as the target whenever an amount changed on the
                    // current side has to be carried over.
                    ModelEcran2RemuDir QsSituationActuelle = null;
                    if (QuestionsBySituation.ContainsKey(ETypesSituation.COMPAREE))
                    {
                        QsSituationActuelle = QuestionsBySituation[ETypesSituation.COMPAREE];
                    }
                    
                    switch (model.QuestionBaseChanged.QuestionId)
                    {
                        // A new compared legal form restarts the compared side: the TNS
                        // affiliation control is emptied, a stored compared hypothesis is deleted,
                        // and a new hypothesis replaces it, which drops every compared answer
                        // saved so far.
                        case QuestionId.FormeJuridiqueCompare:
                            var idFormeJuridique = ((QuestionOptions)model.QuestionBaseChanged).SelectedChoice.IdChoice;

                            var selectedFormJuridique = _dataService.GetFormeJuridiqueById(idFormeJuridique);

                            // Reinitialiser le choix du régime d'affiliation TNS
                            var questionRegimeTns = (QuestionCombobox)QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[QuestionId.RegimeAffiliationTns];
                            if (questionRegimeTns != null)
                            {
                                // Both the selected choice and Result are cleared, so the
                                // affiliation picked for the previous form does not stay shown for
                                // the new one.
                                questionRegimeTns.SelectedChoice = new Choice();
                                questionRegimeTns.Result = null;
                            }

                            // An Id other than 0 marks a hypothesis that was already stored, so it
                            // is deleted through the data service before being replaced.
                            if (Item.SituationComparee.HypotheseEnCours.Id != 0)
                            {
                                _dataService.SupprimerHypothese(Item.SituationComparee.HypotheseEnCours);
                            }

                            Item.SituationComparee.HypotheseEnCours = new Hypothese() { TypeSituation = ETypesSituation.COMPAREE };
                            Item.SituationComparee.FormeJuridiqueChoisie = selectedFormJuridique;
                            

                            // Indique si on souhaite ajouter les deux premiers textes (le blabla)
                            if (selectedFormJuridique.Id == 10 || selectedFormJuridique.Id == 9)
                            {
                                // The three visibility flags follow fixed form ids: ids 9 and 10
                                // show the SELAS and SELAFA text, id 0 hides the separator, and id
                                // 11 hides the EI text. Any other id shows the separator and the
                                // EI text and hides the SELAS and SELAFA text.
                                this.VisibilityTextSELAS_SELAFA = Visibility.Visible;
                            }
                            else
                            {
                                this.VisibilityTextSELAS_SELAFA = Visibility.Collapsed;
                            }

                            if (selectedFormJuridique.Id == 0)
                            {
                                this.VisibilitySeparator = Visibility.Collapsed;
                            }
                            else
                            {
                                this.VisibilitySeparator = Visibility.Visible;
                            }

                            if (selectedFormJuridique.Id == 11)
                            {
                                this.VisibilityTextEI = Visibility.Collapsed;
                            }
                            else
                            {
                                this.VisibilityTextEI = Visibility.Visible;
                            }

                            // The FormeJuridiqueCompare answer stores a list id of the compared
                            // form. For form 11, the entry is picked against the current side: a
                            // current entry of 16 stores "17", and anything else stores "16"; both
                            // entries must exist, or the null result throws. Other forms store
                            // their first entry, so their list must not be empty.
                            // ChoixRegimeFiscal may overwrite this answer right after.
                            if (Item.SituationComparee.FormeJuridiqueChoisie.Id == 11)
                            {
                                if (Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeFormeJuridique == 16)
                                {
                                    var reponse = Item.SituationComparee.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists.Where(p => p.IdDansLaListeFormeJuridique == 17).FirstOrDefault();
                                    StatutRemHelper.SaveReponseInSituation(QuestionId.FormeJuridiqueCompare, reponse.IdDansLaListeFormeJuridique.ToString(), Item.SituationComparee);
                                }
                                else
                                {
                                    var reponse = Item.SituationComparee.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists.Where(p => p.IdDansLaListeFormeJuridique == 16).FirstOrDefault();
                                    StatutRemHelper.SaveReponseInSituation(QuestionId.FormeJuridiqueCompare, reponse.IdDansLaListeFormeJuridique.ToString(), Item.SituationComparee);
                                }
                            }
                            else
                            {
                                var reponse = Item.SituationComparee.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists
                                    .FirstOrDefault().IdDansLaListeFormeJuridique;
                                StatutRemHelper.SaveReponseInSituation(QuestionId.FormeJuridiqueCompare, reponse.ToString(), Item.SituationComparee);
                            }

                            // Order matters here. ChoixRegimeFiscal settles the compared fiscal
                            // regime and may mark the social status NonTrouve. The share
                            // percentage is then carried over, the parts display is refreshed for
                            // the new form, and the TNS affiliation is carried last, once both
                            // social statuses are known.
                            ChoixRegimeFiscal();
                            GererReportParts();
                            StatutRemHelper.AffichagePart(QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase, Item.SituationComparee);
                            StatutRemHelper.StyleControleAffichagePart(LesQuestions, Item.SituationComparee);
                            await RepportRegimeDeRetraite();
                            break;

                        // A fiscal regime picked on the compared side is applied only under the
                        // conditions tested below. If no choice is selected, the case just breaks
                        // and the shared refresh after the switch still runs.
                        case QuestionId.RegimeFiscalCompare:
                            var questionRegimeFiscal = (QuestionOptions)(QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[QuestionId.RegimeFiscalCompare]);
                            if (questionRegimeFiscal.SelectedChoice != null)
                            {
                                var idChoixRegimeFiscale = questionRegimeFiscal.SelectedChoice.IdChoice;

                                // The IsMouseOver test limits this branch to selections made while
                                // the pointer is on the control, and id 0 is excluded. When any
                                // condition fails, the handler returns at once, which also skips
                                // the display recalculation and the Suivant refresh at the end.
                                if (questionRegimeFiscal.IsMouseOver && idChoixRegimeFiscale != 0 && Item.SituationActuelle.FormeJuridiqueChoisie != null)
                                {
                                    // The chosen regime id is passed to ChoixRegimeFiscal, which
                                    // then uses it instead of inferring the regime from the
                                    // current side.
                                    ChoixRegimeFiscal(idChoixRegimeFiscale);
                                    StatutRemHelper.AffichagePart(QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase, Item.SituationComparee);
                                    StatutRemHelper.StyleControleAffichagePart(LesQuestions, Item.SituationComparee);
                                    await RepportRegimeDeRetraite();
                                }
                                else
                                {
                                    return;
                                }
                            }

                            break;

                        // Saves the selected affiliation id as a compared answer and stores the
                        // matching list entry in SituationComparee.RegimeAffiliationTNS. It then
                        // calls TraiterSituationRevenuTNS with the current set as source and the
                        // changed model as target.
                        case QuestionId.RegimeAffiliationTns:
                            var questionSituationRegimeAffiliation = (QuestionCombobox)model.QuestionBaseChanged;
                            if (questionSituationRegimeAffiliation.SelectedChoice != null)
                            {
                                var affiliationTns = questionSituationRegimeAffiliation.SelectedChoice.IdChoice;

                                StatutRemHelper.SaveReponseInSituation(QuestionId.RegimeAffiliationTns, affiliationTns.ToString(), Item.SituationComparee);
                                // The entry is fetched by the list id 4 and the selected choice
                                // id, exactly as passed.
                                Item.SituationComparee.RegimeAffiliationTNS = _dataService.GetTypeReponseListeByIdListeAndIdDansLaListe(4, affiliationTns);
                                await TraiterSituationRevenuTNS(QuestionsBySituation[ETypesSituation.ACTUELLE], model);
                            }

                            break;

                        // A gross amount changed on the current side is carried to the compared
                        // set. On the compared side it is only saved, with that side's competing
                        // amounts cleared; passing null keeps anything from flowing back.
                        case QuestionId.MontantRemunerationBrutSc1Q625:
                            switch (model.TypesSituation)
                            {
                                case ETypesSituation.ACTUELLE:
                                    await TraiterSituationRevenu(model, QsSituationActuelle);
                                    break;
                                case ETypesSituation.COMPAREE:                                 
                                    await TraiterSituationRevenu(model, null);
                                    break;
                            }
                           break;

                        // Net, gross and dividends are kept exclusive within a situation, so
                        // saving the net amount removes the other two. Only a change on the
                        // current side is passed on, and TraiterSituationRevenuTNS acts only when
                        // the current side is Assimile and the compared side is TNS.
                        case QuestionId.MontantRemunerationNetSc1Q632:
                            StatutRemHelper.SaveReponseInSituation(model.QuestionBaseChanged.QuestionId, model.QuestionBaseChanged.Result, model.SituationEnCours);
                            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationBrutSc1Q625, model.SituationEnCours);
                            StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, model.SituationEnCours);
                            if (model.TypesSituation == ETypesSituation.ACTUELLE)
                            {
                                await TraiterSituationRevenuTNS(model, QsSituationActuelle);
                            }

                            break;

                        // Only a change on the current side triggers the SELARL flow; a Q1995
                        // change on the compared side is not handled by this case.
                        case QuestionId.MontantRemunerationBrutSc1Q1995:
                            if (model.TypesSituation == ETypesSituation.ACTUELLE)
                            {
                                await TraiterSituationRevenuSELARL(model, QsSituationActuelle);
                            }

                            break;

                        // Dividends follow the same split as the gross amount: the current side
                        // passes the amount to the compared set, and the compared side only saves
                        // it and clears its own competing amounts.
                        case QuestionId.MontantDividendesBrutTns:
                            switch (model.TypesSituation)
                            {
                                case ETypesSituation.ACTUELLE:
                                    await TraiterSituationMontantPrelevementExploitant(model, QsSituationActuelle);
                                    break;
                                case ETypesSituation.COMPAREE:
                                    await TraiterSituationMontantPrelevementExploitant(model, null);
                                    break;
                            }

                            break;

                        // Changing a shares answer locks one amount on this model when the social
                        // statuses differ. Q625 is locked when the current side is Assimile and
                        // this model's situation is TNS; Q632 is locked in the reverse case. Equal
                        // statuses lock nothing, and no lock is lifted here. Both amount questions
                        // must exist in this model for the casts.
                        case QuestionId.PartsSocialesDetenuesParChef:
                        case QuestionId.PartSalarieDansCapital:
                            QuestionTextBoxSRem questionBaseSc1Q625 = (QuestionTextBoxSRem)(model.DicoQuestions[QuestionId.MontantRemunerationBrutSc1Q625]);
                            QuestionTextBoxSRem questionBaseSc1Q632 = (QuestionTextBoxSRem)(model.DicoQuestions[QuestionId.MontantRemunerationNetSc1Q632]);

                            if (Item.SituationActuelle.StatutSocialChoisi == StatutSocial.Salarie
                                && model.SituationEnCours.StatutSocialChoisi == StatutSocial.TNS)
                            {
                                questionBaseSc1Q625.EstModifiable = false;
                            }
                            else
                            {
                                if (Item.SituationActuelle.StatutSocialChoisi == StatutSocial.TNS
                                    && model.SituationEnCours.StatutSocialChoisi == StatutSocial.Salarie)
                                {
                                    questionBaseSc1Q632.EstModifiable = false;
                                }
                            }
                            // The parts display is refreshed for the compared side, when the study
                            // has one, even when the shares answer changed on the current side.
                            if (QsSituationActuelle != null)
                            {
                                StatutRemHelper.AffichagePart(QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase, Item.SituationComparee);
                                StatutRemHelper.StyleControleAffichagePart(LesQuestions, Item.SituationComparee);
                            }
                            break;
                        case QuestionId.FormeJuridiqueCompareRIS:
                            StatutRemHelper.AffichagePart(QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase, Item.SituationComparee);
                            StatutRemHelper.StyleControleAffichagePart(LesQuestions, Item.SituationComparee);
                            break;

                        default:
                            break;
                    }

                    // Once the current side has a form and fiscal regime entry, the six structural
                    // questions listed trigger a recalculation of display conditions for both
                    // hypotheses. LesQuestions is set to each set just before the call for that
                    // set's hypothesis, and it ends on the compared set when the study has one.
                    if ((Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal != null))
                    {
                        if (model.QuestionBaseChanged.QuestionId == QuestionId.FormeJuridiqueCompare
                            || model.QuestionBaseChanged.QuestionId == QuestionId.RegimeFiscalCompare
                            || model.QuestionBaseChanged.QuestionId == QuestionId.RegimeAffiliationTns
                            || model.QuestionBaseChanged.QuestionId == QuestionId.PartsSocialesDetenuesParChef
                            || model.QuestionBaseChanged.QuestionId == QuestionId.FormeJuridiqueCompareRIS
                            || model.QuestionBaseChanged.QuestionId == QuestionId.PartSalarieDansCapital)
                        {
                            this.LesQuestions = QuestionsBySituation[ETypesSituation.ACTUELLE].AllQuestionsBase;
                            await CalculerConditionsAffichageStatutRem(Item.SituationActuelle.HypotheseEnCours);
                            if (QsSituationActuelle != null)
                            {
                                this.LesQuestions = QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase;
                                await CalculerConditionsAffichageStatutRem(Item.SituationComparee.HypotheseEnCours);
                            }
                        }
                    }
                    // The Suivant command is asked to requery, so bound buttons refresh their
                    // enabled state after every handled change.
                    this.ButtonSuivantCommand.CanExecute(null);
                    this.ButtonSuivantCommand.RaiseCanExecuteChanged();
                }
            }
        }

        #region Méthodes de mise à jour des saisies
        /// <summary>
        /// Méthode de mise à jour de la saisie SELAS / SELAFA 1.
        /// </summary>
        private void MAJMontantSaisiSC1Q632()
        {
            // Saves the typed text as the compared situation's MontantRemunerationNetSc1Q632
            // answer only when it converts to a non-zero number. A zero amount leaves the answer
            // saved earlier in place.
            if (ConversionHelper.ConvertStringToDouble(MontantSaisiSC1Q632) != 0)
            {
                StatutRemHelper.SaveReponseInSituation(QuestionId.MontantRemunerationNetSc1Q632, MontantSaisiSC1Q632, QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
            }
        }
        /// <summary>
        /// Méthode de mise à jour de la saisie SELAS / SELAFA 2.
        /// </summary>
        private void MAJMontantSaisiSC1Q625()
        {
            // Same rule for the gross amount, stored under MontantRemunerationBrutSc1Q625 in the
            // compared situation.
            if (ConversionHelper.ConvertStringToDouble(MontantSaisiSC1Q625) != 0)
            {
                StatutRemHelper.SaveReponseInSituation(QuestionId.MontantRemunerationBrutSc1Q625, MontantSaisiSC1Q625, QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
            }
        }
        /// <summary>
        /// Méthode de mise à jour de la saisie SELAS / SELAFA 3.
        /// </summary>
        private void MAJMontantSaisiSC1Q1995()
        {
            // Same rule again, stored under MontantRemunerationBrutSc1Q1995 in the compared
            // situation.
            if (ConversionHelper.ConvertStringToDouble(MontantSaisiSC1Q1995) != 0)
            {
                StatutRemHelper.SaveReponseInSituation(QuestionId.MontantRemunerationBrutSc1Q1995, MontantSaisiSC1Q1995, QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
            }
        }
        #endregion

        /// <summary>
        /// Permet de conserver des valeurs liées aux statut de la première hypothèse pour les reporter dans le second formulaire.
        /// </summary>
        private void GererReportParts()
        {
            // Copies the current side's share percentage onto the matching question of the
            // compared form. Which answer is read depends on the current form's group, and which
            // question is written depends on the compared form's group. Example: a current SARL
            // with PartSalarieDansCapital at 60 gives a compared SAS a
            // PartsSocialesDetenuesParChef of 60.
            ReponseHypothese reponseConservee = null;

            // Both acronyms must be names of EFORME_JURIDIQUE, or Enum.Parse throws. An acronym
            // outside the two groups below carries nothing over.
            var FormeJuridiqueActuel = (EFORME_JURIDIQUE)Enum.Parse(typeof(EFORME_JURIDIQUE), Item.SituationActuelle.FormeJuridiqueChoisie.Acronyme);
            var FormeJuridiqueCompare = (EFORME_JURIDIQUE)Enum.Parse(typeof(EFORME_JURIDIQUE), Item.SituationComparee.FormeJuridiqueChoisie.Acronyme);

            switch (FormeJuridiqueActuel)
            {
                // Reponses may be null, which ?. handles. When no matching answer exists,
                // reponseConservee stays null and nothing is copied.
                case EFORME_JURIDIQUE.EURL:
                case EFORME_JURIDIQUE.SELARLU:
                case EFORME_JURIDIQUE.SARL:
                case EFORME_JURIDIQUE.SELARL:
                    // On va récupérer la pourcentage de parts entreprise.
                    reponseConservee = Item.SituationActuelle.HypotheseEnCours.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == QuestionId.PartSalarieDansCapital);
                    break;
                case EFORME_JURIDIQUE.SELAFA:
                case EFORME_JURIDIQUE.SELAS:
                case EFORME_JURIDIQUE.SA:
                case EFORME_JURIDIQUE.SAS:
                case EFORME_JURIDIQUE.SASU:
                    // On va récupérer la pourcentage de parts dirigeant.
                    reponseConservee = Item.SituationActuelle.HypotheseEnCours.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == QuestionId.PartsSocialesDetenuesParChef);
                    break;
            }


            // The value is copied as stored, with no conversion between the two share questions.
            if (reponseConservee != null)
            {
                switch (FormeJuridiqueCompare)
                {
                    case EFORME_JURIDIQUE.EURL:
                    case EFORME_JURIDIQUE.SELARLU:
                    case EFORME_JURIDIQUE.SARL:
                    case EFORME_JURIDIQUE.SELARL:
                        // The target question must exist in the compared set, or FirstOrDefault
                        // returns null and the assignment throws. The value is written into the
                        // control's Result.
                        QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase
                            .FirstOrDefault(q => q.QuestionId == QuestionId.PartSalarieDansCapital).Result =
                            reponseConservee.Valeur;
                        break;
                    case EFORME_JURIDIQUE.SAS:
                    case EFORME_JURIDIQUE.SELAFA:
                    case EFORME_JURIDIQUE.SELAS:
                    case EFORME_JURIDIQUE.SA:
                    case EFORME_JURIDIQUE.SASU:
                        QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase
                            .FirstOrDefault(q => q.QuestionId == QuestionId.PartsSocialesDetenuesParChef).Result =
                            reponseConservee.Valeur;
                        break;
                }
            }

        }

        /// <summary>
        /// Va effectuer le report de réponse pour le second formulaire relatif au choix du régime d'affiliation TNS.
        /// </summary>
        /// <returns></returns>
        private async Task RepportRegimeDeRetraite()
        {
            // Runs only when both sides are TNS. The compared affiliation control is set to the
            // current affiliation, locked, copied into SituationComparee and saved as its answer,
            // so the compared side keeps the same regime. The current RegimeAffiliationTNS must be
            // set. If no choice matches its IdDansLaListe, the selection becomes null.
            if (Item.SituationComparee.StatutSocialChoisi == StatutSocial.TNS && Item.SituationActuelle.StatutSocialChoisi == StatutSocial.TNS)
            {

                var questionCompareeRegimeRetraite = (QuestionCombobox)QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[QuestionId.RegimeAffiliationTns];
                questionCompareeRegimeRetraite.SelectedChoice = questionCompareeRegimeRetraite
                                     .Choices
                                     .Cast<Choice>()
                                     .FirstOrDefault(choice => choice.IdChoice == (int)Item.SituationActuelle.RegimeAffiliationTNS.IdDansLaListe);

                questionCompareeRegimeRetraite.IsEnabled = false;
                Item.SituationComparee.RegimeAffiliationTNS = Item.SituationActuelle.RegimeAffiliationTNS;
                StatutRemHelper.SaveReponseInSituation(QuestionId.RegimeAffiliationTns, Item.SituationActuelle.RegimeAffiliationTNS.IdDansLaListe.ToString(), Item.SituationComparee);

                // The TNS rebuild is then called with the current set as source and the compared
                // set as target.
                await TraiterSituationRevenuTNS(QuestionsBySituation[ETypesSituation.ACTUELLE], QuestionsBySituation[ETypesSituation.COMPAREE]);
            }
        }

        /// <summary>
        /// Va mettre à jour le régime fiscal en fonction du choix fait pour la forme juridique.
        /// </summary>
        /// <param name="idChoixRegimeFiscale"></param>
        public void ChoixRegimeFiscal(int idChoixRegimeFiscale = 0)
        {
            // Always shows the fiscal regime block, clears every choice's help text and enables
            // every choice. This also undoes any limits that LimiterComparaisonsPossibles placed
            // on this question. The method then decides the compared regime from the compared
            // form's FormeJuridiqueTypeReponsesLists.
            VisibilityRegimeFiscalE2 = System.Windows.Visibility.Visible;
            var questionRegimeFiscal = (QuestionOptions)(QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions[QuestionId.RegimeFiscalCompare]);

            /* On réinitialise les choix du régime fiscal en attente de décision de la forme juridique.*/
            questionRegimeFiscal.Choices.Cast<Choice>().ForEach(choice => choice.Aide = null);
            questionRegimeFiscal.SetAllChoicesEnabled();

            /* On va analyser la liste des régimes fiscaux de la forme juridique comparée pour pouvoir conditionner le comportement du contrôle et estimer son régime fiscal comparé. */
            var formJuridiqueAnalysee = Item.SituationComparee.FormeJuridiqueChoisie.FormeJuridiqueTypeReponsesLists;

            // With a single entry, that pairing is taken automatically: its regime choice is
            // selected, and every other choice is disabled with the entry's unavailable-regime
            // help text. First throws if no choice carries the entry's regime id.
            if (formJuridiqueAnalysee.Count == 1) // Forme juridique qui ne dispose que d'un seul choix
            {
                // On va apporter les choix automatique de l'utilisateur.
                Item.SituationComparee.FormeJuridiqueEtRegimeFiscal = formJuridiqueAnalysee.First();
                Item.SituationComparee.FormeJuridiqueTypeReponseList = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                Item.SituationComparee.RegimeFiscalChoisi = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;

                // On retrouve le choice concerné et on le sélectionne.
                questionRegimeFiscal.SelectedChoice = questionRegimeFiscal.Choices
                                       .Cast<Choice>()
                                       .First(choice => choice.IdChoice == Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal);

                // On bloque les ancres des autres selections
                questionRegimeFiscal.Choices
                    .Cast<Choice>()
                    .Where(choice => !(choice.IdChoice == questionRegimeFiscal.SelectedChoice.IdChoice))
                    .ForEach(choice =>
                    {
                        choice.IsEnabledChoice = false;
                        choice.Aide = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.AideRegFiscIndisponible;
                    });
                // On apporte le complément texte.
                Item.SituationComparee.FormeJuridiqueEtFiscalText = Item.SituationComparee.FormeJuridiqueTypeReponseList
                    .Libelle;
            }
            else
            {
                // With several entries and an explicit id, which comes from the regime control
                // handler, the entry with that regime id is used and its choice selected. The
                // other choices stay enabled, so the user can switch again. The id must match an
                // entry of the form's list.
                if (idChoixRegimeFiscale != 0) // Le cas ou le choix du régime fiscal n'est pas le premier de la liste.
                {
                    // On apporte le complément texte.
                    Item.SituationComparee.FormeJuridiqueEtRegimeFiscal =
                        formJuridiqueAnalysee.FirstOrDefault(p => p.IdDansLaListeRegimeFiscal == idChoixRegimeFiscale);
                    Item.SituationComparee.FormeJuridiqueTypeReponseList = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                    Item.SituationComparee.RegimeFiscalChoisi = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;
                    Item.SituationComparee.FormeJuridiqueEtFiscalText = Item.SituationComparee.FormeJuridiqueTypeReponseList.Libelle;

                    // On met à jour le contrôle de régime fiscal.
                    questionRegimeFiscal.SelectedChoice = questionRegimeFiscal.Choices
                                           .Cast<Choice>()
                                           .FirstOrDefault(choice => choice.IdChoice == Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal);
                }
                else
                {
                    // With exactly two entries and no explicit id, the compared regime is the
                    // opposite of the current side's entry. Example: a current entry of 16 picks
                    // the entry with regime id 1, and a current entry of 17 picks regime id 2.
                    // That choice is then selected and the other one is disabled.
                    if (formJuridiqueAnalysee.Count == 2) // décision entre l'option IR/IS - EURL/SELARLU - ou SARL/SELARL
                    {
                        // On utilise les ids concordante pour effectuer une requête.
                        // Dans le cas ou la forme juridique initiale est IR
                        if (Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeFormeJuridique == 16)
                        {
                            Item.SituationComparee.FormeJuridiqueEtRegimeFiscal = formJuridiqueAnalysee.FirstOrDefault(p => p.IdDansLaListeRegimeFiscal == 1); // on veut IS
                            Item.SituationComparee.FormeJuridiqueTypeReponseList = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                            Item.SituationComparee.RegimeFiscalChoisi = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;
                            Item.SituationComparee.FormeJuridiqueEtFiscalText = Item.SituationComparee.FormeJuridiqueTypeReponseList.Libelle;
                        }
                        else
                        {
                            // Dans le cas ou la forme juridique initiale est IS
                            if (Item.SituationActuelle.FormeJuridiqueEtRegimeFiscal.IdDansLaListeFormeJuridique == 17)
                            {
                                Item.SituationComparee.FormeJuridiqueEtRegimeFiscal = formJuridiqueAnalysee.FirstOrDefault(p => p.IdDansLaListeRegimeFiscal == 2); // on veut IR
                                Item.SituationComparee.FormeJuridiqueTypeReponseList = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjFormeJuridiqueTypeReponsesList;
                                Item.SituationComparee.RegimeFiscalChoisi = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.ObjRegimeFiscalTypeReponsesList;
                                Item.SituationComparee.FormeJuridiqueEtFiscalText = Item.SituationComparee.FormeJuridiqueTypeReponseList.Libelle;
                            }
                            else
                            {
                                // Sinon, le texte reprend l'acronyme et le statut social est marqué comme non trouvé.
                                Item.SituationComparee.FormeJuridiqueEtFiscalText = Item.SituationComparee.FormeJuridiqueChoisie.Acronyme;
                                // Any other current entry stops here. No regime is chosen, the
                                // choices stay enabled, and because of the return, no answer is
                                // saved and SituationEnCours is not reassigned.
                                Item.SituationComparee.StatutSocialChoisi = StatutSocial.AUCUN;
                                return;
                            }
                        }

                        // Et on sélectionne le contrôle
                        questionRegimeFiscal.SelectedChoice = questionRegimeFiscal.Choices.
                                                              Cast<Choice>().
                                                              FirstOrDefault(choice =>
                                                                  choice.IdChoice == Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal);

                        // On bloque les ancres des autres selections.
                        questionRegimeFiscal.Choices.
                                             Cast<Choice>().
                                             Where(choice => !(choice.IdChoice == questionRegimeFiscal.SelectedChoice.IdChoice)).
                                             ForEach(choice =>
                                             {
                                                 choice.IsEnabledChoice = false;
                                                 choice.Aide = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.AideRegFiscIndisponible;

                                             });
                    }
                }
            }

            // When a pairing is set, its regime and form list ids are saved as compared answers.
            // The compared model is then pointed at Item.SituationComparee, so later saves through
            // SituationEnCours go into the Situation that Item holds.
            if (Item.SituationComparee.FormeJuridiqueEtRegimeFiscal != null)
            {
                var idRegimeFiscale = Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.IdDansLaListeRegimeFiscal.ToString();
                StatutRemHelper.SaveReponseInSituation(QuestionId.RegimeFiscalCompare, idRegimeFiscale, Item.SituationComparee);
                StatutRemHelper.SaveReponseInSituation(QuestionId.FormeJuridiqueCompare,
                    Item.SituationComparee.FormeJuridiqueEtRegimeFiscal.IdDansLaListeFormeJuridique.ToString(), Item.SituationComparee);
                QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours = Item.SituationComparee;
            }
        }

        /// <summary>
        /// Saves the changed dividends answer in the first model's situation. Once a dividends
        /// answer is present there, the net and gross salaries of that situation are removed. A
        /// null second argument stops after this local step; otherwise the compared side's social
        /// status decides what is rebuilt.
        /// </summary>
        private async Task TraiterSituationMontantPrelevementExploitant(ModelEcran2RemuDir questionSituationActuelle,
            ModelEcran2RemuDir questionSituationComparee)
        {
            StatutRemHelper.SaveReponseInSituation(questionSituationActuelle.QuestionBaseChanged.QuestionId,
                questionSituationActuelle.QuestionBaseChanged.Result,
                questionSituationActuelle.SituationEnCours);
            var montantDividendesBrutHypothese = questionSituationActuelle.SituationEnCours.HypotheseEnCours.Reponses
                .FirstOrDefault(p =>
                    p.CodeQuestion == QuestionId.MontantDividendesBrutTns);
            if (montantDividendesBrutHypothese != null)
            {
                StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationNetSc1Q632, questionSituationActuelle.SituationEnCours);
                StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationBrutSc1Q625, questionSituationActuelle.SituationEnCours);
                if (questionSituationComparee != null && questionSituationComparee.SituationEnCours
                                                             .StatutSocialChoisi == StatutSocial.TNS)
                {
                    StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationNetSc1Q632, questionSituationComparee.SituationEnCours);
                    StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, questionSituationComparee.SituationEnCours);

                    var questionCompareeSc1Q625 = (QuestionTextBoxSRem)questionSituationComparee.DicoQuestions[QuestionId.MontantRemunerationBrutSc1Q625];
                    // Result is written with QuestionSituation_PropertyChanged detached from this
                    // question, so the write itself does not reach that handler; it is attached
                    // again right after. Example: dividends of 45000 show in the compared gross
                    // control as 45 000 € under a French culture.
                    questionCompareeSc1Q625.PropertyChanged -= QuestionSituation_PropertyChanged;
                    questionCompareeSc1Q625.Result =
                        ApplyFormatMonetaire(questionSituationActuelle.QuestionBaseChanged.Result);
                    questionCompareeSc1Q625.PropertyChanged += QuestionSituation_PropertyChanged;

                    // The saved value is the formatted text now in Result, not the raw input.
                    StatutRemHelper.SaveReponseInSituation(questionCompareeSc1Q625.QuestionId,
                        questionCompareeSc1Q625.Result,
                        questionSituationComparee.SituationEnCours);
                }
                // An Assimile compared side gets a salary rebuilt from the current hypothesis
                // instead of a copied amount.
                if (questionSituationComparee != null && questionSituationComparee.SituationEnCours
                                                             .StatutSocialChoisi == StatutSocial.Salarie)
                {
                    await ReconstitutionSalaireEIIR(questionSituationComparee);
                }
            }
        }

        private async Task ReconstitutionSalaireEIIR(ModelEcran2RemuDir questionSituationComparee)
        {
            // The helper computes the amount from the current hypothesis. It is shown formatted in
            // the compared net question but saved as plain ToString text, and the compared gross
            // and dividends answers are removed, so only the net amount remains there.
            var salaireBrutReconstitueEi = await StatutRemHelper.ObtenirSalaireEIIR(Item, dataService, aps,
                Item.SituationActuelle.HypotheseEnCours);

            var questionCompareeSc1Q632 = (QuestionTextBoxSRem)questionSituationComparee.DicoQuestions[
                QuestionId.MontantRemunerationNetSc1Q632];

            questionCompareeSc1Q632.PropertyChanged -= QuestionSituation_PropertyChanged;
            questionCompareeSc1Q632.Result = ApplyFormatMonetaire(salaireBrutReconstitueEi.ToString());
            questionCompareeSc1Q632.PropertyChanged += QuestionSituation_PropertyChanged;


            StatutRemHelper.SaveReponseInSituation(questionCompareeSc1Q632.QuestionId,
                salaireBrutReconstitueEi.ToString(),
                questionSituationComparee.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationBrutSc1Q625, questionSituationComparee.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, questionSituationComparee.SituationEnCours);
        }

        /// <summary>
        /// Saves the gross amount on its own side, removes the net and dividends answers there, and
        /// cancels manual SC1 entry. A null compared set stops after this local step.
        /// </summary>
        private async Task TraiterSituationRevenu(ModelEcran2RemuDir QsSituationActuelle, ModelEcran2RemuDir QsSituationComparee)
        {
            StatutRemHelper.SaveReponseInSituation(QsSituationActuelle.QuestionBaseChanged.QuestionId,
                QsSituationActuelle.QuestionBaseChanged.Result,
                QsSituationActuelle.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationNetSc1Q632, QsSituationActuelle.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, QsSituationActuelle.SituationEnCours);
            AnnulerRemCommand.Execute(ETypesSituation.COMPAREE);
            // A TNS compared side whose form list entry is not 16 receives the same gross text as
            // its Q625 answer. Only the answers are updated, not the compared control. An Assimile
            // compared side gets a rebuilt salary instead, and any other status gets nothing.
            if (QsSituationComparee != null && QsSituationComparee.SituationEnCours.StatutSocialChoisi == StatutSocial.TNS &&
                QsSituationComparee.SituationEnCours.FormeJuridiqueTypeReponseList.IdDansLaListe != 16)
            {
                StatutRemHelper.SaveReponseInSituation(QuestionId.MontantRemunerationBrutSc1Q625,
                    QsSituationActuelle.DicoQuestions[QuestionId.MontantRemunerationBrutSc1Q625].Result,
                    QsSituationComparee.SituationEnCours);
                StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationNetSc1Q632, QsSituationComparee.SituationEnCours);
                StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, QsSituationComparee.SituationEnCours);
            }
            else
            {
                if (QsSituationComparee != null && QsSituationComparee.SituationEnCours.StatutSocialChoisi == StatutSocial.Salarie)
                {
                    await ObtenirSalaireReconstitueEtAffecterSauvegarder(QsSituationActuelle.SituationEnCours, QsSituationComparee);
                }
            }
        }

        /// <summary>
        /// Rebuilds a salary from the current hypothesis, passing sarlMajoritaire to the helper;
        /// only the SELARL path sets it to true. The result is shown formatted in the compared net
        /// question and saved as plain text.
        /// </summary>
        private async Task ObtenirSalaireReconstitueEtAffecterSauvegarder(Situation situationActuelle, ModelEcran2RemuDir questionSituationComparee, bool sarlMajoritaire = false)
        {
            var salaireBrutReconstitue = await StatutRemHelper.ObtenirSalaire(Item, dataService, aps,
                situationActuelle.HypotheseEnCours, sarlMajoritaire);

            var questionCompareeSc1Q632 = (QuestionTextBoxSRem)questionSituationComparee.DicoQuestions[QuestionId.MontantRemunerationNetSc1Q632];

            questionCompareeSc1Q632.PropertyChanged -= QuestionSituation_PropertyChanged;
            questionCompareeSc1Q632.Result = ApplyFormatMonetaire(salaireBrutReconstitue.ToString());
            questionCompareeSc1Q632.PropertyChanged += QuestionSituation_PropertyChanged;

            StatutRemHelper.SaveReponseInSituation(questionCompareeSc1Q632.QuestionId,
                salaireBrutReconstitue.ToString(),
                questionSituationComparee.SituationEnCours);

            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationBrutSc1Q625,
                questionSituationComparee.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, questionSituationComparee.SituationEnCours);
            // After the compared gross and dividends answers are removed, answer 647 is also
            // removed, from the current situation rather than the compared one.
            StatutRemHelper.RemoveReponse(647,
                situationActuelle);
        }

        /// <summary>
        /// Saves the Q1995 amount on the current side and removes the three other amounts there, so
        /// Q1995 alone describes that pay. Manual SC1 entry is cancelled, and an Assimile compared
        /// side gets a salary rebuilt with sarlMajoritaire set; other compared statuses get
        /// nothing.
        /// </summary>
        private async Task TraiterSituationRevenuSELARL(ModelEcran2RemuDir QsSituationActuelle, ModelEcran2RemuDir QsSituationComparee)
        {
            StatutRemHelper.SaveReponseInSituation(QsSituationActuelle.QuestionBaseChanged.QuestionId,
                QsSituationActuelle.QuestionBaseChanged.Result,
                QsSituationActuelle.SituationEnCours);

            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationBrutSc1Q625, QsSituationActuelle.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationNetSc1Q632, QsSituationActuelle.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, QsSituationActuelle.SituationEnCours);
            AnnulerRemCommand.Execute(ETypesSituation.COMPAREE);
            if (QsSituationComparee != null && QsSituationComparee.SituationEnCours.StatutSocialChoisi ==
                                                StatutSocial.Salarie)
            {
                await ObtenirSalaireReconstitueEtAffecterSauvegarder(QsSituationActuelle.SituationEnCours, QsSituationComparee, true);
            }
        }

        /// <summary>
        /// Acts only when an Assimile current side is compared with a TNS side. The current net
        /// amount is saved into the compared answers first, because
        /// ObtenirRevenuTNSReconstitueEtAffecterSauvegarder computes from the compared hypothesis
        /// and then removes that net answer. Any other pair of statuses does nothing.
        /// </summary>
        private async Task TraiterSituationRevenuTNS(ModelEcran2RemuDir QsSituationActuelle, ModelEcran2RemuDir QsSituationComparee)
        {
            if (QsSituationComparee != null && QsSituationComparee.SituationEnCours.StatutSocialChoisi == StatutSocial.TNS && QsSituationActuelle.SituationEnCours.StatutSocialChoisi == StatutSocial.Salarie)
            {
                AnnulerRemCommand.Execute(ETypesSituation.COMPAREE);
                StatutRemHelper.SaveReponseInSituation(QuestionId.MontantRemunerationNetSc1Q632,
                    QsSituationActuelle.DicoQuestions[QuestionId.MontantRemunerationNetSc1Q632].Result,
                    QsSituationComparee.SituationEnCours);

                await ObtenirRevenuTNSReconstitueEtAffecterSauvegarder(QsSituationComparee);
            }
        }

        /// <summary>
        /// The helper computes the TNS amount from the compared hypothesis, which must already hold
        /// the copied net amount.
        /// </summary>
        private async Task ObtenirRevenuTNSReconstitueEtAffecterSauvegarder(ModelEcran2RemuDir questionSituationComparee)
        {
            var revenuTnsPrebleve = await StatutRemHelper.ObtenirRemunerationTNS(Item, dataService, aps,
                questionSituationComparee.SituationEnCours.HypotheseEnCours);

            QuestionTextBoxSRem questionCompareeTnsReconstitue;

            // The rebuilt TNS amount goes to Q1995 when the compared acronym is exactly "SELARL"
            // and to Q625 otherwise. It is shown formatted, saved as plain text, and the compared
            // net and dividends answers are then removed.
            if (questionSituationComparee.SituationEnCours.FormeJuridiqueChoisie.Acronyme == "SELARL")
            {
                questionCompareeTnsReconstitue = (QuestionTextBoxSRem)questionSituationComparee.DicoQuestions[QuestionId.MontantRemunerationBrutSc1Q1995];
            }
            else
            {
                questionCompareeTnsReconstitue = (QuestionTextBoxSRem)questionSituationComparee.DicoQuestions[QuestionId.MontantRemunerationBrutSc1Q625];
            }

            questionCompareeTnsReconstitue.PropertyChanged -= QuestionSituation_PropertyChanged;
            questionCompareeTnsReconstitue.Result = ApplyFormatMonetaire(revenuTnsPrebleve.ToString());
            questionCompareeTnsReconstitue.PropertyChanged += QuestionSituation_PropertyChanged;

            StatutRemHelper.SaveReponseInSituation(questionCompareeTnsReconstitue.QuestionId,
                revenuTnsPrebleve.ToString(),
                questionSituationComparee.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantRemunerationNetSc1Q632,
                questionSituationComparee.SituationEnCours);
            StatutRemHelper.RemoveReponse(QuestionId.MontantDividendesBrutTns, questionSituationComparee.SituationEnCours);
        }

        /// <summary>
        /// Permet de formater la valeur d'un montant.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private string ApplyFormatMonetaire(string value)
        {
            // Null is returned unchanged, and text already ending with € is treated as formatted,
            // so applying the method twice gives the same result. Otherwise all whitespace,
            // including the group spaces of a formatted number, is removed, the text is converted
            // to an int and formatted as currency with no decimals in the current culture.
            // Example: "12 500" becomes 12500, then "12 500 €" under a French culture.
            if (value != null && !value.EndsWith("€"))
            {
                string result = Regex.Replace(value, @"\s+", "");

                return String.Format("{0:C0}", ConversionHelper.ConvertStringToInt(result));
            }

            return value;
        }

        /// <summary>
        /// Méthode de génération du model des questions.
        /// </summary>
        /// <param name="situation"></param>
        /// <param name="codeEcran"></param>
        /// <returns></returns>
        private async Task<ModelEcran2RemuDir> FillModelSituationData(Situation situation, string codeEcran, ETypesSituation typesSituation)
        {
            // Loads the questions of the screen code for this situation into the inherited
            // LesQuestionsGroup. It then flattens every group into a dictionary keyed by
            // QuestionId; a QuestionId repeated across groups makes ToDictionary throw.
            await FillEcranQuestionsDatas(_dataService, codeEcran, situation, ETypeQuestionGroup.Normal);

            var lesQuestions = LesQuestionsGroup.SelectMany(qg => qg.Questions.Cast<QuestionBase>())
                .ToDictionary(x => x.QuestionId, y => y);

            var modelSituation = new ModelEcran2RemuDir()
            {
                TypesSituation = typesSituation,
                SituationEnCours = situation,
                DicoQuestions = lesQuestions
            };

            // Appliquer un formatage des questions de type textbox contenant des questions relatives aux montants monétaires.
            foreach (var questionBase in lesQuestions.Values)
            {
                // Only QuestionTextBoxSRem questions are reformatted, so stored amounts appear as
                // currency when the screen opens.
                if (questionBase is QuestionTextBoxSRem)
                {
                    questionBase.Result = ApplyFormatMonetaire(questionBase.Result);
                }
            }

            // The model's PropertyChanged, not each question's, feeds
            // QuestionSituation_PropertyChanged, which reads the changed question from the model's
            // QuestionBaseChanged.
            modelSituation.PropertyChanged += QuestionSituation_PropertyChanged;

            return modelSituation;
        }
    }
}
