/*
 * Shows a loading popup whose image depends on the mission code passed to Init, and closes it
 * again through Close. The window is created lazily and kept in a field until Close releases it,
 * so a second Init before Close reuses the same window and only swaps the bound image.
 */
using System;
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight;
using TortaTix.Wpf.Views.UserControls;
using MvvmDialogs;
using System.Windows;
using System.Windows.Media.Imaging;
using System.Windows.Media;

namespace TortaTix.Wpf.ViewModels
{
    public class PopupChargementViewModel : ViewModelBase
    {
        /// <summary>
        /// The <see cref="SourceImage" /> property's name.
        /// </summary>
        public const string SourceImagePropertyName = "SourceImage";

        /// <summary>
        /// Sets and gets the SourceImage property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private ImageSource _sourceImage;
        public ImageSource SourceImage
        {
            get
            {
                return _sourceImage;
            }

            set
            {
                if (_sourceImage == value)
                {
                    return;
                }

                _sourceImage = value;
                RaisePropertyChanged(SourceImagePropertyName);
            }
        }

        /// <summary>
        /// Holds the loading window between Init and Close; null means no window is currently held.
        /// </summary>
        private PopupChargement PopupChargement;

        public void Init(string missionId)
        {
            if (PopupChargement == null)
            { PopupChargement = new PopupChargement(); }

            string imagePath = string.Empty;
            // Only "SREM" selects an image file; every other code, listed or not, falls to the
            // default branch and leaves the path empty, so no image is shown then.
            switch (missionId)
            {
                case "SREM" : 
                    imagePath = "statut-rem-loading-screen 1.png";
                    break;
                case "SR":
                case "AP":
                case "ERE":
                case "Bonus":
                case "RetraiteExpress":
                case "Conjoint":
                default:
                    imagePath = string.Empty;
                    break;
            }
            // Relative component URI into the TortaTix assembly's resources, built as the images
            // folder plus the chosen file name.
            SourceImage = string.IsNullOrEmpty(imagePath)
                ? null
                : new BitmapImage(new Uri("/TortaTix;component\\images/" + imagePath, UriKind.Relative));
            PopupChargement.Show();
        }

        public void Close()
        {
            if (PopupChargement != null)
            {
                PopupChargement.Close();
                // Clearing the field lets the next Init create a fresh window, and makes a second
                // Close do nothing.
                PopupChargement = null;
            }
        }
    }
}
