/*
 * Keeps the compared-status dialog's state in the StatutRemCotisationDirViewModel taken from
 * DataContext. At construction only cartoucheStatutActuel is active. A click on a cartouche maps
 * its TypesSituation to ETypesSituation by integer value, swaps in that situation's questions and
 * makes that cartouche the single active one. Every text change in a question TextBox looks up the
 * question by the TextBox Tag and records it in the answered-questions dictionary, under the
 * question set that is currently chosen.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels.STATUTREMVM;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace TortaTix.Wpf.Views.Windows.StatutRem
{
   public partial class PrestationsSocialesWindow : Window
    {
        #region Initialisation
        public PrestationsSocialesWindow()
        {
            InitializeComponent();

            // Active/desactive le statut actuel au chargement
            foreach (var element in stackCartouches.Children)
            {
                // Children that are not cartouches are skipped by the as-cast.
                var cartouche = element as ucCartoucheStatutAComparer;
                if (cartouche != null)
                {
                    // The cartouche is picked by its XAML x:Name, so renaming
                    // cartoucheStatutActuel in markup would leave every cartouche inactive.
                    if (cartouche.Name == "cartoucheStatutActuel")
                        cartouche.IsActive = true;
                    else
                        cartouche.IsActive = false;
                }
            }
            
        }
        #endregion

        #region Evenements [FONCTONS]
        /// <summary>
        /// Charge les questions de la situation du cartouche cliqué
        /// et active ce cartouche
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void cartouches_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Both casts throw InvalidCastException if the handler is attached to another control
            // or DataContext is another view model type.
            var _item = (ucCartoucheStatutAComparer)sender;
            var _viewModel = (StatutRemCotisationDirViewModel)DataContext;

            var _itemSituation = (int)_item.TypesSituation;

            // If no ETypesSituation member has the cartouche's integer value, the zero value of
            // the enum is used.
            ETypesSituation _enumSituation = default(ETypesSituation);
            // Matching is by numeric value, not by name: a TypesSituation worth 2 selects the
            // ETypesSituation member whose value is 2.
            foreach (ETypesSituation item in Enum.GetValues(typeof(ETypesSituation)))
            {
                if ((int)item == _itemSituation)
                    _enumSituation = item;
            }
            // Replacing QuestionBySituationChoisi changes the source of the bound DicoQuestions
            // list.
            _viewModel.QuestionBySituationChoisi = _viewModel.QuestionsBySituation[_enumSituation];

            //Désactive tous les statuts survolés
            foreach (var element in stackCartouches.Children)
            {
                // Clearing every cartouche before activating the sender leaves exactly one active.
                var cartouche = element as ucCartoucheStatutAComparer;
                if (cartouche != null)
                    cartouche.IsActive = false;
            }
            //Active le statut survolé
            _item.IsActive = true;
        }

        /// <summary>
        /// Recupere les reponses de l'utilisateur dans les textbox
        /// les values saisies sont recuperés dans le tag du textBox
        /// l'evenement s'actionne pour chaque textbox
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {            
            // The Tag holds the DicoQuestions key bound in the item template, and TextBoxes
            // without one are ignored.
            if (((TextBox)sender).Tag != null)
            {
                var viewModel = (StatutRemCotisationDirViewModel)DataContext;
                // The Tag string is converted to an int, then used as the DicoQuestions key of the
                // chosen situation.
                QuestionBase question = viewModel.QuestionBySituationChoisi.DicoQuestions[TortaTix.Wpf.Helpers.ConversionHelper.ConvertStringToInt(((TextBox)sender).Tag.ToString())];

                //stocke la question dans un dictionnaire en fonction de la situation choisie
                if (!viewModel.QuestionBasesPrestationsSocialesRepondues.ContainsKey(viewModel.QuestionBySituationChoisi))             
                    viewModel.QuestionBasesPrestationsSocialesRepondues.Add(viewModel.QuestionBySituationChoisi,new System.Collections.Generic.List<QuestionBase>());

                // Remove-then-add keeps one entry per QuestionId in each situation's list. Typing
                // "12" fires this twice, yet the list still holds that question once, now at the
                // end.
                if (viewModel.QuestionBasesPrestationsSocialesRepondues[viewModel.QuestionBySituationChoisi].Any(qb => qb.QuestionId == question.QuestionId))
                {
                    QuestionBase questionToModify = viewModel.QuestionBasesPrestationsSocialesRepondues[viewModel.QuestionBySituationChoisi].First(qb => qb.QuestionId == question.QuestionId);
                    viewModel.QuestionBasesPrestationsSocialesRepondues[viewModel.QuestionBySituationChoisi].Remove(questionToModify);
                }

                viewModel.QuestionBasesPrestationsSocialesRepondues[viewModel.QuestionBySituationChoisi].Add(question);
            }
        }       
        #endregion

        /// <summary>
        /// Dependency property stored in SituationChoisieProperty, null by default.
        /// </summary>
        public Situation SituationChoisie
        {
            get { return (Situation)GetValue(SituationChoisieProperty); }
            set { SetValue(SituationChoisieProperty, value); }
        }

        public static readonly DependencyProperty SituationChoisieProperty = DependencyProperty.Register("SituationChoisie",
                                                                                                 typeof(Situation),
                                                                                                 typeof(PrestationsSocialesWindow),
                                                                                                 new UIPropertyMetadata(null));

        /// <summary>
        /// Must stay equal to the name registered for SituationChoisieProperty.
        /// </summary>
        public const string SituationChoisiePropertyName = "SituationChoisie";
    }
}
