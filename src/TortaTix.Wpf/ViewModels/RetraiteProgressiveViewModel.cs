/*
 * The phased-retirement screen sets the shared window header on entry, takes the study passed in
 * and adds a yes answer to the current hypothesis. It then reads the first result of that
 * hypothesis to decide which eligibility panels to show and to fill the date and age texts. The
 * visibility and text properties raise change notifications so the view's bindings update. On exit
 * the study is saved through the data service before the base exit runs.
 */
using System.Linq;
using System.Windows;
using System.Windows.Media;
using TortaTix.Wpf.Helpers;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using Welvovo.Model;

namespace TortaTix.Wpf.ViewModels
{
    public class RetraiteProgressiveViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// This field is public and readonly; it is set once in the constructor and used on exit to
        /// save the study.
        /// </summary>
        public readonly IDataService _dataService;
        /// <summary>
        /// The value is empty until the first entry; after that it holds the looked-up value, which
        /// can be null when the result lacks it.
        /// </summary>
        private string _ageRetraiteProg = string.Empty;
        public const string AgeRetraiteProgPropertyName = "AgeRetraiteProg";

        public string AgeRetraiteProg
        {
            get => _ageRetraiteProg;

            set
            {
                // An equal value returns early, so setting the same value raises no change
                // notification.
                if (_ageRetraiteProg == value)
                {
                    return;
                }

                _ageRetraiteProg= value;
                RaisePropertyChanged(AgeRetraiteProgPropertyName);
            }
        }

        private string _dateRetraiteProg = string.Empty;
        public const string DateRetraiteProgPropertyName = "DateRetraiteProg";

        public string DateRetraiteProg
        {
            get => _dateRetraiteProg;

            set
            {
                if (_dateRetraiteProg == value)
                {
                    return;
                }

                _dateRetraiteProg = value;
                RaisePropertyChanged(DateRetraiteProgPropertyName);
            }
        }

        public const string VisibilityEligiblePropertyName = "VisibilityEligible";

        /// <summary>
        /// Visibility fields that have not been assigned start as Visible, the enum's zero value,
        /// until OnNavigateTo sets them.
        /// </summary>
        private Visibility _visibilityEligible;

        public Visibility VisibilityEligible
        {
            get => _visibilityEligible;

            set
            {
                if (_visibilityEligible == value)
                {
                    return;
                }

                _visibilityEligible = value;
                RaisePropertyChanged(VisibilityEligiblePropertyName);
            }
        }

        public const string VisibilityNonEligiblePropertyName = "VisibilityNonEligible";

        private Visibility _visibilityNonEligible;

        public Visibility VisibilityNonEligible
        {
            get => _visibilityNonEligible;

            set
            {
                if (_visibilityNonEligible == value)
                {
                    return;
                }

                _visibilityNonEligible = value;
                RaisePropertyChanged(VisibilityNonEligiblePropertyName);
            }
        }

        public const string VisibilityEligibleSalariePropertyName = "VisibilityEligibleSalarie";

        /// <summary>
        /// The three scheme panels are assigned only when some scheme flag is "1"; otherwise they
        /// keep their earlier value.
        /// </summary>
        private Visibility _visibilityEligibleSalarie;

        public Visibility VisibilityEligibleSalarie
        {
            get => _visibilityEligibleSalarie;

            set
            {
                if (_visibilityEligibleSalarie == value)
                {
                    return;
                }

                _visibilityEligibleSalarie = value;
                RaisePropertyChanged(VisibilityEligibleSalariePropertyName);
            }
        }

        public const string VisibilityEligibleSSIPropertyName = "VisibilityEligibleSSI";

        private Visibility _visibilityEligibleSSI;

        public Visibility VisibilityEligibleSSI
        {
            get => _visibilityEligibleSSI;

            set
            {
                if (_visibilityEligibleSSI == value)
                {
                    return;
                }

                _visibilityEligibleSSI = value;
                RaisePropertyChanged(VisibilityEligibleSSIPropertyName);
            }
        }

        public const string VisibilityEligibleMSAPropertyName = "VisibilityEligibleMSA";

        private Visibility _visibilityEligibleMSA;

        public Visibility VisibilityEligibleMSA
        {
            get => _visibilityEligibleMSA;

            set
            {
                if (_visibilityEligibleMSA == value)
                {
                    return;
                }

                _visibilityEligibleMSA = value;
                RaisePropertyChanged(VisibilityEligibleMSAPropertyName);
            }
        }

        public RetraiteProgressiveViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("RetraiteProgressive"));
            base.OnNavigateTo(argument);

            // The header settings live on the shared navigation service, so they replace whatever
            // the previous screen put there.
            NavigationService.Instance.Title = "Stratégie Retraite";
            // The colour is parsed from a hex string into a new brush on each entry.
            NavigationService.Instance.UpdateTitleForeground(new SolidColorBrush((Color)ColorConverter.ConvertFromString("#11B1A9")));
            NavigationService.Instance.VisibilityIconSRem = Visibility.Visible;
            NavigationService.Instance.TitleIcon = "\uF277";
            NavigationService.Instance.TitreMarginLeft = new Thickness(80, 30, 0, 0);


            // A null argument or a parameter that is not a study keeps the current Item, which
            // must then already be set or the next statement throws.
            if (argument?.Parameter is Etude)
            {
                Item = (Etude) argument.Parameter;
            }

            // Each entry adds a Boolean "Oui" answer with code question 1919 to the current
            // hypothesis.
            Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(
                new Reponse
                {
                    CodeQuestion = 1919L,
                    IdClient = Item.IdClient,
                    IdEtude = Item.Id,
                    TypeReponse = ETypeReponse.Booleen,
                    Valeur = "Oui"
                }, Item.HypotheseEnCours.Id));

            // Each flag is the Valeur of the rubric with the given Id in the first result. An
            // empty result list makes FirstOrDefault return null, and the chained .Rubrique then
            // throws NullReferenceException; a missing rubric only gives null.
            var isEligibleToAge = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 482971)?.Valeur;
            var isEligibleToAgeSalarie = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 482976)?.Valeur;
            var isEligibleToAgeSSI = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 482987)?.Valeur;
            var isEligibleToAgeMSA = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 540940)?.Valeur;
            // The non-eligible panel is the default, and the checks below can override it.
            VisibilityNonEligible = Visibility.Visible;
            VisibilityEligible = Visibility.Collapsed;

            // A "1" here shows the eligible panel in place of the non-eligible one, with no scheme
            // line until a scheme check below matches.
            if (isEligibleToAge != null && isEligibleToAge == "1")
            {
                VisibilityNonEligible = Visibility.Collapsed;
                VisibilityEligible = Visibility.Visible;
                VisibilityEligibleSalarie = Visibility.Collapsed;
                VisibilityEligibleSSI = Visibility.Collapsed;
                VisibilityEligibleMSA = Visibility.Collapsed;
            }

            // The scheme checks run in order and the last match wins. If Salarie and MSA are both
            // "1", the MSA block runs last and leaves only the MSA panel visible.
            if (isEligibleToAgeSalarie != null && isEligibleToAgeSalarie == "1")
            {
                VisibilityNonEligible = Visibility.Collapsed;
                VisibilityEligible = Visibility.Visible;
                VisibilityEligibleSalarie = Visibility.Visible;
                VisibilityEligibleSSI = Visibility.Collapsed;
                VisibilityEligibleMSA = Visibility.Collapsed;
            }

            if (isEligibleToAgeSSI != null && isEligibleToAgeSSI == "1")
            {
                VisibilityNonEligible = Visibility.Collapsed;
                VisibilityEligible = Visibility.Visible;
                VisibilityEligibleSalarie = Visibility.Collapsed;
                VisibilityEligibleMSA = Visibility.Collapsed;
                VisibilityEligibleSSI = Visibility.Visible;
            }

            // An MSA "1" therefore overrides any Salarie or SSI match from the blocks above.
            if (isEligibleToAgeMSA != null && isEligibleToAgeMSA == "1")
            {
                VisibilityNonEligible = Visibility.Collapsed;
                VisibilityEligible = Visibility.Visible;
                VisibilityEligibleSalarie = Visibility.Collapsed;
                VisibilityEligibleSSI = Visibility.Collapsed;
                VisibilityEligibleMSA = Visibility.Visible;
            }

            // These values are looked up by code rather than by Id; a missing rubric sets the text
            // to null, not back to empty.
            DateRetraiteProg = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "Date_Ret_Prog")?.Valeur;
            AgeRetraiteProg = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "Age_Ret_Prog")?.Valeur;
        }

        public override void OnNavigateFrom()
        {
            // The study is saved only when one is held, and the save happens before the base exit
            // runs.
            if (Item != null)
            {
                _dataService.SauvegarderEtude(Item, false, true);
            }

            base.OnNavigateFrom();
		}
    }
}
