/*
 * Defines a simulation option shown to the user, with a title, help text, foreground colour, text
 * decoration and default checked state. It is optionally tied to a question. Each study's choice
 * for the option is kept in OptionSimulationEtude rows.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class OptionSimulation
    {
        public enum ETextDecoration
        {
            AUCUN,
            BARRE
        }
        
        public OptionSimulation()
        {
            this.OptionSimulationEtudes = new List<OptionSimulationEtude>();
        }
        public int Id { get; set; }
        public string Titre { get; set; }
        public string Aide { get; set; }
        public string Foreground { get; set; }
        public ETextDecoration TextDecoration { get; set; }
        public bool EstSimulationComplete { get; set; }
        public bool IsCheckedDefault { get; set; }
        public long? IdCodeQuestion { get; set; }

        public virtual Question QuestionNavigation { get; set; }
        public virtual List<OptionSimulationEtude> OptionSimulationEtudes { get; set; }
        
        /// <summary>
        /// Not stored; it holds only what is set at runtime.
        /// </summary>
        [NotMapped] public string IsCheckedResult { get; set; }
    }
}
