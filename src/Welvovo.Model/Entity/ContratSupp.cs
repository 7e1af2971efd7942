/*
 * Describes one supplementary pension contract: its name, contract type, provider name and the
 * inputs used to project it, such as net return rate, capital-to-annuity conversion rate,
 * guaranteed annuities, spouse reversion, fees and exit type. Only Nom raises a change
 * notification; the other properties are plain auto-properties. The database generates Id.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class ContratSupp : DomainObject
    {
        #region Champs privés

        /// <summary>
        /// Starts as an empty string, so Nom is not null on a new contract.
        /// </summary>
        private string nom = string.Empty;

        #endregion

        #region Constructeur

        public ContratSupp()
        {
        }

        #endregion

        #region Propriétés publiques

        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        public int Id { get; set; }

        public string Nom
        {
            get => nom;
            set
            {
                // Setting the same name again raises no PropertyChanged event.
                if (value == nom)
                    return;

                nom = value;
                NotifyPropertyChanged(nameof(Nom));
            }
        }

        public ETypeContrat Type { get; set; }

        public string NomOrganisme { get; set; }

        public double? HypotheseTauxRendementNet { get; set; }

        public double? TauxConversionCapitalRente { get; set; }

        public int? AnnuitesGaranties { get; set; }

        public double? ReversionConjoint { get; set; }

        public double? FraisVersementsCotisations { get; set; }

        public ETypeSortie? TypeSortie { get; set; }

        public int? AnneesEnSortieCapital { get; set; }

        #endregion

        #region Public methods
        /// <summary>
        /// Always returns an empty list, so no property of a contract is ever reported as invalid.
        /// </summary>
        public override System.Collections.Generic.List<string> GetPropertyErrors(string propertyName)
        {
            return new System.Collections.Generic.List<string>();
        }
        #endregion

        #region Enumérés

        /// <summary>
        /// The values are explicit and have gaps, so stored integers depend on these exact numbers;
        /// a new member must not renumber the existing ones.
        /// </summary>
        public enum ETypeContrat
        {
            AUCUN = -2,
            BRCE_REGIME_SUPP = -1,
            BRCE_CONTRATS_SUPP = 0,
            PER_IN_163 = 1,
            PERP = 2,
            PER_IN_154 = 3,
            MADELIN_154 = 7,
            MADELIN_AGRICOLE = 8,
            PEE = 9,
            PERECO = 10,
            PERCO = 11,
            PERO = 12,
            ARTICLE_83 = 13,
            RVC = 24,
            PER_IN_154_OA = 25,
        }

        /// <summary>
        /// AUCUNE is 0, the default value of the enum, when no exit type has been chosen.
        /// </summary>
        public enum ETypeSortie
        {
            AUCUNE = 0,
            RENTE = 1,
            CAPITAL = 2,
        }

        #endregion
    }
}
