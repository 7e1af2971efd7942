/*
 * Chart page of the summary area, whose DataContext is always the locator's StatutRemSyntheseVM.
 */
using TortaTix.Wpf.ViewModels;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages
{
	/// <summary>
	/// Logique d'interaction pour GraphiquesView.xaml
	/// </summary>
	public partial class GraphiquesView : UserControl
	{
		public GraphiquesView()
		{
			InitializeComponent();
			// Set after InitializeComponent, this replaces any DataContext inherited from the
			// parent.
			this.DataContext = ViewModelLocator.StatutRemSyntheseVM;
		}
	}
}
