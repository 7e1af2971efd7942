using System.Collections.Generic;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using Xunit;

namespace Welvovo.Tests.TortaTix
{
    public class TrimestresTests
    {
        // Tableau de carrière : les trimestres d'une année passée viennent du revenu divisé par le seuil de l'année, au plus 4.
        [Fact]
        public void CalculerTrimestres_RevenuSurSeuilPlafonneAQuatre()
        {
            var seuils = new Dictionary<int, double> { { 2020, 1522.5 } };
            var annee = new AnneeCarriere { Annee = 2020 };

            Assert.Equal(3, annee.CalculerTrimestres(4800, seuils));
            Assert.Equal(4, annee.CalculerTrimestres(9000, seuils));
            Assert.Equal(0, annee.CalculerTrimestres(9000, new Dictionary<int, double>()));
        }
    }
}
