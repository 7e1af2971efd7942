/*
 * Draws a career timeline onto CanvasFriseDeVie each time ExecuteDessinerGraphique changes value.
 * It reads the start and retirement years, the list of career periods, the map from regime id to
 * brush, and the study, which supplies the client id of the gap periods it inserts. Drawing runs
 * in a fixed order. First it sorts the periods and inserts "PL" gap periods. Then it cuts each
 * period into one-year slices of a 624-pixel band that starts at x 72, and stacks slices of the
 * same year so they share 92 pixels of height. After that it draws year ticks and labels,
 * quarter-count labels for gaps, the legend, the current-year arrow and the past and future zones.
 * Only ExecuteDessinerGraphique has a change callback, so the other properties must be set before
 * it is toggled. Any exception is traced and stops the drawing at that point.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur.Graphiques
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;
    using System.Windows.Shapes;
    using Model.Entity;

    /// <summary>
    /// Interaction logic for FriseDeVie_Graph.xaml.
    /// </summary>
    public partial class FriseDeVie_Graph : ScreenshotableControl
    {
        #region PublicAttributs

        /// <summary>
        /// Nom de la propriété de l'étude en cours.
        /// </summary>
        public const string EtudeEnCoursPropertyName = "EtudeEnCours";

        /// <summary>
        /// Nom de la propriété de l'année de début de vie pro.
        /// </summary>
        public const string AnneeDebutVieProPropertyName = "AnneeDebutViePro";

        /// <summary>
        /// Nom de la propriété de l'année de départ à la retraite.
        /// </summary>
        public const string AnneeDepartRetraitePropertyName = "AnneeDepartRetraite";

        /// <summary>
        /// Nom de la propriété des périodes de carrière.
        /// </summary>
        public const string CarrieresPeriodesPropertyName = "CarrieresPeriodes";

        /// <summary>
        /// Nom de la propriété de l'exécution du dessin.
        /// </summary>
        public const string ExecuteDessinerGraphiquePropertyName = "ExecuteDessinerGraphique";

        /// <summary>
        /// Nom de la propriété des couleurs de chaque régime.
        /// </summary>
        public const string CouleursRegimePropertyName = "CouleursRegime";

        /// <summary>
        /// Propriété de dépendance de l'étude en cours.
        /// </summary>
        public static readonly DependencyProperty EtudeEnCoursProperty = DependencyProperty.Register("EtudeEnCours", typeof(Etude), typeof(FriseDeVie_Graph), new UIPropertyMetadata());

        /// <summary>
        /// Propriété de dépendance de l'année de début de vie pro
        /// </summary>
        public static readonly DependencyProperty AnneeDebutVieProProperty = DependencyProperty.Register("AnneeDebutViePro", typeof(int), typeof(FriseDeVie_Graph), new UIPropertyMetadata(0));

        /// <summary>
        /// Propriété de dépendance de l'année de départ à la retraite
        /// </summary>
        public static readonly DependencyProperty AnneeDepartRetraiteProperty = DependencyProperty.Register("AnneeDepartRetraite", typeof(int), typeof(FriseDeVie_Graph), new UIPropertyMetadata(0));

        /// <summary>
        /// Propriété de dépendance des carrière*.
        /// </summary>
        public static readonly DependencyProperty CarrieresPeriodesProperty = DependencyProperty.Register("CarrieresPeriodes", typeof(List<CarrierePeriode>), typeof(FriseDeVie_Graph), new UIPropertyMetadata());

        /// <summary>
        /// Propriété de dépendance de l'exécution du dessin.
        /// </summary>
        public static readonly DependencyProperty ExecuteDessinerGraphiqueProperty = DependencyProperty.Register("ExecuteDessinerGraphique", typeof(bool), typeof(FriseDeVie_Graph), new UIPropertyMetadata(false, new PropertyChangedCallback(DessinerGraphique)));
        /// <summary>
        /// Propriété de dépendance des couleurs de chaque régime.
        /// </summary>
        public static readonly DependencyProperty CouleursRegimeProperty = DependencyProperty.Register("CouleursRegime", typeof(Dictionary<int, Brush>), typeof(FriseDeVie_Graph), new UIPropertyMetadata());

        #endregion PublicAttributs

        #region PrivatesAttributes

        /// <summary>
        /// Contient la liste des contrôles ajoutés.
        /// </summary>
        private readonly System.Collections.ArrayList _listeControlesAjoutes;

        #endregion PrivatesAttributes

        #region PublicConstructors
        /// <summary>
        ///     Construit un <see cref="FriseDeVie_Graph"/> 
        /// </summary>
        public FriseDeVie_Graph()
        {
            // Loads the XAML, which supplies the template elements the drawing code reads or
            // copies styles and sources from: txtRegime, imgBarreAnnee, txtAnneeRegime, the arrow
            // images and the past, future and year labels.
            InitializeComponent();

            // The readonly field has no initializer, so it is null here and the list is always
            // created; the drawing methods append every rectangle, tick, label, box and connector
            // line they put on the canvas to it.
            if (this._listeControlesAjoutes == null)
            {
                this._listeControlesAjoutes = new System.Collections.ArrayList();
            }
        }
        #endregion constructors

        #region PublicProperties

        /// <summary>
        /// Propriété de mon contrôle utilisateur.
        /// </summary>
        public Etude EtudeEnCours
        {
            get
            {
                return (Etude)GetValue(EtudeEnCoursProperty);
            }

            set
            {
                SetValue(EtudeEnCoursProperty, value);
            }
        }

        /// <summary>
        /// Propriété de mon contrôle utilisateur.
        /// </summary>
        public int AnneeDebutViePro
        {
            get
            {
                return (int)GetValue(AnneeDebutVieProProperty);
            }

            set
            {
                SetValue(AnneeDebutVieProProperty, value);
            }
        }

        /// <summary>
        /// Propriété de mon contrôle utilisateur.
        /// </summary>
        public int AnneeDepartRetraite
        {
            get
            {
                return (int)GetValue(AnneeDepartRetraiteProperty);
            }

            set
            {
                SetValue(AnneeDepartRetraiteProperty, value);
            }
        }

        /// <summary>
        /// Propriété du résultat du calcul de la carrière.
        /// </summary>
        public List<CarrierePeriode> CarrieresPeriodes
        {
            get
            {
                return (List<CarrierePeriode>)GetValue(CarrieresPeriodesProperty);
            }

            set
            {
                SetValue(CarrieresPeriodesProperty, value);
            }
        }

        /// <summary>
        /// Propriété de l'exécution du dessin de mon graphique.
        /// </summary>
        public bool ExecuteDessinerGraphique
        {
            get
            {
                return (bool)GetValue(ExecuteDessinerGraphiqueProperty);
            }

            set
            {
                SetValue(ExecuteDessinerGraphiqueProperty, value);
            }
        }

        /// <summary>
        /// Propriété des couleurs de chaque régime.
        /// </summary>
        public Dictionary<int, Brush> CouleursRegime
        {
            get
            {
                return (Dictionary<int, Brush>)GetValue(CouleursRegimeProperty);
            }

            set
            {
                SetValue(CouleursRegimeProperty, value);
            }
        }
        #endregion PublicProperties

        #region PrivateMethods

        /// <summary>
        /// Dessiner le graphique de la frise de vie.
        /// </summary>
        /// <param name="d">Data context</param>
        /// <param name="e">Les événements</param>
        private static void DessinerGraphique(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // WPF calls this only when ExecuteDessinerGraphique really changes value, so going
            // from true to false also redraws and setting the same value twice does nothing; if d
            // is not this control type, the cast yields null and the first call inside the try
            // throws.
            FriseDeVie_Graph ctrlFriseDeVieGraph = (d as FriseDeVie_Graph);
            int nbLegendes;
            double largeurAnnee;

            List<int> annees = new List<int>();
            List<TextBlock> listeAnneeEnMemoire = new List<TextBlock>();
            List<string> regimesLegendes = new List<string>();
            Dictionary<int, Regime> listeLibellesRegimes = new Dictionary<int, Regime>();
            // X position of the last year label placed on each of the two label rows (top 195 for
            // the "Haut" one, top 180 for the "Lower" one); the tick methods use them to stop
            // labels from colliding.
            int lastXLabelAnneeDateFinPeriodeHaut;
            int lastXLabelAnneeDateFinPeriodLower;
            // Starting at -28 gives -28 + 101 = 73, so the first quarter-count label on each side
            // takes the nearer row whenever its slice x plus half a year exceeds 73.
            int XDernierTLHaut = -28; // Si il y a des périodes lacunaires dans le régime Carsat on les affiche sur une "ligne"
            int XDernierTLBas = -28; // Si il y a des périodes lacunaires dans le régime Carsat on les affiche sur une "ligne"

            try
            {
                // Takes the tracked controls of an earlier draw off the canvas and empties the
                // tracking list.
                ClearGraphique(ctrlFriseDeVieGraph);

                /* Label de l'année de début de vie pro */
                ctrlFriseDeVieGraph.txtAnneeDebutViePro.Text = ctrlFriseDeVieGraph.AnneeDebutViePro.ToString();

                // With both rows starting at 0, the first year label (left at least 72 - 18 = 54)
                // always clears 0 + 32 and lands on the row at 180.
                lastXLabelAnneeDateFinPeriodeHaut = 0;
                lastXLabelAnneeDateFinPeriodLower = 0;

                /* Label de l'année de départ à la retraite */
                ctrlFriseDeVieGraph.txtAnneeDepartRetraite.Text = ctrlFriseDeVieGraph.AnneeDepartRetraite.ToString();

                /* Ajout de l'année de début de vie active et de l'année de départ à la retraite*/
                annees.Add(ctrlFriseDeVieGraph.AnneeDebutViePro);
                // The start and retirement years are seeded into annees, so the tick methods never
                // add a second label for them; the fixed XAML text blocks show those two years.
                listeAnneeEnMemoire.Add(ctrlFriseDeVieGraph.txtAnneeDebutViePro);
                annees.Add(ctrlFriseDeVieGraph.AnneeDepartRetraite);
                listeAnneeEnMemoire.Add(ctrlFriseDeVieGraph.txtAnneeDepartRetraite);

                /* On ajoute les périodes lacunaires (régime PL) */
                nbLegendes = ctrlFriseDeVieGraph.CarrieresPeriodes.Count;
                // Sorting by start date first makes AjoutDesPeriodesLacunaires emit each inserted
                // gap just before the period that follows it, because it copies the periods in
                // list order.
                ctrlFriseDeVieGraph.CarrieresPeriodes = ctrlFriseDeVieGraph.CarrieresPeriodes.OrderBy(per => per.DateDebut).ToList();
                // The result is written back into the dependency property, so after a draw
                // CarrieresPeriodes holds the sorted list with the PL periods included.
                ctrlFriseDeVieGraph.CarrieresPeriodes = AjoutDesPeriodesLacunaires(ctrlFriseDeVieGraph, ref nbLegendes);

                /*
                 * On va trier par ordre chronologique les différentes périodes carrières */
                ctrlFriseDeVieGraph.CarrieresPeriodes = TrierOrdreChronologiquePeriodes(ctrlFriseDeVieGraph.CarrieresPeriodes);

                /* Largeur d'une année sur le graphique */
                largeurAnnee = 624.0 / (ctrlFriseDeVieGraph.AnneeDepartRetraite - ctrlFriseDeVieGraph.AnneeDebutViePro);

                /* Arrondir au supérieur */
                double largeurAnneeAffichee = Math.Ceiling(largeurAnnee);

                /* Il faut calculer la hauteur de chaque barre de régime !!! */
                List<RectangleRegime> listRectanglesRegime = new List<RectangleRegime>();

                // For each period in chronological order, this builds one slice per covered year,
                // then the start tick, the end tick and the legend entry; the order matters
                // because the last-label positions passed by ref carry over from one period to the
                // next.
                foreach (CarrierePeriode periode in ctrlFriseDeVieGraph.CarrieresPeriodes)
                {
                    // Runs from the start year to the end year but stops before the retirement
                    // year, so a period starting at or after retirement gets no slice; with 1990
                    // to 2030, a year is 624 / 40 = 15.6 pixels and each slice is
                    // Math.Ceiling(15.6) = 16 wide.
                    for (int annee = periode.DateDebut.Year; annee < ctrlFriseDeVieGraph.AnneeDepartRetraite && annee <= periode.DateFin.Year; annee++)
                    {
                        // One record per period and year; the height is left unset until
                        // ObtenirPeriodes knows how many periods share that year.
                        RectangleRegime donnees = new RectangleRegime
                        {
                            Periode = periode,
                            AnneeDebut = annee,
                            Largeur = largeurAnneeAffichee,
                            AnneeFin = annee + 1,
                            RegimeEnCours = periode.Regime,
                            RectangleDuRegime = new Rectangle
                            {
                                Fill = AffecterCouleurRegime(ctrlFriseDeVieGraph, periode),
                                Width = largeurAnneeAffichee
                            }
                        };

                        // The last year before retirement gets the remainder of the band instead:
                        // with 40 years of 15.6, that is 624 - 15.6 × 39 = 15.6.
                        if (annee == (ctrlFriseDeVieGraph.AnneeDepartRetraite - 1))
                        {
                            double largeurDerniereAnnee = 624 - (largeurAnnee * ((ctrlFriseDeVieGraph.AnneeDepartRetraite - ctrlFriseDeVieGraph.AnneeDebutViePro) - 1));
                            donnees.Largeur = largeurDerniereAnnee;
                            donnees.RectangleDuRegime.Width = largeurDerniereAnnee;
                        }

                        listRectanglesRegime.Add(donnees);
                    }

                    /* Les labels des années inscrites en dessous de la barre */
                    ObtenirBarresAnneesDateDebut(ctrlFriseDeVieGraph, largeurAnnee, annees, listeAnneeEnMemoire, ref lastXLabelAnneeDateFinPeriodeHaut, ref lastXLabelAnneeDateFinPeriodLower, periode);

                    /* On récupère l'année max de chaque période */
                    ObtenirBarresAnneesDateFin(ctrlFriseDeVieGraph, largeurAnnee, annees, listeAnneeEnMemoire, ref lastXLabelAnneeDateFinPeriodeHaut, ref lastXLabelAnneeDateFinPeriodLower, periode);

                    /* On génère la légende pour chaque régime en fonction de leur id */
                    GenererLegende(listeLibellesRegimes, periode);
                }

                /* C'est parti pour génerer les différentes périodes. */
                var rectanglesGroupByAnneeDebut = listRectanglesRegime.GroupBy(rect => rect.AnneeDebut);
                // Band height shared by every slice that starts in the same year.
                double hauteurTotal = 92;

                // Slices go on the canvas before the gap labels, because GetPeriodesLacunaires
                // reads their final height and margin.
                ObtenirPeriodes(ctrlFriseDeVieGraph, rectanglesGroupByAnneeDebut, hauteurTotal);

                /* Périodes lacunaires */
                if (ctrlFriseDeVieGraph.CarrieresPeriodes.Any(periode => periode.Regime.Acronyme == "PL"))
                {
                    // The two x values are passed by ref so each quarter-count label can see where
                    // the previous one on its side of the axis went.
                    GetPeriodesLacunaires(ctrlFriseDeVieGraph, ref XDernierTLHaut, ref XDernierTLBas, listRectanglesRegime);
                }

                /* On génère la légende des régimes */
                nbLegendes = 0;
                // nbLegendes is reset to 0 just before this call because ObtenirLegende uses it as
                // the slot number that picks each legend entry's column and row.
                ObtenirLegende(ctrlFriseDeVieGraph, regimesLegendes, listeLibellesRegimes, ref nbLegendes);

                /* Date d'aujourd'hui - On vérifie la date d'aujourd'hui pour positionner le curseur de l'animation à cet endroit là grâce à des marges */
                ctrlFriseDeVieGraph.imgFlecheActuelle.Margin = new Thickness(Convert.ToInt32(72 + (largeurAnnee * (DateTime.Now.Year - ctrlFriseDeVieGraph.AnneeDebutViePro)) - 3), ctrlFriseDeVieGraph.imgFlecheActuelle.Margin.Top, 0, 0);
                // Centres the "current" caption on the same x by subtracting half its width.
                ctrlFriseDeVieGraph.blocTxtActuelleLibelle.Margin = new Thickness(Convert.ToInt32(72 + (largeurAnnee * (DateTime.Now.Year - ctrlFriseDeVieGraph.AnneeDebutViePro)) - (ctrlFriseDeVieGraph.blocTxtActuelleLibelle.Width / 2)), ctrlFriseDeVieGraph.txtActuelleLibelle.Margin.Top, 0, 0);
                // The year text sits 18 to the left of the same x at top 319, the same offset the
                // year labels under the band use.
                ctrlFriseDeVieGraph.txtAnnee.Text = DateTime.Now.Year.ToString();

                /* Calcul de la position de l'année affichée au dessus de la flèche */
                ctrlFriseDeVieGraph.txtAnnee.Margin = new Thickness(Convert.ToInt32(((DateTime.Now.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) * largeurAnnee) + 72 - 18), 319, 0, 0);

                /* Si l'année de début de vie pro n'est pas égale à l'année d'aujourd'hui, on affiche la label Passé */
                int largeurTxtPasse = 0;
                // Stays 0 when the career starts in the current year, which makes LargeurTxtPasse
                // collapse the past arrow.
                largeurTxtPasse = CheckIfDebutAnneeVieProAujourdhui(ctrlFriseDeVieGraph, largeurAnnee, largeurTxtPasse);

                /* On redimensionne la largeur de la label 'Passé' et on vérifie si la largeur est égale à 0, si oui on cache l'image de la flèche 'Passé' + on vide le text qu'il ne reste pas visible dans un corner */
                LargeurTxtPasse(ctrlFriseDeVieGraph, largeurTxtPasse);
                // Must follow LargeurTxtPasse, since it tests the width that call just set.
                TextTxtPasse(ctrlFriseDeVieGraph);

                /* On calcul la largeur de la zone futur grâce à la largeur d'une annee + le nb d'année totale * largeurAnnee */
                int largeurTxtFutur = 0;
                // Must run after LargeurTxtPasse: it checks whether the past arrow was collapsed
                // to decide whether the current year counts toward the future zone.
                largeurTxtFutur = LargeurTxtFutur(ctrlFriseDeVieGraph, largeurAnnee);

                /* on affecte les valeurs dans mon Width + vérification si j'ai une valeure positive sinon j'affecte mon label Futur à zéro + cache la flèche Futur */
                AffecterLargeurTxtFutur(ctrlFriseDeVieGraph, largeurTxtFutur);

                /* Si mon txtFutur ne pas suffisamment de place, on le met à zéro sinon j'affecte un text */
                AffecterTextToTxtFutur(ctrlFriseDeVieGraph);
            }
            catch (Exception ex)
            {
                // Failures reach this catch: a null period list or colour map, a null study when a
                // gap is inserted, or a PL period without a slice. The drawing then stops,
                // controls already added stay on the canvas, and only a trace line is written.
                Trace.WriteLine("FriseDeVieGraph - DessinerGraphique() : " + ex.Message);
            }
        }

        /// <summary>
        /// Obtenir la légende en Bas à gauche avec les couleurs et le nom du régime
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="listeRegimesLegendes"> Liste des noms de chaque régime </param>
        /// <param name="listeLibellesRegimes"> Liste des régimes </param>
        /// <param name="noRegime"> Compteur du numéro du régime </param>
        private static void ObtenirLegende(FriseDeVie_Graph ctrlFriseDeVieGraph, List<string> listeRegimesLegendes, Dictionary<int, Regime> listeLibellesRegimes, ref int noRegime)
        {
            // Builds one coloured square and one name per distinct regime, three per column,
            // numbered from the incoming value of noRegime.
            Border bordureCouleurRegime;
            foreach (int idRegime in listeLibellesRegimes.Keys)
            {
                Regime regimeValeur = listeLibellesRegimes[idRegime];

                // Uses the same id key and DarkBlue fallback as the bar colours, so each legend
                // square matches its bars.
                var couleurRegimesEnCours = AffecterCouleursRegimesSelonCle(ctrlFriseDeVieGraph, idRegime);

                /* Affichage de toutes les régimes + leur couleur en bas à gauche, trois par colonne */
                bordureCouleurRegime = new Border
                {
                    BorderThickness = new Thickness(1),
                    BorderBrush = Brushes.Black,
                    Width = 16,
                    Height = 16,
                    Background = couleurRegimesEnCours,
                    Margin = new Thickness(24 + (284 * Convert.ToUInt32(Math.Truncate(Convert.ToDouble(noRegime / 3)))), 360 + (20 * (noRegime % 3)), 0, 0)
                };
                // Slot 4, for example, gives column 4 / 3 = 1 and row 4 % 3 = 1, so the square
                // sits at left 24 + 284 = 308 and top 360 + 20 = 380.
                ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(bordureCouleurRegime);
                ctrlFriseDeVieGraph._listeControlesAjoutes.Add(bordureCouleurRegime);

                // Copies size and colours from the txtRegime template and sits 21 pixels right of
                // its square, in the same column and row.
                TextBlock txtNomRegime = new TextBlock
                {
                    Width = ctrlFriseDeVieGraph.txtRegime.Width,
                    Height = ctrlFriseDeVieGraph.txtRegime.Height,
                    Background = ctrlFriseDeVieGraph.txtRegime.Background,
                    Foreground = ctrlFriseDeVieGraph.txtRegime.Foreground,
                    Text = regimeValeur.Nom,
                    Margin = new Thickness(45 + (284 * Convert.ToInt32(Math.Truncate(Convert.ToDouble(noRegime / 3)))), 360 + (20 * (noRegime % 3)), 0, 0)
                };
                ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(txtNomRegime);
                ctrlFriseDeVieGraph._listeControlesAjoutes.Add(txtNomRegime);

                listeRegimesLegendes.Add(regimeValeur.Nom);
                // The caller's counter advances by one per regime, so it ends as the number of
                // legend entries.
                noRegime = noRegime + 1;
            }
        }

        /// <summary>
        /// Générer les périodes par années.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="rectanglesGroupByAnneeDebut"> La liste de mes rectangles groupé en fonction des années </param>
        /// <param name="hauteurTotal"> La hauteur totale de mon graph </param>
        private static void ObtenirPeriodes(FriseDeVie_Graph ctrlFriseDeVieGraph, IEnumerable<IGrouping<int, RectangleRegime>> rectanglesGroupByAnneeDebut, double hauteurTotal)
        {
            // Each group holds every slice that begins in one year, one slice per period covering
            // that year.
            foreach (IGrouping<int, RectangleRegime> rectangle in rectanglesGroupByAnneeDebut)
            {
                // The selection is re-enumerated by each Count() call below; the group is not
                // re-sorted, so slices stack in the order the periods were processed.
                var itemsRectangle = rectangle.Select(rect => rect);

                double estimationHauteurRectangle = 0;
                foreach (RectangleRegime rectangleRegime in itemsRectangle)
                {
                    // Slices of the same year share the 92 pixels equally: two periods in one year
                    // give 46 each, a lone period keeps all 92.
                    rectangleRegime.RectangleDuRegime.Height = hauteurTotal / itemsRectangle.Count();
                    rectangleRegime.Hauteur = hauteurTotal / itemsRectangle.Count();
                    // Left is 72 plus the exact year width times the years since the start
                    // year; top starts at 84 and moves down by each earlier slice of the group, so
                    // a pair lands at 84 and 130.
                    rectangleRegime.RectangleDuRegime.Margin = new Thickness(72 + ((624.0 / (ctrlFriseDeVieGraph.AnneeDepartRetraite - ctrlFriseDeVieGraph.AnneeDebutViePro)) * (rectangleRegime.AnneeDebut - ctrlFriseDeVieGraph.AnneeDebutViePro)), 84 + estimationHauteurRectangle, 0, 0);
                    estimationHauteurRectangle += rectangleRegime.RectangleDuRegime.Height;
                    ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(rectangleRegime.RectangleDuRegime);
                    ctrlFriseDeVieGraph._listeControlesAjoutes.Add(rectangleRegime.RectangleDuRegime);
                }
            }
        }

        /// <summary>
        /// Obtenir les périodes lacunaires du régime PL.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="XDernierTLHaut"> La position du dernier label TL au dessus de l'axe du temps </param>
        /// <param name="XDernierTLBas"> La position du dernier label TL au dessous de l'axe du temps </param>
        /// <param name="listRectanglesRegimes"> La liste de mes rectangles créés </param>
        private static void GetPeriodesLacunaires(FriseDeVie_Graph ctrlFriseDeVieGraph, ref int XDernierTLHaut, ref int XDernierTLBas, List<RectangleRegime> listRectanglesRegimes)
        {
            // Walks the periods and handles only the PL gap periods that
            // AjoutDesPeriodesLacunaires inserted.
            foreach (CarrierePeriode periode in ctrlFriseDeVieGraph.CarrieresPeriodes)
            {
                if (periode.Regime.Acronyme == "PL")
                {
                    // Counts four quarters for every calendar year the gap spans, both ends
                    // included: a gap from 2001 to 2003 gives (2 × 4) + 4 = 12.
                    int tl = ((periode.DateFin.Year - periode.DateDebut.Year) * 4) + 4;

                    // Takes the slice drawn for the gap's first year; First throws when there is
                    // none, for example if the gap starts at or after the retirement year, and the
                    // whole draw then ends in the outer catch.
                    RectangleRegime rectReg = listRectanglesRegimes.First(rect => rect.AnneeDebut == periode.DateDebut.Year && rect.RegimeEnCours.Acronyme == "PL");

                    /* Dans la variable tl on indique le nb de trimestre lacunaire */
                    TraiterTrimestresLacunaires(ctrlFriseDeVieGraph, rectReg.RectangleDuRegime, rectReg.Largeur, ref XDernierTLHaut, ref XDernierTLBas, tl);
                }
            }
        }

        /// <summary>
        /// On affecte un text dans la label du txt Futur.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        private static void AffecterTextToTxtFutur(FriseDeVie_Graph ctrlFriseDeVieGraph)
        {
            // Below 64 pixels the future zone gets no caption, so the word never overflows a
            // narrow zone.
            if (ctrlFriseDeVieGraph.txtFutur.Width < 64)
            {
                ctrlFriseDeVieGraph.txtFutur.Text = string.Empty;
            }
            else
            {
                ctrlFriseDeVieGraph.txtFutur.Text = "FUTUR";
            }
        }

        /// <summary>
        /// On affecte une largeur à la zone comprise entre l'année d'aujourd'hui et l'année de départ à la retraite.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="largeurTxtFutur"> La largeur dessinant la durée entre l'année d'aujourd'hui et l'année de départ à la retraite </param>
        private static void AffecterLargeurTxtFutur(FriseDeVie_Graph ctrlFriseDeVieGraph, int largeurTxtFutur)
        {
            // A zero or negative width, meaning retirement falls in or before the current year,
            // collapses the future arrow.
            if (largeurTxtFutur > 0)
            {
                ctrlFriseDeVieGraph.txtFutur.Width = largeurTxtFutur;
                ctrlFriseDeVieGraph.imgFlecheFutur.Visibility = Visibility.Visible;
                // Anchors the zone's right edge at x 668 whatever its width, so the zone grows
                // leftward from there.
                ctrlFriseDeVieGraph.txtFutur.Margin = new Thickness(668 - ctrlFriseDeVieGraph.txtFutur.Width, 259, 0, 0);
            }
            else
            {
                ctrlFriseDeVieGraph.txtFutur.Width = 0;
                ctrlFriseDeVieGraph.imgFlecheFutur.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Il faut calculer la largeur de la zone comprise entre l'année d'aujourd'hui et l'année de départ à la retraite.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="largeurAnnee"> la largeur d'une année </param>
        /// <returns> la valeur de la largeur de la zone du Text Futur </returns>
        private static int LargeurTxtFutur(FriseDeVie_Graph ctrlFriseDeVieGraph, double largeurAnnee)
        {
            int largeurTxtFutur;
            // When the past arrow is still shown, the current year is counted in the future zone
            // as well.
            if (ctrlFriseDeVieGraph.imgFlechePassee.Visibility != Visibility.Collapsed)
            {
                // With 10 years left on a 15.6 scale: 15.6 × 11 = 171.6, rounded to 172, minus 36
                // gives 136 pixels.
                largeurTxtFutur = Convert.ToInt32(largeurAnnee * ((ctrlFriseDeVieGraph.AnneeDepartRetraite - DateTime.Now.Year) + 1)) - 36;
            }
            else
            {
                // Same formula without the extra year: 15.6 × 10 = 156, minus 36 gives 120.
                largeurTxtFutur = Convert.ToInt32(largeurAnnee * (ctrlFriseDeVieGraph.AnneeDepartRetraite - DateTime.Now.Year)) - 36;
            }

            return largeurTxtFutur;
        }

        /// <summary>
        /// On affecte un text dans la label passé mais s'il y a assez de place.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        private static void TextTxtPasse(FriseDeVie_Graph ctrlFriseDeVieGraph)
        {
            // Below 62 pixels the past zone gets no caption, so the word never overflows a narrow
            // zone.
            if (ctrlFriseDeVieGraph.txtPasse.Width < 62)
            {
                ctrlFriseDeVieGraph.txtPasse.Text = string.Empty;
            }
            else
            {
                ctrlFriseDeVieGraph.txtPasse.Text = "PASSÉ";
            }
        }

        /// <summary>
        /// On fait une largeur à la zone comprise entre l'année de début de la vie pro et l'année d'aujourd'hui.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="largeurTxtPasse"> La Largeur comprise entre l'année de début de la vie pro et l'année d'aujourd'hui </param>
        private static void LargeurTxtPasse(FriseDeVie_Graph ctrlFriseDeVieGraph, int largeurTxtPasse)
        {
            // A zero or negative width, meaning the career starts in the current year, hides the
            // past zone and collapses its arrow; LargeurTxtFutur reads that visibility afterwards.
            if (largeurTxtPasse > 0)
            {
                ctrlFriseDeVieGraph.txtPasse.Width = largeurTxtPasse;
                ctrlFriseDeVieGraph.imgFlechePassee.Visibility = Visibility.Visible;
            }
            else
            {
                ctrlFriseDeVieGraph.txtPasse.Width = 0;
                ctrlFriseDeVieGraph.imgFlechePassee.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// On vérifie si l'année de début de vie pro est identique à l'année d'aujourd'hui, dans le cas c'est n'est pas le cas on affiche le label Passé.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="largeurAnnee"> La largeur d'une année </param>
        /// <param name="largeurTxtPasse"> La largeur de la zone Passée </param>
        /// <returns>la largeur de la zone Passée</returns>
        private static int CheckIfDebutAnneeVieProAujourdhui(FriseDeVie_Graph ctrlFriseDeVieGraph, double largeurAnnee, int largeurTxtPasse)
        {
            if (ctrlFriseDeVieGraph.AnneeDebutViePro != DateTime.Now.Year)
            {
                // Elapsed years times the year width, minus 40: 30 years at 15.6 gives 468 - 40 =
                // 428 pixels.
                largeurTxtPasse = Convert.ToInt32(largeurAnnee * (DateTime.Now.Year - ctrlFriseDeVieGraph.AnneeDebutViePro)) - 40;
            }

            // Returns the incoming value unchanged when the career starts in the current year; the
            // caller passes 0.
            return largeurTxtPasse;
        }

        /// <summary>
        /// Affecter une couleur dans le rectangle du régime.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="maCle"> Clé </param>
        /// <returns> La couleur à affecter dans le rectangle </returns>
        private static System.Windows.Media.Brush AffecterCouleursRegimesSelonCle(FriseDeVie_Graph ctrlFriseDeVieGraph, int maCle)
        {
            // Any regime id missing from CouleursRegime is drawn in DarkBlue.
            if (ctrlFriseDeVieGraph.CouleursRegime.ContainsKey(maCle))
            {
                return ctrlFriseDeVieGraph.CouleursRegime[maCle];
            }
            else
            {
                return System.Windows.Media.Brushes.DarkBlue;
            }
        }

        /// <summary>
        /// Affecter une couleur pour chaque régime dans mon dictionnaire.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="carriere"> La période du régime passé en paramètre </param>
        /// <returns> La couleur à affecter dans le rectangle représentant le régime</returns>

        private static System.Windows.Media.Brush AffecterCouleurRegime(FriseDeVie_Graph ctrlFriseDeVieGraph, CarrierePeriode carriere)
        {
            // Keys on the regime id converted to int, the same key the legend uses, so a PL period
            // looks up -1.
            if (ctrlFriseDeVieGraph.CouleursRegime.ContainsKey(Convert.ToInt32(carriere.Regime.Id)))
            {
                return ctrlFriseDeVieGraph.CouleursRegime[Convert.ToInt32(carriere.Regime.Id)];
            }
            else
            {
                return System.Windows.Media.Brushes.DarkBlue;
            }
        }

        /// <summary>
        /// Générer la légende des régimes.
        /// </summary>
        /// <param name="listeLibellesRegimes"> Dictionnaire qui contient la liste des régimes </param>
        /// <param name="carriere"> La période en cours </param>
        private static void GenererLegende(Dictionary<int, Regime> listeLibellesRegimes, CarrierePeriode carriere)
        {
            // Keeps the first Regime object seen for each id; periods with no regime add no legend
            // entry.
            if (carriere.Regime != null && !listeLibellesRegimes.ContainsKey(Convert.ToInt32(carriere.Regime.Id)))
            {
                listeLibellesRegimes.Add(Convert.ToInt32(carriere.Regime.Id), carriere.Regime);
            }
        }

        /// <summary>
        /// Clear mon graphique
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph">Mon contrôle utilisateur</param>
        private static void ClearGraphique(FriseDeVie_Graph ctrlFriseDeVieGraph)
        {
            // Removes the tracked shapes of an earlier draw from the canvas, then empties the
            // tracking list.
            if (ctrlFriseDeVieGraph._listeControlesAjoutes != null && ctrlFriseDeVieGraph._listeControlesAjoutes.Count > 0)
            {
                foreach (UIElement controle in ctrlFriseDeVieGraph._listeControlesAjoutes)
                {
                    ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Remove(controle);
                }

                ctrlFriseDeVieGraph._listeControlesAjoutes.Clear();
            }
        }

        /// <summary>
        /// Obtenir les barres représentant les années en fonction de leur date de fin.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="largeurAnnee"> Largeur d'une année </param>
        /// <param name="listeAnnees">  La liste des années </param>
        /// <param name="listeLabelsAnnees">  La liste des labels des années </param>
        /// <param name="lastXLabelAnneeHaut"> La position du dernier label affiché au dessus de l'axe du temps </param>
        /// <param name="lastXLabelAnneeBas"> La position du dernier label affiché au dessous de l'axe du temps </param>
        /// <param name="carriere"> La période involvée </param>
        private static void ObtenirBarresAnneesDateFin(FriseDeVie_Graph ctrlFriseDeVieGraph, double largeurAnnee, List<int> listeAnnees, List<TextBlock> listeLabelsAnnees, ref int lastXLabelAnneeHaut, ref int lastXLabelAnneeBas, CarrierePeriode carriere)
        {
            // Marks the boundary just after a period, the first year after its end year, unless
            // that year already has a label.
            if (!listeAnnees.Contains(carriere.DateFin.Year + 1))
            {
                // No tick where the boundary falls on the current year, which the arrow already
                // marks.
                if ((carriere.DateFin.Year + 1) != DateTime.Now.Year)
                {
                    // No tick for a period ending in the retirement year, whose boundary would
                    // fall past the band's end.
                    if (carriere.DateFin.Year != ctrlFriseDeVieGraph.AnneeDepartRetraite)
                    {
                        // The tick copies imgBarreAnnee and sits on the boundary x at top 79; with
                        // a 1990 start and a 15.6 scale, a period ending in 1999 puts it at 10 ×
                        // 15.6 + 72 = 228.
                        Image shrtBarre = new Image
                        {
                            Source = ctrlFriseDeVieGraph.imgBarreAnnee.Source,
                            Width = ctrlFriseDeVieGraph.imgBarreAnnee.Width,
                            Height = ctrlFriseDeVieGraph.imgBarreAnnee.Height,
                            Margin = new Thickness(((carriere.DateFin.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) + 1) * largeurAnnee + 72, 79, 0, 0)
                        };
                        ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(shrtBarre);
                        ctrlFriseDeVieGraph._listeControlesAjoutes.Add(shrtBarre);

                        // Height NaN lets the label size itself to its text; width and colour come
                        // from the txtAnneeRegime template.
                        TextBlock lbl = new TextBlock
                        {
                            Foreground = ctrlFriseDeVieGraph.txtAnneeRegime.Foreground,
                            Text = (carriere.DateFin.Year + 1).ToString(),
                            Width = ctrlFriseDeVieGraph.txtAnneeRegime.Width,
                            Height = double.NaN
                        };
                        // Labels are centred by shifting 18 left of the tick; they start on the
                        // row at top 180.
                        lbl.Margin = new Thickness(((carriere.DateFin.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) + 1) * largeurAnnee + 72 - 18, 180, 0, 0);

                        // A label closer than 32 pixels to the last one on the 180 row moves to
                        // the 195 row; if that row is also too close, the label is collapsed. In
                        // both cases it stays on the canvas and its year counts as done.
                        if ((lastXLabelAnneeBas + 32) > lbl.Margin.Left)
                        {
                            if ((lastXLabelAnneeHaut + 32) > lbl.Margin.Left)
                            {
                                lbl.Visibility = Visibility.Collapsed;
                            }
                            else
                            {
                                // Second row at top 195, tracked by lastXLabelAnneeHaut.
                                lbl.Margin = new Thickness(((carriere.DateFin.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) + 1) * largeurAnnee + 72 - 18, 195, 0, 0);
                                lastXLabelAnneeHaut = Convert.ToInt32(lbl.Margin.Left);
                            }
                        }
                        else
                        {
                            // The label stays on the 180 row and becomes the new reference for
                            // that row.
                            lastXLabelAnneeBas = Convert.ToInt32(lbl.Margin.Left);
                        }

                        // The name is built from the year.
                        lbl.Name = "lbl" + (carriere.DateFin.Year + 1).ToString();
                        ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(lbl);
                        ctrlFriseDeVieGraph._listeControlesAjoutes.Add(lbl);

                        // Recording the year stops any later period from adding a second tick or
                        // label for it.
                        listeAnnees.Add(carriere.DateFin.Year + 1);
                        listeLabelsAnnees.Add(lbl);
                    }
                }
            }
        }

        /// <summary>
        /// Obtenir les barres représentant les années en fonction de leur date de début.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="largeurAnnee"> Largeur d'une année </param>
        /// <param name="listeAnnees">  La liste des années </param>
        /// <param name="listeLabelsAnnees">  La liste des labels des années </param>
        /// <param name="lastXLabelAnneeHaut"> La position du dernier label affiché au dessus de l'axe du temps </param>
        /// <param name="lastXLabelAnneeBas"> La position du dernier label affiché au dessous de l'axe du temps </param>
        /// <param name="carriere"> La période involvée </param>
        private static void ObtenirBarresAnneesDateDebut(FriseDeVie_Graph ctrlFriseDeVieGraph, double largeurAnnee, List<int> listeAnnees, List<TextBlock> listeLabelsAnnees, ref int lastXLabelAnneeHaut, ref int lastXLabelAnneeBas, CarrierePeriode carriere)
        {
            // Marks the first year of a period at its left edge unless that year already has a
            // label; the seeded start and retirement years are skipped this way.
            if (!listeAnnees.Contains(carriere.DateDebut.Year))
            {
                // No tick on the current year, which the arrow already marks.
                if (carriere.DateDebut.Year != DateTime.Now.Year)
                {
                    // The start tick sits at top 60, higher than the end tick at 79; with a 1990
                    // start and a 15.6 scale, a period starting in 2000 gets x = 156 + 72 = 228.
                    Image shrtBarre = new Image
                    {
                        Source = ctrlFriseDeVieGraph.imgBarreAnnee.Source,
                        Width = ctrlFriseDeVieGraph.imgBarreAnnee.Width,
                        Height = ctrlFriseDeVieGraph.imgBarreAnnee.Height,
                        Margin = new Thickness((carriere.DateDebut.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) * largeurAnnee + 72, 60, 0, 0)
                    };
                    ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(shrtBarre);
                    ctrlFriseDeVieGraph._listeControlesAjoutes.Add(shrtBarre);

                    TextBlock lbl = new TextBlock
                    {
                        Foreground = ctrlFriseDeVieGraph.txtAnneeRegime.Foreground,
                        Text = carriere.DateDebut.Year.ToString(),

                        Width = ctrlFriseDeVieGraph.txtAnneeRegime.Width,
                        Height = double.NaN
                    };
                    // In that example the label left is 228 - 18 = 210.
                    lbl.Margin = new Thickness((carriere.DateDebut.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) * largeurAnnee + 72 - 18, 180, 0, 0);

                    // If the last 180-row label was at 195, then 195 + 32 = 227 > 210, so this
                    // label tries the 195 row and is collapsed only if that row's last label is
                    // also past 178.
                    if ((lastXLabelAnneeBas + 32) > lbl.Margin.Left)
                    {
                        if ((lastXLabelAnneeHaut + 32) > lbl.Margin.Left)
                        {
                            lbl.Visibility = Visibility.Collapsed;
                        }
                        else
                        {
                            lbl.Margin = new Thickness((carriere.DateDebut.Year - ctrlFriseDeVieGraph.AnneeDebutViePro) * largeurAnnee + 72 - 18, 195, 0, 0);
                            lastXLabelAnneeHaut = Convert.ToInt32(lbl.Margin.Left);
                        }
                    }
                    else
                    {
                        lastXLabelAnneeBas = Convert.ToInt32(lbl.Margin.Left);
                    }

                    lbl.Name = "lbl" + carriere.DateDebut.Year.ToString();
                    ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(lbl);
                    ctrlFriseDeVieGraph._listeControlesAjoutes.Add(lbl);

                    // Recording the year stops any later period from adding a second tick or label
                    // for it.
                    listeAnnees.Add(carriere.DateDebut.Year);
                    listeLabelsAnnees.Add(lbl);
                }
            }
        }

        /// <summary>
        /// Affiche le nombre de périodes lacunaires.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph">la frise de vie </param>
        /// <param name="pnl">le rectangle dessiné au dessus ou en dessous de l'axe du temps</param>
        /// <param name="largeurAnnee"> la largeur d'une année</param>
        /// <param name="XDernierTLBas"> la dernière position du TL en bas de l'axe du temps</param>
        /// <param name="XDernierTLHaut"> la dernière position du TL au dessus de l'axe du temps</param>
        /// <param name="nbTrimLacunaires">le nombre de trimestre lacunaires calculé pour chaque année concernée</param>
        private static void TraiterTrimestresLacunaires(FriseDeVie_Graph ctrlFriseDeVieGraph, Rectangle pnl, double largeurAnnee, ref int XDernierTLHaut, ref int XDernierTLBas, int nbTrimLacunaires)
        {
            // Zero quarters draws nothing; the caller always passes at least 4.
            if (nbTrimLacunaires > 0)
            {
                // A white 102 × 16 box holds the grey quarter-count text, inset by 1 pixel.
                Border bd = new Border
                {
                    Width = 102,
                    Height = 16,
                    Background = Brushes.White,
                    BorderThickness = new Thickness(0.0)
                };
                TextBlock tl = new TextBlock
                {
                    Height = 14,
                    Width = 100,
                    Foreground = Brushes.Gray,
                    Text = nbTrimLacunaires.ToString() + " Trim. lacunaires",
                    Margin = new Thickness(1, 1, 0, 0)
                };
                bd.Child = tl;

                /* On veut l'afficher au dessus ou en dessous de l'axe du temps */
                if (pnl.Height < 50)
                {
                    // A slice shorter than 50 pixels shares its year with another period (92 / 2 =
                    // 46), so its label goes above the band at top 45. It drops to 60 if the
                    // previous upper label is within 101 pixels of this slice's midpoint.
                    if ((XDernierTLHaut + 101) < (pnl.Margin.Left + (largeurAnnee / 2)))
                    {
                        bd.Margin = new Thickness(pnl.Margin.Left + (largeurAnnee / 2), 45, 0, 0);
                    }
                    else
                    {
                        bd.Margin = new Thickness(pnl.Margin.Left + (largeurAnnee / 2), 60, 0, 0);
                    }

                    // Stores the slice's left edge, not the label's, as the reference for the next
                    // upper label.
                    XDernierTLHaut = Convert.ToInt32(pnl.Margin.Left);
                }
                else
                {
                    // A full-height slice, the gap alone in its year, gets its label below the
                    // band at 210, or 225 if the previous lower label is within 101 pixels.
                    if ((XDernierTLBas + 101) < (pnl.Margin.Left + (largeurAnnee / 2)))
                    {
                        bd.Margin = new Thickness(pnl.Margin.Left + (largeurAnnee / 2), 210, 0, 0);
                    }
                    else
                    {
                        bd.Margin = new Thickness(pnl.Margin.Left + (largeurAnnee / 2), 225, 0, 0);
                    }

                    XDernierTLBas = Convert.ToInt32(pnl.Margin.Left);
                }

                // The box is added to the canvas and to the tracking list.
                ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(bd);
                ctrlFriseDeVieGraph._listeControlesAjoutes.Add(bd);

                // A 1-pixel white connector between the label and the band.
                Rectangle line = new Rectangle
                {
                    Width = 1
                };

                if (pnl.Height < 50)
                {
                    // The upper connector starts just under the box and always ends at 142: a box
                    // at 45 gives a line from 60, 82 high; a box at 60 gives one from 75, 67 high.
                    line.Height = Math.Abs(127 - bd.Margin.Top);
                    line.Margin = new Thickness(bd.Margin.Left, bd.Margin.Top + 15, 0, 0);
                }
                else
                {
                    // The lower connector starts at 193 and reaches the box top: a box at 210
                    // gives 17 pixels, a box at 225 gives 32.
                    line.Height = Math.Abs(bd.Margin.Top - 193);
                    line.Margin = new Thickness(bd.Margin.Left, 193, 0, 0);
                }

                line.Fill = Brushes.White;
                ctrlFriseDeVieGraph.CanvasFriseDeVie.Children.Add(line);
                ctrlFriseDeVieGraph._listeControlesAjoutes.Add(line);
            }
        }

        /// <summary>
        /// Ajouter les périodes lascunaires.
        /// </summary>
        /// <param name="ctrlFriseDeVieGraph"> Mon contrôle utilisateur </param>
        /// <param name="nbPeriodesCompletes"> Compteur incrémenté à chaque période lacunaire ajoutée </param>
        /// <returns> Toutes les périodes </returns>
        private static List<CarrierePeriode> AjoutDesPeriodesLacunaires(FriseDeVie_Graph ctrlFriseDeVieGraph, ref int nbPeriodesCompletes)
        {
            // Builds a new list that copies every period in its incoming order and puts a PL
            // period just before any period preceded by a hole of at least two whole years.
            CarrierePeriode periodeEnCours = null;
            int anneeLastPeriode;

            List<CarrierePeriode> nouvellesPeriodesSorted = new List<CarrierePeriode>();

            // An empty period list yields an empty list; a null list throws and is caught by the
            // caller.
            if (ctrlFriseDeVieGraph.CarrieresPeriodes.Count > 0)
            {
                for (int i = 0; i < ctrlFriseDeVieGraph.CarrieresPeriodes.Count; i++)
                {
                    periodeEnCours = ctrlFriseDeVieGraph.CarrieresPeriodes[i];

                    // Periods that started in an earlier calendar year than the current one;
                    // evaluated lazily, but used only within this iteration.
                    var listInfPeriode = ctrlFriseDeVieGraph.CarrieresPeriodes.Where(cp => cp.DateDebut.Year < periodeEnCours.DateDebut.Year);
                    if (listInfPeriode != null && listInfPeriode.Any())
                    {
                        // If any earlier period is still running in the current start year, there
                        // is no hole and nothing is inserted.
                        if (listInfPeriode.All(cp => cp.DateFin.Year < periodeEnCours.DateDebut.Year))
                        {
                            anneeLastPeriode = listInfPeriode.Max(cp => cp.DateFin.Year);
                            // Requires a difference above 2. With the last end in 2000, a start in
                            // 2003 gives 3 and a 2001 to 2002 gap, while a start in 2002 gives 2
                            // and leaves the single empty year 2001 unmarked.
                            if (periodeEnCours.DateDebut.Year - anneeLastPeriode > 2)
                            {
                                // The gap gets the study's client id, which needs EtudeEnCours to
                                // be set. Both of its dates are January 1 because the drawing
                                // reads only their years. Id -1 becomes its colour and legend key.
                                CarrierePeriode periodeLacunaire = new CarrierePeriode
                                {
                                    IdClient = ctrlFriseDeVieGraph.EtudeEnCours.IdClient,
                                    Regime = new Regime { Acronyme = "PL", Nom = "Période lacunaire", Id = -1 },
                                    DateDebut = new DateTime(anneeLastPeriode + 1, 1, 1),
                                    DateFin = new DateTime(periodeEnCours.DateDebut.Year - 1, 1, 1)
                                };
                                nouvellesPeriodesSorted.Add(periodeLacunaire);

                                // Counts each inserted gap on the caller's counter.
                                nbPeriodesCompletes = nbPeriodesCompletes + 1;
                            }
                        }
                    }

                    // The original period always follows, so no period is dropped or reordered
                    // here.
                    nouvellesPeriodesSorted.Add(periodeEnCours);
                }
            }

            return nouvellesPeriodesSorted;
        }

        /// <summary>
        /// Pour une question d'affichage il faut trier par ordre chronologique les différentes périodes carrières 
        /// Sinon j'aurais des problèmes pour coller les périodes les unes aux autres
        /// </summary>
        /// <param name="carrieresPeriodes"> Ms périodes </param>
        /// <returns> Mes périodes triées </returns>
        private static List<CarrierePeriode> TrierOrdreChronologiquePeriodes(List<CarrierePeriode> carrieresPeriodes)
        {
            // One pass that compares each period only with the one after it in the list.
            for (int i = 0; i < carrieresPeriodes.Count; i++)
            {
                CarrierePeriode currentPeriode = carrieresPeriodes[i];
                if (carrieresPeriodes.IsValidIndex(i + 1))
                {
                    // Only neighbours that start in the same calendar year are considered.
                    if (carrieresPeriodes[i + 1].DateDebut.Year == carrieresPeriodes[i].DateDebut.Year)
                    {
                        // The period that ends earlier is moved first, so a short and a long
                        // period starting the same year are stacked short-then-long; a run of
                        // three or more is ordered only as far as this single pass reaches.
                        if (carrieresPeriodes[i + 1].DateFin.Year < currentPeriode.DateFin.Year)
                        {
                            CarrierePeriode greaterPeriode = carrieresPeriodes[i + 1];
                            carrieresPeriodes[i] = greaterPeriode;
                            carrieresPeriodes[i + 1] = currentPeriode;
                        }
                    }
                }
            }

            // The list is changed in place and also returned, so the caller's assignment receives
            // the same list.
            return carrieresPeriodes;
        }
        #endregion privateMethods
    }
}
