/*
 * Card for one status option in the comparison. It holds display flags (active, hover, valid,
 * check mark shown) and the Situation it stands for, all as dependency properties that XAML can
 * bind to. The only logic is the change callback on Situation, which copies the situation's chosen
 * social status into StatutDirigeant whenever a non-null Situation is assigned. StatutDirigeant
 * therefore follows the last non-null Situation, but it can also be set on its own between
 * changes.
 */
using Welvovo.Model.STATUTREM;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Interaction logic for ucCartoucheStatutAComparer.xaml
    /// </summary>
    public partial class ucCartoucheStatutAComparer : UserControl
    {
        /// <summary>
        /// These names are passed to DependencyProperty.Register below. Each must stay equal to its
        /// wrapper property's name so that XAML attributes and bindings reach the same property.
        /// </summary>
        public const string IsActivePropertyName = "IsActive";
        public const string IsHoverPropertyName = "IsHover";
        public const string TypesSituationPropertyName = "TypesSituation";
        public const string SituationPropertyName = "Situation";
        public const string StatutDirigeantPropertyName = "StatutDirigeant";
        public const string IsValidPropertyName = "IsValid";
        public const string CocheVisibilityPropertyName = "CocheVisibility";

        #region Dependency Properties
        public static readonly DependencyProperty IsActiveProperty = DependencyProperty.Register(IsActivePropertyName, typeof(bool), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(false));
        public static readonly DependencyProperty IsHoverProperty = DependencyProperty.Register(IsHoverPropertyName, typeof(bool), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(false));
        public static readonly DependencyProperty TypesSituationProperty = DependencyProperty.Register(TypesSituationPropertyName, typeof(ETypesSituation), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(ETypesSituation.Undefined));
        /// <summary>
        /// Unlike the other properties, this one registers SetStatutSocial as its change callback.
        /// WPF skips the callback when the new value equals the old one, so assigning the same
        /// Situation again does not refresh StatutDirigeant.
        /// </summary>
        public static readonly DependencyProperty SituationProperty = DependencyProperty.Register(SituationPropertyName, typeof(Situation), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(null, SetStatutSocial));
        /// <summary>
        /// Stays AUCUN until a non-null Situation arrives or a value is set directly.
        /// </summary>
        public static readonly DependencyProperty StatutDirigeantProperty = DependencyProperty.Register(StatutDirigeantPropertyName, typeof(StatutSocial), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(StatutSocial.AUCUN));
        public static readonly DependencyProperty IsValidProperty = DependencyProperty.Register(IsValidPropertyName, typeof(bool), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(false));
        public static readonly DependencyProperty CocheVisibilityProperty = DependencyProperty.Register(CocheVisibilityPropertyName, typeof(bool), typeof(ucCartoucheStatutAComparer), new UIPropertyMetadata(false));

        #endregion

        public ucCartoucheStatutAComparer()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Bindings and styles call GetValue and SetValue directly and skip these wrappers, so
        /// logic added to a setter would not run for bound values; put it in a property callback
        /// instead.
        /// </summary>
        public bool IsActive
        {
            get { return (bool)GetValue(IsActiveProperty); }
            set { this.SetValue(IsActiveProperty, value); }
        }

        public bool IsHover
        {
            get { return (bool)GetValue(IsHoverProperty); }
            set { this.SetValue(IsHoverProperty, value); }
        }

        public ETypesSituation TypesSituation
        {
            get { return (ETypesSituation)GetValue(TypesSituationProperty); }
            set { this.SetValue(TypesSituationProperty, value); }
        }

        public Situation Situation
        {
            get { return (Situation)GetValue(SituationProperty); }
            set { this.SetValue(SituationProperty, value); }
        }

        /// <summary>
        /// When this callback runs, the property already holds the new value, so reading
        /// MyControl.Situation gives the same object as e.NewValue.
        /// </summary>
        private static void SetStatutSocial(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ucCartoucheStatutAComparer MyControl = (ucCartoucheStatutAComparer)d;
            // Setting Situation back to null leaves StatutDirigeant at its last value instead of
            // resetting it to AUCUN.
            if (e.NewValue != null)
            {
                MyControl.StatutDirigeant = MyControl.Situation.StatutSocialChoisi;
            }
        }

        public StatutSocial StatutDirigeant
        {
            get { return (StatutSocial)GetValue(StatutDirigeantProperty); }
            set { this.SetValue(StatutDirigeantProperty, value); }
        }

        public bool IsValid
        {
            get { return (bool)GetValue(IsValidProperty); }
            set { this.SetValue(IsValidProperty, value); }
        }

        public bool CocheVisibility
        {
            get { return (bool)GetValue(CocheVisibilityProperty); }
            set { this.SetValue(CocheVisibilityProperty, value); }
        }
    }
}
