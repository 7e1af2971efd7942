/*
 * Abstract base for domain objects that belong to a client, keeping its career years and giving
 * access to an answer by question code. Derived classes supply GetReponse, and property validation
 * here always reports no errors.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Welvovo.Model.Entity
{
    public abstract class CollectionsReponsesEtAnneeCarrieres : DomainObject
    {
        #region Public Properties

        public int IdClient { get; set; }

        public virtual ObservableCollection<AnneeCarriere> AnneeCarrieres { get; set; }


        #endregion Public Properties

        #region Public Constructors

        protected CollectionsReponsesEtAnneeCarrieres()
        {
            // Starts empty, so additions work on a new instance and observers get change events.
            AnneeCarrieres = new ObservableCollection<AnneeCarriere>();
        }
        #endregion Public Constructors

        #region Public Methods

        public abstract Reponse GetReponse(long codeQuestion);

        public override List<string> GetPropertyErrors(string propertyName)
        {
            return new List<string>();
        }

        #endregion Public Methods

    }
}
