/*
 * Fills a pop-up with future contribution details taken from one simulation result. Init must run
 * first. It stores the window, records a page view, and reads each value from the result's rubric
 * list by numeric Id. It rounds quarter counts to whole numbers and formats amounts as two-decimal
 * currency text. It then assigns these to string properties whose setters notify the view's
 * bindings only when the text changes. A separate rubric decides whether the ASV line is shown,
 * and the close command shuts the stored window and sends a timed telemetry event.
 */
using TortaTix.Wpf.Views.Windows;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Diagnostics;
using System.Linq;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// The view model keeps only display-ready text, no numbers, so every conversion and rounding
    /// happens once in Init and the view simply binds to the resulting strings.
    /// </summary>
    public class PopUpDetailCalculCotisationsFuturesViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// Quarter-count fields start as empty text, so the view shows blanks until Init assigns
        /// them.
        /// </summary>
        string _nombreTrimFutursSalarie = "";
        string _nombreTrimFutursArtisan = "";
        string _nombreTrimFutursCommercant = "";
        string _nombreTrimFutursLiberal = "";
        string _nombreTrimFutursIrcantec = "";
        string _nombreTrimFutursExplAgricole = "";
        /// <summary>
        /// Amount fields receive currency-formatted text from Init, or null when the matching
        /// rubric is absent from the result.
        /// </summary>
        string _totalCotisationsFuturesBase = "";
        string _totalCotisationsFuturesRCO = "";
        string _totalASVCotisationsFutures = "";
        string _MontantAnnuelCotisationsFutures = "";
        string _MontantTotalCotisationsFutures = "";


        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        private RelayCommand _CloseCommand;
        /// <summary>
        /// Set only by Init and used by the close command; invoking the command before Init would
        /// dereference a null window.
        /// </summary>
        CotisationsFuturesDetails CotisationsFuturesDetailsWindow;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                // Created on first read and cached, so every binding that reads CloseCommand gets
                // the same instance.
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(
                    ExecuteCloseCommand));
            }
        }

        private void ExecuteCloseCommand()
        {
            // The stopwatch measures only the window Close call, and the elapsed seconds are
            // passed along with the event as its duration.
            var chrono = Stopwatch.StartNew();
            CotisationsFuturesDetailsWindow.Close();
            chrono.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpDetailCalculCotisationsFuturesViewModel/CloseCommand"), chrono.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Each property-name constant must match its property exactly, because the string passed
        /// to RaisePropertyChanged is what tells bindings which value to refresh.
        /// </summary>
        public const string NombreTrimFutursSalariePropertyName = "NombreTrimFutursSalarie";
        public string NombreTrimFutursSalarie
        {
            get
            {
                return _nombreTrimFutursSalarie;
            }
            set
            {
                // Returning early on equal text keeps PropertyChanged from firing when Init
                // assigns the same value again.
                if (_nombreTrimFutursSalarie == value)
                {
                    return;
                }

                _nombreTrimFutursSalarie = value;
                RaisePropertyChanged(NombreTrimFutursSalariePropertyName);
            }
        }

        public const string NombreTrimFutursArtisanPropertyName = "NombreTrimFutursArtisan";
        public string NombreTrimFutursArtisan
        {
            get
            {
                return _nombreTrimFutursArtisan;
            }
            set
            {
                if (_nombreTrimFutursArtisan == value)
                {
                    return;
                }

                _nombreTrimFutursArtisan = value;
                RaisePropertyChanged(NombreTrimFutursArtisanPropertyName);
            }
        }

        public const string NombreTrimFutursCommercantPropertyName = "NombreTrimFutursCommercant";
        public string NombreTrimFutursCommercant
        {
            get
            {
                return _nombreTrimFutursCommercant;
            }
            set
            {
                if (_nombreTrimFutursCommercant == value)
                {
                    return;
                }

                _nombreTrimFutursCommercant = value;
                RaisePropertyChanged(NombreTrimFutursCommercantPropertyName);
            }
        }

        public const string NombreTrimFutursLiberalPropertyName = "NombreTrimFutursLiberal";
        public string NombreTrimFutursLiberal
        {
            get
            {
                return _nombreTrimFutursLiberal;
            }
            set
            {
                if (_nombreTrimFutursLiberal == value)
                {
                    return;
                }

                _nombreTrimFutursLiberal = value;
                RaisePropertyChanged(NombreTrimFutursLiberalPropertyName);
            }
        }
        public const string NombreTrimFutursIrcantecPropertyName = "NombreTrimFutursIrcantec";
        public string NombreTrimFutursIrcantec
        {
            get
            {
                return _nombreTrimFutursIrcantec;
            }
            set
            {
                if (_nombreTrimFutursIrcantec == value)
                {
                    return;
                }

                _nombreTrimFutursIrcantec = value;
                RaisePropertyChanged(NombreTrimFutursIrcantecPropertyName);
            }
        }
        public const string NombreTrimFutursExplAgricolePropertyName = "NombreTrimFutursExplAgricole";
        public string NombreTrimFutursExplAgricole
        {
            get
            {
                return _nombreTrimFutursExplAgricole;
            }
            set
            {
                if (_nombreTrimFutursExplAgricole == value)
                {
                    return;
                }

                _nombreTrimFutursExplAgricole = value;
                RaisePropertyChanged(NombreTrimFutursExplAgricolePropertyName);
            }
        }

        /// <summary>
        /// Receives the base-scheme total read from the COTISSALFUTURESSALARIE rubric, already
        /// formatted as currency.
        /// </summary>
        public const string TotalCotisationsFuturesBasePropertyName = "TotalCotisationsFuturesBase";
        public string TotalCotisationsFuturesBase
        {
            get
            {
                return _totalCotisationsFuturesBase;
            }
            set
            {
                if (_totalCotisationsFuturesBase == value)
                {
                    return;
                }

                _totalCotisationsFuturesBase = value;
                RaisePropertyChanged(TotalCotisationsFuturesBasePropertyName);
            }
        }
        public const string TotalCotisationsFuturesRCOPropertyName = "TotalCotisationsFuturesRCO";
        public string TotalCotisationsFuturesRCO
        {
            get
            {
                return _totalCotisationsFuturesRCO;
            }
            set
            {
                if (_totalCotisationsFuturesRCO == value)
                {
                    return;
                }

                _totalCotisationsFuturesRCO = value;
                RaisePropertyChanged(TotalCotisationsFuturesRCOPropertyName);
            }
        }
        /// <summary>
        /// Init assigns this only when the ASV amount is not the zero string, so otherwise it keeps
        /// its previous value, which is empty at start.
        /// </summary>
        public const string TotalASVCotisationsFuturesPropertyName = "TotalASVCotisationsFutures";
        public string TotalASVCotisationsFutures
        {
            get
            {
                return _totalASVCotisationsFutures;
            }
            set
            {
                if (_totalASVCotisationsFutures == value)
                {
                    return;
                }

                _totalASVCotisationsFutures = value;
                RaisePropertyChanged(TotalASVCotisationsFuturesPropertyName);
            }
        }

        public const string MontantAnnuelCotisationsFuturesPropertyName = "MontantAnnuelCotisationsFutures";
        public string MontantAnnuelCotisationsFutures
        {
            get
            {
                return _MontantAnnuelCotisationsFutures;
            }
            set
            {
                if (_MontantAnnuelCotisationsFutures == value)
                {
                    return;
                }

                _MontantAnnuelCotisationsFutures = value;
                RaisePropertyChanged(MontantAnnuelCotisationsFuturesPropertyName);
            }
        }
        public const string MontantTotalCotisationsFuturesPropertyName = "MontantTotalCotisationsFutures";
        public string MontantTotalCotisationsFutures
        {
            get
            {
                return _MontantTotalCotisationsFutures;
            }
            set
            {
                if (_MontantTotalCotisationsFutures == value)
                {
                    return;
                }

                _MontantTotalCotisationsFutures = value;
                RaisePropertyChanged(MontantTotalCotisationsFuturesPropertyName);
            }
        }

        public const string IsVisibleCotisationsAsvPropertyName = "IsVisibleCotisationsAsv";

        bool _IsVisibleCotisationsAsv;
        /// <summary>
        /// Drives the visibility of the ASV line. It is false by default and stays false after Init
        /// unless the AFFICHASV rubric holds exactly "1".
        /// </summary>
        public bool IsVisibleCotisationsAsv
        {
            get { return _IsVisibleCotisationsAsv; }
            set
            {
                if (_IsVisibleCotisationsAsv == value)
                    return;

                _IsVisibleCotisationsAsv = value;
                RaisePropertyChanged(IsVisibleCotisationsAsvPropertyName);
            }
        }



        /// <summary>
        /// Every lookup searches resultatHypothese.Rubrique by Id with FirstOrDefault. If several
        /// entries share an Id, the first wins, and a missing Id yields a null entry rather than an
        /// exception. The ResultatEtude argument is not read here.
        /// </summary>
        public void Init(Etude ResultatEtude, ResultatHypothese resultatHypothese, CotisationsFuturesDetails cotisationsFuturesDetailsWindow)
        {
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("CotisationFuturesDetails"));

            // The window is stored before any conversion, so the close command still has a window
            // if a later line throws and Init stops early.
            CotisationsFuturesDetailsWindow = cotisationsFuturesDetailsWindow;
            // Math.Round with no mode rounds midpoints to the even neighbour, so a stored 10.5
            // shows "10", 11.5 shows "12", and 7.4 shows "7".
            NombreTrimFutursSalarie = Math.Round(ConversionHelper.ConvertStringToDouble(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TRIMFUTURSALARIE)?.Valeur)).ToString();
            NombreTrimFutursArtisan = Math.Round(ConversionHelper.ConvertStringToDouble(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TRIMFUTURARTISAN)?.Valeur)).ToString();
            NombreTrimFutursCommercant = Math.Round(ConversionHelper.ConvertStringToDouble(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TRIMFUTURCOMMERCANT)?.Valeur)).ToString();
            NombreTrimFutursLiberal = Math.Round(ConversionHelper.ConvertStringToDouble(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TRIMFUTURLIBERAL)?.Valeur)).ToString();
            NombreTrimFutursIrcantec = Math.Round(ConversionHelper.ConvertStringToDouble(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TRIMFUTURIRCANTEC)?.Valeur)).ToString();
            NombreTrimFutursExplAgricole = Math.Round(ConversionHelper.ConvertStringToDouble(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TRIMFUTUREXPLAGRICOLE)?.Valeur)).ToString();
            // The ?. short-circuits the rest of the chain, so a missing rubric leaves the property
            // null rather than a formatted zero. "C2" uses the current culture's currency symbol
            // and two decimals.
            TotalCotisationsFuturesBase = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.COTISSALFUTURESSALARIE)?.Valeur.ConvertStringToDec().ToString("C2");
            // The RCO total is read from the COTISSALFUTURAGIRCCEXT rubric with the same null and
            // formatting behaviour.
            TotalCotisationsFuturesRCO = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.COTISSALFUTURAGIRCCEXT)?.Valeur.ConvertStringToDec().ToString("C2");
            // The ASV amount is formatted before the test below because that test compares text,
            // not a number.
            var DecCotiFuturASV = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.COTISSALFUTURAGIRCCCONT)?.Valeur.ConvertStringToDec().ToString("C2");
            // The zero test compares against zero formatted the same way in the current culture.
            // A missing rubric gives null, which differs from it, so the property is then
            // set to null.
            if (DecCotiFuturASV != 0m.ToString("C2"))
            {
                TotalASVCotisationsFutures = DecCotiFuturASV;
            }            
            // The annual amount comes from TOTAUXASVCOTISANTS and the overall total from
            // RFFUTURCOTISANT, both formatted like the totals above.
            MontantAnnuelCotisationsFutures = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.TOTAUXASVCOTISANTS)?.Valeur.ConvertStringToDec().ToString("C2");
            MontantTotalCotisationsFutures = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.RFFUTURCOTISANT)?.Valeur.ConvertStringToDec().ToString("C2");
            var resultVisible = resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.AFFICHASV);
            // This is plain string equality, so "1" shows the line, while "0", " 1" or a missing
            // rubric hide it.
            IsVisibleCotisationsAsv = resultVisible?.Valeur == "1" ;
            

        }
    }
}
