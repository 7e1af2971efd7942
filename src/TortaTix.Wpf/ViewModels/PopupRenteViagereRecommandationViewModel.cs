/*
 * Empty view model for the life-annuity recommendation popup; it holds no state.
 */
using GalaSoft.MvvmLight;

namespace TortaTix.Wpf.ViewModels
{
    public class PopupRenteViagereRecommandationViewModel : ViewModelBase
    {
        public PopupRenteViagereRecommandationViewModel()
        {

        }
    }
}
