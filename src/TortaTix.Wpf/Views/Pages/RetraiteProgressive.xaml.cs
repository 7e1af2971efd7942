/*
 * Code-behind that only loads its XAML, which places an empty Grid inside this PageView page.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour RetraiteProgressive.xaml
    /// </summary>
    public partial class RetraiteProgressive : PageView
    {
        public RetraiteProgressive()
        {
            InitializeComponent();
        }
    }
}
