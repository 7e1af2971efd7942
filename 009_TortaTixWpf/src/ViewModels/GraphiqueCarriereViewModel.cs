/*
 * Defines a page view model whose behaviour all comes from the generic navigation frame base, with
 * the study entity as its type argument.
 */
using TortaTix.Business.Shared.Services;
using TortaTix.Business.Shared.Repositories;
using TortaTix.Wpf.Views.Navigation;
using Welvovo.Model.Entity.Projet;
using Welvovo.Controls.VNext.Interaction;
using Welvovo.Controls.VNext.RibbonBar;
using Welvovo.Controls.Base.Mvvm;
using CommonServiceLocator;
using TortaTix.Business.Shared.Model.Projet.Panels;
using ToastNotifications.Lifetime;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.ViewModels.NavigationTree;
using System.Linq.Expressions;
using Microsoft.Toolkit.Mvvm.Messaging;
using TortaTix.Model.Entity.Calculations;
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
