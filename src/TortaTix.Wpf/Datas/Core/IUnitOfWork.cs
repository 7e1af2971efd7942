/*
 * Gathers one repository per entity behind a single disposable object, so callers reach all data
 * access through one unit and release it with Dispose. LoadAllData is a separate call on the unit,
 * apart from the repositories. Complete and CompleteAsync end a batch of work, returning an int
 * directly or inside a Task. ContratSupp, ContratSuppResultats and ElementLigne repositories have
 * interfaces but are not reachable through this unit.
 */
using System;
using System.Threading.Tasks;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Datas.Interfaces;

namespace TortaTix.Wpf.Datas.Core
{
     public interface IUnitOfWork : IDisposable
    {
        void LoadAllData();
        IAdresseRepository Adresse { get; }
        IAnneeCarriereRepository AnneeCarriere { get; }
        ICategorieQuestionRepository CategorieQuestion { get; }
        IClientRepository Client { get; }
        IConditionValidationQuestionRepository ConditionValidationQuestion { get; }
        IEcranQuestionsRepository EcranQuestions { get; }
        IEtudeRepository Etude { get; }
        IHypotheseRepository Hypothese { get; }
        IParametresRepository Parametres { get; }
        IQuestionRepository Question { get; }
        IRegimeRepository Regime { get; }
        IReponseRepository Reponse { get; }
        IResultatHypotheseRepository ResultatHypothese { get; }
        IRubriqueRepository Rubrique { get; }
        ITypeReponseListeRepository TypeReponseListe { get; }
        IUserRepository User { get; }
        IDocumentRepository Document { get; }
        IItemTreeViewGenerationDocumentRepository ItemTreeViewGenerationDocument { get; }
        IItemsUserRepository ItemsUser { get; }
        IChoiceRepository Choice { get; }
        IQuestionChoiceRepository QuestionChoice { get; }
        INotationRepository Notation { get; }
        IFormeJuridiqueRepository FormeJuridique { get; }
        IChoixAffichageUserRepository ChoixAffichageUser { get; }
        IFormeJuridiqueTypeReponseListRepository FormeJuridiqueTypeReponseList { get; }
        ISpecificiteRepository Specificite { get; }
        ISpecificitesParFormeJuridiqueRepository SpecificitesParFormeJuridique { get; }
        IPointOptimumRepository PointOptimum { get; }
        IPointRemarquableRepository PointRemarquable { get; }
        IPointRevenuDisponibleRepository PointRevenuDisponible { get; }
        /// <summary>
        /// Blocking counterpart of CompleteAsync; prefer the async one from asynchronous code, as
        /// both give the same int result.
        /// </summary>
        int Complete();

        Task<int> CompleteAsync();
    }
} 
