/*
 * Declares Notation storage, with one lookup by int user id and int mission.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface INotationRepository : IRepository<Notation>
    {
        BaseWelvovoContext baseWelvovoContext { get;}
        Notation GetNotationByUserAndMission(int userId, int mission);
    }
}
