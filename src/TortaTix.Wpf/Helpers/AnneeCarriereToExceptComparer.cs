/*
 * Lets LINQ Except treat two AnneeCarriere entries as the same career year when both Annee and
 * IdRegime match; the hash code comes from the entry's own GetHashCode.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Helpers
{
    public class AnneeCarriereToExceptComparer : IEqualityComparer<AnneeCarriere>
    {
        /// <summary>
        /// On compare les années et les régimes de deux objets AnneeCarriere pour comparaison dans les Except.
        /// </summary>
        public bool Equals(AnneeCarriere x, AnneeCarriere y)
        {
            return x.Annee == y.Annee && x.IdRegime == y.IdRegime;
        }

        public int GetHashCode(AnneeCarriere obj)
        {
            return obj.GetHashCode();
        }
    }
}
