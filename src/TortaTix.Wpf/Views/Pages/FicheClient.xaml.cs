/*
 * Builds the page from its XAML, an empty Grid; it holds no event handlers.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour FicheClient.xaml
    /// </summary>
    public partial class FicheClient : PageView
    {
        public FicheClient()
        {
            InitializeComponent();
        }
    }
}
