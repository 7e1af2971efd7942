using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Page du club : la liste des offres, chacune ouverte dans ClubItemView.
    /// </summary>
    public partial class ClubPageUc : UserControl
    {
        public ClubPageUc()
        {
            InitializeComponent();
        }
    }
}
