/*
 * Single-premium annuity popup: after the base load it hides the payments section and reads
 * acquired capital, reversion, annuity and fee values through ReturnRubriqueValue. Each value has
 * its own fixed identifier, and VersementsEffectues is never set here.
 */
using Welvovo.Model.Entity;
using System.Windows;
using TortaTix.Wpf.ViewModels.AbstractViewModels;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpRenteViagerePrimeUniqueViewModel : RenteViagerePopupsViewwModel
    {

        public override void OnLoad()
        {
            base.OnLoad();
            //VERSEMENTS
            VisibilityVersements = Visibility.Collapsed;
           
            CapitalAcquis = ReturnRubriqueValue(439919);
            MontantReversion = ReturnRubriqueValue(439926);
            MontantAnnuites15 = ReturnRubriqueValue(439927);
            MontantAnnuites20 = ReturnRubriqueValue(439960);

            MontantsFraisSurCotisations = ReturnRubriqueValue(439917);
            MontantRemuAssureur = ReturnRubriqueValue(459617);
            MontantFraisDeServices = ReturnRubriqueValue(439920);
        }
    }
}
