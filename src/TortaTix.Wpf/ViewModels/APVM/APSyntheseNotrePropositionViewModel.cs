/*
 * Shows the study's coverage after the proposed contracts. On load it makes the highest-Id
 * hypothesis current, hides the hypothesis button and shows the proposition legend, then runs the
 * shared base loading. Next it briefly points the study at an earlier hypothesis so the synthesis
 * view model can save its chart, and finally makes the proposition current again. The user
 * control's command event opens the rating pop-up.
 */
using System.Linq;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels.APVM;
using TortaTix.Wpf.Views.UserControls.ucAP;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APSyntheseNotrePropositionViewModel : APResultatEtudeBaseViewModel
    {
        public APSyntheseNotrePropositionViewModel(IDataService dataService, IDialogService dialogService, IMoteurHtmlService moteurHtmlService) :
            base(dataService, dialogService, moteurHtmlService)
        {
            ucAPNotrePropositionSynthese.CommandExecuteEvent += UcAPNotrePropositionSynthese_CommandExecuteEvent;
        }

        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APSyntheseNotreProposition"));
            var hypotheseNotreProposition =
                Item.Hypothese != null &&
                Item.Hypothese.Any()
                    ? Item.Hypothese.OrderBy(hyp => hyp.Id).Last()
                    : null;

            if (hypotheseNotreProposition != null &&
                hypotheseNotreProposition.Id != Item.HypotheseEnCours.Id)
            {
                Item.HypotheseEnCours = hypotheseNotreProposition;
            }

            VisisibilityButtonHypothese = System.Windows.Visibility.Collapsed;
            VisibilityNotrePropositionLegende = System.Windows.Visibility.Visible;

            base.NavigateLoaded();

            if (hypotheseNotreProposition != null)
            {
                // FirstOrDefault, in stored order, takes the first hypothesis with a lower Id, or
                // null when the proposition is the only one. For example, Ids 4 and 7 make 4
                // current while the chart is saved, and the line below then puts 7 back.
                Item.HypotheseEnCours = Item.Hypothese.FirstOrDefault(hyp => hyp.Id < hypotheseNotreProposition.Id);
                ViewModelLocator.APSyntheseVM.MethodeSauvegarderGraphique();
            }

            Item.HypotheseEnCours = hypotheseNotreProposition;
        }

        private void UcAPNotrePropositionSynthese_CommandExecuteEvent()
        {
            NotationHelper.OpenPopUpNotation(Item);
        }
    }
}
