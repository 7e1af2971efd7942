/*
 * Code-behind for the application-folder panel shown by the admin page; it only loads the XAML
 * layout.
 */
using System.Windows;
using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour DossierApplicationUC.xaml
    /// </summary>
    public partial class DossierApplicationUC : UserControl
    {
        public DossierApplicationUC()
        {
            InitializeComponent();
        }
    }
}
