/*
 * Drives the quarter buy-back screen. On arrival it writes a few derived answers, reloads any
 * stored results and builds the question list. On the calculate command it validates the requested
 * quarters, copies the study, adds the bought quarters to the copy as extra career entries and
 * sends the copy to the remote pension calculation. The first returned result fills cost, pension
 * and rate properties on the UI thread, a progressive tax scale gives the tax saving, and the
 * payback period follows from both. When the user leaves after a successful run, the figures are
 * kept as answers and the bound visuals are saved as PNG files. IsCalculated, EstCalculer and the
 * OldValue snapshots carry state between these steps.
 */
using DevExpress.Mvvm.Native;

using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;

using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;

using GalaSoft.MvvmLight.Command;

using Microsoft.ApplicationInsights.DataContracts;

using MvvmDialogs;

using Newtonsoft.Json.Linq;
using Newtonsoft.Json;

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Media;
using TortaTix.Wpf.Asserts;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Question screen whose study is the Etude held in Item. Every notifying property below raises
    /// PropertyChanged only when the new value differs, so assigning the same number again does not
    /// refresh bindings.
    /// </summary>
    public class RachatCalculViewModel : EcranQuestionsViewModel<Etude>
    {
        /// <summary>
        /// Report rubrique code under which FillRubriqueForRapport stores the total cost. Because
        /// the constant is public, code outside this class can use it to find the same rubrique.
        /// </summary>
        public const string VNextRachat_CoutTotal = "VNextRachat_CoutTotal";

        private readonly INotificationService _notificationService;
        private readonly IDialogService _dialogService;
        /// <summary>
        /// Supplies ValeurValidationTrimestreCotiseFutur, which is passed to the JSON formatter
        /// when the calculation request is built.
        /// </summary>
        private readonly IDataWebApiService _dataWebApiService;

        /// <summary>
        /// Screen code used in two places: to load the question list in NavigateLoaded, and to pull
        /// the screen answers back through GetEcranReponsesDatas before a calculation.
        /// </summary>
        public readonly string CODE_ECRAN = "BRCE_RACHAT";

        /// <summary>
        /// IsValid fills this with every rule that failed, in the order the rules are checked.
        /// AfficherErreur shows only the first message and then empties the list.
        /// </summary>
        public List<string> ListErrors { get; private set; }
        /// <summary>
        /// Eligibility flags read when the questions are captured: a false flag collapses the
        /// matching question. In this class only the apprenticeship flag is ever cleared, by
        /// SetConditionAffichage, and the others keep their initial true.
        /// </summary>
        public bool IsRachatApprentissagePossible { get; private set; } = true;
        public bool IsRachatMadelinPossible { get; private set; } = true;
        public bool IsRachatEtudePossible { get; private set; } = true;
        public bool IsRachatFillonPossible { get; private set; } = true;
        public bool IsRachatFillonPLPossible { get; private set; } = true;
        /// <summary>
        /// Plain auto-properties with no change notification. RemplirGraphiques computes them,
        /// DisplayReponsesRachat reloads them, and SaveReponses stores them as answers 1885 and
        /// 1886.
        /// </summary>
        public double ImpotAvtRachat { get; set; }
        public double ImpotApresRachat { get; set; }

        /// <summary>
        /// Holds the message of the last rule that failed in IsValid. The calculate command shows
        /// this one, so when several rules fail its dialog reports the last failure, whereas
        /// AfficherErreur reports the first.
        /// </summary>
        private string _messageError;
        private bool _visibilityAucuneIncidenceRetraite;
        private bool _visibilityIncidenceRetraite;
        /// <summary>
        /// IsCalculating is true from the start of a calculation until validation ends, which lets
        /// IsValid skip its "calculate first" rule during that run. IsCalculated records that
        /// validation passed, and on leaving it decides whether results are saved or the old
        /// answers are restored.
        /// </summary>
        public bool IsCalculating { get; set; }
        public bool IsCalculated { get; set; }

        /// <summary>
        /// Snapshots of the raw answer strings of the buy-back questions, taken on arrival and
        /// after each successful run. IsReponsesModifiees compares the current answers with them,
        /// and OnNavigateFrom writes them back when no calculation succeeded.
        /// </summary>
        private string OldValueNbreTrimMadelin { get; set; }
        private string OldValueNbreTrimFillon { get; set; }
        private string OldValueNbreTrimFillonPL { get; set; }
        private string OldValueEtudeOui_Non { get; set; }
        private string OldValueTrimApprentissage { get; set; }
        private string OldValueNbreTrimEtude { get; set; }

        #region TemplateGraphique
        /// <summary>
        /// Shown when the payback period is exactly zero, which happens when the run gave no
        /// pension gain. VisibilityIncidenceRetraite is set to the opposite case.
        /// </summary>
        public const string VisibilityAucuneIncidenceRetraitePropertyName = "VisibilityAucuneIncidenceRetraite";
        public bool VisibilityAucuneIncidenceRetraite
        {
            get
            {
                return _visibilityAucuneIncidenceRetraite;
            }
            set
            {
                if (_visibilityAucuneIncidenceRetraite == value)
                {
                    return;
                }

                _visibilityAucuneIncidenceRetraite = value;
                RaisePropertyChanged(VisibilityAucuneIncidenceRetraitePropertyName);
            }
        }

        public const string VisibilityIncidenceRetraitePropertyName = "VisibilityIncidenceRetraite";
        public bool VisibilityIncidenceRetraite
        {
            get
            {
                return _visibilityIncidenceRetraite;
            }
            set
            {
                if (_visibilityIncidenceRetraite == value)
                {
                    return;
                }

                _visibilityIncidenceRetraite = value;
                RaisePropertyChanged(VisibilityIncidenceRetraitePropertyName);
            }
        }

        public const string VisibilityGraphTauxPourSauvegardePropertyName = "VisibilityGraphTauxPourSauvegarde";
        /// <summary>
        /// Collapsed on arrival and set to Visible once a calculation returns, so the chart kept
        /// for saving gets laid out. SaveGraphics skips any element whose actual width or height is
        /// still zero.
        /// </summary>
        private Visibility _visibilityGraphTauxPourSauvegarde;
        public Visibility VisibilityGraphTauxPourSauvegarde
        {
            get
            {
                return _visibilityGraphTauxPourSauvegarde;
            }
            set
            {
                if (_visibilityGraphTauxPourSauvegarde == value)
                {
                    return;
                }

                _visibilityGraphTauxPourSauvegarde = value;
                RaisePropertyChanged(VisibilityGraphTauxPourSauvegardePropertyName);
            }
        }

        /// <summary>
        /// Percentage reported by the progress callback of the remote calculation, truncated to an
        /// int. It is set back to 0 before each request.
        /// </summary>
        public const string CurrentProgressPropertyName = "CurrentProgress";
        private int _currentProgress;
        public int CurrentProgress
        {
            get
            {
                return _currentProgress;
            }
            set
            {
                if (_currentProgress == value)
                {
                    return;
                }

                _currentProgress = value;
                RaisePropertyChanged(CurrentProgressPropertyName);
            }
        }

        /// <summary>
        /// Payback period: the total cost minus the tax saving, divided by the yearly pension gain
        /// and rounded to a whole number. It is 0 when the gain is zero or negative.
        /// </summary>
        public const string AmortissementRachatPropertyName = "AmortissementRachat";
        private double _amortissementRachat;
        public double AmortissementRachat
        {
            get
            {
                return _amortissementRachat;
            }
            set
            {
                if (_amortissementRachat == value)
                {
                    return;
                }

                _amortissementRachat = value;
                RaisePropertyChanged(AmortissementRachatPropertyName);
            }
        }
        /// <summary>
        /// Pension returned by the run that includes the bought quarters. The amount without
        /// buy-back comes from the stored result of the hypothesis when the screen opens.
        /// </summary>
        public const string MontantRetraiteAvecRachatPropertyName = "MontantRetraiteAvecRachat";
        private double _montantRetraiteAvecRachat;
        public double MontantRetraiteAvecRachat
        {
            get
            {
                return _montantRetraiteAvecRachat;
            }
            set
            {
                if (_montantRetraiteAvecRachat == value)
                {
                    return;
                }

                _montantRetraiteAvecRachat = value;
                RaisePropertyChanged(MontantRetraiteAvecRachatPropertyName);
            }
        }

        public const string MontantRetraiteSansRachatPropertyName = "MontantRetraiteSansRachat";
        private double _montantRetraiteSansRachat;
        public double MontantRetraiteSansRachat
        {
            get
            {
                return _montantRetraiteSansRachat;
            }
            set
            {
                if (_montantRetraiteSansRachat == value)
                {
                    return;
                }

                _montantRetraiteSansRachat = value;
                RaisePropertyChanged(MontantRetraiteSansRachatPropertyName);
            }
        }

        /// <summary>
        /// Annual income read from answer 768 of the copied study and truncated to long. It is the
        /// base of both tax computations in RemplirGraphiques.
        /// </summary>
        public const string RevenuAnnuelActuelPropertyName = "RevenuAnnuelActuel";
        private long _revenuAnnuelActuel;
        public long RevenuAnnuelActuel
        {
            get
            {
                return _revenuAnnuelActuel;
            }
            set
            {
                if (_revenuAnnuelActuel == value)
                {
                    return;
                }

                _revenuAnnuelActuel = value;
                RaisePropertyChanged(RevenuAnnuelActuelPropertyName);
            }
        }

        public const string NbreTrimestresLacunairesMadelinPropertyName = "NbreTrimestresLacunairesMadelin";
        private int _nbreTrimestresLacunairesMadelin;
        public int NbreTrimestresLacunairesMadelin
        {
            get
            {
                return _nbreTrimestresLacunairesMadelin;
            }
            set
            {
                if (_nbreTrimestresLacunairesMadelin == value)
                {
                    return;
                }

                _nbreTrimestresLacunairesMadelin = value;
                RaisePropertyChanged(NbreTrimestresLacunairesMadelinPropertyName);
            }
        }

        public const string NbreDeTrimestresLacunairesFillonPropertyName = "NbreDeTrimestresLacunairesFillon";
        private int _nbreDeTrimestresLacunairesFillon;
        public int NbreDeTrimestresLacunairesFillon
        {
            get
            {
                return _nbreDeTrimestresLacunairesFillon;
            }
            set
            {
                if (_nbreDeTrimestresLacunairesFillon == value)
                {
                    return;
                }

                _nbreDeTrimestresLacunairesFillon = value;
                RaisePropertyChanged(NbreDeTrimestresLacunairesFillonPropertyName);
            }
        }

        public const string VisibilityEvolutionTauxPropertyName = "VisibilityEvolutionTaux";
        private Visibility _visibilityEvolutionTaux;
        public Visibility VisibilityEvolutionTaux
        {
            get
            {
                return _visibilityEvolutionTaux;
            }
            set
            {
                if (_visibilityEvolutionTaux == value)
                {
                    return;
                }

                _visibilityEvolutionTaux = value;
                RaisePropertyChanged(VisibilityEvolutionTauxPropertyName);
            }
        }

        public const string VisibilityNoEvolutionTauxPropertyName = "VisibilityNoEvolutionTaux";
        private Visibility _visibilityNoEvolutionTaux;
        public Visibility VisibilityNoEvolutionTaux
        {
            get
            {
                return _visibilityNoEvolutionTaux;
            }
            set
            {
                if (_visibilityNoEvolutionTaux == value)
                {
                    return;
                }

                _visibilityNoEvolutionTaux = value;
                RaisePropertyChanged(VisibilityNoEvolutionTauxPropertyName);
            }
        }

        public const string Taux_impot_apres_rachatPropertyName = "Taux_impot_apres_rachat";
        private double _taux_impot_apres_rachat;
        public double Taux_impot_apres_rachat
        {
            get
            {
                return _taux_impot_apres_rachat;
            }
            set
            {
                if (_taux_impot_apres_rachat == value)
                {
                    return;
                }

                _taux_impot_apres_rachat = value;
                RaisePropertyChanged(Taux_impot_apres_rachatPropertyName);
            }
        }

        public const string Taux_impot_avant_rachatPropertyName = "Taux_impot_avant_rachat";
        private double _taux_impot_avant_rachat;
        public double Taux_impot_avant_rachat
        {
            get
            {
                return _taux_impot_avant_rachat;
            }
            set
            {
                if (_taux_impot_avant_rachat == value)
                {
                    return;
                }

                _taux_impot_avant_rachat = value;
                RaisePropertyChanged(Taux_impot_avant_rachatPropertyName);
            }
        }

        /// <summary>
        /// Liquidation rates kept in percent, for example 62.5 for 62.5 %. FillRubriqueForRapport
        /// divides them by 100 before writing the report rubriques.
        /// </summary>
        public const string Taux_Liquidation_Apres_RachatPropertyName = "Taux_Liquidation_Apres_Rachat";
        private double _taux_Liquidation_Apres_Rachat;
        public double Taux_Liquidation_Apres_Rachat
        {
            get
            {
                return _taux_Liquidation_Apres_Rachat;
            }
            set
            {
                if (_taux_Liquidation_Apres_Rachat == value)
                {
                    return;
                }

                _taux_Liquidation_Apres_Rachat = value;
                RaisePropertyChanged(Taux_Liquidation_Apres_RachatPropertyName);
            }
        }

        public const string Taux_Liquidation_Avant_RachatPropertyName = "Taux_Liquidation_Avant_Rachat";
        private double _taux_Liquidation_Avant_Rachat;
        public double Taux_Liquidation_Avant_Rachat
        {
            get
            {
                return _taux_Liquidation_Avant_Rachat;
            }
            set
            {
                if (_taux_Liquidation_Avant_Rachat == value)
                {
                    return;
                }

                _taux_Liquidation_Avant_Rachat = value;
                RaisePropertyChanged(Taux_Liquidation_Avant_RachatPropertyName);
            }
        }
        /// <summary>
        /// Quarter counts per buy-back kind. After a run they come from the question results, and
        /// on reload from the stored answers. Each count above zero turns on the matching
        /// visibility flag.
        /// </summary>
        public const string NbreTrimFillonPropertyName = "NbreTrimFillon";
        private double _nbreTrimFillon;
        public double NbreTrimFillon
        {
            get
            {
                return _nbreTrimFillon;
            }
            set
            {
                if (_nbreTrimFillon == value)
                {
                    return;
                }

                _nbreTrimFillon = value;
                RaisePropertyChanged(NbreTrimFillonPropertyName);
            }
        }

        public const string NbreTrimFillonPLPropertyName = "NbreTrimFillonPL";
        private double _nbreTrimFillonPL;
        public double NbreTrimFillonPL
        {
            get
            {
                return _nbreTrimFillonPL;
            }
            set
            {
                if (_nbreTrimFillonPL == value)
                {
                    return;
                }

                _nbreTrimFillonPL = value;
                RaisePropertyChanged(NbreTrimFillonPLPropertyName);
            }
        }

        public const string NbreTrimMadelinPropertyName = "NbreTrimMadelin";
        private double _nbreTrimMadelin;
        public double NbreTrimMadelin
        {
            get
            {
                return _nbreTrimMadelin;
            }
            set
            {
                if (_nbreTrimMadelin == value)
                {
                    return;
                }

                _nbreTrimMadelin = value;
                RaisePropertyChanged(NbreTrimMadelinPropertyName);
            }
        }

        public const string NbreTrimEtudePropertyName = "NbreTrimEtude";
        private double _nbreTrimEtude;
        public double NbreTrimEtude
        {
            get
            {
                return _nbreTrimEtude;
            }
            set
            {
                if (_nbreTrimEtude == value)
                {
                    return;
                }

                _nbreTrimEtude = value;
                RaisePropertyChanged(NbreTrimEtudePropertyName);
            }
        }

        public const string NbreTrimApprentissagePropertyName = "NbreTrimApprentissage";
        private double _nbreTrimApprentissage;
        public double NbreTrimApprentissage
        {
            get
            {
                return _nbreTrimApprentissage;
            }
            set
            {
                if (_nbreTrimApprentissage == value)
                {
                    return;
                }

                _nbreTrimApprentissage = value;
                RaisePropertyChanged(NbreTrimApprentissagePropertyName);
            }
        }

        /// <summary>
        /// Cost figures read from the result rubriques: for each kind, a unit value per quarter and
        /// a total, each taken from its own rubrique Id.
        /// </summary>
        public const string BRCE_Cout_Rachat_Trim_Madelin_RSI_TotalPropertyName = "BRCE_Cout_Rachat_Trim_Madelin_RSI_Total";
        private double _brce_Cout_Rachat_Trim_Madelin_RSI_Total;
        public double BRCE_Cout_Rachat_Trim_Madelin_RSI_Total
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Madelin_RSI_Total;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Madelin_RSI_Total == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Madelin_RSI_Total = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Madelin_RSI_TotalPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_Madelin_RSIPropertyName = "BRCE_Cout_Rachat_Trim_Madelin_RSI";
        private double _brce_Cout_Rachat_Trim_Madelin_RSI;
        public double BRCE_Cout_Rachat_Trim_Madelin_RSI
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Madelin_RSI;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Madelin_RSI == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Madelin_RSI = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Madelin_RSIPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_Fillon_TotalPropertyName = "BRCE_Cout_Rachat_Trim_Fillon_Total";
        private double _brce_Cout_Rachat_Trim_Fillon_Total;
        public double BRCE_Cout_Rachat_Trim_Fillon_Total
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Fillon_Total;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Fillon_Total == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Fillon_Total = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Fillon_TotalPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_FillonPropertyName = "BRCE_Cout_Rachat_Trim_Fillon";
        private double _brce_Cout_Rachat_Trim_Fillon;
        public double BRCE_Cout_Rachat_Trim_Fillon
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Fillon;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Fillon == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Fillon = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_FillonPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_Fillon_PL_TotalPropertyName = "BRCE_Cout_Rachat_Trim_Fillon_PL_Total";
        private double _brce_Cout_Rachat_Trim_Fillon_PL_Total;
        public double BRCE_Cout_Rachat_Trim_Fillon_PL_Total
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Fillon_PL_Total;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Fillon_PL_Total == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Fillon_PL_Total = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Fillon_PL_TotalPropertyName);
            }
        }

        /// <summary>
        /// Unlike the other totals, the Fillon PL total is not read from a rubrique. The calculate
        /// command multiplies the unit cost by the requested quarter count, for example 1 500 × 3 =
        /// 4 500.
        /// </summary>
        public const string BRCE_Cout_Rachat_Trim_Fillon_PLPropertyName = "BRCE_Cout_Rachat_Trim_Fillon_PL";
        private double _brce_Cout_Rachat_Trim_Fillon_PL;
        public double BRCE_Cout_Rachat_Trim_Fillon_PL
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Fillon_PL;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Fillon_PL == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Fillon_PL = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Fillon_PLPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_Etude_Supp_TotalPropertyName = "BRCE_Cout_Rachat_Trim_Etude_Supp_Total";
        private double _brce_Cout_Rachat_Trim_Etude_Supp_Total;
        public double BRCE_Cout_Rachat_Trim_Etude_Supp_Total
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Etude_Supp_Total;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Etude_Supp_Total == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Etude_Supp_Total = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Etude_Supp_TotalPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_Etude_SuppPropertyName = "BRCE_Cout_Rachat_Trim_Etude_Supp";
        private double _brce_Cout_Rachat_Trim_Etude_Supp;
        public double BRCE_Cout_Rachat_Trim_Etude_Supp
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Etude_Supp;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Etude_Supp == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Etude_Supp = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Etude_SuppPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_Apprenti_TotalPropertyName = "BRCE_Cout_Rachat_Trim_Apprenti_Total";
        private double _brce_Cout_Rachat_Trim_Apprenti_Total;
        public double BRCE_Cout_Rachat_Trim_Apprenti_Total
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Apprenti_Total;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Apprenti_Total == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Apprenti_Total = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_Apprenti_TotalPropertyName);
            }
        }

        public const string BRCE_Cout_Rachat_Trim_ApprentiPropertyName = "BRCE_Cout_Rachat_Trim_Apprenti";
        private double _brce_Cout_Rachat_Trim_Apprenti;
        public double BRCE_Cout_Rachat_Trim_Apprenti
        {
            get
            {
                return _brce_Cout_Rachat_Trim_Apprenti;
            }
            set
            {
                if (_brce_Cout_Rachat_Trim_Apprenti == value)
                {
                    return;
                }

                _brce_Cout_Rachat_Trim_Apprenti = value;
                RaisePropertyChanged(BRCE_Cout_Rachat_Trim_ApprentiPropertyName);
            }
        }

        /// <summary>
        /// Tax before buy-back minus tax after it, set in RemplirGraphiques. It is subtracted from
        /// the cost in the payback formula and stored as answer 1899.
        /// </summary>
        public const string EconomieImpotPropertyName = "EconomieImpot";
        private double _economieImpot;
        public double EconomieImpot
        {
            get
            {
                return _economieImpot;
            }
            set
            {
                if (_economieImpot == value)
                {
                    return;
                }

                _economieImpot = value;
                RaisePropertyChanged(EconomieImpotPropertyName);
            }
        }
        #endregion //TemplateGraphique

        #region TemplateCoutRachat
        /// <summary>
        /// Chart series keyed by their label. RemplirGraphiques replaces them with new instances
        /// because the DataImpot and DataTaux setters compare references.
        /// </summary>
        private Dictionary<string, double> _dataImpot = new Dictionary<string, double>();
        private Dictionary<string, double> _dataTaux = new Dictionary<string, double>();
        #endregion //TemplateCoutRachat

        #region Screens
        public const string ScreenRachatTauxLiquidationPropertyName = "ScreenRachatTauxLiquidation";
        private Visual _screenRachatTauxLiquidation;
        public Visual ScreenRachatTauxLiquidation
        {
            get
            {
                return _screenRachatTauxLiquidation;
            }
            set
            {
                if (_screenRachatTauxLiquidation == value)
                {
                    return;
                }

                _screenRachatTauxLiquidation = value;
                RaisePropertyChanged(ScreenRachatTauxLiquidationPropertyName);
            }
        }

        /// <summary>
        /// The view calls this command with its element. Storing that Visual lets SaveGraphics
        /// render it to a PNG later. The command is created once, on first access.
        /// </summary>
        private RelayCommand<Visual> _getScreenRachatTauxLiquidation;
        public RelayCommand<Visual> GetScreenRachatTauxLiquidation
        {
            get
            {
                return _getScreenRachatTauxLiquidation ?? (_getScreenRachatTauxLiquidation = new RelayCommand<Visual>((visual) =>
                {
                    ScreenRachatTauxLiquidation = visual;
                }));
            }
        }

        public const string ScreenRachatDetailsResultatsPropertyName = "ScreenRachatDetailsResultats";
        private Visual _screenRachatDetailsResultats;
        public Visual ScreenRachatDetailsResultats
        {
            get
            {
                return _screenRachatDetailsResultats;
            }
            set
            {
                if (_screenRachatDetailsResultats == value)
                {
                    return;
                }

                _screenRachatDetailsResultats = value;
                RaisePropertyChanged(ScreenRachatDetailsResultatsPropertyName);
            }
        }

        private RelayCommand<Visual> _GetScreenRachatDetailsResultats;
        public RelayCommand<Visual> GetScreenRachatDetailsResultats
        {
            get
            {
                return _GetScreenRachatDetailsResultats ?? (_GetScreenRachatDetailsResultats = new RelayCommand<Visual>((visual) =>
                {
                    ScreenRachatDetailsResultats = visual;
                }));
            }
        }

        public const string GraphRachatTauxPropertyName = "GraphRachatTaux";
        private Visual _graphRachatTaux;
        public Visual GraphRachatTaux
        {
            get
            {
                return _graphRachatTaux;
            }
            set
            {
                if (_graphRachatTaux == value)
                {
                    return;
                }

                _graphRachatTaux = value;
                RaisePropertyChanged(GraphRachatTauxPropertyName);
            }
        }

        private RelayCommand<Visual> _getGraphRachatTauxCommand;
        public RelayCommand<Visual> GetGraphRachatTauxCommand
        {
            get
            {
                return _getGraphRachatTauxCommand ?? (_getGraphRachatTauxCommand = new RelayCommand<Visual>((visual) =>
                {
                    GraphRachatTaux = visual;
                }));
            }
        }

        public const string GraphRachatImpotPropertyName = "GraphRachatImpot";
        private Visual _graphRachatImpot;
        public Visual GraphRachatImpot
        {
            get
            {
                return _graphRachatImpot;
            }
            set
            {
                if (_graphRachatImpot == value)
                {
                    return;
                }

                _graphRachatImpot = value;
                RaisePropertyChanged(GraphRachatImpotPropertyName);
            }
        }

        private RelayCommand<Visual> _getGraphRachatImpotCommand;
        public RelayCommand<Visual> GetGraphRachatImpotCommand
        {
            get
            {
                return _getGraphRachatImpotCommand ?? (_getGraphRachatImpotCommand = new RelayCommand<Visual>((visual) =>
                {
                    GraphRachatImpot = visual;
                }));
            }
        }
        #endregion

        /// <summary>
        /// Total of the requested quarters. Before a run it is summed from the question results; on
        /// reload it is summed from stored counts.
        /// </summary>
        public const string NbreTotalTrimestresRachetesPropertyName = "NbreTotalTrimestresRachetes";
        private double _nbreTotalTrimestresRachetes;
        public double NbreTotalTrimestresRachetes
        {
            get
            {
                return _nbreTotalTrimestresRachetes;
            }
            set
            {
                if (_nbreTotalTrimestresRachetes == value)
                {
                    return;
                }

                _nbreTotalTrimestresRachetes = value;
                RaisePropertyChanged(NbreTotalTrimestresRachetesPropertyName);
            }
        }

        public const string DataImpotPropertyName = "DataImpot";
        /// <summary>
        /// The setter compares references, so assigning the same dictionary after changing its
        /// contents raises nothing. RemplirGraphiques therefore assigns a fresh dictionary each
        /// time.
        /// </summary>
        public Dictionary<string, double> DataImpot
        {
            get
            {
                return _dataImpot;
            }
            set
            {
                if (_dataImpot == value)
                {
                    return;
                }

                _dataImpot = value;
                RaisePropertyChanged(DataImpotPropertyName);
            }
        }

        public const string DataTauxPropertyName = "DataTaux";
        public Dictionary<string, double> DataTaux
        {
            get
            {
                return _dataTaux;
            }
            set
            {
                if (_dataTaux == value)
                {
                    return;
                }

                _dataTaux = value;
                RaisePropertyChanged(DataTauxPropertyName);
            }
        }

        /// <summary>
        /// After a run this is the apprenticeship, studies, Madelin, Fillon and Fillon PL totals
        /// added together. It is also deducted from taxable income when the tax after buy-back is
        /// computed.
        /// </summary>
        public const string CoutRachatTotalPropertyName = "CoutRachatTotal";
        private double _coutRachatTotal;
        public double CoutRachatTotal
        {
            get
            {
                return _coutRachatTotal;
            }
            set
            {
                if (_coutRachatTotal == value)
                {
                    return;
                }

                _coutRachatTotal = value;
                RaisePropertyChanged(CoutRachatTotalPropertyName);
            }
        }

        public const string PrixUnitaireMadelinPropertyName = "PrixUnitaireMadelin";
        private string _prixUnitaireMadelin = string.Empty;
        public string PrixUnitaireMadelin
        {
            get
            {
                return _prixUnitaireMadelin;
            }
            set
            {
                if (_prixUnitaireMadelin == value)
                {
                    return;
                }

                _prixUnitaireMadelin = value;
                RaisePropertyChanged(PrixUnitaireMadelinPropertyName);
            }
        }

        public const string PrixUnitaireEtudePropertyName = "PrixUnitaireEtude";
        private string _prixUnitaireEtude = string.Empty;
        public string PrixUnitaireEtude
        {
            get
            {
                return _prixUnitaireEtude;
            }
            set
            {
                if (_prixUnitaireEtude == value)
                {
                    return;
                }

                _prixUnitaireEtude = value;
                RaisePropertyChanged(PrixUnitaireEtudePropertyName);
            }
        }

        public const string PrixUnitaireTrimApprentissagePropertyName = "PrixUnitaireTrimApprentissage";
        private string _prixUnitaireTrimApprentissage = string.Empty;
        public string PrixUnitaireTrimApprentissage
        {
            get
            {
                return _prixUnitaireTrimApprentissage;
            }
            set
            {
                if (_prixUnitaireTrimApprentissage == value)
                {
                    return;
                }

                _prixUnitaireTrimApprentissage = value;
                RaisePropertyChanged(PrixUnitaireTrimApprentissagePropertyName);
            }
        }

        public const string PrixUnitaireFillonPropertyName = "PrixUnitaireFillon";
        private string _prixUnitaireFillon = string.Empty;
        public string PrixUnitaireFillon
        {
            get
            {
                return _prixUnitaireFillon;
            }
            set
            {
                if (_prixUnitaireFillon == value)
                {
                    return;
                }

                _prixUnitaireFillon = value;
                RaisePropertyChanged(PrixUnitaireFillonPropertyName);
            }
        }

        public const string TextRachatPrixUnitairePropertyName = "TextRachatPrixUnitaire";
        private string _textRachatPrixUnitaire = string.Empty;
        public string TextRachatPrixUnitaire
        {
            get
            {
                return _textRachatPrixUnitaire;
            }
            set
            {
                if (_textRachatPrixUnitaire == value)
                {
                    return;
                }

                _textRachatPrixUnitaire = value;
                RaisePropertyChanged(TextRachatPrixUnitairePropertyName);
            }
        }

        public const string TextRachatTauxPropertyName = "TextRachatTaux";
        private string _textRachatTaux = string.Empty;
        public string TextRachatTaux
        {
            get
            {
                return _textRachatTaux;
            }
            set
            {
                if (_textRachatTaux == value)
                {
                    return;
                }

                _textRachatTaux = value;
                RaisePropertyChanged(TextRachatTauxPropertyName);
            }
        }

        public const string TextRachatImpotPropertyName = "TextRachatImpot";
        private string _textRachatImpot = string.Empty;
        public string TextRachatImpot
        {
            get
            {
                return _textRachatImpot;
            }
            set
            {
                if (_textRachatImpot == value)
                {
                    return;
                }

                _textRachatImpot = value;
                RaisePropertyChanged(TextRachatImpotPropertyName);
            }
        }

        public const string ApprentissageVisibilityPropertyName = "ApprentissageVisibility";
        /// <summary>
        /// Backing field named visibility. The property is set when the apprenticeship count is
        /// above zero.
        /// </summary>
        private bool visibility;
        public bool ApprentissageVisibility
        {
            get
            {
                return visibility;
            }
            set
            {
                if (visibility == value)
                {
                    return;
                }

                visibility = value;
                RaisePropertyChanged(ApprentissageVisibilityPropertyName);
            }
        }

        public const string FillonVisibilityPropertyName = "FillonVisibility";
        private bool _fillonVisibility;
        public bool FillonVisibility
        {
            get
            {
                return _fillonVisibility;
            }
            set
            {
                if (_fillonVisibility == value)
                {
                    return;
                }

                _fillonVisibility = value;
                RaisePropertyChanged(FillonVisibilityPropertyName);
            }
        }

        public const string FillonPLVisibilityPropertyName = "FillonPLVisibility";
        private bool _fillonPLVisibility;
        public bool FillonPLVisibility
        {
            get
            {
                return _fillonPLVisibility;
            }
            set
            {
                if (_fillonPLVisibility == value)
                {
                    return;
                }

                _fillonPLVisibility = value;
                RaisePropertyChanged(FillonPLVisibilityPropertyName);
            }
        }

        public const string EtudesVisibilityPropertyName = "EtudesVisibility";
        private bool _etudesVisibility;
        public bool EtudesVisibility
        {
            get
            {
                return _etudesVisibility;
            }
            set
            {
                if (_etudesVisibility == value)
                {
                    return;
                }

                _etudesVisibility = value;
                RaisePropertyChanged(EtudesVisibilityPropertyName);
            }
        }

        public const string MadelinVisibilityPropertyName = "MadelinVisibility";
        private bool _madelinVisibility;
        public bool MadelinVisibility
        {
            get
            {
                return _madelinVisibility;
            }
            set
            {
                if (_madelinVisibility == value)
                {
                    return;
                }

                _madelinVisibility = value;
                RaisePropertyChanged(MadelinVisibilityPropertyName);
            }
        }

        #region QuestionsProperties
        /// <summary>
        /// References to the displayed question objects, captured by GererConditionsAffichage.
        /// Their Result strings feed validation and the quarter counts, so they must be set before
        /// IsValid or AfficherRachatPrixUnitaire runs.
        /// </summary>
        public const string Q1811PropertyName = "Q1811";
        private QuestionBase _q1811;
        public QuestionBase Q1811
        {
            get
            {
                return _q1811;
            }
            set
            {
                if (_q1811 == value)
                {
                    return;
                }

                _q1811 = value;
                RaisePropertyChanged(Q1811PropertyName);
            }
        }

        public const string Q1724PropertyName = "Q1724";
        private QuestionBase _q1724;
        public QuestionBase Q1724
        {
            get
            {
                return _q1724;
            }
            set
            {
                if (_q1724 == value)
                {
                    return;
                }

                _q1724 = value;
                RaisePropertyChanged(Q1724PropertyName);
            }
        }

        public const string Q1904PropertyName = "Q1904";
        private QuestionBase _q1904;
        public QuestionBase Q1904
        {
            get
            {
                return _q1904;
            }
            set
            {
                if (_q1904 == value)
                {
                    return;
                }

                _q1904 = value;
                RaisePropertyChanged(Q1904PropertyName);
            }
        }

        public const string Q1469PropertyName = "Q1469";
        private QuestionBase _q1469;
        public QuestionBase Q1469
        {
            get
            {
                return _q1469;
            }
            set
            {
                if (_q1469 == value)
                {
                    return;
                }

                _q1469 = value;
                RaisePropertyChanged(Q1469PropertyName);
            }
        }

        public const string Q1472PropertyName = "Q1472";
        private QuestionBase _q1472;
        public QuestionBase Q1472
        {
            get
            {
                return _q1472;
            }
            set
            {
                if (_q1472 == value)
                {
                    return;
                }

                _q1472 = value;
                RaisePropertyChanged(Q1472PropertyName);
            }
        }

        public const string Q1473PropertyName = "Q1473";
        private QuestionBase _q1473;
        public QuestionBase Q1473
        {
            get
            {
                return _q1473;
            }
            set
            {
                if (_q1473 == value)
                {
                    return;
                }

                _q1473 = value;
                RaisePropertyChanged(Q1473PropertyName);
            }
        }

        public const string Q1474PropertyName = "Q1474";
        private QuestionBase _q1474;
        public QuestionBase Q1474
        {
            get
            {
                return _q1474;
            }
            set
            {
                if (_q1474 == value)
                {
                    return;
                }

                _q1474 = value;
                RaisePropertyChanged(Q1474PropertyName);
            }
        }
        #endregion // QuestionsProperties

        /// <summary>
        /// Created once, on first access, and bound to the async handler. It has no can-execute
        /// predicate.
        /// </summary>
        private RelayCommand _calculerRachatCommand;
        public RelayCommand CalculerRachatCommand
        {
            get
            {
                return _calculerRachatCommand ?? (_calculerRachatCommand = new RelayCommand(ExecuteCalculerRachatCommand));
            }
        }

        /// <summary>
        /// Set after the first successful calculation. From then on IsValid returns true at once,
        /// without checking any rule, except during a calculation, which still checks them all.
        /// Nothing in NavigateLoaded resets it.
        /// </summary>
        public bool EstCalculer { get; set; }

        /// <summary>
        /// Runs the calculation on a pool thread and goes back through the dispatcher for every
        /// step that touches bound properties or the dialog service. The order matters: derived
        /// answers go into the copy, screen answers are collected and merged, counts are read,
        /// validation runs, and only then are the bought quarters added and sent. Any exception is
        /// logged and the busy state is lifted. Being async void, it cannot be awaited by callers.
        /// </summary>
        private async void ExecuteCalculerRachatCommand()
        {
            try
            {
                // Busy text, busy flag and window opacity are set before the background work
                // starts, so the overlay covers the screen during the request.
                TextIsBusy = "Calculs en cours...";
                IsBusy = true;
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                await Task.Run(async () =>
                {
                    // Set before validation so that IsValid does not ask for a prior calculation
                    // while this one is running.
                    IsCalculating = true;

                    // The study is copied so the extra answers and career entries go into the copy
                    // sent to the calculation. The copy's current hypothesis is found by matching
                    // Id among the copy's own hypotheses.
                    var etudeRachat = (Etude)Item.Clone();
                    etudeRachat.HypotheseEnCours = etudeRachat.Hypothese.FirstOrDefault(hyp => hyp.Id == Item.HypotheseEnCours.Id);

                    // Adds derived answers to the copy: the liberal-profession list value, the
                    // aligned-regime list value, the buy-back flag with the first regime, and the
                    // average self-employed income.
                    AjouterReponsesPourCalcul(ref etudeRachat);

                    // Reads the screen answers and the requested total on the UI thread, because
                    // both go through the bound question objects.
                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        GetEcranReponsesDatas(_dataService, CODE_ECRAN);
                        NbreTotalTrimestresRachetes = GetSommeDesTrimRachatsTotal();
                    });

                    // Called with Item's current answers, which now include what was typed on
                    // screen, and the copy's hypothesis, so the request built later carries those
                    // answers.
                    ReponseHelper.MettreAJourOuAjouterReponseHypothese(Item.HypotheseEnCours.Reponses.ToList(), etudeRachat.HypotheseEnCours);

                    double nbreTrimestresEtude = 0;
                    double nbreTrimestresFillon = 0;
                    double nbreTrimestresMadelin = 0;
                    double nbreTrimestresApprenti = 0;
                    double nbreTrimestresFillonPL = 0;
                    Regime regimeEtude = null;
                    Regime regimeFillon = null;
                    Regime regimeFillonPL = null;
                    Regime regimeApprenti = null;
                    Regime regimeMadelin = null;

                    // Counts per kind come from Item's answers, and a missing answer gives 0. Each
                    // kind also gets the regime that its added career entries will carry.
                    RemplirDonneesNecessairesAuxCalculs(ref nbreTrimestresEtude, ref nbreTrimestresFillon, ref nbreTrimestresMadelin, ref nbreTrimestresApprenti, ref nbreTrimestresFillonPL,
                        ref regimeEtude, ref regimeFillon, ref regimeFillonPL, ref regimeApprenti, ref regimeMadelin);

                    var validOk = false;
                    // Validation is awaited inside the dispatcher call, and the outer await waits
                    // for the task that call returns. As a result validOk is final before it is
                    // tested below.
                    await Application.Current.Dispatcher.Invoke<Task>(async () =>
                    {
                        validOk = await IsValid();
                        if (!validOk)
                        {
                            // On failure the dialog shows the last failed rule and the busy flag
                            // is cleared. Either way, IsCalculated ends up equal to validOk.
                            _dialogService.ShowMessageBox(this, _messageError, "Validation", MessageBoxButton.OK);
                            IsBusy = false;
                            IsCalculated = false;
                        }

                        IsCalculated = validOk;
                        IsCalculating = false;
                    });

                    // Stops here when validation fails: the copy is never sent and the previous
                    // results stay on screen.
                    if (!validOk)
                    {
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                        return;
                    }

                    // Runs only after validation passes. The bought quarters go into the copy's
                    // career one kind at a time, in a fixed order: Madelin, Fillon, Fillon PL,
                    // apprenticeship, studies. Later kinds see the entries added by earlier ones.
                    IntegrationTrimestresRachetes(etudeRachat, nbreTrimestresMadelin, nbreTrimestresFillon, nbreTrimestresFillonPL, nbreTrimestresApprenti, nbreTrimestresEtude,
                        regimeMadelin, regimeFillon, regimeFillonPL, regimeApprenti, regimeEtude);

                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        CurrentProgress = 0;
                    });

                    // The token is passed to the request, and nothing in this method cancels it.
                    var cancellationTokenSource = new CancellationTokenSource();
                    // Because this Progress is created on a pool thread, it captures no UI
                    // synchronisation context, and its callback runs on a pool thread.
                    var progress = new Progress<double>((percents) =>
                    {
                        CurrentProgress = (int)percents;
                    });

                    var client = _dataService.GetClient(Item.IdClient);
                    // The formatter takes the copy's answers, career years, current hypothesis and
                    // client, plus the future-quarter validation value. The false flag and the
                    // copy itself are passed as they stand.
                    var formatter = new CalculRetraiteJsonFormatter(etudeRachat.Reponses, etudeRachat.AnneeCarrieres.ToList(), etudeRachat.HypotheseEnCours, etudeRachat.IdClientNavigation, false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, etudeRachat);

                    // Needs the client's birth date; reading .Value on a client without one
                    // throws, and the catch handles it.
                    var result = await aps.SendHypothesisCalculationDataAsync(formatter, client.DateDeNaissance.Value, etudeRachat.HypotheseEnCours.DateDebutHypothese, progress, cancellationTokenSource.Token);

                    // Only the first result is used. Its rubriques give the costs, and its pension
                    // and liquidation rate give the "with buy-back" side.
                    var resultatAvecRachat = result.FirstOrDefault();
                    var rubriquesCalculees = result.FirstOrDefault().Rubrique;

                    Application.Current.Dispatcher.Invoke(() =>
                    {
                        // Each figure is read from the rubrique with the given Id. An absent
                        // rubrique, or one with an empty value, gives 0.
                        BRCE_Cout_Rachat_Trim_Apprenti = GetRubrique(rubriquesCalculees, 439684);
                        BRCE_Cout_Rachat_Trim_Apprenti_Total = GetRubrique(rubriquesCalculees, 439688);
                        BRCE_Cout_Rachat_Trim_Etude_Supp = GetRubrique(rubriquesCalculees, 484689);
                        BRCE_Cout_Rachat_Trim_Etude_Supp_Total = GetRubrique(rubriquesCalculees, 484918);
                        BRCE_Cout_Rachat_Trim_Fillon = GetRubrique(rubriquesCalculees, 439711);
                        BRCE_Cout_Rachat_Trim_Fillon_Total = GetRubrique(rubriquesCalculees, 439716);
                        BRCE_Cout_Rachat_Trim_Madelin_RSI = GetRubrique(rubriquesCalculees, 439721);
                        BRCE_Cout_Rachat_Trim_Madelin_RSI_Total = GetRubrique(rubriquesCalculees, 439724);
                        BRCE_Cout_Rachat_Trim_Fillon_PL = GetRubrique(rubriquesCalculees, 505947);
                        BRCE_Cout_Rachat_Trim_Fillon_PL_Total = BRCE_Cout_Rachat_Trim_Fillon_PL * nbreTrimestresFillonPL;

                        // Answer 768 must exist in the copy. Its value becomes the income base of
                        // the tax figures.
                        RevenuAnnuelActuel = (long)ConversionHelper.ConvertStringToDouble(etudeRachat.Reponses.FirstOrDefault(r => r.CodeQuestion == 768).Valeur);
                        // Adds the apprenticeship, studies, Madelin, Fillon and Fillon PL totals, for
                        // example 4 000 + 0 + 6 000 + 2 000 + 0 = 12 000.
                        CoutRachatTotal = BRCE_Cout_Rachat_Trim_Apprenti_Total + BRCE_Cout_Rachat_Trim_Etude_Supp_Total + BRCE_Cout_Rachat_Trim_Madelin_RSI_Total + BRCE_Cout_Rachat_Trim_Fillon_Total + BRCE_Cout_Rachat_Trim_Fillon_PL_Total;
                        MontantRetraiteAvecRachat = (double)result.FirstOrDefault().MontantPension.Value;

                        // The "before" rate comes from the first stored result of Item's
                        // hypothesis, and the "after" rate from this run.
                        SetTauxLiquidation((double)Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().TauxLiquidation.Value, (double)resultatAvecRachat.TauxLiquidation.Value);

                        // The chart kept for saving is made visible before the charts are rendered
                        // to files.
                        VisibilityGraphTauxPourSauvegarde = Visibility.Visible;
                        // Also computes EconomieImpot, which the payback formula below needs.
                        RemplirGraphiques(RevenuAnnuelActuel);

                        // Invoke called from the UI thread runs its delegate at once, so both PNG
                        // files are written before the payback period is computed.
                        Application.Current.Dispatcher.Invoke(() =>
                        {
                            SaveGraphics(GraphRachatTaux, GraphRachatTauxPropertyName);
                            SaveGraphics(GraphRachatImpot, GraphRachatImpotPropertyName);
                        });

                        // Example: cost 12 000, tax saving 3 600 and a pension gain of 600 a year
                        // give (12 000 − 3 600) / 600 = 14. A gain of zero or less gives 0, so
                        // there is never a division by zero.
                        AmortissementRachat = MontantRetraiteAvecRachat - MontantRetraiteSansRachat <= 0 ? 0 : (int)Math.Round((CoutRachatTotal - EconomieImpot) / (MontantRetraiteAvecRachat - MontantRetraiteSansRachat));
                        // The panels follow the period: any positive period shows the "impact"
                        // panel, and exactly 0 shows the "no impact" panel.
                        VisibilityIncidenceRetraite = AmortissementRachat > 0;
                        VisibilityAucuneIncidenceRetraite = AmortissementRachat == 0;

                        AfficherRachatPrixUnitaire();
                        // Writes the figures into report rubriques of the first hypothesis result,
                        // and then the study is saved.
                        FillRubriqueForRapport();

                        _dataService.SauvegarderEtude(Item, false, true);

                        IsBusy = false;
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    });

                    // EstCalculer makes later IsValid calls outside a calculation pass at once, and
                    // the new snapshot makes the answers just used count as unchanged.
                    EstCalculer = true;
                    RefreshOldValues();
                });
            }
            catch (Exception ex)
            {
                // Any failure in the background work ends here, for example a missing answer or a
                // missing result. The error is logged, no dialog is shown, and the overlay is
                // lifted.
                LogHelper.MessageError(ex);
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }
        }

        /// <summary>
        /// Reads the requested counts from Item's answers: 1472 for studies, 1724 for Fillon, 1473
        /// for Madelin, 1469 for apprenticeship and 1904 for Fillon PL. A missing answer gives 0,
        /// and that kind is skipped later. Studies, Fillon and Fillon PL share RACHAT_TX,
        /// apprenticeship uses RACHAT_TX_DUREE and Madelin uses RACHAT_MADELIN. These are the
        /// acronyms the Fillon and Madelin steps leave out when they look for gaps.
        /// </summary>
        private void RemplirDonneesNecessairesAuxCalculs(ref double nbreTrimestresEtude_temp, ref double nbreTrimestresFillon_temp, ref double nbreTrimestresMadelin_temp, ref double nbreTrimestresApprenti_temp, ref double nbreTrimestresFillonPL_temp,
            ref Regime regime_Competent_Etude, ref Regime regime_Competent_Fillon, ref Regime regime_Competent_FillonPL, ref Regime regime_Competent_Apprenti, ref Regime regime_Competent_Madelin)
        {
            var valeurEtude = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1472)?.Valeur;
            nbreTrimestresEtude_temp = valeurEtude != null ? ConversionHelper.ConvertStringToDouble(valeurEtude) : 0;

            var valeurFillon = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1724)?.Valeur;
            nbreTrimestresFillon_temp = valeurFillon != null ? ConversionHelper.ConvertStringToDouble(valeurFillon) : 0;

            var valeurMadelin = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1473)?.Valeur;
            nbreTrimestresMadelin_temp = valeurMadelin != null ? ConversionHelper.ConvertStringToDouble(valeurMadelin) : 0;

            var valeurApprenti = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1469)?.Valeur;
            nbreTrimestresApprenti_temp = valeurApprenti != null ? ConversionHelper.ConvertStringToDouble(valeurApprenti) : 0;

            var valeurFillonPL = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1904)?.Valeur;
            nbreTrimestresFillonPL_temp = valeurFillonPL != null ? ConversionHelper.ConvertStringToDouble(valeurFillonPL) : 0;

            regime_Competent_Etude = _dataService.GetRegime("RACHAT_TX");
            regime_Competent_Fillon = _dataService.GetRegime("RACHAT_TX");
            regime_Competent_FillonPL = _dataService.GetRegime("RACHAT_TX");
            regime_Competent_Apprenti = _dataService.GetRegime("RACHAT_TX_DUREE");
            regime_Competent_Madelin = _dataService.GetRegime("RACHAT_MADELIN");
        }

        /// <summary>
        /// A kind is handled only when its count is above zero. Fillon PL goes through the Fillon
        /// path, with its own regime.
        /// </summary>
        private void IntegrationTrimestresRachetes(Etude item_rachat, double nbreTrimestresMadelin_temp, double nbreTrimestresFillon_temp, double nbreTrimestresFillonPL_temp, double nbreTrimestresApprenti_temp, double nbreTrimestresEtude_temp,
            Regime regime_Competent_Madelin, Regime regime_Competent_Fillon, Regime regime_Competent_FillonPL, Regime regime_Competent_Apprenti, Regime regime_Competent_Etude)
        {
            if (nbreTrimestresMadelin_temp > 0)
            {
                IntegrationTrimestresRachetesDansAC(nbreTrimestresMadelin_temp, ETypeRachat.Madelin, regime_Competent_Madelin, ref item_rachat);
            }

            if (nbreTrimestresFillon_temp > 0)
            {
                IntegrationTrimestresRachetesDansAC(nbreTrimestresFillon_temp, ETypeRachat.Fillon, regime_Competent_Fillon, ref item_rachat);
            }

            if (nbreTrimestresFillonPL_temp > 0)
            {
                IntegrationTrimestresRachetesDansAC(nbreTrimestresFillonPL_temp, ETypeRachat.Fillon, regime_Competent_FillonPL, ref item_rachat);
            }

            if (nbreTrimestresApprenti_temp > 0)
            {
                IntegrationTrimestresRachetesDansAC(nbreTrimestresApprenti_temp, ETypeRachat.Apprenti, regime_Competent_Apprenti, ref item_rachat);
            }

            if (nbreTrimestresEtude_temp > 0)
            {
                IntegrationTrimestresRachetesDansAC(nbreTrimestresEtude_temp, ETypeRachat.Etude, regime_Competent_Etude, ref item_rachat);
            }
        }

        /// <summary>
        /// Apprenticeship and studies share one path, which fills the start of the career and adds
        /// years before it. Fillon fills gaps across the career, and Madelin fills only recent
        /// self-employed gaps.
        /// </summary>
        private void IntegrationTrimestresRachetesDansAC(double nbreTrimestres, ETypeRachat typeRachat, Regime regime_Competent_Du_Rachat, ref Etude item_rachat)
        {
            switch (typeRachat)
            {
                case ETypeRachat.Apprenti:
                case ETypeRachat.Etude:
                    IntegrationTrimestresRachetesEtudesDansAC(nbreTrimestres, regime_Competent_Du_Rachat, ref item_rachat);
                    break;
                case ETypeRachat.Fillon:
                    IntegrationTrimestresRachetesFillonDansAC(nbreTrimestres, regime_Competent_Du_Rachat, ref item_rachat);
                    break;
                case ETypeRachat.Madelin:
                    IntegrationTrimestresRachetesMadelinDansAC(nbreTrimestres, regime_Competent_Du_Rachat, ref item_rachat);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Tops up the earliest career year to 4 quarters, then adds years before it, until the
        /// requested count is used up. Example: the first year N holds 2 quarters and 5 are
        /// requested. The first pass adds 2 to year N, leaving 3. On the next pass year N sums to
        /// 4, so year N−1 gets 3 and the loop ends.
        /// </summary>
        private void IntegrationTrimestresRachetesEtudesDansAC(double nbreTrimestres_temp, Regime regime_Competent_Du_Rachat, ref Etude item_rachat)
        {
            if (Item.AnneeCarrieres == null) { return; }

            do
            {
                // Recomputed on every pass, so a year added by the previous pass becomes the new
                // first year. The copy must hold at least one career year.
                var firstAcAnnee = item_rachat.AnneeCarrieres.OrderBy(ac => ac.Annee).FirstOrDefault().Annee;

                var nbreTrimestresInFirstAcAnnee = 0;
                item_rachat.AnneeCarrieres.Where(ac => ac.Annee == firstAcAnnee).ForEach(ac =>
                {
                    nbreTrimestresInFirstAcAnnee += ac.Trimestres;
                });

                var premiereAnneeCarriere = item_rachat.AnneeCarrieres.OrderBy(ac => ac.Annee).FirstOrDefault();

                // The in-year branch needs both conditions: the first entry and the whole first
                // year must each hold fewer than 4 quarters. Once the added entries bring the year
                // to 4, the code moves on to earlier years.
                if (premiereAnneeCarriere?.Trimestres < 4 && nbreTrimestresInFirstAcAnnee < 4)
                {
                    // Takes the smaller of the year's missing quarters and the remaining count.
                    // For example, 3 missing and 2 remaining gives 2.
                    var trimestres = 4 - nbreTrimestresInFirstAcAnnee < nbreTrimestres_temp ? 4 - nbreTrimestresInFirstAcAnnee : (int)nbreTrimestres_temp;

                    // Every added studies or apprenticeship entry gets
                    // IdRegimeRattachementAutreSituation 18 and the regime passed in.
                    item_rachat.AnneeCarrieres.Add(new AnneeCarriere
                    {
                        Annee = premiereAnneeCarriere.Annee,
                        Regime = regime_Competent_Du_Rachat,
                        IdRegimeRattachementAutreSituation = 18,
                        Trimestres = trimestres
                    });

                    nbreTrimestres_temp -= trimestres;
                }
                else
                {
                    // Adds a year just before the first one, with up to 4 quarters. With 6
                    // remaining, it adds 4 now and 2 on the next pass.
                    var trimestres = nbreTrimestres_temp >= 4 ? 4 : (int)nbreTrimestres_temp;

                    item_rachat.AnneeCarrieres.Add(new AnneeCarriere
                    {
                        Annee = firstAcAnnee - 1,
                        Regime = regime_Competent_Du_Rachat,
                        IdRegimeRattachementAutreSituation = 18,
                        Trimestres = trimestres
                    });

                    nbreTrimestres_temp -= trimestres;
                }
            } while (nbreTrimestres_temp > 0);
        }

        /// <summary>
        /// Builds a candidate list from two helpers: years reported as missing, and years with gaps
        /// among entries that are not from a buy-back regime. Candidates other than SSICO or SSIART
        /// entries are taken in year order, and each gets an added entry of up to 4 minus its
        /// quarters, until the requested count is spent. The added entries are attached to the
        /// regime chosen by answer 1883.
        /// </summary>
        private void IntegrationTrimestresRachetesFillonDansAC(double nbreTrimestres_temp, Regime regime_Competent_Du_Rachat, ref Etude item_rachat)
        {
            // Answer 1883 is the list value written by AjouterReponsesLURAPourCalcul. A missing or
            // unknown value maps to RG.
            var regimeRattachement = Get_Acronyme_Regime(item_rachat.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1883)?.Valeur);

            var acACompleterFillon = new List<AnneeCarriere>();
            RetraiteHelper.GetAnneesCarriereManquantes(item_rachat.AnneeCarrieres.ToList()).ForEach(ac => acACompleterFillon.Add(ac));
            RetraiteHelper.GetAnnneesCarrieresWithTrimestresLacunaires(item_rachat.AnneeCarrieres
                .Where(ac => ac.Regime.Acronyme != "RACHAT_TX" && ac.Regime.Acronyme != "RACHAT_TX_DUREE" && ac.Regime.Acronyme != "RACHAT_MADELIN").ToList())
                .ForEach(ac => acACompleterFillon.Add(ac));

            foreach (var ac in acACompleterFillon.Where(ac => ac.Regime.Acronyme != "SSICO" && ac.Regime.Acronyme != "SSIART").OrderBy(ac => ac.Annee))
            {
                // Example: with 5 remaining, a candidate holding 1 quarter gets 3, leaving 2. The
                // next candidate, holding 0, gets 2, leaving −2, and later candidates add nothing.
                var trimestresManquants = 4 - ac.Trimestres;

                if (nbreTrimestres_temp > 0)
                {
                    item_rachat.AnneeCarrieres.Add(new AnneeCarriere
                    {
                        IdRegimeRattachementAutreSituation = regimeRattachement.Id,
                        Regime = regime_Competent_Du_Rachat,
                        Trimestres = nbreTrimestres_temp >= trimestresManquants ? trimestresManquants : (int)nbreTrimestres_temp,
                        Annee = ac.Annee
                    });

                    nbreTrimestres_temp -= trimestresManquants;
                }
            }
        }

        /// <summary>
        /// Same filling scheme as Fillon, limited to SSIART or SSICO years from N−6 onward, where N
        /// is the current year. Each added entry references the regime Id of its candidate year.
        /// </summary>
        private void IntegrationTrimestresRachetesMadelinDansAC(double nbreTrimestres_temp, Regime regime_Competent_Du_Rachat, ref Etude item_rachat)
        {
            var acACompleterMadelin = new List<AnneeCarriere>();
            RetraiteHelper.GetAnneesCarriereManquantes(item_rachat.AnneeCarrieres.ToList())
                .Where(ac => ac.Annee >= DateTime.Now.Year - 6 && (ac.Regime.Acronyme == "SSIART" || ac.Regime.Acronyme == "SSICO"))
                .ForEach(ac => acACompleterMadelin.Add(ac));
            RetraiteHelper.GetAnnneesCarrieresWithTrimestresLacunaires(item_rachat.AnneeCarrieres
                .Where(ac => ac.Regime.Acronyme != "RACHAT_TX" && ac.Regime.Acronyme != "RACHAT_TX_DUREE" && ac.Regime.Acronyme != "RACHAT_MADELIN").ToList())
                .ForEach(ac => acACompleterMadelin.Add(ac));

            // The candidates are filtered again to SSICO or SSIART within the same window, so gap
            // years of other regimes returned by the second helper are left out.
            foreach (var ac in acACompleterMadelin.Where(ac => (ac.Regime.Acronyme == "SSICO" || ac.Regime.Acronyme == "SSIART") && ac.Annee >= DateTime.Now.Year - 6).OrderBy(ac => ac.Annee))
            {
                // When the remaining count equals the missing quarters, the cast branch gives the
                // same number. For example, 2 missing and 2 remaining gives 2.
                var trimestresManquants = 4 - ac.Trimestres;

                if (nbreTrimestres_temp > 0)
                {
                    item_rachat.AnneeCarrieres.Add(new AnneeCarriere
                    {
                        IdRegimeRattachementAutreSituation = ac.Regime.Id,
                        Regime = regime_Competent_Du_Rachat,
                        Trimestres = nbreTrimestres_temp > trimestresManquants ? trimestresManquants : (int)nbreTrimestres_temp,
                        Annee = ac.Annee
                    });

                    nbreTrimestres_temp -= trimestresManquants;
                }
            }
        }

        /// <summary>
        /// Turns a list value into a regime through its acronym, for example "6" gives CIPAV. It
        /// reverses GetValeurIdListeRegimeCompetent, except that "9" always gives CARCDSF-CD, and
        /// values with no case, such as "4", fall back to RG.
        /// </summary>
        private Regime Get_Acronyme_Regime(string valeur)
        {
            switch (valeur)
            {
                case "1":
                    return _dataService.GetRegime("RG");
                case "2":
                    return _dataService.GetRegime("SSICO");
                case "3":
                    return _dataService.GetRegime("SSIART");
                case "9":
                    return _dataService.GetRegime("CARCDSF-CD");
                case "11":
                    return _dataService.GetRegime("CARMF");
                case "25":
                    return _dataService.GetRegime("CARPIMKO");
                case "34":
                    return _dataService.GetRegime("CARPV");
                case "12":
                    return _dataService.GetRegime("CAVAMAC");
                case "26":
                    return _dataService.GetRegime("CAVOM");
                case "10":
                    return _dataService.GetRegime("CAVP");
                case "6":
                    return _dataService.GetRegime("CIPAV");
                case "8":
                    return _dataService.GetRegime("CNBF");
                case "7":
                    return _dataService.GetRegime("CPRN");
                case "5":
                    return _dataService.GetRegime("CAVEC");
                default:
                    return _dataService.GetRegime("RG");
            }
        }

        /// <summary>
        /// Stores the figures as calculated rubriques for the report, with rates turned into
        /// fractions: 62.5 becomes 0.625. ToString uses the current culture, so the decimal
        /// separator follows the machine settings.
        /// </summary>
        private void FillRubriqueForRapport()
        {
            CreateOrUpdateRubrique("VNextRachat_EconomieImpot", ETypeResultat.Euros, EconomieImpot.ToString());
            CreateOrUpdateRubrique(VNextRachat_CoutTotal, ETypeResultat.Euros, CoutRachatTotal.ToString());
            CreateOrUpdateRubrique("VNextRachat_TauxLiquidation_AvtRachat", ETypeResultat.Pourcentage, (Taux_Liquidation_Avant_Rachat / 100).ToString());
            CreateOrUpdateRubrique("VNextRachat_TauxLiquidation_ApresRachat", ETypeResultat.Pourcentage, (Taux_Liquidation_Apres_Rachat / 100).ToString());
            CreateOrUpdateRubrique("VNextRachat_DelaiAmortissement_Rachat", ETypeResultat.Entier, AmortissementRachat.ToString());
            CreateOrUpdateRubrique("VNextRachat_Montant_Pension_Avec_Rachat", ETypeResultat.Euros, MontantRetraiteAvecRachat.ToString());
            CreateOrUpdateRubrique("VNextRachat_Montant_Pension_Sans_Rachat", ETypeResultat.Euros, MontantRetraiteSansRachat.ToString());
        }

        /// <summary>
        /// Updates the rubrique with this code in the first result of the current hypothesis, or
        /// appends a new calculated rubrique. The hypothesis must already hold at least one result.
        /// </summary>
        private void CreateOrUpdateRubrique(string codeRubrique, ETypeResultat typeResultat, string valeur)
        {
            var rubrique = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == codeRubrique);

            if (rubrique != null)
            {
                rubrique.Valeur = valeur;
                return;
            }

            Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.Add(new Rubrique
            {
                CodeRubriqueWelvovo = codeRubrique,
                Valeur = valeur,
                TypeResultat = typeResultat,
                TypeRubrique = ETypeRubrique.Calculee
            });
        }

        /// <summary>
        /// Returns the rate of the band the amount falls in; each band includes its upper bound.
        /// For example, 50 000 gives 0.30, 177 106 gives 0.41, and 11 294 or less gives 0. The
        /// bounds are the same as in CalculerImpot.
        /// </summary>
        public double GetTauxMarginal(double salaire)
        {
            if (salaire > 177106) { return 0.45; }
            if ((salaire > 82341) && (salaire <= 177106)) { return 0.41; }
            if ((salaire > 28797) && (salaire <= 82341)) { return 0.30; }
            if ((salaire > 11294) && (salaire <= 28797)) { return 0.11; }

            return 0;
        }

        /// <summary>
        /// Looks the rubrique up by Id, not by code. An absent rubrique or an empty value gives 0;
        /// any other value is converted with ConversionHelper.
        /// </summary>
        private double GetRubrique(List<Rubrique> listRubriques, int numRubrique)
        {
            double result = 0;

            var valeur = listRubriques.Any(r => r.Id == numRubrique) ? listRubriques.FirstOrDefault(r => r.Id == numRubrique).Valeur : string.Empty;
            if (!string.IsNullOrEmpty(valeur))
            {
                result = ConversionHelper.ConvertStringToDouble(valeur);
            }

            return result;
        }

        /// <summary>
        /// The two list answers, 1908 and 1883, are written first, then the buy-back answers, and
        /// the average income last.
        /// </summary>
        private void AjouterReponsesPourCalcul(ref Etude etude_rachat_temp)
        {
            AjouterReponsesPLPourCalcul(ref etude_rachat_temp);
            AjouterReponsesLURAPourCalcul(ref etude_rachat_temp);
            AjouterReponsesRachatsPourCalcul(ref etude_rachat_temp);
            AjouterReponsesRAMPourCalcul(ref etude_rachat_temp);
        }

        /// <summary>
        /// Sums the revalued income of past SSICO or SSIART entries, divides it by the number of
        /// distinct years and then by 4, and stores the result as answer 785. Example: years N−2
        /// and N−1 with 30 000 and 34 000 give 64 000 / 2 / 4 = 8 000.
        /// </summary>
        private void AjouterReponsesRAMPourCalcul(ref Etude etude_rachat_temp)
        {
            var nbreTrimestres = 0;
            double sommeRevenus = 0;

            var anneesPassees = etude_rachat_temp.AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year);
            var anneesIndependant = new List<int>();

            foreach (var ac in anneesPassees)
            {
                // The test uses Contains, not equality, so any acronym that includes SSICO or
                // SSIART counts.
                if (ac.Regime.Acronyme.Contains("SSICO") || ac.Regime.Acronyme.Contains("SSIART"))
                {
                    if (!anneesIndependant.Contains(ac.Annee))
                    {
                        anneesIndependant.Add(ac.Annee);
                    }

                    nbreTrimestres += ac.Trimestres;
                    sommeRevenus += ac.RevenuRevalorise.HasValue ? (double)ac.RevenuRevalorise.Value : 0;
                }
            }

            // The guard is on quarters, not years. A matching year with 0 quarters still adds to
            // the divisor when other years hold quarters, and nothing is written when no quarters
            // are found.
            if (nbreTrimestres != 0)
            {
                var revenuMoyen = sommeRevenus / anneesIndependant.Count / 4;
                var reponse = new ReponseHypothese { CodeQuestion = 785, Valeur = revenuMoyen.ToString() };

                if (etude_rachat_temp.HypotheseEnCours.Reponses.Any(rep => rep.CodeQuestion == 785))
                {
                    etude_rachat_temp.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 785).Valeur = reponse.Valeur;
                    return;
                }

                etude_rachat_temp.HypotheseEnCours.Reponses.Add(reponse);
            }
        }

        /// <summary>
        /// Reads the regime of the first Item career entry in the liberal-profession group and
        /// writes its list value to answer 1908 of the copy. The answer is updated when it exists
        /// and added otherwise; nothing is written when there is no such entry.
        /// </summary>
        private void AjouterReponsesPLPourCalcul(ref Etude etude_rachat_temp)
        {
            var regimePL = Item.AnneeCarrieres.FirstOrDefault(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.Reg_PL)?.Regime;

            if (regimePL != null)
            {
                var reponse = new ReponseHypothese { CodeQuestion = 1908, TypeReponse = ETypeReponse.Liste, Valeur = GetValeurIdListeRegimeCompetent(regimePL) };

                if (etude_rachat_temp.HypotheseEnCours.Reponses.Any(rep => rep.CodeQuestion == 1908))
                {
                    etude_rachat_temp.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1908).Valeur = reponse.Valeur;
                    return;
                }

                etude_rachat_temp.HypotheseEnCours.Reponses.Add(reponse);
            }
        }

        /// <summary>
        /// Same steps for the aligned-regimes group, written to answer 1883. The Fillon step later
        /// turns that answer back into a regime.
        /// </summary>
        private void AjouterReponsesLURAPourCalcul(ref Etude etude_rachat_temp)
        {
            var regimeLURA = Item.AnneeCarrieres.FirstOrDefault(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.Reg_Aligné)?.Regime;

            if (regimeLURA != null)
            {
                var reponse = new ReponseHypothese { CodeQuestion = 1883, TypeReponse = ETypeReponse.Liste, Valeur = GetValeurIdListeRegimeCompetent(regimeLURA) };

                if (etude_rachat_temp.HypotheseEnCours.Reponses.Any(rep => rep.CodeQuestion == 1883))
                {
                    etude_rachat_temp.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1883).Valeur = reponse.Valeur;
                    return;
                }

                etude_rachat_temp.HypotheseEnCours.Reponses.Add(reponse);
            }
        }

        /// <summary>
        /// Sets answer 1471 to "true" in the copy. Answer 1884 gets the list value of the regime of
        /// the earliest career year, or "0" when the copy has no career. Answer 1811 is handled on
        /// Item, not on the copy.
        /// </summary>
        private void AjouterReponsesRachatsPourCalcul(ref Etude etude_rachat_temp)
        {
            var reponseRachat = new ReponseHypothese();
            reponseRachat.CodeQuestion = 1471;
            reponseRachat.Valeur = "true";

            if (etude_rachat_temp.HypotheseEnCours.Reponses.Any(rep => rep.CodeQuestion == 1471))
            {
                etude_rachat_temp.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1471).Valeur = reponseRachat.Valeur;
            }
            else
            {
                etude_rachat_temp.HypotheseEnCours.Reponses.Add(reponseRachat);
            }

            var regimePremiereAnnee = etude_rachat_temp.AnneeCarrieres?.OrderBy(ac => ac.Annee).FirstOrDefault()?.Regime;

            if (!etude_rachat_temp.HypotheseEnCours.Reponses.Any(rep => rep.CodeQuestion == 1884))
            {
                etude_rachat_temp.HypotheseEnCours.Reponses.Add(new ReponseHypothese { CodeQuestion = 1884, TypeReponse = ETypeReponse.Liste, Valeur = "0" });
            }

            if (regimePremiereAnnee != null)
            {
                etude_rachat_temp.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1884).Valeur = GetValeurIdListeRegimeCompetent(regimePremiereAnnee);
            }

            if (!Item.HypotheseEnCours.Reponses.Any(rep => rep.CodeQuestion == 1811))
            {
                Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese { CodeQuestion = 1811, TypeReponse = ETypeReponse.Liste, Valeur = "0" });
            }

            // On Item, "3" becomes "0". This happens before Item's answers are merged into the
            // copy, so the copy receives "0" as well.
            if (Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1811).Valeur == "3")
            {
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1811).Valeur = "0";
            }
        }

        /// <summary>
        /// Maps an acronym to its list value. Both CARCDSF acronyms give "9", and any unknown
        /// acronym gives "1", the same value as RG.
        /// </summary>
        private string GetValeurIdListeRegimeCompetent(Regime regimeCompetent)
        {
            switch (regimeCompetent.Acronyme)
            {
                case "RG":
                    return "1";
                case "SSICO":
                    return "2";
                case "SSIART":
                    return "3";
                case "CARCDSF-CD":
                case "CARCDSF-SF":
                    return "9";
                case "CARMF":
                    return "11";
                case "CARPIMKO":
                    return "25";
                case "CARPV":
                    return "34";
                case "CAVAMAC":
                    return "12";
                case "CAVOM":
                    return "26";
                case "CAVP":
                    return "10";
                case "CIPAV":
                    return "6";
                case "CNBF":
                    return "8";
                case "CPRN":
                    return "7";
                case "CAVEC":
                    return "5";
                case "MSA":
                    return "4";
                default:
                    return "1";
            }
        }

        /// <summary>
        /// Stores the services. aps receives the web data service that sends the calculation, and
        /// _dataService is assigned here as well.
        /// </summary>
        public RachatCalculViewModel(IDataService dataService, IDialogService dialogService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService) :
            base(dataService, webDataService, notificationService, dataWebApiService)
        {
            Title = "Rachat de trimestres";
            _dataService = dataService;
            _notificationService = notificationService;
            aps = webDataService;
            _dialogService = dialogService;
            _dataWebApiService = dataWebApiService;
        }

        /// <summary>
        /// Définit la conditions d'affichage des questions sur le rachat
        /// </summary>
        private void SetConditionAffichage()
        {
            // The apprenticeship flag is cleared when the client was born in 2014 or later and the
            // client's age is outside Enumerable.Range(20, 65), which covers 20 to 84. This must
            // run before GererConditionsAffichage so the collapse is applied; the client must have
            // a birth date.
            var client = _dataService.GetClient(Item.IdClient);
            var ageClient = GetAgeInYear(client.DateDeNaissance.Value);

            if (client.DateDeNaissance.Value.Year >= 2014 && !Enumerable.Range(20, 65).Contains(ageClient))
            {
                IsRachatApprentissagePossible = false;
            }
        }

        /// <summary>
        /// Adds the missing quarters of each entry in one year to the running total. Entries are
        /// counted one by one, so entries of 2 and 3 quarters in the same year add 2 + 1 = 3.
        /// </summary>
        private void GetNbreTrimestresLacunaires(IGrouping<int, AnneeCarriere> group, ref int trimLacunaires)
        {
            var trimestres = 0;

            group.ForEach(ac =>
            {
                if (ac.Trimestres < 4)
                {
                    trimestres += 4 - ac.Trimestres;
                }
            });

            trimLacunaires += trimestres;
        }

        /// <summary>
        /// retourner le nombre total de trimestres lacunaires, calculé année par année
        /// </summary>
        private int GetNbreTrimestresLacunaires(IEnumerable<AnneeCarriere> listAC)
        {
            // Ordering and grouping do not change the sum: each entry still adds 4 minus its
            // quarters when it has fewer than 4. An empty list gives 0.
            var listAC_grouped_YEAR = listAC.OrderBy(ac => ac.Annee).GroupBy(ac => ac.Annee);

            var trimLacunaires = 0;
            foreach (IGrouping<int, AnneeCarriere> group in listAC_grouped_YEAR)
            {
                var trimestres = 0;

                group.ForEach(ac =>
                {
                    if (ac.Trimestres < 4)
                    {
                        trimestres += 4 - ac.Trimestres;
                    }
                });

                trimLacunaires += trimestres;
            }

            return trimLacunaires;
        }

        /// <summary>
        /// Takes one year off when this year's birthday is still ahead. For example, someone born
        /// on the 20th of a month, checked on the 10th of that month, is counted one year younger.
        /// </summary>
        private int GetAgeInYear(DateTime dateDeNaissance)
        {
            var dateNow = DateTime.Now;
            var year = DateTime.Now.Year - dateDeNaissance.Year;

            if (dateNow.Month - dateDeNaissance.Month < 0) { return year - 1; }

            if ((dateNow.Month - dateDeNaissance.Month == 0) && (dateNow.Day - dateDeNaissance.Day < 0)) { return year - 1; }

            return year;
        }

        /// <summary>
        /// Keeps a reference to each buy-back question and collapses any question whose eligibility
        /// flag is false. Questions with other Ids are ignored.
        /// </summary>
        private void GererConditionsAffichage(QuestionBase question)
        {
            switch (question.QuestionId)
            {
                case 1811:
                    Q1811 = question;
                    break;
                case 1469:
                    Q1469 = question;
                    if (!IsRachatApprentissagePossible) { question.Visibility = Visibility.Collapsed; }
                    break;
                case 1473:
                    Q1473 = question;
                    if (!IsRachatMadelinPossible) { question.Visibility = Visibility.Collapsed; }
                    break;
                case 1472:
                    Q1472 = question;
                    if (!IsRachatEtudePossible) { question.Visibility = Visibility.Collapsed; }
                    break;
                case 1724:
                    Q1724 = question;
                    if (!IsRachatFillonPossible) { question.Visibility = Visibility.Collapsed; }
                    break;
                case 1904:
                    Q1904 = question;
                    if (!IsRachatFillonPLPossible) { question.Visibility = Visibility.Collapsed; }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// With a list, sums the results of the listed questions that exist on screen. Without one,
        /// sums every question except 1469, 1472 and 1811. Example: with the list {1724, 1904} and
        /// results "3" and "2", the sum is 5.
        /// </summary>
        private double GetSommeDesRachats(List<int> numQuestions = null)
        {
            double result = 0;

            var lAllQuestionsToAdd = new List<QuestionBase>();
            if (numQuestions != null)
            {
                foreach (var numQuestion in numQuestions)
                {
                    var question = LesQuestions.FirstOrDefault(q => q.QuestionId == numQuestion);
                    if (question != null) { lAllQuestionsToAdd.Add(question); }
                }
            }
            else
            {
                var questionIdAExclure = new List<int> { 1469, 1472, 1811 };

                lAllQuestionsToAdd = LesQuestions.Where(q => !questionIdAExclure.Contains(q.QuestionId)).ToList();
            }

            foreach (var item in lAllQuestionsToAdd)
            {
                double valResult = ConversionHelper.ConvertStringToDouble(item.Result);
                result += valResult;
            }

            return result;
        }

        /// <summary>
        /// Sums every question result except those of 1474 and 1811. It gives the requested total
        /// and is used by the "at least one quarter" rule.
        /// </summary>
        private double GetSommeDesTrimRachatsTotal()
        {
            double result = 0;

            var questionIdAExclure = new List<int> { 1474, 1811 };
            var lAllQuestionsToAdd = LesQuestions.Where(q => !questionIdAExclure.Contains(q.QuestionId)).ToList();

            foreach (var item in lAllQuestionsToAdd)
            {
                double valResult = ConversionHelper.ConvertStringToDouble(item.Result);
                result += valResult;
            }

            return result;
        }

        /// <summary>
        /// Builds the two rate points and the two tax amounts: tax on the income alone, and tax
        /// with the total cost deducted. Example: income 50 000 and cost 12 000 give 6 786.23 and 3
        /// 186.23, so the saving is 3 600. The old dictionaries are emptied, then replaced.
        /// </summary>
        private void RemplirGraphiques(double revenuAnnuelActuel)
        {
            var dataTaux = new Dictionary<string, double>();
            var dataImpot = new Dictionary<string, double>();

            DataTaux.Clear();
            DataImpot.Clear();

            dataTaux.Add("Taux avant rachat", Taux_Liquidation_Avant_Rachat);
            dataTaux.Add("Taux après rachat", Taux_Liquidation_Apres_Rachat);

            DataTaux = dataTaux;

            ImpotAvtRachat = CalculerImpot(revenuAnnuelActuel, 0d);
            ImpotApresRachat = CalculerImpot(revenuAnnuelActuel, CoutRachatTotal);
            EconomieImpot = ImpotAvtRachat - ImpotApresRachat;

            dataImpot.Add("Impot avant rachat", ImpotAvtRachat);
            dataImpot.Add("Impot après rachat", ImpotApresRachat);

            DataImpot = dataImpot;
        }

        /// <summary>
        /// Reads the five question results into the counts. The Madelin count is forced to 0 when
        /// Madelin is not allowed, and each count above 0 shows its block.
        /// </summary>
        private void AfficherRachatPrixUnitaire()
        {
            NbreTrimApprentissage = GetResultQuestion(Q1469);
            NbreTrimEtude = GetResultQuestion(Q1472);
            NbreTrimMadelin = IsRachatMadelinPossible ? GetResultQuestion(Q1473) : 0;
            NbreTrimFillon = GetResultQuestion(Q1724);
            NbreTrimFillonPL = GetResultQuestion(Q1904);

            ApprentissageVisibility = NbreTrimApprentissage > 0;
            EtudesVisibility = NbreTrimEtude > 0;
            MadelinVisibility = NbreTrimMadelin > 0;
            FillonVisibility = NbreTrimFillon > 0;
            FillonPLVisibility = NbreTrimFillonPL > 0;
        }
        /// <summary>
        /// The question must have been captured by GererConditionsAffichage before this is called.
        /// </summary>
        private double GetResultQuestion(QuestionBase question)
        {
            return ConversionHelper.ConvertStringToDouble(question.Result);
        }

        /// <summary>
        /// Exact equality of the two doubles decides which of the two rate panels is shown.
        /// </summary>
        private void SetTauxLiquidation(double tx_sans_rachat, double tx_avec_rachat)
        {
            Taux_Liquidation_Avant_Rachat = tx_sans_rachat;
            Taux_Liquidation_Apres_Rachat = tx_avec_rachat;

            if (Taux_Liquidation_Avant_Rachat == Taux_Liquidation_Apres_Rachat)
            {
                VisibilityNoEvolutionTaux = Visibility.Visible;
                VisibilityEvolutionTaux = Visibility.Collapsed;
            }
            else
            {
                VisibilityNoEvolutionTaux = Visibility.Collapsed;
                VisibilityEvolutionTaux = Visibility.Visible;
            }
        }

        /// <summary>
        /// Kinds dispatched by IntegrationTrimestresRachetesDansAC. Fillon PL has no kind of its
        /// own and uses Fillon.
        /// </summary>
        enum ETypeRachat { Apprenti, Etude, Fillon, Madelin }

        /// <summary>
        /// Calculer l'impôt sur le revenu selon un barème progressif par tranches
        /// </summary>
        public static double CalculerImpot(double revenuDeBase, double coutRachat)
        {
            // The taxable part is 90 % of the income minus the cost. Bands are cut from the top:
            // each matched band taxes the excess over its lower bound and lowers the rest to that
            // bound, so the next band's test also matches. Example with 50 000 and no cost: (45
            // 000 − 28 797) × 0.30 = 4 860.90, plus 17 503 × 0.11 = 1 925.33, total 6 786.23. A
            // rest of 11 294 or less gives 0.
            double reste = (revenuDeBase * 0.9) - coutRachat;
            double plarge = 0;
            double grande = 0;
            double mediana = 0;
            double tperte = 0;

            if (reste > 177106) { plarge = ((reste - 177106) * 0.45); reste = 177106; }
            if ((reste > 82341) && (reste <= 177106)) { grande = ((reste - 82341) * 0.41); reste = 82341; }
            if ((reste > 28797) && (reste <= 82341)) { mediana = ((reste - 28797) * 0.30); reste = 28797; }
            if ((reste > 11294) && (reste <= 28797)) { tperte = ((reste - 11294) * 0.11); }

            return plarge + grande + mediana + tperte;
        }

        /// <summary>
        /// Nettoyer l'ensemble des données
        /// </summary>
        public void ClearDatas()
        {
            AmortissementRachat = 0;
            ImpotAvtRachat = 0;
            ImpotApresRachat = 0;
            Taux_Liquidation_Avant_Rachat = 0;
            Taux_Liquidation_Apres_Rachat = 0;
            RevenuAnnuelActuel = 0;
            NbreTrimApprentissage = 0;
            BRCE_Cout_Rachat_Trim_Apprenti = 0;
            NbreTrimEtude = 0;
            BRCE_Cout_Rachat_Trim_Etude_Supp = 0;
            NbreTrimMadelin = 0;
            BRCE_Cout_Rachat_Trim_Madelin_RSI = 0;
            NbreTrimFillon = 0;
            NbreTrimFillonPL = 0;
            BRCE_Cout_Rachat_Trim_Fillon = 0;
            CoutRachatTotal = 0;
            EconomieImpot = 0;
            MontantRetraiteSansRachat = 0;
            MontantRetraiteAvecRachat = 0;
            BRCE_Cout_Rachat_Trim_Fillon_PL = 0;
            // Clear empties the current dictionaries in place, so no change notification is raised
            // for them.
            DataImpot.Clear();
            DataTaux.Clear();
            IsCalculated = false;
        }

        /// <summary>
        ///  Actions à effectuer à l'arrivée sur l'écran.
        /// </summary>
        public async override void NavigateLoaded()
        {
            // Arrival sequence: answers 1903, 1905 and 1906 are written, the old values are
            // snapshotted, answer 1811 gets its default, stored results are reloaded, then the
            // questions are built and the visibility rules applied.
            App.InsightHelper.TrackPageView(new PageViewTelemetry("RachatCalcul"));

            VisibilityGraphTauxPourSauvegarde = Visibility.Collapsed; //On cache par defaut le graphique pour la sauvegarde

            #region Logic application de la question 1903

            // Answer 1903 is 1 when every past career entry has the same regime Id, and 0
            // otherwise.
            if (IsCarriereMonoRegime(Item.AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year).ToList()))
            {
                CreateOrUpdateReponse(1903, 1);
            }
            else
            {
                CreateOrUpdateReponse(1903, 0);
            }

            #endregion

            #region Logic application de la question 1905

            // Answer 1905 is 1 when answer 1904 holds more than 0, and 0 otherwise; a missing
            // answer counts as "0".
            var reponseNbreTrimestresFillon = ConversionHelper.ConvertStringToDouble(Item.HypotheseEnCours.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == 1904)?.Valeur ?? "0");
            if (reponseNbreTrimestresFillon > 0)
            {
                CreateOrUpdateReponse(1905, 1);
            }
            else
            {
                CreateOrUpdateReponse(1905, 0);
            }
            #endregion

            #region Logic application de la question 1906

            // Answer 1906 follows answer 1896 in the same way.
            var reponseNbreTrimestresFillonPL = ConversionHelper.ConvertStringToDouble(Item.HypotheseEnCours.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == 1896)?.Valeur ?? "0");
            if (reponseNbreTrimestresFillonPL > 0)
            {
                CreateOrUpdateReponse(1906, 1);
            }
            else
            {
                CreateOrUpdateReponse(1906, 0);
            }
            #endregion

            // The snapshot is taken before answer 1811 gets its default. When that answer did not
            // exist, the added "3" differs from the stored null, and IsReponsesModifiees reports a
            // change.
            RefreshOldValues();

            LesQuestions?.Clear();

            // Answer 1811 is created with "3", or set to "3" when empty.
            // AjouterReponsesRachatsPourCalcul later turns "3" into "0" on Item.
            if (Item.HypotheseEnCours.Reponses.FirstOrDefault(r => r.CodeQuestion == 1811) == null)
            {
                Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(1811, "3"));
            }

            if (string.IsNullOrEmpty(Item.HypotheseEnCours.Reponses.FirstOrDefault(r => r.CodeQuestion == 1811).Valeur))
            {
                Item.HypotheseEnCours.Reponses.FirstOrDefault(r => r.CodeQuestion == 1811).Valeur = "3";
            }

            // Resets the displayed figures first, then either shows the stored results or adds the
            // gap-quarter answers.
            ReloadDatas();

            NbreTrimestresLacunairesMadelin = 0;
            NbreDeTrimestresLacunairesFillon = 0;

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TextIsBusy = "Chargement des questions...";
            IsBusy = true;

            // The hypothesis must already hold a result with a pension amount. That amount is the
            // "without buy-back" side of every comparison.
            MontantRetraiteSansRachat = (double)Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().MontantPension.Value;

            ConnexionHelper.VerifyConnexionAndPopup();

            NavigationService.Instance.Title = "Rachat";
            NavigationService.Instance.ToolBarActions = null;

            IsReadOnly = false;

            // Builds the questions for the screen code and hides every group header. Only the
            // questions of the first group are captured and checked for eligibility.
            await FillEcranQuestionsDatas(_dataService, CODE_ECRAN, ETypeQuestionGroup.Optimiseur, null);

            foreach (var questionGroup in LesQuestionsGroup)
            {
                questionGroup.VisibilityHeader = Visibility.Collapsed;
            }

            SetConditionAffichage();
            LesQuestionsGroup.First().Questions.Cast<QuestionBase>().ForEach(q => GererConditionsAffichage(q));

            IsBusy = false;

            base.NavigateLoaded();

            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Counts distinct regime Ids and returns true only when there is exactly one. An empty
        /// list gives false.
        /// </summary>
        private bool IsCarriereMonoRegime(List<AnneeCarriere> anneesCarriere)
        {
            var listRegimesId = new List<long>();
            foreach (var ac in anneesCarriere)
            {
                if (!listRegimesId.Contains(ac.Regime.Id))
                {
                    listRegimesId.Add(ac.Regime.Id);
                }
            }
            return listRegimesId.Count == 1;
        }

        /// <summary>
        /// Takes six snapshots. The restore branch in OnNavigateFrom writes back five of them, all
        /// except apprenticeship.
        /// </summary>
        private void RefreshOldValues()
        {
            OldValueNbreTrimFillon = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1724)?.Valeur;
            OldValueNbreTrimFillonPL = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1904)?.Valeur;
            OldValueNbreTrimMadelin = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1473)?.Valeur;
            OldValueNbreTrimEtude = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1472)?.Valeur;
            OldValueEtudeOui_Non = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1811)?.Valeur;
            OldValueTrimApprentissage = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1469)?.Valeur;
        }

        /// <summary>
        /// Answer 1899 is the tax saving stored by SaveReponses. When it has a value, the earlier
        /// results are shown again. Otherwise the gap-quarter answers built by a new formatter are
        /// merged into the hypothesis.
        /// </summary>
        private void ReloadDatas()
        {
            ClearDatas();

            var valeur_ac_lac = Item.HypotheseEnCours.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == 1899)?.Valeur;
            if (!string.IsNullOrEmpty(valeur_ac_lac))
            {
                DisplayDatas();
            }
            else
            {
                var aps = new CalculRetraiteJsonFormatter();
                ReponseHelper.MettreAJourOuAjouterReponseHypothese(aps.AddReponsesNbretrimestresLacunairesPourRachat(Item.AnneeCarrieres.ToList(), Item.HypotheseEnCours.Reponses.ToList()), Item.HypotheseEnCours);
            }
        }

        /// <summary>
        /// After the stored values are loaded, the rate panels are set and RemplirGraphiques runs
        /// again, which recomputes the two tax amounts and EconomieImpot from the reloaded income
        /// and cost.
        /// </summary>
        private void DisplayDatas()
        {
            DisplayReponsesRachat();

            SetTauxLiquidation(Taux_Liquidation_Avant_Rachat, Taux_Liquidation_Apres_Rachat);
            RemplirGraphiques(RevenuAnnuelActuel);
        }

        /// <summary>
        /// Empty answers are skipped. The first pass takes only the Fillon count; the second maps
        /// each stored code back to its property, the reverse of SaveReponses.
        /// </summary>
        private void DisplayReponsesRachat()
        {
            foreach (Reponse rep in Item.HypotheseEnCours.Reponses)
            {
                if (!string.IsNullOrEmpty(rep.Valeur))
                {
                    var val = ConversionHelper.ConvertStringToDouble(rep.Valeur);

                    if (rep.CodeQuestion == 1724)
                    {
                        NbreTrimFillon = val;
                    }
                }
            }

            foreach (Reponse rep in Item.HypotheseEnCours.Reponses)
            {
                if (!string.IsNullOrEmpty(rep.Valeur))
                {
                    var val = ConversionHelper.ConvertStringToDouble(rep.Valeur);

                    switch (rep.CodeQuestion)
                    {
                        case 1885:
                            ImpotAvtRachat = val;
                            break;
                        case 1886:
                            ImpotApresRachat = val;
                            break;
                        case 1887:
                            Taux_Liquidation_Avant_Rachat = val;
                            break;
                        case 1888:
                            Taux_Liquidation_Apres_Rachat = val;
                            break;
                        case 1889:
                            RevenuAnnuelActuel = (long)val;
                            break;
                        case 1890:
                            NbreTrimApprentissage = val;
                            break;
                        case 1891:
                            BRCE_Cout_Rachat_Trim_Apprenti = val;
                            break;
                        case 1892:
                            NbreTrimEtude = val;
                            break;
                        case 1893:
                            BRCE_Cout_Rachat_Trim_Etude_Supp = val;
                            break;
                        case 1894:
                            NbreTrimMadelin = val;
                            break;
                        case 1895:
                            BRCE_Cout_Rachat_Trim_Madelin_RSI = val;
                            break;
                        case 1897:
                            BRCE_Cout_Rachat_Trim_Fillon = val;
                            break;
                        case 1898:
                            CoutRachatTotal = val;
                            break;
                        case 1899:
                            EconomieImpot = val;
                            break;
                        case 1900:
                            MontantRetraiteSansRachat = val;
                            break;
                        case 1901:
                            MontantRetraiteAvecRachat = val;
                            break;
                        case 1904:
                            NbreTrimFillonPL = val;
                            break;
                        case 1909:
                            BRCE_Cout_Rachat_Trim_Fillon_PL = val;
                            break;
                        default:
                            break;
                    }
                }
            }

            // Same payback formula as after a run. Here, though, the panels follow the pension
            // comparison instead of the period.
            AmortissementRachat = MontantRetraiteAvecRachat - MontantRetraiteSansRachat <= 0 ? 0 : (int)Math.Round((CoutRachatTotal - EconomieImpot) / (MontantRetraiteAvecRachat - MontantRetraiteSansRachat));
            NbreTotalTrimestresRachetes = NbreTrimApprentissage + NbreTrimEtude + NbreTrimFillon + NbreTrimMadelin + NbreTrimFillonPL;
            VisibilityIncidenceRetraite = MontantRetraiteSansRachat < MontantRetraiteAvecRachat;
            VisibilityAucuneIncidenceRetraite = !VisibilityIncidenceRetraite;

            ApprentissageVisibility = NbreTrimApprentissage > 0;
            EtudesVisibility = NbreTrimEtude > 0;
            MadelinVisibility = NbreTrimMadelin > 0;
            FillonVisibility = NbreTrimFillon > 0;
            FillonPLVisibility = NbreTrimFillonPL > 0;
        }

        /// <summary>
        /// After a successful run, career entries with regime Id 11, 12 or 17 are dropped from
        /// Item, then answers and four PNG files are saved, followed by the study and a
        /// notification. Otherwise the snapshotted answers are written back, and each of those five
        /// answers must exist. IsCalculated is cleared in both cases.
        /// </summary>
        public override void OnNavigateFrom()
        {
            base.OnNavigateFrom();

            // nettoie les carrières concernant le rachat ajoutées pour le calcul
            if (IsCalculated)
            {
                var acToRemove = Item.AnneeCarrieres.Where(ac => ac.Regime.Id == 11 || ac.Regime.Id == 12 || ac.Regime.Id == 17);

                // A new collection is built instead of removing in place, so the Where query is
                // read in full while the old list is still unchanged.
                Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(Item.AnneeCarrieres.Except(acToRemove));
                SaveReponses();
                SaveGraphics(GraphRachatImpot, GraphRachatImpotPropertyName);
                SaveGraphics(GraphRachatTaux, GraphRachatTauxPropertyName);
                SaveGraphics(ScreenRachatDetailsResultats, "RachatDetailsResultats");
                SaveGraphics(ScreenRachatTauxLiquidation, ScreenRachatTauxLiquidationPropertyName);

                _dataService.SauvegarderEtude(Item, false, true);

                _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
            }
            else
            {
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1724).Valeur = OldValueNbreTrimFillon;
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1904).Valeur = OldValueNbreTrimFillonPL;
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1473).Valeur = OldValueNbreTrimMadelin;
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1472).Valeur = OldValueNbreTrimEtude;
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1811).Valeur = OldValueEtudeOui_Non;
            }

            IsCalculated = false;
        }

        /// <summary>
        /// Each quarter count is written under two codes, for example 1469 and 1890 for
        /// apprenticeship, so the question answer and the stored result match. Answer 1907 holds
        /// the payback period.
        /// </summary>
        private void SaveReponses()
        {
            //Sauvegarde des différentes réponses pour calcul
            CreateOrUpdateReponse(1885, ImpotAvtRachat);
            CreateOrUpdateReponse(1472, NbreTrimEtude);
            CreateOrUpdateReponse(1892, NbreTrimEtude);
            CreateOrUpdateReponse(1886, ImpotApresRachat);
            CreateOrUpdateReponse(1887, Taux_Liquidation_Avant_Rachat);
            CreateOrUpdateReponse(1888, Taux_Liquidation_Apres_Rachat);
            CreateOrUpdateReponse(1889, RevenuAnnuelActuel);
            CreateOrUpdateReponse(1890, NbreTrimApprentissage);
            CreateOrUpdateReponse(1469, NbreTrimApprentissage);
            CreateOrUpdateReponse(1891, BRCE_Cout_Rachat_Trim_Apprenti);
            CreateOrUpdateReponse(1893, BRCE_Cout_Rachat_Trim_Etude_Supp);
            CreateOrUpdateReponse(1894, NbreTrimMadelin);
            CreateOrUpdateReponse(1473, NbreTrimMadelin);
            CreateOrUpdateReponse(1895, BRCE_Cout_Rachat_Trim_Madelin_RSI);
            CreateOrUpdateReponse(1724, NbreTrimFillon);
            CreateOrUpdateReponse(1897, BRCE_Cout_Rachat_Trim_Fillon);
            CreateOrUpdateReponse(1898, CoutRachatTotal);
            CreateOrUpdateReponse(1899, EconomieImpot);
            CreateOrUpdateReponse(1900, MontantRetraiteSansRachat);
            CreateOrUpdateReponse(1901, MontantRetraiteAvecRachat);
            CreateOrUpdateReponse(1904, NbreTrimFillonPL);
            CreateOrUpdateReponse(1909, BRCE_Cout_Rachat_Trim_Fillon_PL);
            CreateOrUpdateReponse(1907, AmortissementRachat);
        }

        /// <summary>
        /// Stores valeur.ToString() in the current culture; the values are read back with
        /// ConversionHelper.
        /// </summary>
        private void CreateOrUpdateReponse(int numReponse, double valeur)
        {
            var reponse = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == numReponse);

            if (reponse != null)
            {
                Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == numReponse).Valeur = valeur.ToString();
                return;
            }

            Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(numReponse, valeur.ToString()));
        }

        /// <summary>
        /// The file name is the Rachat folder plus name.clientId.studyId.hypothesisId.png, for
        /// example GraphRachatTaux.42.7.3.png, so a later save for the same hypothesis writes the
        /// same name. The folder under the reports path is created when needed.
        /// </summary>
        public void SaveGraphics(Visual ScreenToSave, string graphicName)
        {
            if (ScreenToSave is FrameworkElement element)
            {
                if (element.ActualWidth == 0 || element.ActualHeight == 0) { return; } //Pas de screen, pas de sauvegarde.
            }

            var path = Path.Combine(App.PathRapports, "Rachat");

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            var fileName = string.Format(path + @"\{0}.{1}.{2}.{3}.png", graphicName, Item.IdClient, Item.Id, Item.HypotheseEnCours.Id);

            ScreenshotHelper.CreateBitmapFromVisual(ScreenToSave, fileName);
        }

        /// <summary>
        /// Checks every rule and collects all messages instead of stopping at the first;
        /// _messageError keeps the last one. Rules, in order: answers changed since the last run,
        /// CNBF-excluded gaps, at least one quarter, apprenticeship at most 4, Fillon and Fillon PL
        /// against answer 1896, the 12-quarter caps, Madelin eligibility, gaps against every
        /// request, and gaps without empty years against Madelin, Fillon and Fillon PL.
        /// </summary>
        public async override Task<bool> IsValid()
        {
            // After a first successful calculation every later call outside a calculation returns
            // true here, before any rule is checked; a new calculation still checks every rule.
            if (EstCalculer && !IsCalculating) { return true; }

            List<string> listErrors = new List<string>();

            await base.IsValid();

            // Skipped while a calculation is running, because a run starts from answers that may
            // differ from the snapshot.
            if (!IsCalculating && IsReponsesModifiees())
            {
                _messageError = "Vous devez d'abord effectuer le calcul";
                listErrors.Add(_messageError);
            }

            if (IsTentativeDeRachatCNBF())
            {
                _messageError = "Le nombre de trimestres choisis ne correspond pas aux possibilités de rachat";
                listErrors.Add(_messageError);
            }
            if (GetSommeDesTrimRachatsTotal() == 0)
            {
                _messageError = "Vous devez racheter au moins un trimestres avant de lancer les calculs";
                listErrors.Add(_messageError);
            }

            // Apprenticeship is capped at 4 quarters, so a request of 5 fails.
            if (ConversionHelper.ConvertStringToDouble(Q1469.Result) > 4)
            {
                _messageError = "Le nombre total de trimestres rachetés au titre de l'apprentissage ne peut pas excéder 4 trimestres";
                listErrors.Add(_messageError);
            }
            // Answer 1896 bounds the Fillon and Fillon PL requests together. For example, 1896 at
            // 5 with 3 and 3 requested fails.
            if (ConversionHelper.ConvertStringToDouble(Item.HypotheseEnCours.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == 1896)?.Valeur) < GetSommeDesRachats(new List<int> { 1724, 1904 }))
            {
                _messageError = "Le nombre de trimestres saisi est supérieur au nombre de trimestres rachetables compte tenu de la carrière. Veuillez corriger votre saisie.";
                listErrors.Add(_messageError);
            }

            // Two separate caps of 12: one for Madelin alone, and one for Fillon, studies and
            // Fillon PL together. So 8 Madelin plus 8 others passes.
            if (GetSommeDesRachats(new List<int> { 1473 }) > 12 || GetSommeDesRachats(new List<int> { 1724, 1472, 1904 }) > 12)
            {
                _messageError = "Le nombre total de trimestres rachetés ne peut excéder 12 trimestres";
                listErrors.Add(_messageError);
            }

            int trimestresLacunaires = 0;

            bool isEligibleMadelin = VerificationIsEligibleMadelin(Item.AnneeCarrieres);
            if (ConversionHelper.ConvertStringToDouble(Q1473.Result) > 0 && !isEligibleMadelin)
            {
                _messageError = "Vous n'êtes pas éligible au rachat Madelin";
                listErrors.Add(_messageError);
            }

            // The helper's count for years up to last year is the starting value. The missing
            // quarters of each entry before last year are then added to it.
            trimestresLacunaires = RetraiteHelper.CalculerNbrDeTrimestresLacunairesCarriere(Item.AnneeCarrieres.ToList(), DateTime.Now.Year - 1);
            var listAC_grouped_YEAR = Item.AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year - 1).GroupBy(ac => ac.Annee);

            listAC_grouped_YEAR.ForEach(delegate (IGrouping<int, AnneeCarriere> group)
            {
                GetNbreTrimestresLacunaires(group, ref trimestresLacunaires);
            });

            // Compared with the sum of every requested count except apprenticeship, studies and
            // 1811.
            if (trimestresLacunaires < GetSommeDesRachats())
            {
                _messageError = "Le nombre de trimestres rachetés ne peut pas être supérieur aux nombre de trimestres lacunaires";
                listErrors.Add(_messageError);
            }
            // A second helper count, for years up to last year, caps the Madelin, Fillon and
            // Fillon PL requests together.
            var nombreTrimestresLacuElement = RetraiteHelper.CalculerTrimestresLacunairesSansAnneesLacunaires(Item.AnneeCarrieres.ToList(), DateTime.Now.Year - 1);
            if (nombreTrimestresLacuElement < GetSommeDesRachats(new List<int> { 1473, 1724, 1904 }))
            {
                _messageError = "Le nombre de trimestres saisi est supérieur au nombre de trimestres rachetables compte tenu de la carrière. Veuillez corriger votre saisie.";
                listErrors.Add(_messageError);
            }

            ListErrors = listErrors;

            return !listErrors.Any();
        }

        /// <summary>
        /// Compares raw strings, so "4" against "4.0" counts as a change. Each of the six answers
        /// must exist in the hypothesis.
        /// </summary>
        private bool IsReponsesModifiees()
        {
            if (OldValueEtudeOui_Non != Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1811).Valeur) { return true; }
            if (OldValueNbreTrimEtude != Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1472).Valeur) { return true; }
            if (OldValueNbreTrimFillon != Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1724).Valeur) { return true; }
            if (OldValueNbreTrimFillonPL != Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1904).Valeur) { return true; }
            if (OldValueNbreTrimMadelin != Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1473).Valeur) { return true; }
            if (OldValueTrimApprentissage != Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1469).Valeur) { return true; }

            return false;
        }

        /// <summary>
        /// Counts the missing quarters of past liberal-profession entries other than CNBF, and
        /// reports an attempt when the Fillon PL request is higher. Example: 3 missing quarters and
        /// a request of 4 give true. A null list from the helper gives false.
        /// </summary>
        private bool IsTentativeDeRachatCNBF()
        {
            var anneesCarriereElements = CarriereHelper.GetAnneeCarrierePasseeWhithTrimManquants(Item.AnneeCarrieres.ToList())
                ?.Where(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.Reg_PL);

            if (anneesCarriereElements != null)
            {
                var anneesCarriereFinales = anneesCarriereElements.ToList();

                foreach (var ac in anneesCarriereElements)
                {
                    if (ac.Regime.Acronyme == "CNBF")
                    {
                        anneesCarriereFinales.Remove(ac);
                    }
                }
                var trimeCarriere = GetNbreTrimestresLacunaires(anneesCarriereFinales);
                var nbreTrimChoisis = ConversionHelper.ConvertStringToDouble(Q1904.Result);
                if (trimeCarriere < nbreTrimChoisis) { return true; }
            }

            return false;
        }

        /// <summary>
        /// Eligible when any entry from N−6 to N−1, with N the current year and regime Id 1 or 2,
        /// holds fewer than 4 quarters. A null or empty selection is not eligible.
        /// </summary>
        private bool VerificationIsEligibleMadelin(ObservableCollection<AnneeCarriere> anneeCarrieres)
        {
            var anneeCarrieresMadelinEligibles = anneeCarrieres?.Where(ac => ac.Annee >= DateTime.Now.Year - 6 && ac.Annee < DateTime.Now.Year && (ac.Regime.Id == 1 || ac.Regime.Id == 2)).ToList();

            if (anneeCarrieresMadelinEligibles == null || anneeCarrieresMadelinEligibles.Count == 0)
            {
                return false;
            }

            var anneeCarrieresMadelinTriExecute = new List<AnneeCarriere>();
            foreach (var ac in anneeCarrieresMadelinEligibles)
            {
                if (ac.Trimestres < 4)
                {
                    anneeCarrieresMadelinTriExecute.Add(ac);
                }
            }

            if (anneeCarrieresMadelinTriExecute.Any())
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Shows only the first message collected by IsValid, then clears the list so it is not
        /// shown twice. IsValid must have set ListErrors before this runs.
        /// </summary>
        public override void AfficherErreur()
        {
            base.AfficherErreur();

            if (ListErrors.Any())
            {
                _dialogService.ShowMessageBox(this, ListErrors.FirstOrDefault(), "Validation", MessageBoxButton.OK);
                ListErrors.Clear();
            }
        }
    }
}
