/*
 * Report page of the summary area. The study bound into EtudeEnCours is forwarded through the
 * property-changed callback to ViewModelLocator.StatutRemGenerationRapportVM.Item, so that view
 * model follows whichever study the parent binds.
 */
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.STATUTREM;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages
{
	/// <summary>
	/// Logique d'interaction pour RapportsView.xaml
	/// </summary>
	public partial class RapportsView : UserControl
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
				typeof(RapportsView), new UIPropertyMetadata(null, SetEtudenCoursVM));

		/// <summary>
		/// Etude en cours
		/// </summary>
		public EtudeSrem EtudeEnCours
		{
			get => (EtudeSrem)GetValue(EtudeEnCoursProperty);
			set => SetValue(EtudeEnCoursProperty, value);
		}

		/// <summary>
		/// The callback is static and ignores d, so every RapportsView instance writes to the same
		/// view model and the last change wins. WPF raises it only when the value actually changes,
		/// so the initial null default never reaches Item.
		/// </summary>
		private static void SetEtudenCoursVM(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ViewModelLocator.StatutRemGenerationRapportVM.Item = (EtudeSrem)e.NewValue;
		}
		#endregion

		public RapportsView()
		{
			InitializeComponent();
		}
	}
}
