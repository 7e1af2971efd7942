/*
 * Moves every client linked to one staff login over to another login for a chosen role.
 * FillDataGrid queries clients by the login held in aNewCollabo. It keeps the result in a private
 * DataSet, which the transfer later walks row by row, and in DTable, which the view shows.
 * LancerTransfertCommand is enabled only when both logins are set and that query returned rows.
 * The transfer calls RemplaceCollaborateur for each row, collects failure messages in
 * RemarquesList and reports the outcome in a message box. Init fills the user list the view picks
 * from.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using ZendaTro;
using ZendaTro.Welvovo.Core;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Windows.Input;

namespace TelviVel.ViewModels
{
    /// <summary>
    /// Exposes the two selected users, the chosen role and the client table to the view, which
    /// starts loading and transfer through the two commands.
    /// </summary>
    public class TransfertClientViewModel : ViewModelBase
    {

        private ApplicationInsightHelper applicationInsightHelper;

        public RelayCommand LancerTransfertCommand { get; set; }
        /// <summary>
        /// Extra condition read by canTransfert: the transfer is allowed only while this is false,
        /// and Init resets it to false.
        /// </summary>
        bool canTranfert;
        public RelayCommand FillDataGridCommand { get; set; }

        /// <summary>
        /// Login list passed as the last argument to Client.SelectClient; FillDataGrid refills it
        /// with the single login of aNewCollabo before each query.
        /// </summary>
        private ArrayList collabos = new ArrayList();

        private ObservableCollection<Utilisateur> _theUsersList = new ObservableCollection<Utilisateur>();
        public ObservableCollection<Utilisateur> theUsersList
        {
            get { return _theUsersList; }
            set
            {
                if (value != _theUsersList)
                {
                    _theUsersList = value;
                    this.RaisePropertyChanged("theUsersList");
                }
            }
        }

        /// <summary>
        /// Holds the last query result. canTransfert and TransfertClients read its first table,
        /// which matches DTable because FillDataGrid assigns both from the same query.
        /// </summary>
        private DataSet DsTiers = new DataSet();
        private DataTable _dtable = new DataTable();
        public DataTable DTable 
        {
            get { return this._dtable; } 
            set 
            {
                this._dtable = value;
                this.RaisePropertyChanged(() => this.DTable);
            }
        }

        /// <summary>
        /// Role passed to RemplaceCollaborateur for every client; it stays Inconnu until the view
        /// sets it.
        /// </summary>
        private DorvoTor.eRole _role = DorvoTor.eRole.Inconnu;
        public DorvoTor.eRole Role
        {
            get { return this._role; }
            set
            {
                this._role = value;
                this.RaisePropertyChanged(() => this.Role);
            }
        }


        private bool isRemarquesLstVisible;
        public bool IsRemarquesLstVisible
        {
            get { return this.isRemarquesLstVisible; }
            set
            {
                this.isRemarquesLstVisible = value;
                this.RaisePropertyChanged(() => this.IsRemarquesLstVisible);
            }
        }

        /// <summary>
        /// Holds a message for each client that could not be transferred, plus a closing error
        /// line; TransfertClients clears and appends to it in place.
        /// </summary>
        private List<string> _remarquesList = new List<string>();
        public List<string> RemarquesList
        {
            get { return _remarquesList; }
            set
            {
                this._remarquesList = value;
                this.RaisePropertyChanged(() => this.RemarquesList);
            }
        }

        /// <summary>
        /// Target user; its Login must be non-empty for the transfer to be enabled, and
        /// FillDataGrid queries clients by this login.
        /// </summary>
        private Utilisateur _aNewCollabo = new Utilisateur();
        public Utilisateur aNewCollabo
        {
            get { return this._aNewCollabo; }
            set
            {
                this._aNewCollabo = value;
                this.RaisePropertyChanged(() => this.aNewCollabo);
            }
        }

        /// <summary>
        /// Source user whose login is replaced on each client; canTransfert requires its Login to
        /// be non-empty.
        /// </summary>
        private Utilisateur _origineCollabo = new Utilisateur();
        public Utilisateur OrigineCollabo
        {
            get { return this._origineCollabo; }
            set
            {
                this._origineCollabo = value;
                this.RaisePropertyChanged(() => this.OrigineCollabo);
            }
        }

        /// <summary>
        /// canTransfert is the CanExecute predicate of LancerTransfertCommand, so WPF re-evaluates
        /// it when it requeries commands.
        /// </summary>
        public TransfertClientViewModel()
        {
            LancerTransfertCommand = new RelayCommand(LancerTransfert, canTransfert);
            FillDataGridCommand = new RelayCommand(FillDataGrid);
            applicationInsightHelper = App.theApplicationInsightHelper;
        }

        /// <summary>
        /// All conditions must hold. For example, before any query Tables.Count is 0, so the
        /// &amp;&amp; chain stops there and Tables[0] is never read.
        /// </summary>
        private bool canTransfert()
        {
            if (!string.IsNullOrEmpty(this.aNewCollabo.Login) &&
                !string.IsNullOrEmpty(this.OrigineCollabo.Login) &&
                this.DsTiers.Tables.Count > 0 &&
                this.DsTiers.Tables[0].Rows.Count > 0 &&
                !canTranfert )
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        private void LancerTransfert()
        {
            TransfertClients();
        }

        /// <summary>
        /// Builds a Client from each loaded row and replaces the origin login with the target login
        /// in Role. A return below 1 counts as a failure: a message naming the client is added and
        /// aOk is cleared, but the loop keeps going. For example, 5 rows with 1 failure give
        /// nbClients 4, the error box and a visible remarks list.
        /// </summary>
        private void TransfertClients()
        {
            int nbLignes = 0;
            Client theClient = null;
            bool aOk = true;
            int nbClients = 0;

            // Asks the view, through this messenger token, to show the wait cursor; the finally
            // block sends a null cursor with the same token to restore it.
            MessengerInstance.Send(Cursors.Wait, "changeCursorTransfert");

            // Drops remarks from an earlier run, so the visibility check at the end reflects only
            // this run.
            this.RemarquesList.Clear();

            try
            {

                nbLignes = DsTiers.Tables[0].Rows.Count;
                if (nbLignes > 0)
                {
                    for (int i = 0; i <= nbLignes - 1; i++)
                    {
                        theClient = Client.RetourneClient(DsTiers.Tables[0].Rows[i], true);
                        if (theClient.RemplaceCollaborateur(this.OrigineCollabo.Login, this.aNewCollabo.Login, Role) < 1)
                        {
                            RemarquesList.Add("Problème pour transférer le client : " + theClient.Nom);
                            aOk = false;
                        }
                        else
                        {
                            nbClients = nbClients + 1;
                        }

                    }
                    // On this path no row failed, so nbClients equals nbLignes.
                    if (aOk == true)
                    {
                        System.Windows.MessageBox.Show("Transfert terminé avec succès. " + nbClients.ToString() + " client(s) transféré(s).",
                        "Espace Welvovo",
                        System.Windows.MessageBoxButton.OK,
                        System.Windows.MessageBoxImage.Asterisk);
                    }
                    else
                    {
                        RemarquesList.Add("Transfert terminé avec des erreurs.");
                        System.Windows.MessageBox.Show("Transfert avec erreurs.",
                    "Espace Welvovo",
                    System.Windows.MessageBoxButton.OK,
                    System.Windows.MessageBoxImage.Hand);
                    }
                }
                else
                {
                    System.Windows.MessageBox.Show("Aucun tiers à transférer.",
                    "Espace Welvovo",
                    System.Windows.MessageBoxButton.OK,
                    System.Windows.MessageBoxImage.Asterisk);
                }

                return;
            }
            catch (Exception e)
            {
                // An exception stops the loop at the current row, so later rows are not processed;
                // the error is logged and shown to the user.
                LoggingManager.LogException(e, "frmTransfertsClients."+System.Reflection.MethodInfo.GetCurrentMethod().Name);
                System.Windows.MessageBox.Show("Problème lors du transfert des clients : " + e.Message,
                    "Espace Welvovo",
                    System.Windows.MessageBoxButton.OK,
                    System.Windows.MessageBoxImage.Hand);
                return;
            }
            finally
            {
                // Runs on every path, including both returns, so the remarks list is shown exactly
                // when it holds messages.
                RemarquesList = new List<string>(RemarquesList);
                if (RemarquesList.Any() == true)
                {
                    IsRemarquesLstVisible = true;
                }
                else
                {
                    IsRemarquesLstVisible = false;
                }
                MessengerInstance.Send(null as Cursor, "changeCursorTransfert");
            }
        }

        /// <summary>
        /// Queries clients with every filter left empty or at its default except the login list.
        /// The rows are marked unchanged before being exposed to the view.
        /// </summary>
        public void FillDataGrid()
        {
            try
            {
                collabos.Clear();
                collabos.Add(aNewCollabo.Login);

                // If SelectClient then throws, the old rows stay cleared, so canTransfert sees no
                // rows and the transfer stays disabled.
                DsTiers.Clear();
                //On ajoute le nouveau collaborateur à la liste, afin d'avoir tous les tiers qu'il génère
                //Dont le collaborateur d'origine
                DsTiers = Client.SelectClient(null, Client.eChampsRecherche.Aucun, null, null, null, null, false, new DateTime(), new DateTime(), null, null, null, new DateTime(), new DateTime(), null, collabos);
                DsTiers.AcceptChanges();
                DTable = DsTiers.Tables[0];
                DTable.AcceptChanges();
            }
            catch (Exception e)
            {
                // Failures are logged and shown to the user.
                LoggingManager.LogException(e, "frmTransfertsClients.RemplitDataGridClients");
                System.Windows.MessageBox.Show("Problème lors du chargement des clients : " + e.Message,
                    "Espace Welvovo",
                    System.Windows.MessageBoxButton.OK,
                    System.Windows.MessageBoxImage.Hand);
            }
        }

        /// <summary>
        /// Fills theUsersList from Utilisateur.ListeUtilisateur with every filter null and the flag
        /// false. It assigns a new collection through the property, so the view is notified of the
        /// change.
        /// </summary>
        private void ChargeLvUtilisateur()
        {
            this.theUsersList.Clear();
            Utilisateur.ListeUtilisateur(null,
                                         null,
                                         null,
                                         null,
                                         false,
                                         null,
                                         null);
            try
            {
                if (Utilisateur.ListeUtilisateur(null,
                                         null,
                                         null,
                                         null,
                                         false,
                                         null,
                                         null) != null && Utilisateur.ListeUtilisateur(null,
                                              null,
                                              null,
                                              null,
                                              false,
                                              null,
                                              null).Count > 0)
                {
                    List<Utilisateur> users = new List<Utilisateur>();
                    foreach (Utilisateur util in Utilisateur.ListeUtilisateur(null,
                                              null,
                                              null,
                                              null,
                                              false,
                                              null,
                                              null))
                    {
                        users.Add(util);
                    }
                    theUsersList = new ObservableCollection<Utilisateur>(users);
                }
            }
            catch (Exception e)
            {
                LoggingManager.LogException(e, "GestionUtilisateurViewModel.ChargeLvUtilisateur");
            }
        }

        /// <summary>
        /// Reloads users and resets the login list, the transfer flag and the remarks visibility.
        /// The visibility is set through its property, so a change notification is raised.
        /// </summary>
        public void Init()
        {
            ChargeLvUtilisateur();
            collabos = new ArrayList();
            canTranfert = false;
            IsRemarquesLstVisible = false;
        }

        public override void Cleanup()
        {
            base.Cleanup();
        }
    }
}
