/*
 * Carries two dependency properties, the director's StatutSocial and an active flag, for a host to
 * set or bind. The code-behind only registers them and reads or writes them through GetValue and
 * SetValue. No change callback links the two, so each can change without affecting the other.
 */
using Welvovo.Model.STATUTREM;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
	/// <summary>
	/// Logique d'interaction pour LabelStatutSocial.xaml
	/// </summary>
	public partial class LabelStatutSocial : UserControl
	{
        public LabelStatutSocial ( )
        {
            this.InitializeComponent ( );
        }

        public const string StatutDirigeantPropertyName = "StatutDirigeant";

		/// <summary>
		/// Defaults to default(StatutSocial), the enum's zero value, whereas the badge control
		/// defaults to StatutSocial.TNS.
		/// </summary>
		public static readonly DependencyProperty StatutDirigeantProperty = DependencyProperty.Register ( StatutDirigeantPropertyName, typeof ( StatutSocial ), typeof ( LabelStatutSocial ), new UIPropertyMetadata ( default ( StatutSocial ) ) );

		public StatutSocial StatutDirigeant
		{
			get
			{ 
                return ( StatutSocial )GetValue ( StatutDirigeantProperty ); 
            }
			set 
            { 
                SetValue ( StatutDirigeantProperty, value ); 
            }
		}

        public const string IsActivePropertyName = "IsActive";

        /// <summary>
        /// Starts false, so a label counts as inactive until a host sets or binds this flag.
        /// </summary>
        public static readonly DependencyProperty IsActiveProperty = DependencyProperty.Register ( IsActivePropertyName, typeof ( bool ), typeof ( LabelStatutSocial ), new UIPropertyMetadata ( false ) );

        public bool IsActive
        {
            get
            { 
                return ( bool )GetValue ( IsActiveProperty ); 
            }
            set 
            { 
                SetValue ( IsActiveProperty, value ); 
            }
        }
    }
}
