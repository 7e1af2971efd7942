/*
 * "Maintenance" tab of the settings page (MaintenanceViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucMaintenance : UserControl
    {
        public ucMaintenance()
        {
            InitializeComponent();
        }
    }
}
