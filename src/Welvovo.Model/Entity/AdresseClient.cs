/*
 * A client address that notifies bindings through DomainObject and maps to CSV through AdressMap.
 * Setting Ville keeps CodeInseeVille and NomVille in step with the chosen city.
 */
using CsvHelper.Configuration.Attributes;
using System;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class AdresseClient : DomainObject, ICloneable
    {
        public const string Champ1PropertyName = "Champ1";

        public AdresseClient()
        {
            // This goes through the Ville setter, so NomVille starts as the new Villes' commune,
            // or an empty string.
            Ville = new Villes();
        }

        public enum ETypeAdresse : short
        {
            Personnelle,
            Professionnelle,
            Siège
        }


        #region proprietes privées
        private string _champ1 = string.Empty;

        [Ignore]
        private Villes ville;
        #endregion

        #region proprietes publiques

        public string Champ1
        {
            get { return _champ1; }
            set
            {
                // PropertyChanged fires only on a real change.
                if (_champ1 != value)
                {
                    _champ1 = value;
                    NotifyPropertyChanged(Champ1PropertyName);
                }
            }
        }

        [NotMapped]
        public string NomVille { get; set; }

	    [Ignore]
	    public long? CodeInseeVille
	    {
		    get;
		    set;
	    }

	    [Ignore]
        [NotMapped]
        public virtual Villes Ville
        {
            get { return ville; }
            set
            {
	            // Compared by reference. Assigning null sets CodeInseeVille to null and NomVille
	            // to an empty string.
	            if (value != ville)
	            {
		            ville = value;
		            CodeInseeVille = value?.ViCodeinsee;
		            NomVille = value?.ViCommune ?? string.Empty;
		            NotifyPropertyChanged(nameof(Ville));
				}
            }
        }
        
        public ETypeAdresse? TypeAdresse { get; set; }

        public long Id { get; set; }

        public int ClientId { get; set; }

        [Ignore]
        public virtual Client Client { get; set; }
        #endregion

        public override System.Collections.Generic.List<string> GetPropertyErrors(string propertyName)
        {
            return new System.Collections.Generic.List<string>();
        }

        /// <summary>
        /// Shallow copy: the clone shares Ville and Client, DomainObject's error dictionaries and
        /// the original's PropertyChanged and ErrorsChanged subscribers.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
