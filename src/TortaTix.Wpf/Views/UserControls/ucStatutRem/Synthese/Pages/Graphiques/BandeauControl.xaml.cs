/*
 * Chart strip of the summary area: a parent binds Graphiques, a dictionary mapping each
 * GRAPHIQUES_SYNTHESE key to its GraphiqueSynthese, and the XAML loaded by the constructor lays
 * them out. The property defaults to null and has no change callback. Replacing the dictionary is
 * picked up only through bindings, and entries added to the same dictionary raise no notification.
 */
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages.Graphiques
{
	/// <summary>
	/// Logique d'interaction pour BandeauControl.xaml
	/// </summary>
	public partial class BandeauControl : UserControl
	{
		#region = Graphiques =
		/// <summary>
		/// Nom de la propriété Graphiques
		/// </summary>
		public const string GraphiquesPropertyName = "Graphiques";

		/// <summary>
		/// Graphiques Dependency Property
		/// </summary>
		public static readonly DependencyProperty GraphiquesProperty =
			DependencyProperty.Register(nameof(Graphiques), typeof(Dictionary<GRAPHIQUES_SYNTHESE, GraphiqueSynthese>),
				typeof(BandeauControl), new UIPropertyMetadata(null));

		/// <summary>
		/// Dico des graphiques utilisés dans le bandeau
		/// </summary>
		public Dictionary<GRAPHIQUES_SYNTHESE, GraphiqueSynthese> Graphiques
		{
			// Keys are unique, so the strip holds at most one chart per GRAPHIQUES_SYNTHESE value.
			get => (Dictionary<GRAPHIQUES_SYNTHESE, GraphiqueSynthese>)GetValue(GraphiquesProperty);
			set => SetValue(GraphiquesProperty, value);
		}
		#endregion

		/// <summary>
		/// Constructeur
		/// </summary>
		public BandeauControl()
		{
			InitializeComponent();
		}
	}
}
