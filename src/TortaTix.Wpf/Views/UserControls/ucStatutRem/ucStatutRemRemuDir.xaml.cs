/*
 * "Rémunération du dirigeant" step of the pay-status study (StatutRemRemuDirViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucStatutRemRemuDir : UserControl
    {
        public ucStatutRemRemuDir()
        {
            InitializeComponent();
        }
    }
}
