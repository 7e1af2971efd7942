/*
 * Defines a clickable summary tile as a user control configured entirely through dependency
 * properties. These cover the main text, icon, information and extra-data strings, foreground and
 * border brushes, and an EstMeteo flag. The tile also has five command slots, each paired with a
 * parameter: a table pop-up, a company-cost detail, the Retraite and Prevoyance Meteo pop-ups, and
 * a generic tile action. The code-behind only registers and wraps these properties. It neither
 * invokes any command nor ties a command to its parameter, so the host decides which pairs to set
 * and how clicks reach them.
 */
using Welvovo.Model.Entity;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour ucCaseBoutonResume.xaml
    /// </summary>
    public partial class ucCaseBoutonResume : UserControl
    {
        /// <summary>
        /// InitializeComponent loads the markup. The x:Name CaseBoutonResume declared there names
        /// this control instance and is distinct from the class name ucCaseBoutonResume.
        /// </summary>
        public ucCaseBoutonResume ( )
        {
            this.InitializeComponent ( );
        }

        #region Dependency Properties

        /// <summary>
        /// Each PropertyName constant equals the name passed to Register, and WPF expects that name
        /// to match the wrapper property. The constant, the registered name and the wrapper must
        /// therefore change together.
        /// </summary>
        public const string TextPrincipalCasePropertyName = "TextPrincipalCase";

        /// <summary>
        /// The four text properties default to null, not string.Empty, so code that reads them gets
        /// null for a missing value.
        /// </summary>
        public static readonly DependencyProperty TextPrincipalCaseProperty = DependencyProperty.Register ( TextPrincipalCasePropertyName, typeof ( string ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        /// <summary>
        /// Like every wrapper here, this one only calls GetValue and SetValue. XAML and bindings
        /// bypass it and call SetValue directly, so logic added to a setter would not run for them.
        /// </summary>
        public string TextPrincipalCase
        {
            get
            { 
                return ( string )GetValue ( TextPrincipalCaseProperty ); 
            }
            set 
            { 
                SetValue ( TextPrincipalCaseProperty, value ); 
            }
        }

        public const string IconCasePropertyName = "IconCase";

        /// <summary>
        /// IconCase is held as a string, not an ImageSource. Nothing here converts it, so how it
        /// becomes an icon depends on whatever reads it.
        /// </summary>
        public static readonly DependencyProperty IconCaseProperty = DependencyProperty.Register ( IconCasePropertyName, typeof ( string ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public string IconCase
        {
            get
            { 
                return ( string )GetValue ( IconCaseProperty ); 
            }
            set 
            { 
                SetValue ( IconCaseProperty, value ); 
            }
        }

        public const string InformationCasePropertyName = "InformationCase";

        /// <summary>
        /// The information text is null by default, and this class applies no formatting or length
        /// limit to it.
        /// </summary>
        public static readonly DependencyProperty InformationCaseProperty = DependencyProperty.Register ( InformationCasePropertyName, typeof ( string ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public string InformationCase
        {
            get
            { 
                return ( string )GetValue ( InformationCaseProperty ); 
            }
            set 
            { 
                SetValue ( InformationCaseProperty, value ); 
            }
        }

        public const string DonneeSupplementairePropertyName = "DonneeSupplementaire";

        /// <summary>
        /// Free-form extra text. Like the other strings, it is only stored here, never validated or
        /// formatted.
        /// </summary>
        public static readonly DependencyProperty DonneeSupplementaireProperty = DependencyProperty.Register ( DonneeSupplementairePropertyName, typeof ( string ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        public string DonneeSupplementaire
        {
            get
            { 
                return ( string )GetValue ( DonneeSupplementaireProperty ); 
            }
            set 
            { 
                SetValue ( DonneeSupplementaireProperty, value ); 
            }
        }

        public const string CouleurForegroundCasePropertyName = "CouleurForegroundCase";

        /// <summary>
        /// Typed SolidColorBrush rather than Brush, so only solid colours can be assigned; gradient
        /// or image brushes fail the property's type check. It is null by default, so an unset tile
        /// gets no colour from this property.
        /// </summary>
        public static readonly DependencyProperty CouleurForegroundCaseProperty = DependencyProperty.Register ( CouleurForegroundCasePropertyName, typeof ( SolidColorBrush ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        /// <summary>
        /// The getter only casts the stored value, so it returns null when the property is unset
        /// rather than throwing.
        /// </summary>
        public SolidColorBrush CouleurForegroundCase
        {
            get
            { 
                return ( SolidColorBrush )GetValue ( CouleurForegroundCaseProperty ); 
            }
            set 
            { 
                SetValue ( CouleurForegroundCaseProperty, value ); 
            }
        }

        public const string CouleurBorderCasePropertyName = "CouleurBorderCase";

        /// <summary>
        /// The border colour follows the same rules as the foreground: solid brushes only, and null
        /// when unset.
        /// </summary>
        public static readonly DependencyProperty CouleurBorderCaseProperty = DependencyProperty.Register ( CouleurBorderCasePropertyName, typeof ( SolidColorBrush ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public SolidColorBrush CouleurBorderCase
        {
            get
            { 
                return ( SolidColorBrush )GetValue ( CouleurBorderCaseProperty ); 
            }
            set 
            { 
                SetValue ( CouleurBorderCaseProperty, value ); 
            }
        }

        public const string EstMeteoPropertyName = "EstMeteo";

        /// <summary>
        /// A plain flag with no change callback; nothing in this class reacts when it changes.
        /// </summary>
        public static readonly DependencyProperty EstMeteoProperty = DependencyProperty.Register ( EstMeteoPropertyName, typeof ( bool ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( false ) );
        
        public bool EstMeteo
        {
            get
            { 
                return ( bool )GetValue ( EstMeteoProperty ); 
            }
            set 
            { 
                SetValue ( EstMeteoProperty, value ); 
            }
        }

        public const string OpenPopupTableauCommandPropertyName = "OpenPopupTableauCommand";

        /// <summary>
        /// The command and its TypeTableau parameter live in separate properties. This class never
        /// passes one to the other, so the host or the markup must pair them when the command is
        /// invoked.
        /// </summary>
        public static readonly DependencyProperty OpenPopupTableauCommandProperty = DependencyProperty.Register ( OpenPopupTableauCommandPropertyName, typeof ( ICommand ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public ICommand OpenPopupTableauCommand
        {
            get
            { 
                return ( ICommand )GetValue ( OpenPopupTableauCommandProperty ); 
            }
            set 
            { 
                SetValue ( OpenPopupTableauCommandProperty, value ); 
            }
        }

        public const string ParametrePopupTableauCommandPropertyName = "ParametrePopupTableauCommand";

        /// <summary>
        /// Carries the TypeTableau value intended as the argument for OpenPopupTableauCommand.
        /// </summary>
        public static readonly DependencyProperty ParametrePopupTableauCommandProperty = DependencyProperty.Register ( ParametrePopupTableauCommandPropertyName, typeof ( TypeTableau ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( default ( TypeTableau ) ) );
        
        public TypeTableau ParametrePopupTableauCommand
        {
            get
            { 
                return ( TypeTableau )GetValue ( ParametrePopupTableauCommandProperty ); 
            }
            set 
            { 
                SetValue ( ParametrePopupTableauCommandProperty, value ); 
            }
        }

        public const string OpenDetailCoutEntreprisePropertyName = "OpenDetailCoutEntreprise";

        /// <summary>
        /// Command slot for the company-cost detail; it stays null until the host supplies one.
        /// </summary>
        public static readonly DependencyProperty OpenDetailCoutEntrepriseProperty = DependencyProperty.Register ( OpenDetailCoutEntreprisePropertyName, typeof ( ICommand ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        public ICommand OpenDetailCoutEntreprise
        {
            get
            { 
                return ( ICommand )GetValue ( OpenDetailCoutEntrepriseProperty ); 
            }
            set 
            { 
                SetValue ( OpenDetailCoutEntrepriseProperty, value ); 
            }
        }

        public const string OpenDetailCoutEntrepriseParameterPropertyName = "OpenDetailCoutEntrepriseParameter";

        /// <summary>
        /// The Hypothese intended for OpenDetailCoutEntreprise. The type comes from
        /// Welvovo.Model.Entity, and the property reads as null when unset.
        /// </summary>
        public static readonly DependencyProperty OpenDetailCoutEntrepriseParameterProperty = DependencyProperty.Register ( OpenDetailCoutEntrepriseParameterPropertyName, typeof ( Hypothese ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        public Hypothese OpenDetailCoutEntrepriseParameter
        {
            get
            { 
                return ( Hypothese )GetValue ( OpenDetailCoutEntrepriseParameterProperty ); 
            }
            set 
            { 
                SetValue ( OpenDetailCoutEntrepriseParameterProperty, value ); 
            }
        }

        public const string OpenPopupMeteoPrestationsRetraitePropertyName = "OpenPopupMeteoPrestationsRetraite";

        /// <summary>
        /// Command slot for the Retraite Meteo pop-up. Its parameter below is also a Hypothese, so
        /// the same object can feed both this command and the cost-detail command.
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsRetraiteProperty = DependencyProperty.Register ( OpenPopupMeteoPrestationsRetraitePropertyName, typeof ( ICommand ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        public ICommand OpenPopupMeteoPrestationsRetraite
        {
            get
            { 
                return ( ICommand )GetValue ( OpenPopupMeteoPrestationsRetraiteProperty ); 
            }
            set 
            { 
                SetValue ( OpenPopupMeteoPrestationsRetraiteProperty, value ); 
            }
        }

        public const string OpenPopupMeteoPrestationsRetraiteParameterPropertyName = "OpenPopupMeteoPrestationsRetraiteParameter";

        /// <summary>
        /// Null when unset, like the other Hypothese parameter.
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsRetraiteParameterProperty = DependencyProperty.Register ( OpenPopupMeteoPrestationsRetraiteParameterPropertyName, typeof ( Hypothese ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        public Hypothese OpenPopupMeteoPrestationsRetraiteParameter
        {
            get
            { 
                return ( Hypothese )GetValue ( OpenPopupMeteoPrestationsRetraiteParameterProperty ); 
            }
            set 
            { 
                SetValue ( OpenPopupMeteoPrestationsRetraiteParameterProperty, value ); 
            }
        }
        
        public const string OpenPopupMeteoPrestationsPrevoyancePropertyName = "OpenPopupMeteoPrestationsPrevoyance";

        /// <summary>
        /// The Prevoyance counterpart of the Retraite pop-up command; it is also null until set.
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsPrevoyanceProperty = DependencyProperty.Register ( OpenPopupMeteoPrestationsPrevoyancePropertyName, typeof ( ICommand ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public ICommand OpenPopupMeteoPrestationsPrevoyance
        {
            get
            { 
                return ( ICommand )GetValue ( OpenPopupMeteoPrestationsPrevoyanceProperty ); 
            }
            set 
            { 
                SetValue ( OpenPopupMeteoPrestationsPrevoyanceProperty, value ); 
            }
        }

        public const string OpenPopupMeteoPrestationsPrevoyanceParameterPropertyName = "OpenPopupMeteoPrestationsPrevoyanceParameter";

        public static readonly DependencyProperty OpenPopupMeteoPrestationsPrevoyanceParameterProperty = DependencyProperty.Register ( OpenPopupMeteoPrestationsPrevoyanceParameterPropertyName, typeof ( object ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public object OpenPopupMeteoPrestationsPrevoyanceParameter
        {
            get
            { 
                return GetValue ( OpenPopupMeteoPrestationsPrevoyanceParameterProperty ); 
            }
            set 
            { 
                SetValue ( OpenPopupMeteoPrestationsPrevoyanceParameterProperty, value ); 
            }
        }

        public const string CaseBoutonResumeCommandPropertyName = "CaseBoutonResumeCommand";

        /// <summary>
        /// Generic tile command, separate from the four specific ones. Setting it neither clears
        /// nor replaces them, so several commands can be set at once.
        /// </summary>
        public static readonly DependencyProperty CaseBoutonResumeCommandProperty = DependencyProperty.Register ( CaseBoutonResumeCommandPropertyName, typeof ( ICommand ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );

        public ICommand CaseBoutonResumeCommand
        {
            get
            { 
                return ( ICommand )GetValue ( CaseBoutonResumeCommandProperty ); 
            }
            set 
            { 
                SetValue ( CaseBoutonResumeCommandProperty, value ); 
            }
        }

        public const string CaseBoutonResumeCommandParameterPropertyName = "CaseBoutonResumeCommandParameter";

        /// <summary>
        /// Typed object, so any argument fits. Unlike the navigation button's parameter, it
        /// defaults to null rather than string.Empty.
        /// </summary>
        public static readonly DependencyProperty CaseBoutonResumeCommandParameterProperty = DependencyProperty.Register ( CaseBoutonResumeCommandParameterPropertyName, typeof ( object ), typeof ( ucCaseBoutonResume ), new UIPropertyMetadata ( null ) );
        
        /// <summary>
        /// Returned without a cast, since the property accepts any object.
        /// </summary>
        public object CaseBoutonResumeCommandParameter
        {
            get
            { 
                return GetValue ( CaseBoutonResumeCommandParameterProperty ); 
            }
            set 
            { 
                SetValue ( CaseBoutonResumeCommandParameterProperty, value ); 
            }
        }

        #endregion Dependency Properties
    }
}
