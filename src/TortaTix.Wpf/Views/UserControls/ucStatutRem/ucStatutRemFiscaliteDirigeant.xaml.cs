/*
 * "Fiscalité du dirigeant" step of the pay-status study (StatutRemFiscaliteDirigeantViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemFiscaliteDirigeant : UserControl
    {
        public ucStatutRemFiscaliteDirigeant()
        {
            InitializeComponent();
        }
    }
}
