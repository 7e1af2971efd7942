/*
 * Builds the report table in code from TableauRapport into the Grid named tableau. It sorts the
 * elements by Ordre, then adds one star-width column per table column and one row per element, and
 * wraps each cell in a Border. For every element, GenererTableau asks CouleurElementLigne for
 * brushes, font and border, PaddindEntreLigne for spacing, and
 * HorizontalAlignmentEnFonctionDeLaCase for alignment, while Format turns each raw value into
 * display text. There are two layouts: the cotisation layout places values by running column spans
 * with no separate label, and the other layout puts the label over the first three columns and one
 * value in each following column. TableauRapport must be assigned before GenererTableau runs.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.Command;
using Microsoft.VisualBasic;
using Syncfusion.UI.Xaml.Grid;
using RelayCommand = GalaSoft.MvvmLight.Command.RelayCommand;

namespace TortaTix.Wpf.Views.Windows.StatutRem
{
    public partial class TableauRevenuDisponibleWindow : Window
    {
        /// <summary>
        /// Backing field filled on the first read of CloseCommand, so every binding gets the same
        /// command instance.
        /// </summary>
        private RelayCommand _closeCommand;

        /// <summary>
        /// Names under which the dependency properties below are registered; a binding path must
        /// use these exact strings.
        /// </summary>
        public const string TabElementsLignePropertyName = "TabElementsLigne";
        public const string EtudeEnCoursPropertyName = "EtudeEnCours";
        public const string ExistSituationCompareePropertyName = "ExistSituationComparee";
        public const string ExistSituationCompareeOptimiseePropertyName = "ExistSituationCompareeOptimisee";
        public const string TableauRapportPropertyName = "TableauRapport";

        public static readonly DependencyProperty TabElementsLigneProperty = DependencyProperty.Register(TabElementsLignePropertyName, typeof(Dictionary<int, ElementLigne>), typeof(TableauRevenuDisponibleWindow), new UIPropertyMetadata(null, TabChanged));
        public static readonly DependencyProperty EtudeEnCoursProperty = DependencyProperty.Register(EtudeEnCoursPropertyName, typeof(EtudeSrem), typeof(TableauRevenuDisponibleWindow), new UIPropertyMetadata(null));
        public static readonly DependencyProperty ExistSituationCompareeProperty = DependencyProperty.Register(ExistSituationCompareePropertyName, typeof(bool), typeof(TableauRevenuDisponibleWindow), new UIPropertyMetadata(false));
        public static readonly DependencyProperty ExistSituationCompareeOptimiseeProperty = DependencyProperty.Register(ExistSituationCompareeOptimiseePropertyName, typeof(bool), typeof(TableauRevenuDisponibleWindow), new UIPropertyMetadata(false));
        /// <summary>
        /// Defaults to null, and GenererTableau reads it without a null check, so a report must be
        /// assigned before the table is generated.
        /// </summary>
        public static readonly DependencyProperty TableauRapportProperty = DependencyProperty.Register(TableauRapportPropertyName,typeof(TableauRapport),typeof(TableauRevenuDisponibleWindow), new UIPropertyMetadata(null));
        /// <summary>
        /// Sizes the window to 80% of the primary screen in each direction, e.g. a 1920×1080 screen
        /// gives 1536×864; this runs after InitializeComponent, so it replaces any size the markup
        /// sets.
        /// </summary>
        public TableauRevenuDisponibleWindow()
        {
            InitializeComponent();
            Height = System.Windows.SystemParameters.PrimaryScreenHeight * 0.8;
            Width = System.Windows.SystemParameters.PrimaryScreenWidth * 0.8;
        }

        /// <summary>
        /// Fills tableau in one pass. ElementLignes[0] sizes the columns, so the report needs at
        /// least one element. Definitions and children are only appended, so a second call adds to
        /// the table built by the first.
        /// </summary>
        public void GenererTableau()
        {

            // TextBlockStyle comes from this window's own resources, while the icon font and all
            // row styling come from Application.Current.Resources.
            Style textstyle = (Style)Resources["TextBlockStyle"];

            FontFamily Solid = (FontFamily)Application.Current.Resources["FontAwesomeSolid"];

            // Glyph text drawn with the Solid font on rows whose IconFleche is set: prefixed to
            // the value text in the cotisation layout, and placed as its own TextBlock otherwise.
            var ico = "\ue3d6";

            int nbrColonne = 0;
            int nblignes = 0;
            bool estTypeTableauCotisation = false;

            // These four report types use the cotisation layout, where each value carries its own
            // column span and no label cell is drawn.
            if (TableauRapport.TypeTableau == TypeTableau.RetraiteComplementaireNet ||
                TableauRapport.TypeTableau == TypeTableau.Cotisations ||
                TableauRapport.TypeTableau == TypeTableau.RetraiteComplementaireBrut ||
                TableauRapport.TypeTableau == TypeTableau.Apec)
            {
                estTypeTableauCotisation = true;
            }
            // The sorted list is written back to the model, so TableauRapport keeps the Ordre
            // order after this call, and the next-element lookup in the loop depends on that
            // order.
            TableauRapport.ElementLignes = TableauRapport.ElementLignes.OrderBy(p => p.Ordre).ToList();
            // Only the first element sets the column count. The cotisation layout takes its
            // NombreColonne; otherwise it is its value count plus three label columns, e.g. 4
            // values give 7 columns, with the label in columns 0–2 and the values in 3–6.
            nbrColonne = estTypeTableauCotisation ? TableauRapport.ElementLignes[0].NombreColonne : TableauRapport.ElementLignes[0].ValeurLignes.Count + 3;
            nblignes = TableauRapport.ElementLignes.Count;
            // One-based counter; the Grid row index is always ligneActuelle - 1.
            int ligneActuelle = 1;

            for (int j = 1; j <= nbrColonne; j++)
            {
                tableau.ColumnDefinitions.Add(new ColumnDefinition
                {
                    Width = new GridLength(1, GridUnitType.Star),
                });
            }

            // A default RowDefinition height is one star, so all rows share the available height
            // equally, whatever their type.
            for (int i = 1; i <= nblignes; i++)
            {
                tableau.RowDefinitions.Add(new RowDefinition());
            }
            // Group of the element drawn just before; the first element compares against 0, so a
            // first element in group 0 counts as continuing a group.
            int numeroGroupePrecedent = 0;

            foreach (ElementLigne element in TableauRapport.ElementLignes)
            {
                int colonne = 1;
                element.ValeurLignes = element.ValeurLignes.OrderBy(p => p.Ordre).ToList();
                // Computed once per element and shared by its label and all its value cells, so
                // one row has a single look.
                CouleurElementLigne(out var background, out var border, out var borderThickness, out var textColor, out var policeText, out var taillePolice, element.TypeLigne, element.EstFondColore);
                // Because of the sort, the first element with a greater Ordre is the next row;
                // elements that share an Ordre are passed over, and the last row gets null.
                var elementSuivant = TableauRapport.ElementLignes.FirstOrDefault(p => p.Ordre > element.Ordre);
                var padding = PaddindEntreLigne(numeroGroupePrecedent, element, elementSuivant);
                if (estTypeTableauCotisation == false)
                {
                    var ligne = new Border
                    {
                        BorderThickness = borderThickness,
                        Background = background,
                        BorderBrush = border,
                    };
                    var grid = new Grid();
                    var libelle = new TextBlock
                    {
                        Text = element.LibelleLigne,
                        FontFamily = policeText,
                        Style = textstyle,
                        FontSize = taillePolice,
                        Foreground = textColor,
                        VerticalAlignment = VerticalAlignment.Center
                    };
                    // The icon and the label sit in the same Grid cell and overlap; the label's
                    // 26-unit left padding moves its text clear of the icon.
                    if (element.IconFleche)
                    {
                        var iconText = new TextBlock
                        {
                            Text = ico,
                            Style = textstyle,
                            FontFamily = Solid,
                            FontSize = taillePolice,
                            Foreground = textColor,
                            Margin = new System.Windows.Thickness(0,0,15,0),
                            VerticalAlignment = VerticalAlignment.Center
                        };
                        libelle.Padding = new System.Windows.Thickness(26, 0, 0, 0);
                        grid.Children.Add(iconText);
                    }
                    grid.Children.Add(libelle);
                    ligne.Child = grid;
                    ligne.Padding = padding;
                    Grid.SetColumn(ligne, 0);
                    // A row with no values stretches its label across every column, e.g. a title
                    // row over a 7-column table spans columns 0–6.
                    if (!element.ValeurLignes.Any())
                    {
                        Grid.SetColumnSpan(ligne, nbrColonne);
                    }
                    else
                    {
                        Grid.SetColumnSpan(ligne, 3);
                    }
                    Grid.SetRow(ligne, ligneActuelle - 1);
                    tableau.Children.Add(ligne);
                }

                // colonneTableau holds the running span total that the cotisation layout uses for
                // placement and the first-column check; colonne counts values for the other
                // layout, where value n goes to column n + 2.
                int colonneTableau = 0;
                foreach (ValeurLigne valeurLignes in element.ValeurLignes)
                {
                    var ligne = new Border
                    {
                        Background = background,
                        BorderThickness = borderThickness,
                        BorderBrush = border,
                        Padding = padding
                    };
                    Format(out var texteValeur, valeurLignes);
                    HorizontalAlignmentEnFonctionDeLaCase(out var horizontal, estTypeTableauCotisation, element.TypeLigne, valeurLignes.Ordre, element.Ordre, colonneTableau);
                    var texte = new TextBlock
                    {
                        Text = texteValeur,
                        Style = textstyle,
                        Foreground = textColor,
                        FontFamily = policeText,
                        FontSize = taillePolice,
                        VerticalAlignment = VerticalAlignment.Center,
                        HorizontalAlignment = horizontal
                    };

                    // The glyph is prefixed and the whole TextBlock switches to the Solid font, so
                    // the value's digits are drawn with that font as well.
                    if (estTypeTableauCotisation && element.IconFleche)
                    {
                        texte.FontFamily = Solid;
                        texte.Text = ico + texte.Text;
                    }
                    ligne.Child = texte;
                    // Cotisation example: spans 2, 1 and 3 put the values at columns 0, 2 and 3,
                    // and the last one covers columns 3–5.
                    Grid.SetColumn(ligne, estTypeTableauCotisation ? colonneTableau : colonne + 2);
                    colonne += 1;
                    if (estTypeTableauCotisation)
                    {
                        Grid.SetColumnSpan(ligne, valeurLignes.NombreColonne);
                    }
                    Grid.SetRow(ligne, ligneActuelle - 1);
                    tableau.Children.Add(ligne);
                    // Advances by the value's span in both layouts, so the next value starts after
                    // the columns this one covers.
                    colonneTableau += valeurLignes.NombreColonne;
                }

                // Kept for the next element's padding decision.
                numeroGroupePrecedent = element.NumeroGroupe;
                ligneActuelle += 1;
            }
        }

        /// <summary>
        /// Picks cell padding from the row type and from whether the neighbouring rows share its
        /// NumeroGroupe: 6 units at a group edge, 2 inside a group. Three consecutive rows in group
        /// 5 get 6/2, 2/2 and 2/6 top/bottom, and a lone row keeps 6/6. LigneTitreColoration always
        /// gets 2/4, but the LigneTitreColoreeLarge value can still be replaced by the group
        /// branches below. A null next element never matches a group.
        /// </summary>
        public Thickness PaddindEntreLigne(int groupePrecedent, ElementLigne elementLigne, ElementLigne elementSuivant)
        {
            var padding = new Thickness(8, 6, 8, 6);
            if (elementLigne.TypeLigne == TypeLigneTableau.LigneTitreColoreeLarge)
            {
                padding = new Thickness(8, 6, 8, 2);
            }

            if (elementLigne.TypeLigne == TypeLigneTableau.LigneTitreColoration)
            {
                padding = new Thickness(8, 2, 8, 4);
            }
            else if (elementLigne.NumeroGroupe == groupePrecedent && elementLigne.NumeroGroupe == elementSuivant?.NumeroGroupe)
            {
                padding = new Thickness(8, 2, 8, 2);
            }
            else if (elementLigne.NumeroGroupe == groupePrecedent)
            {
                padding = new Thickness(8, 2, 8, 6);
            }
            else if (elementLigne.NumeroGroupe == elementSuivant?.NumeroGroupe)
            {
                padding = new Thickness(8, 6, 8, 2);
            }

            return padding;
        }

        /// <summary>
        /// Returns through the out parameter the first rule that matches. In the cotisation layout,
        /// SeparateurTotaux values with Ordre 1 or 2 go right, then the first column goes left,
        /// then LigneTitre rows are centered. In any layout, the element with Ordre 1 is centered,
        /// and everything else goes right. Example: the first cell of a cotisation LigneTitre row
        /// is left-aligned, because the column check runs before the title check.
        /// </summary>
        public void HorizontalAlignmentEnFonctionDeLaCase(out HorizontalAlignment alignement, bool estTypeTableauCotisation, TypeLigneTableau typeLigneTableau, int ordreValeur, int ordreElement, int colonne)
        {
            if (estTypeTableauCotisation && typeLigneTableau == TypeLigneTableau.SeparateurTotaux && ordreValeur == 2)
            {
                alignement = HorizontalAlignment.Right;
            }
            else if (estTypeTableauCotisation && typeLigneTableau == TypeLigneTableau.SeparateurTotaux && ordreValeur == 1)
            {
                alignement = HorizontalAlignment.Right;
            }
            else if (estTypeTableauCotisation && colonne == 0)
            {
                alignement = HorizontalAlignment.Left;
            }
            else if (estTypeTableauCotisation && typeLigneTableau == TypeLigneTableau.LigneTitre)
            {
                alignement = HorizontalAlignment.Center;
            }
            else if (ordreElement == 1)
            {
                alignement = HorizontalAlignment.Center;
            }
            else
            {
                alignement = HorizontalAlignment.Right;
            }
        }


        /// <summary>
        /// Maps a row type to brushes, font family, font size and border thickness, all read by key
        /// from Application.Current.Resources, so each key must exist there with the type its cast
        /// expects. When estFondColor is false, every row type gets the same plain look as the
        /// default case.
        /// </summary>
        public void CouleurElementLigne(out SolidColorBrush backgroundColor, out SolidColorBrush borderColor, out Thickness borderThickness, out SolidColorBrush textColor, out FontFamily policeText, out double taillePolice, TypeLigneTableau typeLigneTableau, bool estFondColor)
        {
            if (estFondColor)
            {
                switch (typeLigneTableau)
                {
                    case TypeLigneTableau.SeparateurTotaux:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["CouleurLigneTableauAvantTitre"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["CouleurBorderLigneTableau"];
                        policeText = (FontFamily)Application.Current.Resources["PoliceDemi"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        borderThickness = new Thickness(0);
                        break;
                    // This row is open at the bottom and LigneTitreColoration is open at the top,
                    // so when the first sits above the second the two draw a single outer frame.
                    case TypeLigneTableau.LigneTitreColoreeLarge:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["CouleurLigneTableauTitre"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["CouleurBorderLigneTableau"];
                        policeText = (FontFamily)Application.Current.Resources["PoliceDemi"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        borderThickness = new Thickness(0.5,0.5,0.5,0);
                        break;
                    case TypeLigneTableau.LigneTitreColoration:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["CouleurLigneTableauTitre"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["CouleurBorderLigneTableau"];
                        policeText = (FontFamily)Application.Current.Resources["PolicePrincipale"];
                        taillePolice = (double)Application.Current.Resources["TaillePoliceTresPetite"];
                        borderThickness = new Thickness(0.5, 0, 0.5, 0.5);
                        break;

                    case TypeLigneTableau.LigneTitre:
                    case TypeLigneTableau.LigneChamp:
                    case TypeLigneTableau.LigneResultat:
                    case TypeLigneTableau.LigneTitreNiveauMoins:
                    case TypeLigneTableau.LigneTitreNiveauMoins2:
                    case TypeLigneTableau.LigneTitreNiveauMoins3:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["CouleurLigneTableauTitre"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["CouleurBorderLigneTableau"];
                        policeText = (FontFamily)Application.Current.Resources["PoliceDemi"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        borderThickness = new Thickness(0.5);
                        break;

                    case TypeLigneTableau.LigneSousTotal:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["CouleurBackgroundLigneTableauSousTotal"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["CouleurBorderLigneTableau"];
                        policeText = (FontFamily)Application.Current.Resources["PoliceDemi"];
                        borderThickness = new Thickness(0.5);
                        break;

                    case TypeLigneTableau.LigneVide:
                    case TypeLigneTableau.LigneFleche:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["CouleurBackgroundLigneTableauNormal"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        policeText = (FontFamily)Application.Current.Resources["PolicePrincipale"];
                        borderThickness = new Thickness(0);
                        break;
                    // The text is transparent as well, so any label is hidden while the row still
                    // takes its share of height.
                    case TypeLigneTableau.DoubleLigneVide:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                        textColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                        policeText = (FontFamily)Application.Current.Resources["PolicePrincipale"];
                        borderThickness = new Thickness(0);
                        break;
                    default:
                        backgroundColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                        textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                        borderColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                        taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                        policeText = (FontFamily)Application.Current.Resources["PolicePrincipale"];
                        borderThickness = new Thickness(0);
                        break;
                }
            }
            else
            {
                backgroundColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                textColor = (SolidColorBrush)Application.Current.Resources["CouleurTextTableauTitre"];
                borderColor = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenTransparent"];
                taillePolice = (double)Application.Current.Resources["TaillePolicePetite"];
                policeText = (FontFamily)Application.Current.Resources["PolicePrincipale"];
                borderThickness = new Thickness(0, 0, 0, 0);
                
            }


        }

        /// <summary>
        /// Builds display text from the raw string: a number gets French grouping and a decimal
        /// comma, then TypeResultat adds a unit or swaps in a yes/no word. Null or empty input is
        /// returned as it is, with no unit.
        /// </summary>
        public void Format(out string texteValeur, ValeurLigne valeurLigne)
        {
            if (string.IsNullOrEmpty(valeurLigne.Valeur))
            {
                texteValeur = valeurLigne.Valeur;
                return;
            }

            // Parsed with the thread's current culture. On failure valeur stays 0, and the raw
            // text is kept but still receives the unit suffix below.
            if (decimal.TryParse(valeurLigne.Valeur, out var valeur))
            {
                // N3 always shows three decimals, e.g. 1.5 prints as 1,500; N uses the two-decimal
                // fr-FR default, e.g. 1234.5 prints as 1 234,50.
                if (valeurLigne.Rubrique == 44278 || valeurLigne.Rubrique == 48621 || valeurLigne.Rubrique == 549013) //tous ceux qui sont des coefficients on ne met pas le meme format
                {
                    texteValeur = valeur.ToString("N3", CultureInfo.GetCultureInfo("fr-FR"));
                }
                else
                {
                    texteValeur = valeur.ToString("N", CultureInfo.GetCultureInfo("fr-FR"));
                }
            }
            else
            {
                texteValeur = valeurLigne.Valeur;
            }

            switch (valeurLigne.TypeResultat)
            {
                case ETypeResultat.MontantMensuelEuros:
                    texteValeur += " €";
                    break;
                case ETypeResultat.Pourcentage:
                    texteValeur += " %";
                    break;
                // The text is replaced completely: Oui only when the parsed value equals 1, and
                // Non for any other number or for text that did not parse.
                case ETypeResultat.Booleen:
                    if (valeur == 1)
                    {
                        texteValeur = "Oui";
                    }
                    else
                    {
                        texteValeur = "Non";
                    }
                    break;
            }

        }

        public RelayCommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(() => Close())); }
        }

        public Dictionary<int, ElementLigne> TabElementsLigne
        {
            get { return (Dictionary<int, ElementLigne>)GetValue(TabElementsLigneProperty); }
            set { SetValue(TabElementsLigneProperty, value); }
        }

        public EtudeSrem EtudeEnCours
        {
            get { return (EtudeSrem)GetValue(EtudeEnCoursProperty); }
            set { SetValue(EtudeEnCoursProperty, value); }
        }

        public bool ExistSituationComparee
        {
            get { return (bool)GetValue(ExistSituationCompareeProperty); }
            set { SetValue(ExistSituationCompareeProperty, value); }
        }

        public bool ExistSituationCompareeOptimisee
        {
            get { return (bool)GetValue(ExistSituationCompareeOptimiseeProperty); }
            set { SetValue(ExistSituationCompareeOptimiseeProperty, value); }
        }

        private static void TabChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var viewModel = (TableauRevenuDisponibleWindow)d;
        }

        public TableauRapport TableauRapport
        {
            get { return (TableauRapport)GetValue(TableauRapportProperty); }
            set { SetValue(TableauRapportProperty, value); }
        }
    }
}
