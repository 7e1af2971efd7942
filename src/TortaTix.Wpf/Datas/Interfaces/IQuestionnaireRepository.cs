/*
 * Repository contract for Questionnaire entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IQuestionnaireRepository : IRepository<Questionnaire>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
