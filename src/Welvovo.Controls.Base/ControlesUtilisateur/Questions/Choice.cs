/*
 * Bindable answer choice. IsSelected, IsEnabledChoice and Aide raise PropertyChanged on every set,
 * while ChoiceText and IdChoice are plain auto-properties that notify nothing.
 */
using System.ComponentModel;
using System.Windows;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public class Choice : INotifyPropertyChanged
    {
        #region Public Events

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Public Properties

        public string ChoiceText { get; set; }

        public int IdChoice { get; set; }

        private bool isSelected;

        public bool IsSelected
        {
            get
            {
                return isSelected;
            }
            set
            {
                isSelected = value;
                NotifyPropertyChanged("IsSelected");
            }
        }

        /// <summary>
        /// Choices start enabled.
        /// </summary>
        private bool isEnabledChoice = true;

        public bool IsEnabledChoice
        {
            get
            {
                return isEnabledChoice;
            }
            // A selected choice cannot be disabled: with isSelected true, assigning false still
            // leaves true, and PropertyChanged is raised anyway. Selecting a disabled choice
            // afterwards does not re-enable it.
            set
            {
                isEnabledChoice = value;
                if (isSelected)
                {
                    isEnabledChoice = true;
                }
                NotifyPropertyChanged("IsEnabledChoice");
            }
        }

        private string aide;

        public string Aide
        {
            get
            {
                return aide;
            }
            set
            {
                aide = value;
                NotifyPropertyChanged("Aide");
            }
        }

        #endregion
        #region Protected Methods

        /// <summary>
        /// Callers pass property names as string literals, so renaming a property means updating
        /// its literal too.
        /// </summary>
        protected void NotifyPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion
    }
}
