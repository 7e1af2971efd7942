/*
 * Exposes one StatutSocial value as a dependency property on an otherwise empty user control, so a
 * host template can set or bind which social status the badge shows.
 */
using Welvovo.Model.STATUTREM;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
	/// <summary>
	/// Logique d'interaction pour CartoucheStatutSocial.xaml
	/// </summary>
	public partial class CartoucheStatutSocial : UserControl
	{
		public CartoucheStatutSocial ( )
		{
			this.InitializeComponent ( );
		}


		public const string StatutSocialPropertyName = "StatutSocial";

		/// <summary>
		/// Instances left unset report StatutSocial.TNS. XAML and bindings write through SetValue
		/// directly and bypass the wrapper below, so logic added to its setter would not run for
		/// them.
		/// </summary>
		public static readonly DependencyProperty StatutSocialProperty = DependencyProperty.Register ( StatutSocialPropertyName, typeof ( StatutSocial ), typeof ( CartoucheStatutSocial ), new UIPropertyMetadata ( StatutSocial.TNS ) );

		public StatutSocial StatutSocial
		{
			get
			{ 
                return ( StatutSocial )GetValue ( StatutSocialProperty ); 
            }
			set 
            { 
                SetValue ( StatutSocialProperty, value ); 
            }
		}
	}
}
