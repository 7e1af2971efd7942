/*
 * Drives an ordered wizard of step frames that all share one Item of type T. A derived class
 * registers frames in order; each gets a 1-based StepNumber and an empty custom-action list keyed
 * by its runtime type, so each frame type can be registered only once. OnNavigateTo copies Item
 * into every frame and opens the start step. The move commands then validate the current frame,
 * switch frames and call RefreshViewModels. That marks lower steps as validated, the current one
 * as active and the following one as next. OnNavigateFrom clears frames, actions and counters, so
 * frames must be registered again before the next OnNavigateTo, and CanNavigate asks for
 * confirmation when leaving anywhere but the last registered step.
 */
using TortaTix.Wpf.Asserts.MVVMExtension;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Represents chemin de fer view model.
    /// </summary>
    /// <typeparam name="T">Entity parameter</typeparam>
    public abstract class CheminDeFerViewModel<T> : NavigationViewModel
    {
        #region Properties MVVM
        /// <summary>
        /// The <see cref="VisibilityButtonZoomRis" /> property's name.
        /// </summary>
        public const string VisibilityButtonZoomRisPropertyName = "VisibilityButtonZoomRis";

        /// <summary>
        /// The <see cref="VisibilityLibelleTuileVNext" /> property's name.
        /// </summary>
        public const string VisibilityLibelleTuileVNextPropertyName = "VisibilityLibelleTuileVNext";
        /// <summary>
        /// Backing field of the VisibilityLibelleTuileVNext property.
        /// </summary>
        private Visibility _visibilityLibelleTuileVNext;

        /// <summary>
        /// The <see cref="ViewModelList" /> property's name.
        /// </summary>
        public const string ViewModelListPropertyName = "ViewModelList";

        /// <summary>
        /// The <see cref="CurrentContent" /> property's name.
        /// </summary>
        public const string CurrentContentPropertyName = "CurrentContent";

        /// <summary>
        /// Sets and gets the NavigationContent property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private NavigationFrameViewModel<T> _currentContent;

        /// <summary>
        /// The <see cref="CustomsActions" /> property's name.
        /// </summary>
        public const string CustomsActionsPropertyName = "CustomsActions";

        /// <summary>
        /// The <see cref="Item" /> property's name.
        /// </summary>
        public const string ItemPropertyName = "Item";
        /// <summary>
        /// Sets and gets the Item property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        private T _item;

        /// <summary>
        /// Gets a <see cref="NavigationService"/>
        /// </summary>
        public NavigationService Service { get; } 
        #endregion

        #region Visibility
        /// <summary>
        /// Visible only while the current frame is a CarriereViewModel; the CurrentContent getter
        /// recomputes it on every read, and the setter raises a change only when the value really
        /// differs.
        /// </summary>
        public Visibility VisibilityButtonZoomRis
        {
            get
            {
                return _visibilityButtonZoomRis;
            }

            set
            {
                if (_visibilityButtonZoomRis == value)
                    return;

                _visibilityButtonZoomRis = value;
                RaisePropertyChanged(VisibilityButtonZoomRisPropertyName);
            }
        }

        /// <summary>
        /// Plain notifying property; nothing in this class assigns it, so it keeps the enum
        /// default, Visible, unless a derived class or a binding changes it.
        /// </summary>
        public Visibility VisibilityLibelleTuileVNext
        {
            get
            {
                return _visibilityLibelleTuileVNext;
            }

            set
            {
                if (_visibilityLibelleTuileVNext == value)
                    return;

                _visibilityLibelleTuileVNext = value;
                RaisePropertyChanged(VisibilityLibelleTuileVNextPropertyName);
            }
        }
        #endregion

        /// <summary>
        /// Gets a <see cref="IDialogService"/> from <see cref="MvvmDialogs"/>
        /// </summary>
        private readonly IDialogService _dialogService;

        /// <summary>
        /// Gets a <see cref="Dictionary{TKey,TValue}"/> based on (<see cref="Type"/>,<see cref="List{T}"/>)
        /// </summary>
        private readonly Dictionary<Type, List<NamedRelayCommand>> _navigationCustomActions = new Dictionary<Type, List<NamedRelayCommand>>();

        /// <summary>
        /// Get or set the index of the current register viewModel
        /// </summary>
        private int currentIndexRegister;

        /// <summary>
        /// Get or set the index of the start viewModel
        /// </summary>
        private int startIndex = 1;

        /// <summary>
        /// Starts collapsed so the zoom button stays hidden until the CurrentContent getter first
        /// sees a CarriereViewModel.
        /// </summary>
        private Visibility _visibilityButtonZoomRis = Visibility.Collapsed;

        /// <summary>
        /// The <see cref="ViewModelList" />.
        /// </summary>
        private ObservableCollection<NavigationFrameViewModel<T>> _viewModelList = new ObservableCollection<NavigationFrameViewModel<T>>();



        /// <summary>
        /// Get or set the Index of the current view model
        /// </summary>
        public int OldCurrentContent = -1;

        /// <summary>
        /// Get or set a collection of custom action 
        /// </summary>
        private List<NamedRelayCommand> _customsActions = new List<NamedRelayCommand>();

        /// <summary>
        /// Initializes a new instance of the <see cref="CheminDeFerViewModel{T}"/> class.
        /// </summary>
        /// <param name="dialogService">The dialog service.</param>
        protected CheminDeFerViewModel(IDialogService dialogService)
        {
            _dialogService = dialogService;
            // The same singleton is later read as NavigationService.Instance, whose ErrorMsg
            // MoveNextCommandImpl checks for a failed connection and OnNavigateTo clears.
            Service = NavigationService.Instance;
        }

        /// <summary>
        /// Registers the view model
        /// </summary>
        /// <param name="viewModel">View model container</param>
        /// <param name="isReadOnly">Flag for readonly</param>
        /// <param name="stepName">Name of the step</param>
        /// <param name="previousName"></param>
        /// <param name="nextName"></param>
        protected void RegisterViewModel(NavigationFrameViewModel<T> viewModel, bool isReadOnly, string stepName,
            string previousName = null, string nextName = null)
        {
            try
            {
                // Item is handed over before the duplicate check, so a frame whose type is already
                // registered still receives the current Item even though it is not added.
                viewModel.Item = Item;

                // The runtime type is the key: a second frame of the same type is ignored, and the
                // CurrentContent setter uses this key to find the frame's custom actions.
                if (!_navigationCustomActions.ContainsKey(viewModel.GetType()))
                {
                    _navigationCustomActions.Add(viewModel.GetType(), new List<NamedRelayCommand>());
                    // Step numbers follow registration order starting at 1: the first frame gets
                    // 1, the third gets 3. CanNavigate later compares the current step with this
                    // counter.
                    currentIndexRegister++;
                    viewModel.Initialise(currentIndexRegister, isReadOnly, stepName, previousName, nextName);
                    ViewModelList.Add(viewModel);
                }
            }
            catch (Exception ex)
            {
                // Any failure is logged and tracked but not rethrown, so the caller cannot tell
                // whether the frame was added.
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }


        /// <summary>
        /// Registers the view model
        /// </summary>
        /// <param name="viewModel">View model container</param>
        /// <param name="isReadOnly">Flag for readonly</param>
        /// <param name="stepName">Name of the step</param>
        /// <param name="previousName"></param>
        /// <param name="nextName"></param>
        /// <param name="indexToInsert">index auquel l'insertion sera faite</param>
        protected void RegisterViewModelAt(NavigationFrameViewModel<T> viewModel, bool isReadOnly, string stepName,
            string previousName, string nextName, int indexToInsert)
        {
            try
            {
                viewModel.Item = Item;

                if (!_navigationCustomActions.ContainsKey(viewModel.GetType()))
                {
                    _navigationCustomActions.Add(viewModel.GetType(), new List<NamedRelayCommand>());
                    // The new frame takes the number after that of the frame just before the
                    // insertion point. indexToInsert must therefore be between 1 and Count. The
                    // counter is incremented, since the list now holds one more step.
                    currentIndexRegister++;
                    viewModel.Initialise(ViewModelList[indexToInsert - 1].StepNumber + 1, isReadOnly, stepName, previousName, nextName);

                    ViewModelList.Insert(indexToInsert, viewModel);

                    // Every frame after the insertion point moves up by one so numbers stay
                    // consecutive. For example, steps 1,2,3 with insertion at index 2 give 1,2,
                    // the new 3, then the old third frame as 4.
                    for (int i = indexToInsert + 1; i < ViewModelList.Count; i++)
                    {
                        ViewModelList[i].StepNumber += 1;
                    }

                    // A new collection instance is needed because the ViewModelList setter only
                    // raises PropertyChanged on a different reference; bindings then re-read the
                    // list with its renumbered steps.
                    var observableCollection = new ObservableCollection<NavigationFrameViewModel<T>>(ViewModelList);
                    ViewModelList = observableCollection;
                }


            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Procedure d'index de ViewModel par rapport à une ViewModel
        /// </summary>
        /// <param name="viewModel">ViewModel containue</param>
        /// <returns></returns>
        protected int IndexOfViewModel(NavigationFrameViewModel<T> viewModel)
        {
            // Returns a 0-based list position, unlike StepNumber which starts at 1; -1 when the
            // frame is not in the list.
            return ViewModelList.IndexOf(viewModel);
        }

        /// <summary>
        /// Unregisters the view model
        /// </summary>
        /// <param name="viewModel">Vue model to unregister</param>
        protected void UnRegisterViewModel(NavigationFrameViewModel<T> viewModel)
        {
            // Matching is by runtime type, not by reference, so any frame of the same type removes
            // the registered one together with its custom actions. Remaining step numbers are not
            // renumbered.
            var viewModelToRemove = ViewModelList.FirstOrDefault(vm => vm.GetType() == viewModel.GetType());
            if (viewModelToRemove != null)
            {
                _navigationCustomActions.Remove(viewModelToRemove.GetType());
                ViewModelList.Remove(viewModelToRemove);
            }
        }

        /// <summary>
        /// Registers the custom action
        /// </summary>
        /// <param name="viewModalType">View model type</param>
        /// <param name="actionName">Action name</param>
        /// <param name="commandAction">Command action</param>
        protected void RegisterCustomAction(Type viewModalType, string actionName, Action commandAction)
        {
            // The type must already be registered through RegisterViewModel or
            // RegisterViewModelAt; otherwise the dictionary indexer throws KeyNotFoundException.
            _navigationCustomActions[viewModalType]
                .Add(new NamedRelayCommand(commandAction) { CommandName = actionName });
        }

        /// <summary>
        /// Registers the custom action
        /// </summary>
        /// <param name="viewModalType">View model type</param>
        /// <param name="actionName">Action name</param>
        /// <param name="commandAction">Command action</param>
        /// <param name="canExecuteAction">Command execution availabilite</param>
        protected void RegisterCustomAction(Type viewModalType, string actionName, Action commandAction,
            Func<bool> canExecuteAction)
        {
            // Same precondition as the other overload; canExecuteAction becomes the command's
            // CanExecute, so the action can be greyed out.
            _navigationCustomActions[viewModalType]
                .Add(new NamedRelayCommand(commandAction, canExecuteAction) { CommandName = actionName });
        }

        /// <summary>
        /// Registers the start step
        /// </summary>
        /// <param name="viewModelType">View model type</param>
        protected void RegisterStartStep(Type viewModelType)
        {
            // Takes the StepNumber of the first frame of that type, falling back to 1 when none is
            // registered, so it must be called after registration. SetViewModels later opens the
            // wizard at this step.
            startIndex = ViewModelList.FirstOrDefault(vm => vm.GetType() == viewModelType)?.StepNumber ?? 1;
            RefreshViewModels(startIndex);
        }

        /// <summary>
        /// Sets the view models
        /// </summary>
        private void SetViewModels()
        {
            // At least one frame must carry startIndex: otherwise CurrentContent becomes null and
            // the lambda below fails on CurrentContent.StepNumber.
            CurrentContent = ViewModelList.FirstOrDefault(vm => vm.StepNumber == startIndex);
            ViewModelList.ToList().ForEach(vm =>
            {
                // Unlike RefreshViewModels, this does not touch EstActif; it only marks earlier
                // steps as validated and the following step as next.
                vm.EstValidee = vm.StepNumber < startIndex;
                vm.IsNextVm = vm.StepNumber == CurrentContent.StepNumber + 1;

                // The frame whose number equals the count is flagged last, which with consecutive
                // numbering from 1 is the final frame; an IsLastStep already set on another frame
                // is never cleared here.
                if (vm.StepNumber == ViewModelList.Count)
                    vm.IsLastStep = true;
            });
            // Same call the move commands make after switching frames, made once the flags are in
            // place.
            CurrentContent.NavigateLoaded();
        }

        /// <summary>
        /// Sets and gets the ViewModelList property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public ObservableCollection<NavigationFrameViewModel<T>> ViewModelList
        {
            get
            {
                return _viewModelList;
            }

            set
            {
                if (_viewModelList == value)
                    return;

                _viewModelList = value;
                RaisePropertyChanged(ViewModelListPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the CurrentContent property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public NavigationFrameViewModel<T> CurrentContent
        {
            get
            {
                // Falls back lazily to the first frame, or null on an empty list. This writes the
                // field directly, bypassing the setter, so CustomsActions is not updated by the
                // fallback.
                if (_currentContent == null)
                    _currentContent = ViewModelList.FirstOrDefault();

                // Every read also refreshes the zoom-button visibility, so the button follows the
                // current frame without the setter having to do it.
                VisibilityButtonZoomRis = _currentContent is CarriereViewModel ? Visibility.Visible : Visibility.Collapsed;
                return _currentContent;
            }

            set
            {
                if (_currentContent == value)
                    return;

                _currentContent = value;
                // Exposes the list registered for the new frame's type itself, not a copy. A frame
                // whose type was never registered makes the indexer throw.
                CustomsActions = value == null
                    ? new List<NamedRelayCommand>()
                    : _navigationCustomActions[value.GetType()];

                RaisePropertyChanged(CurrentContentPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the CustomsActions property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public List<NamedRelayCommand> CustomsActions
        {
            get
            {
                return _customsActions;
            }

            set
            {
                if (_customsActions == value)
                    return;

                _customsActions = value;
                RaisePropertyChanged(CustomsActionsPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the Item property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public T Item
        {
            get
            {
                return _item;
            }

            set
            {
                // There is no equality check, so every assignment raises PropertyChanged. Frames
                // do not follow this property; OnNavigateTo copies the value into each one.
                _item = value;
                RaisePropertyChanged(ItemPropertyName);
            }
        }

        private RelayCommand _movePreviousCommand;

        /// <summary>
        /// Gets the MovePreviousCommand.
        /// </summary>
        public RelayCommand MovePreviousCommand
        {
            get
            {
                return _movePreviousCommand
                       ?? (_movePreviousCommand = new RelayCommand(
                           () =>
                           {
                               // The frame being left is reset before the switch.
                               CurrentContent.Reset();
                               // Moves one position back in the list; CanExecute ensures the
                               // position is at least 1.
                               CurrentContent = ViewModelList.ElementAt(ViewModelList.IndexOf(CurrentContent) - 1);
                               // Re-marks the flags so the earlier step becomes active and the
                               // step just left becomes next again.
                               RefreshViewModels(CurrentContent.StepNumber);
                               CurrentContent.NavigateLoaded();
                           },

                        () =>
                        {
                            // Runs each time CanExecute is evaluated. It stores in
                            // OldCurrentContent the position two below the current one: position 3
                            // gives 1, positions 0 and 1 give -1, and positions above 6 leave it
                            // unchanged.
                            int index = ViewModelList.IndexOf(CurrentContent);
                            switch (index)
                            {
                                case 0:
                                case 1:
                                OldCurrentContent = -1;
                                break;

                                case 2:
                                OldCurrentContent = 0;
                                break;

                                case 3:
                                OldCurrentContent = 1;
                                break;

                                case 4:
                                OldCurrentContent = 2;
                                break;

                                case 5:
                                OldCurrentContent = 3;
                                break;

                                case 6:
                                OldCurrentContent = 4;
                                break;
                            }

                            // Enabled when an earlier frame exists and the current frame allows
                            // moving back.
                            return (index - 1) >= 0 && CurrentContent.CanMovePrevious();
                        }));
            }
        }

        private RelayCommand _moveNextCommand;

        /// <summary>
        /// Gets the MoveNextCommand.
        /// </summary>
        public RelayCommand MoveNextCommand
        {
            get
            {
                return _moveNextCommand
                       ?? (_moveNextCommand = new RelayCommand(
                           async () => await MoveNextCommandImpl(),
                        () =>
                        {
                            // The command is disabled when OldCurrentContent already equals the
                            // current position. Otherwise the switch rewrites it: position 0 gives
                            // -1, position 2 gives 1, any other position gives itself. For
                            // example, at position 4 the next evaluation sees 4 and returns false
                            // until OldCurrentContent changes again.
                            int index = ViewModelList.IndexOf(CurrentContent);
                            if (CurrentContent != null && OldCurrentContent != index)
                            {
                                switch (index)
                                {
                                    case 0:
                                    OldCurrentContent = -1;
                                    break;

                                    case 2:
                                    OldCurrentContent = 1;
                                    break;

                                    default:
                                    OldCurrentContent = index;
                                    break;
                                }
                                Console.WriteLine(CurrentContent);
                                // Enabled only when a later frame exists in the list and the
                                // current frame allows moving on.
                                return (index + 1) < ViewModelList.Count && CurrentContent.CanMoveNext();
                            }
                            else
                            {
                                return false;
                            }
                        }));
            }
        }

        internal async Task MoveNextCommandImpl()
        {
            try
            {
                // Does nothing while the current frame reports IsBusy, which MoveToCommandImpl
                // sets during its own validation.
                if (CurrentContent.IsBusy)
                {
                    return;
                }

                // Paired with ResetWindowOpacity after validation below.
                if (ViewModelLocator.MainWindowVM != null) // pb de test unitaire
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                // Vérifie la connexion
                ConnexionHelper.VerifyConnexionAndPopup();

                // A non-empty ErrorMsg after the check counts as a connection failure. The user is
                // told, MovePreviousCommand is asked to step back one frame, and IsBusy is cleared
                // on whatever frame is then current.
                if (!string.IsNullOrEmpty(NavigationService.Instance.ErrorMsg))
                {
                    _dialogService.ShowMessageBox(this, "Un problème de connexion a été detecté, vous allez être redirigé vers l'étape précédente. Veuillez vous asurez que votre connexion internet est stable",
                      "Problème de connexion",
                       MessageBoxButton.OK, MessageBoxImage.None,
                       MessageBoxResult.None);

                    if (ViewModelLocator.MainWindowVM != null) // pb de test unitaire
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    MovePreviousCommand.Execute(null);

                    await UpdateBusyIndicator(false);

                    return;
                }

                // Frame-specific validation, possibly asynchronous; a false result keeps the user
                // on this step.
                var isContentValid = await CurrentContent.IsValid();


                if (ViewModelLocator.MainWindowVM != null) // pb de test unitaire
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                if (!isContentValid)
                    return;

                //VALIDATION SPECIFIQUE CARRIERE
                if (CurrentContent is CarriereViewModel)
                {
                    // The career step also needs at least one career year.
                    var viewModel = (CurrentContent as CarriereViewModel);

                    if (!viewModel.Item.AnneeCarrieres.Any())
                    {
                        _dialogService.ShowMessageBox(this, "Vous devez renseigner au moins une année de carrière.",
                          "",
                           MessageBoxButton.OK, MessageBoxImage.None,
                           MessageBoxResult.None);

                        return;
                    }
                }

                // RefreshViewModels left the current frame's EstValidee false, and nothing in this
                // method sets it. The move therefore depends on it having been set to true since
                // then.
                if (!CurrentContent.EstValidee)
                    return;

                if (CurrentContent != null)
                {
                    // Order matters: the old frame gets NavigateNext, then the switch happens,
                    // then the flags are refreshed, and only then does the new frame get
                    // NavigateLoaded.
                    CurrentContent.NavigateNext();

                    // Picks the first frame in list order with a higher number, which is the next
                    // step as long as the list stays in step order.
                    CurrentContent =
                        ViewModelList.FirstOrDefault(vm => vm.StepNumber > CurrentContent.StepNumber);

                    RefreshViewModels(CurrentContent.StepNumber);
                    CurrentContent.NavigateLoaded();
                }

            }
            catch (Exception ex)
            {
                // Failures are logged as fatal and tracked but swallowed, leaving the user on the
                // current step.
                LogHelper.MessageFatal(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                if (ViewModelLocator.MainWindowVM != null) // pb de test unitaire
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }
        }

        private RelayCommand<int> _moveToCommand;

        /// <summary>
        /// Gets the MoveToCommand.
        /// </summary>
        public RelayCommand<int> MoveToCommand
        {
            get
            {
                return _moveToCommand
                       ?? (_moveToCommand = new RelayCommand<int>(
                          async stepNumber => await MoveToCommandImpl(stepNumber),
                        (stepNumber) =>
                        {
                            // A step is reachable when its frame allows CanMoveTo or it is the
                            // immediate next step, and only while the current frame is not busy.
                            // An unknown step number gives false.
                            var result = ((ViewModelList.FirstOrDefault(vm => vm.StepNumber == stepNumber)?.CanMoveTo() ?? false) && !CurrentContent.IsBusy)
                                         || ((ViewModelList.FirstOrDefault(vm => vm.StepNumber == stepNumber)?.IsNextVm ?? false) && !CurrentContent.IsBusy);
                            return result;
                        }));
            }
        }

        internal async Task MoveToCommandImpl(int stepNumber)
        {
            if (CurrentContent.IsBusy)
                return;
            var viewModel = ViewModelList.FirstOrDefault(vm => vm.StepNumber == stepNumber);

            // Choosing the current step or an unknown number does nothing.
            if (viewModel != null && viewModel != CurrentContent)
            {
                // Validation runs only when going forward or exactly one step back; jumping two or
                // more steps back skips it. From step 4, going to 6 or 3 validates, while going to
                // 2 does not.
                if (CurrentContent.StepNumber < stepNumber
                    || CurrentContent.StepNumber == (stepNumber + 1))
                {
                    if (ViewModelLocator.MainWindowVM != null) // pb de test unitaire
                        ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                    // IsBusy stays true while IsValid runs, so MoveToCommand's CanExecute and
                    // MoveNextCommandImpl refuse further moves in the meantime.
                    await UpdateBusyIndicator(true);
                    var isContentValid = await CurrentContent.IsValid();

                    await UpdateBusyIndicator(false);

                    if (ViewModelLocator.MainWindowVM != null) // pb de test unitaire
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    if (!isContentValid)
                        return;
                }

                /* on mémorise le dernier step ; pour faire ça, il faut pas qu'il y ai de changement dans les step donc il faut le faire en dur*/
                MemoriserOldCurrentContent(stepNumber);

                // The frame being left is reset before the switch, as in MovePreviousCommand.
                CurrentContent.Reset();
                CurrentContent = viewModel;

                // All steps below the target are marked validated, including any that were jumped
                // over.
                RefreshViewModels(CurrentContent.StepNumber);
                CurrentContent.NavigateLoaded();
            }
        }

        /// <summary>
        /// Memoriser l'index
        /// </summary>
        /// <param name="stepNumber"></param>
        private void MemoriserOldCurrentContent(int stepNumber)
        {
            // Maps the target step number to the list position one before it: step 3 gives 1, step
            // 1 gives -1, and steps above 5 leave OldCurrentContent unchanged. This matches
            // positions only while steps are numbered 1,2,3 in list order.
            switch (stepNumber)
            {
                case 1:
                OldCurrentContent = -1;
                break;
                case 2:
                OldCurrentContent = 0;
                break;
                case 3:
                OldCurrentContent = 1;
                break;

                case 4:
                OldCurrentContent = 2;
                break;

                case 5:
                OldCurrentContent = 3;
                break;
            }
        }

        /// <summary>
        /// Refreshes the view models
        /// </summary>
        /// <param name="startIndex">Start's index</param>
        private void RefreshViewModels(int startIndex)
        {
            // The parameter hides the startIndex field, which stays unchanged. Step numbers are
            // compared, not positions: with current step 3, steps 1 and 2 become validated, 3
            // becomes active, 4 becomes next, and all other steps get all three flags false.
            var indexCourant = startIndex;
            ViewModelList.ToList().ForEach(vm =>
            {
                vm.EstValidee = vm.StepNumber < indexCourant;
                vm.EstActif = vm.StepNumber == indexCourant;
                vm.IsNextVm = vm.StepNumber == indexCourant + 1;
            });
        }

        /// <summary>
        /// Performs when user tries to Navigate to a ViewModel.
        /// </summary>
        /// <param name="argument">A <see cref="NavigationEventArgs"/></param>
        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            // Vérifie la connexion
            ConnexionHelper.VerifyConnexionAndPopup();
            // ErrorMsg is cleared right after the check, so a failure found here is not seen by
            // MoveNextCommandImpl, which runs its own check.
            NavigationService.Instance.ErrorMsg = string.Empty;
            // Frames receive Item again because it may have been assigned after they were
            // registered.
            ViewModelList.ToList().ForEach(vm => { vm.Item = Item; });
            // Needs the frames and the start step to be registered before this point.
            SetViewModels();
        }

        /// <summary>
        /// Performs when user focuses is lost.
        /// </summary>
        public override void OnNavigateFrom()
        {
            // Resets everything to the state before registration, so the derived class has to
            // register its frames again before the next OnNavigateTo.
            ViewModelList.Clear();
            _navigationCustomActions.Clear();
            startIndex = 1;
            // Assigning null also replaces CustomsActions with an empty list through the setter.
            CurrentContent = null;
            currentIndexRegister = 0;
            base.OnNavigateFrom();
        }

        /// <summary>
        /// Since current View is leaving, we know if user can to leave or now with this method
        /// </summary>
        /// <returns></returns>
        public override bool CanNavigate()
        {
            var canNavigate = base.CanNavigate();

            // Leaving without a prompt is allowed only from the step numbered like
            // currentIndexRegister, the last number handed out at registration, which is the final
            // step after plain RegisterViewModel calls.
            if (CurrentContent.StepNumber == currentIndexRegister)
            {
                return canNavigate;
            }

            // Because && short-circuits, the Yes/No dialog appears only when base.CanNavigate()
            // allows leaving; only Yes lets the user go.
            return canNavigate && _dialogService.ShowMessageBox(this,
                       "Êtes-vous sûr de vouloir quitter l'étude en cours ?", "Attention : ", MessageBoxButton.YesNo,
                       MessageBoxImage.Asterisk,
                       MessageBoxResult.None) == MessageBoxResult.Yes;
        }

        private async Task UpdateBusyIndicator(bool isBusy)
        {
            // The assignment runs on a thread-pool thread, and callers await it so IsBusy is set
            // before they continue.
            await Task.Run(() => { CurrentContent.IsBusy = isBusy; });
        }
    }
}
