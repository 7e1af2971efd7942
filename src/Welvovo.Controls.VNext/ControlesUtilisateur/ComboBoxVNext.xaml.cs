/*
 * Wraps a combo box with a label, a list of strings to choose from, and a property that receives
 * the chosen text. In code, selection flows one way only: when the inner combo box changes
 * selection, the handler copies the chosen string into TextSelectedComboBoxVNext, where a binding
 * can pick it up.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour ComboBoxVNext.xaml
    /// </summary>
    public partial class ComboBoxVNext : UserControl
    {
        public const string DisplayMemberPathPropertyName = "DisplayMemberPath";
        public const string ItemSourceComboBoxVNextPropertyName = "ItemSourceComboBoxVNext";
        public const string TextSelectedComboBoxVNextPropertyName = "TextSelectedComboBoxVNext";
        public const string LabelComboBoxVNextPropertyName = "LabelComboBoxVNext";

        /// <summary>
        /// Gets and sets Path du membre 
        /// </summary>
        public static readonly DependencyProperty DisplayMemberPathProperty = DependencyProperty.Register(
            nameof(DisplayMemberPath), typeof(string), typeof(ComboBoxVNext), new UIPropertyMetadata(string.Empty));

        public string DisplayMemberPath
        {
            get { return (string)GetValue(DisplayMemberPathProperty); }
            set { SetValue(DisplayMemberPathProperty, value); }
        }
        /// <summary>
        /// Gets and sets itemSource de la combobox
        /// </summary>
        public static readonly DependencyProperty ItemSourceComboBoxVNextProperty = DependencyProperty.Register(
            nameof(ItemSourceComboBoxVNext), typeof(List<string>), typeof(ComboBoxVNext), new UIPropertyMetadata(null));

        public List<string> ItemSourceComboBoxVNext
        {
            get { return (List<string>)GetValue(ItemSourceComboBoxVNextProperty); }
            set { SetValue(ItemSourceComboBoxVNextProperty, value); }
        }
        /// <summary>
        /// Gets and sets le text Selected de la combobox
        /// </summary>
        private static readonly DependencyProperty TextSelectedComboBoxVNextProperty = DependencyProperty.Register(
            nameof(TextSelectedComboBoxVNext), typeof(string), typeof(ComboBoxVNext), new UIPropertyMetadata("TextSelectedComboBoxVnext"));

        /// <summary>
        /// Registered without two-way-by-default metadata, so a binding needs Mode=TwoWay to carry
        /// the chosen text back to its source. Until a selection occurs, the property holds its
        /// placeholder default.
        /// </summary>
        public string TextSelectedComboBoxVNext
        {
            get { return (string)GetValue(TextSelectedComboBoxVNextProperty); }
            set { SetValue(TextSelectedComboBoxVNextProperty, value); }
        }

        /// <summary>
        /// Gets and sets Label du composant
        /// </summary>
        public static readonly DependencyProperty LabelComboBoxVNextProperty = DependencyProperty.Register(
            nameof(LabelComboBoxVNext), typeof(string), typeof(ComboBoxVNext), new UIPropertyMetadata("LabelComboBoxVNext"));

        public string LabelComboBoxVNext
        {
            get { return (string)GetValue(LabelComboBoxVNextProperty); }
            set { SetValue(LabelComboBoxVNextProperty, value); }
        }


        public ComboBoxVNext()
        {
            InitializeComponent();
        }
        /// <summary>
        /// Only a string selection is copied: with items [a, b], choosing b sets the property to b.
        /// When the selection is cleared, SelectedItem is null, the pattern match fails, and the
        /// previous text stays.
        /// </summary>
        private void comboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if((sender as ComboBox)?.SelectedItem is string s)
                TextSelectedComboBoxVNext = s;
        }
    }
}
