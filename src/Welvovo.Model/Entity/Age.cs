/*
 * Holds an age as a count of years plus a count of months.
 */
namespace Welvovo.Model.Entity
{
    public class Age
    {
        #region Public Properties

        public int Mois { get; set; }

        public int Annee { get; set; }

        #endregion Public Properties
    }
}
