/*
 * Models one career year: most setters store a value and raise NotifyPropertyChanged, inherited
 * from DomainObject, only when the value differs. Regime is held in memory and exposed as
 * IdRegime, so code that reads or writes an Id goes through the Regime object. GetPropertyErrors
 * checks the scheme and the income by property name. DuplicateAnneeCarriereSuivante builds the
 * next year from this one and carries over the external error messages gathered by GetErrors.
 * Clone gives a shallow copy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using Newtonsoft.Json;

namespace Welvovo.Model.Entity
{
    public class AnneeCarriere : DomainObject, ICloneable
    {
        /// <summary>
        /// Starts at 0 rather than null, so a new instance passes the "Revenus incomplet" check
        /// until null is assigned.
        /// </summary>
        private double? revenuAnnuel = 0;
        public AnneeCarriere() { }

        public long Id { get; set; }
        public long? IdHypothese { get; set; }
        public int IdClient { get; set; }
        public long IdEtude { get; set; }

        private int annee;
        public int Annee
        {
            get => annee;
            set
            {
                // Equal values return early, so re-assigning the same year raises no notification.
                if (value != annee)
                {
                    annee = value;
                    NotifyPropertyChanged();
                }
            }
        }

        public long? IdRegime
        {
            get { return Regime?.Id; }
            // A null or zero value is ignored, so the regime cannot be cleared here. Otherwise a new
            // Regime with that Id replaces the current one when absent or different, so years that
            // shared the previous instance keep their own regime.
            set { if (value != null && value != 0) { if (Regime == null || Regime.Id != value) Regime = new Regime { Id = (long)value }; } }
        }

        public double? RevenusAnnuel
        {
            get { return revenuAnnuel; }
            set { if (value != revenuAnnuel) { revenuAnnuel = value; NotifyPropertyChanged(); } }
        }
        public double? RevenuRevalorise { get; set; }
        public Monnaies? Monnaie { get; set; }
        public bool PossedePotentiellementTrimestresAssimiles { get; set; }
        public bool? EstTrimestresSaisieManuelle { get; set; }

        private int trimestres;
        public int Trimestres
        {
            get { return trimestres; }
            // Unlike the other setters, this one notifies on every assignment, even when the count
            // is unchanged.
            set { trimestres = value; NotifyPropertyChanged(); }
        }
        /// <summary>
        /// Excluded from the database and from JSON, so it holds only for the object's lifetime in
        /// memory.
        /// </summary>
        [NotMapped]
        [JsonIgnore]
        public bool EstAssietteMinimale { get; set; }
        public DateTime DateDebut { get; set; }
        public DateTime DateFin { get; set; }


        public string Employeur { get; set; }

        private bool estCadre;
        public bool EstCadre
        {
            get { return estCadre; }
            set
            {
                if (value != estCadre)
                {
                    estCadre = value; NotifyPropertyChanged();
                }
            }
        }

        private double pointsArrco;
        public double PointsArrco
        {
            get
            { return pointsArrco; }
            set
            {
                if (value != pointsArrco)
                {
                    pointsArrco = value;
                    // The notification passes the property name, PointsArrco.
                    NotifyPropertyChanged(nameof(PointsArrco));
                }
            }
        }

        private double pointsAgircTB;
        public double PointsAgircTB
        {
            get
            { return pointsAgircTB; }
            set
            {
                if (value != pointsAgircTB)
                {
                    pointsAgircTB = value;
                    NotifyPropertyChanged();
                }
            }
        }

        private double pointsAgircTC;
        public double PointsAgircTC
        {
            get
            { return pointsAgircTC; }
            set
            {
                if (value != pointsAgircTC)
                {
                    pointsAgircTC = value;
                    NotifyPropertyChanged();
                }
            }
        }

        private double pointsAutres;
        public double PointsAutres
        {
            get
            { return pointsAutres; }
            set
            {
                if (value != pointsAutres)
                {
                    pointsAutres = value;
                    NotifyPropertyChanged();
                }
            }
        }

        private double pointsAgircArrco;
        public double PointsAgircArrco
        {
            get
            { return pointsAgircArrco; }
            set
            {
                if (value != pointsAgircArrco)
                {
                    pointsAgircArrco = value;
                    NotifyPropertyChanged();
                }
            }
        }

        /// <summary>
        /// A plain auto-property, so changes to these points raise no notification.
        /// </summary>
        public double PointsIrcantec { get; set; }
        public long? IdRegimeRattachementAutreSituation { get; set; }

        /// <summary>
        /// Neither mapped nor serialized, so its value survives only through in-memory copies such
        /// as DuplicateAnneeCarriereSuivante.
        /// </summary>
        [EnumDataType(typeof(ETypeCarriere))]
        [NotMapped]
        [JsonIgnore]
        public ETypeCarriere TypeCarriere { get; set; }

        [JsonIgnore]
        public virtual Client IdClientNavigation { get; set; }
        [JsonIgnore]
        public virtual Etude IdEtudeNavigation { get; set; }
        [JsonIgnore]
        public virtual Hypothese IdHypotheseNavigation { get; set; }
        [JsonIgnore]
        public virtual Regime IdRegimeNavigation { get; set; }
        [JsonIgnore]
        public virtual Regime IdRegimeRattachementAutreSituationNavigation { get; set; }

        private Regime regime;
        [NotMapped]
        public Regime Regime
        {
            get { return regime; }
            set
            {
                // Compared by reference, so assigning a different Regime instance with the same Id
                // still notifies.
                if (!ReferenceEquals(value, regime))
                {
                    regime = value;
                    NotifyPropertyChanged();
                }
            }
        }
        [NotMapped]
        public double TotalPointsAgirc { get { return PointsAgircTB + PointsAgircTC; } set { this.PointsAgircTB = value - PointsAgircTC; NotifyPropertyChanged(); } }

        private bool est25MeilleureAnneeLura;
        [NotMapped]
        public bool Est25MeilleureAnneeLura {
            get
            { return est25MeilleureAnneeLura; }
            set
            {
                if (value != est25MeilleureAnneeLura)
                {
                    est25MeilleureAnneeLura = value;
                    NotifyPropertyChanged();
                }
            }
        }

        /// <summary>
        /// Only "Regime" with no regime and "RevenusAnnuel" with no value yield a message; any
        /// other name gives an empty list. A null name throws on Equals.
        /// </summary>
        public override List<string> GetPropertyErrors(string propertyName)
        {
            List<string> errors = new List<string>();
            if (propertyName.Equals("Regime") && Regime == null)
            {
                errors.Add("Régime non renseigné");
            }
            else if (propertyName.Equals("RevenusAnnuel"))
            {
                if (!RevenusAnnuel.HasValue)
                {
                    errors.Add("Revenus incomplet");
                }
            }

            return errors;
        }

        /// <summary>
        /// When annee is given, the new year is annee + 1; otherwise it is this object's Annee + 1.
        /// For example, Annee 2020 with null gives 2021, and an argument of 2023 gives 2024. Id,
        /// IdHypothese, the client, study and hypothesis navigations, EstAssietteMinimale and
        /// Est25MeilleureAnneeLura are not copied and keep their defaults. Regime and the regime
        /// navigations are the same references as the source's.
        /// </summary>
        public AnneeCarriere DuplicateAnneeCarriereSuivante(int? annee)
        {
            return new AnneeCarriere
            {
                IdClient = IdClient,
                IdEtude = IdEtude,
                IdRegime = IdRegime,
                Regime = Regime,
                Errors = GetErrors(),
                IdRegimeNavigation = IdRegimeNavigation,
                Annee = (annee.HasValue ? annee.Value + 1 : Annee + 1),
                RevenusAnnuel = RevenusAnnuel,
                Trimestres = Trimestres,
                PointsArrco = PointsArrco,
                PointsAgircTB = PointsAgircTB,
                PointsAgircTC = PointsAgircTC,
                PointsAutres = PointsAutres,
                PointsAgircArrco = PointsAgircArrco,
                PointsIrcantec = PointsIrcantec,
                PossedePotentiellementTrimestresAssimiles = PossedePotentiellementTrimestresAssimiles,
                EstCadre = EstCadre,
                RevenuRevalorise = RevenuRevalorise,
                DateDebut = DateDebut,
                DateFin = DateFin,
                Employeur = Employeur,
                Monnaie = Monnaie,
                EstTrimestresSaisieManuelle = EstTrimestresSaisieManuelle,
                TypeCarriere = TypeCarriere,
                IdRegimeRattachementAutreSituation = IdRegimeRattachementAutreSituation,
                IdRegimeRattachementAutreSituationNavigation = IdRegimeRattachementAutreSituationNavigation
            };
        }

        /// <summary>
        /// Flattens every non-empty entry of ExternalErrors into one list, keeping first-seen order
        /// and dropping repeats. For example, {A: [x, y], B: [x]} gives [x, y].
        /// </summary>
        private List<string> GetErrors()
        {
            List<string> errors = new List<string>();
            foreach (var extError in ExternalErrors.Where(extError => extError.Value.Any()).SelectMany(x => x.Value).ToList())
            {
                if (!errors.Contains(extError))
                    errors.Add(extError);
            }
            return errors;
        }

        /// <summary>
        /// MemberwiseClone copies fields shallowly, so Regime and the navigation properties stay
        /// shared with the source. Callers receive object and must cast.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
