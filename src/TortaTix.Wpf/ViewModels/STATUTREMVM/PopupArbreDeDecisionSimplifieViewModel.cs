/*
 * Closes the simplified decision-tree popup: Init stores the user control, and ButtonFermerCommand
 * calls its Close, so Init must run before the command is used.
 */
using DevExpress.Mvvm;
using TortaTix.Wpf.Views.UserControls.ucStatutRem;
using GalaSoft.MvvmLight.Command;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class PopupArbreDeDecisionSimplifieViewModel : ViewModelBase
    {
        /// <summary>
        /// Null until Init runs.
        /// </summary>
        private ucPopupArbreDeDecisionSimplifie ucPopupArbreDeDecisionSimplifie;
        private RelayCommand _buttonFermerCommand;

        public RelayCommand ButtonFermerCommand
        {
            get
            {
                return _buttonFermerCommand
                    ?? (_buttonFermerCommand = new RelayCommand(
                    ExecuteButtonFermerCommand));
            }
        }

        private void ExecuteButtonFermerCommand()
        {
            ucPopupArbreDeDecisionSimplifie.Close();
        }

        public void Init(ucPopupArbreDeDecisionSimplifie ucPopupArbreDeDecisionSimplifie)
        {
            this.ucPopupArbreDeDecisionSimplifie = ucPopupArbreDeDecisionSimplifie; 
        }
    }
}
