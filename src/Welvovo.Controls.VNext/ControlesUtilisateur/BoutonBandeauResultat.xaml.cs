/*
 * Presents one result-band button whose tiles come from a list of TuileResultat and reports its
 * selection state through a command. When IsChecked changes, the static callback runs
 * IsCheckedCommand with the control's Titre, so whoever binds the command learns which button
 * changed. When ListTuileResultat is assigned, its callback may shorten that list in place before
 * the markup shows it. The colour and title properties are plain dependency properties read by the
 * markup, with no logic in code.
 */
using Welvovo.Controls.Base;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    public partial class BoutonBandeauResultat : UserControl
    {

        /// <summary>
        /// String names of the properties below. Each one equals the name given to
        /// DependencyProperty.Register, so it can be used wherever a property name is needed as
        /// text.
        /// </summary>
        public const string IsCheckedCommandPropertyName = "IsCheckedCommand";
        public const string IsCheckedPropertyName = "IsChecked";
        /// <summary>
                         /// Color Back Ground
                         /// </summary>

        public const string BackgroundTuilePropertyName = "BackgroundTuile";

        /// <summary>
        /// Color Border Brush
        /// </summary>
        public const string BorderBrushTuilePropertyName = "BorderBrushTuile";

        /// <summary>
        /// Titre de la tuile.
        /// </summary>
        public const string TitrePropertyName = "Titre";
        public const string ListTuileResultatPropertyName = "ListTuileResultat";


        /// <summary>
        /// Command run each time IsChecked changes. It has no default, so nothing is executed until
        /// one is set or bound.
        /// </summary>
        public static readonly DependencyProperty IsCheckedCommandProperty = DependencyProperty.Register(
            nameof(IsCheckedCommand), typeof(System.Windows.Input.ICommand), typeof(BoutonBandeauResultat), new UIPropertyMetadata(null));

        public static readonly DependencyProperty IsCheckedProperty = DependencyProperty.Register(
           nameof(IsChecked), typeof(bool), typeof(BoutonBandeauResultat), new UIPropertyMetadata(false, IsCheckedCallBack));
        
        public System.Windows.Input.ICommand IsCheckedCommand
        {
            get { return (System.Windows.Input.ICommand)GetValue(IsCheckedCommandProperty); }
            set { SetValue(IsCheckedCommandProperty, value); }
        }

        public bool IsChecked
        {
            get { return (bool)GetValue(IsCheckedProperty); }
            set { SetValue(IsCheckedProperty, value); }
        }

        /// <summary>
        /// Runs for both checking and unchecking, but only when the stored value really differs,
        /// because WPF raises change callbacks only on an actual change. The command receives
        /// Titre, not the new bool, so a handler that needs the state must read it elsewhere. A
        /// null command is skipped by the null-conditional call.
        /// </summary>
        private static void IsCheckedCallBack(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            BoutonBandeauResultat control = d as BoutonBandeauResultat;
            if (control != null)
            {
                control.IsCheckedCommand?.Execute(control.Titre);
            }
                
        }
        
        /// <summary>
        /// Gets or Sets Color Back Ground
        /// </summary>
        public static readonly DependencyProperty BackgroundTuileProperty = DependencyProperty.Register(
            nameof(BackgroundTuile), typeof(SolidColorBrush), typeof(BoutonBandeauResultat), new UIPropertyMetadata(Brushes.Transparent));

        public SolidColorBrush BackgroundTuile
        {
            get { return (SolidColorBrush)GetValue(BackgroundTuileProperty); }
            set { SetValue(BackgroundTuileProperty, value); }
        }

        /// <summary>
        /// Gets or Sets Color Border Brush
        /// </summary>
        public static readonly DependencyProperty BorderBrushTuileProperty = DependencyProperty.Register(
            nameof(BorderBrushTuile), typeof(SolidColorBrush), typeof(BoutonBandeauResultat), new UIPropertyMetadata());

        /// <summary>
        /// Registered with empty metadata, so its default is null rather than a brush, unlike
        /// BackgroundTuile, which defaults to Transparent.
        /// </summary>
        public SolidColorBrush BorderBrushTuile
        {
            get { return (SolidColorBrush)GetValue(BorderBrushTuileProperty); }
            set { SetValue(BorderBrushTuileProperty, value); }
        }

        /// <summary>
        /// Gets or Sets Le titre de la tuile
        /// </summary>
        public static readonly DependencyProperty TitreProperty = DependencyProperty.Register(
            nameof(Titre), typeof(string), typeof(BoutonBandeauResultat), new UIPropertyMetadata("Le titre"));

        public string Titre
        {
            get { return (string)GetValue(TitreProperty); }
            set { SetValue(TitreProperty, value); }
        }

        /// <summary>
        /// Stores the caller's list object itself, and the change callback edits that same
        /// instance.
        /// </summary>
        public static readonly DependencyProperty ListTuileResultatProperty = DependencyProperty.Register(
            nameof(ListTuileResultat), typeof(List<TuileResultat>), typeof(BoutonBandeauResultat), new UIPropertyMetadata(null, CallBackListTuileResultat));

        public List<TuileResultat> ListTuileResultat
        {
            get { return (List<TuileResultat>)GetValue(ListTuileResultatProperty); }
            set { SetValue(ListTuileResultatProperty, value); }
        }

        
        /// <summary>
        /// Runs only when a different list reference is assigned; adding items to the same list
        /// later does not trigger it. When the new list has more than two items, the item at index
        /// 2 is removed in place, so a list of three tiles [A, B, C] becomes [A, B], and the
        /// caller's list is shortened too. A null value, or one that is not a list, is ignored.
        /// </summary>
        private static void CallBackListTuileResultat(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            List<TuileResultat> listTuileResultat = e.NewValue as List<TuileResultat>;
            if(listTuileResultat != null && listTuileResultat?.Count > 2)
            {
                listTuileResultat.RemoveAt(2);
            }
            
        }

        public BoutonBandeauResultat()
        {
            InitializeComponent();
            
        }
        
    }
}
