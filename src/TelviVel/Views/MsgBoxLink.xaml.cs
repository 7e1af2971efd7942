using System.Windows;
using GalaSoft.MvvmLight.Messaging;

namespace TelviVel.Views
{
    /// <summary>
    /// Message avec un lien de téléchargement ; se ferme sur "closeWindowMsgLink".
    /// </summary>
    public partial class MsgBoxLink : Window
    {
        public MsgBoxLink()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "closeWindowMsgLink", msg =>
            {
                Messenger.Default.Unregister(this);
                Close();
            });
        }
    }
}
