/*
 * Simplified decision tree (PopupArbreDeDecisionSimplifieViewModel), which closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupArbreDeDecisionSimplifie : Window
    {
        public ucPopupArbreDeDecisionSimplifie()
        {
            InitializeComponent();
        }
    }
}
