/*
 * Pension outlook of the compared situations (PopupMeteoPrestationsRetraiteViewModel), which closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupMeteoPrestationsRetraite : Window
    {
        public ucPopupMeteoPrestationsRetraite()
        {
            InitializeComponent();
        }
    }
}
