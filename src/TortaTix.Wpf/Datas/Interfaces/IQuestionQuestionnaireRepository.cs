/*
 * Repository contract for QuestionQuestionnaire entities that adds a lookup of every link row for
 * one questionnaire id, returned as a List.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IQuestionQuestionnaireRepository : IRepository<QuestionQuestionnaire>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        List<QuestionQuestionnaire> GetQuestionQuestionnairesByIdQuestionnaire(int idQuestionnaire);
    }
}
