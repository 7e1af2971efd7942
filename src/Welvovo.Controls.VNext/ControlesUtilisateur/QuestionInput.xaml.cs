/*
 * Provides a form input that holds an answer in either a plain text box or a masked password box,
 * with only one of them visible at a time. The IsPassword change callback swaps which of the two
 * XAML children is shown. The Password callback pushes its value into the password box, and
 * leaving the password box copies the typed text back into Password. Both boxes share one
 * lost-focus handler, which also sets VisibilityErrorMessage from IsObligatoire and the text box
 * content. The other dependency properties have no callbacks: they only store appearance settings
 * and texts that bindings can read.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Modèle du QuestionInput
    /// </summary>
    public partial class QuestionInput : UserControl
    {
        /// <summary>
        /// Defaults to an empty string. Every change runs callBackPass, so setting Password from
        /// code, a binding or the lost-focus handler refills the masked field.
        /// </summary>
        public static readonly DependencyProperty PasswordProperty =
            DependencyProperty.Register(nameof(Password), typeof(string), typeof(QuestionInput),
                new UIPropertyMetadata(string.Empty, callBackPass));

        /// <summary>
        /// Defaults to false, so the plain text box is shown until this is set. Each change runs
        /// IsPasswordChanged to swap the two boxes.
        /// </summary>
        public static readonly DependencyProperty IsPasswordProperty =
            DependencyProperty.Register(nameof(IsPassword), typeof(bool), typeof(QuestionInput),
                new UIPropertyMetadata(false, IsPasswordChanged));

        public static readonly DependencyProperty ForegroundLibelleQuestionInputProperty =
            DependencyProperty.Register(nameof(ForegroundLibelleQuestionInput), typeof(Brush), typeof(QuestionInput),
                new UIPropertyMetadata(Brushes.Red));

        public static readonly DependencyProperty FontFamilyLabelQuestionInputProperty =
            DependencyProperty.Register(nameof(FontFamilyLabelQuestionInput), typeof(FontFamily), typeof(QuestionInput),
                new UIPropertyMetadata(null));

        public static readonly DependencyProperty WidthTextQuestionInputProperty =
            DependencyProperty.Register(nameof(WidthTextQuestionInput), typeof(double), typeof(QuestionInput),
                new UIPropertyMetadata(double.NaN));

        public static readonly DependencyProperty HeightTextQuestionInputProperty =
            DependencyProperty.Register(nameof(HeightTextQuestionInput), typeof(double), typeof(QuestionInput),
                new UIPropertyMetadata(74.0));

        public static readonly DependencyProperty FontSizeLabelQuestionInputProperty =
            DependencyProperty.Register(nameof(FontSizeLabelQuestionInput), typeof(double), typeof(QuestionInput),
                new UIPropertyMetadata(20.0));

        public static readonly DependencyProperty FontSizeTextQuestionInputProperty =
            DependencyProperty.Register(nameof(FontSizeTextQuestionInput), typeof(double), typeof(QuestionInput),
                new UIPropertyMetadata(20.0));

        public static readonly DependencyProperty ForegroundTextQuestionInputProperty =
            DependencyProperty.Register(nameof(ForegroundTextQuestionInput), typeof(Brush), typeof(QuestionInput),
                new UIPropertyMetadata(Brushes.Transparent));

        public static readonly DependencyProperty BackgroundQuestionInputProperty =
            DependencyProperty.Register(nameof(BackgroundQuestionInput), typeof(Brush), typeof(QuestionInput),
                new UIPropertyMetadata(Brushes.Transparent));

        public static readonly DependencyProperty MarginInputBoxProperty =
            DependencyProperty.Register(nameof(MarginInputBox), typeof(Thickness), typeof(QuestionInput),
                new UIPropertyMetadata(new Thickness(5)));

        public static readonly DependencyProperty MarginTextQuestionInputProperty =
            DependencyProperty.Register(nameof(MarginTextQuestionInput), typeof(Thickness), typeof(QuestionInput),
                new UIPropertyMetadata(new Thickness(5)));

        /// <summary>
        /// Uses a left and right margin of 10 and a top and bottom margin of 0, while the other
        /// margins default to 5 on all four sides.
        /// </summary>
        public static readonly DependencyProperty MarginLabelQuestionInputProperty =
            DependencyProperty.Register(nameof(MarginLabelQuestionInput), typeof(Thickness), typeof(QuestionInput),
                new UIPropertyMetadata(new Thickness(10, 0, 10, 0)));

        public static readonly DependencyProperty BorderThicknessQuestionInputProperty =
            DependencyProperty.Register(nameof(BorderThicknessQuestionInput), typeof(Thickness), typeof(QuestionInput),
                new UIPropertyMetadata(new Thickness(1, 1, 1, 1)));

        public static readonly DependencyProperty CornerRadiusQuestionInputProperty =
            DependencyProperty.Register(nameof(CornerRadiusQuestionInput), typeof(CornerRadius), typeof(QuestionInput),
                new UIPropertyMetadata(new CornerRadius(10, 10, 10, 10)));

        /// <summary>
        /// When true, TextBox_LostFocus shows the error message if the text box is left empty. When
        /// false, leaving the text box always hides it.
        /// </summary>
        public static readonly DependencyProperty IsObligatoireProperty =
            DependencyProperty.Register(nameof(IsObligatoire), typeof(bool), typeof(QuestionInput),
                new UIPropertyMetadata(false));

        public static readonly DependencyProperty ErrorMessageProperty =
            DependencyProperty.Register(nameof(ErrorMessage), typeof(string), typeof(QuestionInput),
                new UIPropertyMetadata(string.Empty));

        public static readonly DependencyProperty ReponseQuestionProperty =
            DependencyProperty.Register(nameof(ReponseQuestion), typeof(string), typeof(QuestionInput),
                new UIPropertyMetadata(string.Empty));

        public static readonly DependencyProperty LabelQuestionProperty =
            DependencyProperty.Register(nameof(LabelQuestion), typeof(string), typeof(QuestionInput),
                new UIPropertyMetadata("LabelQuestionProperty"));

        /// <summary>
        /// Starts as Hidden. TextBox_LostFocus only switches it between Visible and Hidden, never
        /// Collapsed, so any element bound to it keeps its layout space while the error is hidden.
        /// </summary>
        public static readonly DependencyProperty VisibilityErrorMessageProperty =
            DependencyProperty.Register(nameof(VisibilityErrorMessage), typeof(Visibility), typeof(QuestionInput),
                new UIPropertyMetadata(Visibility.Hidden));

        public static readonly DependencyProperty ErrorMessageForegroundProperty =
            DependencyProperty.Register(nameof(ErrorMessageForeground), typeof(Brush), typeof(QuestionInput),
                new UIPropertyMetadata(Brushes.Red));

        /// <summary>
        /// Each PropertyName constant holds its property's name through nameof, so the string
        /// follows any rename of the property.
        /// </summary>
        public const string PasswordPropertyName = nameof(Password);
        /// <summary>
        /// Like every wrapper here, this only calls GetValue and SetValue. WPF bindings and XAML
        /// setters bypass the wrapper, so any reaction to a change must live in a registered
        /// callback and not in the setter.
        /// </summary>
        public string Password
        {
            get => (string) GetValue(PasswordProperty);
            set => SetValue(PasswordProperty, value);
        }

        /// <summary>
        /// Runs on every change of Password. The cast holds because the property is registered as a
        /// string. After the lost-focus handler copies Pass.Password into Password, this callback
        /// writes that same text back into Pass, which leaves the box content unchanged.
        /// </summary>
        private static void callBackPass(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is QuestionInput q)
            {
                q.Pass.Password = (string) e.NewValue;
            }
        }

        public const string IsPasswordPropertyName = nameof(IsPassword);
        public bool IsPassword
        {
            get => (bool) GetValue(IsPasswordProperty);
            set => SetValue(IsPasswordProperty, value);
        }

        /// <summary>
        /// The value is read as bool?, and anything that isn't a bool counts as false. True makes
        /// Pass Visible and Tb Collapsed, and false does the reverse. Collapsed removes the hidden
        /// box from the Grid layout, so only one box is ever visible.
        /// </summary>
        private static void IsPasswordChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is QuestionInput q)
            {
                q.Pass.Visibility = ((e.NewValue as bool?) ?? false) ? Visibility.Visible : Visibility.Collapsed;
                q.Tb.Visibility = ((e.NewValue as bool?) ?? false) ? Visibility.Collapsed : Visibility.Visible;
            }
        }

        public const string ForegroundLibelleQuestionInputPropertyName = nameof(ForegroundLibelleQuestionInput);
        public Brush ForegroundLibelleQuestionInput
        {
            get => (Brush) GetValue(ForegroundLibelleQuestionInputProperty);
            set => SetValue(ForegroundLibelleQuestionInputProperty, value);
        }

        public const string FontFamilyLabelQuestionInputPropertyName = nameof(FontFamilyLabelQuestionInput);
        public FontFamily FontFamilyLabelQuestionInput
        {
            get => (FontFamily) GetValue(FontFamilyLabelQuestionInputProperty);
            set => SetValue(FontFamilyLabelQuestionInputProperty, value);
        }

        public const string WidthTextQuestionInputPropertyName = nameof(WidthTextQuestionInput);
        public double WidthTextQuestionInput
        {
            get => (double) GetValue(WidthTextQuestionInputProperty);
            set => SetValue(WidthTextQuestionInputProperty, value);
        }

        public const string HeightTextQuestionInputPropertyName = nameof(HeightTextQuestionInput);
        public double HeightTextQuestionInput
        {
            get => (double) GetValue(HeightTextQuestionInputProperty);
            set => SetValue(HeightTextQuestionInputProperty, value);
        }

        public const string FontSizeLabelQuestionInputPropertyName = nameof(FontSizeLabelQuestionInput);
        public double FontSizeLabelQuestionInput
        {
            get => (double) GetValue(FontSizeLabelQuestionInputProperty);
            set => SetValue(FontSizeLabelQuestionInputProperty, value);
        }

        public const string FontSizeTextQuestionInputPropertyName = nameof(FontSizeTextQuestionInput);
        public double FontSizeTextQuestionInput
        {
            get => (double) GetValue(FontSizeTextQuestionInputProperty);
            set => SetValue(FontSizeTextQuestionInputProperty, value);
        }

        public const string ForegroundTextQuestionInputPropertyName = nameof(ForegroundTextQuestionInput);
        public Brush ForegroundTextQuestionInput
        {
            get => (Brush) GetValue(ForegroundTextQuestionInputProperty);
            set => SetValue(ForegroundTextQuestionInputProperty, value);
        }

        public const string BackgroundQuestionInputPropertyName = nameof(BackgroundQuestionInput);
        public Brush BackgroundQuestionInput
        {
            get => (Brush) GetValue(BackgroundQuestionInputProperty);
            set => SetValue(BackgroundQuestionInputProperty, value);
        }

        public const string MarginInputBoxPropertyName = nameof(MarginInputBox);
        public Thickness MarginInputBox
        {
            get => (Thickness) GetValue(MarginInputBoxProperty);
            set => SetValue(MarginInputBoxProperty, value);
        }

        public const string MarginTextQuestionInputPropertyName = nameof(MarginTextQuestionInput);
        public Thickness MarginTextQuestionInput
        {
            get => (Thickness) GetValue(MarginTextQuestionInputProperty);
            set => SetValue(MarginTextQuestionInputProperty, value);
        }

        public const string MarginLabelQuestionInputPropertyName = nameof(MarginLabelQuestionInput);
        public Thickness MarginLabelQuestionInput
        {
            get => (Thickness) GetValue(MarginLabelQuestionInputProperty);
            set => SetValue(MarginLabelQuestionInputProperty, value);
        }

        public const string BorderThicknessQuestionInputPropertyName = nameof(BorderThicknessQuestionInput);
        public Thickness BorderThicknessQuestionInput
        {
            get => (Thickness) GetValue(BorderThicknessQuestionInputProperty);
            set => SetValue(BorderThicknessQuestionInputProperty, value);
        }
        
        public const string CornerRadiusQuestionInputPropertyName = nameof(CornerRadiusQuestionInput);
        public CornerRadius CornerRadiusQuestionInput
        {
            get => (CornerRadius) GetValue(CornerRadiusQuestionInputProperty);
            set => SetValue(CornerRadiusQuestionInputProperty, value);
        }

        public const string IsObligatoirePropertyName = nameof(IsObligatoire);
        public bool IsObligatoire
        {
            get => (bool) GetValue(IsObligatoireProperty);
            set => SetValue(IsObligatoireProperty, value);
        }

        public const string ErrorMessagePropertyName = nameof(ErrorMessage);
        public string ErrorMessage
        {
            get => (string) GetValue(ErrorMessageProperty);
            set => SetValue(ErrorMessageProperty, value);
        }

        public const string ReponseQuestionPropertyName = nameof(ReponseQuestion);
        public string ReponseQuestion
        {
            get => (string) GetValue(ReponseQuestionProperty);
            set => SetValue(ReponseQuestionProperty, value);
        }

        public const string LabelQuestionPropertyName = nameof(LabelQuestion);
        public string LabelQuestion
        {
            get => (string) GetValue(LabelQuestionProperty);
            set => SetValue(LabelQuestionProperty, value);
        }

        public const string VisibilityErrorMessagePropertyName = nameof(VisibilityErrorMessage);
        public Visibility VisibilityErrorMessage
        {
            get => (Visibility) GetValue(VisibilityErrorMessageProperty);
            set => SetValue(VisibilityErrorMessageProperty, value);
        }

        public const string ErrorMessageForegroundPropertyName = nameof(ErrorMessageForeground);
        public Brush ErrorMessageForeground
        {
            get => (Brush) GetValue(ErrorMessageForegroundProperty);
            set => SetValue(ErrorMessageForegroundProperty, value);
        }
        
        /// <summary>
        /// InitializeComponent loads the XAML and assigns Tb and Pass. The property callbacks
        /// dereference both, so they rely on this having run.
        /// </summary>
        public QuestionInput()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Handles LostFocus for both Tb and Pass, and the type of the sender picks the branch.
        /// Only the TextBox branch updates VisibilityErrorMessage.
        /// </summary>
        private void TextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            if (sender is TextBox control)
            {
                // With IsObligatoire true, leaving the box with "" shows the error and leaving it
                // with "a" hides it. A null Text also counts as empty.
                if (IsObligatoire == true && string.IsNullOrEmpty(control.Text) == true)
                {
                    VisibilityErrorMessage = Visibility.Visible;
                }
                else
                {
                    VisibilityErrorMessage = Visibility.Hidden;
                }
            }

            if (sender is PasswordBox control2)
            {
                // PasswordBox.Password is not a dependency property and cannot be bound. Copying
                // it into the Password dependency property when focus leaves is what exposes the
                // typed value to bindings.
                Password = control2.Password;
            }
        }

        /// <summary>
        /// Preview events tunnel down before the PasswordBox handles the press. Any mouse button
        /// pressed on the box therefore empties it, and the user types the whole password again.
        /// Password itself is only updated when focus leaves the box.
        /// </summary>
        private void Pass_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            Pass.Password = string.Empty;
        }
    }
}
