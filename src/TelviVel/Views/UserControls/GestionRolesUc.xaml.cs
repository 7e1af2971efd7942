/*
 * Loads the markup of an empty roles panel and adds no behaviour.
 */
using System.Windows;
using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    public partial class GestionRolesUc : UserControl
    {
        public GestionRolesUc()
        {
            this.InitializeComponent();
        }
    }
}
