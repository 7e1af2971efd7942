using System.Windows;

namespace TelviVel.Views
{
    /// <summary>
    /// Détail d'une offre du club : sa page web, ou son lien de téléchargement.
    /// </summary>
    public partial class ClubItemView : Window
    {
        public ClubItemView()
        {
            InitializeComponent();
        }
    }
}
