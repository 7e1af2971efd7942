/*
 * One labelled result value attached to a hypothesis result, with a Valeur that notifies bound
 * views and a stored int Type that mirrors the unmapped TypeRubrique enum.
 */
using Welvovo.FontWelvovo;
using Welvovo.Model.DocumentModels;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class Rubrique : DomainObject
    {
        public int Id { get; set; }
        public long? IdResultatHypothese { get; set; }
        public string CodeRubriqueWelvovo { get; set; }

        private string valeur;
        /// <summary>
        /// Raises change notification on every set, even when the value is unchanged.
        /// </summary>
        public string Valeur
        {
            get { return valeur; }
            set { valeur = value; NotifyPropertyChanged("Valeur"); }
        }

        public string Libelle { get; set; }
        public string Commentaire { get; set; }

        [EnumDataType(typeof(ETypeRubrique))]
        [NotMapped]
        public ETypeRubrique? TypeRubrique { get; set; }
        [EnumDataType(typeof(ETypeResultat))]
        public ETypeResultat? TypeResultat { get; set; }

        /// <summary>
        /// Converts through short in both directions; a null TypeRubrique reads as null, and
        /// assigning null here clears TypeRubrique.
        /// </summary>
        public int? Type
        {
            get { return TypeRubrique.HasValue ? (int?)(int)(short)TypeRubrique.Value : null; }
            set { TypeRubrique = value.HasValue ? (ETypeRubrique?)(ETypeRubrique)(short)value.Value : null; }
        }

        [JsonIgnore]
        public virtual ResultatHypothese IdResultatHypotheseNavigation { get; set; }

        public override List<string> GetPropertyErrors(string propertyName)
        {
            return new List<string>();
        }
    }
}
