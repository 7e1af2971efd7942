/*
 * Holds the look of a group header icon: its horizontal alignment, the icon to show and its
 * foreground brush. The markup binds the icon text block's alignment and foreground to
 * HorizontalAlignmentContent and GroupNameForeground, so changing either property restyles the
 * icon at once. The class adds no logic beyond registering these properties and loading its
 * markup.
 */
using System.Windows;
using System.Windows.Media;
using Welvovo.FontWelvovo;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public partial class QuestionGroupTypeOptimiseur
    {
        #region HorizontalAlignmentContent

        /// <summary>
        /// Defaults to Left, so the icon sits at the left edge of the grid unless another alignment
        /// is set.
        /// </summary>
        public const string HorizontalAlignmentContentPropertyName = "HorizontalAlignmentContent";
        public static readonly DependencyProperty HorizontalAlignmentContentProperty =
            DependencyProperty.Register(HorizontalAlignmentContentPropertyName,
                                        typeof(HorizontalAlignment),
                                        typeof(QuestionGroupTypeOptimiseur),
                                        new UIPropertyMetadata(HorizontalAlignment.Left));

        public HorizontalAlignment HorizontalAlignmentContent
        {
            get { return (HorizontalAlignment)GetValue(HorizontalAlignmentContentProperty); }
            set { SetValue(HorizontalAlignmentContentProperty, value); }
        }

        #endregion HorizontalAlignmentContent

        #region GroupBlocIcon

        /// <summary>
        /// No default is given in the metadata, so the property starts at the enum's default value
        /// until one is set.
        /// </summary>
        public const string GroupBlocIconPropertyName = "GroupBlocIcon";
        public static readonly DependencyProperty GroupBlocIconProperty =
            DependencyProperty.Register(GroupBlocIconPropertyName,
                                        typeof(FontWelvovoIconEnum),
                                        typeof(QuestionGroupTypeOptimiseur),
                                        new UIPropertyMetadata());

        public FontWelvovoIconEnum GroupBlocIcon
        {
            get { return (FontWelvovoIconEnum)GetValue(GroupBlocIconProperty); }
            set { SetValue(GroupBlocIconProperty, value); }
        }

        #endregion GroupBlocIcon

        #region GroupNameForeground

        /// <summary>
        /// Defaults to white; the markup binding applies it as the icon's text colour.
        /// </summary>
        public const string GroupNameForegroundPropertyName = "GroupNameForeground";
        public static readonly DependencyProperty GroupNameForegroundProperty =
            DependencyProperty.Register(GroupNameForegroundPropertyName,
                                        typeof(System.Windows.Media.Brush),
                                        typeof(QuestionGroupTypeOptimiseur),
                                        new UIPropertyMetadata(System.Windows.Media.Brushes.White));

        public System.Windows.Media.Brush GroupNameForeground
        {
            get { return (System.Windows.Media.Brush)GetValue(GroupNameForegroundProperty); }
            set { SetValue(GroupNameForegroundProperty, value); }
        }

        #endregion GroupNameForeground

        public QuestionGroupTypeOptimiseur()
        {
            InitializeComponent();
        }
    }
}
