/*
 * Hosts a horizontally scrolling strip whose colour comes from the CheminDeFerColor brush and
 * turns mouse-wheel motion into sideways scrolling.
 */
namespace Welvovo.Controls.Main
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Media;

    /// <summary>
    /// Logique d'interaction pour CheminDeFer.xaml
    /// </summary>
    public partial class CheminDeFer : UserControl
    {
        public const string CheminDeFerColorPropertyName = "CheminDeFerColor";

        /// <summary>
        /// The default black brush is created once at registration and shared by every instance
        /// that does not set its own.
        /// </summary>
        public static readonly DependencyProperty CheminDeFerColorProperty = DependencyProperty.Register(
            CheminDeFerColorPropertyName,
            typeof(Brush),
            typeof(CheminDeFer),
            new UIPropertyMetadata(new SolidColorBrush(Colors.Black)));

        public CheminDeFer()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Each wheel event moves exactly one line, whatever the size of Delta: positive Delta
        /// moves left, while zero or negative Delta moves right.
        /// </summary>
        private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            var scrollViewer = sender as ScrollViewer;

            if (scrollViewer == null)
            {
                return;
            }

            if (e.Delta > 0)
            {
                scrollViewer.LineLeft();
            }
            else
            {
                scrollViewer.LineRight();
            }

            // Marking the event handled stops the ScrollViewer from also applying its own vertical
            // wheel scrolling.
            e.Handled = true;
        }

        public Brush CheminDeFerColor
        {
            get => (Brush)this.GetValue(CheminDeFerColorProperty);
            set => this.SetValue(CheminDeFerColorProperty, value);
        }
    }
}
