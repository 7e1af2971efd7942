/*
 * Code-behind with no logic; its constructor only loads the XAML, an empty Grid.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour Settings.xaml
    /// </summary>
    public partial class Settings : PageView
    {
        public Settings()
        {
            InitializeComponent();
        }
    }
}
