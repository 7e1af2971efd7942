/*
 * Window defined entirely by its markup; the code-behind only calls InitializeComponent to build
 * it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour PopupChargement.xaml
    /// </summary>
    public partial class PopupChargement : Window
    {
        public PopupChargement()
        {
            InitializeComponent();
        }
    }
}
