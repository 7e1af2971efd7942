/*
 * Declares the repository of question validation conditions, looked up by a long question code.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IConditionValidationQuestionRepository : IRepository<ConditionValidationQuestion>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        ConditionValidationQuestion GetBycode(long codeQuestion);

    }
}
