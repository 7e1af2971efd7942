/*
 * Presents a text answer through an inner TextBox, with size, height and font-size properties. The
 * TextBox reference is captured when the box loads. Pressing Enter in the box calls Focus on the
 * control itself, and setting TxtResultFocused to true focuses the captured TextBox. This depends
 * on the order of events: TextBoxResult is only filled by txtResult_Loaded. A true value set
 * before that is ignored and is not retried later.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionTextBox.xaml
    /// </summary>
    public partial class QuestionTextBox : QuestionBase
    {
        public QuestionTextBox()
        {
            InitializeComponent();
        }

        public const String TextBoxResultPropertyName = "TextBoxResult";

        /// <summary>
        /// This stays null until the inner TextBox raises Loaded. It is a public dependency
        /// property, so callers can also read or replace it.
        /// </summary>
        public static readonly DependencyProperty TextBoxResultProperty =
            DependencyProperty.Register("TextBoxResult", typeof(TextBox), typeof(QuestionTextBox),
            new UIPropertyMetadata(null));

        public TextBox TextBoxResult
        {
            get { return (TextBox)GetValue(TextBoxResultProperty); }
            set { SetValue(TextBoxResultProperty, value); }
        }


        public const String TextBoxSizePropertyName = "TextBoxSize";

        /// <summary>
        /// The width is an int, with a default of 450.
        /// </summary>
        public static readonly DependencyProperty TextBoxSizeProperty =
            DependencyProperty.Register("TextBoxSize", typeof(int), typeof(QuestionTextBox),
            new UIPropertyMetadata(450));


        public int TextBoxSize
        {
            get { return (int)GetValue(TextBoxSizeProperty); }
            set { SetValue(TextBoxSizeProperty, value); }
        }


        /// <summary>
        /// Only Return is handled here. Other keys go on to the TextBox as usual.
        /// </summary>
        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                // This calls Focus on the user control itself rather than on the text box.
                Focus();
            }
        }

        public const String TxtResultFocusedPropertyName = "TxtResultFocused";

        /// <summary>
        /// The callback runs only when the value changes, so a caller must set false and then true
        /// to request focus again.
        /// </summary>
        public static readonly DependencyProperty TxtResultFocusedProperty =
           DependencyProperty.Register("TxtResultFocused", typeof(bool), typeof(QuestionTextBox),
           new UIPropertyMetadata(false, new PropertyChangedCallback(SetFocus)));

        public bool TxtResultFocused
        {
            get { return (bool)GetValue(TxtResultFocusedProperty); }
            set { SetValue(TxtResultFocusedProperty, value); }
        }

        public const String TextBoxHeightPropertyName = "TextBoxHeight";

        public static readonly DependencyProperty TextBoxHeightProperty =
            DependencyProperty.Register("TextBoxHeight", typeof(double), typeof(QuestionTextBox),
            new UIPropertyMetadata(68.0));

        public double TextBoxHeight
        {
            get { return (double)GetValue(TextBoxHeightProperty); }
            set { SetValue(TextBoxHeightProperty, value); }
        }

        public const String TextBoxFontSizePropertyName = "TextBoxFontSize";

        /// <summary>
        /// The default is read from the application resources once, when the dependency property is
        /// registered. It needs Application.Current to exist and the resource to be a boxed double.
        /// Later changes to the resource do not change this default.
        /// </summary>
        public static readonly DependencyProperty TextBoxFontSizeProperty =
            DependencyProperty.Register("TextBoxFontSize", typeof(double), typeof(QuestionTextBox),
            new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        public double TextBoxFontSize
        {
            get { return (double)GetValue(TextBoxFontSizeProperty); }
            set { SetValue(TextBoxFontSizeProperty, value); }
        }

        public const String TitreFontSizePropertyName = "TitreFontSize";

        /// <summary>
        /// Like the text font size, this default is read once from the application resources at
        /// registration and needs a double value under that key.
        /// </summary>
        public static readonly DependencyProperty TitreFontSizeProperty =
            DependencyProperty.Register("TitreFontSize", typeof(double), typeof(QuestionTextBox),
            new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

        public double TitreFontSize
        {
            get { return (double)GetValue(TitreFontSizeProperty); }
            set { SetValue(TitreFontSizeProperty, value); }
        }

        private static void SetFocus(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var questionTextBox = (QuestionTextBox)d;
            var newValue = Convert.ToBoolean(e.NewValue);
            // Nothing happens on false, or while the TextBox has not loaded yet.
            if (newValue && questionTextBox.TextBoxResult != null)
            {
                questionTextBox.TextBoxResult.Focus();
            }
        }

        /// <summary>
        /// The sender is assumed to be the TextBox whose Loaded event is wired here. The cast
        /// throws if it is any other type.
        /// </summary>
        private void txtResult_Loaded(object sender, RoutedEventArgs e)
        {
            TextBoxResult = (TextBox)sender;
        }
    }
}
