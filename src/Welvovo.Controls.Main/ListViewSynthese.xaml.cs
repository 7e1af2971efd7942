/*
 * Defines a user control whose behavior is exposed entirely as dependency properties: title,
 * toolbar font sizes, the item list, toolbar actions, visibility switches for amounts and
 * departure dates, tooltips, and three command slots. Each property is registered once as a static
 * field and wrapped by a CLR property that only calls GetValue and SetValue, so bindings and
 * styles go through the WPF property system rather than backing fields. The constructor only loads
 * the markup, which holds an empty Grid. The one derived value, AffichageBonusMalus, is computed
 * on read as the inverse of MontantVisibility.
 */
namespace Welvovo.Controls.Main
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;

    /// <summary>
    /// Interaction logic for ListViewSynthese.xaml.
    /// </summary>
    public partial class ListViewSynthese : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// These constants are the names passed to DependencyProperty.Register below. Bindings and
        /// code can refer to a property by a constant instead of repeating the string literal.
        /// </summary>
        public const string ActionVisibilityPropertyName = "ActionsVisibility";

        public const string TitlePropertyName = "Title";

        public const string ToolBarFontSizePropertyName = "ToolBarFontSize";

        public const string ToolBarFontSizeIconPropertyName = "ToolBarFontSizeIcon";

        public const string ItemsSourcePropertyName = "ItemsSource";

        public const string ToolTipVisibilityPropertyName = "ToolTipVisibility";

        public const string CalculCommandPropertyName = "CalculCommand";

        public const string ShowRevenusCommandPropertyName = "ShowRevenusCommand";

        public const string MoreCommandPropertyName = "MoreCommand";

        /// <summary>
        /// Typed as the WPF brush type, so a brush from markup or a binding can be set as the text
        /// foreground. Empty metadata makes the default null.
        /// </summary>
        public static readonly DependencyProperty TbTxLiquidationForegroundProperty = DependencyProperty.Register(
            "TbTxLiquidationForeground",
            typeof(System.Windows.Media.Brush),
            typeof(ListViewSynthese),
            new PropertyMetadata());

        /// <summary>
        /// Stored as an int rather than a Visibility, with a default of 0.
        /// </summary>
        public static readonly DependencyProperty ActionsVisibilityProperty = DependencyProperty.Register(
            ActionVisibilityPropertyName,
            typeof(int),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(0));

        /// <summary>
        /// The default is an empty string rather than null, so a Title read before any assignment
        /// never returns null.
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            TitlePropertyName,
            typeof(string),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// No default value is supplied, so ToolBarListViewActions stays null until a caller
        /// assigns a list.
        /// </summary>
        public static readonly DependencyProperty ToolBarListViewActionsProperty =
            DependencyProperty.Register("ToolBarListViewActions", typeof(IList), typeof(ListViewSynthese), new PropertyMetadata());

        public static readonly DependencyProperty ToolBarFontSizeProperty = DependencyProperty.Register(
            ToolBarFontSizePropertyName,
            typeof(double),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(Convert.ToDouble(20)));

        /// <summary>
        /// The icon size has its own property with the same 20.0 default, so text and icons can be
        /// sized independently.
        /// </summary>
        public static readonly DependencyProperty ToolBarFontSizeIconProperty = DependencyProperty.Register(
             ToolBarFontSizeIconPropertyName,
             typeof(double),
             typeof(ListViewSynthese),
             new UIPropertyMetadata(Convert.ToDouble(20)));

        /// <summary>
        /// ItemsSource has no default, so it reads null until bound or set.
        /// </summary>
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(
            ItemsSourcePropertyName,
            typeof(IList),
            typeof(ListViewSynthese),
            new UIPropertyMetadata());

        /// <summary>
        /// AffichageBonusMalus is derived from this value, so changing it also flips which of the
        /// two displays applies.
        /// </summary>
        public static readonly DependencyProperty MontantVisibilityProperty = DependencyProperty.Register(
            "MontantVisibility",
            typeof(Visibility),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(Visibility.Visible, OnMontantVisibilityChanged));

        /// <summary>
        /// Uses plain PropertyMetadata rather than UIPropertyMetadata. The default is Visible.
        /// </summary>
        public static readonly DependencyProperty AffichageDateDepartProperty = DependencyProperty.Register(
            "AffichageDateDepart",
            typeof(Visibility),
            typeof(ListViewSynthese),
            new PropertyMetadata(Visibility.Visible));

        /**
           * Permet d'actir ou de désactiver (visibility) l'affichage des tooltip au niveau de la gird
           **/

        public static readonly DependencyProperty ToolTipVisibilityProperty = DependencyProperty.Register(
            ToolTipVisibilityPropertyName,
            typeof(bool),
            typeof(ListViewSynthese),
            new UIPropertyMetadata());

        /// <summary>
        /// This and the next two command properties default to null, so a caller that never assigns
        /// them reads null.
        /// </summary>
        public static readonly DependencyProperty CalculCommandProperty = DependencyProperty.Register(
            CalculCommandPropertyName,
            typeof(ICommand),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(null));

        public static readonly DependencyProperty ShowRevenusCommandProperty =
            DependencyProperty.Register(
            ShowRevenusCommandPropertyName,
            typeof(ICommand),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(null));

        public static readonly DependencyProperty MoreCommandProperty =
            DependencyProperty.Register(
            MoreCommandPropertyName,
            typeof(ICommand),
            typeof(ListViewSynthese),
            new UIPropertyMetadata(null));

        /// <summary>
        /// InitializeComponent loads the markup. It must run before the named Grid
        /// UcListViewSynthese is usable.
        /// </summary>
        public ListViewSynthese()
        {
            this.InitializeComponent();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private static void OnMontantVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (ListViewSynthese)d;
            var handler = control.PropertyChanged;
            if (handler != null)
            {
                handler(control, new PropertyChangedEventArgs("AffichageBonusMalus"));
            }
        }

        /// <summary>
        /// The cast succeeds because registration constrains stored values to System.Windows.Media.Brush
        /// or null.
        /// </summary>
        public System.Windows.Media.Brush TbTxLiquidationForeground
        {
            get
            {
                return (System.Windows.Media.Brush)this.GetValue(TbTxLiquidationForegroundProperty);
            }

            set
            {
                this.SetValue(TbTxLiquidationForegroundProperty, value);
            }
        }

        /// <summary>
        /// Reads and writes the property registered under the name ActionsVisibility.
        /// </summary>
        public int ActionsVisibility
        {
            get
            {
                return (int)this.GetValue(ActionsVisibilityProperty);
            }

            set
            {
                this.SetValue(ActionsVisibilityProperty, value);
            }
        }

        public string Title
        {
            get
            {
                return (string)this.GetValue(TitleProperty);
            }

            set
            {
                this.SetValue(TitleProperty, value);
            }
        }

        /// <summary>
        /// Returns null when nothing has been assigned, because the registration has no default.
        /// </summary>
        public System.Collections.IList ToolBarListViewActions
        {
            get
            {
                return (System.Collections.IList)this.GetValue(ToolBarListViewActionsProperty);
            }
            set
            {
                this.SetValue(ToolBarListViewActionsProperty, value);
            }
        }

        /// <summary>
        /// Getting and setting through GetValue/SetValue lets a binding or style on
        /// ToolBarFontSizeProperty take precedence over the 20.0 default.
        /// </summary>
        public double ToolBarFontSize
        {
            get
            {
                return (double)this.GetValue(ToolBarFontSizeProperty);
            }

            set
            {
                this.SetValue(ToolBarFontSizeProperty, value);
            }
        }

        public double ToolBarFontSizeIcon
        {
            get
            {
                return (double)this.GetValue(ToolBarFontSizeIconProperty);
            }

            set
            {
                this.SetValue(ToolBarFontSizeIconProperty, value);
            }
        }

        /// <summary>
        ///  Provider List view source 
        /// </summary>
        public System.Collections.IList ItemsSource
        {
            get
            {
                // The cast to IList succeeds because registration only allows IList values or
                // null.
                return (IList)this.GetValue(ItemsSourceProperty);
            }

            set
            {
                this.SetValue(ItemsSourceProperty, value);
            }
        }

        public Visibility MontantVisibility
        {
            get
            {
                return (Visibility)this.GetValue(MontantVisibilityProperty);
            }

            set
            {
                this.SetValue(MontantVisibilityProperty, value);
            }
        }

        /// <summary>
        /// This property is computed and not registered, so it cannot be set or styled. Each read
        /// recomputes it from MontantVisibility.
        /// </summary>
        public Visibility AffichageBonusMalus
        {
            get
            {
                // Hidden and Collapsed both count as not visible. With MontantVisibility set to
                // Hidden, the result is Visible. With the default Visible, the result is
                // Collapsed.
                if (this.MontantVisibility != Visibility.Visible)
                {
                    return Visibility.Visible;
                }
                else
                {
                    // Collapsed rather than Hidden, so the bonus/malus display takes no layout
                    // space while amounts are shown.
                    return Visibility.Collapsed;
                }
            }
        }

        public Visibility AffichageDateDepart
        {
            get
            {
                // Holds whatever Visibility the caller set, Visible by default. Unlike
                // AffichageBonusMalus, nothing here derives it from another property.
                return (Visibility)this.GetValue(AffichageDateDepartProperty);
            }

            set
            {
                this.SetValue(AffichageDateDepartProperty, value);
            }
        }

        /// <summary>
        /// Permet d'actir ou de désactiver (visibility) l'affichage des tooltip au niveau de la gird.
        /// </summary>
        public bool ToolTipVisibility
        {
            get
            {
                // The unboxing cast to bool works even when unset, because a value-type property
                // without an explicit default falls back to false.
                return (bool)this.GetValue(ToolTipVisibilityProperty);
            }

            set
            {
                this.SetValue(ToolTipVisibilityProperty, value);
            }
        }

        /// <summary>
        /// Gets or sets commande de calul icon.
        /// </summary>
        public ICommand CalculCommand
        {
            get
            {
                // Returns null when no command is assigned. Code that executes it must check for
                // null first.
                return (ICommand)this.GetValue(CalculCommandProperty);
            }

            set
            {
                this.SetValue(CalculCommandProperty, value);
            }
        }

        /// <summary>
        ///  Gets or sets show revenus command.
        /// </summary>
        public ICommand ShowRevenusCommand
        {
            get
            {
                // Same null default as CalculCommand. The getter returns whatever ICommand
                // instance was assigned or bound.
                return (ICommand)this.GetValue(ShowRevenusCommandProperty);
            }

            set
            {
                this.SetValue(ShowRevenusCommandProperty, value);
            }
        }

        /// <summary>
        /// Gets or sets more command.
        /// </summary>
        public ICommand MoreCommand
        {
            get
            {
                // Like the other two commands, the getter returns the assigned ICommand or null.
                return (ICommand)this.GetValue(MoreCommandProperty);
            }

            set
            {
                this.SetValue(MoreCommandProperty, value);
            }
        }

    }
}
