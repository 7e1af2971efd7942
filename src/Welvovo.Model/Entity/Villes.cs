/*
 * A town with commune name, postal code, department and ViCodeinsee, linked to client addresses.
 * CsvHelper's Ignore leaves only the commune and the postal code read from a CSV record.
 */
using CsvHelper.Configuration.Attributes;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class Villes : DomainObject
    {
        public Villes()
        {
            AdresseClient = new HashSet<AdresseClient>();
        }

        public string ViCommune { get; set; }
        public string ViCodepostal { get; set; }
        [Ignore]
        public string ViDepartement { get; set; }
        [Ignore]

        private long viCodeinsee;
        [Ignore]
        public long ViCodeinsee 
        { 
            get
            { 
                return viCodeinsee;
            }
            set
            {
                if (value != viCodeinsee)
                {
                    viCodeinsee = value;
                    NotifyPropertyChanged("ViCodeinsee");
                }
            }
        }
        [NotMapped]
        [Ignore]
        public string CodePostalWithCommune
        {
            get
            {
                return ViCodepostal + " - " + ViCommune;
            }
        }

        public virtual ICollection<AdresseClient> AdresseClient { get; set; }

        public override List<string> GetPropertyErrors(string propertyName)
        {
            return new List<string>();
        }
    }
}
