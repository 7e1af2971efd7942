/*
 * Builds the data for the career timeline pop-up. Init merges the study's past career years with
 * the current hypothesis's projected years and groups them by regime. It then cuts each regime's
 * years into runs of consecutive years, summing their quarters and stopping at the hypothesis
 * start year. The resulting periods fill CarrieresPeriodes, and DessinerFrise is raised once the
 * list is complete. Saving first sets a PNG path per client, study and hypothesis, then pulses
 * GenerateScreenShotFrise.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpFriseDeVieViewModel : NavigationFrameViewModel<Etude>
    {
        public const string CarrieresPeriodesPropertyName = "CarrieresPeriodes";
        public const string CouleursRegimePropertyName = "CouleursRegime";

        private List<CarrierePeriode> _carrieresPeriodes = new List<CarrierePeriode>();
        /// <summary>
        /// Brushes keyed by regime id. Several ids share a brush (14, 15 and 26 are all
        /// LightSteelBlue), and the keys have gaps: 7 and 25, for example, have no entry, so an
        /// indexer lookup of such an id would throw KeyNotFoundException.
        /// </summary>
        private Dictionary<int, Brush> _couleursRegime = new Dictionary<int, Brush>
               {
                   { -1, Brushes.Gray },
                   { 1, Brushes.Cyan },
                   { 2, Brushes.LightGreen },
                   { 3, Brushes.Magenta },
                   { 4, Brushes.LightSkyBlue },
                   { 5, Brushes.LightYellow },
                   { 6, Brushes.LightSeaGreen },
                   { 8, Brushes.LightSalmon },
                   { 9, Brushes.DarkGreen },
                   { 10, Brushes.DarkRed },
                   { 11, Brushes.Coral },
                   { 12, Brushes.DarkSalmon },
                   { 13, Brushes.Blue },
                   { 14, Brushes.LightSteelBlue },
                   { 15, Brushes.LightSteelBlue },
                   { 16, Brushes.LightCyan },
                   { 17, Brushes.Chocolate },
                   { 18, Brushes.LightPink },
                   { 19, Brushes.DarkBlue },
                   { 20, Brushes.Wheat },
                   { 21, Brushes.LimeGreen },
                   { 22, Brushes.LightCoral },
                   { 23, Brushes.Navy },
                   { 24, Brushes.LightSlateGray },
                   { 26, Brushes.LightSteelBlue },
                   { 27, Brushes.DarkMagenta },
                   { 28, Brushes.DarkOliveGreen },
                   { 34, Brushes.DarkGoldenrod },
                   { 35, Brushes.Gold }
               };
        

        private RelayCommand _CloseCommand;
        /// <summary>
        /// Declared with new, so it hides the base class member: bindings resolved through this
        /// type get this command, while code holding the object as the base type gets the base one.
        /// The command is created on first read and reused afterwards.
        /// </summary>
        public new RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }
        /// <summary>
        /// Closes the modal through the shared ModalVM and reports how long the close took, in
        /// seconds, as an Application Insights event.
        /// </summary>
        public void ExecuteCloseCommand()
        {
            Stopwatch sw = Stopwatch.StartNew();
            ViewModelLocator.ModalVM.CloseModal();
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopUpFriseDeVieViewModel/CloseCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// The setter compares references, so a new list notifies once. Items added to that plain
        /// List later raise nothing, which is why Init sets DessinerFrise only after filling it.
        /// </summary>
        public List<CarrierePeriode> CarrieresPeriodes
        {
            get
            {
                return _carrieresPeriodes;
            }
            private set
            {
                if (_carrieresPeriodes == value)
                {
                    return;
                }

                _carrieresPeriodes = value;
                RaisePropertyChanged(CarrieresPeriodesPropertyName);
            }
        }

        public Dictionary<int, Brush> CouleursRegime
        {
            get
            {
                return _couleursRegime;
            }

            set
            {
                if (_couleursRegime == value)
                {
                    return;
                }

                _couleursRegime = value;
                RaisePropertyChanged(CouleursRegimePropertyName);
            }
        }
        #region Declarations des variables

        //Proprité de l'étude en cours
        public const string EtudeEnCoursPropertyName = "EtudeEnCours";
        private Etude _etudeEnCours;
        public Etude EtudeEnCours
        {
            get
            {
                return _etudeEnCours;
            }

            private set
            {
                if (_etudeEnCours == value)
                {
                    return;
                }

                _etudeEnCours = value;
                RaisePropertyChanged(EtudeEnCoursPropertyName);
            }
        }
        //fin - Proprité de l'étude en cours

        public const string AnneeDebutVieProPropertyName = "AnneeDebutViePro";
        private int _anneeDebutViePro;
        public int AnneeDebutViePro
        {
            get
            {
                return _anneeDebutViePro;
            }

            private set
            {
                if (_anneeDebutViePro == value)
                {
                    return;
                }

                _anneeDebutViePro = value;
                RaisePropertyChanged(AnneeDebutVieProPropertyName);
            }
        }

        public const string AnneeDepartRetraitePropertyName = "AnneeDepartRetraite";
        private int _anneeDepartRetraite;
        public int AnneeDepartRetraite
        {
            get
            {
                return _anneeDepartRetraite;
            }

            private set
            {
                if (_anneeDepartRetraite == value)
                {
                    return;
                }

                _anneeDepartRetraite = value;
                RaisePropertyChanged(AnneeDepartRetraitePropertyName);
            }
        }

        public const string DessinerFrisePropertyName = "DessinerFrise";
        private bool _dessinerFrise;
        public bool DessinerFrise
        {
            get
            {
                return _dessinerFrise;
            }

            set
            {
                if (_dessinerFrise == value)
                {
                    return;
                }

                _dessinerFrise = value;
                RaisePropertyChanged(DessinerFrisePropertyName);
            }
        }

        public const string GenerateScreenShotFrisePropertyName = "GenerateScreenShotFrise";
        private bool _GenerateScreenShotFrise;
        public bool GenerateScreenShotFrise
        {
            get
            {
                return _GenerateScreenShotFrise;
            }

            private set
            {
                if (_GenerateScreenShotFrise == value)
                {
                    return;
                }

                _GenerateScreenShotFrise = value;
                RaisePropertyChanged(GenerateScreenShotFrisePropertyName);
            }
        }

        /// <summary>
        /// One encoder for the whole life of the view model; nothing in this class writes frames
        /// into it, it is only handed out by GenererScreenShotGraphique.
        /// </summary>
        public PngBitmapEncoder Graph_ScreenShotFrise { get; } = new PngBitmapEncoder();

        public const string SavePathScreenShotFrisePropertyName = "SavePathScreenShotFrise";
        private string _savePathScreenShotFrise = string.Empty;
        public string SavePathScreenShotFrise
        {
            get
            {
                return _savePathScreenShotFrise;
            }

            set
            {
                if (_savePathScreenShotFrise == value)
                {
                    return;
                }

                _savePathScreenShotFrise = value;
                RaisePropertyChanged(SavePathScreenShotFrisePropertyName);
            }
        }
        #endregion

        #region Constructeur et initialisation

        /// <summary>
        /// Constructeur
        /// </summary>
        public PopUpFriseDeVieViewModel()
        {
        }

        /// <summary>
        /// Initilisation du ViewModel
        /// </summary>
        /// <param name="selectedHypothese"></param>
        /// <param name="etude"></param>
        public override void Init(Hypothese selectedHypothese, Etude etude)
        {
            EtudeEnCours = etude;

            // The Hypothese argument is overwritten here by the study's current hypothesis, so the
            // value passed in is never used.
            selectedHypothese = etude.HypotheseEnCours;

            // Min throws InvalidOperationException if the study has no career years, so the study
            // must hold at least one.
            AnneeDebutViePro = etude.AnneeCarrieres.Min(obj => obj.Annee);
            // Only the year of the hypothesis start date is kept; GetCarrierePeriode closes a
            // period and leaves a regime's loop when this year is reached.
            AnneeDepartRetraite = selectedHypothese.DateDebutHypothese.Year;

            CarrieresPeriodes = new List<CarrierePeriode>();

            // On récupère les carrières avant l'hypothèse
            IEnumerable<AnneeCarriere> listAnneeCarriereAncienne = etude.AnneeCarrieres.Where(obj => !obj.IdHypothese.HasValue);
            //On récupère les carrières après l'hypothèse
            ObservableCollection<AnneeCarriere> listAnneeCarriereProjetees = selectedHypothese.AnneeCarrieres;

            // Past years are those with no IdHypothese, and projected years come only from the
            // selected hypothesis, so years tied to other hypotheses of the study are left out.
            List<AnneeCarriere> anneeCarrieres = new List<AnneeCarriere>();
            // On combine l'historique des années de carrière sans l'hypothèse
            anneeCarrieres.AddRange(listAnneeCarriereAncienne);
            //et les carrières de l'hypothèse
            anneeCarrieres.AddRange(listAnneeCarriereProjetees);

            //Groupe les regimes de la meme années consécutifs
            IEnumerable<Tuple<int, List<AnneeCarriere>>> groupbyRegime = 
                anneeCarrieres.OrderBy(obj => obj.Annee).ToList().GroupBy(obj => obj.IdRegime).Select(obj2 => new Tuple<int, List<AnneeCarriere>>(Convert.ToInt32(obj2.Key), obj2.ToList()));
            
            // GroupBy puts all years of a regime into one group, even with other regimes in
            // between. Years stay in order inside each group, and groups follow each regime's
            // first year. GetCarrierePeriode does the splitting into consecutive runs. This empty
            // period has a default DateDebut, so InitCarrierePeriode replaces it on the first
            // year.
            CarrierePeriode carrierePeriode = new CarrierePeriode();
            int nbTrimestres = 0;

            GetCarrierePeriode(CarrieresPeriodes, groupbyRegime, ref carrierePeriode, ref nbTrimestres);

            DessinerFrise = true;
        }

        public override void ExecuteSaveCommand()
        {
            // The path is set before the flag is pulsed, so anything reacting to the flag already
            // reads the new path.
            SavePathScreenShotFrise = GetSavePathScreenShot();
            GenererScreenShotGraphique();
        }
        #endregion
        public string GetSavePathScreenShot()
        {
            // Needs Init to have set EtudeEnCours. Example: client 12, study 34, hypothesis 56
            // gives PathRapports\Temp\Frise.12.34.56.png.
            return Path.Combine(App.PathRapports, $@"Temp\Frise.{EtudeEnCours.IdClient}.{EtudeEnCours.Id}.{EtudeEnCours.HypotheseEnCours.Id}.png");
        }

        public PngBitmapEncoder GenererScreenShotGraphique()
        {
            // The true-then-false pulse raises two notifications and leaves the flag at false. If
            // the flag stayed true, the setter would ignore the next call and a second save would
            // notify nothing.
            GenerateScreenShotFrise = true;
            GenerateScreenShotFrise = false;
            return Graph_ScreenShotFrise;
        }

        /// <summary>
        /// A period starts on 1 January of its first year and adds each year's quarters. It closes
        /// on 31 December when the regime's last year or the retirement year is reached, or when
        /// the next year is two or more later. Example: years 2000, 2001, 2002, 2005, 2006 with
        /// retirement in 2030. At 2005 the gap saves 2000–2002, and 2005 is reread to open
        /// 2005–2006, which closes on the last year.
        /// </summary>
        private void GetCarrierePeriode(List<CarrierePeriode> listCarrierePeriode, IEnumerable<Tuple<int, List<AnneeCarriere>>> groupbyRegime, ref CarrierePeriode carrierePeriode, ref int nbTrimestres)
        {
            //Pour tout les regimes, on récupère les carrieres en fonction des années rencontrées
            foreach (Tuple<int, List<AnneeCarriere>> groupedRegime in groupbyRegime)
            {
                //On sauvegarde l'année de début de la carrière par regime 
                int currentAnnee = groupedRegime.Item2.First().Annee;

                //On boucle sur les années de ce regime
                for (int i = 0; i < groupedRegime.Item2.Count; i++)
                {
                    //On ajoute la période de départ au frise de vie  
                    carrierePeriode = InitCarrierePeriode(carrierePeriode, currentAnnee);

                    //On calcule le nb de trimestres par période  
                    AddTrimestresCurrentPeriode(ref nbTrimestres, groupedRegime, ref currentAnnee, i);

                    //si on est à la fin de la carriere du régime et que la dernière année est différente de l'année de départ retraite ou si l'année de départ retraite est atteinte ou s'il y a un saut de 2 ans
                    if (currentAnnee == groupedRegime.Item2.Last().Annee || currentAnnee == AnneeDepartRetraite || groupedRegime.Item2[i].Annee - currentAnnee > 1)
                    {
                        //On sauvegarde la période 
                        carrierePeriode.DateFin = new System.DateTime(currentAnnee, 12, 31);
                        // In the gap case the entry at i is the year after the gap, not the last
                        // year of the saved period.
                        carrierePeriode.Regime = groupedRegime.Item2[i].Regime;
                        carrierePeriode.IdClient = groupedRegime.Item2[i].IdClient;
                        // If a regime's last year appears twice, the period already closes at the
                        // first of those entries, and the second becomes a separate one-year
                        // period.
                        carrierePeriode.NbTrimestres = nbTrimestres;

                        listCarrierePeriode.Add(carrierePeriode);
                        // Clearing the period makes InitCarrierePeriode open a new one on the next
                        // pass, including on the first year of the next regime.
                        carrierePeriode = null;
                        nbTrimestres = 0;

                        //on remet l'année à jour
                        if (groupedRegime.Item2[i].Annee - currentAnnee > 1)
                        {
                            // Stepping i back makes the loop's i++ land on the same entry again,
                            // so the year after the gap opens the new period instead of being
                            // skipped. Example: at 2005 after 2002, currentAnnee becomes 2005 and
                            // this entry is read again.
                            currentAnnee = groupedRegime.Item2[i].Annee;
                            i--;
                        }
                        else if (currentAnnee == AnneeDepartRetraite)
                        {
                            // Leaves only this regime's loop: its later years are dropped, but the
                            // next regime is still processed.
                            break;
                        }
                    }
                }
            }
        }

        private CarrierePeriode InitCarrierePeriode(CarrierePeriode carrierePeriode, int currentAnnee)
        {
            // A period counts as not started when it is null or still has the default DateDebut. A
            // started period is returned unchanged, so later years extend it.
            if (carrierePeriode == null || carrierePeriode.DateDebut == default(DateTime))
            {
                carrierePeriode = new CarrierePeriode { DateDebut = new System.DateTime(currentAnnee, 01, 01) };
            }

            return carrierePeriode;
        }

        private void AddTrimestresCurrentPeriode(ref int nbTrimestres, Tuple<int, List<AnneeCarriere>> groupedRegime, ref int currentAnnee, int i)
        {
            //si on n'a pas d'erreur de synchro entre le groupement des années et de l'annnée en cours
            if (groupedRegime.Item2[i].Annee - currentAnnee < 2)
            {
                // on remet l'année à jour et on ajoute le nb de trimestres
                currentAnnee = groupedRegime.Item2[i].Annee;
                nbTrimestres = nbTrimestres + groupedRegime.Item2[i].Trimestres;
            }
        }
    }
}
