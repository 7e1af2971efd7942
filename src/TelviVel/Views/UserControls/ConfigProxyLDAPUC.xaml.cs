/*
 * Moves the proxy password between the PasswordBox and the admin configuration through messages,
 * since PasswordBox.Password can't be data-bound.
 */
using TelviVel.ViewModels;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Messaging;
using ZendaTro;
using ZendaTro.Communs;
using System.Windows;
using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour ConfigProxyLDAPUC.xaml
    /// </summary>
    public partial class ConfigProxyLDAPUC : UserControl
    {
        public ConfigProxyLDAPUC()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "fillPasswordProxy", FillPasswordProxy);
            Messenger.Default.Register<string>(this, "getPasswordBoxProxy", GetPasswordBoxProxy);
        }

        private void GetPasswordBoxProxy(string msg)
        {
            // The message payload is ignored; the box's content goes through Communs.EncodeChaine
            // before it is stored in the configuration.
            ViewModelLocator.AdminGeneralVM.FichierConfig.MdpProxy = Communs.EncodeChaine(passwordBox.Password);
        }

        private void FillPasswordProxy(string msg)
        {
            // The payload is shown exactly as received, with no conversion here.
            passwordBox.Password = msg;
        }
    }
}
