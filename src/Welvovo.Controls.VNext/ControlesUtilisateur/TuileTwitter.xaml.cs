/*
 * Defines a feed tile whose links open in the system's default handler and whose link and title
 * underline on hover while the link text block widens.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Navigation;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TuileTwitter.xaml
    /// </summary>
    public partial class TuileTwitter : UserControl
    {
        #region Constructor
        public TuileTwitter()
        {
            InitializeComponent();
        }
        #endregion

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            // Passes the Uri's string form to the shell, which opens it in the default browser,
            // and leaves the event unhandled.
            Process.Start(e.Uri.ToString());
        }

        private void Hyperlink_MouseLeave(object sender, MouseEventArgs e)
        {
            tbHyperLink.TextDecorations = null;
            hyperlinkTitre.TextDecorations = null;
            // Restores the width from 83 back to 78; the two values are paired with those in
            // Hyperlink_MouseEnter.
            tbHyperLink.Width = 78D;
        }

        private void Hyperlink_MouseEnter(object sender, MouseEventArgs e)
        {
            tbHyperLink.TextDecorations = TextDecorations.Underline;
            hyperlinkTitre.TextDecorations = TextDecorations.Underline;
            tbHyperLink.Width = 83D;
        }
    }
}
