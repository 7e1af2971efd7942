/*
 * Provides a date text field that inserts the slashes of a dd/mm/yyyy pattern while the user
 * types, shows a hint while the box is empty, and reveals an error line when the box loses focus
 * holding a badly shaped date. The XAML binds by element name to the appearance, the labels and
 * the typed text, which are all dependency properties. The placeholder and error visibilities are
 * plain properties announced through PropertyChanged. TextChanged keeps the placeholder and the
 * slashes in step with each keystroke, and LostFocus runs IsValidDate to drive the error line.
 */
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour DateInput.xaml
    /// </summary>
    public partial class DateInput : UserControl, INotifyPropertyChanged
    {
        public const string VisibilityErrorPropertyName = "VisibilityError";
        /// <summary>
        /// Starts collapsed, so no error shows until a focus loss finds a malformed value.
        /// </summary>
        private Visibility _visibilityError = Visibility.Collapsed;

        public const string VisibilityPlaceHolderPropertyName = "VisibilityPlaceHolder";
        /// <summary>
        /// Backs VisibilityPlaceHolder and is left at the enum's default, Visibility.Visible, so
        /// the hint shows before anything is typed.
        /// </summary>
        private Visibility _visibilityPlaceHolder;

        /// <summary>
        /// Raised by the two visibility setters. The XAML bindings on VisibilityPlaceHolder and
        /// VisibilityError depend on it because those are not dependency properties.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        #region dependancies properties

        public const string PlaceHolderDateInputPropertyName = "PlaceHolderDateInput";
        public static readonly DependencyProperty PlaceHolderDateInputProperty = DependencyProperty.Register(PlaceHolderDateInputPropertyName, typeof(string), typeof(DateInput), new UIPropertyMetadata(@"ex : 25 / 01 / 1965"));

        public const string LabelErrorPropertyName = "LabelError";
        public static readonly DependencyProperty LabelErrorProperty = DependencyProperty.Register(LabelErrorPropertyName, typeof(string), typeof(DateInput), new UIPropertyMetadata(string.Empty));

        public const string ReponseDateInputPropertyName = "ReponseDateInput";
        /// <summary>
        /// Bound to the text box with UpdateSourceTrigger=PropertyChanged, so it is updated on
        /// every keystroke and also receives the slashes inserted by TextChanged. It stays null
        /// until the user types or a value is bound.
        /// </summary>
        public static readonly DependencyProperty ReponseDateInputProperty = DependencyProperty.Register(ReponseDateInputPropertyName, typeof(string), typeof(DateInput), new UIPropertyMetadata(null));

        public const string LabelDateInputPropertyName = "LabelDateInput";
        public static readonly DependencyProperty LabelDateInputProperty = DependencyProperty.Register(LabelDateInputPropertyName, typeof(string), typeof(DateInput), new UIPropertyMetadata(string.Empty));

        public const string BorderBrushInputPropertyName = "BorderBrushInput";
        public static readonly DependencyProperty BorderBrushInputProperty = DependencyProperty.Register(BorderBrushInputPropertyName, typeof(Brush), typeof(DateInput), new UIPropertyMetadata(Brushes.White));

        public const string BackgroundInputPropertyName = "BackgroundInput";
        public static readonly DependencyProperty BackgroundInputProperty = DependencyProperty.Register(BackgroundInputPropertyName, typeof(Brush), typeof(DateInput), new UIPropertyMetadata(Brushes.White));

        public const string ForegroundInputPropertyName = "ForegroundInput";
        /// <summary>
        /// Used for both the typed text and the placeholder, so the hint has the same colour as the
        /// input.
        /// </summary>
        public static readonly DependencyProperty ForegroundInputProperty = DependencyProperty.Register(ForegroundInputPropertyName, typeof(Brush), typeof(DateInput), new UIPropertyMetadata(Brushes.White));

        public const string ForegroundLabelInputPropertyName = "ForegroundLabelInput";
        public static readonly DependencyProperty ForegroundLabelInputProperty = DependencyProperty.Register(ForegroundLabelInputPropertyName, typeof(Brush), typeof(DateInput), new UIPropertyMetadata(Brushes.White));



        #endregion

        public DateInput()
        {
            InitializeComponent();
        }

        #region get/set 

        public Visibility VisibilityError
        {
            get => _visibilityError;
            set
            {
                // Skipping equal values avoids raising PropertyChanged when repeated focus losses
                // give the same result.
                if (_visibilityError == value)
                {
                    return;
                }

                _visibilityError = value;
                RaisePropertyChanged(VisibilityErrorPropertyName);
            }
        }

        public Visibility VisibilityPlaceHolder
        {
            get => _visibilityPlaceHolder;
            set
            {
                if (_visibilityPlaceHolder == value)
                {
                    return;
                }

                _visibilityPlaceHolder = value;
                RaisePropertyChanged(VisibilityPlaceHolderPropertyName);
            }
        }

        public string PlaceHolderDateInput
        {
            get => (string)GetValue(PlaceHolderDateInputProperty);
            set => SetValue(PlaceHolderDateInputProperty, value);
        }

        public string LabelError
        {
            get => (string)GetValue(LabelErrorProperty);
            set => SetValue(LabelErrorProperty, value);
        }


        public string ReponseDateInput
        {
            get => (string)GetValue(ReponseDateInputProperty);
            set => SetValue(ReponseDateInputProperty, value);

        }

        public string LabelDateInput
        {
            get => (string)GetValue(LabelDateInputProperty);
            set => SetValue(LabelDateInputProperty, value);
        }

        public Brush BorderBrushInput
        {
            get => (Brush)GetValue(BorderBrushInputProperty);
            set => SetValue(BorderBrushInputProperty, value);
        }


        public Brush BackgroundInput
        {
            get => (Brush)GetValue(BackgroundInputProperty);
            set => SetValue(BackgroundInputProperty, value);
        }

        public Brush ForegroundInput
        {
            get => (Brush)GetValue(ForegroundInputProperty);
            set => SetValue(ForegroundInputProperty, value);
        }
        public Brush ForegroundLabelInput
        {
            get => (Brush)GetValue(ForegroundLabelInputProperty);
            set => SetValue(ForegroundLabelInputProperty, value);
        }

        #endregion

        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            var d = sender as TextBox;
            if (d != null)
            {
                // Compares the net length of the last change, and a negative result means the edit
                // removed characters. For example, backspacing '25/' to '25' removes 1 and adds 0,
                // so the slash is not re-added and the user can delete past it.
                var deletingItems = e.Changes.LastOrDefault().AddedLength - e.Changes.LastOrDefault().RemovedLength < 0;

                if (string.IsNullOrEmpty(d.Text))
                {
                    VisibilityPlaceHolder = Visibility.Visible;
                }
                else
                {
                    VisibilityPlaceHolder = Visibility.Hidden;
                }
                // Typing the second digit of the day turns '25' into '25/'. Assigning Text raises
                // TextChanged again, but the length is then 3, so neither branch runs a second
                // time.
                if (d.Text.Length == 2 && !deletingItems)
                {
                    d.Text = d.Text + "/";
                    d.CaretIndex = 4;
                }
                // The month works the same way, so '25/01' becomes '25/01/'. Only the exact
                // lengths 2 and 5 trigger an insertion, so pasted text of any other length is left
                // as it is.
                if (d.Text.Length == 5 && !deletingItems)
                {
                    d.Text = d.Text + "/";
                    d.CaretIndex = 7;
                }
            }
        }

        private void TextBox_LostFocus(object sender, RoutedEventArgs e)
        {

            var d = sender as TextBox;
            if (d != null)
            {
                // Validation runs only here, so the error line keeps its last state while the user
                // types until focus leaves the box.
                if (!IsValidDate(d.Text))
                {
                    VisibilityError = Visibility.Visible;
                }
                else
                {
                    VisibilityError = Visibility.Collapsed;
                }

            }
        }


        /// <summary>
        /// CallerMemberName supplies the property name when the method is called without an
        /// argument. The setters here pass their constant names explicitly.
        /// </summary>
        protected void RaisePropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }


        private bool IsValidDate(string dateString)
        {
            // An empty box counts as valid, so clearing the field hides the error.
            if (string.IsNullOrEmpty(dateString))
            {
                return true;
            }

            var isValid = false;
            // Only the shape is checked: there must be three slash-separated parts of 2, 2 and 4
            // characters. For example, '25/01/1965' passes and '25/1/1965' fails on its middle
            // part. The characters themselves and the day or month ranges are not examined.
            var dateSplitted = dateString.Split('/');
            var isDateLenthCorrect = dateSplitted.Count() == 3;

            isValid = isDateLenthCorrect &&
               dateSplitted[0].Count() == 2 &&
               dateSplitted[1].Count() == 2 &&
               dateSplitted[2].Count() == 4;

            return (isDateLenthCorrect & isValid);
        }
    }
}
