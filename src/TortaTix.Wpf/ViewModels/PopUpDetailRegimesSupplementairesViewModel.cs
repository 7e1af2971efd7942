/*
 * Fills a modal pop-up with up to three extra pension schemes for one hypothesis of a study, each
 * shown as a label and a value bound by the view. Init must run first. It copies the study's
 * answers, loads the question list through the data service and keeps the rubrics of the
 * hypothesis's first result. It then calls GetQuestion for each pair, so the setters raise change
 * notifications. The title visibility is not stored but worked out on every read from the three
 * scheme names, which is why each name setter also announces it. CloseCommand closes the shared
 * modal and records how long that took.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Windows;
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Controls.Base;
using Microsoft.ApplicationInsights;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight.Ioc;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// View model bound to the pop-up; every displayed string starts as the empty string and stays
    /// so until something assigns it.
    /// </summary>
    public class PopUpDetailRegimesSupplementairesViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// Receives the data service that Init later uses to load the question list; nothing else
        /// in this class uses it.
        /// </summary>
        public PopUpDetailRegimesSupplementairesViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }


        #region Variables

        /// <summary>
        /// Copy of the study's answers taken by Init; GetQuestion reads answer values from it and
        /// throws a NullReferenceException if called before Init has set it.
        /// </summary>
        private List<Reponse> ListeReponse;
        /// <summary>
        /// Questions from the data service, searched by code in GetQuestion to find labels.
        /// </summary>
        private List<Question> ListeQuestion;
        /// <summary>
        /// Rubrics of the first result of the selected hypothesis, read only by GetRubrique.
        /// </summary>
        private List<Rubrique> RubriqueHypothese;

        private readonly IDataService _dataService;

        #endregion


        #region Accessors

        #region VisibiliteTitreRegSuppViagere

        public const string VisibiliteTitreRegSuppViagerePropertyName = "VisibiliteTitreRegSuppViagere";
        private Visibility _visibiliteTitreRegSuppViagere;
        /// <summary>
        /// Worked out from the three scheme names: Collapsed when all three are exactly empty,
        /// Visible as soon as one holds anything. The comparison is with string.Empty, so a null
        /// name counts as present and shows the title. Example: names "", "", "" give Collapsed;
        /// names "X", "", "" give Visible.
        /// </summary>
        public Visibility VisibiliteTitreRegSuppViagere
        {
            get
            {
                if (NomRegime1Valeur == string.Empty && NomRegime2Valeur == string.Empty && NomRegime3Valeur == string.Empty)
                {
                    _visibiliteTitreRegSuppViagere = Visibility.Collapsed;
                }
                else
                {
                    _visibiliteTitreRegSuppViagere = Visibility.Visible;
                }
                return _visibiliteTitreRegSuppViagere;
            }

            // A value set here is raised to the view, but the getter replaces it with its own
            // result on the next read, so the three names alone decide what is shown.
            set
            {
                if (_visibiliteTitreRegSuppViagere == value)
                {
                    return;
                }

                _visibiliteTitreRegSuppViagere = value;
                RaisePropertyChanged(VisibiliteTitreRegSuppViagerePropertyName);
            }
        }
        #endregion

        #region NomRegime1Libelle

        public const string NomRegime1LibellePropertyName = "NomRegime1Libelle";

        private string _nomRegime1Libelle = string.Empty;

        /// <summary>
        /// Label text for the first scheme name. Like every property here, the equality check means
        /// that assigning the same text again raises no change event.
        /// </summary>
        public string NomRegime1Libelle
        {
            get
            {
                return _nomRegime1Libelle;
            }

            set
            {
                if (_nomRegime1Libelle == value)
                {
                    return;
                }

                _nomRegime1Libelle = value;
                RaisePropertyChanged(NomRegime1LibellePropertyName);
            }
        }

        #endregion
        #region NomRegime2Libelle

        public const string NomRegime2LibellePropertyName = "NomRegime2Libelle";

        private string _nomRegime2Libelle = string.Empty;

        public string NomRegime2Libelle
        {
            get
            {
                return _nomRegime2Libelle;
            }

            set
            {
                if (_nomRegime2Libelle == value)
                {
                    return;
                }

                _nomRegime2Libelle = value;
                RaisePropertyChanged(NomRegime2LibellePropertyName);
            }
        }

        #endregion
        #region NomRegime3Libelle

        public const string NomRegime3LibellePropertyName = "NomRegime3Libelle";

        private string _nomRegime3Libelle = string.Empty;

        public string NomRegime3Libelle
        {
            get
            {
                return _nomRegime3Libelle;
            }

            set
            {
                if (_nomRegime3Libelle == value)
                {
                    return;
                }

                _nomRegime3Libelle = value;
                RaisePropertyChanged(NomRegime3LibellePropertyName);
            }
        }

        #endregion
        #region MontantDroits1Libelle

        public const string MontantDroits1LibellePropertyName = "MontantDroits1Libelle";

        private string _montantDroits1Libelle = string.Empty;

        /// <summary>
        /// Label of the first acquired-rights amount, taken by Init from the question list rather
        /// than from the answers.
        /// </summary>
        public string MontantDroits1Libelle
        {
            get
            {
                return _montantDroits1Libelle;
            }

            set
            {
                if (_montantDroits1Libelle == value)
                {
                    return;
                }

                _montantDroits1Libelle = value;
                RaisePropertyChanged(MontantDroits1LibellePropertyName);
            }
        }

        #endregion
        #region MontantDroits2Libelle

        public const string MontantDroits2LibellePropertyName = "MontantDroits2Libelle";

        private string _montantDroits2Libelle = string.Empty;

        public string MontantDroits2Libelle
        {
            get
            {
                return _montantDroits2Libelle;
            }

            set
            {
                if (_montantDroits2Libelle == value)
                {
                    return;
                }

                _montantDroits2Libelle = value;
                RaisePropertyChanged(MontantDroits2LibellePropertyName);
            }
        }

        #endregion
        #region MontantDroits3Libelle

        public const string MontantDroits3LibellePropertyName = "MontantDroits3Libelle";

        private string _montantDroits3Libelle = string.Empty;

        public string MontantDroits3Libelle
        {
            get
            {
                return _montantDroits3Libelle;
            }

            set
            {
                if (_montantDroits3Libelle == value)
                {
                    return;
                }

                _montantDroits3Libelle = value;
                RaisePropertyChanged(MontantDroits3LibellePropertyName);
            }
        }

        #endregion
        #region MontantDroitsReversion1Libelle

        public const string MontantDroitsReversion1LibellePropertyName = "MontantDroitsReversion1Libelle";

        private string _montantDroitsReversion1Libelle = string.Empty;

        /// <summary>
        /// Label of the first survivor-rights amount, also read from the question list.
        /// </summary>
        public string MontantDroitsReversion1Libelle
        {
            get
            {
                return _montantDroitsReversion1Libelle;
            }

            set
            {
                if (_montantDroitsReversion1Libelle == value)
                {
                    return;
                }

                _montantDroitsReversion1Libelle = value;
                RaisePropertyChanged(MontantDroitsReversion1LibellePropertyName);
            }
        }

        #endregion
        #region MontantDroitsReversion2Libelle

        public const string MontantDroitsReversion2LibellePropertyName = "MontantDroitsReversion2Libelle";

        private string _montantDroitsReversion2Libelle = string.Empty;

        public string MontantDroitsReversion2Libelle
        {
            get
            {
                return _montantDroitsReversion2Libelle;
            }

            set
            {
                if (_montantDroitsReversion2Libelle == value)
                {
                    return;
                }

                _montantDroitsReversion2Libelle = value;
                RaisePropertyChanged(MontantDroitsReversion2LibellePropertyName);
            }
        }

        #endregion
        #region MontantDroitsReversion3Libelle

        public const string MontantDroitsReversion3LibellePropertyName = "MontantDroitsReversion3Libelle";

        private string _montantDroitsReversion3Libelle = string.Empty;

        public string MontantDroitsReversion3Libelle
        {
            get
            {
                return _montantDroitsReversion3Libelle;
            }

            set
            {
                if (_montantDroitsReversion3Libelle == value)
                {
                    return;
                }

                _montantDroitsReversion3Libelle = value;
                RaisePropertyChanged(MontantDroitsReversion3LibellePropertyName);
            }
        }

        #endregion
        #region NomRegime1Valeur

        public const string NomRegime1ValeurPropertyName = "NomRegime1Valeur";

        private string _nomRegime1Valeur = string.Empty;

        /// <summary>
        /// Answer value shown as the first scheme name; it is one of the three inputs read by
        /// VisibiliteTitreRegSuppViagere.
        /// </summary>
        public string NomRegime1Valeur
        {
            get
            {
                return _nomRegime1Valeur;
            }

            set
            {
                if (_nomRegime1Valeur == value)
                {
                    return;
                }

                _nomRegime1Valeur = value;
                RaisePropertyChanged(NomRegime1ValeurPropertyName);
                // The title visibility getter reads this name, so the view is told to read it
                // again; without this, the title would keep its old state after the name changes.
                RaisePropertyChanged(VisibiliteTitreRegSuppViagerePropertyName);
            }
        }

        #endregion
        #region NomRegime2Valeur

        public const string NomRegime2ValeurPropertyName = "NomRegime2Valeur";

        private string _nomRegime2Valeur = string.Empty;

        public string NomRegime2Valeur
        {
            get
            {
                return _nomRegime2Valeur;
            }

            set
            {
                if (_nomRegime2Valeur == value)
                {
                    return;
                }

                _nomRegime2Valeur = value;
                RaisePropertyChanged(NomRegime2ValeurPropertyName);
                RaisePropertyChanged(VisibiliteTitreRegSuppViagerePropertyName);
            }
        }

        #endregion
        #region NomRegime3Valeur

        public const string NomRegime3ValeurPropertyName = "NomRegime3Valeur";

        private string _nomRegime3Valeur = string.Empty;

        /// <summary>
        /// Init assigns only the first two scheme names, so on a new instance this third one stays
        /// empty unless set from outside, and the title visibility then depends on names 1 and 2.
        /// </summary>
        public string NomRegime3Valeur
        {
            get
            {
                return _nomRegime3Valeur;
            }

            set
            {
                if (_nomRegime3Valeur == value)
                {
                    return;
                }

                _nomRegime3Valeur = value;
                RaisePropertyChanged(NomRegime3ValeurPropertyName);
                // Raised here for the same reason as for the other two names: the title getter
                // reads this field.
                RaisePropertyChanged(VisibiliteTitreRegSuppViagerePropertyName);
            }
        }

        #endregion
        #region MontantDroits1Valeur

        public const string MontantDroits1ValeurPropertyName = "MontantDroits1Valeur";

        private string _montantDroits1Valeur = string.Empty;

        /// <summary>
        /// Answer value of the first acquired-rights amount, kept as the string found in the
        /// answers, with no formatting applied in this class.
        /// </summary>
        public string MontantDroits1Valeur
        {
            get
            {
                return _montantDroits1Valeur;
            }

            set
            {
                if (_montantDroits1Valeur == value)
                {
                    return;
                }

                _montantDroits1Valeur = value;
                RaisePropertyChanged(MontantDroits1ValeurPropertyName);
            }
        }

        #endregion
        #region MontantDroits2Valeur

        public const string MontantDroits2ValeurPropertyName = "MontantDroits2Valeur";

        private string _montantDroits2Valeur = string.Empty;

        public string MontantDroits2Valeur
        {
            get
            {
                return _montantDroits2Valeur;
            }

            set
            {
                if (_montantDroits2Valeur == value)
                {
                    return;
                }

                _montantDroits2Valeur = value;
                RaisePropertyChanged(MontantDroits2ValeurPropertyName);
            }
        }

        #endregion
        #region MontantDroits3Valeur

        public const string MontantDroits3ValeurPropertyName = "MontantDroits3Valeur";

        private string _montantDroits3Valeur = string.Empty;

        public string MontantDroits3Valeur
        {
            get
            {
                return _montantDroits3Valeur;
            }

            set
            {
                if (_montantDroits3Valeur == value)
                {
                    return;
                }

                _montantDroits3Valeur = value;
                RaisePropertyChanged(MontantDroits3ValeurPropertyName);
            }
        }

        #endregion
        #region MontantDroitsReversion1Valeur

        public const string MontantDroitsReversion1ValeurPropertyName = "MontantDroitsReversion1Valeur";

        private string _montantDroitsReversion1Valeur = string.Empty;

        /// <summary>
        /// Answer value of the first survivor-rights amount; an unanswered question leaves it as
        /// the empty string.
        /// </summary>
        public string MontantDroitsReversion1Valeur
        {
            get
            {
                return _montantDroitsReversion1Valeur;
            }

            set
            {
                if (_montantDroitsReversion1Valeur == value)
                {
                    return;
                }

                _montantDroitsReversion1Valeur = value;
                RaisePropertyChanged(MontantDroitsReversion1ValeurPropertyName);
            }
        }

        #endregion
        #region MontantDroitsReversion2Valeur

        public const string MontantDroitsReversion2ValeurPropertyName = "MontantDroitsReversion2Valeur";

        private string _montantDroitsReversion2Valeur = string.Empty;

        public string MontantDroitsReversion2Valeur
        {
            get
            {
                return _montantDroitsReversion2Valeur;
            }

            set
            {
                if (_montantDroitsReversion2Valeur == value)
                {
                    return;
                }

                _montantDroitsReversion2Valeur = value;
                RaisePropertyChanged(MontantDroitsReversion2ValeurPropertyName);
            }
        }

        #endregion
        #region MontantDroitsReversion3Valeur

        public const string MontantDroitsReversion3ValeurPropertyName = "MontantDroitsReversion3Valeur";

        private string _montantDroitsReversion3Valeur = string.Empty;

        public string MontantDroitsReversion3Valeur
        {
            get
            {
                return _montantDroitsReversion3Valeur;
            }

            set
            {
                if (_montantDroitsReversion3Valeur == value)
                {
                    return;
                }

                _montantDroitsReversion3Valeur = value;
                RaisePropertyChanged(MontantDroitsReversion3ValeurPropertyName);
            }
        }
        #endregion

        #region CloseCommand

        /// <summary>
        /// Built on first access and reused afterwards, so the view always binds to the same
        /// command instance.
        /// </summary>
        private RelayCommand _CloseCommand;

        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }

        /// <summary>
        /// Closes the shared modal through the locator, then sends a telemetry event with the
        /// seconds spent in CloseModal. The stopwatch is stopped before tracking, so sending the
        /// event is not counted in the time.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            Stopwatch sw = Stopwatch.StartNew();
            ViewModelLocator.ModalVM.CloseModal();
            sw.Stop();
            // The event name is a fixed string, so renaming the class leaves the telemetry key
            // unchanged.
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpDetailRegimesSupplementairesViewModel/CloseCommand"), sw.Elapsed.TotalSeconds);
        }
        #endregion
        #endregion

        #region Methodes
        /// <summary>
        /// The RegimesSupplementaires page is navigated to with the study (SyntheseViewModel,
        /// PopUpGraphiqueDecrochagePouvoirDAchatViewModel), whose RegimesSupplementairesViewModel
        /// hands the move on here: it shows the study's current hypothesis.
        /// </summary>
        public override void OnNavigateTo(TortaTix.Wpf.Navigation.NavigationEventArgs argument)
        {
            base.OnNavigateTo(argument);
            if (argument?.Parameter is Etude etude)
                Init(etude.HypotheseEnCours, etude);
        }

        /// <summary>
        /// Initialise l'affichage des régimes supplémentaires de l'hypothèse sélectionnée
        /// </summary>
        public void Init(Hypothese SelectedHypothese, Etude etude)
        {
            // Records a page view first, then loads data in the order the lookups need: the
            // answers and questions must be set before any GetQuestion call below runs.
            App.InsightHelper.TrackPageView(new PageViewTelemetry("PopUpDetailRegimesSupplementaires"));
            // ToList takes a copy, so answers added to the study after Init are not seen until
            // Init runs again.
            ListeReponse = etude.Reponses.ToList();
            ListeQuestion = _dataService.GetQuestions();
            Hypothese hypothese = SelectedHypothese;
            // First throws InvalidOperationException when the hypothesis has no result; only the
            // rubrics of that first result are kept.
            RubriqueHypothese = hypothese.ResultatHypothese.First().Rubrique;

            //On remplit l'affichage des donnés libelles
            this.NomRegime1Libelle = this.GetQuestion(1144, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle);
            // Each slot pairs a question's label with the study's answer to the same code. For
            // example, code 1144 gives NomRegime1Libelle from the question list and this value
            // from the answers. Only the first two slots of each group are filled here.
            this.NomRegime1Valeur = this.GetQuestion(1144, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur);
            this.NomRegime2Libelle = this.GetQuestion(1145, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle);
            this.NomRegime2Valeur = this.GetQuestion(1145, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur);

            // Each label is set before its value, and each setter raises its own change event; a
            // code with no answer gives an empty value while its label can still show.
            this.MontantDroits1Libelle = this.GetQuestion(1141, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle);
            this.MontantDroits1Valeur = this.GetQuestion(1141, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur);
            this.MontantDroits2Libelle = this.GetQuestion(1142, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle);
            this.MontantDroits2Valeur = this.GetQuestion(1142, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur);

            this.MontantDroitsReversion1Libelle = this.GetQuestion(1147, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle);
            this.MontantDroitsReversion1Valeur = this.GetQuestion(1147, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur);
            this.MontantDroitsReversion2Libelle = this.GetQuestion(1148, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle);
            this.MontantDroitsReversion2Valeur = this.GetQuestion(1148, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur);
        }
        /// <summary>
        /// Looks up one code in one of two sources: Valeur searches the answers by CodeQuestion,
        /// and Libelle searches the questions by Code. Any followed by First scans the list twice,
        /// and when codes repeat, the first match in list order wins. A missing code, or any other
        /// result type, gives the empty string rather than null.
        /// </summary>
        public string GetQuestion(int numQuestion, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult typeResult)
        {
            switch (typeResult)
            {
                case Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur:
                    // Example: if the answers hold two entries with code 1141, the earlier entry's
                    // value is returned; if they hold none, "" is returned.
                    return (ListeReponse.Any(rep => rep.CodeQuestion == numQuestion)) ? ListeReponse.First(rep => rep.CodeQuestion == numQuestion).Valeur : "";
                case Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle:
                    return (ListeQuestion.Any(quest => quest.Code == numQuestion)) ? ListeQuestion.First(quest => quest.Code == numQuestion).Libelle : "";
                default:
                    return "";
            }
        }
        /// <summary>
        /// Follows the same pattern as GetQuestion but searches the rubrics kept by Init, matched
        /// on Id. An absent Id returns the empty string before the switch, so both branches below
        /// can call First without throwing.
        /// </summary>
        public string GetRubrique(int numRubrique, Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult typeResult)
        {
            if (!RubriqueHypothese.Any(obj => obj.Id == numRubrique))
            {
                return "";
            }
            switch (typeResult)
            {
                case Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Valeur:
                    return RubriqueHypothese.First(obj => obj.Id == numRubrique).Valeur;
                case Welvovo.Controls.Base.ControlesUtilisateur.ETypeResult.Libelle:
                    return RubriqueHypothese.First(obj => obj.Id == numRubrique).Libelle;
                // Any result type other than Valeur or Libelle gives the empty string here as
                // well.
                default:
                    return "";
            }
        }
        #endregion
    }
}
