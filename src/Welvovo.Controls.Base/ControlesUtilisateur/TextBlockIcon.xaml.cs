/*
 * Label that combines an icon and a text on a coloured background. The image, text, background
 * brush and text brush are exposed as dependency properties, which the XAML binds to through
 * MainContent's data context.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TextBlockIcon.xaml
    /// </summary>
    public partial class TextBlockIcon : UserControl
    {
        public const string ImageSourcePropertyName = "ImageSource";
        public const string TextPropertyName = "Text";
        public const string ControlBackgroundPropertyName = "ControlBackground";
        public const string TextForegroundPropertyName = "TextForeground";


        /// <summary>
        /// No default is supplied, so ImageSource stays null until a source is assigned.
        /// </summary>
        public static readonly DependencyProperty ImageSourceProperty =
          DependencyProperty.Register(ImageSourcePropertyName, typeof(ImageSource), typeof(TextBlockIcon), new UIPropertyMetadata());

        /// <summary>
        /// Text is also null rather than an empty string until assigned, unlike the other text
        /// properties in these controls.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register(TextPropertyName, typeof(string), typeof(TextBlockIcon), new UIPropertyMetadata());

        /// <summary>
        /// Both brushes default to black, and each default instance is shared by every control that
        /// keeps it.
        /// </summary>
        public static readonly DependencyProperty ControlBackgroundProperty =
           DependencyProperty.Register(ControlBackgroundPropertyName, typeof(SolidColorBrush), typeof(TextBlockIcon), new UIPropertyMetadata(new SolidColorBrush(Colors.Black)));

        public static readonly DependencyProperty TextForegroundProperty =
           DependencyProperty.Register(TextForegroundPropertyName, typeof(SolidColorBrush), typeof(TextBlockIcon), new UIPropertyMetadata(new SolidColorBrush(Colors.Black)));


        public TextBlockIcon()
        {
            this.InitializeComponent();
            // Only MainContent gets the control as its data context, so the control's own context
            // is still inherited from its parent. This line must follow InitializeComponent, which
            // is what assigns MainContent.
            MainContent.DataContext = this;
        }

        public ImageSource ImageSource
        {
            get { return (ImageSource)GetValue(ImageSourceProperty); }
            set { SetValue(ImageSourceProperty, value); }
        }

        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        public SolidColorBrush ControlBackground
        {
            get { return (SolidColorBrush)GetValue(ControlBackgroundProperty); }
            set { SetValue(ControlBackgroundProperty, value); }
        }

        public SolidColorBrush TextForeground
        {
            get { return (SolidColorBrush)GetValue(TextForegroundProperty); }
            set { SetValue(TextForegroundProperty, value); }
        }
    }
}
