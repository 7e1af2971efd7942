/*
 * Stores the outcome computed for one hypothesis: age, pension amount, retirement date,
 * liquidation rate, the modifying user and time, and the rubric lines that detail it. The rubric
 * list starts empty. BonusMalusTxt is NotMapped, so it lives only in memory and is gone once the
 * row is reloaded.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class ResultatHypothese
    {
        public ResultatHypothese()
        {
            Rubrique = new List<Rubrique>();
        }
        public int? Age { get; set; }
        public double? MontantPension { get; set; }
        public DateTime DateDepartRetraite { get; set; }
        public double? TauxLiquidation { get; set; }
        public long? IdHypothese { get; set; }
        public long? Id { get; set; }
        public int? IdUtilisateurModification { get; set; }
        public long? DateModification { get; set; }
        //navigation
        public virtual Hypothese IdHypotheseNavigation { get; set; }
        public virtual User IdUtilisateurModificationNavigation { get; set; }
        public virtual List<Rubrique> Rubrique { get; set; }
        /// <summary>
        /// Permet d'affiler le bonus/malus sous un txt code erreur (Attribut récup lors du calcul)
        /// </summary>
        [NotMapped]
        public string BonusMalusTxt { get; set; }
        public int? AgeMois { get; set; }
    }
}
