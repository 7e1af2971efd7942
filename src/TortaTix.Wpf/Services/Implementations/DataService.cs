/*
 * Keeps an in-memory cache of clients keyed by id, plus the list of towns, and performs the
 * database reads, saves and deletes behind it, each on its own short-lived UnitOfWork. ReloadDatas
 * has IListClientsService load clients through a UnitOfWork and hands them to SetDatas. SetDatas
 * first purges stale hypothesis career years from the database, then trims and prepares each
 * client's career years and rebuilds the cache. The save methods stamp the modifying user and UTC
 * time, persist the client and replace its cache entry. SupprimerClient deletes studies,
 * addresses, relations and the client inside one transaction, then drops the entry; timings and
 * errors go to Application Insights and the log.
 */
using GalaSoft.MvvmLight.Ioc;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using Welvovo.Model.Entity;
using System.Data;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Helpers;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.Services.Implementations
{

    public sealed partial class DataService : IDataService
    {
        /// <summary>
        /// Static, so every DataService instance shares the same subscribers; SupprimerClient
        /// raises it with the client's name before the deletion starts.
        /// </summary>
        public static event SendMessageDelegate SendMessageEvent;

        /// <summary>
        /// Liste des villes à utiliser pour le remplissage des champs
        /// </summary>
        public List<Villes> ListeVilles { get; private set; }

        /// <summary>
        /// Dictionnaire des clients en cache, avec les etudes
        /// </summary>
        public Dictionary<int, Client> ListeClientsWithEtudes { get; private set; } = new Dictionary<int, Client>();

        public DataService()
        {

        }


        /// <summary>
        /// Recharger les données
        /// </summary>
        public void ReloadDatas()
        {
            // The service loads its clients through the UnitOfWork created below, and SetDatas
            // runs while that UnitOfWork is still open; SetDatas opens its own units for the
            // cleanup and the towns.
            var listClientService = SimpleIoc.Default.GetInstance<IListClientsService>();
            using (var unitOfWork = new UnitOfWork())
            {
                listClientService.SetDatas(unitOfWork);

                SetDatas(listClientService.Clients);
            }
        }

        /// <summary>
        /// Setter un dictionnaire de clients et leurs etudes
        /// </summary>
        /// <param name="clients"></param>
        public void SetDatas(List<Client> clients)
        {
            // The timing covers the database cleanup, the in-memory preparation and the town load.
            var watch = Stopwatch.StartNew();
            // Runs before the cache is built, so the stale career-year rows it removes from the
            // database are gone before the rest of the loading.
            NettoyerAnneesCarrieresDevenuesPassees();

            if (clients != null && clients.Any())
            {
                // Only years from 0 to the current year minus one are kept: with DateTime.Now.Year
                // = N, year N-1 stays, while N, later years such as 9999 and negative years are
                // dropped.
                foreach (var etude in clients.SelectMany(cl => cl.Etude))
                {
                    //Ne pas prendre en compte les années 9999 des carrière qui ne sont pas censé apparaitre. Il ne sert à rien de les afficher dans la carrière, on les ignore
                    etude.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(etude.AnneeCarrieres.Where(ac => ac.Annee >= 0 && ac.Annee < DateTime.Now.Year));
                }

                foreach (var etude in clients.SelectMany(cl => cl.Etude))
                {
                    etude.AnneeCarrieres
                          .ToList()
                          .ForEach(obj2 =>
                          {
                              // Regime is set from the navigation loaded with the year, so code
                              // that reads Regime sees the same regime; ToList is needed because
                              // ForEach is a List<T> method.
                              obj2.Regime = obj2.IdRegimeNavigation;
                          });
                }

                //Hypothèses
                foreach (var etude in clients.SelectMany(cl => cl.Etude))
                {
                    // Same Regime copy for career years that hang off the study's hypotheses
                    // rather than off the study itself.
                    etude.Hypothese.SelectMany(hyp => hyp.AnneeCarrieres)
                          .ToList()
                          .ForEach(obj2 =>
                          {
                              obj2.Regime = obj2.IdRegimeNavigation;
                          });
                }
            }

            // The whole dictionary is replaced; client ids must be unique, because ToDictionary
            // throws on a duplicate key.
            ListeClientsWithEtudes = clients.ToDictionary(cl => cl.Id, cl => cl);



            using (var unitOfWork = new UnitOfWork())
            {
                // Loaded without tracking and kept after the UnitOfWork is disposed;
                // SauvegarderClientAvecAdresse reads towns from this list.
                ListeVilles = unitOfWork.Villes.GetAllWithoutTracking();
            }

            watch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SetDatas/ListeClientsWithEtudes"), watch.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Obtenir un client en cache
        /// </summary>
        /// <param name="idClient"></param>
        /// <returns></returns>
        public Client GetClient(int idClient)
        {
            // The indexer throws KeyNotFoundException for an id that is not cached; entries come
            // from SetDatas and the save methods.
            return ListeClientsWithEtudes[idClient];
        }

        private static void NettoyerAnneesCarrieresDevenuesPassees()
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // Selects studies with more than one hypothesis where at least one hypothesis has
                // no ResultatHypothese rows.
                var listeEtudesAvecHypothesesCalculees = unitOfWork.Etude.Find(et => et.Hypothese.Count > 1 && et.Hypothese.Any(hyp => hyp.ResultatHypothese.Count < 1)).ToList();
                // Past career years that belong to a hypothesis are grouped in memory by regime,
                // year and study; for study 7 with two rows for regime 2 in year 2019 and one for
                // regime 3 in year 2020, this gives groups {2,2019,7} and {3,2020,7}.
                var listeAnneesCarrieresGroupees = unitOfWork.AnneeCarriere.Find(ac => ac.Annee < DateTime.Now.Year && ac.IdHypothese!=null).ToList()
                                                                                .GroupBy(ac => new { ac.IdRegime, ac.Annee, ac.IdEtude })
                                                                                .ToList();

                if (listeEtudesAvecHypothesesCalculees.Any())
                {
                    foreach (var et in listeEtudesAvecHypothesesCalculees)
                    {
                        if (et.AnneeCarrieres.Any())
                        {
                            // Every group whose key matches the study is processed, so for
                            // study 7 above both groups {2,2019,7} and {3,2020,7} keep one row.
                            foreach (var groupe in listeAnneesCarrieresGroupees.Where(obj => obj.Key.IdEtude == et.Id))
                            {
                                var anneesCarriereDuGroup = groupe.ToList();

                                if (anneesCarriereDuGroup != null && anneesCarriereDuGroup.Any())
                                {
                                    TraiterAnneesAConserver(unitOfWork, anneesCarriereDuGroup);
                                }
                            }
                        }
                    }

                    // The ids of all the studies selected above, used to scope the delete below.
                    var IdEtudesNonCalculees = listeEtudesAvecHypothesesCalculees.Select(et => et.Id);
                    //On supprimer le reste des années de carrière qui est fausse des hypothèses car le calcul de l'hypothèse na pas été fait
                    var anneeCarrieresEtude = unitOfWork.AnneeCarriere.Find(ac => IdEtudesNonCalculees.Contains(ac.IdEtude) && ac.Annee < DateTime.Now.Year && ac.IdHypothese != null).ToList();
                    // Because TraiterAnneesAConserver has already set IdHypothese to null and
                    // committed, the kept row no longer matches IdHypothese != null and survives;
                    // every other past hypothesis row of those studies is deleted.
                    unitOfWork.AnneeCarriere.DeleteRange(anneeCarrieresEtude);
                    unitOfWork.Complete();
                }
            }
        }

        /// <summary>
        /// Keeps one career year of a group by detaching it from its hypothesis; an empty group
        /// changes nothing.
        /// </summary>
        private static void TraiterAnneesAConserver(UnitOfWork unitOfWork, List<AnneeCarriere> anneesCarriereDuGroup)
        {
            var anneeCarriere = anneesCarriereDuGroup.FirstOrDefault();
            if (anneeCarriere != null)
            {
                anneeCarriere.IdHypothese = null;
                unitOfWork.AnneeCarriere.AddOrUpdate(anneeCarriere);
                // Committed at once, so the later delete query in
                // NettoyerAnneesCarrieresDevenuesPassees already sees IdHypothese as null.
                unitOfWork.Complete();
            }
        }

        /// <summary>
        /// Obtenir Clients avec ses etudes pour la page de calcul
        /// </summary>
        /// <returns></returns>
        public List<Client> GetClientsWithEtudeAndAdresse()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Client.GetClientsEtudesAdresses();
            }
        }

        public ObservableCollection<AdresseClient> GetClientAdresses(int idClient)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // The collection is built inside the using block, so the query runs before the
                // UnitOfWork is disposed.
                return new ObservableCollection<AdresseClient>(unitOfWork.Adresse.GetByIdClientWithVille(idClient));
            }
        }

        public ObservableCollection<Client> GetClients()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return new ObservableCollection<Client>(unitOfWork.Client.GetAll());
            }
        }

        public void SauvegarderAnneeCarriere(AnneeCarriere anneeCarriere)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                unitOfWork.AnneeCarriere.AddOrUpdate(anneeCarriere);
                unitOfWork.Complete();
            }
        }

        public void SupprimerAnneeCarrieres(AnneeCarriere anneeCarriere)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {

                // Looks the row up by Id in this UnitOfWork and deletes the first match, rather
                // than deleting the passed instance itself.
                var list = unitOfWork.AnneeCarriere.Find(ac => ac.Id == anneeCarriere.Id);

                unitOfWork.AnneeCarriere.Delete(list.FirstOrDefault());
                unitOfWork.Complete();
            }
        }

        public void SauvegarderClient(Client client)
        {
            // The cache is only updated if the save below does not throw, because the overload
            // rethrows its exception.
            var watch = Stopwatch.StartNew();

            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                SauvegarderClient(client, unitOfWork);

                // Remove then Add replaces any older cached instance with the saved one.
                if (ListeClientsWithEtudes.ContainsKey(client.Id))
                {
                    ListeClientsWithEtudes.Remove(client.Id);
                }
                ListeClientsWithEtudes.Add(client.Id, client);
            }

            watch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SauvegarderClient"), watch.Elapsed.TotalSeconds);
        }


        public void SauvegarderClient(Client client, UnitOfWork unitOfWork)
        {
            try
            {
                // Every save stamps the current user's id and a UTC time on the client.
                client.IdUtilisateurModification = NavigationService.Instance.GetUser().Id;
                client.DateModification = DateTime.UtcNow;

                foreach (var adresse in client.AdresseClient)
                {
                    if (adresse.Ville == null ||
                       (IsCodeInsee(adresse) == false))
                    {
                        adresse.Ville = null;
                    }

                    // The town is always re-read from this context by CodeInseeVille, so the
                    // address references the instance tracked by the same context that saves it.
                    adresse.Ville = unitOfWork.Adresse.basewelvovoContext.Villes.Find(adresse.CodeInseeVille);
                    unitOfWork.Adresse.AddOrUpdate(adresse);
                }

                unitOfWork.Client.AddOrUpdate(client);
                unitOfWork.Complete();
            }
            catch (Exception ex)
            {
                // The exception is logged and tracked, then rethrown unchanged to the caller.
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns false only when a town is attached and its ViCodeinsee is 0; an address without
        /// a town returns true.
        /// </summary>
        private bool IsCodeInsee(AdresseClient adresse)
        {
            if (adresse.Ville != null && adresse.Ville.ViCodeinsee == 0)
            {
                return false;
            }
            return true;
        }


        public void SauvegarderClientAvecAdresse(Client client)
        {
            client.IdUtilisateurModification = NavigationService.Instance.GetUser().Id;
            client.DateModification = DateTime.UtcNow;

            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                unitOfWork.Client.AddOrUpdate(client);
                // The client and its graph are committed before the town loop runs.
                unitOfWork.Complete();

                foreach (var adresse in client.AdresseClient)
                {
                    if (adresse.Ville == null)
                    {
                        if (adresse.CodeInseeVille != null)
                        {
                            // Filled from ListeVilles after the commit, so the town is only set in
                            // memory on the cached client; ListeVilles stays null until SetDatas
                            // has run.
                            adresse.Ville = ListeVilles.FirstOrDefault(vi => vi.ViCodeinsee == adresse.CodeInseeVille);
                        }
                    }
                }
            }

            if (ListeClientsWithEtudes.ContainsKey(client.Id))
            {
                ListeClientsWithEtudes.Remove(client.Id);
            }
            ListeClientsWithEtudes.Add(client.Id, client);
        }

        public void AttachEntities<T>(T entity, string nameProperty, object value) where T : class
        {
            // GetProperty returns null when there is no public instance property with that name,
            // and SetValue then throws NullReferenceException.
            entity.GetType().GetProperty(nameProperty, BindingFlags.Public | BindingFlags.Instance).SetValue(entity, value);
            using (BaseWelvovoContext context = new BaseWelvovoContext(App.DbPath, App.PWord))
            {
                // Update marks the entity as modified in this new context, so SaveChanges writes all
                // of its columns.
                context.Update(entity);
                context.SaveChanges();
            }
        }

        #region moché
        public void SupprimerLogiciel(Logiciel logiciel)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                unitOfWork.Logiciel.Delete(logiciel);
            }
        }

        /// <summary>
        /// Delete a client in database
        /// </summary>
        public bool SupprimerClient(Client client)
        {
            // Stays null until BeginTransaction runs, so the catch only rolls back a transaction
            // that was actually started.
            IDbContextTransaction transaction = null;

            try
            {
                var watch = Stopwatch.StartNew();

                using (UnitOfWork unitOfWork = new UnitOfWork())
                {
                    // The transaction is opened before the studies are removed; the study,
                    // address, relation and client deletions below all run through this context,
                    // so a failure rolls them back together.
                    transaction = unitOfWork.Client.basewelvovoContext.Database.BeginTransaction();

                    if (client.Etude != null && client.Etude.Any())
                    {
                        //Supprimer les études->hypthèses->années carrières
                        SupprimerEtudes(client.Etude.ToList(), unitOfWork);
                        client.Etude.Clear();
                        client.Reponse.Clear();
                        client.AnneeCarriere.Clear();
                        client.Hypothese.Clear();
                        client.Document.Clear();
                    }

                    //Envoyer un message
                    SendMessageEvent?.Invoke("Suppression du client : " + client.Nom + " " + client.Prenom);


                    //Supprimer les adresses du client:
                    if (client.AdresseClient != null && client.AdresseClient.Any())
                    {
                        foreach (var adresse in client.AdresseClient)
                        {
                            adresse.Client = null;
                            adresse.Ville = null;
                        }
                        // Addresses are removed before the client, with their Client and Ville
                        // navigations cleared first.
                        unitOfWork.Adresse.DeleteRange(client.AdresseClient);
                        client.AdresseClient.Clear();
                    }

                    //Supprimer relationClient du client :
                    if (client.RelationClient != null && client.RelationClient.Any())
                    {
                        foreach (var relationClient in client.RelationClient)
                        {
                            relationClient.IdClientNavigation = null;
                        }
                        unitOfWork.RelationClient.DeleteRange(client.RelationClient);
                        client.RelationClient.Clear();
                    }

                    unitOfWork.Client.Delete(client);
                    unitOfWork.Complete();
                    // Complete writes the deletions inside the transaction, and Commit then makes
                    // them permanent.
                    transaction.Commit();

                    var clientAsupprimer = ListeClientsWithEtudes[client.Id];
                    // The cache entry is dropped only after the commit succeeds.
                    ListeClientsWithEtudes.Remove(clientAsupprimer.Id);

                    watch.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SupprimerClient"), watch.Elapsed.TotalSeconds);

                    return true;
                }
            }
            catch (Exception ex)
            {
                // Any exception is logged as a warning and tracked, and the method returns false
                // instead of throwing.
                transaction?.Rollback();
                LogHelper.MessageWarning($"-- Rollback de la transaction --{Environment.NewLine}{ex.Message}{Environment.NewLine}{ex.StackTrace}");
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            return false;
        }

        public ObservableCollection<Etude> GetEtudes(bool completes)
        {
            ObservableCollection<Etude> retour;
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // Returns every study; the collection is filled before the UnitOfWork is disposed.
                retour = new ObservableCollection<Etude>(unitOfWork.Etude.GetAll());
            }
            return retour;
        }

        public Etude GetEtudeChildrens(Etude etude)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // The parameter is replaced by a fresh instance loaded by Id, so callers must use
                // the returned study, not the one they passed in.
                etude = unitOfWork.Etude.GetEtudeById(etude.Id);
                //on ne calcul que les carrières passées
                etude.AnneeCarrieres = GetCarriere(etude, ETypeCarriere.Passée);

                // The hypotheses are loaded while the UnitOfWork is still open, like the career
                // years above.
                etude.Hypothese = GetHypotheses(etude);
            }

            return etude;
        }




        #endregion
    }
}
