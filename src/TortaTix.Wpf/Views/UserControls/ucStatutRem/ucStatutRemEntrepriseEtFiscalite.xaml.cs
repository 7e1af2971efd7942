/*
 * "Entreprise et fiscalité" step of the pay-status study (StatutRemEntrepriseEtFiscaliteViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemEntrepriseEtFiscalite : UserControl
    {
        public ucStatutRemEntrepriseEtFiscalite()
        {
            InitializeComponent();
        }
    }
}
