/*
 * Hosts content in a window whose title, size, action buttons, item list and content data context
 * come from dependency properties set by the caller. The constructor stores whether the tabs are
 * visible, and once the window has loaded it selects the first entry of listViewButtons. Clicking
 * the close text block closes the window, and moving the mouse with the left button held drags it.
 * IsOngletsVisibles and IsGridUcEtatCivilEnabled are plain properties that raise PropertyChanged
 * for bindings.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.Entity;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour PopupVNext.xaml
    /// </summary>
    public partial class PopupVNext : Window, INotifyPropertyChanged
    {
        #region Constructeurs
        public PopupVNext(bool isOngletsVisibles = true, EMission mission = EMission.Indetermine)
        {
            InitializeComponent();

            // Selection waits for Loaded, so the first entry is chosen after the window's bindings
            // have supplied listViewButtons with its items.
            Loaded += PopupVNext_Loaded;

            // Goes through the setter so the view is notified. Because _isOngletsVisibles starts
            // false, passing false raises no notification.
            IsOngletsVisibles = isOngletsVisibles;
        }

        private void PopupVNext_Loaded(object sender, RoutedEventArgs e)
        {
            listViewButtons.SelectedIndex = 0;
        }

        #endregion

        #region Private Attripute


        /// <summary>
        /// Starts true, so the grid stays enabled until the host sets the property to false.
        /// </summary>
        private bool _isGridUcEtatCivilEnabled = true;

        #endregion

        #region Public Attribute || Properties


        /// <summary>
        /// Permet d'être à TRUE à la premiere view
        /// </summary>
        public bool IsOngletsVisibles
        {
            get { return _isOngletsVisibles; }
            set
            {
                if (_isOngletsVisibles == value)
                {
                    return;
                }
                _isOngletsVisibles = value;
                RaisePropertyChanged(IsOngletsVisiblesPropertyName);
            }
        }

        /// <summary>
        /// False quand on click sur l'update sinon toujours a TRUE
        /// </summary>
        public bool IsGridUcEtatCivilEnabled
        {
            get { return _isGridUcEtatCivilEnabled; }
            set
            {
                if (_isGridUcEtatCivilEnabled == value)
                {
                    return;
                }
                _isGridUcEtatCivilEnabled = value;
                RaisePropertyChanged(IsGridUcEtatCivilEnabledPropertyName);
            }
        }

        /// <summary>
        /// CallerMemberName fills the name when called from inside a property, but the setters here
        /// pass their constants explicitly.
        /// </summary>
        protected void RaisePropertyChanged([CallerMemberName] string name = null)
            => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));


        #endregion

        #region Dependancy Properties

        public double HeightContent
        {
            get { return (double)GetValue(HeightContentProperty); }
            set { SetValue(HeightContentProperty, value); }
        }

        /// <summary>
        /// Default height of 950 device-independent units until the host sets its own.
        /// </summary>
        public static readonly DependencyProperty HeightContentProperty =
            DependencyProperty.Register("HeightContent", typeof(double), typeof(PopupVNext)
            , new UIPropertyMetadata(950D));



        public double WidthContent
        {
            get { return (double)GetValue(WidthContentProperty); }
            set { SetValue(WidthContentProperty, value); }
        }



        public static readonly DependencyProperty WidthContentProperty =
            DependencyProperty.Register("WidthContent", typeof(double?), typeof(PopupVNext)
            , new UIPropertyMetadata(950D));

        public List<BoutonsAction> BoutonsActionList
        {
            get { return (List<BoutonsAction>)GetValue(BoutonsActionListProperty); }
            set { SetValue(BoutonsActionListProperty, value); }
        }

        public static readonly DependencyProperty BoutonsActionListProperty =
            DependencyProperty.Register("BoutonsActionList", typeof(List<BoutonsAction>), typeof(PopupVNext)
            , new UIPropertyMetadata(null));


        /// <summary>
        /// Typed as object so that any view model can be handed to the current content.
        /// </summary>
        public object DataContextCurrentContent
        {
            get { return GetValue(DataContextCurrentContentProperty); }
            set { SetValue(DataContextCurrentContentProperty, value); }
        }

        public static readonly DependencyProperty DataContextCurrentContentProperty =
           DependencyProperty.Register("DataContextCurrentContent", typeof(object), typeof(PopupVNext)
            , new UIPropertyMetadata(null));


        #endregion

        #region Methods || Events
        /// <summary>
        /// Any mouse button pressed on the close text block closes the window at once.
        /// </summary>
        private void TextBlock_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            Close();
        }

        private void ucPopup_MouseMove(object sender, MouseEventArgs e)
        {
            // DragMove throws unless the left button is down, hence the check; once called, it
            // hands the move to the window until the button is released.
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                DragMove();
            }
        }
        #endregion

        #region INotifyPropertyChanged Members
        public List<ListPopupVNextItem> ItemsSource
        {
            get { return (List<ListPopupVNextItem>)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(List<ListPopupVNextItem>), typeof(PopupVNext)
               , new UIPropertyMetadata(null));


        public string TitlePopup
        {
            get { return (string)GetValue(TitlePopupProperty); }
            set { SetValue(TitlePopupProperty, value); }
        }

        /// <summary>
        /// The title shows a placeholder text until the host sets TitlePopup.
        /// </summary>
        public static readonly DependencyProperty TitlePopupProperty =
            DependencyProperty.Register("TitlePopup", typeof(string), typeof(PopupVNext)
            , new UIPropertyMetadata("Mon titre"));


        public event PropertyChangedEventHandler PropertyChanged;

        private bool _isOngletsVisibles;

        /// <summary>
        /// Names passed to RaisePropertyChanged; each must match its property name exactly for
        /// bindings to refresh.
        /// </summary>
        public const string IsOngletsVisiblesPropertyName = "IsOngletsVisibles";
        public const string IsGridUcEtatCivilEnabledPropertyName = "IsGridUcEtatCivilEnabled";
        public const string HeightContentPropertyName = "HeightContent";
        public const string WidthContentPropertyName = "WidthContent";
        public const string BoutonsActionListPropertyName = "BoutonsActionList";
        public const string DataContextCurrentContentPropertyName = "DataContextCurrentContent";
        public const string ItemsSourcePropertyName = "ItemsSource";
        public const string TitlePopupPropertyName = "TitlePopup";
        #endregion

    }
}
