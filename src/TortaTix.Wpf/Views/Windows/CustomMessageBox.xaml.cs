/*
 * The program's message box: a header, a text, an icon and the buttons MessageBoxButton asks for.
 * Result holds the button that closed it (Cancel, or No for Yes/No, when closed otherwise).
 */
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.Windows
{
    public partial class CustomMessageBox : Window
    {
        public CustomMessageBox(MessageBoxButton button, MessageBoxImage icon)
        {
            InitializeComponent();

            // Error, Warning and Information share their values with Hand and Stop, Exclamation,
            // and Asterisk, so those aliases pick the same glyphs. Any other value, such as None,
            // leaves tbIcone as the XAML sets it.
            switch (icon)
            {
                case MessageBoxImage.Error: tbIcone.Text = "\u26D4"; break;
                case MessageBoxImage.Warning: tbIcone.Text = "\u26A0"; break;
                case MessageBoxImage.Question: tbIcone.Text = "?"; break;
                case MessageBoxImage.Information: tbIcone.Text = "\u2139"; break;
            }

            // Each case presets Result before adding buttons, so a window closed without a click
            // still returns a value: OK for the OK-only box. An unlisted value adds no buttons and
            // leaves Result at its default, None.
            switch (button)
            {
                case MessageBoxButton.OK:
                    Result = MessageBoxResult.OK;
                    AjouterBouton("OK", MessageBoxResult.OK);
                    break;
                case MessageBoxButton.OKCancel:
                    Result = MessageBoxResult.Cancel;
                    AjouterBouton("OK", MessageBoxResult.OK);
                    AjouterBouton("Annuler", MessageBoxResult.Cancel);
                    break;
                case MessageBoxButton.YesNo:
                    Result = MessageBoxResult.No;
                    AjouterBouton("Oui", MessageBoxResult.Yes);
                    AjouterBouton("Non", MessageBoxResult.No);
                    break;
                case MessageBoxButton.YesNoCancel:
                    Result = MessageBoxResult.Cancel;
                    AjouterBouton("Oui", MessageBoxResult.Yes);
                    AjouterBouton("Non", MessageBoxResult.No);
                    AjouterBouton("Annuler", MessageBoxResult.Cancel);
                    break;
            }
        }

        /// <summary>
        /// The setter writes the same text to the header block and the window Title, but the getter
        /// reads only the header block.
        /// </summary>
        public string HeaderText
        {
            get => tbHeader.Text;
            set
            {
                tbHeader.Text = value;
                Title = value;
            }
        }

        public string Text
        {
            get => tbMessage.Text;
            set => tbMessage.Text = value;
        }

        public MessageBoxResult Result { get; private set; }

        /// <summary>
        /// Each button is at least 80 wide and sits 5 units from its left neighbour, in the order
        /// AjouterBouton is called. The click handler stores the button's result before Close, so
        /// code reading Result after ShowDialog returns gets that value rather than the preset one.
        /// </summary>
        private void AjouterBouton(string libelle, MessageBoxResult resultat)
        {
            var bouton = new Button { Content = libelle, MinWidth = 80, Margin = new Thickness(5, 0, 0, 0) };
            bouton.Click += (sender, e) =>
            {
                Result = resultat;
                Close();
            };
            panelBoutons.Children.Add(bouton);
        }
    }
}
