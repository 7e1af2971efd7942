using System.Windows;
using GalaSoft.MvvmLight.Messaging;

namespace TelviVel.Views
{
    /// <summary>
    /// Fenêtre de personnalisation des rapports ; se ferme sur "closePersonnalisationRapportView".
    /// </summary>
    public partial class PersonnalisationRapportView : Window
    {
        public PersonnalisationRapportView()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "closePersonnalisationRapportView", msg =>
            {
                Messenger.Default.Unregister(this);
                Close();
            });
        }
    }
}
