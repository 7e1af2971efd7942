/*
 * Declares the summary control that holds the whole set of situations for a study: the study
 * itself, the current, optimised, compared and compared-optimised situations, a completeness flag,
 * and the command that opens the table pop-up. The wrapper properties come first and their
 * DependencyProperty fields are grouped at the end. Every registration passes a null change
 * callback, so the control runs no code when a value changes and only its markup consumes them.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.Model;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;

namespace Welvovo.Controls.VNext.DataTemplateSelectors.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour ucResumeSynthese.xaml
    /// </summary>
    public partial class ucResumeSynthese : UserControl
    {
        /// <summary>
        /// Identifies the <see cref="EtudeEnCours"/> property changed event.
        /// </summary>
        public const string EtudeEnCoursPropertyName = "EtudeEnCours";
        /// <summary>
        /// The getter refers to EtudeEnCoursProperty, which is declared further down. This works
        /// because instance code runs only after every static field of the type has been
        /// initialised.
        /// </summary>
        public EtudeSrem EtudeEnCours
        {
            get { return (EtudeSrem)GetValue(EtudeEnCoursProperty); }
            set { SetValue(EtudeEnCoursProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="SituationActuelle"/> property changed event.
        /// </summary>
        public const string SituationActuellePropertyName = "SituationActuelle";
        /// <summary>
        /// Each Situation property is independent: setting SituationActuelle leaves
        /// SituationOptimisee and the compared pair untouched. A parent must set each situation it
        /// wants held.
        /// </summary>
        public Situation SituationActuelle
        {
            get { return (Situation)GetValue(SituationActuelleProperty); }
            set { SetValue(SituationActuelleProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="SituationOptimisee"/> property changed event.
        /// </summary>
        public const string SituationOptimiseePropertyName = "SituationOptimisee";
        public Situation SituationOptimisee
        {
            get { return (Situation)GetValue(SituationOptimiseeProperty); }
            set { SetValue(SituationOptimiseeProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="SituationComparee"/> property changed event.
        /// </summary>
        public const string SituationCompareePropertyName = "SituationComparee";
        public Situation SituationComparee
        {
            get { return (Situation)GetValue(SituationCompareeProperty); }
            set { SetValue(SituationCompareeProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="SituationCompareeOptimisee"/> property changed event.
        /// </summary>
        public const string SituationCompareeOptimiseePropertyName = "SituationCompareeOptimisee";
        /// <summary>
        /// Null when unset, like the other three situations, since the metadata passes only a null
        /// callback and no default value.
        /// </summary>
        public Situation SituationCompareeOptimisee
        {
            get { return (Situation)GetValue(SituationCompareeOptimiseeProperty); }
            set { SetValue(SituationCompareeOptimiseeProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="EstSimulationComplete"/> property changed event.
        /// </summary>
        public const string EstSimulationCompletePropertyName = "EstSimulationComplete";
        /// <summary>
        /// Reads false until set, because the bool default comes from the type and not from the
        /// metadata.
        /// </summary>
        public bool EstSimulationComplete
        {
            get { return (bool)GetValue(EstSimulationCompleteProperty); }
            set { SetValue(EstSimulationCompleteProperty, value); }
        }

        /// <summary>
        /// Identifies the <see cref="OpenPopupTableauCommand"/> property changed event.
        /// </summary>
        public const string OpenPopupTableauCommandPropertyName = "OpenPopupTableauCommand";
        /// <summary>
        /// Unlike ucLigneResumeSynthese, this control stores no companion parameter property next
        /// to its command.
        /// </summary>
        public ICommand OpenPopupTableauCommand
        {
            get { return (ICommand)GetValue(OpenPopupTableauCommandProperty); }
            set
            {
                SetValue(OpenPopupTableauCommandProperty, value);
            }
        }

        #region Dependancy properties

        /// <summary>
        /// EtudeEnCours Dependency Property
        /// </summary>
        public static readonly DependencyProperty EtudeEnCoursProperty =
            DependencyProperty.Register(EtudeEnCoursPropertyName, typeof(EtudeSrem), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Static initialisers run in textual order. Each Register call needs only its const name
        /// string, which is inlined at compile time, so declaring these after the wrappers causes
        /// no ordering problem.
        /// </summary>
        public static readonly DependencyProperty SituationActuelleProperty =
            DependencyProperty.Register(SituationActuellePropertyName, typeof(Situation), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));

        public static readonly DependencyProperty SituationOptimiseeProperty =
            DependencyProperty.Register(SituationOptimiseePropertyName, typeof(Situation), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));
        
        public static readonly DependencyProperty SituationCompareeProperty =
            DependencyProperty.Register(SituationCompareePropertyName, typeof(Situation), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));
        
        public static readonly DependencyProperty SituationCompareeOptimiseeProperty =
            DependencyProperty.Register(SituationCompareeOptimiseePropertyName, typeof(Situation), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));
        
        /// <summary>
        /// Registering a name already used on ucResumeSynthese throws when the type initialises, so
        /// each name constant must stay unique within this class.
        /// </summary>
        public static readonly DependencyProperty EstSimulationCompleteProperty =
            DependencyProperty.Register(EstSimulationCompletePropertyName, typeof(bool), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));
        
        public static readonly DependencyProperty OpenPopupTableauCommandProperty =
            DependencyProperty.Register(OpenPopupTableauCommandPropertyName, typeof(ICommand), typeof(ucResumeSynthese),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));

        #endregion



        /// <summary>
        /// The public parameterless constructor lets the control be declared in markup.
        /// </summary>
        public ucResumeSynthese()
        {
            this.InitializeComponent();
        }
    }
}
