/*
 * Repository contract for QuestionChoice entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IQuestionChoiceRepository : IRepository<QuestionChoice>
    {
        BaseWelvovoContext baseWelvovoContext { get; }

    }
}
