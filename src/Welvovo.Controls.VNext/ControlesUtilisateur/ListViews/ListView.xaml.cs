/*
 * Reusable list control that shows rows of ListViewItem models. The alias above selects this
 * library's model type over the WPF item class of the same name, and inside this namespace the
 * class name ListView hides the WPF ListView. Its code only declares dependency properties for the
 * markup to bind: the styling of each row's three text columns, middle icon, border, corners and
 * spacing, a click command and the item list. No property here has a change callback, so every
 * effect of setting one comes through bindings.
 */
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.CustomListView;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using ListViewItem = Welvovo.Controls.VNext.ControlesUtilisateur.Models.ListViewItem;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.ListViews
{
    /// <summary>
    /// Logique d'interaction pour ListView.xaml
    /// </summary>
    public partial class ListView : UserControl
    {
        /// <summary>
        /// Each name is handed to DependencyProperty.Register and must equal its wrapper's name,
        /// because XAML resolves attributes through the wrapper but stores values in the registered
        /// property.
        /// </summary>
        public const string VisibilityVerticalScrollBarPropertyName = "VisibilityVerticalScrollBar";
        public const string PaddingItemPropertyName = "PaddingItem";
        public const string MarginItemPropertyName = "MarginItem";
        public const string OnClickItemCommandPropertyName = "OnClickItemCommand";
        public const string TextRightHorizontalAlignmentPropertyName = "TextRightHorizontalAlignment";
        public const string TextMiddleHorizontalAlignmentPropertyName = "TextMiddleHorizontalAlignment";
        public const string TextLeftHorizontalAlignmentPropertyName = "TextLeftHorizontalAlignment";
        public const string CornerRadiusItemPropertyName = "CornerRadiusItem";
        public const string TextRightFontSizePropertyName = "TextRightFontSize";
        public const string TextMiddleFontSizePropertyName = "TextMiddleFontSize";
        public const string TextLeftFontSizePropertyName = "TextLeftFontSize";
        public const string TextRightForegroundPropertyName = "TextRightForeground";
        public const string TextMiddleForegroundPropertyName = "TextMiddleForeground";
        public const string TextLeftForegroundPropertyName = "TextLeftForeground";
        public const string IconeMiddleForegroundPropertyName = "IconeMiddleForeground";
        public const string IconeMiddleFontSizePropertyName = "IconeMiddleFontSize";
        public const string ItemSourcePropertyName = "ItemSource";
        public const string BorderBrushItemPropertyName = "BorderBrushItem";
        public const string BorderThicknessItemPropertyName = "BorderThicknessItem";


        #region Dependency Properties
        /// <summary>
        /// As a ScrollBarVisibility, Hidden differs from Disabled: it hides the bar but still lets
        /// the content scroll, for example with the mouse wheel.
        /// </summary>
        public static readonly DependencyProperty VisibilityVerticalScrollBarProperty = DependencyProperty.Register(VisibilityVerticalScrollBarPropertyName, typeof(ScrollBarVisibility), typeof(ListView), new UIPropertyMetadata(ScrollBarVisibility.Hidden));
        /// <summary>
        /// Thickness is a value type, so each read yields a copy, and one control's padding never
        /// leaks to another.
        /// </summary>
        public static readonly DependencyProperty PaddingItemProperty = DependencyProperty.Register(PaddingItemPropertyName, typeof(Thickness), typeof(ListView), new UIPropertyMetadata(new Thickness(0.0)));
        public static readonly DependencyProperty MarginItemProperty = DependencyProperty.Register(MarginItemPropertyName, typeof(Thickness), typeof(ListView), new UIPropertyMetadata(new Thickness(0.0)));
        /// <summary>
        /// Registered with no default, so the command is null until the host sets or binds one.
        /// </summary>
        public static readonly DependencyProperty OnClickItemCommandProperty = DependencyProperty.Register(OnClickItemCommandPropertyName, typeof(ICommand), typeof(ListView), new UIPropertyMetadata());
        /// <summary>
        /// Each column's text defaults to its own side: the left column is Left, the middle Center
        /// and the right Right.
        /// </summary>
        public static readonly DependencyProperty TextRightHorizontalAlignmentProperty = DependencyProperty.Register(TextRightHorizontalAlignmentPropertyName, typeof(HorizontalAlignment), typeof(ListView), new UIPropertyMetadata(HorizontalAlignment.Right));
        public static readonly DependencyProperty TextMiddleHorizontalAlignmentProperty = DependencyProperty.Register(TextMiddleHorizontalAlignmentPropertyName, typeof(HorizontalAlignment), typeof(ListView), new UIPropertyMetadata(HorizontalAlignment.Center));
        public static readonly DependencyProperty TextLeftHorizontalAlignmentProperty = DependencyProperty.Register(TextLeftHorizontalAlignmentPropertyName, typeof(HorizontalAlignment), typeof(ListView), new UIPropertyMetadata(HorizontalAlignment.Left));
        /// <summary>
        /// A plain double rather than a CornerRadius, so one number describes the rounding. The
        /// default must be written 15.0: Register rejects a default whose type differs from the
        /// property type, and an int 15 would throw when the class is first loaded.
        /// </summary>
        public static readonly DependencyProperty CornerRadiusItemProperty = DependencyProperty.Register(CornerRadiusItemPropertyName, typeof(double), typeof(ListView), new UIPropertyMetadata(15.0));
        /// <summary>
        /// All three text sizes and the icon size default to 20.0, again written as doubles to
        /// match the registered type.
        /// </summary>
        public static readonly DependencyProperty TextRightFontSizeProperty = DependencyProperty.Register(TextRightFontSizePropertyName, typeof(double), typeof(ListView), new UIPropertyMetadata(20.0));
        public static readonly DependencyProperty TextMiddleFontSizeProperty = DependencyProperty.Register(TextMiddleFontSizePropertyName, typeof(double), typeof(ListView), new UIPropertyMetadata(20.0));
        public static readonly DependencyProperty TextLeftFontSizeProperty = DependencyProperty.Register(TextLeftFontSizePropertyName, typeof(double), typeof(ListView), new UIPropertyMetadata(20.0));
        /// <summary>
        /// Typed as SolidColorBrush, so gradient or image brushes are rejected. The Brushes
        /// defaults are frozen shared objects, so assign a new brush rather than changing the
        /// default's Color.
        /// </summary>
        public static readonly DependencyProperty TextRightForegroundProperty = DependencyProperty.Register(TextRightForegroundPropertyName, typeof(SolidColorBrush), typeof(ListView), new UIPropertyMetadata(System.Windows.Media.Brushes.Black));
        public static readonly DependencyProperty TextMiddleForegroundProperty = DependencyProperty.Register(TextMiddleForegroundPropertyName, typeof(SolidColorBrush), typeof(ListView), new UIPropertyMetadata(System.Windows.Media.Brushes.Black));
        public static readonly DependencyProperty TextLeftForegroundProperty = DependencyProperty.Register(TextLeftForegroundPropertyName, typeof(SolidColorBrush), typeof(ListView), new UIPropertyMetadata(System.Windows.Media.Brushes.Black));
        /// <summary>
        /// Unlike the black text defaults, the icon brush starts Transparent, so a caller who wants
        /// a visible icon color must set it.
        /// </summary>
        public static readonly DependencyProperty IconeMiddleForegroundProperty = DependencyProperty.Register(IconeMiddleForegroundPropertyName, typeof(SolidColorBrush), typeof(ListView), new UIPropertyMetadata(System.Windows.Media.Brushes.Transparent));
        public static readonly DependencyProperty IconeMiddleFontSizeProperty = DependencyProperty.Register(IconeMiddleFontSizePropertyName, typeof(double), typeof(ListView), new UIPropertyMetadata(20.0));
        /// <summary>
        /// Typed as a List of the model rows, default null. List&lt;T&gt; raises no change
        /// notifications, so rows added to a list already assigned stay unseen until a new list is
        /// assigned.
        /// </summary>
        public static readonly DependencyProperty ItemSourceProperty = DependencyProperty.Register(ItemSourcePropertyName, typeof(List<ListViewItem>), typeof(ListView), new UIPropertyMetadata(null));
        /// <summary>
        /// The item border defaults to a red brush, 2.0 thick; BorderThicknessItem is a single
        /// double rather than a Thickness.
        /// </summary>
        public static readonly DependencyProperty BorderBrushItemProperty = DependencyProperty.Register(BorderBrushItemPropertyName, typeof(SolidColorBrush), typeof(ListView), new UIPropertyMetadata(System.Windows.Media.Brushes.Red));
        public static readonly DependencyProperty BorderThicknessItemProperty = DependencyProperty.Register(BorderThicknessItemPropertyName, typeof(double), typeof(ListView), new UIPropertyMetadata(2.0));

        #endregion

        /// <summary>
        /// The wrappers only forward to GetValue and SetValue. Bindings bypass them, so behavior
        /// placed in a setter would not run for bound values.
        /// </summary>
        public ScrollBarVisibility VisibilityVerticalScrollBar
        {
            get { return (ScrollBarVisibility)GetValue(VisibilityVerticalScrollBarProperty); }
            set { this.SetValue(VisibilityVerticalScrollBarProperty, value); }
        }

        public Thickness PaddingItem
        {
            get { return (Thickness)GetValue(PaddingItemProperty); }
            set { this.SetValue(PaddingItemProperty, value); }
        }

        public Thickness MarginItem
        {
            get { return (Thickness)GetValue(MarginItemProperty); }
            set { this.SetValue(MarginItemProperty, value); }
        }

        /// <summary>
        /// The command object comes from the host; this control neither creates nor checks it, so
        /// the value may be null.
        /// </summary>
        public ICommand OnClickItemCommand
        {
            get { return (ICommand)GetValue(OnClickItemCommandProperty); }
            set { this.SetValue(OnClickItemCommandProperty, value); }
        }

        public HorizontalAlignment TextRightHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(TextRightHorizontalAlignmentProperty); }
            set { this.SetValue(TextRightHorizontalAlignmentProperty, value); }
        }

        public HorizontalAlignment TextMiddleHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(TextMiddleHorizontalAlignmentProperty); }
            set { this.SetValue(TextMiddleHorizontalAlignmentProperty, value); }
        }

        public HorizontalAlignment TextLeftHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(TextLeftHorizontalAlignmentProperty); }
            set { this.SetValue(TextLeftHorizontalAlignmentProperty, value); }
        }

        /// <summary>
        /// The cast is sound because Register's type check keeps non-double values out of this
        /// property.
        /// </summary>
        public double CornerRadiusItem
        {
            get { return (double)GetValue(CornerRadiusItemProperty); }
            set { this.SetValue(CornerRadiusItemProperty, value); }
        }

        public double TextRightFontSize
        {
            get { return (double)GetValue(TextRightFontSizeProperty); }
            set { this.SetValue(TextRightFontSizeProperty, value); }
        }

        public double TextMiddleFontSize
        {
            get { return (double)GetValue(TextMiddleFontSizeProperty); }
            set { this.SetValue(TextMiddleFontSizeProperty, value); }
        }

        public double TextLeftFontSize
        {
            get { return (double)GetValue(TextLeftFontSizeProperty); }
            set { this.SetValue(TextLeftFontSizeProperty, value); }
        }

        public SolidColorBrush TextRightForeground
        {
            get { return (SolidColorBrush)GetValue(TextRightForegroundProperty); }
            set { this.SetValue(TextRightForegroundProperty, value); }
        }

        public SolidColorBrush TextMiddleForeground
        {
            get { return (SolidColorBrush)GetValue(TextMiddleForegroundProperty); }
            set { this.SetValue(TextMiddleForegroundProperty, value); }
        }

        public SolidColorBrush TextLeftForeground
        {
            get { return (SolidColorBrush)GetValue(TextLeftForegroundProperty); }
            set { this.SetValue(TextLeftForegroundProperty, value); }
        }

        public SolidColorBrush IconeMiddleForeground
        {
            get { return (SolidColorBrush)GetValue(IconeMiddleForegroundProperty); }
            set { this.SetValue(IconeMiddleForegroundProperty, value); }
        }

        public double IconeMiddleFontSize
        {
            get { return (double)GetValue(IconeMiddleFontSizeProperty); }
            set { this.SetValue(IconeMiddleFontSizeProperty, value); }
        }

        /// <summary>
        /// Returns the same list instance that was assigned, not a copy, so edits made through it
        /// change the caller's list.
        /// </summary>
        public List<ListViewItem> ItemSource
        {
            get { return (List<ListViewItem>)GetValue(ItemSourceProperty); }
            set { this.SetValue(ItemSourceProperty, value); }
        }

        public SolidColorBrush BorderBrushItem
        {
            get { return (SolidColorBrush)GetValue(BorderBrushItemProperty); }
            set { this.SetValue(BorderBrushItemProperty, value); }
        }

        public double BorderThicknessItem
        {
            get { return (double)GetValue(BorderThicknessItemProperty); }
            set { this.SetValue(BorderThicknessItemProperty, value); }
        }


        /// <summary>
        /// InitializeComponent loads the markup and creates the named children, so no code that
        /// touches them may run before it.
        /// </summary>
        public ListView()
        {
            this.InitializeComponent();
        }

    }
}
