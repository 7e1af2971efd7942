/*
 * Runs the yes-or-skip question shown before the simplified decision tree, and keeps the user's
 * checkbox in step with a stored ChoixAffichageUser. Init takes the view and that preference
 * object and copies EstCoche into IsCheckedAfficherQuestion for binding. Both buttons first save
 * the checkbox if it changed and then close the question. The yes button also builds the
 * decision-tree popup, initialises its view model through ViewModelLocator and shows it modally.
 */
using DevExpress.Mvvm;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PopupQuestionArbreSimplifieViewModel : ViewModelBase
    {
        private ucPopupQuestionArbreSimplifie ucPopupQuestionArbreSimplifie;
        /// <summary>
        /// Preference object handed in by Init and modified in place, so the caller's instance sees
        /// the new EstCoche after a save.
        /// </summary>
        private ChoixAffichageUser ChoixAffichageUser;

        #region Constructor

        /// <summary>
        /// Injected service, used here only to persist the preference.
        /// </summary>
        private readonly IDataService _dataService;

        public PopupQuestionArbreSimplifieViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }
        #endregion

        #region proprietes

        public const string IsCheckedAfficherQuestionPropertyName = "IsCheckedAfficherQuestion";
        private bool _isCheckedAfficherQuestionPropertyName = false;
        /// <summary>
        /// Bound to the checkbox; it starts from EstCoche in Init and is written back only when one
        /// of the two buttons runs.
        /// </summary>
        public bool IsCheckedAfficherQuestion
        {
            get
            {
                return _isCheckedAfficherQuestionPropertyName;
            }

            set
            {
                if (_isCheckedAfficherQuestionPropertyName == value)
                {
                    return;
                }

                _isCheckedAfficherQuestionPropertyName = value;

                RaisePropertyChanged(IsCheckedAfficherQuestionPropertyName);
            }
        }
        #endregion

        #region Commands

        /// <summary>
        /// Gets the <see cref="ButtonOuiCommand" />.
        /// </summary>
        private RelayCommand _buttonOuiCommand;
        public RelayCommand ButtonOuiCommand
        {
            get
            {
                return _buttonOuiCommand
                    ?? (_buttonOuiCommand = new RelayCommand(ExecuteButtonOuiCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the <see cref="ButtonOuiCommand" /> command is executed.
        /// </summary>
        private void ExecuteButtonOuiCommand()
        {
            // The tree popup is created and initialised before the question closes, and ShowDialog
            // comes last, so this method blocks until the tree window closes.
            ucPopupArbreDeDecisionSimplifie ucPopupArbreDeDecisionSimplifie = new ucPopupArbreDeDecisionSimplifie();
            ViewModelLocator.PopupArbreDeDecisionSimplifieVM.Init(ucPopupArbreDeDecisionSimplifie);

            EnregisterChoixAffichageUser();

            ucPopupQuestionArbreSimplifie.Close();

            ucPopupArbreDeDecisionSimplifie.ShowDialog();
        }

        #endregion
        #region Commands

        /// <summary>
        /// Gets the <see cref="ButtonPasserCommand" />.
        /// </summary>
        private RelayCommand _buttonPasserCommand;

        /// <summary>
        /// Gets the ButtonPasserCommand.
        /// </summary>
        public RelayCommand ButtonPasserCommand
        {
            get
            {
                return _buttonPasserCommand
                    ?? (_buttonPasserCommand = new RelayCommand(ExecuteButtonPasserCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the <see cref="ButtonPasserCommand" /> command is executed.
        /// </summary>
        private void ExecuteButtonPasserCommand()
        {
            // Saving happens here as well, so the checkbox choice is kept even when the tree is
            // skipped.
            EnregisterChoixAffichageUser();

            ucPopupQuestionArbreSimplifie.Close();
        }
        #endregion

        #region Methodes
        public void Init(ucPopupQuestionArbreSimplifie ucPopupQuestionArbreSimplifie, ChoixAffichageUser choixAffichageUser)
        {
            this.ucPopupQuestionArbreSimplifie = ucPopupQuestionArbreSimplifie;
            ChoixAffichageUser = choixAffichageUser;

            IsCheckedAfficherQuestion = ChoixAffichageUser.EstCoche;
        }

        private void EnregisterChoixAffichageUser()
        {
            // Saves only on change: if EstCoche is true and the box has been unticked, false is
            // copied and SauvegarderChoixAffichageUser is called, while an untouched box makes no
            // call.
            if (ChoixAffichageUser.EstCoche != IsCheckedAfficherQuestion)
            {
                ChoixAffichageUser.EstCoche = IsCheckedAfficherQuestion;
                _dataService.SauvegarderChoixAffichageUser(ChoixAffichageUser);

            }
        }

        #endregion
    }
}
