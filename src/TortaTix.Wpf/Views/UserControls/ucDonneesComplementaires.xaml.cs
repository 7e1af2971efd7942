/*
 * "Données complémentaires" step of the retirement study (DonneesComplementairesViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucDonneesComplementaires : UserControl
    {
        public ucDonneesComplementaires()
        {
            InitializeComponent();
        }
    }
}
