/*
 * Backs a popup that shows one GraphAuditPrev chart above a close button, with its data context
 * taken from ViewModelLocator.APPopupIJVM. Two int dependency properties, WidthGraph and
 * HeightGraph, let the host or a binding size the chart; they default to 900 by 600.
 */
using System.Windows;
using System.Windows.Controls;

using System.Windows.Threading;

using Welvovo.Controls.Base.ControlesUtilisateur.Graphiques;
using Syncfusion.Data.Extensions;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPPopupIJ.xaml
    /// </summary>
    public partial class ucAPPopupIJ : UserControl
    {
        /// <summary>
        /// The UIPropertyMetadata default of 900 applies until a value set in markup, in code or by
        /// a binding replaces it for that instance.
        /// </summary>
        public static readonly DependencyProperty WidthGraphProperty = DependencyProperty.Register(
            nameof(WidthGraph),
            typeof(int),
            typeof(ucAPPopupIJ),
            new UIPropertyMetadata(900));

        public static readonly DependencyProperty HeightGraphProperty =  DependencyProperty.Register(
            nameof(HeightGraph),
            typeof(int),
            typeof(ucAPPopupIJ),
            new UIPropertyMetadata(600));

        public int WidthGraph
        {
            get { return (int)GetValue(WidthGraphProperty); }
            set { SetValue(WidthGraphProperty, value); }
        }
        public int HeightGraph
        {
            get { return (int)GetValue(HeightGraphProperty); }
            set { SetValue(HeightGraphProperty, value); }
        }

        public ucAPPopupIJ()
        {
            InitializeComponent();
            // Assigned after InitializeComponent, so it replaces any data context the popup would
            // otherwise inherit from its parent.
            DataContext = ViewModelLocator.APPopupIJVM;
        }

        /// <summary>
        /// Text names matching the two dependency properties, for places that need the property
        /// name as a string.
        /// </summary>
        public const string WidthGraphPropertyName = "WidthGraph";
        public const string HeightGraphPropertyName = "HeightGraph";
    }
}
