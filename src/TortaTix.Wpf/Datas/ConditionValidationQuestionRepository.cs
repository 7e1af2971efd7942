/*
 * Looks up question validation conditions by question code through the generic repository's Find.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class ConditionValidationQuestionRepository:Repository<ConditionValidationQuestion>, IConditionValidationQuestionRepository
    {
        public BaseWelvovoContext basewelvovoContext => Context;

        /// <summary>
        /// Constructeur
        /// </summary>
        public ConditionValidationQuestionRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public ConditionValidationQuestion GetBycode(long codeQuestion)
        {
            // Returns the first condition whose CodeQuestion matches, or null when none matches.
            return Find(condition => condition.CodeQuestion == codeQuestion).FirstOrDefault();
        }
    }
}
