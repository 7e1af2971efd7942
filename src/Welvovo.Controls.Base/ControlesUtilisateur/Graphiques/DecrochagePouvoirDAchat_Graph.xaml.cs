/*
 * Holds six whole-number amounts for the chart as WPF dependency properties, so they can be set
 * from code, bindings or styles, and loads the panel's layout when the control is created. Each
 * amount is stored exactly as supplied. Totals and the shortfall are not computed or checked
 * against the other amounts, so whoever sets them must keep them consistent.
 */
using System.Windows;
using System.Windows.Controls;

using Welvovo.FontWelvovo;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Graphiques
{
    /// <summary>
    /// Logique d'interaction pour DecrochagePouvoirDAchat_Graph.xaml
    /// </summary>
    public partial class DecrochagePouvoirDAchat_Graph : ScreenshotableControl
    {
        #region Dependency properties

        /// <summary>
        /// Every property is registered as int with a default of 0 and no change callback,
        /// validation or coercion. Any int, including negatives, is accepted, and a change triggers
        /// no recalculation in this class.
        /// </summary>
        public static readonly DependencyProperty RevenusActivitesDeclaresProperty = System.Windows.DependencyProperty.Register(nameof(RevenusActivitesDeclares), typeof(int), typeof(DecrochagePouvoirDAchat_Graph), new UIPropertyMetadata(0));
        public static readonly DependencyProperty ManqueAGagnerProperty = System.Windows.DependencyProperty.Register(nameof(ManqueAGagner), typeof(int), typeof(DecrochagePouvoirDAchat_Graph), new UIPropertyMetadata(0));
        public static readonly DependencyProperty RegimesFacultatifsProperty = System.Windows.DependencyProperty.Register(nameof(RegimesFacultatifs), typeof(int), typeof(DecrochagePouvoirDAchat_Graph), new UIPropertyMetadata(0));
        public static readonly DependencyProperty MontantRetraiteRegimeObligatoireProperty = System.Windows.DependencyProperty.Register(nameof(MontantRetraiteRegimeObligatoire), typeof(int), typeof(DecrochagePouvoirDAchat_Graph), new UIPropertyMetadata(0));
        /// <summary>
        /// MontantTotalRegimes is a separate input and is not summed from the pension amounts. If
        /// the inputs are 1000, 300 and 200, it stays 0 until it is set.
        /// </summary>
        public static readonly DependencyProperty MontantTotalRegimesProperty = System.Windows.DependencyProperty.Register(nameof(MontantTotalRegimes), typeof(int), typeof(DecrochagePouvoirDAchat_Graph), new UIPropertyMetadata(0));
        public static readonly DependencyProperty MontantContratSuppProperty = System.Windows.DependencyProperty.Register(nameof(MontantContratSupp), typeof(int), typeof(DecrochagePouvoirDAchat_Graph), new UIPropertyMetadata(0));

        #endregion Dependency properties

        #region Dependency properties names

        /// <summary>
        /// nameof ties each constant to its wrapper's name, so renaming a wrapper also updates its
        /// registered name and the string used in lookups.
        /// </summary>
        public const string RevenusActivitesDeclaresPropertyName = nameof(RevenusActivitesDeclares);
        public const string ManqueAGagnerPropertyName = nameof(ManqueAGagner);
        public const string RegimesFacultatifsPropertyName = nameof(RegimesFacultatifs);
        public const string MontantRetraiteRegimeObligatoirePropertyName = nameof(MontantRetraiteRegimeObligatoire);
        public const string MontantTotalRegimesPropertyName = nameof(MontantTotalRegimes);
        public const string MontantContratSuppPropertyName = nameof(MontantContratSupp);

        #endregion Dependency properties names

        #region Properties

        /// <summary>
        /// The wrappers only call GetValue and SetValue. Bindings and styles set the dependency
        /// property directly, so any logic added to a setter would not run for them.
        /// </summary>
        public int RevenusActivitesDeclares
        {
            get { return (int)GetValue(RevenusActivitesDeclaresProperty); }
            set { SetValue(RevenusActivitesDeclaresProperty, value); }
        }

        public int ManqueAGagner
        {
            get { return (int)GetValue(ManqueAGagnerProperty); }
            set { SetValue(ManqueAGagnerProperty, value); }
        }

        public int RegimesFacultatifs
        {
            get { return (int)GetValue(RegimesFacultatifsProperty); }
            set { SetValue(RegimesFacultatifsProperty, value); }
        }

        public int MontantRetraiteRegimeObligatoire
        {
            get { return (int)GetValue(MontantRetraiteRegimeObligatoireProperty); }
            set { SetValue(MontantRetraiteRegimeObligatoireProperty, value); }
        }

        public int MontantTotalRegimes
        {
            get { return (int)GetValue(MontantTotalRegimesProperty); }
            set { SetValue(MontantTotalRegimesProperty, value); }
        }

        public int MontantContratSupp
        {
            get { return (int)GetValue(MontantContratSuppProperty); }
            set { SetValue(MontantContratSuppProperty, value); }
        }

        #endregion Properties

        /// <summary>
        /// InitializeComponent builds the named elements from the XAML, so none of them exist until
        /// it has run.
        /// </summary>
        public DecrochagePouvoirDAchat_Graph()
        {
            InitializeComponent();
        }
    }
}
