/*
 * Gives the search box a placeholder: tbHint lies behind the transparent tbSearch, and the focus
 * handlers hide or show it.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour Clients.xaml
    /// </summary>
    public partial class Clients : PageView
    {
        public Clients()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Hides the hint whenever the box gains focus, whether or not it already holds text.
        /// </summary>
        private void tbSearch_GotFocus(object sender, RoutedEventArgs e)
        {
            var searchBox = sender as TextBox;

            if (searchBox != null)
            {
                tbHint.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// The hint comes back only for empty text; after typing "abc" and leaving, it stays
        /// hidden.
        /// </summary>
        private void tbSearch_LostFocus(object sender, RoutedEventArgs e)
        {
            var searchBox = sender as TextBox;

            if (searchBox != null && !string.IsNullOrEmpty(searchBox.Text))
            {
                tbHint.Visibility = Visibility.Hidden;
            }

            if (searchBox != null && string.IsNullOrEmpty(searchBox.Text))
            {
                tbHint.Visibility = Visibility.Visible;
            }
        }
    }
}
