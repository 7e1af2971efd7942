/*
 * Shows a list of Choice items in a popup and stores the selected choice's IdChoice, as text, in
 * the inherited Result. SelectedItem (the choice text), SelectedIndex and Result are kept in step.
 * Setting SelectedItem looks up its index, and the SelectedIndex callback then reads the choice at
 * that index and writes both its text and its identifier. When Choices is assigned or the popup
 * loads, an empty Result selects a default choice, and otherwise the choice whose IdChoice matches
 * the parsed Result is shown. The popup is also re-placed whenever its window moves.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionChoicesOptimiseur.xaml
    /// </summary>
    public partial class QuestionChoicesOptimiseur : QuestionBase, INotifyPropertyChanged
    {
        #region Fields

        /// <summary>
        /// L'item selectionné de la question liste de choix
        /// </summary>
        public const string SelectedItemPropertyName = "SelectedItem";

        /// <summary>
        /// L'index de l'item selectionné de la question liste de choix
        /// </summary>
        public const string SelectedIndexPropertyName = "SelectedIndex";

        /// <summary>
        /// Le texte de l'item selectionné de la question liste de choix
        /// </summary>
        private string _selectedItem = string.Empty;

        /// <summary>
        /// Les choix de la question liste de choix
        /// </summary>
        public const string ChoicesPropertyName = "Choices";

        /// <summary>
        /// Référence au DependencyProperty SelectedIndex 
        /// </summary>
        public static readonly DependencyProperty SelectedIndexProperty =
            DependencyProperty.Register(
                SelectedIndexPropertyName,
                typeof(int),
                typeof(QuestionChoicesOptimiseur),
                new UIPropertyMetadata(0, new PropertyChangedCallback(SelectedIndexChanged)));

        private Window _parentWindow;

        private System.EventHandler _locationChangedHandler;

        /// <summary>
        /// Référence au DependencyProperty Choices 
        /// </summary>
        public static readonly DependencyProperty ChoicesProperty =
            DependencyProperty.Register(
                ChoicesPropertyName,
                typeof(List<Choice>),
                typeof(QuestionChoicesOptimiseur),
                new UIPropertyMetadata(null, new PropertyChangedCallback(ChoicesChangedCallBack)));

        #endregion Fields

        #region Properties

        /// <summary>
        /// Le texte de l'item selectionné
        /// </summary>
        public string SelectedItem
        {
            // Plain CLR property, reported through INotifyPropertyChanged rather than a dependency
            // property.
            get { return _selectedItem; }
            set
            {
                // This guard ends the cycle between this setter and SelectedIndexChanged, which
                // sets SelectedItem back to the same text.
                if (_selectedItem == value)
                    return;

                _selectedItem = value;
                // FindIndex gives the first choice with that text, or -1 if none matches. Example
                // with Choices [A, B]: "Z" gives -1, which the callback maps to 0. SelectedItem
                // then becomes "A", SelectedIndex 0, and Result A's identifier.
                SelectedIndex = Choices.FindIndex(c => c.ChoiceText == value);
                RaisePropertyChanged(SelectedItemPropertyName);
            }
        }

        /// <summary>
        /// L'index de l'item selectionné [int]
        /// </summary>
        public int SelectedIndex
        {
            get { return (int)GetValue(SelectedIndexProperty); }
            set { SetValue(SelectedIndexProperty, value); }
        }

        /// <summary>
        /// SelectedIndex changed
        /// </summary>
        private static void SelectedIndexChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var questionChoicesSuggestBox = d as QuestionChoicesOptimiseur;
            if (questionChoicesSuggestBox != null)
            {
                // A negative index, such as -1 when no text matched, falls back to the first
                // choice in list order.
                int nindex = (int)e.NewValue >= 0 ? (int)e.NewValue : 0;
                if (nindex >= questionChoicesSuggestBox.Choices.Count)
                    return;
                questionChoicesSuggestBox.SelectedItem = questionChoicesSuggestBox.Choices.ElementAt(nindex).ChoiceText;
                questionChoicesSuggestBox.Result = questionChoicesSuggestBox.Choices.ElementAt(nindex).IdChoice.ToString();
            }
        }

        /// <summary>
        /// Les choix de la suggest box [List<Choice>]
        /// </summary>
        public List<Choice> Choices
        {
            get { return (List<Choice>)GetValue(ChoicesProperty); }
            set { SetValue(ChoicesProperty, value); }
        }

        /// <summary>
        /// Choices changed
        /// </summary>
        private static void ChoicesChangedCallBack(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var questionChoicesCombobox = d as QuestionChoicesOptimiseur;
            // The order by IdChoice is used only to pick the default, so with an empty Result the
            // choice with the lowest IdChoice is selected, not the first one in the list.
            var listeChoix = questionChoicesCombobox.Choices.OrderBy(c => c.IdChoice);
            if (string.IsNullOrEmpty(questionChoicesCombobox.Result))
            {
                questionChoicesCombobox.SelectedItem = listeChoix.FirstOrDefault()?.ChoiceText ?? string.Empty;
                questionChoicesCombobox.Result = listeChoix.FirstOrDefault()?.IdChoice.ToString() ?? string.Empty;
            }
            else
            {
                // If parsing fails, idChoice is 0, so a non-numeric Result selects a choice whose
                // IdChoice equals 0. If no choice matches, SelectedItem becomes null.
                int.TryParse(questionChoicesCombobox.Result, out int idChoice);
                questionChoicesCombobox.SelectedItem = questionChoicesCombobox.Choices
                    .FirstOrDefault(ch => ch.IdChoice.Equals(idChoice))?.ChoiceText;
            }
        }

        #endregion

        #region INotifyPropertyChanged

        /// <summary>
        /// Événement de changement de propriété
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Notifie le changement d'une propriété
        /// </summary>
        protected void RaisePropertyChanged(string propertyName)
        {
            // Copying to a local first keeps the null check and the call on the same delegate,
            // even if a handler is removed in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region Constructeurs

        /// <summary>
        /// Constructeur par défaut
        /// </summary>
        public QuestionChoicesOptimiseur()
        {
            InitializeComponent();
        }

        #endregion

        #region Events

        /// <summary>
        /// Ferme la popup lors d'un clic
        /// </summary>
        private void myPopup_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            // Any mouse press inside the popup closes it. The preview event is used because it is
            // raised even when a child marks the bubbling event as handled.
            var popup = sender as Popup;
            if (popup != null)
                popup.IsOpen = false;
        }

        private void myPopup_Loaded(object sender, RoutedEventArgs e)
        {
            // Hooks window moves before the selection is set. The handler is removed again when
            // the popup unloads.
            AncrageDeLaPopup((Popup)sender);

            // Unlike ChoicesChangedCallBack, this picks the first choice in list order, not the
            // lowest IdChoice. It does nothing while Choices is empty or unset.
            if (string.IsNullOrEmpty(Result))
            {
                var premierChoix = Choices?.FirstOrDefault();
                if (premierChoix != null)
                {
                    SelectedItem = premierChoix.ChoiceText;
                    Result = premierChoix.IdChoice.ToString();
                }
            }
            else
            {
                // Same lookup as in ChoicesChangedCallBack: a failed parse gives 0, and a missing
                // match gives a null SelectedItem.
                int.TryParse(Result, out int idChoice);
                var selectedChoice = Choices?.FirstOrDefault(ch => ch.IdChoice.Equals(idChoice));
                SelectedItem = selectedChoice?.ChoiceText;
            }
        }

        private void AncrageDeLaPopup(Popup myPopup)
        {
            // If the placement target is not inside a window, GetWindow returns null and the popup
            // is left unanchored.
            DetacherDeLaFenetre();
            Window parentWindow = Window.GetWindow(myPopup.PlacementTarget);
            if (parentWindow != null)
            {
                _parentWindow = parentWindow;
                myPopup.Unloaded -= myPopup_Unloaded;
                myPopup.Unloaded += myPopup_Unloaded;
                _locationChangedHandler = delegate (object senderBis, System.EventArgs args)
                {
                    // A popup does not follow its window when the window moves. Changing
                    // HorizontalOffset by one and back makes it recompute its position against
                    // PlacementTarget, with no net offset change.
                    double horizontalOffset = myPopup.HorizontalOffset;

                    myPopup.HorizontalOffset = horizontalOffset + 1;
                    myPopup.HorizontalOffset = horizontalOffset;
                };
                parentWindow.LocationChanged += _locationChangedHandler;
            }
        }

        private void myPopup_Unloaded(object sender, RoutedEventArgs e)
        {
            DetacherDeLaFenetre();
        }

        private void DetacherDeLaFenetre()
        {
            if (_parentWindow != null && _locationChangedHandler != null)
                _parentWindow.LocationChanged -= _locationChangedHandler;
            _parentWindow = null;
            _locationChangedHandler = null;
        }

        #endregion
    }
}
