/*
 * Holds the settings of one supplementary pension contract screen: the question codes it is bound
 * to, its display texts, its contract type and its list of contracts. It also holds fixed input
 * rubrics, each a new Rubrique per screen with a set Id and the Saisie type, so two screens never
 * share a rubric object. Only TypeContrat, Title, SubTitle, EstCalculee and ListContrats raise
 * PropertyChanged, and each stays silent when the same value is set again. Every other member is a
 * plain auto-property whose later changes a binding will not see. No method here reads or changes
 * this state; callers fill it in.
 */
using System.Collections.Generic;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ContratSupp;
using GalaSoft.MvvmLight;

namespace TortaTix.Wpf.Model
{
    /// <summary>
    /// Gets RaisePropertyChanged from ObservableObject; with no constructor, every default comes
    /// from the field and property initializers.
    /// </summary>
    public class EcranRegimeSupp : ObservableObject
    {
        public int CodeQuestionEcran { get; set; }
        
        public int CodeQuestionPeriodicite { get; set; }
        
        public int CodeQuestionDateCotisationsVersees { get; set; }
        
        /// <summary>
        /// These text keys default to null, unlike Title and SubTitle, which start as empty
        /// strings.
        /// </summary>
        public string CodeEcran { get; set; }
        
        public string LinkToTypeContratGPS { get; set; }

        /// <summary>
        /// The tuple elements are unnamed, so callers reach them as Item1 to Item4; with no
        /// initializer the list is null until assigned.
        /// </summary>
        public List<(int, int, object, object)> DicoQuestionsParametrees { get; set; }

        /// <summary>
        /// Sets and gets the TypeContrat property.
        /// </summary>
        public const string TypeContratPropertyName = "TypeContrat";

        /// <summary>
        /// Starts at -2 cast to the enum instead of the enum's default, so a first assignment of
        /// the value 0 still passes the guard below and raises PropertyChanged.
        /// </summary>
        private ETypeContrat _typeContrat = (ETypeContrat)(-2);

        
        public ETypeContrat TypeContrat
        {
            get
            {
                return _typeContrat;
            }
            set
            {
                if (_typeContrat == value)
                {
                    return;
                }

                _typeContrat = value;
                RaisePropertyChanged(TypeContratPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the Title property.
        /// </summary>
        public const string TitlePropertyName = "Title";

        /// <summary>
        /// Starts empty rather than null; the guard below compares strings by value, so assigning
        /// an equal string built elsewhere raises nothing.
        /// </summary>
        private string _Title = string.Empty;

        /// <summary>
        /// Sets and gets the Title property.
        /// </summary>
        public string Title
        {
            get
            {
                return _Title;
            }
            set
            {
                if (_Title == value)
                {
                    return;
                }

                _Title = value;
                RaisePropertyChanged(TitlePropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the SubTitle property.
        /// </summary>
        public const string SubTitlePropertyName = "SubTitle";

        private string _SubTitle = string.Empty;

        /// <summary>
        /// Sets and gets the SubTitle property.
        /// </summary>
        public string SubTitle
        {
            get
            {
                return _SubTitle;
            }
            set
            {
                if (_SubTitle == value)
                {
                    return;
                }

                _SubTitle = value;
                RaisePropertyChanged(SubTitlePropertyName);
            }
        }

        /// <summary>
        /// RubCotVersementsRegulier
        /// </summary>
        public Rubrique RubCotVersementsRegulier { get; set; } = new Rubrique() { Id = 481865, TypeRubrique = ETypeRubrique.Saisie };

        /// <summary>
        /// RubCotPeriodiciteVersements
        /// </summary>
        public Rubrique RubCotPeriodiciteVersements { get; set; } = new Rubrique() { Id = 481846, TypeRubrique = ETypeRubrique.Saisie };


        /// <summary>
        /// RubCotDateSouscription
        /// </summary>
        public Rubrique RubCotDateSouscription { get; set; } = new Rubrique() { Id = 481859, TypeRubrique = ETypeRubrique.Saisie };

        /// <summary>
        /// RubCotDateDepartRetraite
        /// </summary>
        public Rubrique RubCotDateDepartRetraite { get; set; } = new Rubrique() { Id = 481858, TypeRubrique = ETypeRubrique.Saisie };

        /// <summary>
        /// RubCotAnneeTauxRendementAnnuel
        /// </summary>
        public Rubrique RubCotAnneeTauxRendementAnnuel { get; set; } = new Rubrique() { Id = 481856, TypeRubrique = ETypeRubrique.Saisie };

        /// <summary>
        /// RubCotTauxRendementAnnuel
        /// </summary>
        public Rubrique RubCotTauxRendementAnnuel { get; set; } = new Rubrique() { Id = 481845, TypeRubrique = ETypeRubrique.Saisie };


        /// <summary>
        /// RubCapitalDureeMontantTermeContrat
        /// </summary>
        public Rubrique RubCapitalDureeMontantTermeContrat { get; set; } = new Rubrique() { Id = 482129, TypeRubrique = ETypeRubrique.Saisie };


        /// <summary>
        /// the description for the screen
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// EstAffichee
        /// </summary>
        public bool EstAffichee { get; set; }

        /// <summary>
        /// Sets and gets the EstCalculee property.
        /// </summary>
        public const string EstCalculeePropertyName = "EstCalculee";

        /// <summary>
        /// Starts false, so the first notification comes only when the flag is set to true.
        /// </summary>
        private bool _EstCalculee = false;

        /// <summary>
        /// Sets and gets the EstCalculee property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool EstCalculee
        {
            get
            {
                return _EstCalculee;
            }
            set
            {
                if (_EstCalculee == value)
                {
                    return;
                }

                _EstCalculee = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(EstCalculeePropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the ListContrats property.
        /// </summary>
        public const string ListContratsPropertyName = "ListContrats";

        /// <summary>
        /// Starts as an empty list rather than null, so callers and bindings can enumerate it
        /// straight away.
        /// </summary>
        private List<ContentItem> _listContrats = new List<ContentItem>();

        /// <summary>
        /// Sets and gets the ListContrats property.
        /// </summary>
        public List<ContentItem> ListContrats
        {
            get
            {
                return _listContrats;
            }

            set
            {
                // Reference comparison: adding or removing items in the current list raises
                // nothing, and a List does not report its own changes, so bindings refresh only
                // when a new list instance is assigned.
                if (_listContrats == value)
                {
                    return;
                }

                _listContrats = value;
                RaisePropertyChanged(ListContratsPropertyName);
            }
        }
        /// <summary>
        /// These question codes are long while the ones above are int; like those, they are plain
        /// auto-properties that stay 0 until the caller assigns them.
        /// </summary>
        public long CodeQuestionDateDebutVersementCotisations { get; set; }
        public long CodeQuestionMontantCotisationMensuelle { get; set; }
        public long CodeQuestionHypotheseTauxRendementNet { get; set; }
        public long CodeQuestionFraisSurCotisations { get; set; }
        public long CodeQuestionFraisServiceDeLaRente { get; set; }
        public long CodeQuestionTauxDeReversion { get; set; }
        public long CodeQuestionPilotageManuelSommeVersements { get; set; }
        public long CodeQuestionPilotageManuelSommePlusValues { get; set; }

        /// <summary>
        /// The codes for amounts already acquired are kept apart from the contribution parameters
        /// above and also default to 0.
        /// </summary>
        public long CodeQuestionMontantCapitalDejaAcquis { get; set; }
        public long CodeQuestionMontantPlusValuesDejaAcquises { get; set; }
    }
}
