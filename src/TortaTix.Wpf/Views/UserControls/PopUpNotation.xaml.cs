/*
 * Rating of a study (PopUpNotationViewModel), shown modally; the view model closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class PopUpNotation : Window
    {
        public PopUpNotation()
        {
            InitializeComponent();
        }
    }
}
