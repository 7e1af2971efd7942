/*
 * Checks that the summary numbers its entries consecutively. It calls GenererSommaire by
 * reflection, because GetType with true throws if the service is missing, and
 * Activator.CreateInstance with true also accepts a non-public constructor.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.STATUTREM;
using Xunit;

namespace Welvovo.Tests.TortaTix
{
    public class SommaireTests
    {
        // Rapport Statut Rém : le sommaire numérote ses entrées 1, 2, 3... (simulation non complète, sans
        // comparaison : 2 + 6 + 4 = 12 entrées).
        [Fact]
        public void GenererSommaire_NumeroteLesEntreesALaSuite()
        {
            var type = typeof(ClientHelper).Assembly.GetType("TortaTix.Wpf.Services.Implementations.SommaireService", true);
            var sommaire = (string)type.GetMethod("GenererSommaire").Invoke(Activator.CreateInstance(type, true),
                new object[] { new EtudeSrem { EstSimulationComplete = false, EstAvecComparaison = false } });

            // Captures the text between `snumber">` and the next </span>, one match per summary
            // entry.
            var numeros = Regex.Matches(sommaire, "snumber\">([^<]*)</span>").Cast<Match>().Select(m => m.Groups[1].Value);
            Assert.Equal(Enumerable.Range(1, 12).Select(n => n.ToString()), numeros);
        }
    }
}
