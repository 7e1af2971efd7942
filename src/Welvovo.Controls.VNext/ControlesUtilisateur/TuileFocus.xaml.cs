/*
 * Defines a tile showing a text, an image, a link and a date split into day, month and year
 * strings, each exposed as a dependency property, plus a property for showing or hiding the date
 * block. Following the link opens its absolute URI through the operating system shell. Hovering
 * the link underlines both the link text and the tile text and widens the link text block
 * slightly; leaving restores both.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Navigation;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TuileFocus.xaml
    /// </summary>
    public partial class TuileFocus : UserControl
    {
        #region DependencyProperties
        /// <summary>
        /// Defaults to an empty string, so unset text reads as "" rather than null.
        /// </summary>
        public static readonly DependencyProperty TextTuileProperty = DependencyProperty.Register("TextTuile", typeof(string), typeof(TuileFocus), new UIPropertyMetadata(string.Empty));
        public string TextTuile
        {
            get { return (string)GetValue(TextTuileProperty); }
            set { SetValue(TextTuileProperty, value); }
        }
        public const string TextTuilePropertyName = "TextTuile";

        /// <summary>
        /// Empty metadata leaves the image null until one is supplied.
        /// </summary>
        public static readonly DependencyProperty ImageLinkProperty = DependencyProperty.Register("ImageLink", typeof(ImageSource), typeof(TuileFocus), new UIPropertyMetadata());
        public ImageSource ImageLink
        {
            get { return (ImageSource)GetValue(ImageLinkProperty); }
            set { SetValue(ImageLinkProperty, value); }
        }
        public const string ImageLinkPropertyName = "ImageLink";

        /// <summary>
        /// Kept as a plain string; the navigation handler opens the Uri carried by the event, not
        /// this property directly.
        /// </summary>
        public static readonly DependencyProperty HyperlinkProperty = DependencyProperty.Register("Hyperlink", typeof(string), typeof(TuileFocus), new UIPropertyMetadata(string.Empty));
        public string Hyperlink
        {
            get { return (string)GetValue(HyperlinkProperty); }
            set { SetValue(HyperlinkProperty, value); }
        }
        public const string HyperlinkPropertyName = "Hyperlink";

        public static readonly DependencyProperty TypeProperty = DependencyProperty.Register("Type", typeof(string), typeof(TuileFocus), new UIPropertyMetadata(string.Empty));
        public string Type
        {
            get { return (string)GetValue(TypeProperty); }
            set { SetValue(TypeProperty, value); }
        }
        public const string TypePropertyName = "Type";


        /// <summary>
        /// Day, month and year are three separate strings with no parsing or checking, so whatever
        /// text is given is kept unchanged.
        /// </summary>
        public static readonly DependencyProperty JourProperty = DependencyProperty.Register("Jour", typeof(string), typeof(TuileFocus), new UIPropertyMetadata(string.Empty));
        public string Jour
        {
            get { return (string)GetValue(JourProperty); }
            set { SetValue(JourProperty, value); }
        }
        public const string JourPropertyName = "Jour";

        public static readonly DependencyProperty MoisProperty = DependencyProperty.Register("Mois", typeof(string), typeof(TuileFocus), new UIPropertyMetadata(string.Empty));
        public string Mois
        {
            get { return (string)GetValue(MoisProperty); }
            set { SetValue(MoisProperty, value); }
        }
        public const string MoisPropertyName = "Mois";

        public static readonly DependencyProperty AnneeProperty = DependencyProperty.Register("Annee", typeof(string), typeof(TuileFocus), new UIPropertyMetadata(string.Empty));
        public string Annee
        {
            get { return (string)GetValue(AnneeProperty); }
            set { SetValue(AnneeProperty, value); }
        }
        public const string AnneePropertyName = "Annee";

        /// <summary>
        /// Defaults to Visible, so the date block is shown unless the caller collapses it.
        /// </summary>
        public static readonly DependencyProperty VisibilityRecDateProperty = DependencyProperty.Register("VisibilityRecDate", typeof(System.Windows.Visibility), typeof(TuileFocus), new UIPropertyMetadata(Visibility.Visible));
        public Visibility VisibilityRecDate
        {
            get { return (Visibility)GetValue(VisibilityRecDateProperty); }
            set { SetValue(VisibilityRecDateProperty, value); }
        }
        public const string VisibilityRecDatePropertyName = "VisibilityRecDate";
        #endregion


        #region Constructor
        public TuileFocus()
        {
            InitializeComponent();
        }
        #endregion

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            // AbsoluteUri throws InvalidOperationException for a relative Uri, so the link must be
            // absolute. On .NET Framework, Process.Start with a ProcessStartInfo uses the shell by
            // default, which opens the address in the default browser.
            Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri));
            // Marks the event handled so WPF does not also try to navigate a hosting frame to the
            // address.
            e.Handled = true;
        }

        private void Hyperlink_MouseEnter(object sender, MouseEventArgs e)
        {
            tbHyperLink.TextDecorations = TextDecorations.Underline;
            // Widens the block from 101 to 105 on hover; this value and the 101 restored on leave
            // must be changed together.
            tbHyperLink.Width = 105D;
            textTuile.TextDecorations = TextDecorations.Underline;
        }

        private void Hyperlink_MouseLeave(object sender, MouseEventArgs e)
        {
            // Setting null removes the underline added on mouse enter.
            tbHyperLink.TextDecorations = null;
            tbHyperLink.Width = 101D;
            textTuile.TextDecorations = null;
        }
    }
}
