/*
 * Detail of the cost to the company (PopupDetailCalculCoutEntrepriseViewModel), which closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupDetailCalculCoutEntreprise : Window
    {
        public ucPopupDetailCalculCoutEntreprise()
        {
            InitializeComponent();
        }
    }
}
