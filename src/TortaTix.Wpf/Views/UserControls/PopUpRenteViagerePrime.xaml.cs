/*
 * Contract details of a life annuity (PopUpRenteViagerePrime*ViewModel), shown in the modal window;
 * the view model fills its amounts when the view loads.
 */
using System.Windows;
using System.Windows.Controls;
using TortaTix.Wpf.ViewModels.AbstractViewModels;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class PopUpRenteViagerePrime : UserControl
    {
        public PopUpRenteViagerePrime()
        {
            InitializeComponent();
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            (DataContext as RenteViagerePopupsViewwModel)?.OnLoad();
        }
    }
}
