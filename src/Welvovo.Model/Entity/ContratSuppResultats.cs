/*
 * Holds the projected results of one supplementary contract under one hypothesis, identified by
 * IdHypothese and the contract type. Each result lives in a private field behind a property whose
 * setter returns early when the new value equals the current one. Otherwise the setter stores the
 * value and raises a change notification named after the property, so bound views refresh only on
 * real changes. Every result is nullable and can be left unset.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class ContratSuppResultats : DomainObject
    {
        #region Champs privés

        /// <summary>
        /// Backing fields for the notifying properties below; writing a field directly skips the
        /// change event.
        /// </summary>
        private double? _CapitalConstitutif;
        private double? _CapitalConstitutifParAn;
        private double? _RenteViagere;
        private double? _SommeDesVersements;
        private double? _SommeFraisVersementsCotisations;
        private double? _SommeFraisServiceRente;
        private double? _CotVersementRegulier;
        private int? _CotPeriodiciteVersements;
        private DateTime? _CotDateSouscription;
        private DateTime? _CotDateDepartRetraite;
        private int? _CotAnneeTauxRendementAnnuel;
        private double? _CotTauxRendementAnnuel;
        private int? _CapitalDureeMontantTermeContrat;
        #endregion

        #region Constructeur

        public ContratSuppResultats()
        {
        }

        #endregion

        #region Propriétés publiques

        /// <summary>
        /// The database assigns Id on insert, so a new instance holds 0 until it is saved.
        /// </summary>
        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        public int Id { get; set; }

        /// <summary>
        /// A long key to the owning Hypothese, reached through IdHypotheseNavigation.
        /// </summary>
        public long IdHypothese { get; set; }

        /// <summary>
        /// Uses the same ETypeContrat numbers as ContratSupp, so a result can be matched to its
        /// contract's type.
        /// </summary>
        public ContratSupp.ETypeContrat Type { get; set; }

        public double? CapitalConstitutif
        {
            get => _CapitalConstitutif;
            set
            {
                // Nullable comparison: null equals null, so setting null twice raises nothing,
                // while null against 0 counts as a change. Example: setting 1000.0 and then 1000.0
                // again raises a single event.
                if (value == _CapitalConstitutif)
                    return;

                _CapitalConstitutif = value;
                NotifyPropertyChanged(nameof(CapitalConstitutif));
            }
        }

        public double? CapitalConstitutifParAn
        {
            get => _CapitalConstitutifParAn;
            set
            {
                // The comparison on doubles is exact, so a recomputed value that differs only in
                // the last bit still counts as a change and notifies.
                if (value == _CapitalConstitutifParAn)
                    return;

                _CapitalConstitutifParAn = value;
                NotifyPropertyChanged(nameof(CapitalConstitutifParAn));
            }
        }

        public double? RenteViagere
        {
            get => _RenteViagere;
            set
            {
                if (value == _RenteViagere)
                    return;

                _RenteViagere = value;
                NotifyPropertyChanged(nameof(RenteViagere));
            }
        }

        public double? SommeDesVersements
        {
            get => _SommeDesVersements;
            set
            {
                if (value == _SommeDesVersements)
                    return;

                _SommeDesVersements = value;
                NotifyPropertyChanged(nameof(SommeDesVersements));
            }
        }

        public double? SommeFraisVersementsCotisations
        {
            get => _SommeFraisVersementsCotisations;
            set
            {
                if (value == _SommeFraisVersementsCotisations)
                    return;

                _SommeFraisVersementsCotisations = value;
                NotifyPropertyChanged(nameof(SommeFraisVersementsCotisations));
            }
        }

        public double? SommeFraisServiceRente
        {
            get => _SommeFraisServiceRente;
            set
            {
                if (value == _SommeFraisServiceRente)
                    return;

                _SommeFraisServiceRente = value;
                NotifyPropertyChanged(nameof(SommeFraisServiceRente));
            }
        }

        public double? CotVersementRegulier
        {
            get => _CotVersementRegulier;
            set
            {
                if (value == _CotVersementRegulier)
                    return;

                _CotVersementRegulier = value;
                NotifyPropertyChanged(nameof(CotVersementRegulier));
            }
        }

        public int? CotPeriodiciteVersements
        {
            get => _CotPeriodiciteVersements;
            set
            {
                // Integer equality: setting the same count again raises no event.
                if (value == _CotPeriodiciteVersements)
                    return;

                _CotPeriodiciteVersements = value;
                NotifyPropertyChanged(nameof(CotPeriodiciteVersements));
            }
        }

        public DateTime? CotDateSouscription
        {
            get => _CotDateSouscription;
            set
            {
                // DateTime equality compares ticks and ignores Kind, so a date that differs only
                // in Kind is treated as unchanged and raises no event.
                if (value == _CotDateSouscription)
                    return;

                _CotDateSouscription = value;
                NotifyPropertyChanged(nameof(CotDateSouscription));
            }
        }

        public DateTime? CotDateDepartRetraite
        {
            get => _CotDateDepartRetraite;
            set
            {
                // Same rule as the subscription date: same ticks, no notification.
                if (value == _CotDateDepartRetraite)
                    return;

                _CotDateDepartRetraite = value;
                NotifyPropertyChanged(nameof(CotDateDepartRetraite));
            }
        }

        public int? CotAnneeTauxRendementAnnuel
        {
            get => _CotAnneeTauxRendementAnnuel;
            set
            {
                if (value == _CotAnneeTauxRendementAnnuel)
                    return;

                _CotAnneeTauxRendementAnnuel = value;
                NotifyPropertyChanged(nameof(CotAnneeTauxRendementAnnuel));
            }
        }

        public double? CotTauxRendementAnnuel
        {
            get => _CotTauxRendementAnnuel;
            set
            {
                if (value == _CotTauxRendementAnnuel)
                    return;

                _CotTauxRendementAnnuel = value;
                NotifyPropertyChanged(nameof(CotTauxRendementAnnuel));
            }
        }

        public int? CapitalDureeMontantTermeContrat
        {
            get => _CapitalDureeMontantTermeContrat;
            set
            {
                // Same guard as the other integer results; only a different value or a change to
                // or from null notifies.
                if (value == _CapitalDureeMontantTermeContrat)
                    return;

                _CapitalDureeMontantTermeContrat = value;
                NotifyPropertyChanged(nameof(CapitalDureeMontantTermeContrat));
            }
        }

        public virtual Hypothese IdHypotheseNavigation { get; set; }
        #endregion

        #region Public methods
        /// <summary>
        /// Always returns an empty list, so result values never report validation errors.
        /// </summary>
        public override System.Collections.Generic.List<string> GetPropertyErrors(string propertyName)
        {
            return new System.Collections.Generic.List<string>();
        }
        #endregion
    }
}
