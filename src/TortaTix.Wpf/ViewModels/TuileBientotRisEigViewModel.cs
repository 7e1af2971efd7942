/*
 * Builds a tile of clients whose age, counted in calendar years, is a multiple of 5: ages 35, 40
 * and 45 are tagged RIS, and 50 and above EIG. RIS clients are listed first, then EIG. Changing
 * the number of items shown refreshes the filtered list. Clicking a client opens its record only
 * when the signed-in user has software code 1.
 */
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.Pages;
using Welvovo.Model;
using Welvovo.Model.Entity;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    public class TuileBientotRisEigViewModel : TuileContextMenuViewModel
    {
        public override int SelectedNbItemsDisplayed
        {
            get
            {
                return base.SelectedNbItemsDisplayed;
            }

            set
            {
                base.SelectedNbItemsDisplayed = value;
                // Refreshes after the base class stores the new count, so the list uses it.
                RefreshFilteredListItems();
            }
        }

        public TuileBientotRisEigViewModel(IDataService dataService, IDialogService dialogService)
        {
            DataService = dataService;
            DialogService = dialogService;
        }

        public override void ExecuteClickItemCommand(IItemForList itemForList)
        {
            // A record opens only if the signed-in user's `Logiciel` list contains `CodeLogiciel`
            // 1; otherwise a message box explains the problem.
            if (NavigationService.Instance.GetUser().Logiciel.Any(obj => obj.CodeLogiciel == 1))
            {
                NavigationService.Instance.Navigate(typeof(FicheClient), (Client)itemForList, true);
            }
            else
            {
                string message = "Le logiciel qui permet d'ouvrir et de modifier cette étude, ne semble pas être disponible. "
                                 + "Vérifiez dans les paramètres qu'il a bien été activé, sinon veuillez contacter l'assistance Welvovo.";

                DialogService.ShowMessageBox(this, message);
            }

        }

        public override void Init()
        {
            List<Client> ris = new List<Client>();
            List<Client> eig = new List<Client>();

            //  on crée une listeItems complète
            List<Client> clients = DataService.GetClients().ToList();

            foreach (Client client in clients)
            {
                // Display texts are set on every client, including those skipped below.
                client.BigTitre = client.Prenom + " " + client.Nom?.ToUpper();

                if (client.Genre == EGenre.Femme)
                {
                    client.SousTitre1 = "née le : " + client.DateDeNaissance?.ToShortDateString();
                }
                else
                {
                    client.SousTitre1 = "né le : " + client.DateDeNaissance?.ToShortDateString();
                }
                client.FontWelvovoIcon = Welvovo.FontWelvovo.FontWelvovoIconEnum.FontWelvovoContactEtude;

                // Clients without a birth date are never listed.
                if (!client.DateDeNaissance.HasValue)
                {
                    continue;
                }

                // Month and day are ignored, so someone born in December 1975 counts as 50 for all
                // of 2025.
                int age = DateTime.Now.Year - (client.DateDeNaissance.Value.Year);

                // Age 40 gives RIS and 55 gives EIG; 42 and 30 are not listed.
                if (age % 5 == 0)
                {
                    if (age >= 35 && age < 50)
                    {
                        client.SousTitre2 = "RIS";
                        client.ToolTipSousTitre2 = client.SousTitre2;
                        ris.Add(client);

                    }

                    if (age >= 50)
                    {
                        client.SousTitre2 = "EIG";
                        client.ToolTipSousTitre2 = client.SousTitre2;
                        eig.Add(client);

                    }

                }

            }

            // `ListeItems` is set to the same instance as the filtered list.
            FilteredListeItems = new ObservableCollection<Client>(ris.Concat(eig));
            ListeItems = FilteredListeItems;
        }

    }
}
