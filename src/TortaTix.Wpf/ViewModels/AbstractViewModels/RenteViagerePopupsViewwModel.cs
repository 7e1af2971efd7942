/*
 * Base view model for life-annuity popups, exposing the displayed figures as ready-made strings
 * and a visibility flag. Each setter raises a change notification only when its value really
 * changes. OnLoad takes the rubric dictionary from the annuity view model held by the locator.
 * ReturnRubriqueValue then turns a rubric number into display text by parsing its stored value and
 * rounding it to two decimals. It falls back to "0" when the key is absent, the dictionary is not
 * loaded yet, or anything throws. So OnLoad has to run before any lookup, or every lookup yields
 * "0".
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Extensions;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using System;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    /// <summary>
    /// Overrides of OnLoad that skip the base call leave Rubriques unset, so every
    /// ReturnRubriqueValue call then returns "0".
    /// </summary>
    public abstract class RenteViagerePopupsViewwModel : ViewModelBase
    {
        /// <summary>
        /// Each name constant matches its property's name and is what that setter passes to
        /// RaisePropertyChanged, so renaming a property means renaming its constant too.
        /// </summary>
        public const string VisibilityVersementsPropertyName = "VisibilityVersements";
        private Visibility _visibilityVersements;

        public const string RubriquesPropertyName = "Rubriques";
        /// <summary>
        /// Keyed by rubric number; each Rubrique keeps its value as text in Valeur, which is parsed
        /// on read by ReturnRubriqueValue.
        /// </summary>
        private ObservableDictionary<int, Rubrique> _rubriques; 

        public const string VersementsEffectuesPropertyName = "VersementsEffectues";
        private string _versementsEffectues;

        public const string CapitalAcquisPropertyName = "CapitalAcquis";
        /// <summary>
        /// Figures are stored as display strings, and setters compare them by string equality, so
        /// "1.5" and "1.50" count as different values and both notify.
        /// </summary>
        private string _capitalAcquis;

        public const string MontantReversionPropertyName = "MontantReversion";
        private string _montantReversion;

        public const string MontantAnnuites15PropertyName = "MontantAnnuites15";
        private string _montantAnnuites15;

        public const string MontantAnnuites20PropertyName = "MontantAnnuites20";
        private string _montantAnnuites20;

        public const string MontantsFraisSurCotisationsPropertyName = "MontantsFraisSurCotisations";
        private string _montantsFraisSurCotisations;

        public const string MontantRemuAssureurPropertyName = "MontantRemuAssureur";
        private string _montantRemuAssureur;

        public const string MontantFraisDeServicesPropertyName = "MontantFraisDeServices";
        private string _montantFraisDeServices;

        #region Prorpiétés

        public Visibility VisibilityVersements
        {
            get
            {
                return _visibilityVersements;
            }

            set
            {
                if (_visibilityVersements == value)
                {
                    return;
                }

                _visibilityVersements = value;
                RaisePropertyChanged(VisibilityVersementsPropertyName);
            }
        }

        /// <summary>
        /// The setter compares references, so assigning another dictionary with the same entries
        /// still notifies, while changes made inside the current dictionary never pass through
        /// here.
        /// </summary>
        public ObservableDictionary<int, Rubrique> Rubriques
        {
            get
            {
                return _rubriques;
            }

            set
            {
                if (_rubriques == value)
                {
                    return;
                }

                _rubriques = value;
                RaisePropertyChanged(RubriquesPropertyName);
            }
        }

        public string VersementsEffectues
        {
            get
            {
                return _versementsEffectues;
            }

            set
            {
                if (_versementsEffectues == value)
                {
                    return;
                }

                _versementsEffectues = value;
                RaisePropertyChanged(VersementsEffectuesPropertyName);
            }
        }

        public string CapitalAcquis
        {
            get
            {
                return _capitalAcquis;
            }

            set
            {
                if (_capitalAcquis == value)
                {
                    return;
                }

                _capitalAcquis = value;
                RaisePropertyChanged(CapitalAcquisPropertyName);
            }
        }

        public string MontantReversion
        {
            get
            {
                return _montantReversion;
            }

            set
            {
                if (_montantReversion == value)
                {
                    return;
                }

                _montantReversion = value;
                RaisePropertyChanged(MontantReversionPropertyName);
            }
        }

        public string MontantAnnuites15
        {
            get
            {
                return _montantAnnuites15;
            }

            set
            {
                if (_montantAnnuites15 == value)
                {
                    return;
                }

                _montantAnnuites15 = value;
                RaisePropertyChanged(MontantAnnuites15PropertyName);
            }
        }

        public string MontantAnnuites20
        {
            get
            {
                return _montantAnnuites20;
            }

            set
            {
                if (_montantAnnuites20 == value)
                {
                    return;
                }

                _montantAnnuites20 = value;
                RaisePropertyChanged(MontantAnnuites20PropertyName);
            }
        }

        public string MontantsFraisSurCotisations
        {
            get
            {
                return _montantsFraisSurCotisations;
            }

            set
            {
                if (_montantsFraisSurCotisations == value)
                {
                    return;
                }

                _montantsFraisSurCotisations = value;
                RaisePropertyChanged(MontantsFraisSurCotisationsPropertyName);
            }
        }

        public string MontantRemuAssureur
        {
            get
            {
                return _montantRemuAssureur;
            }

            set
            {
                if (_montantRemuAssureur == value)
                {
                    return;
                }

                _montantRemuAssureur = value;
                RaisePropertyChanged(MontantRemuAssureurPropertyName);
            }
        }

        public string MontantFraisDeServices
        {
            get
            {
                return _montantFraisDeServices;
            }

            set
            {
                if (_montantFraisDeServices == value)
                {
                    return;
                }

                _montantFraisDeServices = value;
                RaisePropertyChanged(MontantFraisDeServicesPropertyName);
            }
        }
        #endregion Prorpiétés

        #region Méthodes
        /// <summary>
        /// Virtual so derived popups can add their own loading; it must run before
        /// ReturnRubriqueValue can find any rubric.
        /// </summary>
        public virtual void OnLoad()
        {
            // If the source dictionary is null, Rubriques becomes null and every lookup falls back
            // to "0".
            Rubriques = ViewModelLocator.RenteViagereVM.Rubriques;
        }

        /// <summary>
        /// Returns the rubric's value as text rounded to two decimals. For example, a Valeur parsed
        /// to 1234.567 gives "1234.57", while a number not in the dictionary gives "0".
        /// </summary>
        public string ReturnRubriqueValue(int numeroRubrique)
        {
            try
            {
                // The null-conditional guard covers a dictionary OnLoad has not filled yet; Any
                // over Keys serves as the containment test before indexing.
                if (Rubriques?.Keys != null && Rubriques.Keys.Any(obj => obj == numeroRubrique))
                {
                    // Math.Round rounds midpoints to even by default, so 0.125 becomes 0.12, not
                    // 0.13.
                    double value = Math.Round(ConversionHelper.ConvertStringToDouble(Rubriques[numeroRubrique].Valeur), 2);
                    // ToString follows the current culture for the decimal separator and drops
                    // trailing zeros, so 12.50 shows as "12.5".
                    return value.ToString();
                }

                return "0";
            }
            catch (Exception ex)
            {
                // Parsing or lookup failures are logged, first with the method name and then with
                // the exception itself. The caller receives "0" instead of an exception.
                LogHelper.MessageInfo("Pb dans la fonction RenteViagerePopupsViewModel.ReturnRubriqueValue(int numeroRubrique)");
                LogHelper.MessageError(ex);
                return "0";
            }
        }
        #endregion Méthodes

    }
}
