/*
 * Provides a titled group box for question controls, with dependency properties for its title,
 * icon, colours, width and content alignment. Callers put the question elements in
 * ContentControlsBloc. After each layout pass, the visibility of the items in ListControls is
 * checked. The whole block collapses when every item is collapsed and becomes visible again as
 * soon as one item is visible. The block's own Visibility is therefore driven by its items, and a
 * value set from outside is overwritten by the next layout pass that matches either case.
 */
using Welvovo.FontWelvovo;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionGroupBloc.xaml
    /// </summary>
    public partial class QuestionGroupBloc : UserControl
    {
        public QuestionGroupBloc()
        {
            InitializeComponent();
            // Each instance gets its own empty list, so callers can add elements without first
            // creating one; the registered default is null.
            ContentControlsBloc = new List<FrameworkElement>();
        }

        public const String ContentControlsBlocPropertyName = "ContentControlsBloc";

        /// <summary>
        /// Controls à utiliser dans le groupe de questions
        /// </summary>
        public static readonly DependencyProperty ContentControlsBlocProperty =
            DependencyProperty.Register("ContentControlsBloc", typeof(System.Collections.IList), typeof(QuestionGroupBloc),
            new UIPropertyMetadata(null));

        /// <summary>
        /// This is a plain CLR property, not a dependency property, so it cannot be the target of a
        /// binding or a style setter.
        /// </summary>
        public bool IsNested { get; set; }
        /// <summary>
        /// Controls à utiliser dans le groupe de questions
        /// </summary>
        public System.Collections.IList ContentControlsBloc
        {
            get { return (System.Collections.IList)GetValue(ContentControlsBlocProperty); }
            set { SetValue(ContentControlsBlocProperty, value); }
        }

        public const String GroupNamePropertyName = "GroupName";

        /// <summary>
        /// Titre du bloc
        /// </summary>
        public static readonly DependencyProperty GroupNameProperty =
            DependencyProperty.Register("GroupName", typeof(string), typeof(QuestionGroupBloc),
            new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// Titre du bloc
        /// </summary>
        public string GroupName
        {
            get { return (string)GetValue(GroupNameProperty); }
            set { SetValue(GroupNameProperty, value); }
        }

        public const String GroupBlocIconPropertyName = "GroupBlocIcon";

        /// <summary>
        /// No default value is given, so the icon starts at the enum's default value, the member
        /// equal to zero.
        /// </summary>
        public static readonly DependencyProperty GroupBlocIconProperty =
            DependencyProperty.Register("GroupBlocIcon", typeof(FontWelvovoIconEnum), typeof(QuestionGroupBloc),
            new UIPropertyMetadata());

        public FontWelvovoIconEnum GroupBlocIcon
        {
            get { return (FontWelvovoIconEnum)GetValue(GroupBlocIconProperty); }
            set { SetValue(GroupBlocIconProperty, value); }
        }

        public const String HorizontalAlignmentContentPropertyName = "HorizontalAlignmentContent";

        /// <summary>
        /// Content is left-aligned unless a caller sets this property.
        /// </summary>
        public static readonly DependencyProperty HorizontalAlignmentContentProperty =
            DependencyProperty.Register("HorizontalAlignmentContent", typeof(HorizontalAlignment), typeof(QuestionGroupBloc),
            new UIPropertyMetadata(HorizontalAlignment.Left));


        public HorizontalAlignment HorizontalAlignmentContent
        {
            get { return (HorizontalAlignment)GetValue(HorizontalAlignmentContentProperty); }
            set { SetValue(HorizontalAlignmentContentProperty, value); }
        }

        public const String BlocColorPropertyName = "BlocColor";

        /// <summary>
        /// Couleur du bloc
        /// </summary>
        public static readonly DependencyProperty BlocColorProperty =
            DependencyProperty.Register("BlocColor", typeof(Brush), typeof(QuestionGroupBloc),
            new UIPropertyMetadata(Brushes.Black));

        /// <summary>
        /// Couleur du bloc
        /// </summary>
        public Brush BlocColor
        {
            get { return (Brush)GetValue(BlocColorProperty); }
            set { SetValue(BlocColorProperty, value); }
        }

        public const String GroupNameForegroundPropertyName = "GroupNameForeground";

        /// <summary>
        /// Couleur Titre du bloc
        /// </summary>
        public static readonly DependencyProperty GroupNameForegroundProperty =
            DependencyProperty.Register("GroupNameForeground", typeof(Brush), typeof(QuestionGroupBloc),
            new UIPropertyMetadata(Brushes.Black));

        /// <summary>
        /// Couleur Titre du bloc
        /// </summary>
        public Brush GroupNameForeground
        {
            get { return (Brush)GetValue(GroupNameForegroundProperty); }
            set { SetValue(GroupNameForegroundProperty, value); }
        }

        /// <summary>
        /// The width property registered below has no explicit default, so it starts at 0.0 until
        /// set.
        /// </summary>
        public const String GroupBlocWidthPropertyName = "GroupBlocWidth";

        /// <summary>
        /// Largeur du bloc
        /// </summary>
        public static readonly DependencyProperty GroupBlocWidthProperty =
            DependencyProperty.Register("GroupBlocWidth", typeof(double), typeof(QuestionGroupBloc),
            new UIPropertyMetadata());

        /// <summary>
        /// Largeur du bloc
        /// </summary>
        public double GroupBlocWidth
        {
            get { return (double)GetValue(GroupBlocWidthProperty); }
            set { SetValue(GroupBlocWidthProperty, value); }
        }

        /// <summary>
        /// LayoutUpdated is raised for layout changes anywhere on the dispatcher. So this handler
        /// keeps running after the block has collapsed itself, and it can show the block again once
        /// an item turns visible. Every item must be a FrameworkElement, or the Cast call throws
        /// InvalidCastException.
        /// </summary>
        private void ListControls_LayoutUpdated(object sender, EventArgs e)
        {
            // All returns true on an empty sequence, so a block with no items collapses itself.
            if (ListControls.Items.Cast<FrameworkElement>().All(element => element.Visibility == Visibility.Collapsed))
            {
                Visibility = Visibility.Collapsed;
            }
            // This check runs after the first one and can undo it. With items Collapsed, Hidden
            // and Visible, the first check fails and this one sets Visible. With only Collapsed
            // and Hidden items, neither check matches and the block keeps its current visibility.
            if (ListControls.Items.Cast<FrameworkElement>().Any(element => element.Visibility == Visibility.Visible))
            {
                Visibility = Visibility.Visible;
            }
        }
    }
}
