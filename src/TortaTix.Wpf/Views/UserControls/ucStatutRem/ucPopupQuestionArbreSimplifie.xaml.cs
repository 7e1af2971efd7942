/*
 * Question of the simplified decision tree (PopupQuestionArbreSimplifieViewModel), which closes it.
 */
using System.Windows;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem
{
    public partial class ucPopupQuestionArbreSimplifie : Window
    {
        public ucPopupQuestionArbreSimplifie()
        {
            InitializeComponent();
        }
    }
}
