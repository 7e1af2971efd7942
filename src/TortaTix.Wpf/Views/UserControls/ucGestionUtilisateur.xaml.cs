/*
 * "Gestion des utilisateurs" tab of the settings page (GestionUtilisateurViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucGestionUtilisateur : UserControl
    {
        public ucGestionUtilisateur()
        {
            InitializeComponent();
        }
    }
}
