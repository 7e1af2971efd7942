/*
 * Declares the storage contract the desktop tool uses to read and write clients, studies, career
 * years, hypotheses with their results and rubrics, reference lists, users, parameters and
 * documents. Lists meant for WPF views come back as ObservableCollection, and lists meant for
 * processing come back as List or as single entities. A study is saved with its child data
 * according to flags such as avecCarriere and avecHypotheses. Several members take a UnitOfWork so
 * the caller can pass one it already holds. The pay-status study writes, result saves and the PASS
 * amount are Task-returning, so a caller that reads the data back has to await them first.
 */
using TortaTix.Wpf.Datas.Core;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TortaTix.Wpf.Model;
using Welvovo.Model.CalculPointsArccoAgirc;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Services.Interfaces
{
    public interface IDataService
    {
        void SetDatas(List<Client> clients);
        void ReloadDatas();

        /// <summary>
        /// Keyed by an int, the same type as the idClient parameter that GetClient and
        /// GetClientAdresses take.
        /// </summary>
        Dictionary<int, Client> ListeClientsWithEtudes { get; }
        List<Villes> ListeVilles { get; }

        #region Client

        Client GetClient(int idClient);
        ObservableCollection<Client> GetClients();

        List<Client> GetClientsWithEtudeAndAdresse();
        ObservableCollection<AdresseClient> GetClientAdresses(int idClient);

        void SauvegarderClient(Client client);
        void SauvegarderClientAvecAdresse(Client client);

        /// <summary>
        /// Returns a bool, unlike the void client saves above, so the caller has to check the
        /// result to know whether the delete went through.
        /// </summary>
        bool SupprimerClient(Client client);

        #endregion Client

        #region Etude

        /// <summary>
        /// One bool selects the set of studies returned. GetEtudeChildrens takes an Etude and
        /// returns one, so callers should use the returned instance rather than assume the argument
        /// was changed.
        /// </summary>
        ObservableCollection<Etude> GetEtudes(bool completes);

        Etude GetEtudeChildrens(Etude etude);

        /// <summary>
        /// idHypothese defaults to null and chargementEtude to false, so the shortest valid call
        /// passes only the study and the ETypeCarriere value.
        /// </summary>
        ObservableCollection<AnneeCarriere> GetCarriere(Etude etude, ETypeCarriere typeCarriere, long? idHypothese = null,bool chargementEtude = false);

        /// <summary>
        /// The two flags pick whether career years and hypotheses are written along with the study,
        /// and the bool result reports success.
        /// </summary>
        bool SauvegarderEtude(Etude etude, bool avecCarriere, bool avecHypotheses);

        bool SauvegarderEtudeAuditPrevoyance(Etude etude, bool avecReponseHypothese);

        /// <summary>
        /// Takes an EtudeSrem rather than an Etude. SauvegarderEtudeSRem2 is the Task-returning
        /// counterpart with the same argument.
        /// </summary>
        bool SauvegarderEtudeSRem(EtudeSrem etude);

        Task<bool> SauvegarderEtudeSRem2(EtudeSrem etude);

        /// <summary>
        /// This member and the next two return Task&lt;bool&gt;, so success is known only after
        /// awaiting. They remove the result, remove the optimisation, or save the table and result
        /// of an EtudeSrem.
        /// </summary>
        Task<bool> SupprimerResultatStatutRem(EtudeSrem etude);

        Task<bool> SupprimerOptimisationStatutRem(EtudeSrem etude);

        Task<bool> SauvegarderTableauEtResultatStatutRem(EtudeSrem etude);

        /// <summary>
        /// montantPass is an int, so an amount with a fractional part cannot pass through here. The
        /// study is named by its long id, not by an entity.
        /// </summary>
        Task SauvegarderPass(long etudeId, int montantPass);


        bool SupprimerReponses(List<Reponse> reponsesASupprimer);
        /// <summary>
        /// Supprime la liste d'étude
        /// </summary>
        void SupprimerEtudes(List<Etude> etudes);

        void SupprimerEtude(Etude etude);

        /// <summary>
        /// Unlike most savers here, it needs the client id passed separately from the study, plus a
        /// UnitOfWork from the caller, so it runs inside a unit of work the caller opened.
        /// </summary>
        void SauvegarderEtudeCarriere(Etude etude, int idClient, UnitOfWork unitOfWork);

        void SauvegarderAnneeCarriere(AnneeCarriere anneeCarriere);

        /// <summary>
        /// codeEcran is a string screen code, the same kind of key that
        /// GetEcranQuestionsByCodeEcran and the step tick members take.
        /// </summary>
        Task SauvegarderDernerEcran(EtudeSrem etude, string codeEcran);

        /// <summary>
        /// NettoyerAnneeCarrieres takes a list of career years to remove, while
        /// SupprimerAnneeCarrieres takes a single AnneeCarriere.
        /// </summary>
        void NettoyerAnneeCarrieres(List<AnneeCarriere> anneeCarrieresToDelete);

        void SupprimerAnneeCarrieres(AnneeCarriere anneeCarriere);

        #endregion Etude

        void SauvegarderImageDeGarde(User user, string path);

        #region Reponse

        ObservableCollection<Reponse> GetNewEtudeReponses(Etude etude);
        #endregion

        #region Hypotheses
        Hypothese GetNewHypothese(Client client, Etude etude);
        /// <summary>
        /// Retourne la liste d'hypothèse d'une étude
        /// </summary>
        ObservableCollection<Hypothese> GetHypotheses(Etude etude);

        ObservableCollection<Hypothese> GetAllHypotheses();
        #endregion

        #region HypothesesDelete
        #endregion HypothesesDelete

        #region ResultatHypothese
        ObservableCollection<ResultatHypothese> GetAllResultatsHypothese();

        ResultatHypothese GetResultatHypothese(int idResultat);

        /// <summary>
        /// hypothese is optional and defaults to null, so a call with only the study is valid.
        /// </summary>
        ObservableCollection<ResultatHypothese> GetResultatHypotheses(Etude etude, Hypothese hypothese = null);

        /// <summary>
        /// Returns a Task and accepts any IEnumerable, so a query or array can be passed without
        /// building a List first.
        /// </summary>
        Task SauvegarderResultatHypothese(IEnumerable<ResultatHypothese> resultatHypotheses);

        /// <summary>
        /// unitOfWork defaults to null, so this update can be called with or without a unit of work
        /// from the caller.
        /// </summary>
        void UpdateResultatHypotheseRange(List<ResultatHypothese> listResultatHypothese, UnitOfWork unitOfWork = null);

        /// <summary>
        /// The plural form returns nothing, while the single form returns a bool, so only the
        /// single form reports success as a value.
        /// </summary>
        void SupprimerResultatHypotheseAvecRubriques(IEnumerable<ResultatHypothese> resultatHypotheses);

        bool SupprimerUnResultatHypotheseAvecRubriques(ResultatHypothese resultatHypothese);

        void SupprimerHypothese(Hypothese hypothese);

        /// <summary>
        /// Reports a bool, whereas SupprimerHypothese returns nothing.
        /// </summary>
        bool SupprimerHypotheseInTransaction(Hypothese hypothese);
        #endregion ResultatHypothese

        #region Rubriques

        Rubrique GetRubrique(int idRubrique);

        /// <summary>
        /// The rubric id is an int, while idRh is a long, the same type GetRubriques takes for a
        /// ResultatHypothese id.
        /// </summary>
        Rubrique GetRubriqueByResultatHypotheseId(int idRubrique, long idRh);

        List<Rubrique> GetRubriques(long idResultatHypothese);

        /// <summary>
        /// SauvegarderRubriques takes a whole ResultatHypothese, while SauvegarderRubriqueById also
        /// takes the int id of the one rubric to write.
        /// </summary>
        void SauvegarderRubriques(ResultatHypothese resultatHypothese);

        void SauvegarderRubriqueById(ResultatHypothese resultatHypotheseEnCours, int id);

        #endregion

        #region Regime
        /// <summary>
        /// Retourne le régime associé à l'acronyme unique passé en paramètres
        /// </summary>
        /// <param name="acronyme">acronyme du régime</param>
        /// <returns>le régime concerné ou null</returns>
        Regime GetRegime(string acronyme);

        /// <summary>
        /// Retourne la liste des régimes associés au groupe de régime passés en paramètres
        /// </summary>
        /// <param name="groupesDeRegimes">le groupe de régime considéré</param>
        /// <returns>la liste des régimes concernés</returns>
        List<Regime> GetRegimeList(EGroupeRegimes groupesDeRegimes);
        #endregion Regime

        #region Questions
        /// <summary>
        /// Both ids are long, and the pair picks one entry of a response list, while
        /// GetTypeReponseListeByIdListe returns every entry of that list.
        /// </summary>
        TypeReponseListes GetTypeReponseListeByIdListeAndIdDansLaListe(long idListe, long idDanslaListe);

        List<TypeReponseListes> GetTypeReponseListeByIdListe(long idListe);

        /// <summary>
        ///  Charge la liste des questions
        /// </summary>
        List<Question> GetQuestions();

        Question GetQuestion(long codeQuestion);

        CategorieQuestion GetCategorieQuestion(int idCategorie);

        /// <summary>
        ///  Charge la liste des questions d'un écran pour un client
        /// </summary>
        List<EcranQuestions> GetEcranQuestionsByCodeEcran(string codeEcran);
        /// <summary>
        ///  Charge la liste des questions d'un écran pour un client
        /// </summary>
        List<EcranQuestions> GetEcranQuestions();

        EcranQuestions GetEcranById(long id);

        List<EcranQuestions> GetEcranQuestionsByCategorieAndCodeEcran(int idCategorie, string codeEcran);
        #endregion

        #region User
        /// <summary>
        /// Vérifie si l'utilisateur rempli les critères de connexion et le retourne s'il existe
        /// </summary>
        User GetUser(User user);
        /// <summary>
        /// mdpMemorise and SaveMdp are optional, so a plain sign-in passes only login and mdp.
        /// </summary>
        User GetUserIfExist(string login, string mdp, string mdpMemorise = "", bool SaveMdp = false);
        /// <summary>
        /// Retourne la liste des utilisateurs
        /// </summary>
        ObservableCollection<User> GetUsers();

        /// <summary>
        /// Both SauvegarderUser overloads default isPasswordModified to false, so a password change
        /// must be flagged explicitly. One overload takes isLogicielSaved, the other a caller's
        /// UnitOfWork.
        /// </summary>
        void SauvegarderUser(User user, bool isLogicielSaved, bool isPasswordModified = false);
        void SaveIsDarkModeForUser(User user, bool isModeDark);
        void SauvegarderUser(User user, UnitOfWork unitOfWork, bool isPasswordModified = false);

        /// <summary>
        /// Supprime l'utilisateur passé en paramètre
        /// </summary>
        void SupprimerUser(User user);

        /// <summary>
        /// Parametres are read as a list and saved in the same two shapes as users: on their own or
        /// with a caller's UnitOfWork.
        /// </summary>
        List<Parametres> GetParametres();

        void SauvegarderParametres(Parametres param);

        void SauvegarderParametres(Parametres param, UnitOfWork unitOfWork);

        void SavePathInParametresXml(string pathToSave);

        /// <summary>
        /// GetCTAStatus gives the flag as a bool, while GetCTAVisibility gives it as a WPF
        /// Visibility that a view can bind directly.
        /// </summary>
        bool GetCTAStatus();
        /// <summary>
        /// Return old value of cta
        /// </summary>
        bool SaveCTAStatus(bool newCtaValue); //Change CTA status and return previous value

        Visibility GetCTAVisibility();
        #endregion User

        #region Ville

        /// <summary>
        /// A town is found either by postal code together with its name, which needs both strings,
        /// or by its long INSEE code alone.
        /// </summary>
        List<Villes> GetVilles();
        Villes GetVille(string codePostal, string nomVille);

        Villes GetVille(long codeInsee);
        #endregion

        #region Logiciel

        ObservableCollection<Logiciel> GetLogociels();

        #endregion Logiciel

        #region Document

        void SupprimerDocument(Document document);

        Document GetDocument(long id);

        List<Document> GetAllDocuments();

        void SauvegarderDocument(Document document);

        /// <summary>
        /// Tree items are fetched by int id or all at once. ItemsUser entries are saved one at a
        /// time and removed in bulk by int user id.
        /// </summary>
        ItemTreeViewGenerationDocument GetItemTreeViewGenerationDocument(int id);

        List<ItemTreeViewGenerationDocument> GetAllItemsTreeViewGenerationDocument();

        List<ItemsUser> GetAllItemsUser();

        void SauvegarderItemsUser(ItemsUser itemsUser);

        void SupprimerAllItemsUser(int idUser);

        /// <summary>
        /// Empêche Entity Framework de tenter d'insérer une entité qui est déjà existante en base en permettant de l'attacher au contexte EF
        /// </summary>
        void AttachEntities<T>(T entity, string nameProperty, Object value) where T : class;

        void SupprimerLogiciel(Logiciel logiciel);
        #endregion HTML

        List<QuestionQuestionnaire> GetQuestionForQuestionnaire(int idQuestionnaire);

        /// <summary>
        /// Takes the version as a System.Version rather than a string, and returns an IEnumerable,
        /// which may be enumerated more than once by callers.
        /// </summary>
        IEnumerable<MajInfo> GetMajInfos(Version versionMaj);

        List<Choice> GetChoicesByQuestion(Question question);

        /// <summary>
        /// Returns a Task filtered by the ETypeContrat enum nested in ContratSupp. The matching
        /// result is read per long hypothesis id and type through ObtenirContratSuppResultat.
        /// </summary>
        Task<List<ContratSupp>> ObtenirContratsSuppByType(ContratSupp.ETypeContrat eTypeContrat);

        void SauvegarderContratSupp(ContratSupp contratSupp);

        ContratSuppResultats ObtenirContratSuppResultat(long idHypothese, ContratSupp.ETypeContrat eTypeContrat);

        void SauvegarderContratSuppResultats(ContratSuppResultats contratSuppResultats);

        /// <summary>
        /// Takes the ObservableCollection of ReponseHypothese directly, not a List.
        /// </summary>
        void SupprimerReponsesRachat(ObservableCollection<ReponseHypothese> reponses);

        void SauvegarderReponsesEtude(List<Reponse> reponses);

        Notation GetNotationByUserAndMission(int userId, int mission);

        void SauvegarderNotation(Notation notation);
        /// <summary>
        /// The legal form id is an int while trlRegimeFiscal is a long.
        /// FormesJuridiquesAvecRegimeFiscauxById returns every pairing for one form.
        /// </summary>
        FormeJuridiqueTypeReponsesList GetFormeJuridiqueEtRegimeFiscal(int idFormeJuridique, long trlRegimeFiscal);

        List<FormeJuridiqueTypeReponsesList> FormesJuridiquesAvecRegimeFiscauxById(int idFormeJuridique);
        FormeJuridiqueTypeReponsesList FormesJuridiquesAvecRegimeFiscauxByIdDeListeFormeJuridique(int idDansLaListeFormeJuridique);

        List<FormeJuridiqueTypeReponsesList> AllFormeJuridiqueEtRegimeFiscal();

        FormeJuridique GetFormeJuridiqueByAcronyme(string acronyme);

        FormeJuridique GetFormeJuridiqueById(int id);

        List<FormeJuridique> GetAllFormesJuridiques();

         List<SpecificitesParFormeJuridique> GetSpecificiteParFormeJuridiques(int idFormeJuridique);
        /// <summary>
        /// Display choices are keyed by the int user id and a screen name string.
        /// </summary>
        ChoixAffichageUser GetChoixAffichageUserByUserAndEcran(int userId, string NomEcran);
        void SauvegarderChoixAffichageUser(ChoixAffichageUser choixAffichageUser);

        /// <summary>
        /// The bool? return lets a step be neither ticked nor unticked. SaveStepItemCoche takes the
        /// same study, step and screen key and returns whether the save succeeded.
        /// </summary>
        bool? GetCocheForStepItem(long idEtude, int idStep, string codeEcran);

        bool SaveStepItemCoche(long idEtude, int idStep, string codeEcran, bool? cocheValue);

        List<TableauRapport> GetTableauRapportByIdEtude(long idEtude);
    }
}
