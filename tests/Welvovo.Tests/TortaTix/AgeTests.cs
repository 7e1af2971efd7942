using System;
using TortaTix.Wpf.Helpers;
using Xunit;

namespace Welvovo.Tests.TortaTix
{
    public class AgeTests
    {
        // Synthèse, rachat de trimestres (refusé au-delà de 66 ans) : un client né il y a 64 ans dont
        // l'anniversaire tombe plus tard dans le mois en cours a encore 63 ans.
        [Fact]
        public void GetAge_AnniversairePlusTardDansLeMois_PasEncoreUnAnDePlus()
        {
            var naissance = DateTime.Today.AddDays(1).AddYears(-64);

            Assert.Equal(63, ClientHelper.GetAge(naissance));
            Assert.Equal(64, ClientHelper.GetAge(DateTime.Today.AddYears(-64)));
        }
    }
}
