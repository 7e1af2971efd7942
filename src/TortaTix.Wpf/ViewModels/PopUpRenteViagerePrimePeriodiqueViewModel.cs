using Welvovo.Model.Entity;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpRenteViagerePrimePeriodiqueViewModel : RenteViagerePopupsViewwModel
    {
        /// <summary>
        /// Periodic-premium variant: after the base load it sets the same properties as the other
        /// premium popups, each read through ReturnRubriqueValue with its own fixed identifier,
        /// including payments made.
        /// </summary>
        public override void OnLoad()
        {
            base.OnLoad();
            VersementsEffectues = ReturnRubriqueValue(459613);
            
            CapitalAcquis = ReturnRubriqueValue(459614);
            MontantReversion = ReturnRubriqueValue(439787);
            MontantAnnuites15 = ReturnRubriqueValue(439789);
            MontantAnnuites20 = ReturnRubriqueValue(439841);

            MontantsFraisSurCotisations = ReturnRubriqueValue(459615);
            MontantRemuAssureur = ReturnRubriqueValue(459616);
            MontantFraisDeServices = ReturnRubriqueValue(439915);
        }
    }
}
