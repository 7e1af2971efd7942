/*
 * Holds the splash screen's loading message and raises a change notification each time it is set,
 * so a bound view can refresh the text.
 */
using GalaSoft.MvvmLight;

namespace TelviVel.ViewModels
{
    public class SplashScreenViewModel : ViewModelBase
    {
        string _message;
        /// <summary>
        /// Message du taux de chargement
        /// </summary>
        public string Message
        {
            get { return _message; }
            set { _message = value; RaisePropertyChanged(() => Message); }
        }

        public SplashScreenViewModel()
        {

        }
    }
}
