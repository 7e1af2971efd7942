/*
 * Shows a row of four result buttons, one per title, and swaps between a single-chart grid and a
 * double-chart grid depending on which button is pressed. A press checks the button and passes its
 * title to SelectedContentCommand. That command belongs to whichever synthesis view model is the
 * button's data context. Select does the same from code, and the icon button sets a flag on
 * APSyntheseVM.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;

using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPSyntheseControl.xaml
    /// </summary>
    public partial class ucAPSyntheseControl : UserControl
    {
        /// <summary>
        /// Created lazily on the first read of MyCommand and then reused, so every binding gets the
        /// same command instance.
        /// </summary>
        private RelayCommand _myCommand;

        public RelayCommand MyCommand
        {
            get
            {
                return _myCommand
                    ?? (_myCommand = new RelayCommand(
                                          ExecuteMyCommand));
            }
        }

        /// <summary>
        /// Passes the IJ button to Select, which checks it and forwards its title if its data
        /// context is APSyntheseVM or APSyntheseNotrePropositionVM.
        /// </summary>
        private void ExecuteMyCommand()
        {
            Select(IJ);
        }

        public ucAPSyntheseControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Wired to PreviewMouseDown, so it runs in the tunnelling phase before the button handles
        /// the mouse itself.
        /// </summary>
        private void BoutonBandeauResultat_MouseDown(object sender, MouseButtonEventArgs e)
        {
            if (sender is BoutonBandeauResultat bouton)
            {
                bouton.IsChecked = true;
                // With no data context the button is still checked, but the chart grids, the label
                // and the view models stay as they were.
                if (bouton.DataContext != null)
                {
                    // Only the "Décès en rente" title shows the double grid and the
                    // education-pension label. Every other title, e.g. "Invalidité", switches back
                    // to the single grid and the plain label.
                    if (bouton.Titre == ucAPSynthese.RenteConjointTitre )
                    {
                        gdGraphDouble.Visibility = Visibility.Visible;
                        gdGraphUnique.Visibility = Visibility.Collapsed;
                        TextBlockCouv1.Text = "COUVERTURE IDÉALE RENTE EDUCATION";
                    }
                    else
                    {
                        gdGraphDouble.Visibility = Visibility.Collapsed;
                        gdGraphUnique.Visibility = Visibility.Visible;
                        TextBlockCouv1.Text = "COUVERTURE IDÉALE";
                    }
                    // Both tests compare references, so a button bound to any other object updates
                    // the layout but notifies no view model.
                    if (bouton.DataContext == ViewModelLocator.APSyntheseNotrePropositionVM)
                    {
                        ViewModelLocator.APSyntheseNotrePropositionVM.SelectedContentCommand.Execute(bouton.Titre);
                    }
                    if (bouton.DataContext == ViewModelLocator.APSyntheseVM)
                    {
                        ViewModelLocator.APSyntheseVM.SelectedContentCommand.Execute(bouton.Titre);
                    }
                }
            }
        }

        /// <summary>
        /// Unlike the mouse handler, Select leaves the chart grids and the label untouched. Passing
        /// null only checks IJ, while passing a button checks it and may forward its title.
        /// </summary>
        public void Select(UserControl uc=null)
        {
            if (uc == null)
            {
                IJ.IsChecked = true;
            }
            if (uc is BoutonBandeauResultat bouton)
            {
                bouton.IsChecked = true;
                if (bouton.DataContext == ViewModelLocator.APSyntheseVM)
                {
                    ViewModelLocator.APSyntheseVM.SelectedContentCommand.Execute(bouton.Titre);
                }
                if (bouton.DataContext == ViewModelLocator.APSyntheseNotrePropositionVM)
                {
                    ViewModelLocator.APSyntheseNotrePropositionVM.SelectedContentCommand.Execute(bouton.Titre);
                }
            }
        }

        private void ButtonWithIconAP_Click(object sender, RoutedEventArgs e)
        {
            // The click only raises this flag on APSyntheseVM; nothing else on the control changes
            // here.
            ViewModelLocator.APSyntheseVM.IsClickedButtonNotreProposition = true;
        }
    }
}
