/*
 * Declares a summary tile whose content comes entirely from six dependency properties: three text
 * fields, one extra data string, and two brushes for the foreground and the border. None of them
 * registers a change callback. So the code-behind never reacts to a new value, and only the
 * bindings in the tile's markup make use of them. The only code that runs is the constructor,
 * which loads that markup.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour ucCaseResume.xaml
    /// </summary>
    public partial class ucCaseResume : UserControl
    {
        #region TextPrincipalCase : string property
        /// <summary>
        /// TextPrincipalCase Dependency Property
        /// </summary>
        public static readonly DependencyProperty TextPrincipalCaseProperty =
            DependencyProperty.Register("TextPrincipalCase", typeof(string), typeof(ucCaseResume),
                new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the TextPrincipalCase property. 
        /// </summary>
        public string TextPrincipalCase
        {
            // Reads through GetValue, so the result is whatever the property system resolves: a
            // local value, a binding result or a style setter. It is null when nothing is set,
            // because the registration supplies no default.
            get { return (string)GetValue(TextPrincipalCaseProperty); }
            // Bindings and markup attributes write through SetValue directly and skip this setter.
            // Any logic added here would run only for assignments made from C# code.
            set { 
                SetValue(TextPrincipalCaseProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="TextPrincipalCase"/> property changed event.
        /// </summary>
        public const string TextPrincipalCasePropertyName = "TextPrincipalCase";
        #endregion


        #region TitreCase : string property

        /// <summary>
        /// TitreCase Dependency Property
        /// </summary>
        public static readonly DependencyProperty TitreCaseProperty =
            DependencyProperty.Register("TitreCase", typeof(string), typeof(ucCaseResume),
                new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the TitreCase property. 
        /// </summary>
        public string TitreCase
        {
            // The cast to string cannot fail on an unset value, because the unset value of a
            // string property registered without a default is null.
            get { return (string)GetValue(TitreCaseProperty); }
            set { 
                SetValue(TitreCaseProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="TitreCase"/> property changed event.
        /// </summary>
        public const string TitreCasePropertyName = "TitreCase";
        #endregion


        #region InformationCase : string property

        /// <summary>
        /// InformationCase Dependency Property
        /// </summary>
        public static readonly DependencyProperty InformationCaseProperty =
            DependencyProperty.Register("InformationCase", typeof(string), typeof(ucCaseResume),
                new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the InformationCase property. 
        /// </summary>
        public string InformationCase
        {
            get { return (string)GetValue(InformationCaseProperty); }
            set { 
                SetValue(InformationCaseProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="InformationCase"/> property changed event.
        /// </summary>
        public const string InformationCasePropertyName = "InformationCase";
        #endregion


        #region DonneeSupplementaire : string property

        /// <summary>
        /// DonneeSupplementaire Dependency Property
        /// </summary>
        public static readonly DependencyProperty DonneeSupplementaireProperty =
            DependencyProperty.Register("DonneeSupplementaire", typeof(string), typeof(ucCaseResume),
                new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the DonneeSupplementaire property. 
        /// </summary>
        public string DonneeSupplementaire
        {
            // DonneeSupplementaire is registered like the three text fields above. Registering a
            // second property with the same name on ucCaseResume would throw when the type is
            // first initialised.
            get { return (string)GetValue(DonneeSupplementaireProperty); }
            set { 
                SetValue(DonneeSupplementaireProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="DonneeSupplementaire"/> property changed event.
        /// </summary>
        public const string DonneeSupplementairePropertyName = "DonneeSupplementaire";
        #endregion

        #region CouleurForegroundCase : Couleur property
        /// <summary>
        /// CouleurForegroundCase Dependency Property
        /// </summary>
        public static readonly DependencyProperty CouleurForegroundCaseProperty =
            DependencyProperty.Register("CouleurForegroundCase", typeof(SolidColorBrush), typeof(ucCaseResume),
                new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the CouleurForegroundCase property. 
        /// </summary>
        public SolidColorBrush CouleurForegroundCase {
            // Typed SolidColorBrush rather than Brush, so the property system rejects a gradient
            // or image brush passed to SetValue. Only a plain solid colour can be stored.
            get { return (SolidColorBrush)GetValue(CouleurForegroundCaseProperty); }
            set { 
                SetValue(CouleurForegroundCaseProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="CouleurForegroundCase"/> property changed event.
        /// </summary>
        public const string CouleurForegroundCasePropertyName = "CouleurForegroundCase";
        #endregion

        #region CouleurBorderCase : Couleur property
        /// <summary>
        /// CouleurBorderCase Dependency Property
        /// </summary>
        public static readonly DependencyProperty CouleurBorderCaseProperty =
            DependencyProperty.Register("CouleurBorderCase", typeof(SolidColorBrush), typeof(ucCaseResume),
                new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the CouleurBorderCase property. 
        /// </summary>
        public SolidColorBrush CouleurBorderCase
        {
            // Null when unset, like the foreground brush, since neither brush registration
            // supplies a default colour.
            get { return (SolidColorBrush)GetValue(CouleurBorderCaseProperty); }
            set
            {
                // Each PropertyName constant repeats the literal given to Register. The two
                // strings must stay identical for the constant to name the registered property.
                SetValue(CouleurBorderCaseProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="CouleurBorderCase"/> property changed event.
        /// </summary>
        public const string CouleurBorderCasePropertyName = "CouleurBorderCase";
        #endregion

        /// <summary>
        /// The public parameterless constructor is what the XAML parser calls when the tile is
        /// declared in markup.
        /// </summary>
        public ucCaseResume()
        {
            // Loads the companion markup and creates its named elements and bindings. It must stay
            // the first statement so that any later constructor code finds those elements in
            // place.
            this.InitializeComponent();
        }
    }
}
