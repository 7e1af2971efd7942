/*
 * Declares an empty view model with no state or commands of its own.
 */
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;

namespace TortaTix.Wpf.ViewModels
{
    public class PopupLimitationLogicielViewModel : ViewModelBase
    {
    }
}
