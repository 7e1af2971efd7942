/*
 * Declares the question-category repository, whose one extra member attaches categories to a
 * screen query passed by reference.
 */
using System.Linq;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
     public  interface ICategorieQuestionRepository : IRepository<CategorieQuestion>
     {
        BaseWelvovoContext basewelvovoContext { get; }
        void IncludeCategorieForEcranQuestions(ref IQueryable<EcranQuestions> ecrans);
    }
}
