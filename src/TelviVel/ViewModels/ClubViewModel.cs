/*
 * Fills the club list once at construction from the data service and opens one item at a time in a
 * modal window. VoirPlus decides whether the item counts as a link and selects it while the window
 * is shown. It reports the item's title to telemetry and clears the selection once the window
 * closes. A static event tells subscribers when the pop-up opens and closes. Download opens the
 * selected item's link only if it is an http or https address.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using TelviVel.Services;
using TelviVel.Model;
using TelviVel.Views;
using System.IO;

namespace TelviVel.ViewModels
{
    public class ClubViewModel : ViewModelBase
    {
        ApplicationInsightHelper applicationInsightHelper;
        //Membres 
        private IDataService dataService;

        //les commandes
        public RelayCommand CloseClubPageCommand { get; set; }
        public RelayCommand<int> VoirPlusCommand { get; set; }
        public RelayCommand<Grid> SizeChangedCommand { get; set; }
        public RelayCommand DownloadCommand { get; set; }

        public delegate void OpenPopupHandler(bool value);
        /// <summary>
        /// The event is static, so subscribers hear the pop-up of every instance. VoirPlus invokes
        /// it directly, which throws when no handler is attached.
        /// </summary>
        public static event OpenPopupHandler _popUpOpened;


        private ObservableCollection<ClubItem> _clubCollection;

        public ObservableCollection<ClubItem> ClubCollection
        {
            get { return _clubCollection; }
            set
            {
                _clubCollection = value;
                RaisePropertyChanged(() => ClubCollection);
            }
        }

        private ClubItem _selectedClubItem;

        public ClubItem SelectedClubItem
        {
            get
            {
                return _selectedClubItem;
            }
            set
            {
                _selectedClubItem = value;
                RaisePropertyChanged(() => SelectedClubItem);
            }
        }

        private double _heightGridClub;
        public double HeightGridClub
        {
            get { return _heightGridClub; }
            set
            {
                _heightGridClub = value;
                RaisePropertyChanged(() => HeightGridClub);
            }
        }

        private double _widthGridClub;
        public double WidthGridClub
        {
            get { return _widthGridClub; }
            set
            {
                _widthGridClub = value;
                RaisePropertyChanged(() => WidthGridClub);
            }
        }


        private bool _isItemLink;
        public bool IsItemLink
        {
            get { return _isItemLink; }
            set
            {
                _isItemLink = value;
                // Setting IsItemLink keeps IsNoItemLink as its negation, but setting IsNoItemLink
                // directly leaves IsItemLink unchanged.
                IsNoItemLink = !_isItemLink;
                RaisePropertyChanged(() => IsItemLink);
            }
        }

        private bool _isNoItemLink;
        public bool IsNoItemLink
        {
            get { return _isNoItemLink; }
            set
            {
                _isNoItemLink = value;
                RaisePropertyChanged(() => IsNoItemLink);
            }
        }
        public ClubViewModel(IDataService _dataService)
        {
            CloseClubPageCommand = new RelayCommand(CloseClubPage);
            VoirPlusCommand = new RelayCommand<int>(VoirPlus);
            SizeChangedCommand = new RelayCommand<Grid>(ExecuteSizeChanged);
            DownloadCommand = new RelayCommand(Download);

            dataService = _dataService;
            applicationInsightHelper = App.theApplicationInsightHelper;

            // When the service returns null, ClubCollection stays null.
            IEnumerable<ClubItem> ie = dataService.GetClubItems();
            if (ie != null)
            {
                ClubCollection = new ObservableCollection<ClubItem>(ie);
            }
        }

        private void Download()
        {
            try
            {
                // SelectedClubItem is set only while the pop-up is open. If it is null, the
                // exception is caught below and shows the same error message.
                string lien = SelectedClubItem.Link;
                if (!EstAdresseWeb(lien))
                {
                    MessageBox.Show("Le lien n'a pas pu être ouvert.", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Error);
                    return;
                }
                System.Diagnostics.Process.Start(lien);
            }
            catch
            {
                MessageBox.Show("Le lien n'a pas pu être ouvert.", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        private static bool EstAdresseWeb(string adresse)
        {
            Uri uri;
            return Uri.TryCreate(adresse, UriKind.Absolute, out uri)
                && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps);
        }

        private void ExecuteSizeChanged(Grid grid)
        {
            if (grid == null)
            {
                return;
            }
            // Leaves a margin of 200 units in each direction. Example: a 1000 by 700 grid gives
            // 800 by 500, and a side under 200 gives a negative value.
            WidthGridClub = grid.ActualWidth - 200;
            HeightGridClub = grid.ActualHeight - 200;
        }


        private void VoirPlus(int idItem)
        {
            var ClubItem = ClubCollection.Where(obj => obj.Id == idItem).FirstOrDefault();
            // Link-type items, and any item whose link has the exact extension .pdf, are shown as
            // links.
            if (ClubItem.Type == ClubItem.eClubType.LINK || Path.GetExtension(ClubItem.Link) == ".pdf")
            {
                IsItemLink = true;
            }
            else
            {
                IsItemLink = false;
            }
            ClubItemView windowClubItem = new ClubItemView();
            // Flags and selection are set before ShowDialog, which blocks until the window closes.
            // After that the selection is cleared, the browser is disposed and subscribers learn
            // that the pop-up is closed.
            _popUpOpened(true);
            SelectedClubItem = ClubItem;
            SendEventTrackingTelemetry(SelectedClubItem.Title);
            windowClubItem.ShowDialog();
            SelectedClubItem = null;
            windowClubItem.browser.Dispose();
            _popUpOpened(false);
        }

        #region Application Insights


        /// <summary>
        /// Reads the shared helper again when it was missing at construction. While it stays null,
        /// the event is dropped.
        /// </summary>
        public void SendEventTrackingTelemetry(string eventMsg)
        {
            if (applicationInsightHelper == null)
            {
                applicationInsightHelper = App.theApplicationInsightHelper;
            }

            if (applicationInsightHelper != null)
            {
                EventTelemetry eventTelemetry = new EventTelemetry(eventMsg);
                applicationInsightHelper.TrackEvent(eventTelemetry);
            }
        }


        #endregion

        void CloseClubPage()
        {
            // The club view is cleaned first, then the showUC message is sent.
            MessengerInstance.Send<string>(string.Empty, "cleanUcClub");
            MessengerInstance.Send<string>(string.Empty, "showUC");
        }



    }
}
