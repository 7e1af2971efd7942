/*
 * Wraps an input for a question answer and exposes size, mask and focus properties. When InputType
 * is one of the three numeric answer types, typed text is screened before it reaches the input. A
 * comma or a period always passes, and any other text is blocked unless every character in it is
 * numeric. Setting IsFocusedQI to true does not focus the inner input at once; it queues a focus
 * request on the application dispatcher.
 */
using System;
using System.Windows;
using System.Windows.Input;
using static Welvovo.Model.Entity.Question;
using Syncfusion.Windows.Controls.Input;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionInput.xaml
    /// </summary>
    public partial class QuestionInput : QuestionBase
    {
        /// <summary>
        /// Null, or any type outside the three numeric cases, means typed text is not screened at
        /// all.
        /// </summary>
        public ETypeReponse? InputType { get; set; }

        public QuestionInput()
        {
            InitializeComponent();
        }

        public const String InputSizePropertyName = "InputSize";

        public static readonly DependencyProperty InputSizeProperty =
            DependencyProperty.Register("InputSize", typeof(EInputSize), typeof(QuestionInput),
            new UIPropertyMetadata(EInputSize.Large));


        public EInputSize InputSize
        {
            get { return (EInputSize)GetValue(InputSizeProperty); }
            set { SetValue(InputSizeProperty, value); }
        }

        public const String QuestionMaskPropertyName = "QuestionMask";

        public static readonly DependencyProperty QuestionMaskProperty =
            DependencyProperty.Register("QuestionMask", typeof(string), typeof(QuestionInput),
            new UIPropertyMetadata(string.Empty));

        public string QuestionMask
        {
            get { return (string)GetValue(QuestionMaskProperty); }
            set { SetValue(QuestionMaskProperty, value); }
        }

        public const String IsFocusedQIPropertyName = "IsFocusedQI";

        /// <summary>
        /// The callback only runs when the value actually changes. To focus the input again, a
        /// caller has to set false and then true.
        /// </summary>
        public static readonly DependencyProperty IsFocusedQIProperty =
            DependencyProperty.Register("IsFocusedQI", typeof(bool), typeof(QuestionInput),
            new UIPropertyMetadata(false, new PropertyChangedCallback(SetFocusIfTrue)));

        public bool IsFocusedQI
        {
            get { return (bool)GetValue(IsFocusedQIProperty); }
            set { SetValue(IsFocusedQIProperty, value); }
        }

        /// <summary>
        /// Focus is posted at Render priority instead of being called directly, so it runs after
        /// the current work on the dispatcher. Any exception thrown by Focus inside the posted
        /// action is swallowed.
        /// </summary>
        private static void SetFocusIfTrue(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var questionInput = (QuestionInput)d;
            var newValue = Convert.ToBoolean(e.NewValue);
            if (newValue)
            {
                Application.Current.Dispatcher.BeginInvoke(new Action(() =>
                {
                    try
                    {
                        questionInput.input.Focus();
                    }
                    catch (Exception)
                    {
                    }
                }), System.Windows.Threading.DispatcherPriority.Render);
            }
        }

        private void input_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (InputType != null)
                switch (InputType)
                {
                    case ETypeReponse.SaisieNombreEntier:
                    case ETypeReponse.SaisieNombreDecimal:
                    case ETypeReponse.SaisieNombre:
                        // The separators pass for all three numeric types, including
                        // SaisieNombreEntier, because this branch does not look at them.
                        if (e.Text != "," && e.Text != ".")
                        {
                            // Marking the event handled stops the text from reaching the input.
                            // For example, "7" passes, "a" is blocked, and "," skips this check.
                            e.Handled = !AreAllValidNumericChars(e.Text);
                            base.OnPreviewTextInput(e);
                        }
                        break;
                }
        }

        /// <summary>
        /// This returns true for an empty string. Char.IsNumber accepts every Unicode number
        /// character, so characters such as '²' or '½' also pass, not just 0 to 9.
        /// </summary>
        private bool AreAllValidNumericChars(string text)
        {
            foreach (char c in text)
            {
                if (!Char.IsNumber(c)) return false;
            }

            return true;
        }
    }

}
