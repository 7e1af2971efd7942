/*
 * Header text control whose XAML draws text using a fill brush, an outline brush and thickness,
 * and a font weight. All of these come from dependency properties on the control. The inner
 * HEADER_CONTENT element uses the control as its data context so these values reach the bindings.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TextBlockHeader.xaml
    /// </summary>
    public partial class TextBlockHeader : UserControl
    {
        public const string TextePropertyName = "Texte";
        public const string TexteColorPropertyName = "TexteColor";
        public const string StrokeColorPropertyName = "StrokeColor";
        public const string StrokeSizePropertyName = "StrokeSize";
        public const string TexteWeightPropertyName = "TexteWeight";

        public static readonly DependencyProperty TexteProperty =
          DependencyProperty.Register(TextePropertyName, typeof(string), typeof(TextBlockHeader), new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// The defaults are a black fill, a black outline two units thick and normal weight. Each
        /// default brush is a single instance shared by every control that does not set its own.
        /// </summary>
        public static readonly DependencyProperty TexteColorProperty =
            DependencyProperty.Register(TexteColorPropertyName, typeof(SolidColorBrush), typeof(TextBlockHeader), new UIPropertyMetadata(new SolidColorBrush(Colors.Black)));

        public static readonly DependencyProperty StrokeColorProperty =
           DependencyProperty.Register(StrokeColorPropertyName, typeof(SolidColorBrush), typeof(TextBlockHeader), new UIPropertyMetadata(new SolidColorBrush(Colors.Black)));

        /// <summary>
        /// The default is written as the double 2.0 because a dependency property's default must
        /// match its registered type. An int literal here would fail when the type is initialised.
        /// </summary>
        public static readonly DependencyProperty StrokeSizeProperty =
          DependencyProperty.Register(StrokeSizePropertyName, typeof(double), typeof(TextBlockHeader), new UIPropertyMetadata(2.0));

        public static readonly DependencyProperty TexteWeightProperty =
          DependencyProperty.Register(TexteWeightPropertyName, typeof(FontWeight), typeof(TextBlockHeader), new UIPropertyMetadata(FontWeights.Normal));

        public TextBlockHeader()
        {
            this.InitializeComponent();

            // This must come after InitializeComponent, since HEADER_CONTENT is only assigned when
            // the XAML loads and would still be null before that.
            HEADER_CONTENT.DataContext = this;
        }

        public string Texte
        {
            get { return (string)GetValue(TexteProperty); }
            set { SetValue(TexteProperty, value); }
        }

        public SolidColorBrush TexteColor
        {
            get { return (SolidColorBrush)GetValue(TexteColorProperty); }
            set { SetValue(TexteColorProperty, value); }
        }

        public SolidColorBrush StrokeColor
        {
            get { return (SolidColorBrush)GetValue(StrokeColorProperty); }
            set { SetValue(StrokeColorProperty, value); }
        }

        public double StrokeSize
        {
            get { return (double)GetValue(StrokeSizeProperty); }
            set { SetValue(StrokeSizeProperty, value); }
        }

        public FontWeight TexteWeight
        {
            get { return (FontWeight)GetValue(TexteWeightProperty); }
            set { SetValue(TexteWeightProperty, value); }
        }
    }
}
