/*
 * Prepares the figures for the retirement income drop chart. Init takes the declared income from
 * one study answer. From the current hypothesis's first result it reads the mandatory amount, the
 * optional amount and the shortfall. It then subtracts the extra contracts' yearly amount from the
 * shortfall and derives MontantTotalRegimes and MontantMilieuPerteRevenus. Saving sets a PNG path
 * per client, study and hypothesis, then pulses GenerateScreenShot. GoToRegimesSuppCommand opens
 * the RegimesSupplementaires page with the same study and then closes the pop-up.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Media.Imaging;
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Helpers;
using Rubrique = Welvovo.Model.Entity.Rubrique;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Views.Pages;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpGraphiqueDecrochagePouvoirDAchatViewModel : NavigationFrameViewModel<Etude>
    {
        public const string EtudeEnCoursPropertyName = "EtudeEnCours";
        /// <summary>
        /// Read directly by GetSavePathScreenShot and GoToRegimesSuppCommand, so both need Init to
        /// have run first.
        /// </summary>
        private Etude etudeEnCours;

        public Etude EtudeEnCours
        {
            get
            {
                return etudeEnCours;
            }

            private set
            {
                if (etudeEnCours == value)
                {
                    return;
                }

                etudeEnCours = value;
                RaisePropertyChanged(EtudeEnCoursPropertyName);
            }
        }

        private RelayCommand _CloseCommand;
        /// <summary>
        /// Hides the base class CloseCommand with new; GoToRegimesSuppCommand goes through this one
        /// to close the pop-up after navigating.
        /// </summary>
        public new RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }
        /// <summary>
        /// Closes the modal and reports the close time in seconds as an Application Insights event.
        /// </summary>
        public void ExecuteCloseCommand()
        {
            Stopwatch sw = Stopwatch.StartNew();
            ViewModelLocator.ModalVM.CloseModal();
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpGraphiqueDecrochagePouvoirDAchatViewModel/CloseCommand"), sw.Elapsed.TotalSeconds);
        }

        public const string GenerateScreenShotPropertyName = "GenerateScreenShot";
        private bool _GenerateScreenShot;
        public bool GenerateScreenShot
        {
            get
            {
                return _GenerateScreenShot;
            }

            private set
            {
                if (_GenerateScreenShot == value)
                {
                    return;
                }

                _GenerateScreenShot = value;
                RaisePropertyChanged(GenerateScreenShotPropertyName);
            }
        }

        /// <summary>
        /// A single encoder for the view model's lifetime; no code here writes frames into it.
        /// </summary>
        public PngBitmapEncoder DecrochagePouvoirAchat_Graph_ScreenShot { get; } = new PngBitmapEncoder();

        public const string SavePathScreenShotPropertyName = "SavePathScreenShot";
        private string _savePathScreenShot = string.Empty;
        public string SavePathScreenShot
        {
            get
            {
                return _savePathScreenShot;
            }

            set
            {
                if (_savePathScreenShot == value)
                {
                    return;
                }

                _savePathScreenShot = value;
                RaisePropertyChanged(SavePathScreenShotPropertyName);
            }
        }

        public PngBitmapEncoder GenererScreenShotGraphique()
        {
            // The pulse raises two notifications and resets the flag, so every call notifies
            // again. If the flag were left at true, the setter would swallow the next call.
            GenerateScreenShot = true;
            GenerateScreenShot = false;
            return DecrochagePouvoirAchat_Graph_ScreenShot;
        }

        public override void ExecuteSaveCommand()
        {
            // Setting the path before the pulse lets handlers of the flag read the new path.
            SavePathScreenShot = GetSavePathScreenShot();
            GenererScreenShotGraphique();
        }
        public string GetSavePathScreenShot()
        {
            // Example: client 12, study 34, hypothesis 56 gives
            // PathRapports\Temp\DroitsRetraite.12.34.56.png. Throws NullReferenceException if Init
            // has not set the study.
            return Path.Combine(App.PathRapports, $@"Temp\DroitsRetraite.{etudeEnCours.IdClient}.{etudeEnCours.Id}.{etudeEnCours.HypotheseEnCours.Id}.png");
        }        

        #region Declarations des variables

        public const string RevenusActivitesDeclaresPropertyName = "RevenusActivitesDeclares";
        private int _revenusActivitesDeclares;
        public int RevenusActivitesDeclares
        {
            get
            {
                return _revenusActivitesDeclares;
            }

            private set
            {
                if (_revenusActivitesDeclares == value)
                {
                    return;
                }

                _revenusActivitesDeclares = value;
                RaisePropertyChanged(RevenusActivitesDeclaresPropertyName);
            }
        }

        public const string ManqueAGagnerPropertyName = "ManqueAGagner";
        private int _ManqueAGagner;
        public int ManqueAGagner
        {
            get
            {
                return _ManqueAGagner;
            }

            private set
            {
                if (_ManqueAGagner == value)
                {
                    return;
                }

                _ManqueAGagner = value;
                RaisePropertyChanged(ManqueAGagnerPropertyName);
            }
        }

        public const string RegimesFacultatifsPropertyName = "RegimesFacultatifs";
        private int _RegimesFacultatifs;
        public int RegimesFacultatifs
        {
            get
            {
                return _RegimesFacultatifs;
            }

            private set
            {
                if (_RegimesFacultatifs == value)
                {
                    return;
                }

                _RegimesFacultatifs = value;
                RaisePropertyChanged(RegimesFacultatifsPropertyName);
            }
        }

        public const string MontantRetraiteRegimeObligatoirePropertyName = "MontantRetraiteRegimeObligatoire";
        private int _MontantRetraiteRegimeObligatoire;
        public int MontantRetraiteRegimeObligatoire
        {
            get
            {
                return _MontantRetraiteRegimeObligatoire;
            }

            private set
            {
                if (_MontantRetraiteRegimeObligatoire == value)
                {
                    return;
                }

                _MontantRetraiteRegimeObligatoire = value;
                RaisePropertyChanged(MontantRetraiteRegimeObligatoirePropertyName);
            }
        }

        public const string MontantTotalRegimesPropertyName = "MontantTotalRegimes";
        private int _MontantTotalRegimes;
        public int MontantTotalRegimes
        {
            get
            {
                return _MontantTotalRegimes;
            }

            private set
            {
                if (_MontantTotalRegimes == value)
                {
                    return;
                }

                _MontantTotalRegimes = value;
                RaisePropertyChanged(MontantTotalRegimesPropertyName);
            }
        }

        public const string MontantMilieuPerteRevenusPropertyName = "MontantMilieuPerteRevenus";
        private int _MontantMilieuPerteRevenus;
        public int MontantMilieuPerteRevenus
        {
            get
            {
                return _MontantMilieuPerteRevenus;
            }

            private set
            {
                if (_MontantMilieuPerteRevenus == value)
                {
                    return;
                }

                _MontantMilieuPerteRevenus = value;
                RaisePropertyChanged(MontantMilieuPerteRevenusPropertyName);
            }
        }

        public const string MontantContratSuppPropertyName = "MontantContratSupp";
        private int _MontantContratSupp;
        public int MontantContratSupp
        {
            get
            {
                return _MontantContratSupp;
            }

            set
            {
                if (_MontantContratSupp == value)
                {
                    return;
                }

                _MontantContratSupp = value;
                RaisePropertyChanged(MontantContratSuppPropertyName);
            }
        }
        #endregion

        private RelayCommand _GoToRegimesSuppCommand;
        public RelayCommand GoToRegimesSuppCommand
        {
            get
            {
                // The stopwatch stops before CloseCommand runs, so the reported time covers the
                // navigation only. The pop-up closes after the RegimesSupplementaires page has
                // been navigated to with the study.
                return _GoToRegimesSuppCommand ?? (_GoToRegimesSuppCommand = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();
                    //On navigue sur la page des regimes supplémentaires et la pop up se  ferme
                    NavigationService.Instance.Navigate(typeof(RegimesSupplementaires), etudeEnCours, true, false);

                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("PopUpGraphiqueDecrochagePouvoirDAchatViewModel/GoToRegimesSuppCommand"), sw.Elapsed.TotalSeconds);
                    CloseCommand.Execute(null);
                }));
            }
        }

        public override void Init(Hypothese selectedHypothese, Etude etude)
        {
            // Assigning the field rather than the property raises no EtudeEnCours notification.
            // The Hypothese argument is then replaced by the study's current hypothesis, so the
            // value passed in is never used.
            etudeEnCours = etude;
            selectedHypothese = etude.HypotheseEnCours;

            // On récupère les ressources de l'étude en cours >  Pour afficher le montant des ressources (revenus déclarés)
            Reponse reponse = etude.Reponses.FirstOrDefault(obj => obj.CodeQuestion == 768);
            // Takes the answer whose CodeQuestion is 768. When there is none,
            // RevenusActivitesDeclares keeps its current value, which is 0 on a new instance.
            if(reponse != null)
               RevenusActivitesDeclares = ConversionHelper.ConvertStringToInt(reponse.Valeur);

            // On récupère les resultats de l'hypothese > Pour afficher l'Info-bulle du bandeau Manque à gagner
            ResultatHypothese resultatHypothese = selectedHypothese.ResultatHypothese.FirstOrDefault();
            // Only the first result of the hypothesis is used. Each rubrique below is looked up by
            // Id, once with Any and again with First, and an absent id leaves its amount
            // unchanged.
            if (resultatHypothese != null)
            {
                if (resultatHypothese.Rubrique.Any(obj => obj.Id == 177609))
                {
                    Rubrique r = resultatHypothese.Rubrique.First(obj => obj.Id == 177609);
                    MontantRetraiteRegimeObligatoire = ConversionHelper.ConvertStringToInt(r.Valeur);
                }
            }

            if (resultatHypothese != null)
            {
                if (resultatHypothese.Rubrique.Any(obj => obj.Id == 269960))
                {
                    Rubrique r = resultatHypothese.Rubrique.First(obj => obj.Id == 269960);
                    RegimesFacultatifs = ConversionHelper.ConvertStringToInt(r.Valeur);
                }
            }

            if (resultatHypothese != null)
            {
                if (resultatHypothese.Rubrique.Any(obj => obj.Id == 275847))
                {
                    Rubrique r = resultatHypothese.Rubrique.First(obj => obj.Id == 275847);
                    // Negative values are clamped to 0 before the contracts are subtracted: -500
                    // becomes 0, while 1200 stays 1200.
                    ManqueAGagner = Math.Max(ConversionHelper.ConvertStringToInt(r.Valeur), 0);
                }
            }

            //s'il y a des resultats d'hypothèse de contrat supp on prend le montant total des cotisations supplementaires

            if (selectedHypothese.ResultatsContratSupp != null)
            {
                // Only contracts with a CapitalConstitutifParAn value count; if none have one, the
                // sum is 0.
                MontantContratSupp = Convert.ToInt32(selectedHypothese.ResultatsContratSupp.Where(contrat => contrat.CapitalConstitutifParAn.HasValue).Sum(contrat => contrat.CapitalConstitutifParAn.Value));
                // The shortfall can turn negative again despite the clamp: 1200 minus 1500 of
                // contracts gives -300.
                ManqueAGagner -= MontantContratSupp;
            }
            else
            {
                //sinon la valeur est 0
                MontantContratSupp = 0;
            }

            // Example: 1000 mandatory, 400 optional and 300 of contracts give 1700.
            MontantTotalRegimes = RegimesFacultatifs + MontantRetraiteRegimeObligatoire + MontantContratSupp;       
            // Uses the shortfall after contracts were subtracted, and integer division truncates
            // toward zero. With a total of 1700 and a shortfall of 701, half is 350 and the result
            // is -2050. A shortfall of -301 gives -150, for a result of -1550.
            MontantMilieuPerteRevenus = -(MontantTotalRegimes + ManqueAGagner / 2);
        }
    }
}
