/*
 * Edits report styling (fonts, colours, sizes, logo, background and banner images, header and
 * footer text) for either the global client settings or a single user. SetParametresClient or
 * SetUtilisateur must be called first. Each fills theParametresClient with a working object, gives
 * defaults to unset values and sets ModeUtilisateur, so whichever was called last decides where
 * ApplyCommand writes. The image commands change that working object in place and then raise a
 * change for the whole object. ApplyPersonnalisation either replaces and persists the global
 * settings, or copies every field back onto the user and updates it, and then asks for the view to
 * close through the messenger.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections.Generic;
using System.Linq;
using ZendaTro;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Windows;

namespace TelviVel.ViewModels
{
    /// <summary>
    /// Classe du ViewModel de l'interface Paramétages / personnalisation des rapports.
    /// </summary>
    public class PersonnalisationRapportsViewModel : ViewModelBase
    {
        /// <summary>
        /// Font sizes offered for titles and text; the defaults applied below (18, 16 and 12) are
        /// all in this list.
        /// </summary>
        private List<int> _sizeText = new List<int>() { 8, 9, 10, 11, 12, 14, 16, 18, 20, 24, 26, 28, 36, 48, 72 };
        /// <summary>
        /// Working object bound to the view; values reach the global settings or the user only
        /// through ApplyPersonnalisation.
        /// </summary>
        private ParametresClient _parametreClient;
        private Utilisateur _unUtilisateur;
        private string _lblTitre = "> PERSONNALISATION DES RAPPORTS";
        /// <summary>
        /// False after SetParametresClient and true after SetUtilisateur; ApplyPersonnalisation
        /// branches on it to choose the destination.
        /// </summary>
        private bool ModeUtilisateur = false;

        /// <summary>
        /// Template listant les tailles du texte.
        /// </summary>
        public List<int> SizeText
        {
            get { return _sizeText; }
            set
            {
                _sizeText = value;

                this.RaisePropertyChanged(() => SizeText);
            }
        }

        /// <summary>
        /// Paramétages clients
        /// </summary>
        public ParametresClient theParametresClient
        {
            get { return _parametreClient; }
            private set
            {
                _parametreClient = value;
                // This fires only when the reference is replaced; changes made to its members in
                // place rely on the explicit RaisePropertyChanged("theParametresClient") calls
                // elsewhere.
                this.RaisePropertyChanged(() => theParametresClient);
            }
        }

        /// <summary>
        /// Titre
        /// </summary>
        public String LblTitre
        {
            get { return _lblTitre; }
            private set
            {
                _lblTitre = value;
                this.RaisePropertyChanged(() => LblTitre);
            }
        }

        /// <summary>
        /// Unlike the other properties, this setter raises no change notification.
        /// </summary>
        public Utilisateur unUtilisateur
        {
            get { return _unUtilisateur; }
            private set
            {
                _unUtilisateur = value;
            }
        }

        /// <summary>
        /// Commande de chargement des images de logo
        /// </summary>
        public RelayCommand<string> LoadImageCommand { set; get; }

        /// <summary>
        /// Commande d'effacement des images de logo
        /// </summary>
        public RelayCommand<string> ClearImageCommand { set; get; }

        /// <summary>
        /// Commande d'application de la personnalisation
        /// </summary>
        public RelayCommand ApplyCommand { set; get; }

        /// <summary>
        /// Commande de fermeture de la page de personnalisation
        /// </summary>
        public RelayCommand CloseCommand { set; get; }



        /// <summary>
        /// Constructeur de la classe
        /// </summary>
        public PersonnalisationRapportsViewModel()
        {
            //Connexion des functions d'actions des commandes
            LoadImageCommand = new RelayCommand<string>(LoadImage);
            // RelayCommand<string> passes the command parameter to the handler; "logoRapport",
            // "fondRapport" and "bandeauRapport" select which image property is changed.
            ClearImageCommand = new RelayCommand<string>(ClearImage);
            CloseCommand = new RelayCommand(Close);
            ApplyCommand = new RelayCommand(ApplyPersonnalisation);
        }

        /// <summary>
        /// Sets the title label with an user name
        /// </summary>
        /// <param name="userName">the user name to display</param>
        public void SetLblTitreWithUserName(string userName = "")
        {
            // LblTitre is assigned twice, so two change notifications are raised; with the default
            // empty name the title ends with ": ".
            LblTitre = "> PERSONNALISATION DES RAPPORTS : ";
            LblTitre += userName;
        }

        /// <summary>
        /// Fills unset values of the working global settings in place and leaves values that are
        /// already set untouched. A colour counts as unset when ToArgb() is 0, as it is for a
        /// default Color whose ARGB components are all zero. An empty font name becomes Arial. A
        /// zero size becomes 18 for title 1, 16 for title 2 and 12 for both texts. Example:
        /// Titre1Taille 0 becomes 18, while Titre1Taille 14 stays 14. The boolean checks leave the
        /// flags as they were.
        /// </summary>
        private void InitPersoRapportsGlobale()
        {
            // Black at alpha 122 of 255 for titles and alpha 90 for body text, which gives
            // translucent greys; SetUtilisateur builds the same pair.
            var gris = Color.FromArgb(122, Color.Black);
            var grisClair = Color.FromArgb(90, Color.Black);

            if (theParametresClient.Titre1Couleur.ToArgb() == 0)
            {
                theParametresClient.Titre1Couleur = gris;
            }

            if (!theParametresClient.Titre1Gras)
            {
                theParametresClient.Titre1Gras = false;
            }

            if (!theParametresClient.Titre1Italique)
            {
                theParametresClient.Titre1Italique = false;
            }

            if (string.IsNullOrEmpty(theParametresClient.Titre1Police))
            {
                theParametresClient.Titre1Police = "Arial";
            }

            if (!theParametresClient.Titre1Souligne)
            {
                theParametresClient.Titre1Souligne = false;
            }

            if (theParametresClient.Titre1Taille == 0)
            {
                theParametresClient.Titre1Taille = 18;
            }

            if (theParametresClient.Titre2Couleur.ToArgb() == 0)
            {
                theParametresClient.Titre2Couleur = gris;
            }

            if (!theParametresClient.Titre2Gras)
            {
                theParametresClient.Titre2Gras = false;
            }

            if (!theParametresClient.Titre2Italique)
            {
                theParametresClient.Titre2Italique = false;
            }

            if (string.IsNullOrEmpty(theParametresClient.Titre2Police))
            {
                theParametresClient.Titre2Police = "Arial";
            }

            if (!theParametresClient.Titre2Souligne)
            {
                theParametresClient.Titre2Souligne = false;
            }

            if (theParametresClient.Titre2Taille == 0)
            {
                theParametresClient.Titre2Taille = 16;
            }

            if (theParametresClient.Texte1Couleur.ToArgb() == 0)
            {
                theParametresClient.Texte1Couleur = grisClair;
            }

            if (!theParametresClient.Texte1Gras)
            {
                theParametresClient.Texte1Gras = false;
            }

            if (!theParametresClient.Texte1Italique)
            {
                theParametresClient.Texte1Italique = false;
            }

            if (string.IsNullOrEmpty(theParametresClient.Texte1Police))
            {
                theParametresClient.Texte1Police = "Arial";
            }

            if (!theParametresClient.Texte1Souligne)
            {
                theParametresClient.Texte1Souligne = false;
            }

            if (theParametresClient.Texte1Taille == 0)
            {
                theParametresClient.Texte1Taille = 12;
            }

            if (theParametresClient.Texte2Couleur.ToArgb() == 0)
            {
                theParametresClient.Texte2Couleur = grisClair;
            }

            if (!theParametresClient.Texte2Gras)
            {
                theParametresClient.Texte2Gras = false;
            }

            if (!theParametresClient.Texte2Italique)
            {
                theParametresClient.Texte2Italique = false;
            }

            if (string.IsNullOrEmpty(theParametresClient.Texte2Police))
            {
                theParametresClient.Texte2Police = "Arial";
            }

            if (!theParametresClient.Texte2Souligne)
            {
                theParametresClient.Texte2Souligne = false;
            }

            if (theParametresClient.Texte2Taille == 0)
            {
                theParametresClient.Texte2Taille = 12;
            }

            // Members were changed in place, so the property setter never fired; this tells
            // bindings on theParametresClient to read it again.
            RaisePropertyChanged("theParametresClient");
        }

        /// <summary>
        /// Permet de charger un utilisateur
        /// </summary>
        /// <param name="utilisateur">l'utilisateur à modifier</param>
        public void SetUtilisateur(Utilisateur utilisateur)
        {
            // Builds a new ParametresClient from the user's report fields instead of editing the
            // user, so nothing reaches the user before Apply. Each field gets the same defaults as
            // InitPersoRapportsGlobale: a zero colour becomes grey, an empty font becomes Arial,
            // and a zero size becomes 18, 16 or 12. Example: a user whose Texte2Taille is 0 is
            // shown 12, and applying then stores 12 on the user.
            var gris = Color.FromArgb(122, Color.Black);
            var grisClair = Color.FromArgb(90, Color.Black);

            unUtilisateur = utilisateur;
            // Any ParametresClient field that is not copied below keeps the value its constructor
            // gives it.
            theParametresClient = new ParametresClient();

            // Image paths are copied as they are; an empty path gets no default.
            theParametresClient.ImagebandeauRapport = unUtilisateur.ImagebandeauRapport;
            theParametresClient.ImageFondRapport = unUtilisateur.ImageFondRapport;
            theParametresClient.ImageLogoRapport = unUtilisateur.ImageLogoRapport;

            if (unUtilisateur.Titre1Couleur.ToArgb() == 0)
            {
                theParametresClient.Titre1Couleur = gris;

            }
            else
            {
                theParametresClient.Titre1Couleur = unUtilisateur.Titre1Couleur;
            }

            // For each flag, both branches end with the user's own value, so the flag is simply
            // copied.
            if (!unUtilisateur.Titre1Gras)
            {
                theParametresClient.Titre1Gras = false;
            }
            else
            {
                theParametresClient.Titre1Gras = unUtilisateur.Titre1Gras;
            }

            if (!unUtilisateur.Titre1Italique)
            {
                theParametresClient.Titre1Italique = false;
            }
            else
            {
                theParametresClient.Titre1Italique = unUtilisateur.Titre1Italique;
            }

            if (string.IsNullOrEmpty(unUtilisateur.Titre1Police))
            {
                theParametresClient.Titre1Police = "Arial";
            }
            else
            {
                theParametresClient.Titre1Police = unUtilisateur.Titre1Police;
            }

            if (!unUtilisateur.Titre1Souligne)
            {
                theParametresClient.Titre1Souligne = false;
            }
            else
            {
                theParametresClient.Titre1Souligne = unUtilisateur.Titre1Souligne;
            }

            if (unUtilisateur.Titre1Taille == 0)
            {
                theParametresClient.Titre1Taille = 18;
            }
            else
            {
                theParametresClient.Titre1Taille = unUtilisateur.Titre1Taille;
            }

            if (unUtilisateur.Titre2Couleur.ToArgb() == 0)
            {
                theParametresClient.Titre2Couleur = gris;
            }
            else
            {
                theParametresClient.Titre2Couleur = unUtilisateur.Titre2Couleur;
            }

            if (!unUtilisateur.Titre2Gras)
            {
                theParametresClient.Titre2Gras = false;
            }
            else
            {
                theParametresClient.Titre2Gras = unUtilisateur.Titre2Gras;
            }

            if (!unUtilisateur.Titre2Italique)
            {
                theParametresClient.Titre2Italique = false;
            }
            else
            {
                theParametresClient.Titre2Italique = unUtilisateur.Titre2Italique;
            }

            if (string.IsNullOrEmpty(unUtilisateur.Titre2Police))
            {
                theParametresClient.Titre2Police = "Arial";
            }
            else
            {
                theParametresClient.Titre2Police = unUtilisateur.Titre2Police;
            }

            if (!unUtilisateur.Titre2Souligne)
            {
                theParametresClient.Titre2Souligne = false;
            }
            else
            {
                theParametresClient.Titre2Souligne = unUtilisateur.Titre2Souligne;
            }

            if (unUtilisateur.Titre2Taille == 0)
            {
                theParametresClient.Titre2Taille = 16;
            }
            else
            {
                theParametresClient.Titre2Taille = unUtilisateur.Titre2Taille;
            }

            if (unUtilisateur.Texte1Couleur.ToArgb() == 0)
            {
                theParametresClient.Texte1Couleur = grisClair;
            }
            else
            {
                theParametresClient.Texte1Couleur = unUtilisateur.Texte1Couleur;
            }

            if (!unUtilisateur.Texte1Gras)
            {
                theParametresClient.Texte1Gras = false;
            }
            else
            {
                theParametresClient.Texte1Gras = unUtilisateur.Texte1Gras;
            }

            if (!unUtilisateur.Texte1Italique)
            {
                theParametresClient.Texte1Italique = false;
            }
            else
            {
                theParametresClient.Texte1Italique = unUtilisateur.Texte1Italique;
            }

            if (string.IsNullOrEmpty(unUtilisateur.Texte1Police))
            {
                theParametresClient.Texte1Police = "Arial";
            }
            else
            {
                theParametresClient.Texte1Police = unUtilisateur.Texte1Police;
            }

            if (!unUtilisateur.Texte1Souligne)
            {
                theParametresClient.Texte1Souligne = false;
            }
            else
            {
                theParametresClient.Texte1Souligne = unUtilisateur.Texte1Souligne;
            }

            if (unUtilisateur.Texte1Taille == 0)
            {
                theParametresClient.Texte1Taille = 12;
            }
            else
            {
                theParametresClient.Texte1Taille = unUtilisateur.Texte1Taille;
            }

            if (unUtilisateur.Texte2Couleur.ToArgb() == 0)
            {
                theParametresClient.Texte2Couleur = grisClair;
            }
            else
            {
                theParametresClient.Texte2Couleur = unUtilisateur.Texte2Couleur;
            }

            if (!unUtilisateur.Texte2Gras)
            {
                theParametresClient.Texte2Gras = false;
            }
            else
            {
                theParametresClient.Texte2Gras = unUtilisateur.Texte2Gras;
            }

            if (!unUtilisateur.Texte2Italique)
            {
                theParametresClient.Texte2Italique = false;
            }
            else
            {
                theParametresClient.Texte2Italique = unUtilisateur.Texte2Italique;
            }

            if (string.IsNullOrEmpty(unUtilisateur.Texte2Police))
            {
                theParametresClient.Texte2Police = "Arial";
            }
            else
            {
                theParametresClient.Texte2Police = unUtilisateur.Texte2Police;
            }

            if (!unUtilisateur.Texte2Souligne)
            {
                theParametresClient.Texte2Souligne = false;
            }
            else
            {
                theParametresClient.Texte2Souligne = unUtilisateur.Texte2Souligne;
            }

            if (unUtilisateur.Texte2Taille == 0)
            {
                theParametresClient.Texte2Taille = 12;
            }
            else
            {
                theParametresClient.Texte2Taille = unUtilisateur.Texte2Taille;
            }

            // Header and footer text, page-number placement and the activation flag get no
            // defaults and are copied directly.
            theParametresClient.TexteEntete = unUtilisateur.TexteEntete;
            theParametresClient.TextePied = unUtilisateur.TextePied;
            theParametresClient.NumeroPageDansEntete = unUtilisateur.NumeroPageDansEntete;
            theParametresClient.NumeroPageDansPied = unUtilisateur.NumeroPageDansPied;
            theParametresClient.PersonnalisationRapportActive = unUtilisateur.PersonnalisationRapportActive;

            RaisePropertyChanged("theParametresClient");

            // This is set last, once the working object is ready; from now on
            // ApplyPersonnalisation writes to the user instead of the global settings.
            ModeUtilisateur = true;
        }

        /// <summary>
        /// In global mode the working object itself becomes DorvoTor.ObjParametresClient
        /// and is persisted through UpdateParametresClient. In user mode, exactly the fields that
        /// SetUtilisateur reads are copied back onto the user, and Update then persists them. In
        /// both modes the view is then asked to close. A field added to the screen must be handled
        /// both here and in SetUtilisateur to make the round trip.
        /// </summary>
        private void ApplyPersonnalisation()
        {
            if (!ModeUtilisateur)
            {
                // This replaces the shared reference instead of copying into it, so any code still
                // holding the previous object keeps the old values.
                DorvoTor.ObjParametresClient = theParametresClient;
                DorvoTor.ObjParametresClient.UpdateParametresClient();
            }
            else
            {
                unUtilisateur.ImagebandeauRapport = theParametresClient.ImagebandeauRapport;
                unUtilisateur.ImageFondRapport = theParametresClient.ImageFondRapport;
                unUtilisateur.ImageLogoRapport = theParametresClient.ImageLogoRapport;
                unUtilisateur.Titre1Couleur = theParametresClient.Titre1Couleur;
                unUtilisateur.Titre1Gras = theParametresClient.Titre1Gras;
                unUtilisateur.Titre1Italique = theParametresClient.Titre1Italique;
                unUtilisateur.Titre1Police = theParametresClient.Titre1Police;
                unUtilisateur.Titre1Souligne = theParametresClient.Titre1Souligne;
                unUtilisateur.Titre1Taille = theParametresClient.Titre1Taille;
                unUtilisateur.Titre2Couleur = theParametresClient.Titre2Couleur;
                unUtilisateur.Titre2Gras = theParametresClient.Titre2Gras;
                unUtilisateur.Titre2Italique = theParametresClient.Titre2Italique;
                unUtilisateur.Titre2Police = theParametresClient.Titre2Police;
                unUtilisateur.Titre2Souligne = theParametresClient.Titre2Souligne;
                unUtilisateur.Titre2Taille = theParametresClient.Titre2Taille;
                unUtilisateur.Texte1Couleur = theParametresClient.Texte1Couleur;
                unUtilisateur.Texte1Gras = theParametresClient.Texte1Gras;
                unUtilisateur.Texte1Italique = theParametresClient.Texte1Italique;
                unUtilisateur.Texte1Police = theParametresClient.Texte1Police;
                unUtilisateur.Texte1Souligne = theParametresClient.Texte1Souligne;
                unUtilisateur.Texte1Taille = theParametresClient.Texte1Taille;
                unUtilisateur.Texte2Couleur = theParametresClient.Texte2Couleur;
                unUtilisateur.Texte2Gras = theParametresClient.Texte2Gras;
                unUtilisateur.Texte2Italique = theParametresClient.Texte2Italique;
                unUtilisateur.Texte2Police = theParametresClient.Texte2Police;
                unUtilisateur.Texte2Souligne = theParametresClient.Texte2Souligne;
                unUtilisateur.Texte2Taille = theParametresClient.Texte2Taille;
                unUtilisateur.TexteEntete = theParametresClient.TexteEntete;
                unUtilisateur.TextePied = theParametresClient.TextePied;
                unUtilisateur.NumeroPageDansEntete = theParametresClient.NumeroPageDansEntete;
                unUtilisateur.NumeroPageDansPied = theParametresClient.NumeroPageDansPied;
                unUtilisateur.PersonnalisationRapportActive = theParametresClient.PersonnalisationRapportActive;

                // Update runs only after every field has been assigned.
                unUtilisateur.Update();
            }

            Close();
        }

        private void Close()
        {
            // Send with a token reaches only the recipients registered for
            // "closePersonnalisationRapportView"; the view model holds no reference to the window
            // itself.
            Messenger.Default.Send<string>(string.Empty, "closePersonnalisationRapportView");
        }

        /// <summary>
        /// Permet de charger le paramétrage des rapports global
        /// </summary>
        /// <param name="desParametresClient">Les paramètres clients à afficher</param>
        public void SetParametresClient(ParametresClient desParametresClient)
        {
            // Works on the object returned by Clone instead of on the caller's instance; the
            // as-cast gives null if Clone returns some other type.
            theParametresClient = (desParametresClient.Clone() as ParametresClient);
            InitPersoRapportsGlobale();
            // This is set after the defaults are applied, so Apply will replace the global
            // settings.
            this.ModeUtilisateur = false;
        }

        /// <summary>
        /// Empties the path of the chosen image; an unknown key changes nothing, but the
        /// notification is still raised.
        /// </summary>
        private void ClearImage(string typeImage)
        {
            switch (typeImage)
            {
                case "logoRapport":
                    theParametresClient.ImageLogoRapport = string.Empty;
                    break;
                case "fondRapport":
                    theParametresClient.ImageFondRapport = string.Empty;
                    break;
                case "bandeauRapport":
                    theParametresClient.ImagebandeauRapport = string.Empty;
                    break;

            }

            RaisePropertyChanged("theParametresClient");
        }

        private void LoadImage(string typeImage)
        {
            // A Windows Forms dialog used from WPF. It opens in the user's Pictures folder, and
            // FilterIndex 1 (1-based) preselects jpg.
            var dialog = new System.Windows.Forms.OpenFileDialog();
            dialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);
            dialog.Title = "Choisir une image";
            dialog.DefaultExt = "jpg";
            dialog.Filter = "jpg files (*.jpg)|*.jpg|gif files (*.gif)|*.gif|bmp files (*.bmp)|*.bmp|png files (*.png)|*.png|jpeg files (*.jpeg)|*.jpeg";
            dialog.FilterIndex = 1;
            dialog.CheckFileExists = true;
            dialog.CheckPathExists = false;
            dialog.Multiselect = false;

            // If the dialog is cancelled or closed, the settings stay as they were.
            if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                // The chosen file is copied into the Images folder under PathUserData, keeping
                // only its file name, and the settings store the path of that copy. Example:
                // choosing C:\Photos\logo.png stores PathUserData + "Images\logo.png".
                string destinationFile = DorvoTor.PathUserData + @"Images\" + Path.GetFileName(dialog.FileName);

                // A different file with that name already there is not overwritten, as other
                // settings may point to it: the chosen file is copied under a numbered name, so
                // logo.png becomes logo_2.png, then logo_3.png. A file with the same content is
                // used as it is, and the setting then points to it.
                for (int numero = 2; File.Exists(destinationFile) && !File.ReadAllBytes(destinationFile).SequenceEqual(File.ReadAllBytes(dialog.FileName)); numero++)
                {
                    destinationFile = DorvoTor.PathUserData + @"Images\" + Path.GetFileNameWithoutExtension(dialog.FileName) + "_" + numero + Path.GetExtension(dialog.FileName);
                }
                if (!File.Exists(destinationFile))
                {
                    File.Copy(dialog.FileName, destinationFile);
                }

                // Uses the same keys as ClearImage to pick which image property receives the
                // copied path.
                switch (typeImage)
                {
                    case "logoRapport":
                        theParametresClient.ImageLogoRapport = destinationFile;
                        break;
                    case "fondRapport":
                        theParametresClient.ImageFondRapport = destinationFile;
                        break;
                    case "bandeauRapport":
                        theParametresClient.ImagebandeauRapport = destinationFile;
                        break;

                }

                RaisePropertyChanged("theParametresClient");
            }
        }
    }
}
