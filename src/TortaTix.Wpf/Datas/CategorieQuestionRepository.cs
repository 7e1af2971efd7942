/*
 * Repository for question categories over BaseWelvovoContext. Besides the base operations, it
 * can extend an EcranQuestions query from the caller so that each screen's CodeCategorieNavigation
 * is loaded with it.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class CategorieQuestionRepository : Repository<CategorieQuestion>, ICategorieQuestionRepository
    {
        public CategorieQuestionRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        /// <summary>
        /// The caller's query is replaced by ref, and the include only takes effect when the caller
        /// enumerates it.
        /// </summary>
        public void IncludeCategorieForEcranQuestions(ref IQueryable<EcranQuestions> ecrans)
        {
            ecrans = ecrans.Include(obj => obj.CodeCategorieNavigation);
        }
    }
}
