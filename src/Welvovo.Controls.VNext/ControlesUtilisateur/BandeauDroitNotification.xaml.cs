/*
 * Manages a right-hand banner that switches between a narrow icon column and a wide panel. The
 * screen width is read in the constructor and cached. The fold-or-unfold decision based on it
 * is applied then, and again when a system parameter change alters that width, while two buttons fold or unfold
 * the banner by hand. Two notification lists, two click commands, the banner's visibility and an
 * address defaulting to a local HTML file arrive through dependency properties for the markup.
 * Hyperlinks are opened outside the application.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Navigation;
using System.Windows.Resources;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Controls.VNext.Helpers;
using ListViewItem = Welvovo.Controls.VNext.ControlesUtilisateur.Models.ListViewItem;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour BandeauDroitNotification.xaml
    /// </summary>
    public partial class BandeauDroitNotification : UserControl
    {
        /// <summary>
        /// Set in the constructor and refreshed when a system parameter change alters the screen
        /// width, so each resize decision uses the latest measured width.
        /// </summary>
        private double _screenWidth;

        #region ClickItemComandTuile2 : ICommand property

        public const string ClickItemComandTuile2PropertyName = "ClickItemComandTuile2";

        /// <summary>
        /// ClickItemComandTuile2 Dependency Property
        /// </summary>
        public static readonly DependencyProperty ClickItemComandTuile2Property =
            DependencyProperty.Register("ClickItemComandTuile2", typeof(ICommand), typeof(BandeauDroitNotification));

        public ICommand ClickItemComandTuile2
        {
            get { return (ICommand)GetValue(ClickItemComandTuile2Property); }
            set { SetValue(ClickItemComandTuile2Property, value); }
        }
        #endregion

        #region ClickItemComandTuile1 : ICommand property

        public const string ClickItemComandTuile1PropertyName = "ClickItemComandTuile1";

        /// <summary>
        /// ClickItemComandTuile1 Dependency Property
        /// </summary>
        public static readonly DependencyProperty ClickItemComandTuile1Property =
            DependencyProperty.Register(ClickItemComandTuile1PropertyName, typeof(ICommand), typeof(BandeauDroitNotification));

        public ICommand ClickItemComandTuile1
        {
            get { return (ICommand)GetValue(ClickItemComandTuile1Property); }
            set { SetValue(ClickItemComandTuile1Property, value); }
        }
        #endregion

        #region SourceWdebview property

        public const string SourceWdebviewPropertyName = "SourceWdebview";

        /// <summary>
        /// The default Uri is built once, when the type initialises, from the application's base
        /// folder and a relative asset path. Path.Combine gives an absolute path, which Uri turns
        /// into a file URI, and all instances share this default until one is set.
        /// </summary>
        public static readonly DependencyProperty SourceWdebviewProperty =
            DependencyProperty.Register(SourceWdebviewPropertyName,
                                        typeof(Uri),
                                        typeof(BandeauDroitNotification),
                                        new UIPropertyMetadata(new Uri(Path.Combine(AppContext.BaseDirectory, "Assets\\TorverenApp.html")))
                                       );

        /// <summary>
        /// Gets or sets the SourceWdebview property.  
        /// </summary>
        public Uri SourceWdebview
        {
            get { return (Uri)GetValue(SourceWdebviewProperty); }
            set { SetValue(SourceWdebviewProperty, value); }
        }
        #endregion

        #region BandeauDroitVisibility property

        public const string BandeauDroitVisibilityPropertyName = "BandeauDroitVisibility";

        /// <summary>
        /// BandeauDroitVisibility Dependency Property
        /// </summary>
        public static readonly DependencyProperty BandeauDroitVisibilityProperty =
            DependencyProperty.Register(BandeauDroitVisibilityPropertyName, typeof(Visibility), typeof(BandeauDroitNotification),
                                        new UIPropertyMetadata(Visibility.Collapsed));

        /// <summary>
        /// Gets or sets the BandeauDroitVisibility property.
        /// </summary>
        public Visibility BandeauDroitVisibility
        {
            // Starts Collapsed from the metadata. The code-behind only holds this value and never
            // reads or changes it.
            get { return (Visibility)GetValue(BandeauDroitVisibilityProperty); }
            set { SetValue(BandeauDroitVisibilityProperty, value); }
        }
        #endregion

        #region ItemSourceTuile1 property
        public const string ItemSourceTuile1PropertyName = "ItemSourceTuile1";

        public static readonly DependencyProperty ItemSourceTuile1Property =
            DependencyProperty.Register(ItemSourceTuile1PropertyName,
                                        typeof(List<ListViewItem>),
                                        typeof(BandeauDroitNotification),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the ItemSourceTuile1 property.  
        /// </summary>
        public List<ListViewItem> ItemSourceTuile1
        {
            // List<T> raises no collection change notifications, so items added to the same list
            // after assignment do not reach bound views. Assigning a new list does.
            get { return (List<ListViewItem>)GetValue(ItemSourceTuile1Property); }
            set { SetValue(ItemSourceTuile1Property, value); }
        }
        #endregion

        #region ItemSourceTuile2 property

        public const string ItemSourceTuile2PropertyName = "ItemSourceTuile2";
        /// <summary>
        /// ItemSourceTuile2 Dependency Property
        /// </summary>
        public static readonly DependencyProperty ItemSourceTuile2Property =
            DependencyProperty.Register(ItemSourceTuile2PropertyName,
                                        typeof(List<ListViewItem>),
                                        typeof(BandeauDroitNotification),
                                        new UIPropertyMetadata((PropertyChangedCallback)null));

        /// <summary>
        /// Gets or sets the ItemSourceTuile2 property.  
        /// </summary>
        public List<ListViewItem> ItemSourceTuile2
        {
            get { return (List<ListViewItem>)GetValue(ItemSourceTuile2Property); }
            set { SetValue(ItemSourceTuile2Property, value); }
        }
        #endregion

        public BandeauDroitNotification()
        {
            // Must come first: the resize call just below goes through Deplier or Replier, which
            // use the named elements GridColumnIcon and GridWideColum that this call creates.
            this.InitializeComponent();

            _screenWidth = ScreenSizeHelper.GetWidth();

            // Initial resize for the case where the window has the startup state "maximized"
            BandeauDroitResize();

            // The handler runs on a change to any static SystemParameters property, not only size
            // changes. It re-applies the decision only when the screen width has changed, so the
            // state the buttons last set is otherwise kept. It is attached only while loaded.
            Loaded += BandeauDroitNotification_Loaded;
            Unloaded += BandeauDroitNotification_Unloaded;
        }

        private void BandeauDroitNotification_Loaded(object sender, RoutedEventArgs e)
        {
            SystemParameters.StaticPropertyChanged -= SystemParameters_StaticPropertyChanged;
            SystemParameters.StaticPropertyChanged += SystemParameters_StaticPropertyChanged;
            ResizeIfWidthChanged();
        }

        private void BandeauDroitNotification_Unloaded(object sender, RoutedEventArgs e)
        {
            SystemParameters.StaticPropertyChanged -= SystemParameters_StaticPropertyChanged;
        }

        private void SystemParameters_StaticPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            ResizeIfWidthChanged();
        }

        private void ResizeIfWidthChanged()
        {
            double width = ScreenSizeHelper.GetWidth();
            if (width != _screenWidth)
            {
                _screenWidth = width;
                BandeauDroitResize();
            }
        }

        private void BandeauDroitResize()
        {
            // Example: a cached width of 1024 is at most 1040, so the banner folds to icons. A
            // width of 1920 unfolds it, and exactly 1040 still folds.
            if (_screenWidth <= 1040)
            {
                Replier();
            }
            else
            {
                Deplier();
            }
        }

        private void BtnDeplier_Click(object sender, RoutedEventArgs e)
        {
            Deplier();
        }

        private void Deplier()
        {
            // Only one of the two elements is visible at a time. Replier swaps them back in the
            // mirror order.
            GridColumnIcon.Visibility = Visibility.Collapsed;
            GridWideColum.Visibility = Visibility.Visible;

            // The control takes the Width of the now-visible element. If GridWideColum has no
            // explicit Width, the value is NaN and the control falls back to automatic sizing.
            this.Width = GridWideColum.Width;
        }

        private void BtnReplier_Click(object sender, RoutedEventArgs e)
        {
            Replier();
        }

        private void Replier()
        {
            GridWideColum.Visibility = Visibility.Collapsed;
            GridColumnIcon.Visibility = Visibility.Visible;

            // Follows the same width rule as Deplier, using the icon column's Width so the control
            // shrinks to it.
            this.Width = GridColumnIcon.Width;
        }

        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            // Hands the link to the shell through Process.Start, which opens it with the system's
            // default handler rather than inside the application.
            Process.Start(e.Uri.ToString());
        }
    }
}
