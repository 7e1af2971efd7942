/*
 * Fills the popup that details a company's cost for one situation of a study. Init picks the
 * situation matching the hypothesis type, then reads amounts from the first result of that
 * situation's current hypothesis, each found by rubric Id and formatted as currency text. The
 * dividends row is hidden for "EI à l'IR" and the tax row for any regime other than "IS". The pay
 * label and rubric depend on the social status. A missing rubric leaves its amount null, and
 * CloseCommand closes the user control passed to Init.
 */
using TortaTix.Wpf.Helpers;
using Welvovo.Controls.Base;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Model.STATUTREM;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PopupDetailCalculCoutEntrepriseViewModel : ViewModelBase
    {
        private string _textSituation = string.Empty;
        private string _montantDistribue = string.Empty;
        private string _montantRemu = string.Empty;
        private string _textRemu = string.Empty;
        private string _formeJuridiqueEtFiscalText = string.Empty;
        private string _totalChargesSocialesObligatoires = string.Empty;
        private string _textImpot = string.Empty;
        private string _montantImpot = string.Empty;
        /// <summary>
        /// The control passed to Init; CloseCommand calls its Close, so Init must run first.
        /// </summary>
        private ucPopupDetailCalculCoutEntreprise ucPopupDetailCalculCoutEntreprise;
        /// <summary>
        /// Property name constants passed to RaisePropertyChanged by the setters; each must match
        /// its property name, lower-case situationEnCours included, for bindings to update.
        /// </summary>
        public const string situationEnCoursPropertyName = "situationEnCours";
        private Welvovo.Model.STATUTREM.Situation _situationEnCours;
        public const string TextSituationPropertyName = "TextSituation";
        public const string MontantDistribuePropertyName = "MontantDistribue";
        public const string MontantRemuPropertyName = "MontantRemu";
        public const string TextRemuPropertyName = "TextRemu";
        public const string FormeJuridiqueEtFiscalTextPropertyName = "FormeJuridiqueEtFiscalText";
        public const string TotalChargesSocialesObligatoiresPropertyName = "TotalChargesSocialesObligatoires";
        public const string TextImpotPropertyName = "TextImpot";
        public const string MontantImpotPropertyName = "MontantImpot";
        public const string VisibilityDistributionBeneficesPropertyName = "VisibilityDistributionBenefices";
        /// <summary>
        /// Visible is the enum's zero value, so both rows start visible; Init sets them to Visible
        /// again before the helpers may collapse them.
        /// </summary>
        private Visibility _visibilityDistributionBenefices;
        public const string VisibilityImpotsPropertyName = "VisibilityImpots";
        private Visibility _visibilityImpots;
        private RelayCommand _CloseCommand;

        /// <summary>
        /// Situation chosen by Init; its FormeJuridiqueEtFiscalText and current hypothesis feed the
        /// other properties.
        /// </summary>
        public Welvovo.Model.STATUTREM.Situation situationEnCours
        {
            get => _situationEnCours;
            set
            {
                if (_situationEnCours == value)
                {
                    return;
                }
                _situationEnCours = value;
                RaisePropertyChanged(situationEnCoursPropertyName);
            }
        }
        /// <summary>
        /// Label such as "actuel optimisé", set by Init from the hypothesis type.
        /// </summary>
        public string TextSituation
        {
            get => _textSituation;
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
        public string MontantDistribue
        {
            get => _montantDistribue;
            set
            {
                if (_montantDistribue == value)
                {
                    return;
                }
                _montantDistribue = value;
                RaisePropertyChanged(MontantDistribuePropertyName);
            }
        }
        public string MontantRemu
        {
            get => _montantRemu;
            set
            {
                if (_montantRemu == value)
                {
                    return;
                }
                _montantRemu = value;
                RaisePropertyChanged(MontantRemuPropertyName);
            }
        }
        public string TextRemu
        {
            get => _textRemu;
            set
            {
                if (_textRemu == value)
                {
                    return;
                }
                _textRemu = value;
                RaisePropertyChanged(TextRemuPropertyName);
            }
        }
        public string FormeJuridiqueEtFiscalText
        {
            get => _formeJuridiqueEtFiscalText;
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
        public string TotalChargesSocialesObligatoires
        {
            get => _totalChargesSocialesObligatoires;
            set
            {
                if (_totalChargesSocialesObligatoires == value)
                {
                    return;
                }
                _totalChargesSocialesObligatoires = value;
                RaisePropertyChanged(TotalChargesSocialesObligatoiresPropertyName);
            }
        }
        public string TextImpot
        {
            get => _textImpot;
            set
            {
                if (_textImpot == value)
                {
                    return;
                }
                _textImpot = value;
                RaisePropertyChanged(TextImpotPropertyName);
            }
        }
        public string MontantImpot
        {
            get => _montantImpot;
            set
            {
                if (_montantImpot == value)
                {
                    return;
                }
                _montantImpot = value;
                RaisePropertyChanged(MontantImpotPropertyName);
            }
        }
        public Visibility VisibilityDistributionBenefices
        {
            get => _visibilityDistributionBenefices;
            set
            {
                if (_visibilityDistributionBenefices == value)
                {
                    return;
                }
                _visibilityDistributionBenefices = value;
                RaisePropertyChanged(VisibilityDistributionBeneficesPropertyName);
            }
        }
        public Visibility VisibilityImpots
        {
            get => _visibilityImpots;
            set
            {
                if (_visibilityImpots == value)
                {
                    return;
                }
                _visibilityImpots = value;
                RaisePropertyChanged(VisibilityImpotsPropertyName);
            }
        }
        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(
                    ExecuteCloseCommand));
            }
        }
        /// <summary>
        /// The time taken to close the control, in seconds, is sent to telemetry under the method
        /// name.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            var stopWatch = Stopwatch.StartNew();
            ucPopupDetailCalculCoutEntreprise.Close();
            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{GetType().Name}/{nameof(ExecuteCloseCommand)}"), stopWatch.Elapsed.TotalSeconds);
        }


        public void Init(Etude etude, Hypothese hypotheseEnCours, ucPopupDetailCalculCoutEntreprise ucPopupDetailCalculCoutEntreprise)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("ucPopupDetailCalculCoutEntreprise"));
            this.ucPopupDetailCalculCoutEntreprise = ucPopupDetailCalculCoutEntreprise;
            // The cast throws InvalidCastException when the study is not an EtudeSrem.
            var statutRem = (EtudeSrem)etude;
            // Maps the hypothesis type to one of the four situations and its label; with no
            // default branch, any other type keeps the situation set by an earlier call.
            switch (hypotheseEnCours.TypeSituation)
            {
                case ETypesSituation.ACTUELLE:
                    situationEnCours = statutRem.SituationActuelle;
                    TextSituation = "actuel non optimisé";
                    break;
                case ETypesSituation.OPTIMISEE:
                    situationEnCours = statutRem.SituationOptimisee;
                    TextSituation = "actuel optimisé";
                    break;
                case ETypesSituation.COMPAREE:
                    situationEnCours = statutRem.SituationComparee;
                    TextSituation = "comparé non optimisé";
                    break;
                case ETypesSituation.COMPAREEOPTIMISEE:
                    situationEnCours = statutRem.SituationCompareeOptimisee;
                    TextSituation = "comparé optimisé";
                    break;
            }

            FormeJuridiqueEtFiscalText = situationEnCours.FormeJuridiqueEtFiscalText;
            // The charges total comes from the hypothesis passed in, while the helpers below read
            // situationEnCours.HypotheseEnCours. The rubric with Id 547090 is formatted with "C2":
            // a value converting to 1500 shows as "1 500,00 €" under a French culture. When the
            // rubric is absent, the total becomes null.
            var totalCSO = hypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 547090);
            TotalChargesSocialesObligatoires = totalCSO!= null? totalCSO.Valeur.ConvertStringToDec().ToString("C2"):null;
            // Reset on every Init, so a row collapsed by an earlier call is shown again.
            VisibilityDistributionBenefices = Visibility.Visible;
            VisibilityImpots = Visibility.Visible;
            // These calls must follow the assignment of FormeJuridiqueEtFiscalText, which
            // GetMontantBeneficeDistribue compares against.
            GetMontantRemu(situationEnCours);
            GetMontantBeneficeDistribue(situationEnCours);
            GetMontantImpot(situationEnCours);

        }

        /// <summary>
        /// With the text "EI à l'IR", the dividends row collapses and MontantDistribue keeps its
        /// previous value. Any other text shows the amount of rubric 547189, or null when it is
        /// absent.
        /// </summary>
        private void GetMontantBeneficeDistribue(Welvovo.Model.STATUTREM.Situation situationEnCours)
        {
            var montantDividentes = situationEnCours.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 547189);
            if(FormeJuridiqueEtFiscalText == "EI à l'IR")
            {
                VisibilityDistributionBenefices = Visibility.Collapsed;
            } else
            {
                MontantDistribue = montantDividentes != null ? montantDividentes.Valeur.ConvertStringToDec().ToString("C2") : null;
            }
        }

        /// <summary>
        /// The regime label must be exactly "IS" to show corporate tax from rubric 547169; the
        /// null-conditional gives a null amount when that rubric is missing. Any other label
        /// collapses the tax row and leaves MontantImpot and TextImpot as they were.
        /// </summary>
        private void GetMontantImpot(Welvovo.Model.STATUTREM.Situation situationEnCours)
        {
            if (situationEnCours.RegimeFiscalChoisi.Libelle == "IS")
            {
                var valeurIS = situationEnCours.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 547169);
                var montantImpot = valeurIS ?.Valeur.ConvertStringToDec().ToString("C2");
                MontantImpot = montantImpot;
                TextImpot = "Impôt sur les sociétés :";
            }
            else
            {
                VisibilityImpots = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Picks the pay amount and label from the social status: rubric 547067 for a salaried
        /// director, 544540 for an independent whose legal form list id is 16, and 547056 for other
        /// independents. Any other status leaves MontantRemu and TextRemu unchanged.
        /// </summary>
        private void GetMontantRemu(Welvovo.Model.STATUTREM.Situation situationEnCours)
        {
            if (situationEnCours.StatutSocialChoisi == StatutSocial.Salarie)
            {
                var remu = situationEnCours.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 547067);
                var montantRemu = remu!= null? remu.Valeur.ConvertStringToDec().ToString("C2"):null;
                MontantRemu = montantRemu;
                TextRemu = "Rémunération nette du dirigeant salarié :";
            }
            else if(situationEnCours.StatutSocialChoisi == StatutSocial.TNS)
            {
                // List id 16 switches the label to the operator's withdrawal; the amount is read
                // and formatted the same way as the others.
                if (situationEnCours.FormeJuridiqueTypeReponseList.IdDansLaListe == 16)
                {
                    var prelevementExploi = situationEnCours.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 544540);
                    var prelevementEnStr = prelevementExploi != null ? prelevementExploi.Valeur.ConvertStringToDec().ToString("C2") : null;
                    MontantRemu = prelevementEnStr ;
                    TextRemu = "Montant prélèvement exploitant :";
                } else
                {
                    var remu = situationEnCours.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(obj => obj.Id == 547056);
                    var montantRemu = remu != null ? remu.Valeur.ConvertStringToDec().ToString("C2") : null;
                    MontantRemu = montantRemu;
                    TextRemu = "Rémunération nette de gérance ou Article 62 :";
                }
            }

        }




    }
}
