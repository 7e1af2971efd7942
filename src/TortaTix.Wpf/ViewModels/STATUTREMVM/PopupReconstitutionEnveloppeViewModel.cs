/*
 * Stores the IDataService passed to its constructor in a read-only field and exposes no properties
 * or commands of its own.
 */
using DevExpress.Mvvm;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.STATUTREM;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PopupReconstitutionEnveloppeViewModel : ViewModelBase
    {
        private readonly IDataService _dataService;

        public PopupReconstitutionEnveloppeViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }
    }
}
