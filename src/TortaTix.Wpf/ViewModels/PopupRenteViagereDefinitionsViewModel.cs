/*
 * Empty view model for the life-annuity definitions popup; it holds no state.
 */
using GalaSoft.MvvmLight;

namespace TortaTix.Wpf.ViewModels
{
    public class PopupRenteViagereDefinitionsViewModel : ViewModelBase
    {
        public PopupRenteViagereDefinitionsViewModel()
        {

        }
    }
}
