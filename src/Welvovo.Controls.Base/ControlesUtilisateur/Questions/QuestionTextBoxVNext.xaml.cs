/*
 * Declares the title font size and help image for a text-entry question; the font size defaults to
 * the "TaillePoliceGrande" application resource, read when the type is first used.
 */
using System.Windows;
using System.Windows.Media;
using Welvovo.FontWelvovo;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{

    public partial class QuestionTextBoxVNext
    {
        #region TitreFontSize

        public const string TitreFontSizePropertyName = "TitreFontSize";

        /// <summary>
        /// The resource must exist as a double when the type is first used, or unboxing in the
        /// static initializer throws.
        /// </summary>
        public static readonly DependencyProperty TitreFontSizeProperty = DependencyProperty.Register(TitreFontSizePropertyName, typeof(double), typeof(QuestionTextBoxVNext), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

        public double TitreFontSize
        {
            get => (double) GetValue(TitreFontSizeProperty);
            set => SetValue(TitreFontSizeProperty, value);
        }
        #endregion

        #region ImageHelp

        public const string ImageHelpPropertyName = "ImageHelp";

        /// <summary>
        /// Null by default, which means no help image is set.
        /// </summary>
        public static readonly DependencyProperty ImageHelpProperty = DependencyProperty.Register("ImageHelp", typeof(ImageSource), typeof(QuestionTextBoxVNext), new UIPropertyMetadata(null));

        public ImageSource ImageHelp
        {
            get => (ImageSource)GetValue(ImageHelpProperty);
            set => SetValue(ImageHelpProperty, value);
        }
        #endregion

        public QuestionTextBoxVNext()
        {
            InitializeComponent();
        }
    }
}
