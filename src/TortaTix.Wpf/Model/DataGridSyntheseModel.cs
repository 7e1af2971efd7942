/*
 * Holds one row of a study synthesis grid: its hypothesis, departure date and age, total net
 * amount, liquidation rate, bonus-malus and intermediate report cells.
 */
using TortaTix.Wpf.Model.DataGridSynthese;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Model
{
    public class DataGridSyntheseModel
    {
        public int Id { get; set; }
        public bool IsFirstItem { get; set; }
        public Hypothese CurrentHypothese { get; set; }
        public string DateDepart { get; set; }
        /// <summary>
        /// The cell objects start as fresh instances, so bindings find non-null objects until a
        /// caller replaces them.
        /// </summary>
        public AgeDepartRetraite AgeDepart { get; set; } = new AgeDepartRetraite();
        public MontantTotalNetDroitsRetraite MontantTotalNetRetraite { get; set; } = new MontantTotalNetDroitsRetraite();
        public GridItemWithEyeCommand TauxLiquidation { get; set; } = new GridItemWithEyeCommand();
        public GridItemWithEyeCommand BonusMalus { get; set; } = new GridItemWithEyeCommand();
        public RapportIntermediaireModel RapportIntermediaire { get; set; } = new RapportIntermediaireModel();
    }
}
