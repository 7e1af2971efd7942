using System.Collections.ObjectModel;
using System.Linq;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using Xunit;

namespace Welvovo.Tests.TortaTix
{
    public class GroupeRegimesTests
    {
        // Tableau de carrière : une année de maladie sans régime de base la même année se rattache au régime de base
        // de l'année d'avant ; une ligne de complémentaire (ARRCO-AGIRC) la même année n'est pas un régime de base.
        [Fact]
        public void AutreSituation_SeRattacheAuRegimeDeBasePrecedent_MalgreUneComplementaireLaMemeAnnee()
        {
            AnneeCarriere Ligne(int annee, long idRegime, string acronyme, EGroupeRegimes groupe) =>
                new AnneeCarriere { Annee = annee, IdRegime = idRegime, Regime = new Regime { Id = idRegime, Acronyme = acronyme, IdGroupeRegimes = groupe } };
            var maladie = Ligne(2001, 7, "MALADIE", EGroupeRegimes.Divers);
            var carriere = new ObservableCollection<AnneeCarriere>
            {
                Ligne(2000, 1, "RG", EGroupeRegimes.Securite_Sociale),
                Ligne(2001, 20, "ARRCO_AGIRC", EGroupeRegimes.ARRCO_AGIRC),
                maladie
            };

            TableauCarriereHelper.RattacherAnneeCarrieresAutresSituationsAUnRegime(carriere, ac => true).ToList();

            Assert.Equal(1, maladie.IdRegimeRattachementAutreSituation);
        }
    }
}
