/*
 * "Statut et forme juridique" step of the pay-status study (StatutRemStatutDirigeantViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemStatutDirigeant : UserControl
    {
        public ucStatutRemStatutDirigeant()
        {
            InitializeComponent();
        }
    }
}
