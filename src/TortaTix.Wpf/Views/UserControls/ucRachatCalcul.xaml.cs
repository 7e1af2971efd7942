/*
 * "Calculs" tab of the buyback page (RachatCalculViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucRachatCalcul : UserControl
    {
        public ucRachatCalcul()
        {
            InitializeComponent();
        }
    }
}
