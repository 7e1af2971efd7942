/*
 * Declares the values of a titled notification list as dependency properties: the items to show, a
 * command for item clicks, a background and a title. The class only forwards its CLR properties to
 * GetValue and SetValue and leaves display to the markup loaded by InitializeComponent.
 */
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TuileListNotification.xaml
    /// </summary>
    public partial class TuileListNotification : UserControl
    {
        public const string ClickItemCommandPropertyName = "ClickItemCommand";
        public const string ItemSourcePropertyName = "ItemSource";
        public const string BackgroundTuileListPropertyName = "BackgroundTuileList";
        public const string TitrePropertyName = "Titre";

        /// <summary>
        /// Null by default; nothing in this class executes or checks it.
        /// </summary>
        public static readonly DependencyProperty ClickItemCommandProperty =
         DependencyProperty.Register("ClickItemCommand", typeof(ICommand), typeof(TuileListNotification), new UIPropertyMetadata(null));
        public ICommand ClickItemCommand
        {
            get { return (ICommand)GetValue(ClickItemCommandProperty); }
            set { SetValue(ClickItemCommandProperty, value); }
        }

        /// <summary>
        /// Typed IList, so arrays, List&lt;T&gt; and ObservableCollection&lt;T&gt; are accepted,
        /// but a plain IEnumerable such as a LINQ query is rejected by SetValue; the default null
        /// means no items.
        /// </summary>
        public static readonly DependencyProperty ItemSourceProperty =
        DependencyProperty.Register("ItemSource", typeof(IList), typeof(TuileListNotification), new UIPropertyMetadata(null));
        public IList ItemSource
        {
            get { return (IList)GetValue(ItemSourceProperty); }
            set { SetValue(ItemSourceProperty, value); }
        }


        /// <summary>
        /// Typed SolidColorBrush, so gradient or image brushes are rejected; the shared frozen
        /// Brushes.Transparent serves as default for every instance.
        /// </summary>
        public static readonly DependencyProperty BackgroundTuileListProperty =
            DependencyProperty.Register("BackgroundTuileList", typeof(SolidColorBrush), typeof(TuileListNotification), new UIPropertyMetadata(Brushes.Transparent));
        /// <summary>
        /// Couleur de fond de la liste
        /// </summary>
        public SolidColorBrush BackgroundTuileList
        {
            get { return (SolidColorBrush)GetValue(BackgroundTuileListProperty); }
            set { SetValue(BackgroundTuileListProperty, value); }
        }

        public static readonly DependencyProperty TitreProperty =
            DependencyProperty.Register("Titre", typeof(string), typeof(TuileListNotification), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// Titre de la liste
        /// </summary>
        public string Titre
        {
            get { return (string)GetValue(TitreProperty); }
            set { SetValue(TitreProperty, value); }
        }

        /// <summary>
        /// No DataContext is assigned, unlike ToogleSwitch, so the list inherits its parent's
        /// DataContext and bindings set on it from outside resolve there.
        /// </summary>
        public TuileListNotification()
        {
            InitializeComponent();
        }
    }
}
