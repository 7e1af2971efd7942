/*
 * Defines a page view model whose behaviour all comes from the generic navigation frame base, with
 * the study entity as its type argument.
 */
using CommonServiceLocator;
using ToastNotifications.Lifetime;
using GalaSoft.MvvmLight.Command;
using System.Linq.Expressions;
using CommunityToolkit.Mvvm.Messaging;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// The Etude type argument fixes which entity the inherited frame logic handles.
    /// </summary>
    public class GraphiqueCarriereViewModel : NavigationFrameViewModel<Welvovo.Model.Entity.Etude>
    {      
        /// <summary>
        /// Runs only the base class's parameterless constructor, called implicitly, and adds no
        /// setup.
        /// </summary>
        public GraphiqueCarriereViewModel()
        {
        }
    }
}
