/*
 * "Reconstitution de l'enveloppe" step of the pay-status study (StatutRemReconstitutionEnveloppeViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemReconstitutionEnveloppe : UserControl
    {
        public ucStatutRemReconstitutionEnveloppe()
        {
            InitializeComponent();
        }
    }
}
