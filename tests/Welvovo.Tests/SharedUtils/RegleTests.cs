/*
 * Tests the string conversions and RIS helpers: parsing numbers and dates, finding enum values
 * from RIS labels with their fallbacks, and detecting a statement's kind from marker text.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.Extensions;
using Welvovo.Shared.Utils;
using Welvovo.Shared.Utils.RIS;
using Monnaies = Welvovo.Model.Entity.Monnaies;
using Xunit;

namespace Welvovo.Tests.SharedUtils
{
    public class RegleTests
    {
        [Theory]
        [InlineData("1 235,5", 1235.5)]
        [InlineData("1235.5", 1235.5)]
        [InlineData("RC", 0)]
        public void NumbersParseUnderCurrentFrenchOrInvariantCulture(string texte, double attendu)
        {
            Assert.Equal(attendu, texte.ConvertStringToDouble());
            Assert.Equal((decimal)attendu, texte.ConvertStringToDec());
            // With ToEven rounding, 1235.5 gives 1236; "RC" is not a number and gives 0 for all
            // three conversions.
            Assert.Equal((int)System.Math.Round(attendu, System.MidpointRounding.ToEven), texte.ConvertStringToInt());
        }

        [Fact]
        public void DatesParseUnderCurrentCulture()
        {
            // No month 30 exists, so only a day-first reading of "30/06/2020" can succeed.
            Assert.Equal(new System.DateTime(2020, 6, 30), "30/06/2020".ConvertStringToDate());
        }

        [Theory]
        [InlineData("l'Assurance retraite", RegimesDeRetraite.RG)]
        [InlineData("Indépendants", RegimesDeRetraite.SSICO)]
        [InlineData("MSA", RegimesDeRetraite.MSA)]
        [InlineData("SA_MSA", RegimesDeRetraite.SA_MSA)]
        [InlineData("CIPAV", RegimesDeRetraite.CIPAV)]
        [InlineData("inconnu", RegimesDeRetraite.RG)]
        public void RegimeFoundByRisLabel(string libelle, RegimesDeRetraite attendu)
        {
            // An unknown label falls back to RG.
            Assert.Equal(attendu, EnumHelper.GetValueFromLibelleRIS<RegimesDeRetraite>(libelle));
        }

        [Theory]
        [InlineData("€", Monnaies.EUR)]
        [InlineData("EUR", Monnaies.EUR)]
        [InlineData("FRF", Monnaies.FRF)]
        [InlineData("%", Monnaies.Inconnue)]
        public void CurrencyFoundByRisLabelOrItsAlternative(string libelle, Monnaies attendu)
        {
            // "€" and "EUR" both give EUR, and "%" gives Inconnue.
            Assert.Equal(attendu, EnumHelper.GetValueFromLibelleRIS<Monnaies>(libelle));
        }

        [Theory]
        [InlineData("... DAICRISE01V0240 ...", ETypeFichierRis.Ris2021)]
        [InlineData("... DAICMAREL ...", ETypeFichierRis.EstimationRetraite)]
        [InlineData("... X297A00 ...", ETypeFichierRis.AncienRis)]
        [InlineData("RETRAITE COMPLÉMENTAIRE DES SALARIÉS DU SECTEUR PRIVÉ", ETypeFichierRis.RelevéAgircArrco)]
        [InlineData("Facture", ETypeFichierRis.Inconnu)]
        public void StatementKindTakenFromItsMarkers(string texte, ETypeFichierRis attendu)
        {
            // The file name is not read; the kind comes from the text passed in, and text with no
            // marker gives Inconnu.
            Assert.Equal(attendu, new FichierRIS("texte.txt").GetTypeFichierRis(texte));
        }
    }
}
