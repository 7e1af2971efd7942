/*
 * "Incidence sur la retraite" tab of the buyback page (RachatIncidenceRetraiteViewModel); the figures are those of RachatCalculViewModel.
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucRachatIncidenceRetraite : UserControl
    {
        public ucRachatIncidenceRetraite()
        {
            InitializeComponent();
        }
    }
}
