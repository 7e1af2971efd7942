/*
 * Builds the data for a two-series chart of pension amount against departure age for the study's
 * current hypothesis, and drives saving that chart as a PNG. Init selects the hypothesis results
 * and fills a flat baseline series and a gain series through ObtenirListeDePoints. It then derives
 * the age labels and sets DessinerGraphique so the view draws. Saving and image capture work by
 * toggling boolean properties and publishing a path, so whatever listens to those notifications
 * does the rendering. Both point lists are filled in place, so their references never change after
 * construction.
 */
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.ApplicationInsights.Extensibility;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Media.Imaging;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpGraphiqueEvolutionPensionRetraiteViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// A single encoder kept for the life of the view model; GenererScreenShotGraphique returns
        /// this same object on every call.
        /// </summary>
        public PngBitmapEncoder Graph_ScreenShot { get; } = new PngBitmapEncoder();

        /// <summary>
        /// Kept by Init so that GetSaveScreenShotPath can build a file name from the study's ids;
        /// that method therefore needs Init to have run.
        /// </summary>
        private Etude etudeEnCours;
        /// <summary>
        /// Two colour strings, one per chart series in list order.
        /// </summary>
        private List<string> _paletteCouleurs = new List<string>()
        {
            "#FF7D7A7A",
            "#FF00A7A8"
        };
        private List<string> _xAxisLabels = new List<string>();
        private List<double> _listeDePoints = new List<double>();
        private List<double> _listeDePoints2 = new List<double>();
        /// <summary>
        /// Empty except during ExecuteSaveCommand, which sets it to the target file and clears it
        /// again.
        /// </summary>
        private string _PathScreenShot = string.Empty;

        private RelayCommand _CloseCommand;
        public RelayCommand CloseCommand => _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
        public void ExecuteCloseCommand()
        {
            var sw = Stopwatch.StartNew();
            // Closes through the shared modal view model instead of a stored window, then passes
            // the elapsed seconds under the class and command names.
            ViewModelLocator.ModalVM.CloseModal();
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(PopUpGraphiqueEvolutionPensionRetraiteViewModel)}/{nameof(CloseCommand)}"), sw.Elapsed.TotalSeconds);
        }

        public const string DessinerGraphiquePropertyName = "DessinerGraphique";
        private bool _dessinerGraphique = false;
        public bool DessinerGraphique
        {
            get
            {
                return _dessinerGraphique;
            }

            set
            {
                if (_dessinerGraphique == value)
                {
                    return;
                }

                _dessinerGraphique = value;
                RaisePropertyChanged(DessinerGraphiquePropertyName);
            }
        }

        public const string PaletteCouleursPropertyName = "PaletteCouleurs";
        public List<string> PaletteCouleurs
        {
            get
            {
                return _paletteCouleurs;
            }

            private set
            {
                if (_paletteCouleurs == value)
                {
                    return;
                }

                _paletteCouleurs = value;
                RaisePropertyChanged(PaletteCouleursPropertyName);
            }
        }
        public const string XAxisLabelsPropertyName = "XAxisLabels";
        public List<string> XAxisLabels
        {
            get
            {
                return _xAxisLabels;
            }

            private set
            {
                if (_xAxisLabels == value)
                {
                    return;
                }

                _xAxisLabels = value;
                RaisePropertyChanged(XAxisLabelsPropertyName);
            }
        }

        public const string ListeDePointsPropertyName = "ListeDePoints";
        public List<double> ListeDePoints
        {
            get
            {
                return _listeDePoints;
            }

            private set
            {
                if (_listeDePoints == value)
                {
                    return;
                }

                _listeDePoints = value;
                RaisePropertyChanged(ListeDePointsPropertyName);
            }
        }

        public const string ListeDePoints2PropertyName = "ListeDePoints2";
        public List<double> ListeDePoints2
        {
            get
            {
                return _listeDePoints2;
            }

            private set
            {
                if (_listeDePoints2 == value)
                {
                    return;
                }

                _listeDePoints2 = value;
                RaisePropertyChanged(ListeDePoints2PropertyName);
            }
        }

        public const string GenerateScreenShotEvolutionPropertyName = "GenerateScreenShotEvolution";
        private bool _GenerateScreenShotEvolution = false;
        public bool GenerateScreenShotEvolution
        {
            get
            {
                return _GenerateScreenShotEvolution;
            }

            private set
            {
                if (_GenerateScreenShotEvolution == value)
                {
                    return;
                }

                _GenerateScreenShotEvolution = value;
                RaisePropertyChanged(GenerateScreenShotEvolutionPropertyName);
            }
        }

        public const string PathScreenShotPropertyName = "PathScreenShot";
        public string PathScreenShot
        {
            get
            {
                return _PathScreenShot;
            }

            private set
            {
                if (_PathScreenShot == value)
                {
                    return;
                }

                _PathScreenShot = value;
                RaisePropertyChanged(PathScreenShotPropertyName);
            }
        }
        public override void ExecuteSaveCommand()
        {
            // Order matters. Forcing the flag false first means that setting it true raises a
            // change notification even if it was already true. The path is published before that
            // notification and cleared after it, so it is non-empty only while the redraw is
            // signalled.
            DessinerGraphique = false;
            PathScreenShot = GetSaveScreenShotPath();
            DessinerGraphique = true;
            PathScreenShot = string.Empty;
        }
        public string GetSaveScreenShotPath()
        {
            // The file name joins the client id, the study id and the current hypothesis id.
            // Ids 12, 34 and 56 give Temp\CourbePensions.12.34.56.png under App.PathRapports.
            return Path.Combine(App.PathRapports, $@"Temp\CourbePensions.{etudeEnCours.IdClient}.{etudeEnCours.Id}.{etudeEnCours.HypotheseEnCours.Id}.png");
        }
        public PngBitmapEncoder GenererScreenShotGraphique()
        {
            // Setting true then false raises two notifications in a row and leaves the flag false;
            // the returned encoder holds whatever the listeners added to it while handling those
            // notifications.
            GenerateScreenShotEvolution = true;
            GenerateScreenShotEvolution = false;
            return Graph_ScreenShot;
        }

        public override void Init(Hypothese selectedHypothese, Etude etude)
        {
            Item = etude;
            etudeEnCours = etude;

            // The chart is built from etude.HypotheseEnCours, which replaces the selectedHypothese
            // argument at this point.
            selectedHypothese = etude.HypotheseEnCours;
            // The theoretical age is taken at the hypothesis start date, and reading .Value
            // requires the client's birth date to be set.
            Age Age = RetraiteHelper.CalculerAgeTheorique(etude.IdClientNavigation.DateDeNaissance.Value, selectedHypothese.DateDebutHypothese);

            // Counts calendar years inclusively, so a start year and an end year five apart give
            // 6, and the 6 most recently modified results are then taken.
            var nbAnneesCarriere = selectedHypothese.DateFinHypothese.Year - selectedHypothese.DateDebutHypothese.Year + 1;
            var resultatHypotheseEtudePourDateDepartChoisi = selectedHypothese.ResultatHypothese?.OrderByDescending(obj => obj.DateModification).Take(nbAnneesCarriere);

            ObtenirListeDePoints(resultatHypotheseEtudePourDateDepartChoisi.ToList(), selectedHypothese.TauxPlein, selectedHypothese);

            // The age's year is advanced by the number of points before labelling, so 62 with 6
            // points becomes 68 when it is passed with 6 to RenvoyerLibellesAgesPensionsRetraite.
            Age.Annee += ListeDePoints.Count;
            XAxisLabels = RetraiteHelper.RenvoyerLibellesAgesPensionsRetraite(Age, ListeDePoints.Count);

            // Set last so that the view draws only after both series and the labels are in place.
            DessinerGraphique = true;
        }
        /// <summary>
        /// ListeDePoints gets the first result's pension repeated once per result, which makes a
        /// flat baseline. ListeDePoints2 gets each result's pension minus that first amount.
        /// Amounts 1000, 1050 and 1120 give 1000, 1000, 1000 and 0, 50, 120. The first result is
        /// the first in the order supplied, which from Init means the most recently modified.
        /// </summary>
        private void ObtenirListeDePoints(ICollection<ResultatHypothese> resultatHypothese, DateTime tauxPlein, Hypothese selectedHypothese = null)
        {
            ListeDePoints.Clear();
            ListeDePoints2.Clear();

            // A null or empty selection falls back to all of the hypothesis's results, unfiltered
            // and in their stored order.
            if (resultatHypothese == null || resultatHypothese.Count == 0)
            {
                resultatHypothese = selectedHypothese.ResultatHypothese;
            }

            var premierAgeMontant = resultatHypothese.ElementAtOrDefault(0)?.MontantPension;

            for (int i = 0; i < resultatHypothese.Count; i++)
            {
                ListeDePoints.Add((double)premierAgeMontant);
            }

            for (var i = 0; i < resultatHypothese.Count; i++)
            {
                // Only index 0 is compared with the full-rate date, and only by year; every later
                // point takes the difference branch.
                if (resultatHypothese.ElementAt(i).DateDepartRetraite.Year <= tauxPlein.Year && i == 0)
                {
                    ListeDePoints2.Add(0);
                }
                else
                {
                    var point = resultatHypothese.ElementAt(i).MontantPension - premierAgeMontant;
                    ListeDePoints2.Add((double)point);
                }
            }
        }
    }
}
