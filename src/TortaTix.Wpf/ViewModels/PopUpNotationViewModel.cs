/*
 * Drives a two-step rating popup for a completed study: the user first picks a note, then sees a
 * comment screen whose wording depends on that note. The rating is saved through the data service
 * when the user sends the comment or closes the popup. Init must run first, since it supplies the
 * window and the study that every save uses, and it disables the send-note button while no note is
 * chosen. Both exits go through SauvegarderNotation, which loads or creates the user's notation
 * for the study's mission, fills it according to the exit taken, saves it, reports it to
 * Application Insights, then resets the popup to its first screen and closes the window. State
 * survives between openings, so that final reset is what lets the same instance be shown again.
 */
using System;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Views.UserControls;
using TortaTix.Wpf.Navigation;
using MvvmDialogs;
using System.Windows;
using System.Collections.Generic;
using Welvovo.Controls.Base.Extensions;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpNotationViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// Window supplied by Init and closed at the end of every save.
        /// </summary>
        private PopUpNotation PopUpNotationWidow;

        private readonly IDialogService _dialogService;

        private readonly IDataService _dataService;

        /// <summary>
        /// Study set by Init; its MissionId selects which notation is loaded or created on save.
        /// </summary>
        private Etude etudeEnCours;

        /// <summary>
        /// The <see cref="MissionDescription" /> property's name.
        /// </summary>
        public const string MissionDescriptionPropertyName = "MissionDescription";

        /// <summary>
        /// Sets and gets the MissionDescription property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _missionDescription;
        public string MissionDescription
        {
            get
            {
                return _missionDescription;
            }

            set
            {
                if (_missionDescription == value)
                {
                    return;
                }

                _missionDescription = value;
                RaisePropertyChanged(MissionDescriptionPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedAnonyme" /> property's name.
        /// </summary>
        public const string IsCheckedAnonymePropertyName = "IsCheckedAnonyme";

        /// <summary>
        /// Sets and gets the IsCheckedAnonyme property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private bool _isCheckedAnonymePropertyName;
        public bool IsCheckedAnonyme
        {
            get
            {
                return _isCheckedAnonymePropertyName;
            }

            set
            {
                if (_isCheckedAnonymePropertyName == value)
                {
                    return;
                }

                _isCheckedAnonymePropertyName = value;
                RaisePropertyChanged(IsCheckedAnonymePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="Note" /> property's name.
        /// </summary>
        public const string NotePropertyName = "Note";

        /// <summary>
        /// Sets and gets the Note property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private double _note;
        public double Note
        {
            get
            {
                return _note;
            }

            set
            {
                // Exact double comparison: setting the same note again raises no change
                // notification and leaves the button state alone.
                if (_note == value)
                {
                    return;
                }

                _note = value;
                RaisePropertyChanged(NotePropertyName);

                // Any positive note enables the send-note button; setting the note back to 0 does
                // not disable it, so only Init disables it.
                if (value > 0)
                {
                    this.IsEnabledBoutonEnvoyerNote = (true);
                }
            }
        }

        /// <summary>
        /// The <see cref="TextCommentaire" /> property's name.
        /// </summary>
        public const string TextCommentairePropertyName = "TextCommentaire";

        /// <summary>
        /// Sets and gets the TextCommentaire property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _textCommentaire = string.Empty;
        public string TextCommentaire
        {
            get
            {
                return _textCommentaire;
            }

            set
            {
                if (_textCommentaire == value)
                {
                    return;
                }

                _textCommentaire = value;
                RaisePropertyChanged(TextCommentairePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="StringSuiteMerci" /> property's name.
        /// </summary>
        public const string StringSuiteMerciPropertyName = "StringSuiteMerci";

        /// <summary>
        /// Sets and gets the StringSuiteMerci property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _stringSuiteMerci = string.Empty;
        public string StringSuiteMerci
        {
            get
            {
                return _stringSuiteMerci;
            }

            set
            {
                if (_stringSuiteMerci == value)
                {
                    return;
                }

                _stringSuiteMerci = value;
                RaisePropertyChanged(StringSuiteMerciPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="StringAmeliorationLigne1" /> property's name.
        /// </summary>
        public const string StringAmeliorationLigne1PropertyName = "StringAmeliorationLigne1";

        /// <summary>
        /// Sets and gets the StringAmeliorationLigne1 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _stringAmeliorationLigne1 = string.Empty;
        public string StringAmeliorationLigne1
        {
            get
            {
                return _stringAmeliorationLigne1;
            }

            set
            {
                if (_stringAmeliorationLigne1 == value)
                {
                    return;
                }

                _stringAmeliorationLigne1 = value;
                RaisePropertyChanged(StringAmeliorationLigne1PropertyName);
            }
        }

        /// <summary>
        /// The <see cref="StringAmeliorationLigne2" /> property's name.
        /// </summary>
        public const string StringAmeliorationLigne2PropertyName = "StringAmeliorationLigne2";

        /// <summary>
        /// Sets and gets the StringAmeliorationLigne2 property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private string _stringAmeliorationLigne2 = string.Empty;
        public string StringAmeliorationLigne2
        {
            get
            {
                return _stringAmeliorationLigne2;
            }

            set
            {
                if (_stringAmeliorationLigne2 == value)
                {
                    return;
                }

                _stringAmeliorationLigne2 = value;
                RaisePropertyChanged(StringAmeliorationLigne2PropertyName);
            }
        }

        /// <summary>
        /// The <see cref="VisibilityEcranNote" /> property's name.
        /// </summary>
        public const string VisibilityEcranNotePropertyName = "VisibilityEcranNote";

        /// <summary>
        /// Sets and gets the VisibilityEcranNote property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private Visibility _visibilityEcranNote;
        /// <summary>
        /// Starts at Visibility.Visible, the enum's default, so the note screen shows first while
        /// the comment screen starts collapsed.
        /// </summary>
        public Visibility VisibilityEcranNote
        {
            get
            {
                return _visibilityEcranNote;
            }

            set
            {
                if (_visibilityEcranNote == value)
                {
                    return;
                }

                _visibilityEcranNote = value;
                RaisePropertyChanged(VisibilityEcranNotePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="VisibilityEcranCommentaire" /> property's name.
        /// </summary>
        public const string VisibilityEcranCommentairePropertyName = "VisibilityEcranCommentaire";

        /// <summary>
        /// Sets and gets the VisibilityEcranCommentaire property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private Visibility _visibilityEcranCommentaire = Visibility.Collapsed;
        public Visibility VisibilityEcranCommentaire
        {
            get
            {
                return _visibilityEcranCommentaire;
            }

            set
            {
                if (_visibilityEcranCommentaire == value)
                {
                    return;
                }

                _visibilityEcranCommentaire = value;
                RaisePropertyChanged(VisibilityEcranCommentairePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledBoutonEnvoyerNote" /> property's name.
        /// </summary>
        public const string IsEnabledBoutonEnvoyerNotePropertyName = "IsEnabledBoutonEnvoyerNote";

        /// <summary>
        /// Sets and gets the IsEnabledBoutonEnvoyerNote property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private bool _isEnabledBoutonEnvoyerNote = true;
        public bool IsEnabledBoutonEnvoyerNote
        {
            get
            {
                return _isEnabledBoutonEnvoyerNote;
            }

            set
            {
                if (_isEnabledBoutonEnvoyerNote == value)
                {
                    return;
                }

                _isEnabledBoutonEnvoyerNote = value;
                RaisePropertyChanged(IsEnabledBoutonEnvoyerNotePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="PopUpHeight" /> property's name.
        /// </summary>
        public const string PopUpHeightPropertyName = "PopUpHeight";

        /// <summary>
        /// Sets and gets the PopUpHeight property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        private double _popUpHeight;
        /// <summary>
        /// Height bound by the view: 302 for the note screen and 431 for the comment screen.
        /// </summary>
        public double PopUpHeight
        {
            get
            {
                return _popUpHeight;
            }

            set
            {
                if (_popUpHeight == value)
                {
                    return;
                }

                _popUpHeight = value;
                RaisePropertyChanged(PopUpHeightPropertyName);
            }
        }


        /// <summary>
        /// Gets the EnvoyerCommentaireCommand.
        /// </summary>
        private RelayCommand _envoyerCommentaireCommand;

        /// <summary>
        /// Gets the EnvoyerCommentaireCommand.
        /// </summary>
        public RelayCommand EnvoyerCommentaireCommand
        {
            get
            {
                return _envoyerCommentaireCommand
                    ?? (_envoyerCommentaireCommand = new RelayCommand(
                                          ExecuteEnvoyerCommentaireCommand));
            }
        }

        /// <summary>
        /// estBoutonEnvoyer is true when the comment is sent and false when the popup is closed. On
        /// send the note and comment are stored; on close the note is stored only if the comment
        /// screen is showing, i.e. the user already confirmed a note. Closing from the note screen
        /// saves with only the date and anonymity flag updated, so an existing notation keeps its
        /// earlier note and comment.
        /// </summary>
        private void SauvegarderNotation(bool estBoutonEnvoyer)
        {
            var stopWatch = System.Diagnostics.Stopwatch.StartNew();     

            User user = NavigationService.Instance.GetUser();

            // The current user's Id and the mission id cast to int together identify one notation
            // to update.
            Notation notation = this._dataService.GetNotationByUserAndMission(user.Id, (int) this.etudeEnCours.MissionId);

            // No notation yet for this user and mission: a new one is created with only mission
            // and user set, so it carries no note until one is assigned below.
            if (notation == null)
            {
                notation = new Notation {Mission = (int) this.etudeEnCours.MissionId, IdUser = user.Id};
            }

            // Today's UTC date with the time cut to midnight, written on every save, including a
            // close without a note.
            notation.DateQuestionnement = DateTime.UtcNow.Date;
            notation.Anonymisation = IsCheckedAnonyme;

            if (estBoutonEnvoyer)
            {
                // The int cast truncates the double note, e.g. 3.5 is stored as 3.
                notation.NoteAttribuee = (int) Note;
                // An empty comment box stores an empty string, replacing any earlier comment.
                notation.Commentaire = TextCommentaire;
            }
            else if (VisibilityEcranCommentaire == Visibility.Visible)
            {
                notation.NoteAttribuee = (int) Note;
            }

            this._dataService.SauvegarderNotation(notation);

            // A notation that has never received a note, new or saved, sends only the timed event;
            // one with a note, now or from an earlier save, also sends the note as a metric and
            // the comment, anonymity flag, Nom and Prenom, and mission description as properties.
            if (notation.NoteAttribuee != null)
            {
                // The metric key reuses NotePropertyName, so it is "Note".
                var metrics = new Dictionary<string, double>
                        {
                            {PopUpNotationViewModel.NotePropertyName, (double) notation.NoteAttribuee}
                        };

                // Mission is stored as an int and cast back to EMission to get its description for
                // the event.
                var properties = new Dictionary<string, string>
                                 {
                                     { "Commentaire", notation.Commentaire},
                                     { "Anonymisation", notation.Anonymisation.ToString()},
                                     {"NomPrenom", user.Nom+" "+user.Prenom},
                                     {"Mission", ((EMission) notation.Mission).GetDescription()}
                                 };
                stopWatch.Stop();
                // Both send and close report under this same event name.
                App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpNotationViewModel/ExecuteEnvoyerCommentaireCommand"), properties, metrics, stopWatch.Elapsed.TotalSeconds);
            }
            else
            {
                stopWatch.Stop();
                App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("PopUpNotationViewModel/ExecuteEnvoyerCommentaireCommand"), stopWatch.Elapsed.TotalSeconds);
            }

            //Reset PopUp for more used
            VisibilityEcranNote = Visibility.Visible;
            // Returns the popup to the note screen; the wording strings and the anonymity flag
            // keep their last values.
            VisibilityEcranCommentaire = Visibility.Collapsed;

            PopUpHeight = 302;

            // Resetting to 0 does not disable the send-note button here; Init does that on the
            // next opening because Note is then 0.
            Note = 0;

            TextCommentaire = string.Empty;

            //Close the popUp 
            this.PopUpNotationWidow.Close();

            // The window is closed only after saving and telemetry, so an exception from the save
            // leaves it open; the main window's opacity is reset last.
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Method to invoke when the Command is executed.
        /// </summary>
        private void ExecuteEnvoyerCommentaireCommand()
        {
            // Sending the comment stores both the note and the comment text.
            SauvegarderNotation(true);
        } 
      
        /// <summary>
        /// Method to invoke when the Command is executed.
        /// </summary>
        private void ExecuteEnvoyerNoteCommand()
        {
            // Switches to the comment screen without saving; the note is stored only when the
            // comment is later sent or the popup closed.
            VisibilityEcranNote = Visibility.Collapsed;
            VisibilityEcranCommentaire = Visibility.Visible;

            PopUpHeight = 431;

            // Notes below 4 get the improvement wording and 4 or more the appreciation wording,
            // e.g. 3 gives "avis" and 4 gives "confiance".
            if (Note < 4)
            {
                StringSuiteMerci = "avis";

                StringAmeliorationLigne1 =  "Comment pourrions-nous";
                StringAmeliorationLigne2 = "améliorer votre expérience ?";
            }
            else
            {
                StringSuiteMerci = "confiance";

                StringAmeliorationLigne1 = "Qu'avez-vous apprécié et";
                StringAmeliorationLigne2 = "que pourrions-nous améliorer ?";
            }
        }

        /// <summary>
        /// Gets the EnvoyerNoteCommand.
        /// </summary>
        private RelayCommand _envoyerNoteCommand;

        /// <summary>
        /// Gets the EnvoyerNoteCommand.
        /// </summary>
        public RelayCommand EnvoyerNoteCommand
        {
            get
            {
                return _envoyerNoteCommand
                    ?? (_envoyerNoteCommand = new RelayCommand(
                                          ExecuteEnvoyerNoteCommand));
            }
        }

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        private RelayCommand _CloseCommand;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(
                                          ExecuteCloseCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the Command is executed.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            // Closing still saves: from the comment screen the chosen note is kept, from the note
            // screen no note is written.
            SauvegarderNotation(false);
        }

        /// <summary>
        /// Initializes a new instance of the PopUpNotationViewModel class.
        /// </summary>
        public PopUpNotationViewModel(IDialogService dialogService, IDataService dataService)
        {
            this._dialogService = dialogService;
            this._dataService = dataService;
        }     

        public void Init(Etude etude, PopUpNotation popUpNotationWindow)
        {
            // A page view is recorded on every Init, i.e. each time the popup is prepared.
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("PopUpNotation"));


            this.PopUpNotationWidow = popUpNotationWindow;

            // MissionDescription comes from GetDescription on the study's MissionId, the same
            // extension used for the telemetry mission property.
            this.MissionDescription = etude.MissionId.GetDescription();
            this.etudeEnCours = etude;

            // Note keeps its value between openings; it is 0 on first use and after every save, so
            // the button stays disabled until a positive note is chosen.
            if (Note == 0)
            {
                IsEnabledBoutonEnvoyerNote = false;
            }

            // Note-screen height, matching the reset done after a save.
            PopUpHeight = 302;
        }
    }
}
