/*
 * Tile of the optimisers window: a click runs its Command, then raises the static
 * CommandExecutedEvent, on which OptimiseursViewModel closes the window.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class TuileOptimiseur : UserControl
    {
        public delegate void CommandExecutedDelegate();

        /// <summary>
        /// Static, so a single handler list serves every tile; it fires only after a tile's Command
        /// has actually run.
        /// </summary>
        public static event CommandExecutedDelegate CommandExecutedEvent;

        /// <summary>
        /// Text of the tile; it defaults to an empty string, not null.
        /// </summary>
        public static readonly DependencyProperty LibelleProperty =
            DependencyProperty.Register(nameof(Libelle), typeof(string), typeof(TuileOptimiseur), new PropertyMetadata(string.Empty));

        /// <summary>
        /// Command run on click, always with a null parameter; it is null by default, and then a
        /// click does nothing.
        /// </summary>
        public static readonly DependencyProperty CommandProperty =
            DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(TuileOptimiseur), new PropertyMetadata(null));

        public TuileOptimiseur()
        {
            InitializeComponent();
        }

        public string Libelle
        {
            get => (string)GetValue(LibelleProperty);
            set => SetValue(LibelleProperty, value);
        }

        public ICommand Command
        {
            get => (ICommand)GetValue(CommandProperty);
            set => SetValue(CommandProperty, value);
        }

        private void BoutonTuile_Click(object sender, RoutedEventArgs e)
        {
            // A missing command, or one whose CanExecute(null) is false, ends the click without
            // raising CommandExecutedEvent, so the window stays open.
            if (Command == null || !Command.CanExecute(null))
                return;

            Command.Execute(null);
            CommandExecutedEvent?.Invoke();
        }
    }
}
