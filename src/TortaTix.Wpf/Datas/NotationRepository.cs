/*
 * Finds the rating a user gave for one mission and loads that rating's user along with it, through
 * the context shared by the base repository.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Linq;

namespace TortaTix.Wpf.Datas {
    public class NotationRepository : Repository<Notation>, INotationRepository {
        public NotationRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext baseWelvovoContext => Context;


        // Getters
        public Notation GetNotationByUserAndMission(int userId, int mission) {
            // Both filters must match. The result is null when none does, and only the first
            // match, in no set order, when several share a user and mission.
            return Context.Notation.Include(obj => obj.IdUserNavigation).Where(obj => obj.IdUser == userId).Where(obj => obj.Mission == mission).FirstOrDefault();
        }
    }
}
