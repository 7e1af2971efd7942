/*
 * "Questions carrière future" step of the retirement study (QuestionCarriereFutureViewModel).
 */
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucQuestionCarriereFuture : UserControl
    {
        public ucQuestionCarriereFuture()
        {
            InitializeComponent();
        }
    }
}
