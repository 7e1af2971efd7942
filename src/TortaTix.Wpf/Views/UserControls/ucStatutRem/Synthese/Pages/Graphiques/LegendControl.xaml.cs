/*
 * Exposes a bindable Legends collection for the control's XAML to display. The code only registers
 * the dependency property and loads the markup.
 */
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages.Graphiques
{
    /// <summary>
    /// Interaction logic for LegendControl.xaml
    /// </summary>
    public partial class LegendControl : UserControl
    {
        public const string LegendsPropertyName = "Legends";
        /// <summary>
        /// The default is null, so the XAML has to cope with no collection until one is set or
        /// bound.
        /// </summary>
        public static readonly DependencyProperty LegendsProperty = System.Windows.DependencyProperty.Register(LegendsPropertyName, typeof(ObservableCollection<LegendItem>), typeof(LegendControl), new UIPropertyMetadata(null));
        /// <summary>
        /// This wrapper only reads and writes the dependency property. Bindings bypass it, so logic
        /// added here would not run for them.
        /// </summary>
        public ObservableCollection<LegendItem> Legends
        {
            get { return (ObservableCollection<LegendItem>)this.GetValue(LegendsProperty); }
            set { this.SetValue(LegendsProperty, value); }
        }
        public LegendControl()
        {
            InitializeComponent();
        }
    }
}
