/*
 * "Calcul des cotisations du dirigeant" step of the pay-status study (StatutRemCotisationDirViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemCotisationDir : UserControl
    {
        public ucStatutRemCotisationDir()
        {
            InitializeComponent();
        }
    }
}
