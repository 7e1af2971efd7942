/*
 * Join row between an OptionSimulation and an Etude that records the study's checked state for
 * that option as an int.
 */
namespace Welvovo.Model.Entity
{
    public class OptionSimulationEtude
    {
        public int IdOptionSimulation { get; set; }
        public virtual OptionSimulation OptionSimulation { get; set; }

        public long IdEtude { get; set; }
        public virtual Etude Etude { get; set; }
        public int IsChecked { get; set; }
    }
}
