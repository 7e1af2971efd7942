/*
 * Hosts the employee-status question set for the contribution settings: a parent binds a
 * dictionary of QuestionBase keyed by int into DicoQuestions, and the XAML loaded by
 * InitializeComponent presents it. Apart from that dependency property, the control keeps no
 * state; the property defaults to null and has no change callback.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir.ucParametresCalculCotisations
{
	/// <summary>
	/// Logique d'interaction pour ucSalarie.xaml
	/// </summary>
	public partial class ucSalarie : UserControl
	{
		#region = DicoQuestions =
		/// <summary>
		/// Nom de la propriété DicoQuestions
		/// </summary>
		public const string DicoQuestionsPropertyName = "DicoQuestions";

		/// <summary>
		/// DicoQuestions Dependency Property
		/// </summary>
		public static readonly DependencyProperty DicoQuestionsProperty =
			DependencyProperty.Register(nameof(DicoQuestions), typeof(Dictionary<int, QuestionBase>),
				typeof(ucSalarie), new UIPropertyMetadata(null));

		/// <summary>
		/// Dico de questions 
		/// </summary>
		public Dictionary<int, QuestionBase> DicoQuestions
		{
			get => (Dictionary<int, QuestionBase>)GetValue(DicoQuestionsProperty);
			// Bindings call SetValue directly and skip this wrapper, so logic added here would not
			// run for bound values.
			set => SetValue(DicoQuestionsProperty, value);
		}
		#endregion

		public ucSalarie()
		{
			InitializeComponent();
		}
	}
}
