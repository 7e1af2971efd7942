/*
 * Fills a pop-up with insurance-quarter details taken from one simulation result. Init stores the
 * window, records a page view, and reads integer rubrics by Id. It parses each with int.TryParse
 * and assigns the text to properties whose setters notify the view only when the value changes.
 * The close command is built once on first access and shuts the stored window while sending a
 * timed telemetry event, so Init must run before the command is invoked.
 */
using TortaTix.Wpf.Views.Windows;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Diagnostics;
using System.Linq;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// All displayed values are strings, so the view binds to text that Init has already parsed as
    /// integers and reformatted.
    /// </summary>
    public class PopUpDetailCalculNbTrimViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// Each field starts as empty text and stays empty until its property is assigned.
        /// </summary>
        string _nbTrimRequis = "";
        string _totalTrimAssimil = "";
        string _tAOrganicAcquisP = "";
        string _tAAvaAcquisP1 = "";
        string _totalTrimEquiv = "";
        string _tAssimEnfants = "";
        string _tAssimEnfantsEduc = "";
        string _tAssimEnfantsHandi = "";
        string _majorationDureeAssurance = "";

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        private RelayCommand _CloseCommand;
        /// <summary>
        /// Assigned in Init; ExecuteCloseCommand dereferences it, so closing before Init would fail
        /// on a null window.
        /// </summary>
        TrimestresRetenusDetails TrimestresRetenusDetailsWindow;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                // Created on first read and cached, so every binding gets the same command
                // instance.
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(
                    ExecuteCloseCommand));
            }
        }

        private void ExecuteCloseCommand()
        {
            // Only the window Close call is timed, and the elapsed seconds are passed with the
            // telemetry event.
            var chrono = Stopwatch.StartNew();
            TrimestresRetenusDetailsWindow.Close();
            chrono.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpDetailCalculNbTrimViewModel/ExecuteCloseCommand"), chrono.Elapsed.TotalSeconds);
        }
        public const string NbTrimRequisPropertyName = "NbTrimRequis";
        public string NbTrimRequis
        {
            get
            {
                return _nbTrimRequis;
            }
            set
            {
                // Skipping equal values avoids raising PropertyChanged when the same text is
                // assigned again.
                if (_nbTrimRequis == value)
                {
                    return;
                }

                _nbTrimRequis = value;
                RaisePropertyChanged(NbTrimRequisPropertyName);
            }
        }

        public const string TotalTrimAssimilPropertyName = "TotalTrimAssimil";
        public string TotalTrimAssimil
        {
            get
            {
                return _totalTrimAssimil;
            }
            set
            {
                if (_totalTrimAssimil == value)
                {
                    return;
                }

                _totalTrimAssimil = value;
                RaisePropertyChanged(TotalTrimAssimilPropertyName);
            }
        }

        public const string TAOrganicAcquisPPropertyName = "TAOrganicAcquisP";
        public string TAOrganicAcquisP
        {
            get
            {
                return _tAOrganicAcquisP;
            }
            set
            {
                if (_tAOrganicAcquisP == value)
                {
                    return;
                }

                _tAOrganicAcquisP = value;
                RaisePropertyChanged(TAOrganicAcquisPPropertyName);
            }
        }
        public const string TAAvaAcquisP1PropertyName = "TAAvaAcquisP1";
        public string TAAvaAcquisP1
        {
            get
            {
                return _tAAvaAcquisP1;
            }
            set
            {
                if (_tAAvaAcquisP1 == value)
                {
                    return;
                }

                _tAAvaAcquisP1 = value;
                RaisePropertyChanged(TAAvaAcquisP1PropertyName);
            }
        }

        public const string TotalTrimEquivPropertyName = "TotalTrimEquiv";
        public string TotalTrimEquiv
        {
            get
            {
                return _totalTrimEquiv;
            }
            set
            {
                if (_totalTrimEquiv == value)
                {
                    return;
                }

                _totalTrimEquiv = value;
                RaisePropertyChanged(TotalTrimEquivPropertyName);
            }
        }

        public const string TAssimEnfantsPropertyName = "TAssimEnfants";
        public string TAssimEnfants
        {
            get
            {
                return _tAssimEnfants;
            }
            set
            {
                if (_tAssimEnfants == value)
                {
                    return;
                }

                _tAssimEnfants = value;
                RaisePropertyChanged(TAssimEnfantsPropertyName);
            }
        }
        public const string TAssimEnfantsEducPropertyName = "TAssimEnfantsEduc";
        public string TAssimEnfantsEduc
        {
            get
            {
                return _tAssimEnfantsEduc;
            }
            set
            {
                if (_tAssimEnfantsEduc == value)
                {
                    return;
                }

                _tAssimEnfantsEduc = value;
                RaisePropertyChanged(TAssimEnfantsEducPropertyName);
            }
        }
        public const string TAssimEnfantsHandiPropertyName = "TAssimEnfantsHandi";
        public string TAssimEnfantsHandi
        {
            get
            {
                return _tAssimEnfantsHandi;
            }
            set
            {
                if (_tAssimEnfantsHandi == value)
                {
                    return;
                }

                _tAssimEnfantsHandi = value;
                RaisePropertyChanged(TAssimEnfantsHandiPropertyName);
            }
        }
        public const string MajorationDureeAssurancePropertyName = "MajorationDureeAssurance";
        public string MajorationDureeAssurance
        {
            get
            {
                return _majorationDureeAssurance;
            }
            set
            {
                if (_majorationDureeAssurance == value)
                {
                    return;
                }

                _majorationDureeAssurance = value;
                RaisePropertyChanged(MajorationDureeAssurancePropertyName);
            }
        }


        /// <summary>
        /// Lookups use FirstOrDefault on Id, so the first matching rubric wins and a missing one
        /// produces a null Valeur. That null goes straight to int.TryParse, which returns false for
        /// it. The ResultatEtude argument is not read here.
        /// </summary>
        public void Init(Etude ResultatEtude, ResultatHypothese resultatHypothese, TrimestresRetenusDetails trimestresRetenusDetails)
        {
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("TrimestresRetenusDetails"));

            TrimestresRetenusDetailsWindow = trimestresRetenusDetails;

            // TryParse sets its output to 0 whenever parsing fails. A missing rubric, empty text
            // or a decimal such as "12.5" therefore all display "0", while "160" displays "160".
            int.TryParse(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.AHNBTRIMSTAGESASSAD)?.Valeur, out int NbTrimReqRetenuDetail);
            NbTrimRequis = NbTrimReqRetenuDetail.ToString();

            // Assimilated quarters come from the ASSIMILNBTRIM rubric, with the same fallback to
            // "0" on bad or missing input.
            int.TryParse(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.ASSIMILNBTRIM)?.Valeur, out int NbTrimTotAssRetenuDetail);
            TotalTrimAssimil = NbTrimTotAssRetenuDetail.ToString();

            // TotalTrimEquiv is fed from the DUREEASSCOMMUN rubric.
            int.TryParse(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.DUREEASSCOMMUN)?.Valeur, out int NbTrimTotValRetenuDetail);
            TotalTrimEquiv = NbTrimTotValRetenuDetail.ToString();

            // MajorationDureeAssurance is fed from the DUREEASSRETENUE rubric. Because the parsed
            // int is reformatted, surrounding spaces or leading zeros in the source, as in " 08",
            // come out as "8".
            int.TryParse(resultatHypothese.Rubrique.FirstOrDefault(obj => obj.Id == (int)OutilCalCommonRubriques.DUREEASSRETENUE)?.Valeur, out int majorationDureeRetenue);
            MajorationDureeAssurance = majorationDureeRetenue.ToString();
        }
    }
}
