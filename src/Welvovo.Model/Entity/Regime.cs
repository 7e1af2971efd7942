/*
 * Describes one pension scheme as an Entity Framework entity: acronym and name, optional group,
 * the ids of the data it takes quarters and average salary from, its quarter type, display order,
 * the questionnaire questions tied to it and its career-year collections. Question links, the two
 * Rub fields and career years carry JsonIgnore, so a JSON copy keeps only the scheme's own scalar
 * fields. Instances sort by acronym through CompareTo, while Equals and GetHashCode both read the
 * same full set of fields, navigations included.
 */
using Welvovo.FontWelvovo;
using Welvovo.Model.DocumentModels;
using Newtonsoft.Json;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.Windows;

namespace Welvovo.Model.Entity
{
    public class Regime : IComparable
    {
        /// <summary>
        /// Starts the main career-year collection empty so entries can be added before any load;
        /// the other-situations collection stays null until something assigns it.
        /// </summary>
        public Regime()
        {
            AnneeCarriere = new ObservableCollection<AnneeCarriere>();
        }

        public long Id { get; set; }
        public string Acronyme { get; set; }
        public string Nom { get; set; }
        public EGroupeRegimes? IdGroupeRegimes { get; set; }
        public long? IdDonneeTrimestresEquivalents { get; set; }
        public long? IdDonneeSalaireAnnuelMoyen { get; set; }
        public long? IdDonneeTrimestresValides { get; set; }
        public ETypeTrimestres TypeTrimestresDuRegime { get; set; }
        public int Ordre { get; set; }
        [JsonIgnore]
        public long? QuestionRegLiquide { get; set; }
        [JsonIgnore]
        public virtual Question QuestionRegLiquideNavigation { get; set; }
        [JsonIgnore]
        public long? QuestionRegComplLiquide1 { get; set; }
        [JsonIgnore]
        public virtual Question QuestionRegComplLiquide1Navigation { get; set; }
        [JsonIgnore]
        public long? QuestionRegComplLiquide2 { get; set; }
        [JsonIgnore]
        public virtual Question QuestionRegComplLiquide2Navigation { get; set; }
        [JsonIgnore]
        public long? QuestionMemeEmployeur { get; set; }
        [JsonIgnore]
        public virtual Question QuestionMemeEmployeurNavigation { get; set; }
        [JsonIgnore]
        public long? QuestionAutreEmployeur { get; set; }
        [JsonIgnore]
        public virtual Question QuestionAutreEmployeurNavigation { get; set; }
        [JsonIgnore]
        public int? RubPreconisation { get; set; }
        [JsonIgnore]
        public int? RubLimite { get; set; }
        [JsonIgnore]
        public virtual ICollection<AnneeCarriere> AnneeCarriere { get; set; }
        /// <summary>
        /// This JsonIgnore still applies to the collection below despite the blank line, because an
        /// attribute attaches to the next member.
        /// </summary>
        [JsonIgnore]

        public virtual ICollection<AnneeCarriere> AnneeCarriereAutresSituations { get; set; }

        /// <summary>
        /// Orders schemes by acronym with the string's culture-aware CompareTo. The argument must
        /// be a Regime: another type fails the cast with InvalidCastException, and a null argument
        /// or a null acronym on this side throws NullReferenceException, while a null acronym on
        /// the other side sorts that scheme first.
        /// </summary>
        public int CompareTo(object obj)
        {
            var r = (Regime)obj;
            return Acronyme.CompareTo(r.Acronyme);
        }

        /// <summary>
        /// Two schemes are equal only when every field matches: ids, names and enums through ==,
        /// the five question links through Question's own Equals, and both career collections
        /// through their own Equals. For the ObservableCollection built in the constructor that is
        /// reference identity, so two separately created schemes with identical data compare
        /// unequal unless they share the same collection instances.
        /// </summary>
        public override bool Equals(object obj)
        {
            var regime = obj as Regime;
            return regime != null &&
                   Id == regime.Id &&
                   Acronyme == regime.Acronyme &&
                   Nom == regime.Nom &&
                   IdGroupeRegimes == regime.IdGroupeRegimes &&
                   IdDonneeTrimestresEquivalents == regime.IdDonneeTrimestresEquivalents &&
                   IdDonneeSalaireAnnuelMoyen == regime.IdDonneeSalaireAnnuelMoyen &&
                   IdDonneeTrimestresValides == regime.IdDonneeTrimestresValides &&
                   TypeTrimestresDuRegime == regime.TypeTrimestresDuRegime &&
                   Ordre == regime.Ordre &&
                   QuestionRegLiquide == regime.QuestionRegLiquide &&
                   EqualityComparer<Question>.Default.Equals(QuestionRegLiquideNavigation, regime.QuestionRegLiquideNavigation) &&
                   QuestionRegComplLiquide1 == regime.QuestionRegComplLiquide1 &&
                   EqualityComparer<Question>.Default.Equals(QuestionRegComplLiquide1Navigation, regime.QuestionRegComplLiquide1Navigation) &&
                   QuestionRegComplLiquide2 == regime.QuestionRegComplLiquide2 &&
                   EqualityComparer<Question>.Default.Equals(QuestionRegComplLiquide2Navigation, regime.QuestionRegComplLiquide2Navigation) &&
                   QuestionMemeEmployeur == regime.QuestionMemeEmployeur &&
                   EqualityComparer<Question>.Default.Equals(QuestionMemeEmployeurNavigation, regime.QuestionMemeEmployeurNavigation) &&
                   QuestionAutreEmployeur == regime.QuestionAutreEmployeur &&
                   EqualityComparer<Question>.Default.Equals(QuestionAutreEmployeurNavigation, regime.QuestionAutreEmployeurNavigation) &&
                   RubPreconisation == regime.RubPreconisation &&
                   RubLimite == regime.RubLimite &&
                   EqualityComparer<ICollection<AnneeCarriere>>.Default.Equals(AnneeCarriere, regime.AnneeCarriere) &&
                   EqualityComparer<ICollection<AnneeCarriere>>.Default.Equals(AnneeCarriereAutresSituations, regime.AnneeCarriereAutresSituations);
        }

        /// <summary>
        /// Feeds exactly the fields Equals compares into a HashCode, so equal schemes hash alike.
        /// Every field is settable, so changing one while the scheme sits in a hash set or serves
        /// as a dictionary key leaves it filed under its old hash.
        /// </summary>
        public override int GetHashCode()
        {
            var hash = new HashCode();
            hash.Add(Id);
            hash.Add(Acronyme);
            hash.Add(Nom);
            hash.Add(IdGroupeRegimes);
            hash.Add(IdDonneeTrimestresEquivalents);
            hash.Add(IdDonneeSalaireAnnuelMoyen);
            hash.Add(IdDonneeTrimestresValides);
            hash.Add(TypeTrimestresDuRegime);
            hash.Add(Ordre);
            hash.Add(QuestionRegLiquide);
            hash.Add(QuestionRegLiquideNavigation);
            hash.Add(QuestionRegComplLiquide1);
            hash.Add(QuestionRegComplLiquide1Navigation);
            hash.Add(QuestionRegComplLiquide2);
            hash.Add(QuestionRegComplLiquide2Navigation);
            hash.Add(QuestionMemeEmployeur);
            hash.Add(QuestionMemeEmployeurNavigation);
            hash.Add(QuestionAutreEmployeur);
            hash.Add(QuestionAutreEmployeurNavigation);
            hash.Add(RubPreconisation);
            hash.Add(RubLimite);
            hash.Add(AnneeCarriere);
            hash.Add(AnneeCarriereAutresSituations);
            return hash.ToHashCode();
        }
    }
}
