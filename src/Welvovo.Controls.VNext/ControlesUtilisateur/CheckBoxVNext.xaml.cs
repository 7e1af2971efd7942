/*
 * Extends the standard CheckBox with its own label text, label colour, label size, box size, and
 * checked and enabled flags for the markup to bind to. Its only code-behind logic runs when the
 * control is loaded: it sets Height from CheckBoxSize so the box and its label fit. CheckBoxSize
 * therefore has to be set before loading for the height to follow it.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour CheckBoxVNext.xaml
    /// </summary>
    public partial class CheckBoxVNext : CheckBox
    {
        /// <summary>
        /// String names of the properties below, each matching the name given at registration.
        /// </summary>
        public const string LibelleVisibilityPropertyName = "LibelleVisibility";
        public const string FontSizeLibellePropertyName = "FontSizeLibelle";
        public const string LibelleCheckBoxPropertyName = "LibelleCheckBox";
        public const string IsBoxCheckedPropertyName = "IsBoxChecked";
        public const string IsBoxEnabledPropertyName = "IsBoxEnabled";
        public const string CheckBoxSizePropertyName = "CheckBoxSize";
        public const string LibelleForegroundPropertyName = "LibelleForeground";

        /// <summary>
        /// Visibilité du libellé du checkBox
        /// </summary>
        public static readonly DependencyProperty LibelleVisibilityProperty = DependencyProperty.Register(
            nameof(LibelleVisibility), typeof(Visibility), typeof(CheckBoxVNext), new UIPropertyMetadata(Visibility.Visible));
        /// <summary>
        /// Visibilité du libellé du checkBox
        /// </summary>
        public Visibility LibelleVisibility
        {
            get { return (Visibility)GetValue(LibelleVisibilityProperty); }
            set { SetValue(LibelleVisibilityProperty, value); }
        }

        /// <summary>
        /// Dimension du libellé du checkBox
        /// </summary>
        public static readonly DependencyProperty FontSizeLibelleProperty = DependencyProperty.Register(
            nameof(FontSizeLibelle), typeof(double), typeof(CheckBoxVNext), new UIPropertyMetadata(18.0));
        /// <summary>
        /// Dimension du libellé du checkBox
        /// </summary>
        public double FontSizeLibelle
        {
            get { return (double)GetValue(FontSizeLibelleProperty); }
            set { SetValue(FontSizeLibelleProperty, value); }
        }

        /// <summary>
        /// Libellé du checkBox
        /// </summary>
        public static readonly DependencyProperty LibelleCheckBoxProperty = DependencyProperty.Register(
            nameof(LibelleCheckBox), typeof(string), typeof(CheckBoxVNext), new UIPropertyMetadata("Libelle de la case"));

        public string LibelleCheckBox
        {
            get { return (string)GetValue(LibelleCheckBoxProperty); }
            set { SetValue(LibelleCheckBoxProperty, value); }
        }

        /// <summary>
        /// ChekBox Cocher ?
        /// </summary>
        public static readonly DependencyProperty IsBoxCheckedProperty = DependencyProperty.Register(
            nameof(IsBoxChecked), typeof(bool), typeof(CheckBoxVNext), new UIPropertyMetadata(false));

        /// <summary>
        /// A dependency property of its own, separate from the inherited IsChecked. This class sets
        /// no link between the two, and it defaults to false.
        /// </summary>
        public bool IsBoxChecked
        {
            get { return (bool)GetValue(IsBoxCheckedProperty); }
            set { SetValue(IsBoxCheckedProperty, value); }
        }

        /// <summary>
        /// CheckBox Activé ?
        /// </summary>
        public static readonly DependencyProperty IsBoxEnabledProperty = DependencyProperty.Register(
            nameof(IsBoxEnabled), typeof(bool), typeof(CheckBoxVNext), new UIPropertyMetadata(true));

        /// <summary>
        /// Likewise separate from the inherited IsEnabled, and it defaults to true.
        /// </summary>
        public bool IsBoxEnabled
        {
            get { return (bool)GetValue(IsBoxEnabledProperty); }
            set { SetValue(IsBoxEnabledProperty, value); }
        }


        /// <summary>
        /// Gets or Sets Dimension  de la case
        /// </summary>
        public static readonly DependencyProperty CheckBoxSizeProperty = DependencyProperty.Register(
            nameof(CheckBoxSize), typeof(double), typeof(CheckBoxVNext), new UIPropertyMetadata(20.0));

        public double CheckBoxSize
        {
            get { return (double)GetValue(CheckBoxSizeProperty); }
            set { SetValue(CheckBoxSizeProperty, value); }
        }
        /// <summary>
        /// Gets or Sets Couleur du texte
        /// </summary>
        public static readonly DependencyProperty LibelleForegroundProperty = DependencyProperty.Register(
            nameof(LibelleForeground), typeof(SolidColorBrush), typeof(CheckBoxVNext), new UIPropertyMetadata());

        /// <summary>
        /// Empty metadata makes the default null, so the label has no brush of its own until one is
        /// set.
        /// </summary>
        public SolidColorBrush LibelleForeground
        {
            get { return (SolidColorBrush)GetValue(LibelleForegroundProperty); }
            set { SetValue(LibelleForegroundProperty, value); }
        }
        public CheckBoxVNext()
        {
            InitializeComponent();
            // The height is computed in a Loaded handler rather than in the constructor because
            // attribute values from the parent's markup are applied after the constructor returns.
            // Reading CheckBoxSize in the constructor would see only its default.
            this.Loaded += new RoutedEventHandler(CheckBoxVnNext_Loaded);
        }

        private void CheckBoxVnNext_Loaded(object sender, RoutedEventArgs e)
        {
            // Adds a fixed 30 to the box size: with the default CheckBoxSize of 20 the control is
            // 50 high, and with 40 it is 70. This runs on each Loaded event, and no callback on
            // CheckBoxSize repeats it, so a later size change leaves Height unchanged until the
            // control is loaded again.
            this.Height = this.CheckBoxSize + 30;
        }
    }
}
