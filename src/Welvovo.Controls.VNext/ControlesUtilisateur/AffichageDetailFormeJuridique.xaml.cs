/*
 * Displays one legal form's label and acronym in two text blocks and its advantages and drawbacks
 * in two list views. All four are fed through dependency properties that the XAML binds to by
 * element name. The control holds no logic of its own, so whatever the host assigns to these
 * properties is shown as it is.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour AffichageDetailFormeJuridique.xaml
    /// </summary>
    public partial class AffichageDetailFormeJuridique : UserControl
    {


        #region dependancies properties

        public const string LibelleFormeJuridiquePropertyName = "LibelleFormeJuridique";
        /// <summary>
        /// Both text properties default to an empty string, so a block whose property is never set
        /// simply renders blank.
        /// </summary>
        public static readonly DependencyProperty LibelleFormeJuridiqueProperty = DependencyProperty.Register(LibelleFormeJuridiquePropertyName, typeof(string), typeof(AffichageDetailFormeJuridique), new UIPropertyMetadata(string.Empty));

        public const string AcronymeFormeJuridiquePropertyName = "AcronymeFormeJuridique";
        public static readonly DependencyProperty AcronymeFormeJuridiqueProperty = DependencyProperty.Register(AcronymeFormeJuridiquePropertyName, typeof(string), typeof(AffichageDetailFormeJuridique), new UIPropertyMetadata(string.Empty));


        public const string AvantagesFormeJuridiquePropertyName = "AvantagesFormeJuridique";
        /// <summary>
        /// Registered without a default, so the list is null until it is set and the bound ListView
        /// shows nothing. List&lt;T&gt; raises no collection-change notification, so adding items
        /// to the list already assigned does not refresh the view; assigning a new list does.
        /// </summary>
        public static readonly DependencyProperty AvantagesFormeJuridiqueProperty = DependencyProperty.Register(AvantagesFormeJuridiquePropertyName, typeof(List<SpecificitesParFormeJuridique>), typeof(AffichageDetailFormeJuridique), new UIPropertyMetadata());

        public const string InconvenientsFormeJuridiquePropertyName = "InconvenientsFormeJuridique";
        /// <summary>
        /// Follows the same rules as the advantages list and feeds the second ListView.
        /// </summary>
        public static readonly DependencyProperty InconvenientsFormeJuridiqueProperty = DependencyProperty.Register(InconvenientsFormeJuridiquePropertyName, typeof(List<SpecificitesParFormeJuridique>), typeof(AffichageDetailFormeJuridique), new UIPropertyMetadata());


        #endregion

        public AffichageDetailFormeJuridique()
        {
            InitializeComponent();
        }

        public string LibelleFormeJuridique
        {
            get { return (string)GetValue(LibelleFormeJuridiqueProperty); }
            set { SetValue(LibelleFormeJuridiqueProperty, value); }
        }

        public string AcronymeFormeJuridique
        {
            get { return (string)GetValue(AcronymeFormeJuridiqueProperty); }
            set { SetValue(AcronymeFormeJuridiqueProperty, value); }
        }


        public List<SpecificitesParFormeJuridique> AvantagesFormeJuridique
        {
            get { return (List<SpecificitesParFormeJuridique>)GetValue(AvantagesFormeJuridiqueProperty); }
            set { SetValue(AvantagesFormeJuridiqueProperty, value); }
        }

        public List<SpecificitesParFormeJuridique> InconvenientsFormeJuridique
        {
            get { return (List<SpecificitesParFormeJuridique>)GetValue(InconvenientsFormeJuridiqueProperty); }
            set { SetValue(InconvenientsFormeJuridiqueProperty, value); }
        }
    }
}
