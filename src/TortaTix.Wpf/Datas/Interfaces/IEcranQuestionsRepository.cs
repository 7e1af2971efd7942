/*
 * Declares the question-screen repository, exposing only the context beyond IRepository.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IEcranQuestionsRepository : IRepository<EcranQuestions>
    {
        BaseWelvovoContext basewelvovoContext { get; }

    }
}
