/*
 * Fills a set of bindable display properties from one situation of a remuneration study, then lets
 * the bound popup close itself. Init is the single entry point: it picks the situation that
 * matches the hypothesis type and loads the client through the data service. It then reads
 * rubriques by fixed Id from the first result of that situation's current hypothesis and formats
 * the amounts as currency text. The private Get methods then run in a fixed order, because the
 * check-icon step reads text that earlier steps wrote, while the weather step reads one more
 * rubrique on its own. The popup control passed to Init is kept so the close command can act on it
 * later.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Helpers.STATUTREM;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using ETypesSituation = Welvovo.Model.Entity.ResultatStatutRem.ETypesSituation;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    /// <summary>
    /// Every display value is a property whose setter raises PropertyChanged only when the new
    /// value differs from the stored one. Re-running Init with the same data therefore sends no
    /// change notices for the text and visibility properties.
    /// </summary>
    public class PopupMeteoPrestationsPrevoyanceViewModel : ViewModelBase
    {
        /// <summary>
        /// Popup control handed in by Init. ExecuteCloseCommand calls Close on it, so the command
        /// must not run before Init has stored it.
        /// </summary>
        private ucPopupMeteoPrestationsPrevoyance ucPopupMeteoPrestationsPrevoyance;
        /// <summary>
        /// Injected by the constructor and used only by Init, to load the client whose marital
        /// status and children decide which pension rows are shown.
        /// </summary>
        private readonly IDataService _dataService;

        /// <summary>
        /// Each PropertyName constant is the string passed to RaisePropertyChanged, so it must
        /// match its property's name exactly or the bindings will not refresh.
        /// </summary>
        public const string SituationEnCoursPropertyName = "SituationEnCours";
        /// <summary>
        /// Null until Init sets it. Every Get method dereferences it, so they are only valid once
        /// Init has chosen a situation.
        /// </summary>
        private Situation _situationEnCours;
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

        public const string TextSituationPropertyName = "TextSituation";
        /// <summary>
        /// Text properties start as string.Empty, so the view shows nothing until Init fills them.
        /// </summary>
        private string _textSituation = string.Empty;
        public string TextSituation
        {
            get
            {
                return _textSituation;
            }
            set
            {
                // String equality is by value, so assigning an equal string does nothing and
                // raises no notification.
                if (_textSituation == value)
                {
                    return;
                }

                _textSituation = value;
                RaisePropertyChanged(TextSituationPropertyName);
            }
        }

        public const string FormeJuridiqueEtFiscalTextPropertyName = "FormeJuridiqueEtFiscalText";
        private string _formeJuridiqueEtFiscalText = string.Empty;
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

        public const string IJObligatoire91jPropertyName = "IJObligatoire91j";
        /// <summary>
        /// Holds the amount already formatted with the "C2" currency format, not a number.
        /// GetPictoValidation parses this text back to choose the icon, so it must stay in a form
        /// ConvertStringToDec accepts.
        /// </summary>
        private string _iJObligatoire91j = string.Empty;
        public string IJObligatoire91j
        {
            get
            {
                return _iJObligatoire91j;
            }

            set
            {
                if (_iJObligatoire91j == value)
                {
                    return;
                }

                _iJObligatoire91j = value;
                RaisePropertyChanged(IJObligatoire91jPropertyName);
            }
        }

        public const string MontantInvalPartielPropertyName = "MontantInvalPartiel";
        private string _montantInvalPartiel = string.Empty;
        /// <summary>
        /// Filled by GetMontantInvalPartielle, which chooses between two rubriques.
        /// IntituleInvalPartielle carries the matching label, so the two are always set together.
        /// </summary>
        public string MontantInvalPartiel
        {
            get
            {
                return _montantInvalPartiel;
            }

            set
            {
                if (_montantInvalPartiel == value)
                {
                    return;
                }

                _montantInvalPartiel = value;
                RaisePropertyChanged(MontantInvalPartielPropertyName);
            }
        }

        public const string IntituleInvalPartiellePropertyName = "IntituleInvalPartielle";
        private string _intituleInvalPartielle = string.Empty;
        /// <summary>
        /// Label shown beside MontantInvalPartiel. It differs between the SSI branch and the 66 %
        /// branch of GetMontantInvalPartielle.
        /// </summary>
        public string IntituleInvalPartielle
        {
            get
            {
                return _intituleInvalPartielle;
            }

            set
            {
                if (_intituleInvalPartielle == value)
                {
                    return;
                }

                _intituleInvalPartielle = value;
                RaisePropertyChanged(IntituleInvalPartiellePropertyName);
            }
        }

        public const string MontantInvalTotalePropertyName = "MontantInvalTotale";
        private string _montantInvalTotale = string.Empty;
        /// <summary>
        /// Set directly in Init from its rubrique. Like the other amounts, it becomes null rather
        /// than empty when the rubrique is absent, because the null-conditional lookup skips the
        /// formatting.
        /// </summary>
        public string MontantInvalTotale
        {
            get
            {
                return _montantInvalTotale;
            }

            set
            {
                if (_montantInvalTotale == value)
                {
                    return;
                }

                _montantInvalTotale = value;
                RaisePropertyChanged(MontantInvalTotalePropertyName);
            }
        }

        public const string MontantMTPPropertyName = "MontantMTP";
        private string _montantMTP = string.Empty;
        /// <summary>
        /// Filled in Init from its own rubrique Id; its check icon is set later in
        /// GetPictoValidation.
        /// </summary>
        public string MontantMTP
        {
            get
            {
                return _montantMTP;
            }

            set
            {
                if (_montantMTP == value)
                {
                    return;
                }

                _montantMTP = value;
                RaisePropertyChanged(MontantMTPPropertyName);
            }
        }

        public const string MontantCapitalDecesPropertyName = "MontantCapitalDeces";
        private string _montantCapitalDeces = string.Empty;
        /// <summary>
        /// Filled in Init like the other amounts; it drives the KDC check icon pair.
        /// </summary>
        public string MontantCapitalDeces
        {
            get
            {
                return _montantCapitalDeces;
            }

            set
            {
                if (_montantCapitalDeces == value)
                {
                    return;
                }

                _montantCapitalDeces = value;
                RaisePropertyChanged(MontantCapitalDecesPropertyName);
            }
        }

        public const string DroitsAcquisPrevCompPropertyName = "DroitsAcquisPrevComp";
        /// <summary>
        /// Holds the literal "Oui" or "Non" written by GetDroitsPrevoyanceComplementaire.
        /// GetPictoValidation compares it to "Oui", so both places must use the same spelling and
        /// case.
        /// </summary>
        private string _droitsAcquisPrevComp = string.Empty;
        public string DroitsAcquisPrevComp
        {
            get
            {
                return _droitsAcquisPrevComp;
            }

            set
            {
                if (_droitsAcquisPrevComp == value)
                {
                    return;
                }

                _droitsAcquisPrevComp = value;
                RaisePropertyChanged(DroitsAcquisPrevCompPropertyName);
            }
        }

        public const string PictoMeteoPropertyName = "PictoMeteo";
        private string _pictoMeteo = string.Empty;
        /// <summary>
        /// Glyph text for the weather icon chosen in GetPictoMeteo. It keeps its previous value
        /// when the indicator matches no mapped rating.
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

        public const string ColorPictoMeteoPropertyName = "ColorPictoMeteo";
        /// <summary>
        /// Brush properties default to null and are compared by reference, so assigning a different
        /// brush instance raises a notification even if it paints the same colour.
        /// </summary>
        private Brush _colorPictoMeteo;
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

        public const string PictoValidationIJPropertyName = "PictoValidationIJ";
        /// <summary>
        /// Each Picto and Color pair is written together from a single SetPictoValidation call, so
        /// the glyph and its colour always describe the same outcome.
        /// </summary>
        private string _pictoValidationIJ = string.Empty;
        public string PictoValidationIJ
        {
            get
            {
                return _pictoValidationIJ;
            }

            set
            {
                if (_pictoValidationIJ == value)
                {
                    return;
                }

                _pictoValidationIJ = value;
                RaisePropertyChanged(PictoValidationIJPropertyName);
            }
        }

        public const string ColorPictoIJPropertyName = "ColorPictoIJ";
        private Brush _colorPictoIJ;
        /// <summary>
        /// Colour for the IJ icon, written right after PictoValidationIJ in GetPictoValidation.
        /// </summary>
        public Brush ColorPictoIJ
        {
            get
            {
                return _colorPictoIJ;
            }

            set
            {
                if (_colorPictoIJ == value)
                {
                    return;
                }

                _colorPictoIJ = value;
                RaisePropertyChanged(ColorPictoIJPropertyName);
            }
        }

        public const string PictoValidationInvalPartiellePropertyName = "PictoValidationInvalPartielle";
        private string _pictoValidationInvalPartielle = string.Empty;
        /// <summary>
        /// Icon for the partial-disability row. It is judged on whichever amount
        /// GetMontantInvalPartielle selected, so it follows the SSI or 66 % branch.
        /// </summary>
        public string PictoValidationInvalPartielle
        {
            get
            {
                return _pictoValidationInvalPartielle;
            }

            set
            {
                if (_pictoValidationInvalPartielle == value)
                {
                    return;
                }

                _pictoValidationInvalPartielle = value;
                RaisePropertyChanged(PictoValidationInvalPartiellePropertyName);
            }
        }

        public const string ColorPictoInvalPartiellePropertyName = "ColorPictoInvalPartielle";
        private Brush _colorPictoInvalPartielle;
        public Brush ColorPictoInvalPartielle
        {
            get
            {
                return _colorPictoInvalPartielle;
            }

            set
            {
                if (_colorPictoInvalPartielle == value)
                {
                    return;
                }

                _colorPictoInvalPartielle = value;
                RaisePropertyChanged(ColorPictoInvalPartiellePropertyName);
            }
        }

        public const string PictoValidationInvalTotalePropertyName = "PictoValidationInvalTotale";
        private string _pictoValidationInvalTotale = string.Empty;
        public string PictoValidationInvalTotale
        {
            get
            {
                return _pictoValidationInvalTotale;
            }

            set
            {
                if (_pictoValidationInvalTotale == value)
                {
                    return;
                }

                _pictoValidationInvalTotale = value;
                RaisePropertyChanged(PictoValidationInvalTotalePropertyName);
            }
        }

        public const string ColorPictoInvalTotalePropertyName = "ColorPictoInvalTotale";
        private Brush _colorPictoInvalTotale;
        public Brush ColorPictoInvalTotale
        {
            get
            {
                return _colorPictoInvalTotale;
            }

            set
            {
                if (_colorPictoInvalTotale == value)
                {
                    return;
                }

                _colorPictoInvalTotale = value;
                RaisePropertyChanged(ColorPictoInvalTotalePropertyName);
            }
        }

        public const string PictoValidationMTPPropertyName = "PictoValidationMTP";
        private string _pictoValidationMTP = string.Empty;
        /// <summary>
        /// Icon pair for MontantMTP, set from whether that formatted amount parses to a positive
        /// value.
        /// </summary>
        public string PictoValidationMTP
        {
            get
            {
                return _pictoValidationMTP;
            }

            set
            {
                if (_pictoValidationMTP == value)
                {
                    return;
                }

                _pictoValidationMTP = value;
                RaisePropertyChanged(PictoValidationMTPPropertyName);
            }
        }

        public const string ColorPictoMTPPropertyName = "ColorPictoMTP";
        private Brush _colorPictoMTP;
        public Brush ColorPictoMTP
        {
            get
            {
                return _colorPictoMTP;
            }

            set
            {
                if (_colorPictoMTP == value)
                {
                    return;
                }

                _colorPictoMTP = value;
                RaisePropertyChanged(ColorPictoMTPPropertyName);
            }
        }

        public const string PictoValidationKDCPropertyName = "PictoValidationKDC";
        private string _pictoValidationKDC = string.Empty;
        public string PictoValidationKDC
        {
            get
            {
                return _pictoValidationKDC;
            }

            set
            {
                if (_pictoValidationKDC == value)
                {
                    return;
                }

                _pictoValidationKDC = value;
                RaisePropertyChanged(PictoValidationKDCPropertyName);
            }
        }

        public const string ColorPictoKDCPropertyName = "ColorPictoKDC";
        private Brush _colorPictoKDC;
        public Brush ColorPictoKDC
        {
            get
            {
                return _colorPictoKDC;
            }

            set
            {
                if (_colorPictoKDC == value)
                {
                    return;
                }

                _colorPictoKDC = value;
                RaisePropertyChanged(ColorPictoKDCPropertyName);
            }
        }

        public const string PictoValidationDroitsPrevCompPropertyName = "PictoValidationDroitsPrevComp";
        private string _pictoValidationDroitsPrevComp = string.Empty;
        public string PictoValidationDroitsPrevComp
        {
            get
            {
                return _pictoValidationDroitsPrevComp;
            }

            set
            {
                if (_pictoValidationDroitsPrevComp == value)
                {
                    return;
                }

                _pictoValidationDroitsPrevComp = value;
                RaisePropertyChanged(PictoValidationDroitsPrevCompPropertyName);
            }
        }

        public const string ColorPictoDroitsPrevCompPropertyName = "ColorPictoDroitsPrevComp";
        private Brush _colorPictoDroitsPrevComp;
        public Brush ColorPictoDroitsPrevComp
        {
            get
            {
                return _colorPictoDroitsPrevComp;
            }

            set
            {
                if (_colorPictoDroitsPrevComp == value)
                {
                    return;
                }

                _colorPictoDroitsPrevComp = value;
                RaisePropertyChanged(ColorPictoDroitsPrevCompPropertyName);
            }
        }

        public const string VisibilityRenteConjointPropertyName = "VisibilityRenteConjoint";
        /// <summary>
        /// Starts Collapsed, so the spouse row stays hidden unless Init finds the client married or
        /// in a PACS.
        /// </summary>
        private Visibility _visibilityRenteConjoint = Visibility.Collapsed;
        public Visibility VisibilityRenteConjoint
        {
            get
            {
                return _visibilityRenteConjoint;
            }

            set
            {
                if (_visibilityRenteConjoint == value)
                {
                    return;
                }

                _visibilityRenteConjoint = value;
                RaisePropertyChanged(VisibilityRenteConjointPropertyName);
            }
        }

        public const string MontantRenteConjointPropertyName = "MontantRenteConjoint";
        /// <summary>
        /// Only filled when the spouse row is made visible. Otherwise it keeps its earlier value,
        /// which stays hidden along with the row.
        /// </summary>
        private string _montantRenteConjoint = string.Empty;
        public string MontantRenteConjoint
        {
            get
            {
                return _montantRenteConjoint;
            }

            set
            {
                if (_montantRenteConjoint == value)
                {
                    return;
                }

                _montantRenteConjoint = value;
                RaisePropertyChanged(MontantRenteConjointPropertyName);
            }
        }

        public const string PictoValidationRenteConjointPropertyName = "PictoValidationRenteConjoint";
        /// <summary>
        /// Set only inside GetRenteConjoint, never in GetPictoValidation, so it stays empty for
        /// clients without a spouse row.
        /// </summary>
        private string _pictoValidationRenteConjoint = string.Empty;
        public string PictoValidationRenteConjoint
        {
            get
            {
                return _pictoValidationRenteConjoint;
            }

            set
            {
                if (_pictoValidationRenteConjoint == value)
                {
                    return;
                }

                _pictoValidationRenteConjoint = value;
                RaisePropertyChanged(PictoValidationRenteConjointPropertyName);
            }
        }

        public const string ColorPictoRenteConjointPropertyName = "ColorPictoRenteConjoint";
        private Brush _colorPictoRenteConjoint;
        public Brush ColorPictoRenteConjoint
        {
            get
            {
                return _colorPictoRenteConjoint;
            }

            set
            {
                if (_colorPictoRenteConjoint == value)
                {
                    return;
                }

                _colorPictoRenteConjoint = value;
                RaisePropertyChanged(ColorPictoRenteConjointPropertyName);
            }
        }

        public const string VisibilityRenteOrphelinPropertyName = "VisibilityRenteOrphelin";
        /// <summary>
        /// Starts Collapsed; Init shows it only when the client has children.
        /// </summary>
        private Visibility _visibilityRenteOrphelin = Visibility.Collapsed;
        public Visibility VisibilityRenteOrphelin
        {
            get
            {
                return _visibilityRenteOrphelin;
            }

            set
            {
                if (_visibilityRenteOrphelin == value)
                {
                    return;
                }

                _visibilityRenteOrphelin = value;
                RaisePropertyChanged(VisibilityRenteOrphelinPropertyName);
            }
        }

        public const string MontantRenteOrphelinPropertyName = "MontantRenteOrphelin";
        private string _montantRenteOrphelin = string.Empty;
        /// <summary>
        /// Only filled by GetRenteOrphelin, so it is current only while the orphan row is visible.
        /// </summary>
        public string MontantRenteOrphelin
        {
            get
            {
                return _montantRenteOrphelin;
            }

            set
            {
                if (_montantRenteOrphelin == value)
                {
                    return;
                }

                _montantRenteOrphelin = value;
                RaisePropertyChanged(MontantRenteOrphelinPropertyName);
            }
        }

        public const string PictoValidationRenteOrphelinPropertyName = "PictoValidationRenteOrphelin";
        private string _pictoValidationRenteOrphelin = string.Empty;
        /// <summary>
        /// Set together with ColorPictoRenteOrphelin in GetRenteOrphelin, not in
        /// GetPictoValidation.
        /// </summary>
        public string PictoValidationRenteOrphelin
        {
            get
            {
                return _pictoValidationRenteOrphelin;
            }

            set
            {
                if (_pictoValidationRenteOrphelin == value)
                {
                    return;
                }

                _pictoValidationRenteOrphelin = value;
                RaisePropertyChanged(PictoValidationRenteOrphelinPropertyName);
            }
        }

        public const string ColorPictoRenteOrphelinPropertyName = "ColorPictoRenteOrphelin";
        private Brush _colorPictoRenteOrphelin;
        public Brush ColorPictoRenteOrphelin
        {
            get
            {
                return _colorPictoRenteOrphelin;
            }

            set
            {
                if (_colorPictoRenteOrphelin == value)
                {
                    return;
                }

                _colorPictoRenteOrphelin = value;
                RaisePropertyChanged(ColorPictoRenteOrphelinPropertyName);
            }
        }

        private RelayCommand _CloseCommand;
        /// <summary>
        /// Created on first access and cached, so every binding shares one RelayCommand. With no
        /// can-execute predicate it is always enabled.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }
        /// <summary>
        /// Closes the popup stored by Init, then reports the event to telemetry with the time the
        /// Close call took, in seconds. The stopwatch wraps only that call, not the telemetry.
        /// </summary>
        void ExecuteCloseCommand()
        {
            var stopwatchExecuteCloseCommand = System.Diagnostics.Stopwatch.StartNew();
            this.ucPopupMeteoPrestationsPrevoyance.Close();
            stopwatchExecuteCloseCommand.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupMeteoPrestationsPrevoyanceViewModel/ExecuteCloseCommand"), stopwatchExecuteCloseCommand.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Only stores the data service; no property is filled until Init runs.
        /// </summary>
        public PopupMeteoPrestationsPrevoyanceViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }

        /// <summary>
        /// The etude must be an EtudeSrem, or the cast throws InvalidCastException. The client's
        /// HasEnfants must also hold a value, because its Value is read. After the situation is
        /// chosen, amounts are set first, then the optional pension rows, then the derived texts
        /// and icons.
        /// </summary>
        public void Init(Etude etude, Hypothese hypotheseEnCours, ucPopupMeteoPrestationsPrevoyance ucPopupMeteoPrestationsPrevoyance)
        {
            // The page view is named with nameof on the parameter, so the reported name is always
            // the text ucPopupMeteoPrestationsPrevoyance, whatever control instance is passed.
            App.InsightHelper.TrackPageView(new PageViewTelemetry(nameof(ucPopupMeteoPrestationsPrevoyance)));
            this.ucPopupMeteoPrestationsPrevoyance = ucPopupMeteoPrestationsPrevoyance;
            EtudeSrem etudeSrem = (EtudeSrem)etude;
            Client client = _dataService.GetClient(etudeSrem.IdClient);

            // Chooses which of the four study situations feeds the popup; TextSituation is the
            // lower-case label shown for it. Any other type leaves SituationEnCours and
            // TextSituation as they were.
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

                default:
                    break;
            }

            // From here on every value comes from SituationEnCours, so the switch above must have
            // set it.
            FormeJuridiqueEtFiscalText = SituationEnCours.FormeJuridiqueEtFiscalText;

            // Each amount is the first rubrique with a fixed Id in the first result of the current
            // hypothesis, parsed to decimal and formatted with "C2". For example, 1234.5 under the
            // en-US culture becomes "$1,234.50". The symbol and separators follow the current
            // culture.
            IJObligatoire91j = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547312)?.Valeur.ConvertStringToDec().ToString("C2");
            MontantInvalTotale = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547397)?.Valeur.ConvertStringToDec().ToString("C2");

            // Same lookup pattern; both values are read again as text when GetPictoValidation sets
            // their icons.
            MontantMTP = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547434)?.Valeur.ConvertStringToDec().ToString("C2");
            MontantCapitalDeces = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547469)?.Valeur.ConvertStringToDec().ToString("C2");

            // Married and PACS clients both get a spouse pension row. GetRenteConjoint also sets
            // that row's icon, which is why it is only called when the row is shown.
            if (client.SituationMatrimoniale == ESituationMatrimoniale.Marié || client.SituationMatrimoniale == ESituationMatrimoniale.Pacsé)
            {
                VisibilityRenteConjoint = Visibility.Visible;
                GetRenteConjoint();
            }
            else
            {
                VisibilityRenteConjoint = Visibility.Collapsed;
            }

            // A true value shows the orphan row and computes its amount and icon; false hides the
            // row and leaves those properties untouched.
            if (client.HasEnfants.Value)
            {
                VisibilityRenteOrphelin = Visibility.Visible;
                GetRenteOrphelin();
            }
            else
            {
                VisibilityRenteOrphelin = Visibility.Collapsed;
            }

            // Order matters here. The partial-disability amount and the Oui/Non text must exist
            // before GetPictoValidation reads them, while GetPictoMeteo depends on neither.
            GetMontantInvalPartielle();
            GetDroitsPrevoyanceComplementaire();
            GetPictoMeteo();
            GetPictoValidation();
        }

        /// <summary>
        /// Picks the partial-disability label and amount from the social status. The SSI variant
        /// applies only when StatutSocialLibelle is exactly "TNS" and the regime label contains
        /// "SSI", both compared case-sensitively.
        /// </summary>
        private void GetMontantInvalPartielle()
        {
            // The IsNullOrEmpty test keeps Contains from running on a null regime label. A TNS
            // client with a null label falls to the 66 % branch.
            if (SituationEnCours.StatutSocialLibelle == "TNS" && !string.IsNullOrEmpty(SituationEnCours.RegimeAffiliationTNSLibelle) && SituationEnCours.RegimeAffiliationTNSLibelle.Contains("SSI"))
            {

                IntituleInvalPartielle = "Pension annuelle Incapacité partielle au métier (SSI) :";
                MontantInvalPartiel = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547419)?.Valeur.ConvertStringToDec().ToString("C2");
            }
            else
            {
                // Every non-TNS status, and every TNS regime without "SSI", takes this branch and
                // its separate rubrique Id.
                IntituleInvalPartielle = "Pension annuelle invalidité partielle(66 %) :";
                MontantInvalPartiel = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547390)?.Valeur.ConvertStringToDec().ToString("C2");
            }
        }

        /// <summary>
        /// Formats the orphan pension amount, then passes whether that text parses back to a value
        /// above zero to the helper. A zero amount is still displayed, but the helper receives
        /// false.
        /// </summary>
        private void GetRenteOrphelin()
        {
            MontantRenteOrphelin = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547484)?.Valeur.ConvertStringToDec().ToString("C2");
            StatutRemPopupMeteoHelper.SetPictoValidation(MontantRenteOrphelin?.ConvertStringToDec() > 0, out string pictoValidation, out var colorPictoValidation);
            PictoValidationRenteOrphelin = pictoValidation;
            ColorPictoRenteOrphelin = colorPictoValidation;
        }

        /// <summary>
        /// Same steps as GetRenteOrphelin for the spouse pension, using its own rubrique Id and
        /// property pair.
        /// </summary>
        private void GetRenteConjoint()
        {
            MontantRenteConjoint = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547476)?.Valeur.ConvertStringToDec().ToString("C2");
            StatutRemPopupMeteoHelper.SetPictoValidation(MontantRenteConjoint?.ConvertStringToDec() > 0, out string pictoValidation, out var colorPictoValidation);
            PictoValidationRenteConjoint = pictoValidation;
            ColorPictoRenteConjoint = colorPictoValidation;
        }

        /// <summary>
        /// Sets the check icon for each item that is always shown. Every test is amount greater
        /// than zero, except the prévoyance rights, which test the Oui/Non text. The spouse and
        /// orphan icons are set in their own methods.
        /// </summary>
        private void GetPictoValidation()
        {
            StatutRemPopupMeteoHelper.SetPictoValidation(IJObligatoire91j?.ConvertStringToDec() > 0, out string pictoValidationIJ, out var colorPictoValidationIJ);
            PictoValidationIJ = pictoValidationIJ;
            ColorPictoIJ = colorPictoValidationIJ;

            // Reads whichever partial amount GetMontantInvalPartielle stored, so that method must
            // have run first.
            StatutRemPopupMeteoHelper.SetPictoValidation(MontantInvalPartiel?.ConvertStringToDec() > 0, out string pictoValidationInvalPartielle, out var colorPictoValidationInvalPartielle);
            PictoValidationInvalPartielle = pictoValidationInvalPartielle;
            ColorPictoInvalPartielle = colorPictoValidationInvalPartielle;

            StatutRemPopupMeteoHelper.SetPictoValidation(MontantInvalTotale?.ConvertStringToDec() > 0, out string pictoValidationInvalTotale, out var colorPictoValidationInvalTotale);
            PictoValidationInvalTotale = pictoValidationInvalTotale;
            ColorPictoInvalTotale = colorPictoValidationInvalTotale;

            StatutRemPopupMeteoHelper.SetPictoValidation(MontantMTP?.ConvertStringToDec() > 0, out string pictoValidationMTP, out var colorPictoValidationMTP);
            PictoValidationMTP = pictoValidationMTP;
            ColorPictoMTP = colorPictoValidationMTP;

            StatutRemPopupMeteoHelper.SetPictoValidation(MontantCapitalDeces?.ConvertStringToDec() > 0, out string pictoValidationKDC, out var colorPictoValidationKDC);
            PictoValidationKDC = pictoValidationKDC;
            ColorPictoKDC = colorPictoValidationKDC;

            // Unlike the others, this condition is a text comparison, so it depends on
            // GetDroitsPrevoyanceComplementaire having already run.
            StatutRemPopupMeteoHelper.SetPictoValidation(DroitsAcquisPrevComp == "Oui", out string pictoValidationDroitsPrevComp, out var ColorPictoMalPrevoyanceComplementaire);
            PictoValidationDroitsPrevComp = pictoValidationDroitsPrevComp;
            ColorPictoDroitsPrevComp = ColorPictoMalPrevoyanceComplementaire;
        }

        /// <summary>
        /// Answers "Oui" when any of the looked-up rubriques has a non-null value above zero, else
        /// "Non". For example, values null, "0", "0", "0" give "Non", while any single "150" gives
        /// "Oui".
        /// </summary>
        private void GetDroitsPrevoyanceComplementaire()
        {
            var ruGarantieProtectionSalarieMinimumEtArretDePlusDe90Jour = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547510);
            var ruPrevoyanceComplementaireEtArretDePlusDe90Jour = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547517);
            var ruPrevoyanceComplementaireEtIncapaciteTemporaireSuperieurA3Mois = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547524);
            var ruPrevoyanceComplementaireEtIncapaciteTemporaireSuperieurA3Mois2 = SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 547524);
            
            // In each pair the null test on Valeur comes first, so ConvertStringToDec is never
            // handed a null value here. The || chain stops at the first positive rubrique.
            if ((ruGarantieProtectionSalarieMinimumEtArretDePlusDe90Jour?.Valeur != null && ruGarantieProtectionSalarieMinimumEtArretDePlusDe90Jour.Valeur.ConvertStringToDec() > 0) || (ruPrevoyanceComplementaireEtArretDePlusDe90Jour?.Valeur != null && ruPrevoyanceComplementaireEtArretDePlusDe90Jour.Valeur.ConvertStringToDec() > 0) || (ruPrevoyanceComplementaireEtIncapaciteTemporaireSuperieurA3Mois?.Valeur != null && ruPrevoyanceComplementaireEtIncapaciteTemporaireSuperieurA3Mois.Valeur.ConvertStringToDec() > 0) || (ruPrevoyanceComplementaireEtIncapaciteTemporaireSuperieurA3Mois2?.Valeur != null && ruPrevoyanceComplementaireEtIncapaciteTemporaireSuperieurA3Mois2.Valeur.ConvertStringToDec() > 0))
            {
                DroitsAcquisPrevComp = "Oui";
            }
            else
            {
                DroitsAcquisPrevComp = "Non";
            }
        }

        /// <summary>
        /// Reads the result indicator as a double and maps the exact ratings 1 to 4 to a glyph and
        /// a brush taken from application resources.
        /// </summary>
        private void GetPictoMeteo()
        {
            var indicateurResultat = ConversionHelper.ConvertStringToDouble(SituationEnCours.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == 543951)?.Valeur);

            // Built anew on every call, so all four resource brushes are fetched even though only
            // one is used. The cast throws if a resource is not a SolidColorBrush.
            var pictoMeteoMap = new System.Collections.Generic.Dictionary<double, (string PictoMeteo, SolidColorBrush ColorPictoMeteo)>
            {
                { 1, ("\ue28f", (SolidColorBrush)Application.Current.Resources["PictoSoleil"]) },
                { 2, ("\uf0c2", (SolidColorBrush)Application.Current.Resources["PictoNuage"]) },
                { 3, ("\uf763", (SolidColorBrush)Application.Current.Resources["PictoEclaircies"]) },
                { 4, ("\uf76c", (SolidColorBrush)Application.Current.Resources["PictoOrageux"]) }
            };

            // Matching uses exact double equality. An indicator of 3.0 selects the third entry,
            // while 2.5 or 0 finds nothing and leaves PictoMeteo and ColorPictoMeteo unchanged.
            if (pictoMeteoMap.TryGetValue(indicateurResultat, out var pictoMeteoValues))
            {
                PictoMeteo = pictoMeteoValues.PictoMeteo;
                ColorPictoMeteo = pictoMeteoValues.ColorPictoMeteo;
            }
        }
    }
}
