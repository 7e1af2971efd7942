/*
 * Provides a dashboard tile whose XAML binds to the tile itself. Menu state is kept as exclusive
 * groups of flags: tile size, sort order, number of items shown and time period. The host supplies
 * ICommand dependency properties for sorting, counts and periods, plus Visibility and bool
 * dependency properties that show or hide parts of the menu. Context-menu handlers tick the
 * clicked item and either change SizeTile or collapse the tile, and every flag change is raised
 * through the class's own PropertyChanged event. A static factory turns a list of Rubrique values
 * into small formatted tiles, and GetTuileForBase captures the identifier, size and visibility for
 * saving.
 */
using DevExpress.Xpf.Core;
using Welvovo.Controls.Base.Helpers;
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour Tuile.xaml
    /// </summary>
    public partial class Tuile : DevExpress.Xpf.LayoutControl.Tile, INotifyPropertyChanged
    {
        #region Gestion des commandes générique

        /// <summary>
        /// String dependency property with a null default. Because DataContext is the tile itself,
        /// XAML inside the tile can bind to it by name.
        /// </summary>
        public static readonly DependencyProperty TooltipProperty =
         DependencyProperty.Register("Tooltip", typeof(string), typeof(Tuile),
         new PropertyMetadata(null));

        public string Tooltip
        {
            get { return (string)GetValue(TooltipProperty); }
            set { SetValue(TooltipProperty, value); }
        }

        #endregion

        #region Command - Tri des données

        /// <summary>
        /// Commande déclanché lors d'un tri des éléments par date de modification
        /// </summary>
        public static readonly DependencyProperty ByDateModificationCommandProperty = DependencyProperty.Register("ByDateModificationCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        /// <summary>
        /// Each *PropertyName constant repeats the registered name, so code can refer to the
        /// property without a separate literal. The command is assigned or bound from outside and
        /// stays null until then.
        /// </summary>
        public const string ByDateModificationCommandPropertyName = "ByDateModificationCommand";

        public System.Windows.Input.ICommand ByDateModificationCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(ByDateModificationCommandProperty); }
            set { SetValue(ByDateModificationCommandProperty, value); }
        }

        /// <summary>
        /// Commande déclanché lors d'un tri des éléments par ordre alphabetique
        /// </summary>
        public static readonly DependencyProperty ByOrdreAlphaCommandProperty = DependencyProperty.Register("ByOrdreAlphaCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        public const string ByOrdreAlphaCommandPropertyName = "ByOrdreAlphaCommand";

        /// <summary>
        /// Like the other sort commands, the tile only holds this command; the tile's own code
        /// never runs it.
        /// </summary>
        public System.Windows.Input.ICommand ByOrdreAlphaCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(ByOrdreAlphaCommandProperty); }
            set { SetValue(ByOrdreAlphaCommandProperty, value); }
        }

        /// <summary>
        /// Commande déclanché lors d'un tri des éléments par âge
        /// </summary>
        public static readonly DependencyProperty ByAgeCommandProperty = DependencyProperty.Register("ByAgeCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        public const string ByAgeCommandPropertyName = "ByAgeCommand";

        public System.Windows.Input.ICommand ByAgeCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(ByAgeCommandProperty); }
            set { SetValue(ByAgeCommandProperty, value); }
        }

        /// <summary>
        /// True si le checkbox moyen est coché
        /// </summary>
        private bool _isCheckedMoyen = false;
        public const string IsCheckedMoyenPropertyName = "IsCheckedMoyen";

        /// <summary>
        /// Moyen, Grand and Large form one exclusive group. Setting one to true first sets the
        /// other two to false through their own setters, and each of those raises its own
        /// notifications if it changed. Setting false never touches the siblings, so the recursion
        /// stops after one level. Example: with Grand true, IsCheckedMoyen = true sets Grand false
        /// (Grand notifies), sets Large false (no change, early return), then stores true and
        /// raises all three names.
        /// </summary>
        public bool IsCheckedMoyen
        {
            get
            {
                return _isCheckedMoyen;
            }

            set
            {
                if (value)
                {
                    IsCheckedGrand = false;
                    IsCheckedLarge = false;
                }

                // The early return comes after the sibling reset. So assigning true to a flag that
                // is already true still clears the others, but raises no notification of its own.
                if (_isCheckedMoyen == value)
                {
                    return;
                }

                _isCheckedMoyen = value;
                // All three names are raised, not just this one, so bindings on the sibling items
                // refresh even when their own setters returned early.
                NotifyPropertyChanged(IsCheckedMoyenPropertyName);
                NotifyPropertyChanged(IsCheckedGrandPropertyName);
                NotifyPropertyChanged(IsCheckedLargePropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox grand est coché
        /// </summary>
        private bool _isCheckedGrand = false;
        public const string IsCheckedGrandPropertyName = "IsCheckedGrand";

        /// <summary>
        /// Same exclusion pattern as IsCheckedMoyen, with Large and Moyen as the siblings. The
        /// Grand click handler pairs this size with TileSize.ExtraLarge.
        /// </summary>
        public bool IsCheckedGrand
        {
            get
            {
                return _isCheckedGrand;
            }

            set
            {
                if (value)
                {
                    IsCheckedLarge = false;
                    IsCheckedMoyen = false;
                }

                if (_isCheckedGrand == value)
                {
                    return;
                }

                _isCheckedGrand = value;
                NotifyPropertyChanged(IsCheckedGrandPropertyName);
                NotifyPropertyChanged(IsCheckedMoyenPropertyName);
                NotifyPropertyChanged(IsCheckedLargePropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox large est coché
        /// </summary>
        private bool _isCheckedLarge = false;
        public const string IsCheckedLargePropertyName = "IsCheckedLarge";

        /// <summary>
        /// Third member of the size group. After any setter in the group runs with true, only one
        /// of Moyen, Grand and Large stays true.
        /// </summary>
        public bool IsCheckedLarge
        {
            get
            {
                return _isCheckedLarge;
            }

            set
            {
                if (value)
                {
                    IsCheckedGrand = false;
                    IsCheckedMoyen = false;                   
                }

                if (_isCheckedLarge == value)
                {
                    return;
                }

                _isCheckedLarge = value;
                NotifyPropertyChanged(IsCheckedLargePropertyName);
                NotifyPropertyChanged(IsCheckedMoyenPropertyName);
                NotifyPropertyChanged(IsCheckedGrandPropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox ordre alpha est coché
        /// </summary>
        private bool _isCheckedOrdreAlpha = false;
        public const string IsCheckedOrdreAlphaPropertyName = "IsCheckedOrdreAlpha";

        /// <summary>
        /// Sort group. OrdreAlpha, Age and DateModif follow the same pattern as the size flags, so
        /// at most one sort mode is true once any of them is set to true. InitParamTuile makes
        /// alphabetical order the starting choice.
        /// </summary>
        public bool IsCheckedOrdreAlpha
        {
            get
            {
                return _isCheckedOrdreAlpha;
            }

            set
            {
                if (value)
                {
                    IsCheckedDateModif = false;
                    IsCheckedAge = false;
                }

                if (_isCheckedOrdreAlpha == value)
                {
                    return;
                }

                _isCheckedOrdreAlpha = value;
                NotifyPropertyChanged(IsCheckedOrdreAlphaPropertyName);
                NotifyPropertyChanged(IsCheckedDateModifPropertyName);
                NotifyPropertyChanged(IsCheckedAgePropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox age est coché
        /// </summary>
        private bool _isCheckedAge = false;
        public const string IsCheckedAgePropertyName = "IsCheckedAge";

        /// <summary>
        /// Choosing age clears the alphabetical and modification-date flags before storing. It then
        /// raises the names in the order Age, OrdreAlpha, DateModif.
        /// </summary>
        public bool IsCheckedAge
        {
            get
            {
                return _isCheckedAge;
            }

            set
            {
                if(value)
                {
                    IsCheckedDateModif = false;
                    IsCheckedOrdreAlpha = false;
                }

                if (_isCheckedAge == value)
                {
                    return;
                }

                _isCheckedAge = value;
                NotifyPropertyChanged(IsCheckedAgePropertyName);
                NotifyPropertyChanged(IsCheckedOrdreAlphaPropertyName);
                NotifyPropertyChanged(IsCheckedDateModifPropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox date de modif est coché
        /// </summary>
        private bool _isCheckedDateModif = false;
        public const string IsCheckedDateModifPropertyName = "IsCheckedDateModif";

        /// <summary>
        /// Last member of the sort group. A true value clears OrdreAlpha and Age through their
        /// setters, so their own change notifications fire before this one.
        /// </summary>
        public bool IsCheckedDateModif
        {
            get
            {
                return _isCheckedDateModif;
            }

            set
            {
                if (value)
                {
                    IsCheckedOrdreAlpha = false;
                    IsCheckedAge = false;
                }

                if (_isCheckedDateModif == value)
                {
                    return;
                }

                _isCheckedDateModif = value;
                NotifyPropertyChanged(IsCheckedDateModifPropertyName);
                NotifyPropertyChanged(IsCheckedAgePropertyName);
                NotifyPropertyChanged(IsCheckedOrdreAlphaPropertyName);
            }
        }
        
        #endregion
        
        #region Gestion de la commande afficher nombre d'éléments

        /// <summary>
        /// True si le checkbox 1 est coché
        /// </summary>
        private bool _isChecked1 = false;
        public const string IsChecked1PropertyName = "IsChecked1";

        /// <summary>
        /// Item-count group of five flags. Unlike the size and sort groups, setting one to true
        /// also raises PropertyChanged for all four siblings explicitly, even when their setters
        /// changed nothing. When this flag itself changes, only its own name is raised. Example:
        /// IsChecked3 = true with IsChecked1 true sets 1 false (1 notifies), sets 2, 4 and 5 false
        /// (no change), raises 1, 2, 4 and 5 again, then stores true and raises IsChecked3.
        /// </summary>
        public bool IsChecked1
        {
            get
            {
                return _isChecked1;
            }

            set
            {
                if (value)
                {
                    IsChecked2 = false;
                    IsChecked3 = false;
                    IsChecked4 = false;
                    IsChecked5 = false;
                    NotifyPropertyChanged(IsChecked2PropertyName);
                    NotifyPropertyChanged(IsChecked3PropertyName);
                    NotifyPropertyChanged(IsChecked4PropertyName);
                    NotifyPropertyChanged(IsChecked5PropertyName);
                }
                // Checked after the siblings are cleared. A repeated true still resends the
                // sibling notifications above, but not this flag's own.
                if (_isChecked1 == value)
                {
                    return;
                }

                _isChecked1 = value;
                NotifyPropertyChanged(IsChecked1PropertyName);
            }

            
        }

        /// <summary>
        /// True si le checkbox 2 est coché
        /// </summary>
        private bool _isChecked2 = false;
        public const string IsChecked2PropertyName = "IsChecked2";

        /// <summary>
        /// Same as IsChecked1, with 2 as the chosen flag. UpdateCheckedParam sets it when
        /// NbElementsAffiches becomes 10.
        /// </summary>
        public bool IsChecked2
        {
            get
            {
                return _isChecked2;
            }

            set
            {
                if (value)
                {
                    IsChecked1 = false;
                    IsChecked3 = false;
                    IsChecked4 = false;
                    IsChecked5 = false;
                    NotifyPropertyChanged(IsChecked1PropertyName);
                    NotifyPropertyChanged(IsChecked3PropertyName);
                    NotifyPropertyChanged(IsChecked4PropertyName);
                    NotifyPropertyChanged(IsChecked5PropertyName);
                }
                if (_isChecked2 == value)
                {
                    return;
                }

                _isChecked2 = value;
                NotifyPropertyChanged(IsChecked2PropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox 3 est coché
        /// </summary>
        private bool _isChecked3 = false;
        public const string IsChecked3PropertyName = "IsChecked3";

        /// <summary>
        /// UpdateCheckedParam sets this flag when NbElementsAffiches becomes 20.
        /// </summary>
        public bool IsChecked3
        {
            get
            {
                return _isChecked3;
            }

            set
            {
                if (value)
                {
                    IsChecked1 = false;
                    IsChecked2 = false;
                    IsChecked4 = false;
                    IsChecked5 = false;
                    NotifyPropertyChanged(IsChecked1PropertyName);
                    NotifyPropertyChanged(IsChecked2PropertyName);
                    NotifyPropertyChanged(IsChecked4PropertyName);
                    NotifyPropertyChanged(IsChecked5PropertyName);
                }
                if (_isChecked3 == value)
                {
                    return;
                }

                _isChecked3 = value;
                NotifyPropertyChanged(IsChecked3PropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox 4 est coché
        /// </summary>
        private bool _isChecked4 = false;
        public const string IsChecked4PropertyName = "IsChecked4";

        /// <summary>
        /// UpdateCheckedParam falls back to this flag for any value other than 5, 10 or 20.
        /// </summary>
        public bool IsChecked4
        {
            get
            {
                return _isChecked4;
            }

            set
            {
                if (value)
                {
                    IsChecked1 = false;
                    IsChecked2 = false;
                    IsChecked3 = false;
                    IsChecked5 = false;
                    NotifyPropertyChanged(IsChecked1PropertyName);
                    NotifyPropertyChanged(IsChecked2PropertyName);
                    NotifyPropertyChanged(IsChecked3PropertyName);
                    NotifyPropertyChanged(IsChecked5PropertyName);
                }

                if (_isChecked4 == value)
                {
                    return;
                }

                _isChecked4 = value;
                NotifyPropertyChanged(IsChecked4PropertyName);
            }
        }

        /// <summary>
        /// True si le checkbox 5 est coché
        /// </summary>
        private bool _isChecked5 = false;
        public const string IsChecked5PropertyName = "IsChecked5";

        /// <summary>
        /// InitNbElementsAffichesCheckedParam picks this flag for any value outside 1 to 5.
        /// </summary>
        public bool IsChecked5
        {
            get
            {
                return _isChecked5;
            }

            set
            {
                if (value)
                {
                    IsChecked1 = false;
                    IsChecked2 = false;
                    IsChecked3 = false;
                    IsChecked4 = false;
                    NotifyPropertyChanged(IsChecked1PropertyName);
                    NotifyPropertyChanged(IsChecked2PropertyName);
                    NotifyPropertyChanged(IsChecked3PropertyName);
                    NotifyPropertyChanged(IsChecked4PropertyName);
                }

                if (_isChecked5 == value)
                {
                    return;
                }

                _isChecked5 = value;
                NotifyPropertyChanged(IsChecked5PropertyName);
            }
        }

        /// <summary>
        /// Commande déclanchée pour afficher le nombre d'éléments
        /// </summary>
        public static readonly DependencyProperty AfficheElementsCommandProperty = DependencyProperty.Register("AfficheElementsCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        /// <summary>
        /// Host-supplied command for the item-count menu; it is null until bound or set.
        /// </summary>
        public const string AfficheElementsCommandPropertyName = "AfficheElementsCommand";

        public System.Windows.Input.ICommand AfficheElementsCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(AfficheElementsCommandProperty); }
            set { SetValue(AfficheElementsCommandProperty, value); }
        }



        #endregion

        #region Gestion de la commande afficher nombre d'éléments supp

        /// <summary>
        /// Period group. 6mois, 1an and 2ans are mutually exclusive in the same way as the size
        /// flags, and InitParamTuile starts on six months.
        /// </summary>
        private bool _isChecked6mois = false;
        public const string IsChecked6moisPropertyName = "IsChecked6mois";

        public bool IsChecked6mois
        {
            get
            {
                return _isChecked6mois;
            }

            set
            {
                if (value)
                {
                    IsChecked1an = false;
                    IsChecked2ans = false;
                }

                if (_isChecked6mois == value)
                {
                    return;
                }

                _isChecked6mois = value;
                NotifyPropertyChanged(IsChecked6moisPropertyName);
                NotifyPropertyChanged(IsChecked1anPropertyName);
                NotifyPropertyChanged(IsChecked2ansPropertyName);
            }
        }

        private bool _isChecked1an = false;
        public const string IsChecked1anPropertyName = "IsChecked1an";

        /// <summary>
        /// Choosing one year clears the six-month and two-year flags first. The three names are
        /// then raised in a fixed 6mois, 1an, 2ans order.
        /// </summary>
        public bool IsChecked1an
        {
            get
            {
                return _isChecked1an;
            }

            set
            {
                if (value)
                {
                    IsChecked6mois = false;
                    IsChecked2ans = false;
                }

                if (_isChecked1an == value)
                {
                    return;
                }

                _isChecked1an = value;
                NotifyPropertyChanged(IsChecked6moisPropertyName);
                NotifyPropertyChanged(IsChecked1anPropertyName);
                NotifyPropertyChanged(IsChecked2ansPropertyName);
            }
        }

        private bool _isChecked2ans = false;
        public const string IsChecked2ansPropertyName = "IsChecked2ans";

        /// <summary>
        /// Last member of the period group, with the same clear-then-store order as the other two.
        /// </summary>
        public bool IsChecked2ans
        {
            get
            {
                return _isChecked2ans;
            }

            set
            {
                if (value)
                {
                    IsChecked6mois = false;
                    IsChecked1an = false;
                }

                if (_isChecked2ans == value)
                {
                    return;
                }

                _isChecked2ans = value;
                NotifyPropertyChanged(IsChecked6moisPropertyName);
                NotifyPropertyChanged(IsChecked1anPropertyName);
                NotifyPropertyChanged(IsChecked2ansPropertyName);
            }
        }
        /// <summary>
        /// Commande déclanchée pour afficher le nombre d'éléments
        /// </summary>
        public static readonly DependencyProperty AfficheAutresNbElementsCommandProperty = DependencyProperty.Register("AfficheAutresNbElementsCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        /// <summary>
        /// Host-supplied command that sits beside the period flags; null by default.
        /// </summary>
        public const string AfficheAutresNbElementsCommandPropertyName = "AfficheAutresNbElementsCommand";

        public System.Windows.Input.ICommand AfficheAutresNbElementsCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(AfficheAutresNbElementsCommandProperty); }
            set { SetValue(AfficheAutresNbElementsCommandProperty, value); }
        }

        #endregion

        #region Gestion des données

        /// <summary>
        /// Numéro d'ordre de la tuile
        /// </summary>
        public int NumOrdre { get; set; }

        /// <summary>
        /// Identifiant de persistance de la tuile
        /// </summary>
        private string persistID;

        /// <summary>
        /// Identifier copied into TuileForBase by GetTuileForBase. CreerTuilesGeneriques fills it
        /// with the rubric code. Assigning the value it already holds does nothing.
        /// </summary>
        public string PersistID
        {
            get
            {
                return persistID;
            }

            set
            {
                if (persistID != value)
                {
                    Name = value;
                    persistID = value;
                }
            }
        }

        /// <summary>
        /// Nom du groupe de la tuile
        /// </summary>
        public static readonly DependencyProperty GroupNameProperty = DependencyProperty.Register("GroupName", typeof(string), typeof(Tuile), new UIPropertyMetadata(string.Empty));
        public const string GroupNamePropertyName = "GroupName";

        /// <summary>
        /// Defaults to an empty string rather than null, so reading it never yields null unless
        /// null is assigned.
        /// </summary>
        public string GroupName
        {
            get { return (string)GetValue(GroupNameProperty); }
            set { SetValue(GroupNameProperty, value); }
        }

        /// <summary>
        /// Saut de ligne avant la tuile
        /// </summary>
        public static readonly DependencyProperty FlowBreakProperty = DependencyProperty.Register("FlowBreak", typeof(bool), typeof(Tuile), new UIPropertyMetadata(false));
        public const string FlowBreakPropertyName = "FlowBreak";

        /// <summary>
        /// Defaults to false, so a tile starts on the same row unless a host sets it.
        /// </summary>
        public bool FlowBreak
        {
            get { return (bool)GetValue(FlowBreakProperty); }
            set { SetValue(FlowBreakProperty, value); }
        }

        #endregion

        #region Gestion des paramètres supplémentaire
        /// <summary>
        /// Permet de savoir le nombre d'élément dans la liste ( 5, 10 ou 20)
        /// </summary>
        public static readonly DependencyProperty NbElementsAffichesProperty = DependencyProperty.Register("NbElementsAffiches", typeof(int), typeof(Tuile), new PropertyMetadata(5, new PropertyChangedCallback(UpdateCheckedParam)));
        /// <summary>
        /// Every change runs UpdateCheckedParam, which ticks the matching count flag. WPF does not
        /// call the callback for the default value 5, so the starting flag comes from
        /// InitNbElementsAffichesCheckedParam instead.
        /// </summary>
        public int NbElementsAffiches
        {
            get { return (int)GetValue(NbElementsAffichesProperty); }
            set { SetValue(NbElementsAffichesProperty, value); }
        }

        /// <summary>
        /// Méthode d'update des paramètres du context menu
        /// </summary>
        /// <param name="d"></param>
        /// <param name="e"></param>
        private static void UpdateCheckedParam(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The callback is static, so the tile is recovered from the sender and the new value
            // is read from the event arguments.
            Tuile tuile = (Tuile)d;
            var nbElementsAffiches = e.NewValue;
            if (nbElementsAffiches is int)
            {
                // Maps 5, 10 and 20 to the first three count flags and returns. Any other value,
                // say 15, falls through to IsChecked4. Each flag setter clears the rest of the
                // group.
                switch (System.Convert.ToInt32(nbElementsAffiches))
                {
                    case 5: tuile.IsChecked1 = true; return;
                    case 10: tuile.IsChecked2 = true; return;
                    case 20: tuile.IsChecked3 = true; return;
                }
            }
            // Reached for every value the switch does not return on, including values that do not
            // reach the switch.
            tuile.IsChecked4 = true;
        }

        /// <summary>
        /// Commande déclanchée pour afficher les documents d'il y a deux ans
        /// </summary>
        public static readonly DependencyProperty Dans2AnsCommandProperty = DependencyProperty.Register("Dans2AnsCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        public const string Dans2AnsCommandPropertyName = "Dans2AnsCommand";

        /// <summary>
        /// The three period commands default to null and are assigned or bound from outside. The
        /// tile only holds them for its menu.
        /// </summary>
        public System.Windows.Input.ICommand Dans2AnsCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(Dans2AnsCommandProperty); }
            set { SetValue(Dans2AnsCommandProperty, value); }
        }

        /// <summary>
        /// Commande déclanchée pour afficher les documents d'il y a un an
        /// </summary>
        public static readonly DependencyProperty Dans1AnCommandProperty = DependencyProperty.Register("Dans1AnCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        public const string Dans1AnCommandPropertyName = "Dans1AnCommand";

        public System.Windows.Input.ICommand Dans1AnCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(Dans1AnCommandProperty); }
            set { SetValue(Dans1AnCommandProperty, value); }
        }

        /// <summary>
        /// Commande déclanchée pour afficher les documents des dernier six mois
        /// </summary>
        public static readonly DependencyProperty Dans6MoisCommandProperty = DependencyProperty.Register("Dans6MoisCommand", typeof(System.Windows.Input.ICommand), typeof(Tuile), new UIPropertyMetadata(null));
        public const string Dans6MoisCommandPropertyName = "Dans6MoisCommand";

        public System.Windows.Input.ICommand Dans6MoisCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(Dans6MoisCommandProperty); }
            set { SetValue(Dans6MoisCommandProperty, value); }
        }
        #endregion

        #region Visibility
        /// <summary>
        /// Propriete de visibilité des paramètres
        /// </summary>
        public static readonly DependencyProperty ParametresProperty = DependencyProperty.Register("Parametres", typeof(bool), typeof(Tuile), new UIPropertyMetadata(true));
        public const string ParametresPropertyName = "Parametres";

        /// <summary>
        /// A plain bool that defaults to true, unlike the Visibility properties below, which use
        /// the Visibility type directly.
        /// </summary>
        public bool Parametres
        {
            get { return (bool)GetValue(ParametresProperty); }
            set { SetValue(ParametresProperty, value); }
        }

        /// <summary>
        /// Each Visibility property defaults to Visible, so every menu part shows unless a host
        /// sets Collapsed or Hidden.
        /// </summary>
        public static readonly DependencyProperty VisibilityByAgeProperty = DependencyProperty.Register("VisibilityByAge", typeof(Visibility), typeof(Tuile), new UIPropertyMetadata(Visibility.Visible));
        public const string VisibilityByAgePropertyName = "VisibilityByAge";

        public Visibility VisibilityByAge
        {
            get { return (Visibility)GetValue(VisibilityByAgeProperty); }
            set { SetValue(VisibilityByAgeProperty, value); }
        }

        public static readonly DependencyProperty VisibilityByOrdreAlphabetiqueProperty = DependencyProperty.Register("VisibilityByOrdreAlphabetique", typeof(Visibility), typeof(Tuile), new UIPropertyMetadata(Visibility.Visible));
        public const string VisibilityByOrdreAlphabetiquePropertyName = "VisibilityByOrdreAlphabetique";

        public Visibility VisibilityByOrdreAlphabetique
        {
            get { return (Visibility)GetValue(VisibilityByOrdreAlphabetiqueProperty); }
            set { SetValue(VisibilityByOrdreAlphabetiqueProperty, value); }
        }


        public static readonly DependencyProperty VisibilityTrierParProperty = DependencyProperty.Register("VisibilityTrierPar", typeof(Visibility), typeof(Tuile), new UIPropertyMetadata(Visibility.Visible));
        public const string VisibilityTrierParPropertyName = "VisibilityTrierPar";

        /// <summary>
        /// Like the other Visibility properties, this holds a value that the tile's own code never
        /// changes.
        /// </summary>
        public Visibility VisibilityTrierPar
        {
            get { return (Visibility)GetValue(VisibilityTrierParProperty); }
            set { SetValue(VisibilityTrierParProperty, value); }
        }


        public static readonly DependencyProperty VisibilityMenuNbreAffichesProperty = DependencyProperty.Register("VisibilityMenuNbreAffiches", typeof(Visibility), typeof(Tuile), new UIPropertyMetadata(Visibility.Visible));
        public const string VisibilityMenuNbreAffichesPropertyName = "VisibilityMenuNbreAffiches";

        public Visibility VisibilityMenuNbreAffiches
        {
            get { return (Visibility)GetValue(VisibilityMenuNbreAffichesProperty); }
            set { SetValue(VisibilityMenuNbreAffichesProperty, value); }
        }

        public static readonly DependencyProperty VisibilityByDateModificationProperty = DependencyProperty.Register("VisibilityByDateModification", typeof(Visibility), typeof(Tuile), new UIPropertyMetadata(Visibility.Visible));
        public const string VisibilityByDateModificationPropertyName = "VisibilityByDateModification";

        public Visibility VisibilityByDateModification
        {
            get { return (Visibility)GetValue(VisibilityByDateModificationProperty); }
            set { SetValue(VisibilityByDateModificationProperty, value); }
        }

        public static readonly DependencyProperty VisibilityChoixDepartProperty = DependencyProperty.Register("VisibilityChoixDepart", typeof(Visibility), typeof(Tuile), new UIPropertyMetadata(Visibility.Visible));
        public const string VisibilityChoixDepartPropertyName = "VisibilityChoixDepart";

        public Visibility VisibilityChoixDepart
        {
            get { return (Visibility)GetValue(VisibilityChoixDepartProperty); }
            set { SetValue(VisibilityChoixDepartProperty, value); }
        }

        #endregion

        #region Gestion propriété
        /// <summary>
        /// Propriete de detach
        /// </summary>
        public static readonly DependencyProperty DetacherProperty = DependencyProperty.Register("Detacher", typeof(bool), typeof(Tuile), new UIPropertyMetadata(true));
        public const string DetacherPropertyName = "Detacher";

        /// <summary>
        /// Defaults to true. The detach handler does not read it; the handler always collapses the
        /// tile.
        /// </summary>
        public bool Detacher
        {
            get 
            {
                return (bool)GetValue(DetacherProperty); 
            }
            set 
            {
                SetValue(DetacherProperty, value);
            }
        }


        /// <summary>
        /// Propriete de taille ContextMenu
        /// </summary>
        public static readonly DependencyProperty SizeLargeProperty = DependencyProperty.Register("SizeLarge", typeof(bool), typeof(Tuile), new UIPropertyMetadata(true));
        public const string SizeLargePropertyName = "SizeLarge";

        /// <summary>
        /// SizeLarge, SizeGrand and SizeMoyen are independent bools, all true by default. Unlike
        /// the IsChecked size flags, nothing keeps them exclusive.
        /// </summary>
        public bool SizeLarge
        {
            get { return (bool)GetValue(SizeLargeProperty); }
            set { SetValue(SizeLargeProperty, value); }
        }


        /// <summary>
        /// Propriete de taille ContextMenu
        /// </summary>
        public static readonly DependencyProperty SizeGrandProperty = DependencyProperty.Register("SizeGrand", typeof(bool), typeof(Tuile), new UIPropertyMetadata(true));
        public const string SizeGrandPropertyName = "SizeGrand";

        public bool SizeGrand
        {
            get { return (bool)GetValue(SizeGrandProperty); }
            set { SetValue(SizeGrandProperty, value); }
        }


        /// <summary>
        /// Propriete de taille ContextMenu
        /// </summary>
        public static readonly DependencyProperty SizeMoyenProperty = DependencyProperty.Register("SizeMoyen", typeof(bool), typeof(Tuile), new UIPropertyMetadata(true));
        public const string SizeMoyenPropertyName = "SizeMoyen";

        public bool SizeMoyen
        {
            get { return (bool)GetValue(SizeMoyenProperty); }
            set { SetValue(SizeMoyenProperty, value); }
        }

        /// <summary>
        /// Titre de la tuile
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(Tuile), new UIPropertyMetadata(string.Empty));
        public const string TitlePropertyName = "Title";

        /// <summary>
        /// Filled from the rubric label in CreerTuilesGeneriques; otherwise it defaults to an empty
        /// string.
        /// </summary>
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        public static readonly DependencyProperty IconSourceProperty = DependencyProperty.Register("IconSource", typeof(ImageSource), typeof(Tuile), new UIPropertyMetadata(null));
        public const string IconSourcePropertyName = "IconSource";

        public ImageSource IconSource
        {
            get { return (ImageSource)GetValue(IconSourceProperty); }
            set { SetValue(IconSourceProperty, value); }
        }

        public static readonly DependencyProperty MonContextMenuProperty = DependencyProperty.Register("MonContextMenu", typeof(ContextMenu), typeof(Tuile), new UIPropertyMetadata(null));
        public const string MonContextMenuPropertyName = "MonContextMenu";

        /// <summary>
        /// The constructor assigns a fresh ContextMenu after InitializeComponent, so a value set
        /// during InitializeComponent is replaced. The resize item is the only entry added to it in
        /// this class.
        /// </summary>
        public ContextMenu MonContextMenu
        {
            get { return (ContextMenu)GetValue(MonContextMenuProperty); }
            set { SetValue(MonContextMenuProperty, value); }
        }

        #endregion

        #region Tailles et Content

        private DevExpress.Xpf.LayoutControl.TileSize _sizeTile;

        /// <summary>
        /// A plain CLR property raised through PropertyChanged, not a dependency property. The size
        /// click handlers write it, whereas GetTuileForBase saves the Tile's own Size. Assigning
        /// the same size raises nothing.
        /// </summary>
        public DevExpress.Xpf.LayoutControl.TileSize SizeTile
        {
            get
            {
                return _sizeTile;
            }

            set
            {
                if (_sizeTile != value)
                {
                    _sizeTile = value;
                    NotifyPropertyChanged("SizeTile");
                }
            }
        }

        /// <summary>
        /// Raised by NotifyPropertyChanged for the flag groups and SizeTile. Dependency properties
        /// report their changes through WPF instead.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Resize entry created in the constructor and kept in this property after it is added to
        /// MonContextMenu.
        /// </summary>
        private MenuItem MenuTaille { get; set; }
        public static readonly DependencyProperty TypeContentProperty = DependencyProperty.Register("TypeContent", typeof(TuileForBase.ETypeContent), typeof(Tuile), new UIPropertyMetadata(default(TuileForBase.ETypeContent)));
        public const string TypeContentPropertyName = "TypeContent";

        public TuileForBase.ETypeContent TypeContent
        {
            get { return (TuileForBase.ETypeContent)GetValue(TypeContentProperty); }
            set { SetValue(TypeContentProperty, value); }
        }

        #endregion

        #region Constructeur et méthode static

        /// <summary>
        /// DataContext is set to the tile before InitializeComponent, so bindings in the XAML
        /// resolve against the tile's own properties. The menu is built next, and InitParamTuile
        /// runs last to pick the starting size, sort, count and period.
        /// </summary>
        public Tuile()
        {
            this.DataContext = this;
            InitializeComponent();
            MonContextMenu = new ContextMenu();
            // The icon is loaded through DoGetImageSourceFromResource from this assembly's
            // Images/resize.png resource.
            MenuTaille = new MenuItem()
            {
                Header = "Redimensionner",
                Icon = new Image() { Source = DoGetImageSourceFromResource("Welvovo.Controls.Base", "Images/resize.png") }
            };
            MonContextMenu.Items.Add(MenuTaille);
            InitParamTuile();
        }

        /// <summary>
        /// Initialisation des paramètres de la tuile
        /// </summary>
        private void InitParamTuile()
        {
            // The four groups are independent. Each call leaves exactly one flag set in its group:
            // IsChecked1, IsCheckedMoyen, IsCheckedOrdreAlpha and IsChecked6mois.
            InitNbElementsAffichesCheckedParam();
            IsCheckedMoyen = true;
            IsCheckedOrdreAlpha = true;
            IsChecked6mois = true;
        }


        /// <summary>
        /// Initialisation des checked du nombre d'elements affichés
        /// </summary>
        private void InitNbElementsAffichesCheckedParam()
        {
            // Runs in the constructor while NbElementsAffiches still holds its default 5, so this
            // ends in IsChecked1, as UpdateCheckedParam does for 5. Values 1 to 4 pick the flag of
            // the same number, and anything else lands on IsChecked5.
            switch (NbElementsAffiches)
            {
                case 1: IsChecked1 = true; break;
                case 2: IsChecked2 = true; break;
                case 3: IsChecked3 = true; break;
                case 4: IsChecked4 = true; break;
                case 5: IsChecked1 = true; break;
                default: IsChecked5 = true; break;
            }
        }


        private ImageSource DoGetImageSourceFromResource(string assembly, string path)
        {
            // Joins the assembly name and the relative path into an application pack URI, so the
            // image is read from that assembly's resources and not from disk.
            return BitmapFrame.Create(new Uri("pack://application:,,,/" + assembly + ";component/" + path, UriKind.RelativeOrAbsolute));
        }


        /// <summary>
        /// Création des tuiles génériques avec les données en paramètres
        /// </summary>
        /// <param name="lesRubriques">Liste des rubriques type (code, valeur)</param>
        /// <returns></returns>
        public static List<Tuile> CreerTuilesGeneriques(List<Rubrique> lesRubriques)
        {
            // Each rubric yields exactly one tile, in input order. An empty list returns an empty
            // list, and a null list fails when the foreach starts.
            List<Tuile> lesTuilesGeneriques = new List<Tuile>();

            foreach (var rubrique in lesRubriques)
            {
                string donnee;
                // The format is chosen by an exact, case-sensitive code match. The rate code
                // divides by 100 and prints with P2: a value that converts to 12.5 becomes 0.125
                // and shows as 12.50 %, laid out by the current culture's percent pattern.
                if (rubrique.CodeRubriqueWelvovo == "BRCE_RetTauxCE_affichage")
                {
                    donnee = ((ConversionHelper.ConvertStringToDec(rubrique.Valeur)) / 100m).ToString("P2");
                }
                else if (rubrique.CodeRubriqueWelvovo == "BRCE_Total_TrimValid_TauxBase")
                {
                    // The validated-quarter count prints as a plain integer with no grouping, for
                    // example 164 stays 164.
                    donnee = ((ConversionHelper.ConvertStringToInt(rubrique.Valeur))).ToString("##0");
                }
                else
                {
                    // All other codes print as whole euros. The space in the pattern is a literal
                    // between digit placeholders, so 12345 prints as 12 345 €.
                    donnee = (ConversionHelper.ConvertStringToInt(rubrique.Valeur)).ToString("# ##0 €");
                }

                // TryFindResource returns null when the brush key is not found. A missing resource
                // therefore leaves TuileColor null instead of throwing.
                TuileGenerique fctTuileData = new TuileGenerique()
                {
                    ValueData = donnee,
                    LibelleData = rubrique.Libelle,
                    TuileColor = (Brush)Application.Current.TryFindResource("ColorBrushTorverenBleuVert")
                };

                // Each generated tile runs the full constructor, so it also gets the resize menu
                // and the default flags. PersistID takes the rubric code, and that code is what
                // GetTuileForBase later saves for the tile.
                lesTuilesGeneriques.Add(new Tuile()
                {
                    Title = fctTuileData.LibelleData,
                    PersistID = rubrique.CodeRubriqueWelvovo,
                    Size = DevExpress.Xpf.LayoutControl.TileSize.Small,
                    Background = Brushes.Transparent,
                    Content = fctTuileData
                });
            }

            return lesTuilesGeneriques;
        }

        #endregion

        #region Object serialize part
        /// <summary>
        /// Snapshot for saving that copies only PersistID, the Tile's Size and Visibility. A tile
        /// hidden through the detach item is therefore saved as Collapsed. The menu flags and
        /// SizeTile are not included.
        /// </summary>
        public TuileForBase GetTuileForBase()
        {
            return new TuileForBase
            {
                PersistID = this.PersistID,
                Size = this.Size,
                Visibility = this.Visibility
            };
        }

        #endregion

        #region NotifyPropertyChanged

        /// <summary>
        /// Notifie le changement d'une propriété
        /// </summary>
        /// <param name="nomPropriete">nomPropriete obligatoire</param>
        public void NotifyPropertyChanged(string nomPropriete)
        {
            // The null check skips raising the event when nothing has subscribed.
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(nomPropriete));
            }
        }
        #endregion

        #region Event Clic ContexteMenu
        /// <summary>
        /// Each size handler ticks the clicked MenuItem, then writes SizeTile: Moyen maps to Small,
        /// Large to Large and Grand to ExtraLarge.
        /// </summary>
        private void ContextMenuMoyen_Click(object sender, RoutedEventArgs e)
        {
            CheckedItem(ref sender);
            SizeTile = DevExpress.Xpf.LayoutControl.TileSize.Small;
        }

        /// <summary>
        /// Ticks the clicked item, then stores TileSize.Large in SizeTile, which raises
        /// PropertyChanged if the size differs.
        /// </summary>
        private void ContextMenuLarge_Click(object sender, RoutedEventArgs e)
        {            
			CheckedItem(ref sender);
            SizeTile = DevExpress.Xpf.LayoutControl.TileSize.Large;
		}

        /// <summary>
        /// Ticks the clicked item, then stores TileSize.ExtraLarge, the largest of the three sizes
        /// offered.
        /// </summary>
        private void ContextMenuGrand_Click(object sender, RoutedEventArgs e)
        {
			CheckedItem(ref sender);
            SizeTile = DevExpress.Xpf.LayoutControl.TileSize.ExtraLarge;

		}

        private void ContextMenuDetacher_Click(object sender, RoutedEventArgs e)
        {
            // Collapsing takes the tile out of the layout as well as hiding it. Nothing in this
            // class sets it back to Visible, and the Collapsed value is what GetTuileForBase
            // saves.
            Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// Only ticks the clicked item; it changes no flag or size on the tile.
        /// </summary>
        private void ContextMenuItem_Click(object sender, RoutedEventArgs e)
        {         
			CheckedItem(ref sender);
        }

        /// <summary>
        /// Sets IsChecked to true and never to false, so this method alone does not untick any
        /// other item. A sender that is not a MenuItem is ignored, and the ref parameter is only
        /// read.
        /// </summary>
        private void CheckedItem(ref object sender)
        {
			MenuItem mi = sender as MenuItem;
			if (mi != null)
			{
				mi.IsChecked = true;
			}	
		}

		#endregion
	}
}
