/*
 * Code-behind whose constructor only builds the page from its XAML, which holds an empty Grid.
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Pages
{
    /// <summary>
    /// Logique d'interaction pour BilanRetraite.xaml
    /// </summary>
    public partial class BilanRetraite : PageView
    {
        public BilanRetraite()
        {
            InitializeComponent();
        }
    }
}
