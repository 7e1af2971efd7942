/*
 * Code-behind that only loads its XAML: two empty text blocks above the empty gridResultats panel.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour SaisieRenteViagere.xaml
    /// </summary>
    public partial class SaisieRenteViagere : PageView
    {
        public SaisieRenteViagere()
        {
            InitializeComponent();
        }
    }
}
