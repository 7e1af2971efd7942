/*
 * Hosts one GraphAuditPrev chart filling a grid. The constructor only loads the markup and sets no
 * data context, so the chart uses whatever its parent provides.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;
using Welvovo.Controls.Base.ControlesUtilisateur.Graphiques;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.Graphiques
{
    /// <summary>
    /// Logique d'interaction pour APGraphIJ.xaml
    /// </summary>
    public partial class APGraphIJ : UserControl
    {
        public APGraphIJ()
        {
            InitializeComponent();
        }
    }
}
