/*
 * Repository contract for Question entities that adds a lookup of a single question by its long
 * code.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IQuestionRepository : IRepository<Question>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        Question GetQuestion(long codeQuestion);
    }
}
