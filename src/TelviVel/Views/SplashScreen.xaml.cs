using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.ViewModels;

namespace TelviVel.Views
{
    /// <summary>
    /// Écran d'attente du démarrage : affiche les messages "changeMessageSplScn" et se ferme sur "closeSplashScreen".
    /// </summary>
    public partial class SplashScreen : Window
    {
        public SplashScreen()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "changeMessageSplScn", msg => ViewModelLocator.SplashScreenVM.Message = msg);
            Messenger.Default.Register<string>(this, "closeSplashScreen", msg =>
            {
                Messenger.Default.Unregister(this);
                Close();
            });
        }
    }
}
