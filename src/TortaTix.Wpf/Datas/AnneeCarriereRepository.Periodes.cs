using System.Linq;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas
{
    public partial class AnneeCarriereRepository
    {
        // Charge dans le contexte les années de carrière passées des études, pour l'hypothèse et la plage [anneeMin, anneeMax[ :
        // les études lues ensuite par ce contexte les reçoivent dans AnneeCarrieres.
        private void GetAnneeCarrieresPassees(ref IQueryable<Etude> etudes, long? idHypothese, int anneeMin, int anneeMax)
        {
            ChargerAnneeCarrieres(etudes, idHypothese, anneeMin, anneeMax);
        }

        private void GetAnneeCarrieresFutures(ref IQueryable<Etude> etudes, long? idHypothese, int anneeMin, int anneeMax)
        {
            ChargerAnneeCarrieres(etudes, idHypothese, anneeMin, anneeMax);
        }

        private void ChargerAnneeCarrieres(IQueryable<Etude> etudes, long? idHypothese, int anneeMin, int anneeMax)
        {
            var idsEtudes = etudes.Select(e => e.Id).ToList();
            Context.AnneeCarriere
                .Where(ac => idsEtudes.Contains(ac.IdEtude) && ac.IdHypothese == idHypothese && ac.Annee >= anneeMin && ac.Annee < anneeMax)
                .Include(ac => ac.IdRegimeNavigation)
                .Load();
        }
    }
}
