/*
 * Shows a tile with a title, an icon and a text block made of description text followed by an
 * optional clickable link. LinkDescription, Link and LinkText share one change callback that
 * rebuilds the text block from the current values of all three, so they can be set in any order.
 * Clicking the link passes its URI to Process.Start, which on .NET Framework goes through the
 * shell, so a web address opens in the default browser.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    using System;
    using System.Diagnostics;
    using System.Windows;
    using System.Windows.Documents;
    using System.Windows.Navigation;
    using Welvovo.FontWelvovo;

    public partial class TuileHyperlienGenerique
    {
        public const string TitlePropertyName = "Title";
        /// <summary>
        /// Title defaults to an empty string.
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            nameof(Title),
            typeof(string),
            typeof(TuileHyperlienGenerique),
            new UIPropertyMetadata(string.Empty));
        public string Title
        {
            get => (string) GetValue(TitleProperty);
            set => SetValue(TitleProperty, value);
        }

        public const string TuileIconPropertyName = "TuileIcon";
        /// <summary>
        /// The icon defaults to HelpSymbolCircle when the caller sets none.
        /// </summary>
        public static readonly DependencyProperty TuileIconProperty = DependencyProperty.Register(
            nameof(TuileIcon),
            typeof(FontWelvovoIconEnum),
            typeof(TuileHyperlienGenerique),
            new UIPropertyMetadata(FontWelvovoIconEnum.HelpSymbolCircle));

        public FontWelvovoIconEnum TuileIcon
        {
            get => (FontWelvovoIconEnum) GetValue(TuileIconProperty);
            set => SetValue(TuileIconProperty, value);
        }

        public const string LinkDescriptionPropertyName = "LinkDescription";
        /// <summary>
        /// All three link properties register the same callback. WPF runs it only when a value
        /// really changes, so a tile whose three values stay empty never runs it, and the text
        /// block keeps what the XAML gives it.
        /// </summary>
        public static readonly DependencyProperty LinkDescriptionProperty = DependencyProperty.Register(
            nameof(LinkDescription),
            typeof(string),
            typeof(TuileHyperlienGenerique),
            new UIPropertyMetadata(string.Empty, BuildTextBlockHyperLink));
        public string LinkDescription
        {
            get  => (string) GetValue(LinkDescriptionProperty);
            set => SetValue(LinkDescriptionProperty, value);
        }

        public const string LinkPropertyName = "Link";
        public static readonly DependencyProperty LinkProperty = DependencyProperty.Register(
            nameof(Link),
            typeof(string),
            typeof(TuileHyperlienGenerique),
            new UIPropertyMetadata(string.Empty, BuildTextBlockHyperLink));
        public string Link
        {
            get  => (string) GetValue(LinkProperty);
            set => SetValue(LinkProperty, value);
        }

        public const string LinkTextPropertyName = "LinkText";
        public static readonly DependencyProperty LinkTextProperty = DependencyProperty.Register(
            nameof(LinkText),
            typeof(string),
            typeof(TuileHyperlienGenerique),
            new UIPropertyMetadata(string.Empty, BuildTextBlockHyperLink));
        public string LinkText
        {
            get  => (string) GetValue(LinkTextProperty);
            set => SetValue(LinkTextProperty, value);
        }

        public TuileHyperlienGenerique()
        {
            InitializeComponent();
        }
        
        /// <summary>
        /// The text block is rebuilt on every call rather than patched. The description comes
        /// first, then the hyperlink only when Link is not empty. For example, LinkDescription
        /// "Help: " with Link set and LinkText "here" gives the plain text "Help: " followed by a
        /// link reading "here".
        /// </summary>
        private static void BuildTextBlockHyperLink(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tuile = (TuileHyperlienGenerique)d;
            // Clearing is needed because each of the three properties fires this callback, so
            // setting all three runs it three times; without it the description and link would be
            // added again each time.
            tuile.TextBlockWithHyperLink.Inlines.Clear();
            tuile.TextBlockWithHyperLink.Inlines.Add(tuile.LinkDescription);
            if (!string.IsNullOrEmpty(tuile.Link))
            {
                // Link must hold an absolute URI, because the Uri constructor throws a
                // UriFormatException for relative text. A new Hyperlink is built on each rebuild,
                // and the old one leaves the text block with the Clear above.
                var hyperlink = new Hyperlink { NavigateUri = new Uri(tuile.Link) };
                // If LinkText is empty the hyperlink gets no inlines, so no clickable text
                // appears.
                if (!string.IsNullOrEmpty(tuile.LinkText))
                {
                    hyperlink.Inlines.Add(tuile.LinkText);
                }
                hyperlink.RequestNavigate += tuile.Hyperlink_RequestNavigate;
                tuile.TextBlockWithHyperLink.Inlines.Add(hyperlink);
            }
        }
        
        /// <summary>
        /// Runs when the user clicks the link and starts the URI string through the shell.
        /// </summary>
        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            Process.Start(e.Uri.ToString());
        }
    }
}
