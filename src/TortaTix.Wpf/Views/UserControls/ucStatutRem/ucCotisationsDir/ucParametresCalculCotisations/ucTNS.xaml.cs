/*
 * Hosts the self-employed-status question sets for the contribution settings, split into two
 * int-keyed dictionaries of QuestionBase: one for the current situation and one for the compared
 * situation. A parent binds both, and only the XAML loaded in the constructor reads them. Each
 * defaults to null and has no change callback, so the two sets are independent and either may be
 * missing.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir.ucParametresCalculCotisations
{
	/// <summary>
	/// Logique d'interaction pour ucTNS.xaml
	/// </summary>
	public partial class ucTNS : UserControl
	{
		#region = DicoQuestionsSituActuelle =
		/// <summary>
		/// Nom de la propriété DicoQuestionsSituActuelle
		/// </summary>
		public const string DicoQuestionsSituActuellePropertyName = "DicoQuestionsSituActuelle";

		/// <summary>
		/// DicoQuestionsSituActuelle Dependency Property
		/// </summary>
		public static readonly DependencyProperty DicoQuestionsSituActuelleProperty =
			DependencyProperty.Register(nameof(DicoQuestionsSituActuelle), typeof(Dictionary<int, QuestionBase>),
				typeof(ucTNS), new UIPropertyMetadata(null));

		/// <summary>
		/// Dico de questions de la situation actuelle
		/// </summary>
		public Dictionary<int, QuestionBase> DicoQuestionsSituActuelle
		{
			// GetValue returns object, and the cast also succeeds on the null default, so
			// consumers must handle a missing dictionary.
			get => (Dictionary<int, QuestionBase>)GetValue(DicoQuestionsSituActuelleProperty);
			set => SetValue(DicoQuestionsSituActuelleProperty, value);
		}
		#endregion

		#region = DicoQuestionsSituComparee =
		/// <summary>
		/// Nom de la propriété DicoQuestionsSituComparee
		/// </summary>
		public const string DicoQuestionsSituCompareePropertyName = "DicoQuestionsSituComparee";

		/// <summary>
		/// DicoQuestionsSituComparee Dependency Property
		/// </summary>
		public static readonly DependencyProperty DicoQuestionsSituCompareeProperty =
			DependencyProperty.Register(nameof(DicoQuestionsSituComparee), typeof(Dictionary<int, QuestionBase>),
				typeof(ucTNS), new UIPropertyMetadata(null));

		/// <summary>
		/// Dico de questions de la situation comparee
		/// </summary>
		public Dictionary<int, QuestionBase> DicoQuestionsSituComparee
		{
			// Same contract as the current-situation dictionary. If the parent binds the same
			// object to both properties, the two situations share one instance.
			get => (Dictionary<int, QuestionBase>)GetValue(DicoQuestionsSituCompareeProperty);
			set => SetValue(DicoQuestionsSituCompareeProperty, value);
		}
		#endregion

		public ucTNS()
		{
			InitializeComponent();
		}
	}
}
