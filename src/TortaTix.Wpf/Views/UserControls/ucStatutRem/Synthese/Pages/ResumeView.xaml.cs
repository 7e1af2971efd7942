/*
 * Digest page of the summary area, exposing two dependency properties for a parent to bind: the
 * study shown (EtudeEnCours) and the command for table buttons (OpenPopupTableauCommand). All
 * display is left to the XAML. Neither property has a change callback or any logic, so the view
 * takes no action of its own when either one changes.
 */
using Welvovo.Model.STATUTREM;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages
{
	/// <summary>
	/// Logique d'interaction pour ResumeView.xaml
	/// </summary>
	public partial class ResumeView : UserControl
	{
		#region = EtudeEnCours =
		/// <summary>
		/// Nom de la propriété EtudeEnCours
		/// </summary>
		public const string EtudeEnCoursPropertyName = "EtudeEnCours";

		/// <summary>
		/// EtudeEnCours Dependency Property
		/// </summary>
		public static readonly DependencyProperty EtudeEnCoursProperty =
			DependencyProperty.Register(nameof(EtudeEnCours), typeof(EtudeSrem),
				typeof(ResumeView), new UIPropertyMetadata(null));

		/// <summary>
		/// Etude en cours
		/// </summary>
		public EtudeSrem EtudeEnCours
		{
			// Unlike RapportsView, setting this study pushes nothing to a view model; only
			// bindings inside this control see it.
			get => (EtudeSrem)GetValue(EtudeEnCoursProperty);
			set => SetValue(EtudeEnCoursProperty, value);
		}
		#endregion

		#region = OpenPopupTableauCommand =
		/// <summary>
		/// Nom de la propriété OpenPopupTableauCommand
		/// </summary>
		public const string OpenPopupTableauCommandPropertyName = "OpenPopupTableauCommand";

		/// <summary>
		/// OpenPopupTableauCommand Dependency Property
		/// </summary>
		public static readonly DependencyProperty OpenPopupTableauCommandProperty =
			DependencyProperty.Register(nameof(OpenPopupTableauCommand), typeof(ICommand),
				typeof(ResumeView), new UIPropertyMetadata(null));

		/// <summary>
		/// Commande pour le click sur un bouton du tableau
		/// </summary>
		public ICommand OpenPopupTableauCommand
		{
			// The parent supplies the command, which stays null until then; the control never
			// creates one.
			get => (ICommand)GetValue(OpenPopupTableauCommandProperty);
			set => SetValue(OpenPopupTableauCommandProperty, value);
		}
		#endregion

		/// <summary>
		/// Constructeur
		/// </summary>
		public ResumeView()
		{
			InitializeComponent();
		}
	}
}
