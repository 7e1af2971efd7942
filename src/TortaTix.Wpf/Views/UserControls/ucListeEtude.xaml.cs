/*
 * Studies tab of the client record popup; its DataContext (ListeEtudeViewModel) is given by
 * NavigationService.GoFicheClient.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucListeEtude : UserControl
    {
        public ucListeEtude()
        {
            InitializeComponent();
        }
    }
}
