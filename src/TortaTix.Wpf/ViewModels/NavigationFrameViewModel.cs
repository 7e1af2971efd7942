/*
 * Provides the shared state and lifecycle for one step of a multi-step navigation frame, with the
 * step's data held in Item of type T. A frame calls Initialise to set the step's number, labels
 * and read-only mode and to clear its flags, then NavigateLoaded marks the step validated and
 * active once it is shown, and Reset later clears the active and data flags. The move checks
 * CanMoveNext and CanMovePrevious defer to the connection and validity check inherited from
 * NavigationViewModel, while CanMoveTo looks only at EstValidee. Subclasses override the empty
 * virtual hooks to load data, save, and react to read-only changes.
 */
using GalaSoft.MvvmLight;
using System.Threading.Tasks;
using System.Windows;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// T is the type of the step's data object; the class puts no constraint on it, so for a
    /// reference type Item stays null until something assigns it.
    /// </summary>
    public abstract class NavigationFrameViewModel<T> :
        NavigationViewModel
    {
        #region Propriétés

        public const string IsNextVmPropertyName = "IsNextVm";

        private bool _isNextVm;

        public bool IsNextVm
        {
            get => _isNextVm;
            set
            {
                // Each setter here returns early on an unchanged value, so PropertyChanged fires
                // only on a real change and the repeated assignments from Initialise,
                // NavigateLoaded and Reset cause no extra binding updates.
                if (_isNextVm == value) return;
                _isNextVm = value;
                RaisePropertyChanged(IsNextVmPropertyName);
            }
        }

        public const string EstActifPropertyName = "EstActif";

        private bool _estActif;

        public bool EstActif
        {
            // Set true by NavigateLoaded and false by Initialise and Reset, so it is true only
            // between a step being loaded and its next reset or re-initialisation.
            get => _estActif;
            set
            {
                if (_estActif == value) return;
                _estActif = value;
                RaisePropertyChanged(EstActifPropertyName);
            }
        }

        public const string IsLastStepPropertyName = "IsLastStep";

        private bool _isLastStep;

        public bool IsLastStep
        {
            get => _isLastStep;
            set
            {
                if (_isLastStep == value) return;
                _isLastStep = value;
                RaisePropertyChanged(IsLastStepPropertyName);
            }
        }

        public const string ContientDonneesPropertyName = "ContientDonnees";

        private bool _contientDonnees;

        /// <summary>
        /// Est-ce que les étapes courantes contiennent des données,
        /// ce qui empêche un retour en arrière ?
        /// </summary>
        public bool ContientDonnees
        {
            // Initialise and Reset both clear this flag, and nothing in this class ever sets it
            // true, so a subclass must raise it when its step holds data.
            get => _contientDonnees;
            set
            {
                if (_contientDonnees == value) return;
                _contientDonnees = value;
                RaisePropertyChanged(ContientDonneesPropertyName);
            }
        }

        public const string ItemPropertyName = "Item";

        private T _item;

        public T Item
        {
            get => _item;
            set
            {
                // This setter has no equality check, so assigning the same object again still
                // raises PropertyChanged and lets bindings re-read a step object whose contents
                // have changed.
                _item = value;
                RaisePropertyChanged(ItemPropertyName);
            }
        }
        public const string EstValideePropertyName = "EstValidee";

        private bool _estValidee;

        public bool EstValidee
        {
            // Initialise sets this false and NavigateLoaded sets it true, and CanMoveTo returns it
            // directly, so a step that is initialised but never loaded cannot be jumped to; Reset
            // leaves it untouched, so a reset step stays reachable.
            get => _estValidee;
            set
            {
                if (_estValidee == value) return;
                _estValidee = value;
                RaisePropertyChanged(EstValideePropertyName);
            }
        }
        public const string IsReadOnlyPropertyName = "IsReadOnly";

        private bool _isReadOnly;

        public bool IsReadOnly
        {
            get => _isReadOnly;
            set
            {
                // ReadOnlyChanged runs on every assignment, even with the same value, so overrides
                // can reapply their read-only state each time Initialise runs; the IsReadOnly
                // notification is raised only on a real change and comes after the hook.
                if (_isReadOnly == value)
                {
                    ReadOnlyChanged();
                }
                else
                {
                    _isReadOnly = value;
                    ReadOnlyChanged();
                    RaisePropertyChanged(IsReadOnlyPropertyName);
                }
            }
        }

        /// <summary>
        /// Empty hook called from the IsReadOnly setter; an override runs before PropertyChanged is
        /// raised for IsReadOnly.
        /// </summary>
        protected virtual void ReadOnlyChanged()
        {
        }
        protected virtual void UnRegister(NavigationFrameViewModel<T> viewModel)
        {
        }

        public const string StepNamePropertyName = "StepName";
        private string _stepName = string.Empty;

        /// <summary>
        /// L'intitulé de la page, dans les deux boutons aux extrémités basse
        /// de la fenêtre.
        /// </summary>
        public string StepName
        {
            get => _stepName;
            set
            {
                if (_stepName == value) return;
                _stepName = value;
                RaisePropertyChanged(StepNamePropertyName);
            }
        }

        public const string StepNumberPropertyName = "StepNumber";
        /// <summary>
        /// Steps start at 1 until Initialise assigns their number.
        /// </summary>
        private int _stepNumber = 1;

        /// <summary>
        /// Le numéro de la page (pour savoir où on en est).
        /// </summary>
        public int StepNumber
        {
            get => _stepNumber;
            set
            {
                if (_stepNumber == value) return;
                _stepNumber = value;
                RaisePropertyChanged(StepNumberPropertyName);
            }
        }
        public const string StepCornerRadiusPropertyName = "StepCornerRadius";
        /// <summary>
        /// Starts with square corners until Initialise applies the radius it is given; the equality
        /// test compares all four corners.
        /// </summary>
        private CornerRadius _stepCornerRadius = new CornerRadius(0);

        /// <summary>
        /// Le rayon des boutons aux extrémités basse de la fenêtre.
        /// On utilise ça pour avoir un bouton toujours arrondi.
        /// </summary>
        public CornerRadius StepCornerRadius
        {
            get => _stepCornerRadius;
            set
            {
                if (_stepCornerRadius == value) return;
                _stepCornerRadius = value;
                RaisePropertyChanged(StepCornerRadiusPropertyName);
            }
        }

        public const string IsBusyPropertyName = "IsBusy";
        private bool _isBusy;

        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                if (_isBusy == value) return;
                _isBusy = value;
                RaisePropertyChanged(IsBusyPropertyName);
            }
        }

        public const string TextIsBusyPropertyName = "TextIsBusy";
        private string _TextIsBusy = string.Empty;

        public string TextIsBusy
        {
            get => _TextIsBusy;
            set
            {
                if (_TextIsBusy == value) return;
                _TextIsBusy = value;
                RaisePropertyChanged(TextIsBusyPropertyName);
            }
        }

        public const string MovePreviousContentPropertyName = "MovePreviousContent";
        private string _movePreviousContent = string.Empty;

        /// <summary>
        /// Gère le texte du bouton aux extrémités basse de la fenêtre, lors du move previous
        /// (sur la page).
        /// </summary>
        public string MovePreviousContent
        {
            get => _movePreviousContent;
            set
            {
                if (_movePreviousContent == value) return;
                _movePreviousContent = value;
                RaisePropertyChanged(MovePreviousContentPropertyName);
            }
        }

        public const string MoveNextContentPropertyName = "MoveNextContent";
        private string _moveNextContent = string.Empty;

        /// <summary>
        /// Gère le texte du bouton aux extrémités basse de la fenêtre, lors du move next
        /// (sur la page).
        /// </summary>
        public string MoveNextContent
        {
            get => _moveNextContent;
            set
            {
                if (_moveNextContent == value) return;
                _moveNextContent = value;
                RaisePropertyChanged(MoveNextContentPropertyName);
            }
        }

        #endregion

        public virtual void NavigateLoaded()
        {
            // Both flags become true together, so an override that skips the base call leaves
            // CanMoveTo returning false for this step.
            EstValidee = true;
            EstActif = true;
        }
        public virtual void TabClicked()
        {
        }
        public virtual void NavigateNext()
        {
        }

        public virtual void Reset()
        {
            // EstValidee is kept, so the step can still be moved to after a reset.
            EstActif = false;
            ContientDonnees = false;
        }

        public virtual bool CanMoveNext()
        {
            // Both move checks go through CanNavigate, which also shows or hides the
            // connection-error indicator, so evaluating either one refreshes that indicator.
            return CanNavigate();
        }

        public virtual Task<bool> IsValid()
        {
            // By default validation succeeds at once with an already-completed task; overrides can
            // run asynchronous checks instead.
            return Task.FromResult(true);
        }

        public virtual bool CanMovePrevious()
        {
            return CanNavigate();
        }

        public virtual bool CanMoveTo()
        {
            // Ignores the connection and validity checks used by the move buttons; it only asks
            // whether the step has been loaded since it was last initialised.
            return EstValidee;
        }

        /// <summary>
        /// Display values are assigned first and the three flags are cleared last, so a step that
        /// was active or validated before becomes inactive and unvalidated until NavigateLoaded
        /// runs again. IsReadOnly is set second, so a ReadOnlyChanged override sees the new
        /// StepNumber but still the previous names and radius.
        /// </summary>
        public void Initialise(int stepNumber, bool isReadOnly, string stepName, string previousName, string nextName, CornerRadius cornerRadius = default)
        {
            StepNumber = stepNumber;
            IsReadOnly = isReadOnly;
            StepName = stepName;
            StepCornerRadius = cornerRadius;
            MovePreviousContent = previousName;
            MoveNextContent = nextName;

            EstValidee = false;
            EstActif = false;
            ContientDonnees = false;
        }

        /// <summary>
        /// Initialise les données
        /// </summary>
        public virtual void Init(Hypothese selectedHypothese, Etude etude)
        {

        }

        #region Commandes

        /// <summary>
        /// Empty by default; steps that have data to persist override it.
        /// </summary>
        public virtual void ExecuteSaveCommand()
        {

        }

        #endregion
    }
}
