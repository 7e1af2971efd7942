using System.Windows;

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
        }
    }
}
