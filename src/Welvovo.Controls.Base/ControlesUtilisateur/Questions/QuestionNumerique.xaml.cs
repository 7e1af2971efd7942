/*
 * Numeric question control with settable widths, font, icon text and border brush, plus focus
 * handling for its text box. The box records itself in TextNumeriqueResult when it loads. Setting
 * TextNumeriqueResultFocused to true then puts keyboard focus into it, and pressing Return in the
 * box asks for focus on the question control itself. Until the box has loaded, focus requests do
 * nothing.
 */
using Welvovo.FontWelvovo;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
	/// <summary>
	/// Logique d'interaction pour QuestionNumerique.xaml
	/// </summary>
	public partial class QuestionNumerique : QuestionBase
	{
		#region Constructor

		public QuestionNumerique()
		{
			InitializeComponent();
		}
		#endregion

		#region Dependency Properties 

		#region EstModifiable
		public const string EstModifiablePropertyName = "EstModifiable";
		public static readonly DependencyProperty EstModifiableProperty = DependencyProperty.Register(EstModifiablePropertyName, typeof(bool), typeof(QuestionNumerique), new UIPropertyMetadata(false));
		public bool EstModifiable
		{
			get { return (bool)GetValue(EstModifiableProperty); }
			set { SetValue(EstModifiableProperty, value); }
		}
		#endregion

		#region TextNumeriqueResult
		public const string TextNumeriqueResultPropertyName = "TextNumeriqueResult";
		/// <summary>
		/// Holds the loaded text box rather than its value. It is null before TxtResult_Loaded
		/// runs, which SetFocus checks for.
		/// </summary>
		public static readonly DependencyProperty TextNumeriqueResultProperty = DependencyProperty.Register(TextNumeriqueResultPropertyName, typeof(TextBox), typeof(QuestionNumerique), new UIPropertyMetadata(null));
		public TextBox TextNumeriqueResult
		{
			get { return (TextBox)GetValue(TextNumeriqueResultProperty); }
			set { SetValue(TextNumeriqueResultProperty, value); }
		}
		#endregion

		#region IconeInformation
		public const string IconeInformationPropertyName = "IconeInformation";
		public static readonly DependencyProperty IconeInformationProperty = DependencyProperty.Register(IconeInformationPropertyName, typeof(string), typeof(QuestionNumerique), new UIPropertyMetadata(null));
		public string IconeInformation
		{
			get
			{
				return (string)GetValue(IconeInformationProperty);
			}
			set
			{
				SetValue(IconeInformationProperty, value);
			}
		}
		#endregion

		#region TexteFontSize
		public const string TexteFontSizePropertyName = "TexteFontSize";
		/// <summary>
		/// The default comes from "TaillePoliceMoyennePlus" when the type is first used, so that
		/// resource must exist as a double in Application.Current or the unboxing throws.
		/// </summary>
		public static readonly DependencyProperty TexteFontSizeProperty = DependencyProperty.Register(TexteFontSizePropertyName, typeof(double), typeof(QuestionNumerique), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));
		public double TexteFontSize
		{
			get
			{
				return (double)GetValue(TexteFontSizeProperty);
			}
			set
			{
				SetValue(TexteFontSizeProperty, value);
			}
		}
		#endregion

		#region TexteFontFamily
		public const string TexteFontFamilyPropertyName = "TexteFontFamily";
		public static readonly DependencyProperty TexteFontFamilyProperty =
			DependencyProperty.Register(TexteFontFamilyPropertyName,
			typeof(FontFamily),
			typeof(QuestionNumerique),
			new UIPropertyMetadata((FontFamily)Application.Current.Resources["PoliceDemi"]));
		public FontFamily TexteFontFamily
		{
			get
			{
				return (FontFamily)GetValue(TexteFontFamilyProperty);
			}
			set
			{
				SetValue(TexteFontFamilyProperty, value);
			}
		}
		#endregion

		#region WidthBorderPrincipal
		public const string WidthBorderPrincipalPropertyName = "WidthBorderPrincipal";
		public static readonly DependencyProperty WidthBorderPrincipalProperty = DependencyProperty.Register(WidthBorderPrincipalPropertyName,
			typeof(double),
			typeof(QuestionNumerique),
			new UIPropertyMetadata(920d));
		public double WidthBorderPrincipal
		{
			get
			{
				return (double)GetValue(WidthBorderPrincipalProperty);
			}
			set
			{
				SetValue(WidthBorderPrincipalProperty, value);
			}
		}
		#endregion

		#region WidthTextLibelle
		public const string WidthTextLibellePropertyName = "WidthTextLibelle";
		public static readonly DependencyProperty WidthTextLibelleProperty = DependencyProperty.Register(WidthTextLibellePropertyName,
			typeof(double),
			typeof(QuestionNumerique),
			new UIPropertyMetadata(720d));
		public double WidthTextLibelle
		{
			get
			{
				return (double)GetValue(WidthTextLibelleProperty);
			}
			set
			{
				SetValue(WidthTextLibelleProperty, value);
			}
		}
		#endregion

		#region TextNumeriqueResultFocused
		public const string TextNumeriqueResultFocusedPropertyName = "TextNumeriqueResultFocused";
		/// <summary>
		/// The callback runs only when the value changes. Setting true twice in a row focuses once,
		/// and the flag must go back to false before it can focus again.
		/// </summary>
		public static readonly DependencyProperty TextNumeriqueResultFocusedProperty = DependencyProperty.Register(
			TextNumeriqueResultFocusedPropertyName,
			typeof(bool),
			typeof(QuestionNumerique),
		  new UIPropertyMetadata(false, SetFocus));
		public bool TextNumeriqueResultFocused
		{
			get { return (bool)GetValue(TextNumeriqueResultFocusedProperty); }
			set { SetValue(TextNumeriqueResultFocusedProperty, value); }
		}

		/// <summary>
		/// Only a change to true acts. A change to false never removes focus.
		/// </summary>
		private static void SetFocus(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			QuestionNumerique question = (QuestionNumerique)d;
			if ((bool)e.NewValue && question.TextNumeriqueResult != null)
			{
				question.TextNumeriqueResult.Focus();
			}
		}
		#endregion

		#region ForegroundIcone
		public const string ForegroundIconePropertyName = "ForegroundIcone";
		/// <summary>
		/// Typed as a string rather than a Brush, with no default value.
		/// </summary>
		public static readonly DependencyProperty ForegroundIconeProperty = DependencyProperty.Register(
			ForegroundIconePropertyName,
			typeof(string),
			typeof(QuestionNumerique),
			new UIPropertyMetadata(null));
		public string ForegroundIcone
		{
			get { return (string)GetValue(ForegroundIconeProperty); }
			set { SetValue(ForegroundIconeProperty, value); }
		}
		#endregion

		#region BorderBrushQuestionNumerique
		public const string BorderBrushQuestionNumeriquePropertyName = "BorderBrushQuestionNumerique";
		/// <summary>
		/// Also string-typed with a null default.
		/// </summary>
		public static readonly DependencyProperty BorderBrushQuestionNumeriqueProperty = DependencyProperty.Register(
			BorderBrushQuestionNumeriquePropertyName,
			typeof(string),
			typeof(QuestionNumerique),
			new UIPropertyMetadata(null));
		public string BorderBrushQuestionNumerique
		{
			get { return (string)GetValue(BorderBrushQuestionNumeriqueProperty); }
			set { SetValue(BorderBrushQuestionNumeriqueProperty, value); }
		}
		#endregion
		#endregion

		#region Private Methods
		/// <summary>
		/// Only Return is handled, and other keys pass through. Focus moves off the text box only
		/// if the question control can take focus.
		/// </summary>
		private void TextBox_KeyDown(object sender, KeyEventArgs e)
		{
			#region Name
			if (e.Key == Key.Return)
			{
				Focus();
			}
			#endregion
		}
		#endregion

		#region IsLoaded 

		/// <summary>
		/// Wired to the text box's Loaded event. Each load replaces the stored box, so
		/// TextNumeriqueResult always points at the most recently loaded one.
		/// </summary>
		private void TxtResult_Loaded(object sender, RoutedEventArgs e)
		{
			TextNumeriqueResult = (TextBox)sender;
		}
		#endregion
	}
}
