/*
 * Navigation view model with no members of its own; all its behaviour comes from
 * NavigationViewModel.
 */
using TortaTix.Wpf.Asserts.MVVMExtension;
using GalaSoft.MvvmLight.Command;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    public class ComparatifHypothesesViewModel : NavigationViewModel
    {
        public ComparatifHypothesesViewModel()
        {
        }
    }
}
