/*
 * Colours and locks the module checkboxes of the user-licence panel according to seat usage. The
 * constructor subscribes SetCheckBoxForeground to a Messenger token, so a refresh happens only
 * when other code sends that string message. Each refresh first disables every module box. It then
 * compares, per module, the seat count from Utilisateur.RenvoiLicencesUtilisees with the client's
 * purchased count and the edited user's own flag. The box is painted red (left disabled, module
 * number recorded in the view model's listChkRed) or green (enabled). A last pass repaints grey
 * each module with zero purchased seats, overriding only the colour.
 */
using TelviVel.ViewModels;
using GalaSoft.MvvmLight.Messaging;
using ZendaTro;
using System;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Collections;
using GalaSoft.MvvmLight.Command;

namespace TelviVel.Views.UserControls
{
    public partial class GestionLicencesUC : UserControl
    {
        /// <summary>
        /// The controls are built from the markup before the subscription, so every named checkbox
        /// exists by the time a message can arrive.
        /// </summary>
        public GestionLicencesUC()
        {
            this.InitializeComponent();
            // Only messages sent through Messenger.Default with this exact token reach the
            // handler. The handler writes straight to WPF controls, so the message has to be sent
            // on the UI thread. GestionUtilisateurVM.aUser must already hold the user being edited
            // when it is sent.
            Messenger.Default.Register<string>(this, "setCheckBoxForeground", SetCheckBoxForeground);
        }

        /// <summary>
        /// Rebuilds colour and enabled state for all module boxes on every call. Module number N
        /// reads seat-count index N-1, purchased count LogicielN and user flag aUser.LogicielN.
        /// Boxes are not in module order: for example, chkStratRetraite is module 2 and
        /// chkStratRemuneration is module 3.
        /// </summary>
        private void SetCheckBoxForeground(string msg)
        {
            // Must run first: the green branches below only ever set IsEnabled to true. Without
            // this reset, a box enabled for a previously shown user would stay enabled after
            // turning red.
            InitCheckBoxLogiciels();
            // The shared view model supplies both the user under edit (aUser) and the listChkRed
            // collection this method appends to.
            GestionUtilisateurViewModel gestionUtilisateurVM = ViewModelLocator.GestionUtilisateurVM;
            // Opaque green (alpha 255), held as a System.Drawing colour and converted to a WPF
            // colour at each use.
            var myGreen = System.Drawing.Color.FromArgb(67, 167, 41);
            // Opaque copy of the system dark-dark control colour, built the same way and used for
            // modules the client never bought.
            var myGray = System.Drawing.Color.FromArgb(SystemColors.ControlDarkDarkColor.R, SystemColors.ControlDarkDarkColor.G, SystemColors.ControlDarkDarkColor.B);

            // Holds one entry per module in module-number order, read by position. The highest
            // index read is 27, so a list with fewer than 28 entries throws
            // ArgumentOutOfRangeException. Convert.ToInt32 turns a null entry into 0.
            ArrayList arrayLicences = Utilisateur.RenvoiLicencesUtilisees(null);
            // The box turns red only when the seats are all taken and the user does not already
            // hold this module. Example: with 3 bought, 3 used and the user lacking it, the box is
            // red and locked. With the same counts but the user already holding it, the box is
            // green and enabled, so it stays usable. With 2 used of 3, it is green. A count above
            // the purchase, such as 4 of 3, also counts as full because of >=.
            if (Convert.ToInt32(arrayLicences[0]) >= DorvoTor.ObjParametresClient.Logiciel01 && !gestionUtilisateurVM.aUser.Logiciel01)
            {
                chkStatutDirigeant.Foreground = new SolidColorBrush(Colors.Red);
                // The module number is stored as a string, here "1". This method only appends to
                // the list and never clears it.
                gestionUtilisateurVM.listChkRed.Add("1");
            }
            else
            {
                // In the green case the box is also enabled, undoing the reset done by
                // InitCheckBoxLogiciels.
                chkStatutDirigeant.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStatutDirigeant.IsEnabled = true;
            }
            if (Convert.ToInt32(arrayLicences[1]) >= DorvoTor.ObjParametresClient.Logiciel02 && !gestionUtilisateurVM.aUser.Logiciel02)
            {
                chkStratRetraite.Foreground = new SolidColorBrush(Colors.Red);
                // A red box keeps the IsEnabled false set by the reset, so a module with no free
                // seat cannot be ticked for this user.
                gestionUtilisateurVM.listChkRed.Add("2");
            }
            else
            {
                chkStratRetraite.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStratRetraite.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[2]) >= DorvoTor.ObjParametresClient.Logiciel03 && !gestionUtilisateurVM.aUser.Logiciel03)
            {
                chkStratRemuneration.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("3");
            }
            else
            {
                chkStratRemuneration.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStratRemuneration.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[3]) >= DorvoTor.ObjParametresClient.Logiciel04 && !gestionUtilisateurVM.aUser.Logiciel04)
            {
                chkStatConjoint.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("4");
            }
            else
            {
                chkStatConjoint.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStatConjoint.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[4]) >= DorvoTor.ObjParametresClient.Logiciel05 && !gestionUtilisateurVM.aUser.Logiciel05)
            {
                chkERE.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("5");
            }
            else
            {
                chkERE.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkERE.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[5]) >= DorvoTor.ObjParametresClient.Logiciel06 && !gestionUtilisateurVM.aUser.Logiciel06)
            {
                chkBonus.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("6");
            }
            else
            {
                chkBonus.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkBonus.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[6]) >= DorvoTor.ObjParametresClient.Logiciel07 && !gestionUtilisateurVM.aUser.Logiciel07)
            {
                chkRetraiteExpress.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("7");
            }
            else
            {
                chkRetraiteExpress.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkRetraiteExpress.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[7]) >= DorvoTor.ObjParametresClient.Logiciel08 && !gestionUtilisateurVM.aUser.Logiciel08)
            {
                chkAudit.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("8");
            }
            else
            {
                chkAudit.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkAudit.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[8]) >= DorvoTor.ObjParametresClient.Logiciel09 && !gestionUtilisateurVM.aUser.Logiciel09)
            {
                chkClub.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("9");
            }
            else
            {
                chkClub.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkClub.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[9]) >= DorvoTor.ObjParametresClient.Logiciel10 && !gestionUtilisateurVM.aUser.Logiciel10)
            {
                chkGPS.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("10");
            }
            else
            {
                chkGPS.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkGPS.IsEnabled = true;
            }

            // Modules 13, 12, 15 and 14 are handled out of numeric order. Each block reads and
            // writes only its own box, so the order has no effect on the result.
            if (Convert.ToInt32(arrayLicences[12]) >= DorvoTor.ObjParametresClient.Logiciel13 && !gestionUtilisateurVM.aUser.Logiciel13)
            {
                chkKitsConf.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("13");
            }
            else
            {
                chkKitsConf.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkKitsConf.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[11]) >= DorvoTor.ObjParametresClient.Logiciel12 && !gestionUtilisateurVM.aUser.Logiciel12)
            {
                chkOptimiseur.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("12");
            }
            else
            {
                chkOptimiseur.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkOptimiseur.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[14]) >= DorvoTor.ObjParametresClient.Logiciel15 && !gestionUtilisateurVM.aUser.Logiciel15)
            {
                chkReputation.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("15");
            }
            else
            {
                chkReputation.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkReputation.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[13]) >= DorvoTor.ObjParametresClient.Logiciel14 && !gestionUtilisateurVM.aUser.Logiciel14)
            {
                chkAlerteActu.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("14");
            }
            else
            {
                chkAlerteActu.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkAlerteActu.IsEnabled = true;
            }

            //MaitreCO
            if (Convert.ToInt32(arrayLicences[20]) >= DorvoTor.ObjParametresClient.Logiciel21 && !gestionUtilisateurVM.aUser.Logiciel21)
            {
                // Second group: modules 21 to 28 drive the MtCo boxes, again through index N-1, so
                // module 21 reads arrayLicences[20].
                chkStatutDirigeantMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("21");
            }
            else
            {
                chkStatutDirigeantMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStatutDirigeantMtCo.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[21]) >= DorvoTor.ObjParametresClient.Logiciel22 && !gestionUtilisateurVM.aUser.Logiciel22)
            {
                chkStratRetraiteMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("22");
            }
            else
            {
                chkStratRetraiteMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStratRetraiteMtCo.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[22]) >= DorvoTor.ObjParametresClient.Logiciel23 && !gestionUtilisateurVM.aUser.Logiciel23)
            {
                chkStratRemunerationMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("23");
            }
            else
            {
                chkStratRemunerationMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStratRemunerationMtCo.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[23]) >= DorvoTor.ObjParametresClient.Logiciel24 && !gestionUtilisateurVM.aUser.Logiciel24)
            {
                chkStatConjointMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("24");
            }
            else
            {
                chkStatConjointMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkStatConjointMtCo.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[24]) >= DorvoTor.ObjParametresClient.Logiciel25 && !gestionUtilisateurVM.aUser.Logiciel25)
            {
                chkEREMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("25");
            }
            else
            {
                chkEREMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkEREMtCo.IsEnabled = true;
            }

            // Index 26 feeds module 27 and index 27 feeds module 28, the last position read from
            // the list.
            if (Convert.ToInt32(arrayLicences[26]) >= DorvoTor.ObjParametresClient.Logiciel27 && !gestionUtilisateurVM.aUser.Logiciel27)
            {
                chkRetraiteExpressMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("27");
            }
            else
            {
                chkRetraiteExpressMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkRetraiteExpressMtCo.IsEnabled = true;
            }

            if (Convert.ToInt32(arrayLicences[27]) >= DorvoTor.ObjParametresClient.Logiciel28 && !gestionUtilisateurVM.aUser.Logiciel28)
            {
                chkAuditMtCo.Foreground = new SolidColorBrush(Colors.Red);
                gestionUtilisateurVM.listChkRed.Add("28");
            }
            else
            {
                chkAuditMtCo.Foreground = new SolidColorBrush(System.Windows.Media.Color.FromArgb(myGreen.A, myGreen.R, myGreen.G, myGreen.B));
                chkAuditMtCo.IsEnabled = true;
            }

            // The grey pass has to follow the red/green pass because it overwrites only
            // Foreground. With 0 bought, 0 used already satisfies >= 0. A user without the module
            // therefore got red, was added to listChkRed and stays disabled, now shown grey. A
            // user who already holds it got green and stays enabled, also shown grey.
            if (DorvoTor.ObjParametresClient.Logiciel01 == 0)
            {
                // A grey box keeps whatever enabled state and listChkRed entry the earlier pass
                // gave it.
                chkStatutDirigeant.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel02 == 0)
            {
                chkStratRetraite.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel03 == 0)
            {
                chkStratRemuneration.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel04 == 0)
            {
                chkStatConjoint.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel05 == 0)
            {
                chkERE.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel06 == 0)
            {
                chkBonus.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel07 == 0)
            {
                chkRetraiteExpress.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel08 == 0)
            {
                chkAudit.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel09 == 0)
            {
                chkClub.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel10 == 0)
            {
                chkGPS.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel13 == 0)
            {
                chkKitsConf.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel12 == 0)
            {
                chkOptimiseur.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel15 == 0)
            {
                chkReputation.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel14 == 0)
            {
                chkAlerteActu.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }

            //MaitreCO
            if (DorvoTor.ObjParametresClient.Logiciel21 == 0)
            {
                // The same grey rule applies to the MtCo group, again listed out of numeric order
                // with no effect on the result.
                chkStatutDirigeantMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel23 == 0)
            {
                chkStratRemunerationMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel22 == 0)
            {
                chkStratRetraiteMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel24 == 0)
            {
                chkStatConjointMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel25 == 0)
            {
                chkEREMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel28 == 0)
            {
                chkAuditMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
            if (DorvoTor.ObjParametresClient.Logiciel27 == 0)
            {
                chkRetraiteExpressMtCo.Foreground = new SolidColorBrush(Color.FromArgb(myGray.A, myGray.R, myGray.G, myGray.B));
            }
        }

        /// <summary>
        /// Disables every module box. It never touches Foreground, IsChecked or listChkRed, so
        /// colours and ticks left by an earlier call remain until the caller repaints them.
        /// </summary>
        private void InitCheckBoxLogiciels()
        {
            chkStatutDirigeant.IsEnabled = false;
            chkStratRetraite.IsEnabled = false;
            chkStratRemuneration.IsEnabled = false;
            chkStatConjoint.IsEnabled = false;
            chkERE.IsEnabled = false;
            chkBonus.IsEnabled = false;
            chkRetraiteExpress.IsEnabled = false;
            chkAudit.IsEnabled = false;
            chkAlerteActu.IsEnabled = false;
            chkClub.IsEnabled = false;
            chkGPS.IsEnabled = false;
            chkKitsConf.IsEnabled = false;
            chkOptimiseur.IsEnabled = false;
            chkReputation.IsEnabled = false;
            chkReputation.IsEnabled = false;

            //MaitreCO
            chkStatutDirigeantMtCo.IsEnabled = false;
            chkStratRetraiteMtCo.IsEnabled = false;
            chkStratRemunerationMtCo.IsEnabled = false;
            chkStatConjointMtCo.IsEnabled = false;
            chkEREMtCo.IsEnabled = false;
            chkAuditMtCo.IsEnabled = false;
            // The MtCo boxes are reset too, matching the second group that SetCheckBoxForeground
            // may re-enable.
            chkRetraiteExpressMtCo.IsEnabled = false;
        }
    }
}
