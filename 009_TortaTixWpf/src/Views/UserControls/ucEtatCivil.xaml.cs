/*
 * Civil-status tab of the client record popup; its DataContext (EtatCivilViewModel) is given by
 * NavigationService.GoFicheClient.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucEtatCivil : UserControl
    {
        public ucEtatCivil()
        {
            InitializeComponent();
        }
    }
}
