/*
 * Bundles result rows, report tables and an int-keyed reference lookup. GetPropertyErrors returns
 * an empty list, so this class adds no internal errors of its own.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;

namespace Welvovo.Model.STATUTREM
{
    public class ResultatStatutRemComplet : DomainObject
    {
        public List<ResultatStatutRem> ResultatStatutRem
        {
            get; set;
        }
        public List<TableauRapport> TableauRapport
        {
            get; set;
        }
        public Dictionary<int, string> DonneesReference { get; set; }

        public override List<string> GetPropertyErrors(string propertyName)
        {
            return new List<string>();
        }
    }
}
