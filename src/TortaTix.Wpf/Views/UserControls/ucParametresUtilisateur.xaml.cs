/*
 * Main data tab of the settings page (ParametresUtilisateurViewModel). PasswordBox.Password can't be
 * data-bound: an edit runs EditedPasswordCommand, whose "getPasswordBoxProxy" message has the box's
 * content saved as the proxy password (MdpProxy) of the settings file.
 */
using GalaSoft.MvvmLight.Messaging;
using System.Windows;
using System.Windows.Controls;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucParametresUtilisateur : UserControl
    {
        public ucParametresUtilisateur()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "getPasswordBoxProxy", msg => ConfigHelper.SaveParamInParametresV2("MdpProxy", passwordBoxProxy.Password));
        }

        private void PasswordBoxProxy_PasswordChanged(object sender, RoutedEventArgs e)
        {
            (DataContext as ParametresUtilisateurViewModel)?.EditedPasswordCommand.Execute(null);
        }
    }
}
