/*
 * Draws a switch as a rectangle and a dot whose fill and margin follow the on/off state held in
 * Toggled1, and keeps that state in step with the two-way bound Result text. A click on either
 * shape calls SetToggleAndResult, which flips the state, repaints and writes "oui" or "non" to
 * Result. A Result set from outside is parsed by ResultPropertyChanged into the same state and
 * look. OnColor and OffColor replace the brushes used for each state.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public partial class QuestionToggleSwitch
    {
        private QuestionToggleSwitch qts;

        public QuestionToggleSwitch()
        {
            InitializeComponent();


            // Field initializers have already built the brushes and margins, so the switch starts
            // off, with the off fill and the dot on the left, before any Result arrives.
            this.FillDuSwitch = Off;
            this.Toggled1 = false;

            this.MarginSwitch = LeftSide;
        }

        static QuestionToggleSwitch()
        {
            // Two-way by default, so a binding on Result receives the "oui" or "non" written by
            // clicks without an explicit Mode.
            ResultProperty.OverrideMetadata(typeof(QuestionToggleSwitch),
                                            new FrameworkPropertyMetadata(string.Empty,
                                                                          FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ResultPropertyChanged));
        }

        #region exemple avec solidcolor

        /// <summary>
        /// Dot margin per state: a negative left margin pulls the dot toward the left edge when
        /// off, a negative right margin pushes it right when on.
        /// </summary>
        private Thickness LeftSide = new Thickness(-39, 0, 0, 0);
        private Thickness RightSide = new Thickness(0, 0, -20, 0);

        /// <summary>
        /// Read from the application resources each time an instance is built; a later OffColor
        /// value replaces it.
        /// </summary>
        private SolidColorBrush Off = (SolidColorBrush)(Application.Current.Resources["ColorBrushTorverenGrisTresFonce"]);
        /// <summary>
        /// Opaque black until OnColor is set.
        /// </summary>
        private SolidColorBrush On = new SolidColorBrush(Color.FromRgb(0, 0, 0));

        #endregion exemple avec solidcolor

        /// <summary>
        /// Parsing ignores case: empty, "null" and "non" turn the switch off, "oui" turns it on,
        /// and any other text goes to Convert.ToBoolean, so "True" or "false" are accepted while
        /// other text throws a FormatException. Example: Result "OUI" gives Toggled1 true, the on
        /// fill and the dot on the right. Fill and margin are always reapplied so the look matches
        /// the parsed state.
        /// </summary>
        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = (QuestionToggleSwitch)d;
            if (string.IsNullOrEmpty(question.Result) || question.Result.ToLower() == "null" || question.Result.ToLower() == "non")
                question.Toggled1 = false;
            else if (question.Result.ToLower() == "oui")
                question.Toggled1 = true;
            else
                question.Toggled1 = Convert.ToBoolean(question.Result);

            if (question.Toggled1)
            {
                question.FillDuSwitch = question.On;
                question.MarginSwitch = question.RightSide;
            }
            else
            {
                question.FillDuSwitch = question.Off;
                question.MarginSwitch = question.LeftSide;
            }
        }

        #region Label

        public const string TexteFontSizePropertyName = "TexteFontSize";
        /// <summary>
        /// The default size is read from the application resources once, when the property is
        /// registered.
        /// </summary>
        public static readonly DependencyProperty TexteFontSizeProperty =
            DependencyProperty.Register(TexteFontSizePropertyName,
                                        typeof(double),
                                        typeof(QuestionToggleSwitch),
                                                     new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));
        public double TexteFontSize
        {
            get { return (double)GetValue(TexteFontSizeProperty); }
            set { SetValue(TexteFontSizeProperty, value); }
        }


        public const string TexteFontFamilyPropertyName = "TexteFontFamily";
        public static readonly DependencyProperty TexteFontFamilyProperty =
            DependencyProperty.Register(TexteFontFamilyPropertyName,
                                        typeof(System.Windows.Media.FontFamily),
                                        typeof(QuestionToggleSwitch),
                                                    new UIPropertyMetadata((FontFamily)Application.Current.Resources["PoliceDemi"]));

        public FontFamily TexteFontFamily
        {
            get { return (FontFamily)GetValue(TexteFontFamilyProperty); }
            set { SetValue(TexteFontFamilyProperty, value); }
        }

        #endregion Label

        public const string OnColorPropertyName = "OnColor";
        public static readonly DependencyProperty OnColorProperty =
            DependencyProperty.Register(OnColorPropertyName,
                                        typeof(Color),
                                        typeof(QuestionToggleSwitch),
                                        new PropertyMetadata(UpdateOnColor));
        public Color OnColor
        {
            get { return (Color)GetValue(OnColorProperty); }
            set { SetValue(OnColorProperty, value); }
        }
        /// <summary>
        /// Rebuilds the on brush from OnColor and repaints only a switch that is on; an off switch
        /// shows the new brush at its next switch to on.
        /// </summary>
        private static void UpdateOnColor(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = (QuestionToggleSwitch)d;
            question.On = new SolidColorBrush(question.OnColor);
            if (question.Toggled1)
            {
                question.FillDuSwitch = question.On;
            }
        }

        public const string OffColorPropertyName = "OffColor";
        public static readonly DependencyProperty OffColorProperty =
            DependencyProperty.Register(OffColorPropertyName,
                                        typeof(Color),
                                        typeof(QuestionToggleSwitch),
                                        new PropertyMetadata(UpdateOffColor));

        public Color OffColor
        {
            get { return (Color)GetValue(OffColorProperty); }
            set { SetValue(OffColorProperty, value); }
        }

        /// <summary>
        /// Bound by the rectangle in the switch template; the code only ever sets it to the On or
        /// Off brush.
        /// </summary>
        public const string FillDuSwitchPropertyName = "FillDuSwitch";
        public static readonly DependencyProperty FillDuSwitchProperty =
            DependencyProperty.Register(FillDuSwitchPropertyName,
                                        typeof(SolidColorBrush),
                                        typeof(QuestionToggleSwitch),
                                        new UIPropertyMetadata(System.Windows.Media.Brushes.Black));

        public SolidColorBrush FillDuSwitch
        {
            get { return (SolidColorBrush)GetValue(FillDuSwitchProperty); }
            set { SetValue(FillDuSwitchProperty, value); }
        }

        /// <summary>
        /// Bound by the dot in the switch template; the code only ever sets it to LeftSide or
        /// RightSide.
        /// </summary>
        public const string MarginSwitchPropertyName = "MarginSwitch";
        public static readonly DependencyProperty MarginSwitchProperty =
            DependencyProperty.Register(MarginSwitchPropertyName,
                                        typeof(Thickness),
                                        typeof(QuestionToggleSwitch),
                                        new UIPropertyMetadata(new Thickness(0)));
        public Thickness MarginSwitch
        {
            get { return (Thickness)GetValue(MarginSwitchProperty); }
            set { SetValue(MarginSwitchProperty, value); }
        }

        /// <summary>
        /// Only replaces the brush; an off switch keeps its current fill until the next toggle or
        /// Result change sets it off again.
        /// </summary>
        private static void UpdateOffColor(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = (QuestionToggleSwitch)d;
            question.Off = new SolidColorBrush(question.OffColor);
        }

        /// <summary>
        /// Plain property with no change notification; setting it directly neither repaints nor
        /// changes Result, so state changes go through SetToggleAndResult or Result.
        /// </summary>
        public bool Toggled1 { get; set; }

        private void Dot_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            SetToggleAndResult();
        }

        private void Back_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            SetToggleAndResult();
        }

        /// <summary>
        /// Toggled1 is set before Result, and the Result callback then parses "oui" or "non" back
        /// to the same state and reapplies the same fill and margin. Example: clicking an off
        /// switch gives the on fill, the dot on the right and Result "oui".
        /// </summary>
        private void SetToggleAndResult()
        {
            if (!Toggled1)
            {
                this.FillDuSwitch = On;
                this.Toggled1 = true;
                this.MarginSwitch = RightSide;
                this.Result = "oui";
            }
            else
            {
                this.FillDuSwitch = Off;
                this.Toggled1 = false;
                this.MarginSwitch = LeftSide;
                this.Result = "non";
            }
        }

        private void QuestionBase_Loaded(object sender, RoutedEventArgs e)
        {
            var question = (QuestionToggleSwitch)sender;
            qts = question;
        }
    }
}
