using GalaSoft.MvvmLight.Messaging;
using System.Windows;
using System.Windows.Media;

namespace TortaTix.Wpf
{
    /// <summary>
    /// Fenêtre principale : affiche la page que NavigationService met dans Content.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "ChangeForegroundMenu", ChangeForegroundMenu);
        }

        /// <summary>
        /// "Menu2In"/"Menu2Out" highlight or reset the Clients entry, "Menu3In"/"Menu3Out" the Études entry.
        /// </summary>
        private void ChangeForegroundMenu(string menu)
        {
            var bouton = menu.StartsWith("Menu2") ? btnMenu2 : btnMenu3;
            if (menu.EndsWith("In"))
                bouton.Foreground = (Brush)FindResource("ColorBrushTorverenBleuVert");
            else
                bouton.ClearValue(ForegroundProperty);
        }
    }
}
