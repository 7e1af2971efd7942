/*
 * A modal confirmation window: a header, a text and the buttons that the MessageBoxButton value
 * asks for. Result holds the answer of the button clicked (None when the window is closed
 * otherwise).
 */
using System.Windows;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur
{
    public partial class PopupValidation : Window
    {
        public PopupValidation(MessageBoxButton buttons, MessageBoxImage image)
        {
            InitializeComponent();
            Image = image;
            bool yesNo = buttons == MessageBoxButton.YesNo || buttons == MessageBoxButton.YesNoCancel;
            btnYes.Visibility = yesNo ? Visibility.Visible : Visibility.Collapsed;
            btnNo.Visibility = yesNo ? Visibility.Visible : Visibility.Collapsed;
            btnOk.Visibility = yesNo ? Visibility.Collapsed : Visibility.Visible;
            btnCancel.Visibility = buttons == MessageBoxButton.OKCancel || buttons == MessageBoxButton.YesNoCancel ? Visibility.Visible : Visibility.Collapsed;
        }

        public MessageBoxImage Image { get; }

        public string HeaderText
        {
            get { return txtHeader.Text; }
            set { txtHeader.Text = value; }
        }

        public string Text
        {
            get { return txtMessage.Text; }
            set { txtMessage.Text = value; }
        }

        public MessageBoxResult Result { get; private set; } = MessageBoxResult.None;

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            Result = (MessageBoxResult)((FrameworkElement)sender).Tag;
            Close();
        }
    }
}
