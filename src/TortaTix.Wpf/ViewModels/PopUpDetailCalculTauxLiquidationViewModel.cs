/*
 * Fills a read-only pop-up that explains a liquidation rate for one study and one hypothesis
 * result. Init is the single entry point. It keeps the window the pop-up is shown in and formats
 * the rate. It reads two rubrique values from the hypothesis result and three answers from the
 * study, and fetches the matching question wordings through the data service. Every displayed
 * value is a string property that raises a change notification only when its value actually
 * changes. CloseCommand relies on Init having run first, because it closes the window that Init
 * stored.
 */
using TortaTix.Wpf.Views.Windows;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;
using System.Linq;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpDetailCalculTauxLiquidationViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// Supplies the question wordings looked up by code in Init; it is set once by the
        /// constructor and never replaced.
        /// </summary>
        private readonly IDataService _dataService;
        public PopUpDetailCalculTauxLiquidationViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }

        /// <summary>
        /// Assigned only by Init, so Init must run before CloseCommand executes.
        /// </summary>
        private TauxLiquidationDetails TauxLiquidationDetailsWindow;
        private RelayCommand _CloseCommand;
        /// <summary>
        /// Created lazily on first read and then reused, so every binding gets the same command
        /// instance.
        /// </summary>
        public RelayCommand CloseCommand => _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
        private void ExecuteCloseCommand()
        {
            // Times only the window Close call and passes the elapsed seconds with an event named
            // from the class and method names, giving
            // "PopUpDetailCalculTauxLiquidationViewModel/ExecuteCloseCommand".
            var sw = Stopwatch.StartNew();
            TauxLiquidationDetailsWindow.Close();
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(PopUpDetailCalculTauxLiquidationViewModel)}/{nameof(ExecuteCloseCommand)}"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Each PropertyName constant must match its property's name, because it is the name passed
        /// to RaisePropertyChanged and the name that bindings listen for.
        /// </summary>
        public const string TauxLiquidationPropertyName = "TauxLiquidation";
        private string _tauxLiquidation = "";
        public string TauxLiquidation
        {
            get
            {
                return _tauxLiquidation;
            }

            set
            {
                // Returning early on an equal string means assigning the same text twice raises no
                // second notification; every property below follows the same pattern.
                if (_tauxLiquidation == value)
                {
                    return;
                }
                _tauxLiquidation = value;
                RaisePropertyChanged(TauxLiquidationPropertyName);
            }
        }

        public const string NbTrimRetenusPropertyName = "NbTrimRetenus";
        private string _nbTrimRetenus = "";
        public string NbTrimRetenus
        {
            get
            {
                return _nbTrimRetenus;
            }

            set
            {
                if (_nbTrimRetenus == value)
                {
                    return;
                }
                _nbTrimRetenus = value;
                RaisePropertyChanged(NbTrimRetenusPropertyName);
            }
        }

        public const string SituationParticulierePropertyName = "SituationParticuliere";
        private string _situationparticuliere = "";
        public string SituationParticuliere
        {
            get
            {
                return _situationparticuliere;
            }

            set
            {
                if (_situationparticuliere == value)
                {
                    return;
                }
                _situationparticuliere = value;
                RaisePropertyChanged(SituationParticulierePropertyName);
            }
        }

        public const string QuestionPenibilitePropertyName = "QuestionPenibilite";
        private string _questionPenibilite = "";
        public string QuestionPenibilite
        {
            get
            {
                return _questionPenibilite;
            }

            set
            {
                if (_questionPenibilite == value)
                {
                    return;
                }
                _questionPenibilite = value;
                RaisePropertyChanged(QuestionPenibilitePropertyName);
            }
        }

        public const string PenibilitePropertyName = "Penibilite";
        private string _Penibilite = "";
        public string Penibilite
        {
            get
            {
                return _Penibilite;
            }

            set
            {
                if (_Penibilite == value)
                {
                    return;
                }
                _Penibilite = value;
                RaisePropertyChanged(PenibilitePropertyName);
            }
        }

        public const string QuestionInaptePropertyName = "QuestionInapte";
        private string _questionInapte = "";
        public string QuestionInapte
        {
            get
            {
                return _questionInapte;
            }

            set
            {
                if (_questionInapte == value)
                {
                    return;
                }
                _questionInapte = value;
                RaisePropertyChanged(QuestionInaptePropertyName);
            }
        }

        public const string InaptePropertyName = "Inapte";
        private string _inapte = "";
        public string Inapte
        {
            get
            {
                return _inapte;
            }

            set
            {
                if (_inapte == value)
                {
                    return;
                }
                _inapte = value;
                RaisePropertyChanged(InaptePropertyName);
            }
        }

        public const string QuestionHandicapePropertyName = "QuestionHandicape";
        private string _questionHandicape = "";
        public string QuestionHandicape
        {
            get
            {
                return _questionHandicape;
            }

            set
            {
                if (_questionHandicape == value)
                {
                    return;
                }
                _questionHandicape = value;
                RaisePropertyChanged(QuestionHandicapePropertyName);
            }
        }

        public const string HandicapePropertyName = "Handicape";
        private string _handicape = "";
        public string Handicape
        {
            get
            {
                return _handicape;
            }

            set
            {
                if (_handicape == value)
                {
                    return;
                }
                _handicape = value;
                RaisePropertyChanged(HandicapePropertyName);
            }
        }

        public const string NbTrimTxPleinPropertyName = "NbTrimTxPlein";
        private string _nbTrimTxPlein = "";
        public string NbTrimTxPlein
        {
            get
            {
                return _nbTrimTxPlein;
            }

            set
            {
                if (_nbTrimTxPlein == value)
                {
                    return;
                }
                _nbTrimTxPlein = value;
                RaisePropertyChanged(NbTrimTxPleinPropertyName);
            }
        }

        public void Init(Etude ResultatEtude, ResultatHypothese resultatHypothese, TauxLiquidationDetails tauxLiquidationDetailsWindow)
        {
            // Records a page view named "TauxLiquidationDetails" every time the pop-up is
            // initialised, before any data is read.
            App.InsightHelper.TrackPageView(new PageViewTelemetry("TauxLiquidationDetails"));
            TauxLiquidationDetailsWindow = tauxLiquidationDetailsWindow;
            // The rate uses its default ToString text, which follows the current culture, plus a
            // percent suffix, so 62.5 may read "62,5 %" under a French culture.
            TauxLiquidation = resultatHypothese.TauxLiquidation.ToString() + " %";
            // nb trimestres
            var rubrique = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == 173309);
            // If no rubrique has this Id, the null-conditional leaves NbTrimTxPlein null instead
            // of throwing.
            NbTrimTxPlein = rubrique?.Valeur;
            // Questions
            string questionPenibilite_Libelle = _dataService.GetQuestion(1132).Libelle;
            string questionPenibilite_Reponse = ResultatEtude.Reponses.FirstOrDefault(obj => obj.CodeQuestion == 1132)?.Valeur;
            string questionInapte_Libelle = _dataService.GetQuestion(766).Libelle;
            string questionInapte_Reponse = ResultatEtude.Reponses.FirstOrDefault(obj => obj.CodeQuestion == 766)?.Valeur;
            string questionhandicape_Libelle = _dataService.GetQuestion(1135).Libelle;
            string questionhandicape_Reponse = ResultatEtude.Reponses.FirstOrDefault(obj => obj.CodeQuestion == 1135)?.Valeur;
            // The comparison is exact and case-sensitive, so only the string "Oui" counts, and a
            // single such answer among the three is enough to show the special-situation block.
            if (questionPenibilite_Reponse == "Oui" || questionInapte_Reponse == "Oui" || questionhandicape_Reponse == "Oui")
            {
                SituationParticuliere = "Taux calculé en tenant compte d'une situation particulière : ";
                // Affiche returns an empty string for any answer other than "Oui", so only the
                // questions answered "Oui" produce a visible line.
                QuestionPenibilite = Affiche(questionPenibilite_Libelle, questionPenibilite_Reponse);
                QuestionInapte = Affiche(questionInapte_Libelle, questionInapte_Reponse);
                QuestionHandicape = Affiche(questionhandicape_Libelle, questionhandicape_Reponse);
            }
            else
            {
                // Only the heading is cleared here; the three question properties keep whatever
                // they already held.
                SituationParticuliere = "";
            }
            // Nb trimestres retenus
            var rubrique_RetenusNatSalariat = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == 119471);
            string NbTrimRetenus_Natdict = rubrique_RetenusNatSalariat?.Valeur;

            // An empty or missing value leaves NbTrimRetenus as it was, so it is never blanked by
            // this step.
            if (!string.IsNullOrEmpty(NbTrimRetenus_Natdict))
            {
                NbTrimRetenus = NbTrimRetenus_Natdict;
            }
        }

        /// <summary>
        /// Returns the wording, " ? " and the answer when the answer is "Oui", so "Question" gives
        /// "Question ? Oui". Any other answer, including null, gives an empty string.
        /// </summary>
        private string Affiche(string question, string reponse)
        {
            if (reponse == "Oui")
            {
                return question + " ? " + reponse;
            }

            return "";
        }
    }
}
