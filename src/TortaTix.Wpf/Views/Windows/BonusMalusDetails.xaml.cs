/*
 * Detail of the Agirc-Arrco bonus/penalty (PopUpDetailBonusMalusViewModel).
 */
using System.Windows;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class BonusMalusDetails : Window
    {
        public BonusMalusDetails()
        {
            InitializeComponent();
        }
    }
}
