/*
 * Holds a text value and a flag that switches between display and edit mode. Two buttons turn the
 * flag on and off, and the XAML binds to both properties through the inner content's data context.
 */
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour EditableField.xaml
    /// </summary>
    public partial class EditableField : UserControl
    {
        public const string EditableTextPropertyName = "EditableText";
        public const string IsEditionModePropertyName = "IsEditionMode";

        public static readonly DependencyProperty IsEditionModeProperty =
           DependencyProperty.Register(IsEditionModePropertyName, typeof(bool), typeof(EditableField), new UIPropertyMetadata(false));

        public static readonly DependencyProperty EditableTextProperty =
            DependencyProperty.Register(EditableTextPropertyName, typeof(string), typeof(EditableField), new UIPropertyMetadata(""));



        public string EditableText
        {
            get { return (string)GetValue(EditableTextProperty); }
            set { SetValue(EditableTextProperty, value); }
        }

        public bool IsEditionMode
        {
            get { return (bool)GetValue(IsEditionModeProperty); }
            set { SetValue(IsEditionModeProperty, value); }
        }

        public EditableField()
        {
            this.InitializeComponent();
            // Only the inner content points at the control, so bindings placed on the control
            // itself from outside still resolve against the inherited data context.
            EditableFieldContent.DataContext = this;
        }

        private void btEdit_Click(object sender, RoutedEventArgs e)
        {
            IsEditionMode = true;
        }


        private void btValid_Click(object sender, RoutedEventArgs e)
        {
            // Leaving edit mode only clears the flag, and EditableText keeps whatever the bindings
            // wrote into it.
            IsEditionMode = false;
        }
    }
}
