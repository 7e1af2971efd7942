/*
 * Fills the monthly-premium annuity popup with values for the base class's properties. After the
 * base load, each property is read through ReturnRubriqueValue with its own fixed identifier.
 * These include the payments made, the acquired capital and the reversion and annuity amounts, as
 * well as fees and insurer pay.
 */
using Welvovo.Model.Entity;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpRenteViagerePrimeMensuelleViewModel : RenteViagerePopupsViewwModel
    {
        public override void OnLoad()
        {
            base.OnLoad();
            //VERSEMENTS

            VersementsEffectues = ReturnRubriqueValue(439909);
            
            CapitalAcquis = ReturnRubriqueValue(439824);
            MontantReversion = ReturnRubriqueValue(439788);
            MontantAnnuites15 = ReturnRubriqueValue(439807);
            MontantAnnuites20 = ReturnRubriqueValue(439858);

            MontantsFraisSurCotisations = ReturnRubriqueValue(439911);
            MontantRemuAssureur = ReturnRubriqueValue(439914);
            MontantFraisDeServices = ReturnRubriqueValue(439916);
        }
    }
}
