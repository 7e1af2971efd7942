/*
 * Declares a date question with no logic of its own in code: it exposes a DateTime default plus
 * the title font size, text box font size and text box height that its layout binds to. Result
 * handling comes from QuestionBase. Because DefaultDate is the content property, content written
 * in markup is assigned to DefaultDate.
 */
using Welvovo.Controls.Base.ControlesUtilisateur;
using System;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionDate.xaml
    /// </summary>
    [System.Windows.Markup.ContentProperty("DefaultDate")]
    public partial class QuestionDate : QuestionBase
    {
        public const string DefaultDatePropertyName = "DefaultDate";
        /// <summary>
        /// The metadata gives no default, so an unset DefaultDate is default(DateTime), which is
        /// DateTime.MinValue.
        /// </summary>
        public static readonly DependencyProperty DefaultDateProperty = DependencyProperty.Register(DefaultDatePropertyName, typeof(DateTime), typeof(QuestionDate), new FrameworkPropertyMetadata());

        public const string TitreFontSizePropertyName = "TitreFontSize";
        /// <summary>
        /// Read once, when the type is first initialized, from the application resource
        /// TaillePoliceGrande, which must exist as a double by then.
        /// </summary>
        public static readonly DependencyProperty TitreFontSizeProperty = DependencyProperty.Register(TitreFontSizePropertyName, typeof(double), typeof(QuestionDate), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

        public const string TextBoxFontSizePropertyName = "TextBoxFontSize";
        /// <summary>
        /// Read once, at type initialization, from the application resource
        /// TaillePoliceMoyennePlus, which must exist as a double by then.
        /// </summary>
        public static readonly DependencyProperty TextBoxFontSizeProperty = DependencyProperty.Register(TextBoxFontSizePropertyName, typeof(double), typeof(QuestionDate), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        public const string TextBoxHeightPropertyName = "TextBoxHeight";
        /// <summary>
        /// Stays at 68 device-independent units unless an instance overrides it.
        /// </summary>
        public static readonly DependencyProperty TextBoxHeightProperty = DependencyProperty.Register(TextBoxHeightPropertyName, typeof(double), typeof(QuestionDate), new UIPropertyMetadata(68.0));

        public QuestionDate()
        {
            InitializeComponent();
        }

        #region DefaultDate dependency property


        public DateTime DefaultDate
        {
            get { return (DateTime)GetValue(DefaultDateProperty); }
            set { SetValue(DefaultDateProperty, value); }
        }


        #endregion

        #region TitreFontSize dependency property


        public double TitreFontSize
        {
            get { return (double)GetValue(TitreFontSizeProperty); }
            set { SetValue(TitreFontSizeProperty, value); }
        }


        #endregion

        #region TextBoxFontSize dependency property


        public double TextBoxFontSize
        {
            get { return (double)GetValue(TextBoxFontSizeProperty); }
            set { SetValue(TextBoxFontSizeProperty, value); }
        }


        #endregion

        #region TextBoxHeight dependency property


        public double TextBoxHeight
        {
            get { return (double)GetValue(TextBoxHeightProperty); }
            set { SetValue(TextBoxHeightProperty, value); }
        }


        #endregion
    }
}
