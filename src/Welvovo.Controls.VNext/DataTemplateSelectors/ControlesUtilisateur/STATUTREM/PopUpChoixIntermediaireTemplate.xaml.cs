/*
 * Defines a choice card for a pop-up as a user control whose whole state is six dependency
 * properties: title, subtitle, image, action text, and background and foreground brushes. A host
 * sets or binds these for each card. The code-behind holds no fields or logic of its own, so every
 * value is stored only in these properties, and any property left unset falls back to its
 * registered default.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
	/// <summary>
	/// Logique d'interaction pour PopUpChoixIntermediaireTemplate.xaml
	/// </summary>
	public partial class PopUpChoixIntermediaireTemplate : UserControl
    {
        /// <summary>
        /// InitializeComponent loads the markup and builds the element tree, so it has to stay the
        /// first statement; nothing may touch the tree before it exists.
        /// </summary>
        public PopUpChoixIntermediaireTemplate ( )
        {
            this.InitializeComponent ( );
        }

        public const string TitreChoixPropertyName = "TitreChoix";

		/// <summary>
		/// The text properties default to string.Empty rather than null, so a card with no title
		/// reads as an empty string, not as null.
		/// </summary>
		public static readonly DependencyProperty TitreChoixProperty = DependencyProperty.Register ( TitreChoixPropertyName, typeof ( string ), typeof ( PopUpChoixIntermediaireTemplate ), new UIPropertyMetadata ( string.Empty ) );

		public string TitreChoix
		{
			get
			{ 
                return ( string )GetValue ( TitreChoixProperty ); 
            }
			set 
            { 
                SetValue ( TitreChoixProperty, value ); 
            }
		}

        public const string SousTitreChoixPropertyName = "SousTitreChoix";

        public static readonly DependencyProperty SousTitreChoixProperty = DependencyProperty.Register ( SousTitreChoixPropertyName, typeof ( string ), typeof ( PopUpChoixIntermediaireTemplate ), new UIPropertyMetadata ( string.Empty ) );

        public string SousTitreChoix
        {
            get
            { 
                return ( string )GetValue ( SousTitreChoixProperty ); 
            }
            set 
            { 
                SetValue ( SousTitreChoixProperty, value ); 
            }
        }

        public const string ImageChoixPropertyName = "ImageChoix";

        /// <summary>
        /// There is no default image: an unset card yields a null ImageSource, so anything reading
        /// this property gets null.
        /// </summary>
        public static readonly DependencyProperty ImageChoixProperty = DependencyProperty.Register ( ImageChoixPropertyName, typeof ( ImageSource ), typeof ( PopUpChoixIntermediaireTemplate ), new UIPropertyMetadata ( null ) );

        public ImageSource ImageChoix
        {
            get
            { 
                return ( ImageSource )GetValue ( ImageChoixProperty ); 
            }
            set 
            { 
                SetValue ( ImageChoixProperty, value ); 
            }
        }

        public const string ActionContentChoixPropertyName = "ActionContentChoix";

        /// <summary>
        /// Holds only the action's text as a string. The card exposes no command property, so any
        /// click behaviour has to come from the host.
        /// </summary>
        public static readonly DependencyProperty ActionContentChoixProperty = DependencyProperty.Register ( ActionContentChoixPropertyName, typeof ( string ), typeof ( PopUpChoixIntermediaireTemplate ), new UIPropertyMetadata ( string.Empty ) );

        public string ActionContentChoix
        {
            get
            { 
                return ( string )GetValue ( ActionContentChoixProperty ); 
            }
            set 
            { 
                SetValue ( ActionContentChoixProperty, value ); 
            }
        }

        public const string BackgroundBrushChoixPropertyName = "BackgroundBrushChoix";

        /// <summary>
        /// The default dark background pairs with the white foreground below. Brushes.Black and
        /// Brushes.White are frozen shared brushes, so a host that wants another colour must assign
        /// a new brush rather than modify the default.
        /// </summary>
        public static readonly DependencyProperty BackgroundBrushChoixProperty = DependencyProperty.Register ( BackgroundBrushChoixPropertyName, typeof ( Brush ), typeof ( PopUpChoixIntermediaireTemplate ), new UIPropertyMetadata ( Brushes.Black ) );

        public Brush BackgroundBrushChoix
        {
            get
            { 
                return ( Brush )GetValue ( BackgroundBrushChoixProperty ); 
            }
            set 
            { 
                SetValue ( BackgroundBrushChoixProperty, value ); 
            }
        }

        public const string ForegroundBrushChoixPropertyName = "ForegroundBrushChoix";

        public static readonly DependencyProperty ForegroundBrushChoixProperty = DependencyProperty.Register ( ForegroundBrushChoixPropertyName, typeof ( Brush ), typeof ( PopUpChoixIntermediaireTemplate ), new UIPropertyMetadata ( Brushes.White ) );

        public Brush ForegroundBrushChoix
        {
            get
            { 
                return ( Brush )GetValue ( ForegroundBrushChoixProperty ); 
            }
            set 
            { 
                SetValue ( ForegroundBrushChoixProperty, value ); 
            }
        }
    }
}
