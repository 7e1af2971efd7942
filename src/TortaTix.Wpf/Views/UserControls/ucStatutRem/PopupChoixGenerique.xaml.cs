/*
 * Two-choice popup of the pay-status study: each choice has an image and a button whose command
 * comes from the DataContext (PopupChoixBrancheViewModel or PopupChoixTypeSimulationViewModel),
 * which closes the popup.
 */
using System.Windows;
using System.Windows.Media;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class PopupChoixGenerique : Window
    {
        /// <summary>
        /// These registrations let the XAML bind the two images and two button labels. They get no
        /// default metadata, so each stays null until a caller or binding sets it.
        /// </summary>
        public static readonly DependencyProperty ImageChoixUnProperty = DependencyProperty.Register(nameof(ImageChoixUn), typeof(ImageSource), typeof(PopupChoixGenerique));
        public static readonly DependencyProperty ImageChoixDeuxProperty = DependencyProperty.Register(nameof(ImageChoixDeux), typeof(ImageSource), typeof(PopupChoixGenerique));
        public static readonly DependencyProperty ButtonChoixUnProperty = DependencyProperty.Register(nameof(ButtonChoixUn), typeof(string), typeof(PopupChoixGenerique));
        public static readonly DependencyProperty ButtonChoixDeuxProperty = DependencyProperty.Register(nameof(ButtonChoixDeux), typeof(string), typeof(PopupChoixGenerique));
        /// <summary>
        /// Both enabled flags default to true, so each button can be clicked unless a caller sets
        /// its flag to false, for example to grey out a choice that does not apply.
        /// </summary>
        public static readonly DependencyProperty IsEnabledButtonChoixUnProperty = DependencyProperty.Register(nameof(IsEnabledButtonChoixUn), typeof(bool), typeof(PopupChoixGenerique), new PropertyMetadata(true));
        public static readonly DependencyProperty IsEnabledButtonChoixDeuxProperty = DependencyProperty.Register(nameof(IsEnabledButtonChoixDeux), typeof(bool), typeof(PopupChoixGenerique), new PropertyMetadata(true));

        public PopupChoixGenerique()
        {
            InitializeComponent();
        }

        /// <summary>
        /// These wrappers only forward to GetValue and SetValue. WPF bindings and XAML set the
        /// dependency property directly and skip these setters, so logic added here would not run
        /// for bound values.
        /// </summary>
        public ImageSource ImageChoixUn { get => (ImageSource)GetValue(ImageChoixUnProperty); set => SetValue(ImageChoixUnProperty, value); }
        public ImageSource ImageChoixDeux { get => (ImageSource)GetValue(ImageChoixDeuxProperty); set => SetValue(ImageChoixDeuxProperty, value); }
        public string ButtonChoixUn { get => (string)GetValue(ButtonChoixUnProperty); set => SetValue(ButtonChoixUnProperty, value); }
        public string ButtonChoixDeux { get => (string)GetValue(ButtonChoixDeuxProperty); set => SetValue(ButtonChoixDeuxProperty, value); }
        public bool IsEnabledButtonChoixUn { get => (bool)GetValue(IsEnabledButtonChoixUnProperty); set => SetValue(IsEnabledButtonChoixUnProperty, value); }
        public bool IsEnabledButtonChoixDeux { get => (bool)GetValue(IsEnabledButtonChoixDeuxProperty); set => SetValue(IsEnabledButtonChoixDeuxProperty, value); }

        /// <summary>Shows the given popup modally.</summary>
        public void AfficherPopup(PopupChoixGenerique popup)
        {
            // This shows the popup passed in, not this instance. ShowDialog blocks until that
            // window closes, and a choice button's command from the DataContext closes it, so the
            // caller resumes after a choice is made.
            popup.ShowDialog();
        }
    }
}
