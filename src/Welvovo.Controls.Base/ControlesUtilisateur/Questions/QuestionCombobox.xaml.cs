/*
 * Shows the items of Choices as toggle buttons and keeps three values in step: the string Result,
 * the Choice in SelectedChoice and the checked button. Writing Result finds a matching choice by
 * id or by text, selects it and checks its button. Checking a button sets SelectedChoice. Any
 * non-null SelectedChoice writes its ChoiceText back into Result through UpdateResult. Buttons add
 * themselves to toggleButtons as they load, so a choice selected before they exist is checked when
 * they appear.
 */
using Welvovo.FontWelvovo;
using Syncfusion.Data.Extensions;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
	/// <summary>
	/// Logique d'interaction pour QuestionCombobox.xaml
	/// </summary>
	public partial class QuestionCombobox : QuestionBase
	{

		#region Private Properties

		/// <summary>
		/// Button last checked by a click, which ClearChoices unchecks; a button checked from a
		/// Result change is never stored here.
		/// </summary>
		private ToggleButton ToggleButtonChecked;

		#endregion

		#region Dependency Properties 

		#region Choices

		public const string ChoicesPropertyName = "Choices";
		public static readonly DependencyProperty ChoicesProperty = DependencyProperty.Register(ChoicesPropertyName, typeof(IList), typeof(QuestionCombobox), new UIPropertyMetadata(null));

		#endregion

		#region SelectedChoice

		public const string SelectedChoicePropertyName = "SelectedChoice";
		/// <summary>
		/// UpdateResult copies a non-null new choice's text into Result, while a null choice leaves
		/// Result as it was.
		/// </summary>
		public static readonly DependencyProperty SelectedChoiceProperty = DependencyProperty.Register(SelectedChoicePropertyName, typeof(Choice), typeof(QuestionCombobox), new UIPropertyMetadata(null, UpdateResult));

		#endregion

		#region TitreFontSize

		public double TitreFontSize
		{
			get { return (double)GetValue(TitreFontSizeProperty); }
			set { SetValue(TitreFontSizeProperty, value); }
		}

		public const string TitreFontSizePropertyName = "TitreFontSize";
		/// <summary>
		/// The default is read once, when the type is first used, so Application.Current must
		/// already hold "TaillePoliceGrande" as a double or the unboxing throws.
		/// </summary>
		public static readonly DependencyProperty TitreFontSizeProperty = DependencyProperty.Register(TitreFontSizePropertyName, typeof(double), typeof(QuestionCombobox), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

		#endregion

		#region TextBoxFontSize

		public double TextBoxFontSize
		{
			get { return (double)GetValue(TextBoxFontSizeProperty); }
			set { SetValue(TextBoxFontSizeProperty, value); }
		}

		public const string TextBoxFontSizePropertyName = "TextBoxFontSize";
		public static readonly DependencyProperty TextBoxFontSizeProperty = DependencyProperty.Register(TextBoxFontSizePropertyName, typeof(double), typeof(QuestionCombobox), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

		#endregion

		#region TextBoxHeight

		public double TextBoxHeight
		{
			get { return (double)GetValue(TextBoxHeightProperty); }
			set { SetValue(TextBoxHeightProperty, value); }
		}

		public const string TextBoxHeightPropertyName = "TextBoxHeight";
		public static readonly DependencyProperty TextBoxHeightProperty = DependencyProperty.Register(TextBoxHeightPropertyName, typeof(double), typeof(QuestionCombobox), new UIPropertyMetadata(68d));

		#endregion

		#endregion


		#region Constructor 

		public QuestionCombobox()
		{
			InitializeComponent();
		}
		#endregion


		#region Override Question

		static QuestionCombobox()
		{
			// Re-registers the inherited Result for this type with an empty-string default,
			// two-way binding by default and ResultPropertyChanged as its change callback.
			QuestionBase.ResultProperty.OverrideMetadata(typeof(QuestionCombobox),
				new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ResultPropertyChanged));
		}
		#endregion

		#region Methods

		/// <summary>
		/// Choices must be non-null and hold only Choice items, or the cast throws.
		/// </summary>
		public void SetAllChoicesEnabled()
		{
			Choices.Cast<Choice>().ForEach(choice => choice.IsEnabledChoice = true);
		}

		/// <summary>
		/// A null or empty value clears the selection. Text that parses as an int is matched on
		/// IdChoice, with 0/1 falling back to no/yes texts. Any other text must equal ChoiceText
		/// exactly, including case. When nothing matches, SelectedChoice becomes null. Example: "3"
		/// selects the choice with IdChoice 3. UpdateResult then rewrites Result to that choice's
		/// text, which re-enters here and finds the same choice by text.
		/// </summary>
		private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			var question = d as QuestionCombobox;

			if (question != null)
			{
				if (string.IsNullOrEmpty(e.NewValue?.ToString()))
				{
					ClearChoices(question);
					return;
				}
			}

			QuestionCombobox questionOption = d as QuestionCombobox;

			if (questionOption != null)
			{
				if (!string.IsNullOrEmpty(e.NewValue?.ToString()))
				{
					int idChoice;
					Choice selectedChoice = null;
					var isParsed = int.TryParse(e.NewValue.ToString(), out idChoice);
					// A Result equal to the current choice's text keeps that choice.
					bool keepsSelection = questionOption.SelectedChoice != null && questionOption.SelectedChoice.ChoiceText == e.NewValue.ToString();
					// With an empty Choices list nothing changes, not even a previous selection.
					if (questionOption.Choices != null && questionOption.Choices.Count > 0)
					{
						if (keepsSelection)
						{
							selectedChoice = questionOption.SelectedChoice;
						}
						else if (isParsed)
						{
							selectedChoice = questionOption.Choices
							.Cast<Choice>()
							.FirstOrDefault(choice => choice.IdChoice == idChoice);

							selectedChoice = CheckIfChoiceIsBoolean(questionOption, selectedChoice, idChoice);

						}
						else
						{
							selectedChoice = questionOption.Choices
							.Cast<Choice>()
							.FirstOrDefault(choice => choice.ChoiceText == e.NewValue.ToString());
						}
						questionOption.SelectedChoice = selectedChoice;

						if (questionOption.SelectedChoice != null)
						{
							CheckButtonIfSelectedChoiceExist(questionOption);
						}
						else if (questionOption.ToggleButtonChecked != null)
						{
							questionOption.ToggleButtonChecked.IsChecked = false;
						}
					}
				}
			}
		}

		/// <summary>
		/// Used only when no id matched. For 0 it returns the first choice whose text is "false" or
		/// "non", and for 1 the first whose text is "true" or "oui", ignoring case. Any other id
		/// gives null.
		/// </summary>
		private static Choice CheckIfChoiceIsBoolean(QuestionCombobox questionOption, Choice selectedChoice, int idChoice)
		{
			if (selectedChoice == null)
			{
				var questionChoice = questionOption.Choices.Cast<Choice>();
				if (idChoice == 0)
				{
					if (questionChoice.Any(c => c.ChoiceText.ToLower() == "false" || c.ChoiceText.ToLower() == "non"))
					{
						selectedChoice = questionChoice.First(c => c.ChoiceText.ToLower() == "false" || c.ChoiceText.ToLower() == "non");
						return selectedChoice;
					}
				}
				if (idChoice == 1)
				{
					if (questionChoice.Any(c => c.ChoiceText.ToLower() == "true" || c.ChoiceText.ToLower() == "oui"))
					{
						selectedChoice = questionChoice.First(c => c.ChoiceText.ToLower() == "true" || c.ChoiceText.ToLower() == "oui");
					}
				}
			}
			return selectedChoice;
		}

		/// <summary>
		/// Only buttons that have already loaded are searched, and RadioButton_Loaded checks the
		/// rest as they arrive.
		/// </summary>
		private static void CheckButtonIfSelectedChoiceExist(QuestionCombobox questionOption)
		{
			var buttonSelected = questionOption.toggleButtons
				.FirstOrDefault(tb => ((((Choice)tb.Tag).IdChoice) == questionOption.SelectedChoice.IdChoice));
			if (buttonSelected != null)
			{
				buttonSelected.IsChecked = true;
			}
		}

		/// <summary>
		/// Result is left untouched, because UpdateResult ignores a null choice.
		/// </summary>
		private static void ClearChoices(QuestionCombobox question)
		{
			if (question.SelectedChoice != null)
			{
				question.SelectedChoice = null;
				if (question.ToggleButtonChecked != null)
				{
					question.ToggleButtonChecked.IsChecked = false;
				}
			}
		}

		#endregion


		#region Getters/Setters

		public IList Choices
		{
			get { return (IList)GetValue(ChoicesProperty); }
			set { SetValue(ChoicesProperty, value); }
		}

		public Choice SelectedChoice
		{
			set { SetValue(SelectedChoiceProperty, value); }
			get { return (Choice)GetValue(SelectedChoiceProperty); }
		}
		#endregion

		#region Events

		private static void UpdateResult(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			QuestionBase question = (QuestionBase)d;
			if (((QuestionCombobox)question).SelectedChoice != null)
			{
				question.Result = ((QuestionCombobox)question).SelectedChoice.ChoiceText;
			}
		}

		private void RadioButtonChoice_Checked(object sender, RoutedEventArgs e)
		{
			#region Name
			var toggleButtonSelected = (ToggleButton)sender;
			// The Tag carries the Choice shown by this button. Setting it already updates Result
			// through UpdateResult.
			SelectedChoice = (Choice)toggleButtonSelected.Tag;
			Result = SelectedChoice.ChoiceText;
			toggleButtonSelected.IsChecked = true;
			ToggleButtonChecked = toggleButtonSelected;
			#endregion
		}
		private List<ToggleButton> toggleButtons = new List<ToggleButton>();

		/// <summary>
		/// Buttons are recorded only while there are fewer than 5 choices, so with 5 or more
		/// toggleButtons stays empty and Result changes check no button. Example: SelectedChoice
		/// has IdChoice 2 before loading, so the button tagged with id 2 is checked when it loads.
		/// </summary>
		private void RadioButton_Loaded(object sender, RoutedEventArgs e)
		{
			#region Name
			if (Choices.Count < 5)
			{
				toggleButtons.Add((ToggleButton)sender);

				if (SelectedChoice != null)
				{
					var buttonSelected = toggleButtons.FirstOrDefault(tb => ((((Choice)tb.Tag).IdChoice) == SelectedChoice.IdChoice));
					if (buttonSelected != null)
					{
						buttonSelected.IsChecked = true;
					}
				}
			}
			#endregion
		}

		#endregion
	}
}
