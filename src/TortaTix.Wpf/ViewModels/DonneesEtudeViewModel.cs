/*
 * Navigation frame view model for the study data screen; its constructor takes a data service and
 * keeps nothing.
 */
using System.Windows;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels {
    public class DonneesEtudeViewModel : NavigationFrameViewModel<Etude> {
        public DonneesEtudeViewModel(IDataService dataService) {      
        }
    }
}
