using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Panneau d'administration générale (licence, personnalisation des rapports) de la page d'administration.
    /// </summary>
    public partial class AdminGeneralUc : UserControl
    {
        public AdminGeneralUc()
        {
            InitializeComponent();
        }
    }
}
