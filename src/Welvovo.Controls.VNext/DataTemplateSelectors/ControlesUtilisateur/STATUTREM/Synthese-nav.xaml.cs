/*
 * Describes one entry of a summary navigation bar as a user control whose markup holds a single
 * named button. All of its state lives in dependency properties that the host sets or binds: an
 * identifier, two selection flags, a caret flag and an underline flag, the label text and its
 * foreground, and a command with its parameter. The code-behind runs no logic, so selection,
 * styling and what the command does are decided entirely by the host and by whatever consumes
 * these values.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour Synthese-nav.xaml
    /// </summary>
    public partial class Synthese_nav : UserControl
    {
        /// <summary>
        /// The x:Class in the markup names Synthese_nav because a hyphen is not allowed in a C#
        /// identifier. Keep the two names in step, or the generated InitializeComponent and the
        /// synthese_nav_bt field will not match this class.
        /// </summary>
        public Synthese_nav ( )
        {
            this.InitializeComponent ( );
        }

        #region Dependency Properties

        /// <summary>
        /// Registered with an inline name instead of a constant, and with plain PropertyMetadata.
        /// It is stored separately from IsSelected, so setting one never changes the other.
        /// </summary>
        public static readonly DependencyProperty EstSelectionneProperty = DependencyProperty.Register ( "EstSelectionne", typeof ( bool ), typeof ( Synthese_nav ), new PropertyMetadata ( false ) );

        public bool EstSelectionne
        {
            get
            { 
                return ( bool )GetValue ( EstSelectionneProperty ); 
            }
            set 
            { 
                SetValue ( EstSelectionneProperty, value ); 
            }
        }

        /// <summary>
        /// The constant lets code name the property without a string literal. Because it is a
        /// public const, its value is compiled into callers, so renaming it means rebuilding them.
        /// </summary>
        public const string IdNavPropertyName = "IdNav";

        /// <summary>
        /// Defaults to 0, so entries left without an IdNav cannot be told apart by identifier.
        /// </summary>
        public static readonly DependencyProperty IdNavProperty = DependencyProperty.Register ( IdNavPropertyName, typeof ( int ), typeof ( Synthese_nav ), new UIPropertyMetadata ( default ( int ) ) );

        public int IdNav
        {
            get
            { 
                return ( int )GetValue ( IdNavProperty ); 
            }
            set 
            { 
                SetValue ( IdNavProperty, value ); 
            }
        }

        public const string IsSelectedPropertyName = "IsSelected";

        public static readonly DependencyProperty IsSelectedProperty = DependencyProperty.Register ( IsSelectedPropertyName, typeof ( bool ), typeof ( Synthese_nav ), new UIPropertyMetadata ( default ( bool ) ) );

        public bool IsSelected
        {
            get
            { 
                return ( bool )GetValue ( IsSelectedProperty ); 
            }
            set 
            { 
                SetValue ( IsSelectedProperty, value ); 
            }
        }

        public const string Caret_Right_VisibilityPropertyName = "Caret_Right_Visibility";

        /// <summary>
        /// Typed bool rather than Visibility, so binding it to an element's Visibility needs a
        /// converter. It defaults to false.
        /// </summary>
        public static readonly DependencyProperty Caret_Right_VisibilityProperty = DependencyProperty.Register ( Caret_Right_VisibilityPropertyName, typeof ( bool ), typeof ( Synthese_nav ), new UIPropertyMetadata ( default ( bool ) ) );

        public bool Caret_Right_Visibility
        {
            get
            { 
                return ( bool )GetValue ( Caret_Right_VisibilityProperty ); 
            }
            set 
            { 
                SetValue ( Caret_Right_VisibilityProperty, value ); 
            }
        }

        public const string IsUnderLinePropertyName = "IsUnderLine";

        /// <summary>
        /// The underline flag is false by default and has no link to either selection flag.
        /// </summary>
        public static readonly DependencyProperty IsUnderLineProperty = DependencyProperty.Register ( IsUnderLinePropertyName, typeof ( bool ), typeof ( Synthese_nav ), new UIPropertyMetadata ( default ( bool ) ) );

        public bool IsUnderLine
        {
            get
            { 
                return ( bool )GetValue ( IsUnderLineProperty ); 
            }
            set 
            { 
                SetValue ( IsUnderLineProperty, value ); 
            }
        }

        public const string Synthese_Nav_CommandPropertyName = "Synthese_Nav_Command";

        /// <summary>
        /// Null until the host supplies a command; nothing in this class invokes it.
        /// </summary>
        public static readonly DependencyProperty Synthese_Nav_CommandProperty = DependencyProperty.Register ( Synthese_Nav_CommandPropertyName, typeof ( ICommand ), typeof ( Synthese_nav ), new UIPropertyMetadata ( null ) );

        public ICommand Synthese_Nav_Command
        {
            get
            { 
                return ( ICommand )GetValue ( Synthese_Nav_CommandProperty ); 
            }
            set 
            { 
                SetValue ( Synthese_Nav_CommandProperty, value ); 
            }
        }

        public const string Synthese_Nav_Command_ParameterPropertyName = "Synthese_Nav_Command_Parameter";

        /// <summary>
        /// Typed object, so any value can serve as the argument. When unset it yields string.Empty
        /// rather than null, so a handler that checks for null will not detect the unset case.
        /// </summary>
        public static readonly DependencyProperty Synthese_Nav_Command_ParameterProperty = DependencyProperty.Register ( Synthese_Nav_Command_ParameterPropertyName, typeof ( object ), typeof ( Synthese_nav ), new UIPropertyMetadata ( string.Empty ) );

        public object Synthese_Nav_Command_Parameter
        {
            get
            { 
                return GetValue ( Synthese_Nav_Command_ParameterProperty ); 
            }
            set 
            { 
                SetValue ( Synthese_Nav_Command_ParameterProperty, value ); 
            }
        }

        public const string Synthese_nav_TextPropertyName = "Synthese_nav_Text";

        public static readonly DependencyProperty Synthese_nav_TextProperty = DependencyProperty.Register ( Synthese_nav_TextPropertyName, typeof ( string ), typeof ( Synthese_nav ), new UIPropertyMetadata ( string.Empty ) );

        public string Synthese_nav_Text
        {
            get
            { 
                return ( string )GetValue ( Synthese_nav_TextProperty ); 
            }
            set 
            { 
                SetValue ( Synthese_nav_TextProperty, value ); 
            }
        }

        public const string Synthese_nav_ForegroundPropertyName = "Synthese_nav_Foreground";

        /// <summary>
        /// Defaults to the frozen shared Brushes.White, so the text colour must be changed by
        /// assigning a new brush, not by modifying the default.
        /// </summary>
        public static readonly DependencyProperty Synthese_nav_ForegroundProperty = DependencyProperty.Register ( Synthese_nav_ForegroundPropertyName, typeof ( Brush ), typeof ( Synthese_nav ), new UIPropertyMetadata ( Brushes.White ) );

        public Brush Synthese_nav_Foreground
        {
            get
            { 
                return ( Brush )GetValue ( Synthese_nav_ForegroundProperty ); 
            }
            set
            { 
                SetValue ( Synthese_nav_ForegroundProperty, value ); 
            }
        }

        #endregion Dependency Properties
    }
}
