/*
 * Code-behind that only loads its XAML: an empty Grid inside a page element named
 * pageDetailFormeJuridique.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour DetailFormeJuridique.xaml
    /// </summary>
    public partial class DetailFormeJuridique : PageView
    {
        public DetailFormeJuridique()
        {
            InitializeComponent();
        }
    }
}
