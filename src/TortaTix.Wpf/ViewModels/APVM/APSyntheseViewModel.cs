/*
 * Shows the client's current coverage, the first of the audit's result screens. On load it makes
 * the lowest-Id hypothesis current. When a second, proposition hypothesis exists, it removes that
 * hypothesis from storage and from the study, together with every study-type response, so
 * returning here restarts the proposition. It then switches the shared screen to current-coverage
 * mode and hands over to the base loading. The user control's command event opens the rating
 * pop-up unless the proposition button flag is set.
 */
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels.APVM;
using TortaTix.Wpf.Views.UserControls.ucAP;
using Welvovo.Model.Entity;
using Welvovo.Windows8AppUtils;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APSyntheseViewModel : APResultatEtudeBaseViewModel
    {
        #region Variables

        private readonly IDataService DataService;

        #endregion

        #region Propriétés

        #region IsClickedButtonNotreProposition-Quand le bouton de notreProposition est cliqué alors ce dernier est à true

        /// <summary>
        /// The <see cref="IsClickedButtonNotreProposition" /> property's name.
        /// </summary>
        public const string IsClickedButtonNotrePropositionPropertyName = "IsClickedButtonNotreProposition";

        /// <summary>
        /// Stays false unless it is set from outside; while it is true, the control's command event
        /// does not open the rating pop-up.
        /// </summary>
        private bool _isClickedButtonNotreProposition = false;

        /// <summary>
        /// Sets and gets the IsClickedButtonNotreProposition property.
        /// </summary>
        public bool IsClickedButtonNotreProposition
        {
            get
            {
                return _isClickedButtonNotreProposition;
            }

            set
            {
                if (_isClickedButtonNotreProposition == value)
                {
                    return;
                }

                _isClickedButtonNotreProposition = value;
                RaisePropertyChanged(IsClickedButtonNotrePropositionPropertyName);
            }
        }

        #endregion
        #endregion

        #region Constructeurs

        public APSyntheseViewModel(IDataService dataService, IDialogService dialogService, IMoteurHtmlService moteurHtmlService)
            : base(dataService, dialogService, moteurHtmlService)
        {
            DataService = dataService;
            ucAPSynthese.CommandExecuteEvent += ucAPSynthese_CommandExecuteEvent;
        }

        #endregion

        #region Événements

        

        private void ucAPSynthese_CommandExecuteEvent()
        {
            if(!IsClickedButtonNotreProposition)
            NotationHelper.OpenPopUpNotation(Item);
        }
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APSynthese"));

            if (Item.Hypothese != null && Item.Hypothese.Any())
            {
                Item.HypotheseEnCours = Item.Hypothese.OrderBy(hyp => hyp.Id).First();
                // Only exactly two hypotheses trigger the cleanup; with one, or with three or
                // more, nothing is deleted. For example, Ids 4 and 7 leave 4 current and delete 7.
                if (Item.Hypothese.Count == 2)
                {
                    Hypothese derniereHypoEnCours = Item.Hypothese.OrderBy(hyp => hyp.Id).LastOrDefault();

                    if (derniereHypoEnCours != null)
                    {
                        // The hypothesis is removed from storage first and then from the in-memory
                        // list, so the two stay in step.
                        DataService.SupprimerHypotheseInTransaction(derniereHypoEnCours);
                        Item.Hypothese.Remove(derniereHypoEnCours);
                    }

                    // on supprime les réponses notre proposition dans tous les cas
                    IEnumerable <Reponse> listeReponseNotrePropotion = Item.Reponses.Where(rep => rep.TypeReponse == ETypeReponse.Etude);
                    // The Where filter is lazy and is evaluated here against the old collection. A
                    // new collection then replaces the old one instead of items being removed in
                    // place.
                    Item.Reponses = new System.Collections.ObjectModel.ObservableCollection<Reponse>(Item.Reponses.Except(listeReponseNotrePropotion));
                }
            }

            VisisibilityButtonHypothese = System.Windows.Visibility.Visible;
            VisibilityNotrePropositionLegende = System.Windows.Visibility.Collapsed;
            base.NavigateLoaded();
        }

        #endregion
    }
}
