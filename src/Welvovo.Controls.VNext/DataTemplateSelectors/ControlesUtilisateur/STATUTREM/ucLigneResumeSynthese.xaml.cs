/*
 * Declares one summary row that only stores data and commands for its markup: a study, one
 * situation with its position, and a completeness flag. It also stores four commands, each with a
 * companion parameter property, for the table pop-up, the company cost detail, and the retirement
 * and cover pop-ups. The code-behind never invokes these commands or reads the values. All
 * properties are registered without metadata, so each starts at its type default: null for
 * references, 0 for the position, false for the flag.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour ucLigneResumeSynthese.xaml
    /// </summary>
    public partial class ucLigneResumeSynthese : UserControl
    {

        #region EtudeEnCours : Etude property

        /// <summary>
        /// As a const, the name is inlined at compile time. Its position relative to the static
        /// field that passes it to Register therefore does not matter.
        /// </summary>
        public const string EtudeEnCoursPropertyName = "EtudeEnCours";
        /// <summary>
        /// EtudeEnCours Dependency Property
        /// </summary>
        public static readonly DependencyProperty EtudeEnCoursProperty =
            DependencyProperty.Register(EtudeEnCoursPropertyName, typeof(EtudeSrem), typeof(ucLigneResumeSynthese));

        /// <summary>
        /// Typed EtudeSrem. Passing a value of another type to SetValue throws an
        /// ArgumentException, because the property system checks the registered type.
        /// </summary>
        public EtudeSrem EtudeEnCours
        {
            get { return (EtudeSrem)GetValue(EtudeEnCoursProperty); }
            set { SetValue(EtudeEnCoursProperty, value); }
        }
        #endregion


        #region SituationEnCours : Situation property

        public const string SituationEnCoursPropertyName = "SituationEnCours";

        /// <summary>
        /// SituationEnCours Dependency Property
        /// </summary>
        public static readonly DependencyProperty SituationEnCoursProperty =
            DependencyProperty.Register(SituationEnCoursPropertyName, typeof(Situation), typeof(ucLigneResumeSynthese));

        /// <summary>
        /// The row stores a single Situation. Which one it is, and which slot it occupies, are both
        /// decided by whoever sets this property and PositionSituation.
        /// </summary>
        public Situation SituationEnCours
        {
            get { return (Situation)GetValue(SituationEnCoursProperty); }
            set { SetValue(SituationEnCoursProperty, value); }
        }
        #endregion

        #region PositionSituation : int property

        public const string PositionSituationPropertyName = "PositionSituation";

        /// <summary>
        /// PositionSituation Dependency Property
        /// </summary>
        public static readonly DependencyProperty PositionSituationProperty =
            DependencyProperty.Register(PositionSituationPropertyName, typeof(int), typeof(ucLigneResumeSynthese));

        /// <summary>
        /// No default is registered, so this reads 0 until set. A row placed at position 0 and a
        /// row never given a position therefore look the same through this property.
        /// </summary>
        public int PositionSituation
        {
            get { return (int)GetValue(PositionSituationProperty); }
            set { SetValue(PositionSituationProperty, value); }
        }

        #endregion

        #region EstSimulationComplete : bool property

        public const string EstSimulationCompletePropertyName = "EstSimulationComplete";
        /// <summary>
        /// EstSimulationComplete Dependency Property
        /// </summary>
        public static readonly DependencyProperty EstSimulationCompleteProperty =
            DependencyProperty.Register(EstSimulationCompletePropertyName, typeof(bool), typeof(ucLigneResumeSynthese));

        /// <summary>
        /// Reads false until set, because no metadata supplies another default. Every new row
        /// reports false here until a binding or assignment changes it.
        /// </summary>
        public bool EstSimulationComplete
        {
            get { return (bool)GetValue(EstSimulationCompleteProperty); }
            set { SetValue(EstSimulationCompleteProperty, value); }
        }

        #endregion

        #region OpenPopupTableauCommand : ICommand property


        public const string OpenPopupTableauCommandPropertyName = "OpenPopupTableauCommand";

        /// <summary>
        /// OpenPopupTableauCommand Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenPopupTableauCommandProperty =
            DependencyProperty.Register(OpenPopupTableauCommandPropertyName, typeof(ICommand), typeof(ucLigneResumeSynthese));


        /// <summary>
        /// The row never calls Execute or CanExecute itself. The command is only stored so that an
        /// element in the markup can bind to it.
        /// </summary>
        public ICommand OpenPopupTableauCommand
        {
            get { return (ICommand)GetValue(OpenPopupTableauCommandProperty); }
            set { SetValue(OpenPopupTableauCommandProperty, value); }
        }
        #endregion

        #region ParametrePopupTableauCommand : TypeTableau property
        public const string ParametrePopupTableauCommandPropertyName = "ParametrePopupTableauCommand";

        /// <summary>
        /// ParametrePopupTableauCommand Dependency Property
        /// </summary>
        public static readonly DependencyProperty ParametrePopupTableauCommandProperty =
            DependencyProperty.Register(ParametrePopupTableauCommandPropertyName, typeof(TypeTableau), typeof(ucLigneResumeSynthese));


        /// <summary>
        /// While nothing is set, GetValue returns the default that Register derived from
        /// TypeTableau, so this cast does not fail on an unset property.
        /// </summary>
        public TypeTableau ParametrePopupTableauCommand
        {
            get { return (TypeTableau)GetValue(ParametrePopupTableauCommandProperty); }
            set { SetValue(ParametrePopupTableauCommandProperty, value); }
        }

        #endregion


        #region OpenDetailCoutEntreprise : ICommand property


        public const string OpenDetailCoutEntreprisePropertyName = "OpenDetailCoutEntreprise";

        /// <summary>
        /// OpenDetailCoutEntreprise Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenDetailCoutEntrepriseProperty =
            DependencyProperty.Register(OpenDetailCoutEntreprisePropertyName, typeof(ICommand), typeof(ucLigneResumeSynthese));


        /// <summary>
        /// Null until bound. Any caller that invokes this command directly must check for null,
        /// because the control supplies no fallback command.
        /// </summary>
        public ICommand OpenDetailCoutEntreprise
        {
            get { return (ICommand)GetValue(OpenDetailCoutEntrepriseProperty); }
            set { SetValue(OpenDetailCoutEntrepriseProperty, value); }
        }
        #endregion

        #region OpenDetailCoutEntrepriseParameter : Hypothese property
        public const string OpenDetailCoutEntrepriseParameterPropertyName = "OpenDetailCoutEntrepriseParameter";

        /// <summary>
        /// OpenDetailCoutEntrepriseParameter Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenDetailCoutEntrepriseParameterProperty =
            DependencyProperty.Register(OpenDetailCoutEntrepriseParameterPropertyName, typeof(Hypothese), typeof(ucLigneResumeSynthese));


        /// <summary>
        /// Set independently of OpenDetailCoutEntreprise, so either one can change without the
        /// other. Both are read only through the property system.
        /// </summary>
        public Hypothese OpenDetailCoutEntrepriseParameter
        {
            get { return (Hypothese)GetValue(OpenDetailCoutEntrepriseParameterProperty); }
            set { SetValue(OpenDetailCoutEntrepriseParameterProperty, value); }
        }

        #endregion


        #region OpenPopupMeteoPrestationsRetraite : ICommand property


        public const string OpenPopupMeteoPrestationsRetraitePropertyName = "OpenPopupMeteoPrestationsRetraite";

        /// <summary>
        /// OpenPopupMeteoPrestationsRetraite Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsRetraiteProperty =
            DependencyProperty.Register(OpenPopupMeteoPrestationsRetraitePropertyName, typeof(ICommand), typeof(ucLigneResumeSynthese));


        /// <summary>
        /// The retirement and cover pop-ups each get their own command property, so a parent can
        /// wire them to different handlers or leave one null.
        /// </summary>
        public ICommand OpenPopupMeteoPrestationsRetraite
        {
            get { return (ICommand)GetValue(OpenPopupMeteoPrestationsRetraiteProperty); }
            set { SetValue(OpenPopupMeteoPrestationsRetraiteProperty, value); }
        }
        #endregion

        #region OpenPopupMeteoPrestationsRetraiteParameter : Hypothese property
        public const string OpenPopupMeteoPrestationsRetraiteParameterPropertyName = "OpenPopupMeteoPrestationsRetraiteParameter";

        /// <summary>
        /// OpenPopupMeteoPrestationsRetraiteParameter Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsRetraiteParameterProperty =
            DependencyProperty.Register(OpenPopupMeteoPrestationsRetraiteParameterPropertyName, typeof(Hypothese), typeof(ucLigneResumeSynthese));


        public Hypothese OpenPopupMeteoPrestationsRetraiteParameter
        {
            get { return (Hypothese)GetValue(OpenPopupMeteoPrestationsRetraiteParameterProperty); }
            set { SetValue(OpenPopupMeteoPrestationsRetraiteParameterProperty, value); }
        }

        #endregion

        #region OpenPopupMeteoPrestationsPrevoyance : ICommand property


        public const string OpenPopupMeteoPrestationsPrevoyancePropertyName = "OpenPopupMeteoPrestationsPrevoyance";

        /// <summary>
        /// OpenPopupMeteoPrestationsPrevoyance Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsPrevoyanceProperty =
            DependencyProperty.Register(OpenPopupMeteoPrestationsPrevoyancePropertyName, typeof(ICommand), typeof(ucLigneResumeSynthese));


        public ICommand OpenPopupMeteoPrestationsPrevoyance
        {
            get { return (ICommand)GetValue(OpenPopupMeteoPrestationsPrevoyanceProperty); }
            set { SetValue(OpenPopupMeteoPrestationsPrevoyanceProperty, value); }
        }
        #endregion

        #region OpenPopupMeteoPrestationsPrevoyanceParameter : object property
        public const string OpenPopupMeteoPrestationsPrevoyanceParameterPropertyName = "OpenPopupMeteoPrestationsPrevoyanceParameter";

        /// <summary>
        /// OpenPopupMeteoPrestationsPrevoyanceParameter Dependency Property
        /// </summary>
        public static readonly DependencyProperty OpenPopupMeteoPrestationsPrevoyanceParameterProperty =
            DependencyProperty.Register(OpenPopupMeteoPrestationsPrevoyanceParameterPropertyName, typeof(object), typeof(ucLigneResumeSynthese));


        public object OpenPopupMeteoPrestationsPrevoyanceParameter
        {
            get { return GetValue(OpenPopupMeteoPrestationsPrevoyanceParameterProperty); }
            set { SetValue(OpenPopupMeteoPrestationsPrevoyanceParameterProperty, value); }
        }

        #endregion






        /// <summary>
        /// The public parameterless constructor lets the row be declared in markup.
        /// </summary>
        public ucLigneResumeSynthese()
        {
            // Loads the row's markup. Dependency property values are stored on the instance and
            // stay readable even before this runs, but the named elements exist only afterwards.
            this.InitializeComponent();
        }
    }
}
