/*
 * Tests that statement text yields career years keyed by year and scheme acronym. The 2022/2023
 * layout is read both as plain text and from a PDF generated on the fly, and both results go
 * through VerifierCarriere. A pre-2021 layout is read through FichierRIS. Text that is not a
 * statement must be reported as invalid and give no years.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Writer;
using Welvovo.Model.Entity;
using Welvovo.Shared.Utils.RIS;
using Monnaies = Welvovo.Model.Entity.Monnaies;
using Xunit;

namespace Welvovo.Tests.SharedUtils
{
    public class RisTests
    {
        // Statement text laid out as the 2022/2023 RIS reads once extracted: per-year quarters and points,
        // then the employer rows with their periods, income and regimes.
        internal static readonly string[] Releve =
        {
            "DAICRISE01V0240 Relevé de carrière",
            "Détail par année",
            "2019 Agirc-Arrco 120,50 pts",
            "L’Assurance retraite 4 trim.",
            "2020 Agirc-Arrco 60,25 pts",
            "L’Assurance retraite 2 trim.",
            "L’Assurance retraite 2 trim.",
            "Détail de votre carrière",
            "Employeur/activité Date début Date fin Revenus* Régime(s)",
            "SOCIETE DUPONT 01/01/2019 31/12/2019 32 000 € L’Assurance retraite, Agirc-Arrco",
            "SOCIETE DUPONT 01/01/2020 30/06/2020 18 000 € L’Assurance retraite, Agirc-Arrco",
            "CHÔMAGE 01/07/2020 31/12/2020 L’Assurance retraite",
            "Mots-clés",
        };

        /// <summary>
        /// Keys are (year, acronym) tuples, compared as sorted "year acronym" strings, so any extra
        /// or missing entry fails the first assertion before a single year is looked at.
        /// </summary>
        static void VerifierCarriere(Dictionary<Tuple<int, string>, AnneeCarriere> carriere)
        {
            Assert.Equal(new[] { "2019 RG", "2020 CHOMAGE", "2020 RG" },
                carriere.Keys.Select(k => k.Item1 + " " + k.Item2).OrderBy(k => k));

            AnneeCarriere rg2019 = carriere[Tuple.Create(2019, "RG")];
            Assert.Equal(4, rg2019.Trimestres);
            // "120,50 pts" is expected as 120.5, so the comma is read as the decimal separator.
            Assert.Equal(120.5, rg2019.PointsAgircArrco);
            // "32 000 €" is expected as 32000, so the space is read as a thousands separator and
            // the euro sign becomes Monnaies.EUR.
            Assert.Equal(32000, rg2019.RevenusAnnuel);
            Assert.Equal(Monnaies.EUR, rg2019.Monnaie);
            Assert.Equal("SOCIETE DUPONT", rg2019.Employeur);

            AnneeCarriere rg2020 = carriere[Tuple.Create(2020, "RG")];
            // The expected 4 matches the two "2 trim." lines listed under 2020 in Releve, so the
            // quarters of one year are summed.
            Assert.Equal(4, rg2020.Trimestres);
            Assert.Equal(60.25, rg2020.PointsAgircArrco);
            Assert.Equal(18000, rg2020.RevenusAnnuel);
            Assert.Equal(new DateTime(2020, 6, 30), rg2020.DateFin);

            AnneeCarriere chomage = carriere[Tuple.Create(2020, "CHOMAGE")];
            Assert.Equal(new DateTime(2020, 7, 1), chomage.DateDebut);
            // The unemployment row has no income column, and its income is expected to be 0.
            Assert.Equal(0, chomage.RevenusAnnuel);
            Assert.True(chomage.PossedePotentiellementTrimestresAssimiles);
        }

        [Fact]
        public void StatementTextGivesCareerYears()
        {
            var ris = new ExtractionRIS("releve.pdf");
            // Joining with "\n" and adding a final "\n" makes every Releve entry, the last one
            // included, a line that ends in a newline.
            var carriere = ris.ExtraireCarriere(string.Join("\n", Releve) + "\n");
            Assert.True(ris.FormatValide);
            VerifierCarriere(carriere);
        }

        [Fact]
        public void StatementPdfGivesCareerYears()
        {
            // A GUID in the name keeps concurrent runs from sharing a file; the finally block
            // removes it.
            string pdf = Path.Combine(Path.GetTempPath(), "ris-" + Guid.NewGuid().ToString("N") + ".pdf");
            try
            {
                var builder = new PdfDocumentBuilder();
                // The test needs this font at this system path: ReadAllBytes throws when it is
                // absent, and the test fails before any parsing happens.
                var font = builder.AddTrueTypeFont(File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"));
                // 595 × 842 points is an A4 page.
                var page = builder.AddPage(595, 842);
                // The 13 lines are written in 9-point text, 14 points apart, from y = 800 down to
                // 800 − 12 × 14 = 632, so all of them stay on the page.
                double y = 800;
                foreach (string ligne in Releve)
                {
                    page.AddText(ligne, 9, new PdfPoint(20, y), font);
                    y -= 14;
                }
                File.WriteAllBytes(pdf, builder.Build());

                var fichier = new FichierRIS(pdf);
                Assert.True(fichier.FormatValide);
                // The generated PDF must be recognised as the 2023 statement type before
                // extraction is tried.
                Assert.Equal(ETypeFichierRis.Ris2023, fichier.GetTypeFichierRis());

                var ris = new ExtractionRIS(pdf);
                // The parameterless overload reads the PDF given to the constructor, and the
                // result must match the text-based test exactly.
                var carriere = ris.ExtraireCarriere();
                Assert.True(ris.FormatValide);
                VerifierCarriere(carriere);
            }
            finally
            {
                // This runs even when an assertion throws; File.Delete does not throw if the file
                // was never written.
                File.Delete(pdf);
            }
        }

        [Fact]
        public void IndependentsSectionWithASicknessRowGivesCareerYears()
        {
            // A pre-2021 statement: the base scheme's section, then the independents' complementary section, read for both
            // SSICO and SSIART, with a sickness row; two spaces read as the statement's column breaks.
            string[] releve =
            {
                "RELEVE DE SITUATION INDIVIDUELLE",
                "RETRAITE DE BASE DES SALARIÉS DU SECTEUR PRIVÉ",
                "2016  01/01  31/12  l'Assurance retraite  SOCIETE DUPONT  5 000  €  3",
                "Total trimestres régime général",
                "*****",
                "RETRAITE COMPLÉMENTAIRE DES INDÉPENDANTS",
                "2017  01/01  31/12  Commerçant  150,00",
                "2018  01/03  30/04  Maladie  12,00",
                "TOTAL",
                "*****",
            };
            var carriere = new FichierRIS("releve.txt").ExtraireCarriere(string.Join("\n", releve) + "\n");
            // The single "Commerçant" row for 2017 yields two keys, so three data rows give four
            // entries.
            Assert.Equal(new[] { "2016 RG", "2017 SSIART", "2017 SSICO", "2018 MALADIE" },
                carriere.Keys.Select(k => k.Item1 + " " + k.Item2).OrderBy(k => k));
        }

        [Fact]
        public void TextThatIsNoStatementIsNotValid()
        {
            var ris = new ExtractionRIS("facture.pdf");
            // Text with no statement markers must give an empty dictionary and FormatValide false,
            // not an exception.
            var carriere = ris.ExtraireCarriere("Facture n° 12\nTotal 120,00 €\n");
            Assert.False(ris.FormatValide);
            Assert.Empty(carriere);
        }
    }
}
