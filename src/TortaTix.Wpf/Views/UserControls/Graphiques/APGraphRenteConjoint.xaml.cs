/*
 * Hosts one empty Syncfusion chart filling a grid. The constructor only loads the markup, so
 * series and data must reach the chart from outside, by name or through its inherited data
 * context.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;
using Welvovo.Controls.Base.ControlesUtilisateur.Graphiques;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.Graphiques
{
    /// <summary>
    /// Logique d'interaction pour APGraphRenteConjoint.xaml
    /// </summary>
    public partial class APGraphRenteConjoint : UserControl
    {
        public APGraphRenteConjoint()
        {
            InitializeComponent();
        }
    }
}
