/*
 * Base for one page of the synthesis screen: it carries the page's numbers, its category and four
 * commands that open its popups and detail views. The commands are built outside this class and
 * assigned to the properties. Each assignment raises PropertyChanged, so bound controls pick up
 * the new command. The notification service is passed in the same way and is only stored here.
 */
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System.Windows.Input;

namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese
{
    public class PageContenu : ObservableObject
    {
    
        public int Id { get; set; }
    
        public PAGES_SYNTHESE IdentifiantPage { get; set; }

        public int IdCategorie { get; set; }

        /// <summary>
        /// A plain property with no notification; it stays null until the owner assigns a service.
        /// </summary>
        public INotificationService NotificationService { get; set; }

        public const string OpenPopupTableauCommandPropertyName = "OpenPopupTableauCommand";

        private ICommand openPopupTableauCommand;

        public ICommand OpenPopupTableauCommand
        {
            get
            {
                return openPopupTableauCommand;
            }

            set
            {
                // No equality guard: assigning the same command again still raises
                // PropertyChanged, like the next two setters and unlike the last one.
                openPopupTableauCommand = value;
                RaisePropertyChanged(OpenPopupTableauCommandPropertyName);
            }
        }
        public const string OpenDetailCoutEntreprisePropertyName = "OpenDetailCoutEntreprise";

        private ICommand _openDetailCoutEntreprise;

        public ICommand OpenDetailCoutEntreprise
        {
            get
            {
                return _openDetailCoutEntreprise;
            }

            set
            {
                _openDetailCoutEntreprise = value;
                RaisePropertyChanged(OpenDetailCoutEntreprisePropertyName);
            }
        }

        public const string OpenPopupMeteoPrestationsRetraitePropertyName = "OpenPopupMeteoPrestationsRetraite";

        private ICommand _openPopupMeteoPrestationsRetraite;

        public ICommand OpenPopupMeteoPrestationsRetraite
        {
            get
            {
                return _openPopupMeteoPrestationsRetraite;
            }

            set
            {
                _openPopupMeteoPrestationsRetraite = value;
                RaisePropertyChanged(OpenPopupMeteoPrestationsRetraitePropertyName);
            }
        }

        public const string OpenPopupMeteoPrestationsPrevoyancePropertyName = "OpenPopupMeteoPrestationsPrevoyance";

        private ICommand _openPopupMeteoPrestationsPrevoyance;
        public ICommand OpenPopupMeteoPrestationsPrevoyance
        {
            get
            {
                return _openPopupMeteoPrestationsPrevoyance;
            }

            set
            {
                // Reference comparison, so only a different command instance notifies.
                if (_openPopupMeteoPrestationsPrevoyance == value)
                {
                    return;
                }

                _openPopupMeteoPrestationsPrevoyance = value;
                RaisePropertyChanged(OpenPopupMeteoPrestationsPrevoyancePropertyName);
            }
        }
    }
}
