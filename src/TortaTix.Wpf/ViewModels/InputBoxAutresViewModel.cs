/*
 * Holds the state of a modal input box: a question text that starts empty and an item count that
 * starts at 1, both bindable. Each setter raises a change notification only when the value really
 * changes. CloseCommand closes the modal through the shared ModalVM from ViewModelLocator, so this
 * view model needs no reference to its window. TrierCommand has no default and is null until a
 * caller assigns one.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// This class contains properties that a View can data bind to.
    /// <para>
    /// See http://www.galasoft.ch/mvvm/getstarted
    /// </para>
    /// </summary>
    public class InputBoxAutresViewModel : ViewModelBase
    {
        /// <summary>
        /// The text question to use
        /// </summary>
        //Champ record systématique
        private string _textQuestion = string.Empty;

        #region Commandes

        #region CloseCommand
        /// <summary>
        /// Created on the first read of CloseCommand and reused afterwards, so every binding shares
        /// one command instance.
        /// </summary>
        private RelayCommand _CloseCommand;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get { return _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand)); }
        }

        /// <summary>
        /// Method to invoke when the CloseCommand command is executed.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            // Closing goes through the application-wide ModalVM rather than a window reference
            // held here, so the command works from whichever view binds it.
            ViewModelLocator.ModalVM.CloseModal();
        }
        #endregion

        #region TrierCommand

        /// <summary>
        /// The <see cref="TrierCommand" /> property's name.
        /// </summary>
        public const string TrierCommandPropertyName = "TrierCommand";

        /// <summary>
        /// Stays null until a caller assigns a command, so a view bound to TrierCommand has nothing
        /// to execute until then; its parameter is an int.
        /// </summary>
        private RelayCommand<int> _TrierCommand;

        /// <summary>
        /// Sets and gets the TrierCommand property.
        /// </summary>
        public RelayCommand<int> TrierCommand
        {
            get
            {
                return _TrierCommand;
            }

            set
            {
                // Reference comparison: assigning the same command instance again raises no
                // notification.
                if (_TrierCommand == value)
                {
                    return;
                }
                
                _TrierCommand = value;
                RaisePropertyChanged(TrierCommandPropertyName);
            }
        }
        #endregion 
        
        #endregion Commandes
		
		#region Accessors
        /// <summary>
        /// The <see cref="TextQuestion" /> property's name.
        /// </summary>
        public const string TextQuestionPropertyName = "TextQuestion";

         /// <summary>
        /// Gets or sets the textQuestion.
        /// </summary>
        public string TextQuestion
        {
            get
            {
                return _textQuestion;
            }
            set
            {
                // String equality is by value, so assigning identical text again returns here
                // without notifying the view.
                if (_textQuestion == value)
                {
                    return;
                }
                _textQuestion = value;
                RaisePropertyChanged(TextQuestionPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="NbElements" /> property's name.
        /// </summary>
        public const string NbElementsPropertyName = "NbElements";

        //Champ record systématique
        private int _NbElements = 1;

        /// <summary>
        /// Gets or sets the nbElements.
        /// </summary>
        public int NbElements
        {
            get
            {
                return _NbElements;
            }
            set
            {
                // The count starts at 1; assigning the current value returns early and raises
                // nothing.
                if (_NbElements == value)
                {
                    return;
                }
                _NbElements = value;
                RaisePropertyChanged(NbElementsPropertyName);
            }
        }

        #endregion Accessors
    }
}
