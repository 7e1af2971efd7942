/*
 * Fills a read-only retirement summary popup for one scenario of a status-and-pay study. Init
 * stores the view and picks one of the study's four situations from the hypothesis type. It then
 * copies the legal-and-tax form text, the quarter count and the base and supplementary pensions
 * from the rubriques of the first result, and finally derives the pictograms. GetPictoMeteo maps a
 * rating rubrique to a character and brush, and GetPictoValidation turns the three amounts into
 * pass or fail pictograms through StatutRemPopupMeteoHelper. Every displayed value is a bindable
 * property that raises change notification, so the view updates as Init assigns them, and Init
 * must run before CloseCommand, which closes the stored view.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Helpers.STATUTREM;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using Microsoft.ApplicationInsights.DataContracts;
using GalaSoft.MvvmLight.Messaging;
using System.Windows.Media;
using ETypesSituation = Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    /// <summary>
    /// Has no data source of its own: everything shown is read from the Etude and Hypothese passed
    /// to Init, and nothing is written back to them.
    /// </summary>
    public class PopupMeteoPrestationsRetraiteViewModel : ViewModelBase
    {
        /// <summary>
        /// View instance stored by Init and closed by ExecuteCloseCommand; it stays null until Init
        /// runs.
        /// </summary>
        private ucPopupMeteoPrestationsRetraite ucPopupMeteoPrestationsRetraite;

        #region Properties

        /// <summary>
        /// Name passed to RaisePropertyChanged; it must match the property name exactly or bindings
        /// on SituationEnCours will not refresh.
        /// </summary>
        public const string SituationEnCoursPropertyName = "SituationEnCours";
        private Situation _situationEnCours;
        /// <summary>
        /// Situation chosen by Init; the setter compares references, so assigning the same object
        /// again raises no notification.
        /// </summary>
        public Situation SituationEnCours
        {
            get
            {
                return _situationEnCours;
            }

            set
            {
                if (_situationEnCours == value)
                {
                    return;
                }

                _situationEnCours = value;

                RaisePropertyChanged(SituationEnCoursPropertyName);
            }
        }

        #region TextSituation

        public const string TextSituationPropertyName = "TextSituation";
        private string _textSituation = string.Empty;
        /// <summary>
        /// Lower-case French label set in the same switch case as SituationEnCours, so the view
        /// names which of the four situations it shows.
        /// </summary>
        public string TextSituation
        {
            get
            {
                return _textSituation;
            }

            set
            {
                if (_textSituation == value)
                {
                    return;
                }

                _textSituation = value;

                RaisePropertyChanged(TextSituationPropertyName);
            }
        }

        #endregion

        #region FormeJuridiqueEtFiscalText

        public const string FormeJuridiqueEtFiscalTextPropertyName = "FormeJuridiqueEtFiscalText";
        private string _formeJuridiqueEtFiscalText = string.Empty;
        /// <summary>
        /// Copied unchanged from the chosen situation in Init.
        /// </summary>
        public string FormeJuridiqueEtFiscalText
        {
            get
            {
                return _formeJuridiqueEtFiscalText;
            }

            set
            {
                if (_formeJuridiqueEtFiscalText == value)
                {
                    return;
                }

                _formeJuridiqueEtFiscalText = value;

                RaisePropertyChanged(FormeJuridiqueEtFiscalTextPropertyName);
            }
        }

        #endregion

        #region PictoMeteo

        public const string PictoMeteoPropertyName = "PictoMeteo";
        private string _pictoMeteo = string.Empty;
        /// <summary>
        /// Character drawn as the rating pictogram; it stays empty when GetPictoMeteo finds no
        /// matching rating.
        /// </summary>
        public string PictoMeteo
        {
            get
            {
                return _pictoMeteo;
            }

            set
            {
                if (_pictoMeteo == value)
                {
                    return;
                }

                _pictoMeteo = value;

                RaisePropertyChanged(PictoMeteoPropertyName);
            }
        }

        #endregion

        #region ColorPictoMeteo
        public const string ColorPictoMeteoPropertyName = "ColorPictoMeteo";
        private Brush _colorPictoMeteo = null;
        /// <summary>
        /// Brush for the rating pictogram, taken from application resources; it stays null until a
        /// rating matches.
        /// </summary>
        public Brush ColorPictoMeteo
        {
            get
            {
                return _colorPictoMeteo;
            }

            set
            {
                if (_colorPictoMeteo == value)
                {
                    return;
                }

                _colorPictoMeteo = value;

                RaisePropertyChanged(ColorPictoMeteoPropertyName);
            }
        }
        #endregion

        #region NbTrim

        public const string NbTrimPropertyName = "NbTrim";
        private string _nbTrim = string.Empty;
        /// <summary>
        /// Raw rubrique text, not a number; GetPictoValidation compares it with the string "4".
        /// </summary>
        public string NbTrim
        {
            get
            {
                return _nbTrim;
            }

            set
            {
                if (_nbTrim == value)
                {
                    return;
                }

                _nbTrim = value;

                RaisePropertyChanged(NbTrimPropertyName);
            }
        }

        #endregion

        #region PensionBase

        public const string PensionBasePropertyName = "PensionBase";
        private string _pensionBase = string.Empty;
        /// <summary>
        /// Currency-formatted text built in Init, or null when the base pension rubrique is absent.
        /// </summary>
        public string PensionBase
        {
            get
            {
                return _pensionBase;
            }

            set
            {
                if (_pensionBase == value)
                {
                    return;
                }

                _pensionBase = value;

                RaisePropertyChanged(PensionBasePropertyName);
            }
        }

        #endregion

        #region PensionSup

        public const string PensionSupPropertyName = "PensionSup";
        private string _pensionSup = string.Empty;
        public string PensionSup
        {
            get
            {
                return _pensionSup;
            }

            set
            {
                if (_pensionSup == value)
                {
                    return;
                }

                _pensionSup = value;

                RaisePropertyChanged(PensionSupPropertyName);
            }
        }

        #endregion


        #region PictoValidationTrim

        /// <summary>
        /// This pictogram and each pair below come from
        /// StatutRemPopupMeteoHelper.SetPictoValidation, with one text and brush pair per checked
        /// amount.
        /// </summary>
        public const string PictoValidationTrimPropertyName = "PictoValidationTrim";
        private string _pictoValidationTrim = string.Empty;
        public string PictoValidationTrim
        {
            get
            {
                return _pictoValidationTrim;
            }

            set
            {
                if (_pictoValidationTrim == value)
                {
                    return;
                }

                _pictoValidationTrim = value;

                RaisePropertyChanged(PictoValidationTrimPropertyName);
            }
        }

        #endregion

        #region ColorPictoValidationTrim
        public const string ColorPictoValidationTrimPropertyName = "ColorPictoValidationTrim";
        private Brush _colorPictoValidationTrim = null;
        public Brush ColorPictoValidationTrim
        {
            get
            {
                return _colorPictoValidationTrim;
            }

            set
            {
                if (_colorPictoValidationTrim == value)
                {
                    return;
                }

                _colorPictoValidationTrim = value;

                RaisePropertyChanged(ColorPictoValidationTrimPropertyName);
            }
        }
        #endregion

        #region PictoValidationBase

        public const string PictoValidationBasePropertyName = "PictoValidationBase";
        private string _pictoValidationBase = string.Empty;
        public string PictoValidationBase
        {
            get
            {
                return _pictoValidationBase;
            }

            set
            {
                if (_pictoValidationBase == value)
                {
                    return;
                }

                _pictoValidationBase = value;

                RaisePropertyChanged(PictoValidationBasePropertyName);
            }
        }

        #endregion

        #region ColorPictoValidationBase
        public const string ColorPictoValidationBasePropertyName = "ColorPictoValidationBase";
        private Brush _colorPictoValidationBase = null;
        public Brush ColorPictoValidationBase
        {
            get
            {
                return _colorPictoValidationBase;
            }

            set
            {
                if (_colorPictoValidationBase == value)
                {
                    return;
                }

                _colorPictoValidationBase = value;

                RaisePropertyChanged(ColorPictoValidationBasePropertyName);
            }
        }
        #endregion

        #region PictoValidationSup

        public const string PictoValidationSupPropertyName = "PictoValidationSup";
        private string _pictoValidationSup = string.Empty;
        public string PictoValidationSup
        {
            get
            {
                return _pictoValidationSup;
            }

            set
            {
                if (_pictoValidationSup == value)
                {
                    return;
                }

                _pictoValidationSup = value;

                RaisePropertyChanged(PictoValidationSupPropertyName);
            }
        }

        #endregion

        #region ColorPictoValidationSup
        public const string ColorPictoValidationSupPropertyName = "ColorPictoValidationSup";
        private Brush _colorPictoValidationSup = null;
        public Brush ColorPictoValidationSup
        {
            get
            {
                return _colorPictoValidationSup;
            }

            set
            {
                if (_colorPictoValidationSup == value)
                {
                    return;
                }

                _colorPictoValidationSup = value;

                RaisePropertyChanged(ColorPictoValidationSupPropertyName);
            }
        }
        #endregion

        #region textToolTipMeteo

        public const string TextToolTipMeteoPropertyName = "TextToolTipMeteo";
        private string _textToolTipMeteo = string.Empty;
        public string TextToolTipMeteo
        {
            get
            {
                return _textToolTipMeteo;
            }

            set
            {
                if (_textToolTipMeteo == value)
                {
                    return;
                }

                _textToolTipMeteo = value;

                RaisePropertyChanged(TextToolTipMeteoPropertyName);
            }
        }

        #endregion

        #endregion

        #region Commands

        /// <summary>
        /// Gets the <see cref="CloseCommand" />.
        /// </summary>
        private RelayCommand _CloseCommand;
        /// <summary>
        /// Created on first access and cached, so the view always binds to the same command
        /// instance.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }

        private void ExecuteCloseCommand()
        {
            // Times the close of the view; the elapsed seconds are sent together with the event
            // name to App.InsightHelper.TrackEvent.
            Stopwatch stopWatch = Stopwatch.StartNew();

            // Requires Init to have stored the view first.
            ucPopupMeteoPrestationsRetraite.Close();

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupMeteoPrestationsRetraiteViewModel/ExecuteCloseCommand"), stopWatch.Elapsed.TotalSeconds);
        }

        #endregion

        /// <summary>
        /// Call once the view exists and before it is shown; etude must be an EtudeSrem, otherwise
        /// the cast below throws InvalidCastException.
        /// </summary>
        public void Init(Etude etude, Hypothese hypotheseEnCours, ucPopupMeteoPrestationsRetraite ucPopupMeteoPrestationsRetraite)
        {
            // Records the popup opening as a page view before any data is read.
            App.InsightHelper.TrackPageView(new PageViewTelemetry("ucPopupMeteoPrestationsRetraite"));

            this.ucPopupMeteoPrestationsRetraite = ucPopupMeteoPrestationsRetraite;

            EtudeSrem etudeSrem = (EtudeSrem)etude;

            // The hypothesis type decides which of the study's four situations is displayed.
            switch (hypotheseEnCours.TypeSituation)
            {
                case ETypesSituation.ACTUELLE:
                    SituationEnCours = etudeSrem.SituationActuelle;
                    TextSituation = "actuel non optimisé";
                    break;
                case ETypesSituation.OPTIMISEE:
                    SituationEnCours = etudeSrem.SituationOptimisee;
                    TextSituation = "actuel optimisé";
                    break;
                case ETypesSituation.COMPAREE:
                    SituationEnCours = etudeSrem.SituationComparee;
                    TextSituation = "comparé non optimisé";
                    break;
                case ETypesSituation.COMPAREEOPTIMISEE:
                    SituationEnCours = etudeSrem.SituationCompareeOptimisee;
                    TextSituation = "comparé optimisé";
                    break;
                // An unlisted type leaves SituationEnCours and TextSituation as they were, so the
                // lines below read whatever situation was held before.
                default:
                    break;
            }

            FormeJuridiqueEtFiscalText = SituationEnCours.FormeJuridiqueEtFiscalText;
            // Values come from the first ResultatHypothese entry of the situation's own
            // hypothesis, so that list must not be empty, because First throws otherwise; if
            // rubrique 547539 is missing, the ?. operator leaves NbTrim null.
            NbTrim = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547539)?.Valeur;
            Rubrique rubriquePensionBase = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 549931);
            // Unlike NbTrim, the base pension is converted to decimal and formatted with "C2", the
            // current culture's currency format with two decimals; under en-US, 1234.5 becomes
            // $1,234.50, and an absent rubrique gives null.
            PensionBase = rubriquePensionBase == null ? null : ConversionHelper.ConvertStringToDec(rubriquePensionBase.Valeur).ToString("C2");
            // An absent rubrique 547605 gives null, as for the base pension; otherwise its value
            // is formatted the same way as the base pension.
            Rubrique rubriquePensionSup = SituationEnCours.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 547605);
            PensionSup = rubriquePensionSup == null ? null : ConversionHelper.ConvertStringToDec(rubriquePensionSup.Valeur).ToString("C2");

            // Pictograms are derived last because GetPictoValidation reads NbTrim, PensionBase and
            // PensionSup as set just above.
            GetPictoMeteo();
            GetPictoValidation();
        }

        /// <summary>
        /// Reads the rating from rubrique 543266 for the current non-optimised situation and from
        /// 543838 for every other type, then looks the rating up in a fixed table of four
        /// pictograms.
        /// </summary>
        private void GetPictoMeteo()
        {
            double valeurMeteo = 0;

            // The type tested here belongs to SituationEnCours.HypotheseEnCours, not to the
            // hypothesis passed to Init.
            if (SituationEnCours.HypotheseEnCours.TypeSituation == ETypesSituation.ACTUELLE)
            {
                valeurMeteo = ConversionHelper.ConvertStringToDouble(SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 543266)?.Valeur);
            }
            else
            {
                valeurMeteo = ConversionHelper.ConvertStringToDouble(SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 543838)?.Valeur);
            }

            // The table is rebuilt on each call; keys 1 to 4 each map to a character and a brush
            // resource, and a resource that exists but is not a SolidColorBrush makes the cast
            // throw.
            Dictionary<double, (string, SolidColorBrush)> Picto = new Dictionary<double, (string, SolidColorBrush)>
            {
                {1, ("\xE28F", (SolidColorBrush)Application.Current.Resources["PictoSoleil"]) },
                {2, ("\xF0C2", (SolidColorBrush)Application.Current.Resources["PictoNuage"]) },
                {3, ("\xF763", (SolidColorBrush)Application.Current.Resources["PictoEclaircies"]) },
                {4, ("\xF76C", (SolidColorBrush)Application.Current.Resources["PictoOrageux"]) }
            };

            // Keys are doubles matched by exact equality: a rating of 3 selects the third entry,
            // while 2.5 or 0 matches nothing and leaves PictoMeteo and ColorPictoMeteo unchanged.
            if (Picto.TryGetValue(valeurMeteo, out (string, SolidColorBrush) pictoMeteo))
            {
                PictoMeteo = pictoMeteo.Item1;
                ColorPictoMeteo = pictoMeteo.Item2;
            }
        }

        /// <summary>
        /// Each amount becomes a boolean passed to StatutRemPopupMeteoHelper.SetPictoValidation,
        /// which returns the pictogram text and brush through out parameters.
        /// </summary>
        private void GetPictoValidation()
        {
            // The quarter check passes only when NbTrim is exactly the text "4"; "4.0", "04" or
            // null all fail.
            StatutRemPopupMeteoHelper.SetPictoValidation(NbTrim == "4", out string pictoValidationTrim, out SolidColorBrush pictoColorValidationTrim);
            PictoValidationTrim = pictoValidationTrim;
            ColorPictoValidationTrim = pictoColorValidationTrim;

            // PensionBase holds the currency text built in Init and is converted back to decimal
            // here; the check passes only when the result is above zero, so zero or negative
            // amounts, and an absent one (null), fail.
            StatutRemPopupMeteoHelper.SetPictoValidation(PensionBase != null && ConversionHelper.ConvertStringToDec(PensionBase) > 0, out string pictoValidationBase, out SolidColorBrush pictoColorValidationbase);
            PictoValidationBase = pictoValidationBase;
            ColorPictoValidationBase = pictoColorValidationbase;

            StatutRemPopupMeteoHelper.SetPictoValidation(PensionSup != null && ConversionHelper.ConvertStringToDec(PensionSup) > 0, out string pictoValidationSupp, out SolidColorBrush pictoColorValidationSupp);
            PictoValidationSup = pictoValidationSupp;
            ColorPictoValidationSup = pictoColorValidationSupp;
        }
    }
}
