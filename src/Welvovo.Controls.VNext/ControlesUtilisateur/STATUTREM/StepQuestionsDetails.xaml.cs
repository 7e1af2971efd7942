/*
 * Step frame whose only state is StepContent, a UserControl placed in the step's layout; no code
 * here reacts when it changes.
 */
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour StepQuestionsDetails.xaml
    /// </summary>
    public partial class StepQuestionsDetails : UserControl
    {
        public const string StepContentPropertyName = "StepContent";


        #region Dependency Properties
        /// <summary>
        /// Typed as UserControl with a default of null, so elements that are not UserControls fail
        /// the type check. A control instance can have only one visual parent at a time.
        /// </summary>
        public static readonly DependencyProperty StepContentProperty = DependencyProperty.Register(StepContentPropertyName, typeof(UserControl), typeof(StepQuestionsDetails), new UIPropertyMetadata(null));

        #endregion
        public StepQuestionsDetails()
        {
            this.InitializeComponent();
        }
        public UserControl StepContent
        {
            get { return (UserControl)GetValue(StepContentProperty); }
            set { this.SetValue(StepContentProperty, value); }
        }
    }
}
