/*
 * Backs a dialog that asks the user to update the .NET Framework and offers a download link. The
 * constructor fills Message and Link with fixed values. LoadFrameworkCommand opens Link, and
 * CancelCommand asks the view over the messenger to close the window.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Diagnostics;

namespace TelviVel.ViewModels
{
    public class MsgBoxLinkViewModel : ViewModelBase
    {
        #region properties
        ApplicationInsightHelper applicationInsightHelper;

        /// <summary>
        /// Sets and gets the LoadFrameworkCommand property.
        /// </summary>
        public RelayCommand LoadFrameworkCommand { get; set; }

        /// <summary>
        /// Sets and gets the CancelCommand property.
        /// </summary>
        public RelayCommand CancelCommand { get; set; }

        /// <summary>
        /// Sets and gets the Message property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _message;
        public string Message
        {
            get { return _message; }
            set
            {
                _message = value;
                RaisePropertyChanged(() => Message);
            }
        }

        /// <summary>
        /// Sets and gets the Link property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _link;
        public string Link
        {
            get { return _link; }
            set
            {
                _link = value;
                RaisePropertyChanged(() => Link);
            }
        }

        #endregion

        #region constructor
        /// <summary>
        /// Initializes a new instance of the MsgBoxLinkViewModel class.
        /// </summary>
        public MsgBoxLinkViewModel()
        {
            LoadFrameworkCommand = new RelayCommand(LoadFrameword);
            CancelCommand = new RelayCommand(Cancel);

            applicationInsightHelper = App.theApplicationInsightHelper;

            // The text is built with Environment.NewLine so it shows on three lines in the dialog.
            this.Message = @"Cette application nécessite que vous mettiez à jour Windows." + Environment.NewLine + @"Vous pouvez le faire dès à présent en téléchargeant le" + Environment.NewLine +"Microsoft Framework .Net 4.6 !";
            this.Link = @"https://www.microsoft.com/fr-fr/download/details.aspx?id=30653";
        }
        #endregion

        #region methods

        private void Cancel()
        {
            // The empty string is only a carrier: the "closeWindowMsgLink" token tells a
            // registered view to close the window.
            MessengerInstance.Send(string.Empty, "closeWindowMsgLink");

        }

        /// <summary>
        /// Méthode permettant d'ouvrir le lien de téléchargement du framework
        /// </summary>
        private void LoadFrameword()
        {

            // Process.Start on a URL opens it with the shell's default handler, normally the
            // browser. The dialog stays open after that.
            Process.Start(Link);
        }

         public override void Cleanup()
        {
            // Clean up if needed
            base.Cleanup();
        }
        #endregion

    }
}
