/*
 * Backs a text-entry question and keeps a reference to its inner text box once that box loads. A
 * binding can move keyboard focus into the box by setting TxtResultFocused, and pressing Return
 * takes focus away from it. The other properties carry the box size, fonts, a help image and an
 * edit flag, each with its own default. Two of the font sizes are read from application resources
 * when the type is first used.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Welvovo.FontWelvovo;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
   
    public partial class QuestionTextBoxSRem
    {
        public QuestionTextBoxSRem()
        {
            InitializeComponent();
        }

        #region TextBoxResult

        public const string TextBoxResultPropertyName = "TextBoxResult";

        /// <summary>
        /// Holds the inner text box itself, not its text; it stays null until txtResult_Loaded
        /// runs.
        /// </summary>
        public static readonly DependencyProperty TextBoxResultProperty = DependencyProperty.Register("TextBoxResult", typeof(TextBox), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(null));

        public TextBox TextBoxResult
        {
            get => (TextBox) GetValue(TextBoxResultProperty);
            set => SetValue(TextBoxResultProperty, value);
        }

        #endregion

        #region ImageHelp

        public const string ImageHelpPropertyName = "ImageHelp";

        public static readonly DependencyProperty ImageHelpProperty = DependencyProperty.Register("ImageHelp", typeof(ImageSource), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(null));

        public ImageSource ImageHelp
        {
            get => (ImageSource) GetValue(ImageHelpProperty);
            set => SetValue(ImageHelpProperty, value);
        }
        #endregion

        #region TextBoxSize

        public const string TextBoxSizePropertyName = "TextBoxSize";

        /// <summary>
        /// Defaults to 231 and is typed int, unlike the double heights and font sizes.
        /// </summary>
        public static readonly DependencyProperty TextBoxSizeProperty = DependencyProperty.Register("TextBoxSize", typeof(int), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(231));

        public int TextBoxSize
        {
            get => (int) GetValue(TextBoxSizeProperty);
            set => SetValue(TextBoxSizeProperty, value);
        }
        #endregion
        #region KeyValidation
        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Return moves focus to the control itself, which ends editing in the text box. Focus
            // has no effect when the control cannot take focus.
            if (e.Key == Key.Return)
            {
                Focus();
            }
        }
        #endregion

        #region TxtResultFocused

        public const string TxtResultFocusedPropertyName = "TxtResultFocused";

        /// <summary>
        /// Acts as a trigger because the callback runs only when the value changes. To focus the
        /// box again, a caller must set the value back to false before setting it to true.
        /// </summary>
        public static readonly DependencyProperty TxtResultFocusedProperty = DependencyProperty.Register("TxtResultFocused", typeof(bool), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(
            false, SetFocus));

        public bool TxtResultFocused
        {
            get => (bool) GetValue(TxtResultFocusedProperty);
            set => SetValue(TxtResultFocusedProperty, value);
        }

        private static void SetFocus(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var qtxtR = (QuestionTextBoxSRem) d;
            // Setting true before the text box has loaded does nothing, and the later load does
            // not try again.
            if ((bool) e.NewValue && qtxtR.TextBoxResult != null)
            {
                qtxtR.TextBoxResult.Focus();
            }
        }

        private void txtResult_Loaded(object sender, RoutedEventArgs e)
        {
            // Stores the sender so SetFocus can reach the box; if the box loads again, the stored
            // reference is replaced.
            TextBoxResult = (TextBox) sender;
        }
        #endregion
        #region TextBoxHeight

        public const string TextBoxHeightPropertyName = "TextBoxHeight";

        public static readonly DependencyProperty TextBoxHeightProperty = DependencyProperty.Register(TextBoxHeightPropertyName, typeof(double), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(37d));

        public double TextBoxHeight
        {
            get => (double)GetValue(TextBoxHeightProperty);
            set => SetValue(TextBoxHeightProperty, value);
        }
        #endregion

        #region TextBoxFontSize

        public const string TextBoxFontSizePropertyName = "TextBoxFontSize";

        /// <summary>
        /// Read from application resources when the type is first used; the resource must hold a
        /// double, or unboxing in the static initializer throws.
        /// </summary>
        public static readonly DependencyProperty TextBoxFontSizeProperty = DependencyProperty.Register(TextBoxFontSizePropertyName, typeof(double), typeof(QuestionTextBoxSRem), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        public double TextBoxFontSize
        {
            get => (double)GetValue(TextBoxFontSizeProperty);
            set => SetValue(TextBoxFontSizeProperty, value);
        }
        #endregion

        #region TitreFontSize

        public const string TitreFontSizePropertyName = "TitreFontSize";

        /// <summary>
        /// Uses "TaillePoliceMoyenne", one size below the text box's "TaillePoliceMoyennePlus".
        /// </summary>
        public static readonly DependencyProperty TitreFontSizeProperty = DependencyProperty.Register(TitreFontSizePropertyName, typeof(double), typeof(QuestionTextBoxSRem), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyenne"]));

        public double TitreFontSize
        {
            get => (double)GetValue(TitreFontSizeProperty);
            set => SetValue(TitreFontSizeProperty, value);
        }
        #endregion
        #region FontSizeImageExplain

        public const string FontSizeHelpPropertyName = "FontSizeHelp";

        public static readonly DependencyProperty FontSizeHelpProperty = DependencyProperty.Register(FontSizeHelpPropertyName, typeof(double), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(16d));

        public double FontSizeHelp
        {
            get => (double)GetValue(FontSizeHelpProperty);
            set => SetValue(FontSizeHelpProperty, value);
        }
        #endregion


        #region EstModifiable

        public const string EstModifiablePropertyName = "EstModifiable";

        /// <summary>
        /// Defaults to true, so the question stays editable unless a binding sets this to false.
        /// </summary>
        public static readonly DependencyProperty EstModifiableProperty = DependencyProperty.Register(EstModifiablePropertyName, typeof(bool), typeof(QuestionTextBoxSRem), new UIPropertyMetadata(true));

        public bool EstModifiable
        {
            get => (bool)GetValue(EstModifiableProperty);
            set => SetValue(EstModifiableProperty, value);
        }
        #endregion

    }
}
