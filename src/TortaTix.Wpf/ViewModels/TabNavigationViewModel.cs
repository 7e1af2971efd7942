/*
 * Hosts a row of tab steps and moves between them only after the current step validates.
 * Subclasses call RegisterViewModel for each step in display order. Each call numbers the step
 * from 1, hands it the shared Item and sets its tab corner rounding. Navigation then finds the
 * target step by its number: ExecuteMoveToCommand waits for the current step's IsValid, then
 * switches on the UI dispatcher and resets every step first. OnNavigateTo and NavigateLoaded push
 * Item to all steps and show the first one, so at least one step must be registered before either
 * runs.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace TortaTix.Wpf.ViewModels
{
    public abstract class TabNavigationViewModel<T> : NavigationFrameViewModel<T>
    {
        public const string BoutonsActionListPropertyName = "BoutonsActionList";
        private readonly IDataService _dataService;

        private List<BoutonsAction> _boutonsActionList = new List<BoutonsAction>();

        private List<NavigationFrameViewModel<T>> _viewModelList = new List<NavigationFrameViewModel<T>>();

        private NavigationFrameViewModel<T> _currentContent;
        private RelayCommand<int> _moveToCommand;
        /// <summary>
        /// Number given to the most recently registered step. RegisterViewModel resets it to 0 when
        /// a step type repeats, RegisterViewModelAt0 overwrites it and UnRegisterViewModel
        /// decrements it.
        /// </summary>
        private int                 currentIndexRegister;

        protected TabNavigationViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }

        public void AddBoutonsAction(NavigationViewModel viewModel, string buttonText, ICommand command)
        {
            SolidColorBrush col2 = Application.Current.Resources["ColorBrushTorverenBleuVert"] as SolidColorBrush;

            SolidColorBrush col3 = Application.Current.Resources["ColorBrushTorverenBlanc"] as SolidColorBrush;

            BoutonsActionList.Add(new BoutonsAction 
            {   TextBouton = buttonText,
                ButtonBackGround = col2,
                ButtonForeground = col3,
                ButtonHeight = 40,
                ButtonWidth = 170,
                VisibilityButtonAction = Visibility.Visible,
                ClickCommandButton = command
            });
            // Replaces the list with a copy so the setter sees a new reference and raises the
            // change notification; adding to the same instance alone would not notify bindings.
            BoutonsActionList = BoutonsActionList.ToList();
        }

        protected void RegisterViewModel(NavigationFrameViewModel<T> viewModel, bool isReadOnly, string stepName)
        {
            // Registering a type that is already present means the whole sequence is being
            // rebuilt, so the list and the counter start over instead of piling up duplicates.
            if (ViewModelList.Any(vm => vm.GetType() == viewModel.GetType()))
            {
                ViewModelList.Clear();
                currentIndexRegister = 0;
            }

            currentIndexRegister++;
            var tmpCornerRadius = new CornerRadius(0);
            // Only the outer tab edges are rounded: the first step gets a top-left radius, each
            // later step a top-right radius, and the step before it goes back to 0 unless it is
            // step 1. With three steps: step 1 gets (15,0,0,0) and step 2 gets (0,15,0,0);
            // registering step 3 sets step 2 to 0 and step 3 to (0,15,0,0).
            if (currentIndexRegister == 1)
            {
                tmpCornerRadius = new CornerRadius(15, 0, 0, 0);
            }
            else
            {
                if ((currentIndexRegister - 1) != 1)
                {
                    ViewModelList
                        .First(vm => vm.StepNumber == (currentIndexRegister - 1)).StepCornerRadius = tmpCornerRadius;
                }
                tmpCornerRadius = new CornerRadius(0, 15, 0, 0);
            }

            viewModel.Initialise(currentIndexRegister, isReadOnly, stepName, string.Empty, string.Empty, tmpCornerRadius);
            viewModel.Item = Item;
            ViewModelList.Add(viewModel);
        }

        protected void RegisterViewModelAt0(NavigationFrameViewModel<T> viewModel, bool isReadOnly, string stepName, string previousName, string nextName, int indexToInsert)
        {
            try
            {
                viewModel.Item = Item;
                // The new step takes the number of the step now at indexToInsert, and every later
                // step moves up by one, so numbers stay contiguous; inserting at 0 before steps
                // 1..5 gives 1..6. An index out of range throws and is logged below.
                currentIndexRegister = ViewModelList[indexToInsert].StepNumber;
                viewModel.Initialise(currentIndexRegister, isReadOnly, stepName, previousName, nextName);
                ViewModelList.Insert(indexToInsert, viewModel);
                for (var i = indexToInsert + 1; i < ViewModelList.Count; i++)
                {
                    ViewModelList[i].StepNumber += 1;
                }
                currentIndexRegister = ViewModelList.Max(vm => vm.StepNumber);

                // A new list instance is assigned so the ViewModelList setter notifies; navigation
                // then goes to step 1, which validates the current step first.
                ViewModelList = new List<NavigationFrameViewModel<T>>(ViewModelList);
                ExecuteMoveToCommand(1);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        protected void UnRegisterViewModel(NavigationFrameViewModel<T> viewModel)
        {
            if (ViewModelList.Any(vm => vm.GetType() == viewModel.GetType()))
            {
                // Removes by reference; the type check only guards the call. The list is then
                // reassigned so bindings refresh, and the counter is decremented.
                // Later steps move down by one so numbers stay contiguous.
                if (ViewModelList.Remove(viewModel))
                {
                    ViewModelList.Where(vm => vm.StepNumber > viewModel.StepNumber).ToList().ForEach(vm => vm.StepNumber--);
                }
            }

            ViewModelList = new List<NavigationFrameViewModel<T>>(ViewModelList);
            currentIndexRegister--;
        }

        public void SetViewModels()
        {
            // Shows the first step in list order; First throws when nothing has been registered.
            SetCurrentContent(ViewModelList.First());
        }

        public abstract void InitChildsViewModels();

        #region Properties

        public List<BoutonsAction> BoutonsActionList
        {
            get  { return _boutonsActionList; }
            set
            {      
                if (_boutonsActionList == value)
                {
                    return;
                }

                _boutonsActionList = value; 
                RaisePropertyChanged(BoutonsActionListPropertyName);
            }
        }

        public List<NavigationFrameViewModel<T>> ViewModelList
        {
            get { return _viewModelList; }
            set
            {
                if (_viewModelList == value)
                {
                    return;
                }

                _viewModelList = value;
                RaisePropertyChanged("ViewModelList");
            }
        }

        public NavigationFrameViewModel<T> CurrentContent
        {
            get { return _currentContent; }
            set
            {
                if (_currentContent == value)
                {
                    return;
                }

                _currentContent = value;
                RaisePropertyChanged("CurrentContent");
            }
        }

        public RelayCommand<int> MoveToCommand =>
            _moveToCommand ??
            (_moveToCommand = new RelayCommand<int>(stepNumber =>
                {
                    ExecuteMoveToCommand(stepNumber);
                }, _ => CanExectuteMoveToCommand()));
        #endregion Properties

        #region Methods

        private bool CanExectuteMoveToCommand()
        {
            return CurrentContent != null && !CurrentContent.IsBusy;
        }

        private void ExecuteMoveToCommand(int stepNumber)
        {
            // IsBusy blocks a second navigation while validation of the current step is still
            // running.
            if (CurrentContent.IsBusy)
            {
                return;
            }
           
            CurrentContent.IsBusy = true;
            _moveToCommand?.RaiseCanExecuteChanged();
            // The continuation of the asynchronous IsValid may run off the UI thread, so IsBusy is
            // cleared there and all view changes go through the dispatcher.
            CurrentContent.IsValid().ContinueWith(isvalid =>
            {
                CurrentContent.IsBusy = false;
                Application.Current.Dispatcher.Invoke(() =>
                {
                    _moveToCommand?.RaiseCanExecuteChanged();
                    if (isvalid.IsFaulted)
                    {
                        LogHelper.MessageError(isvalid.Exception.InnerException);
                        App.InsightHelper.TrackNonFatalExceptions(isvalid.Exception);
                        return;
                    }

                    // An invalid step shows its error and stays current.
                    if (!isvalid.Result)
                    {
                        CurrentContent.AfficherErreur();
                    }
                    else
                    {
                        // The target is found by step number, not by list position. TabClicked and
                        // the current step's OnNavigateFrom run even when the target is missing or
                        // already current. The reset of every step and the switch happen only for
                        // a different step that exists.
                        var vm = ViewModelList.FirstOrDefault(x => x?.StepNumber == stepNumber);

                        vm?.TabClicked();
                

                        CurrentContent.OnNavigateFrom();

                        if (vm != null && vm != CurrentContent)
                        {
                            ViewModelList.ForEach(model => model.Reset());
                            SetCurrentContent(vm);
                        }
                    }
                });

            });
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            InitViewModels();
        }
        public override void NavigateLoaded()
        {
            base.NavigateLoaded();
            InitViewModels();
        }
        private void InitViewModels()
        {
            // Both entry points copy the shared Item into every step before showing the first one,
            // so the steps see the Item set by the subclass.
            ViewModelList.ForEach(vm => vm.Item = Item);
            SetViewModels();
        }

        private void SetCurrentContent(NavigationFrameViewModel<T> newContent)
        {
            CurrentContent = newContent;
            CurrentContent?.NavigateLoaded();
        }
        #endregion Methods
    }
}
