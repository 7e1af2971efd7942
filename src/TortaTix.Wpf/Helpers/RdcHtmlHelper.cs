/*
 * Builds HTML fragments for a retirement report from lists of AnneeCarriere career years, all as
 * strings appended to StringBuilder instances. GetRdcHtml renders a generic statement table from
 * member-selector expressions and paginates it. GetName turns each expression into a column label,
 * and those labels in turn pick column width, value formatting and income conversion. The PASS
 * table and the points-to-check section pick page one or page two from row or error counts, and
 * emit the NoeudASupprimer marker for a second page that has nothing to show. GetRdcAnomalieHtml
 * lists non-PASS anomalies and interleaves rows for missing years.
 */
namespace TortaTix.Wpf.Helpers
{
    using Welvovo.Model.Entity;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Reflection;
    using System.Text;
    using TortaTix.Wpf.ViewModels;
    using TortaTix.Wpf.Converters;

    /// <summary>
    /// Stateless except for reads of ViewModelLocator.GenerationDocumentVM.IsNumPageChecked,
    /// App.AppCulture and the global logging and telemetry helpers.
    /// </summary>
    public static class RdcHtmlHelper
    {
        /// <summary>
        /// Marker text returned in place of page-two content when the content already fits on page
        /// one; the text is the constant's own name.
        /// </summary>
        public const string NoeudASupprimer = "NoeudASupprimer";

        /// <summary>
        /// Rounds both income fields to two decimals, drops null entries, then gives every year its
        /// own fresh Errors list; the returned objects are the same instances as the input, so the
        /// rounding also changes the caller's items.
        /// </summary>
        public static List<AnneeCarriere> GetRdcModifiePourZoomRIS(List<AnneeCarriere> lstAC)
        {
            return GetRdcWithErrorModifiee(GetRdcRevenusArrondis(lstAC));
        }

        /// <summary>
        /// Keeps, in input order, only the years whose Errors hold at least one message containing
        /// "PASS".
        /// </summary>
        private static List<AnneeCarriere> GetRdcRevenuEgalPASS(List<AnneeCarriere> lstAC)
        {
            List<AnneeCarriere> lstTemp = new List<AnneeCarriere>();
            foreach (AnneeCarriere ac in lstAC)
            {
                // For a string, default is null, so this test asks whether any matching message
                // was found.
                string error = ac.Errors.FirstOrDefault(err => err.Contains("PASS"));
                if (error != default)
                {
                    lstTemp.Add(ac);
                }
            }
            return lstTemp;
        }

        /// <summary>
        /// Renders the PASS-capped income table; the same call is made for page 1 and page 2, and
        /// the error count decides which of the two gets the table.
        /// </summary>
        public static string GetRdcRevenuEgalPASSHtml(List<AnneeCarriere> lstAC, int page, string logo)
        {
            StringBuilder sb = new StringBuilder();
            List<AnneeCarriere> lstTemp = GetRdcRevenuEgalPASS(lstAC);
            // Counts every error of every year, PASS messages included, not just the filtered
            // years.
            var totalErreur = lstAC.SelectMany(ac => ac.Errors).Count();
            // Example: 10 errors in total gives 3, so the table goes inline on page 1; 15 errors
            // gives -2, so it moves to a full page 2 with its own logo and titles.
            int ligneRestanteA13 = 13 - totalErreur;
            // Page 1 gets only the heading, text and table; the caller's page supplies logo and
            // page number.
            if (lstTemp.Any() && ligneRestanteA13 >= 0 && page == 1)
            {
                CreationPage1(sb, lstTemp);
            }
            // With a negative remainder but no PASS year, page 2 returns an empty string rather
            // than the marker.
            if (lstTemp.Any() && ligneRestanteA13 < 0 && page == 2)
            {
                sb.Append($@"<div class=""logo_position d-absolute"">{logo}</div>
                                <p class=""rappel-titre futura-light"">ZOOM RIS</p>
                                 <h1 class=""h1-titre futura-medium"">Analyse des anomalies</h1>
                                    <div class=""separator"" style=""margin-bottom : 40px""></div>");
                sb.Append(@"<h2 class=""h2-anomalies"" style=""margin-bottom:30px;margin-top:0px;"">Revenus égaux au PASS</h2>
                                <p class=""p-tooltip futura-light"">
                                    Les revenus figurant dans le RIS sont écrêtés au plafond annuel de la sécurité sociale.
                                    Si vous souhaitez contrôler l’import des points de retraite complémentaire,
                                    il convient d’opérer cette vérification sur le revenu cotisé réel c’est-à-dire non plafonné.
                                </p>");
                sb.Append(@"<table class=""table trimestres-table"">
                                <thead class=""table"">
                                    <tr>
                                        <th scope=""col"">Année</th>
                                        <th scope=""col"">Régime</th>
                                        <th scope=""col"">Revenu annuel</th>
                                        <th scope=""col"">Trimestres</th>
                                    </tr>
                                </thead>
                                <tbody>");
                foreach (AnneeCarriere item in lstTemp)
                {
                    sb.Append($"<tr><th scope=\"row\">{item.Annee}</th><td>{item.Regime.Nom}</td><td>{item.RevenusAnnuel}" + (item.Annee < 2002 ? " F</td>" : " €</td>") + $"<td>{item.Trimestres}</td></tr>");
                }
                sb.Append($"</tbody>");
                sb.Append($"</table>");
                sb.Append("<p class=\"numero-page futura-light d-absolute\"></p>");
            }
            // The table already fits on page 1, so page 2 gets the marker; this happens even when
            // no PASS year exists.
            if (ligneRestanteA13 >= 0 && page == 2)
            {
                sb.Append(NoeudASupprimer);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Same page-choice scheme as the PASS table, driven by the number of career years instead
        /// of the error count.
        /// </summary>
        public static string GetPointsAttentionHtml(List<AnneeCarriere> carriereModifieePourZoomRISStopRIS, int page, string logo)
        {
            StringBuilder sbPoints = new StringBuilder();
            // Example: 20 years puts the section inline on page 1, and page 2 then gets the
            // marker; 30 years leaves page 1 empty and builds a full page 2.
            if (carriereModifieePourZoomRISStopRIS.Count < 28 && page == 1)
            {
                AjoutParagraphePointsAttention(sbPoints);
            }
            // Standalone page: logo, title block, the shared paragraph, then an empty page-number
            // holder.
            if (carriereModifieePourZoomRISStopRIS.Count >= 28 && page == 2)
            {
                sbPoints.Append($"<div class=\"logo d-absolute logo_position\">{logo}</div>");
                sbPoints.Append($"<p class=\"rappel-titre futura-light\">ZOOM CARRIÈRE</p>\n");
                sbPoints.Append($"<h1 class=\"h1-titre futura-medium\">Analyse du RIS</h1>\n");
                sbPoints.Append($"<div class=\"separator\"></div>\n");
                AjoutParagraphePointsAttention(sbPoints);
                sbPoints.Append($"<p class=\"numero-page futura-light d-absolute\"></p>\n");
            }
            // Page 2 carries the marker whenever page 1 already holds the section.
            if (carriereModifieePourZoomRISStopRIS.Count < 28 && page == 2)
            {
                sbPoints.Append(NoeudASupprimer);
            }

            return sbPoints.ToString();
        }

        /// <summary>
        /// Fixed text: a heading, one lead sentence and five list items, identical wherever it is
        /// placed.
        /// </summary>
        private static void AjoutParagraphePointsAttention(StringBuilder sbPoints)
        {
            sbPoints.Append($"<section class=\"p-tooltip futura-light\">\n");
            sbPoints.Append($"<h2 class=\"h2-anomalies\" style=\"margin-bottom:10px;\">Points d'attention</h2>\n");
            sbPoints.Append($"<p class=\"futura-light\" style=\"font-size:12px;margin-left:40px;\">\n");
            sbPoints.Append($"Vous devez vous montrer particulièrement vigilant dans les cas suivants :</p>\n");
            sbPoints.Append($"<ul style=\"margin-bottom:10px; margin-left:20px;\">\n");
            sbPoints.Append($"<li class=\"futura-light\" style=\"margin-left:6px;font-size:12px;\">Multi-employeurs sur une même période</li>\n");
            sbPoints.Append($"<li class=\"futura - light\" style=\"margin-left:6px; font-size:12px;\">Les périodes de maladie/maternité</li>\n");
            sbPoints.Append($"<li class=\"futura - light\" style=\"margin-left:6px; font-size:12px;\">Les périodes de chômage</li>\n");
            sbPoints.Append($"<li class=\"futura - light\" style=\"margin-left:6px; font-size:12px;\">Les périodes de travail à l'étranger</li>\n");
            sbPoints.Append($"<li class=\"futura - light\" style=\"margin-left:6px; font-size:12px;\">Les périodes de service national</li>\n");
            sbPoints.Append($"</ul>\n");
            sbPoints.Append($"</section>\n");
        }

        /// <summary>
        /// Page-1 variant of the PASS table: no logo, no title block and no page-number holder,
        /// unlike the page-2 branch of GetRdcRevenuEgalPASSHtml.
        /// </summary>
        private static void CreationPage1(StringBuilder sb, List<AnneeCarriere> lstTemp)
        {
            sb.Append(@"<h2 class=""h2-anomalies"" style=""margin-bottom:30px;"">Revenus égaux au PASS</h2>
                                <p class=""p-tooltip futura-light"">
                                    Les revenus figurant dans le RIS sont écrêtés au plafond annuel de la sécurité sociale.
                                    Si vous souhaitez contrôler l’import des points de retraite complémentaire,
                                    il convient d’opérer cette vérification sur le revenu cotisé réel c’est-à-dire non plafonné.
                                </p>");
            sb.Append(@"<table class=""table trimestres-table"">
                                <thead class=""table"">
                                    <tr>
                                        <th scope=""col"">Année</th>
                                        <th scope=""col"">Régime</th>
                                        <th scope=""col"">Revenu annuel</th>
                                        <th scope=""col"">Trimestres</th>
                                    </tr>
                                </thead>
                                <tbody>");
            foreach (AnneeCarriere item in lstTemp)
            {
                sb.Append($"<tr><th scope=\"row\">{item.Annee}</th><td>{item.Regime.Nom}</td><td>{item.RevenusAnnuel}" + (item.Annee < 2002 ? " F</td>" : " €</td>") + $"<td>{item.Trimestres}</td></tr>");
            }
            sb.Append($"</tbody>");
            sb.Append($"</table>");
        }

        /// <summary>
        /// Same items and order as the input; only the Errors reference is replaced.
        /// </summary>
        private static List<AnneeCarriere> GetRdcWithErrorModifiee(List<AnneeCarriere> listWithSalaireArrondis)
        {
            List<AnneeCarriere> lstAC = new List<AnneeCarriere>();
            foreach (var ac in listWithSalaireArrondis)
            {
                List<string> lstErrors = new List<string>();
                foreach (var err in ac.Errors)
                {
                    lstErrors.Add(err);
                }
                // Each year now owns a new List holding the same messages, so adding or removing
                // messages on the result leaves the previous collection object untouched.
                ac.Errors = lstErrors;
                lstAC.Add(ac);
            }

            return lstAC;
        }

        /// <summary>
        /// Null or empty input returns an empty list; null items are skipped. Any exception is
        /// logged and then rethrown unchanged.
        /// </summary>
        private static List<AnneeCarriere> GetRdcRevenusArrondis(List<AnneeCarriere> lstAC)
        {
            try
            {
                List<AnneeCarriere> listAnneeCariere = new List<AnneeCarriere>();
                if (lstAC != null && lstAC.Count > 0)
                {
                    foreach (AnneeCarriere ac in lstAC)
                    {
                        if (ac != null)
                        {
                            // A null income becomes 0 before rounding, so after this step both
                            // fields always hold a value, e.g. 31234.567 becomes 31234.57.
                            ac.RevenuRevalorise = Math.Round(ac.RevenuRevalorise.GetValueOrDefault(), 2);
                            ac.RevenusAnnuel = Math.Round(ac.RevenusAnnuel.GetValueOrDefault(), 2);
                            listAnneeCariere.Add(ac);
                        }
                    }
                }

                return listAnneeCariere;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                throw;
            }
        }

        /// <summary>
        /// Builds only the table rows (tr elements), with no table or header around them; each row
        /// has five cells: year, regime, income, quarters and messages.
        /// </summary>
        public static string GetRdcAnomalieHtml(List<AnneeCarriere> listAC)
        {
            StringBuilder sb = new StringBuilder();
            // A year qualifies if any message lacks "PASS"; years whose only messages are PASS
            // ones are left to the PASS table.
            List<AnneeCarriere> lstTemp = listAC.Where(ac => ac.Errors.Any(error => !error.Contains("PASS"))).ToList();

            // The last qualifying year is the pivot for where missing-year rows are placed; with
            // no qualifying year the loop never runs and an empty string is returned.
            var derniereAnneeCarriereDeLaListe = lstTemp.LastOrDefault();
            foreach (AnneeCarriere ac in lstTemp)
            {
                // The "Annee" entry of ExternalErrors holds the missing-year messages attached to
                // this year.
                var anneeManquanteErreurs = ac.ExternalErrors["Annee"].ToList();
                StringBuilder sbTemp = new StringBuilder();
                if (anneeManquanteErreurs.Any())
                {
                    // Rows for missing years go either straight into sb, ahead of this year's own
                    // row, or into sbTemp, to follow it.
                    AjouterErreurs(sb, derniereAnneeCarriereDeLaListe, ac, anneeManquanteErreurs, sbTemp);
                }
                // Messages with "manquante" or "PASS" are left out here, because missing years get
                // their own rows above.
                var anneeErreurs = TortaTix.Wpf.Helpers.RdcHtmlHelper.GetErrorsWithoutPASSAndAnneeManquante(ac);
                if (!string.IsNullOrEmpty(anneeErreurs))
                {
                    sb.Append($"<tr><th scope=\"row\">{ac.Annee.ToString()}</th><td>{ac.Regime.Nom}</td><td>{ac.RevenusAnnuel.ToString() + (ac.Annee < 2002 ? " F</td>" : " €</td>")}<td>{ac.Trimestres.ToString()}</td><td>{anneeErreurs}</td></tr>");
                }
                // Appended after the year's own row, so missing years later than the pivot appear
                // after it.
                if (!string.IsNullOrEmpty(sbTemp.ToString()))
                {
                    sb.Append(sbTemp.ToString());
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Emits one "Année manquante" row per message, with the year parsed from the message text
        /// and the other cells blank.
        /// </summary>
        private static void AjouterErreurs(StringBuilder sb, AnneeCarriere derniereAnneeCarriereDeLaListe, AnneeCarriere ac, List<string> anneeManquanteErreurs, StringBuilder sbTemp)
        {
            foreach (var anneeError in anneeManquanteErreurs)
            {
                double anneeManquante = TortaTix.Wpf.Helpers.RdcHtmlHelper.GetAnneeInExternalErrorAnnee(anneeError);
                // Example with pivot 2015: while at 2012, every missing year goes before the 2012
                // row; while at 2015, missing 2010 goes before the 2015 row and missing 2016 is
                // buffered to follow it.
                if (ac.Annee < derniereAnneeCarriereDeLaListe.Annee || anneeManquante < derniereAnneeCarriereDeLaListe.Annee)
                {
                    sb.Append($"<tr><th scope=\"row\">{anneeManquante.ToString()}</th><td></td><td></td><td></td><td><p style =\"text-align:left;\">Année manquante<p></td></tr>");
                }
                else
                {
                    // Reached only for the pivot year itself with a missing year at or after it.
                    sbTemp.Append($"<tr><th scope=\"row\">{anneeManquante.ToString()}</th><td></td><td></td><td></td><td><p style =\"text-align:left;\">Année manquante<p></td></tr>");
                }
            }
        }

        /// <summary>
        /// Collects every digit character of the message in order and returns them as a number only
        /// if there are exactly four; otherwise returns 0.
        /// </summary>
        public static double GetAnneeInExternalErrorAnnee(string erreur)
        {
            StringBuilder result = new StringBuilder();
            int temp = 0;
            // Example: "2005 manquante" yields "2005", so 2005; "2005 (3 trimestres)" yields
            // "20053", five digits, so 0.
            foreach (char c in erreur.ToList())
            {
                if (int.TryParse(c.ToString(), out temp))
                {
                    result.Append(c.ToString());
                }
            }
            // A four-digit check only: digits spread across the text, such as "20 05", still join
            // into 2005.
            if (!string.IsNullOrEmpty(result.ToString()) && result.Length == 4)
            {
                return Convert.ToDouble(result.ToString());
            }
            return 0;
        }

        /// <summary>
        /// Wraps each remaining message in a left-aligned paragraph; an empty result tells the
        /// caller to skip the year's row.
        /// </summary>
        private static string GetErrorsWithoutPASSAndAnneeManquante(AnneeCarriere ac)
        {
            StringBuilder sb = new StringBuilder();
            foreach (string errors in ac.Errors)
            {
                // Plain substring tests, case-sensitive, on the French message text.
                if (!errors.Contains("manquante") && !errors.Contains("PASS"))
                {
                    sb.Append($"<p style=\"text-align:left;\">{errors}</p>");
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Renders list as paginated tables with one column per expression, in the order given.
        /// Items must be AnneeCarriere instances, because GenererLigne casts each one for
        /// highlighting. Exceptions are tracked, logged and rethrown.
        /// </summary>
        public static string GetRdcHtml<T>(Hypothese hypothese, string logo, IEnumerable<T> list, params Expression<Func<T, object>>[] fxns)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                sb.Append($"\n<section class=\"page scaled\">\n");
                sb.Append($"<input id =\"anPageName\" name = \"page\" value = \"rapport-retraite-le-s-releve-s-de-carriere\" type = \"hidden\">\n");
                sb.Append($"<div class=\"container-center-horizontal\">\n");
                sb.Append($"<div class=\"rapport-retraite-le-s-releve-s-de-carriere screen\">\n");
                sb.Append($"<div class=\"rapport-stratgie-retraite futurapt-book-normal-teal-blue-9px\">RAPPORT STRATÉGIE RETRAITE</div>\n" +
                    $"<div class=\"les-relevs-de-carrire futurapt-medium-ebony-clay-12px\">LE(S) RELEVÉ(S) DE CARRIÈRE</div>\n" +
                    $"<section class=\"content_releve_de_carriere\">\n");
                sb.Append("<TABLE class=\"releveDeCarriere\">\n");
                sb.Append("<TR>\n");
                // The header text comes from GetName, so a Description attribute on the member
                // renames the column.
                foreach (Expression<Func<T, object>> e in fxns)
                {
                    // Example: PointsArrco is labelled "Arrco, CNAVPL" and PointsAgircArrco
                    // "Agirc-Arrco", so both get the wider points-column class.
                    if (GetName(e).Contains("RCI") || GetName(e).Contains("CNAVPL") || GetName(e).Contains("Points") || GetName(e).Contains("Agirc") || GetName(e).Contains("Ircantec"))
                    {
                        sb.Append("<th class=\"largeurcolonnerdc\">");
                    }
                    else
                    {
                        sb.Append("<th>");
                    }
                    sb.Append(GetName(e));
                    sb.Append("</th>");
                }
                sb.Append("</TR> <!-- HEADER -->\n");
                int nbLignes = 0;
                // Rows are written in the enumeration order of list; no sorting is done here.
                foreach (T item in list)
                {
                    // Reset for each row; GenererLigne sets its own copy when it reaches the year
                    // column.
                    int anneeEnCours = 0;
                    sb.Append("<TR>\n");
                    GenererLigne(fxns, sb, item, anneeEnCours);
                    sb.Append("</TR>\n");
                    nbLignes++;
                    // Called after the row is counted, so the break falls after rows 20, 40 and so
                    // on.
                    DiviserEnPage(logo, fxns, sb, nbLignes);
                }
                sb.Append("</TABLE>");
                sb.Append($"</section>\n");
                // Page-number holder shown only when the generation view model's checkbox is set;
                // DiviserEnPage reads the same flag so every page matches.
                if (ViewModelLocator.GenerationDocumentVM.IsNumPageChecked)
                {
                    sb.Append($"<div class=\"number-40\"><div class=\"page-number\"></div></div>\n");
                }
                sb.Append($"<div class=\"groupe-de-masques-1\">\n" +
                    $"<div class=\"logo-welvovo-monogramme\">\n" +
                    $"<div class=\"header_logo\">\n" +
                    $"<div class=\"logo\">{logo}</div>\n" +
                    $"</div>\n" +
                    $"</div>\n" +
                    $"</div>\n" +
                    $"<div class=\"groupe-137\">\n" +
                    $"</div>\n" +
                    $"</div>\n" +
                    $"</div>\n" +
                    $"</section>\n");

                return sb.ToString();
            }
            catch (Exception ex)
            {
                // Tracked as non-fatal first, then logged; the throw keeps the original stack
                // trace.
                App.InsightHelper.TrackNonFatalExceptions(ex);
                LogHelper.MessageError(ex);
                throw;
            }
        }

        /// <summary>
        /// On every twentieth row, closes the current table and page with the footer and logo, then
        /// opens a new page with the same title block and a repeated header row built from the same
        /// expressions.
        /// </summary>
        private static void DiviserEnPage<T>(string logo, Expression<Func<T, object>>[] fxns, StringBuilder sb, int nbLignes)
        {
            // Example: with 45 rows, breaks happen after rows 20 and 40, giving three pages of 20,
            // 20 and 5 rows.
            if (nbLignes % 20 == 0)
            {
                sb.Append("</TABLE>\n");
                sb.Append($"</section>\n");
                if (ViewModelLocator.GenerationDocumentVM.IsNumPageChecked)
                {
                    sb.Append($"<div class=\"number-40\"><div class=\"page-number\"></div></div>\n");
                }
                sb.Append($"<div class=\"groupe-de-masques-1\">\n" +
                            $"<div class=\"logo-welvovo-monogramme\">\n" +
                            $"<div class=\"header_logo\">\n" +
                            $"<div class=\"logo\">{logo}</div>\n" +
                            $"</div>\n" +
                            $"</div>\n" +
                            $"</div>\n" +
                            $"<div class=\"groupe-137\">\n" +
                            $"</div>\n" +
                            $"</div>\n" +
                            $"</div>\n" +
                            $"</section>\n");
                sb.Append($"\n<section class=\"page scaled\">\n");
                sb.Append($"<input id =\"anPageName\" name = \"page\" value = \"rapport-retraite-le-s-releve-s-de-carriere\" type = \"hidden\">\n");
                sb.Append($"<div class=\"container-center-horizontal\">\n");
                sb.Append($"<div class=\"rapport-retraite-le-s-releve-s-de-carriere screen\">\n");
                sb.Append($"<div class=\"rapport-stratgie-retraite futurapt-book-normal-teal-blue-9px\">RAPPORT STRATÉGIE RETRAITE</div>\n" +
                    $"<div class=\"les-relevs-de-carrire futurapt-medium-ebony-clay-12px\">LE(S) RELEVÉ(S) DE CARRIÈRE</div>\n" +
                    $"<section class=\"content_releve_de_carriere\">\n<TABLE class=\"releveDeCarriere\">\n");
                sb.Append("<TR>\n");
                foreach (Expression<Func<T, object>> e in fxns)
                {
                    if (GetName(e).Contains("RCI") || GetName(e).Contains("CNAVPL") || GetName(e).Contains("Points") || GetName(e).Contains("Agirc") || GetName(e).Contains("Ircantec"))
                    {
                        sb.Append("<th class=\"largeurcolonnerdc\">");
                    }
                    else
                    {
                        sb.Append("<th>");
                    }
                    sb.Append(GetName(e));
                    sb.Append("</th>");
                }
                sb.Append("</TR> <!-- HEADER -->\n");
            }
        }

        /// <summary>
        /// Writes one cell per expression; anneeEnCours is a by-value copy, updated only when the
        /// "Année" column is reached, so columns placed before the year column are formatted and
        /// highlighted with year 0.
        /// </summary>
        private static void GenererLigne<T>(Expression<Func<T, object>>[] fxns, StringBuilder sb, T item, int anneeEnCours)
        {
            foreach (Expression<Func<T, object>> e in fxns)
            {
                // Each expression is compiled again for every cell, then run on the item.
                object value = e.Compile().Invoke(item);
                // The match is on the lower-cased label, so the year column must be labelled
                // "Année", by the Annee property or a Description.
                if (GetName(e).ToLower() == "année")
                {
                    anneeEnCours = Convert.ToInt32(value);
                }
                string valueStr = string.Empty;
                valueStr = FormatValueEnFontionDuType(anneeEnCours, e, value, valueStr);
                // For items that are not AnneeCarriere the result is null and the next line throws.
                var anneeCariere = item as AnneeCarriere;
                // Highlights cells of a year flagged Est25MeilleureAnneeLura only for base-regime
                // years, and only once the year column has been read.
                if (anneeCariere.Annee == anneeEnCours && anneeCariere.Est25MeilleureAnneeLura && anneeCariere.Regime.IdGroupeRegimes == EGroupeRegimes.Regime_de_Base)
                {
                    sb.Append($"<TD style=\"background:#9EDFDC; font-weight:600\">");
                }
                else
                {
                    sb.Append($"<TD>");
                }

                sb.Append(valueStr);
                sb.Append("</TD>");
            }
        }

        /// <summary>
        /// Null gives an empty string; the year column prints the raw value; any column whose label
        /// contains "revenu" is run through the currency converter with the current year.
        /// </summary>
        private static string FormatValueEnFontionDuType<T>(int anneeEnCours, Expression<Func<T, object>> e, object value, string valueStr)
        {
            // The year is kept unformatted so it never gets thousands separators.
            if (value != null && GetName(e).ToLower() != "année")
            {
                valueStr = GetValueFormatByType(value, e);
                // "Revenu annuel" and "Revenu revalorisé" both match; the converter is told which
                // one through the "revalorisé" flag.
                if (!string.IsNullOrEmpty(valueStr) && GetName(e).ToLower().Contains("revenu"))
                {
                    bool isRevenuRevalorise = GetName(e).ToLower().Contains("revalorisé");
                    valueStr = GetMontantFromRevenus(anneeEnCours, valueStr, isRevenuRevalorise);
                }
            }
            else if (value != null)
            {
                // Reached only for the year column with a value.
                valueStr = value.ToString();
            }

            return valueStr;
        }

        /// <summary>
        /// Parses the formatted text back into a double and passes the amount and year to
        /// RevenuAnnuelToStringCurrencyConverter; a null result becomes an empty string.
        /// </summary>
        private static string GetMontantFromRevenus(int annee, string valueStr, bool isRevenuRevalorise)
        {
            var convertMontant = new RevenuAnnuelToStringCurrencyConverter();
            // The values array order is amount then year; the revalorised flag goes in the
            // parameter slot, with App.AppCulture as the culture.
            var montant = convertMontant.Convert(new object[] { TortaTix.Wpf.Helpers.ConversionHelper.ConvertStringToDouble(valueStr), annee }, null, isRevenuRevalorise, App.AppCulture);
            if (montant != null)
            {
                return montant.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Formats by the member's declared type; when no type is found, for instance for
        /// reference-type members, the value's own ToString is used.
        /// </summary>
        private static string GetValueFormatByType<T>(object value, Expression<Func<T, object>> expr)
        {
            // The type comes from the expression, not from the runtime value.
            Type myType = GetTypeOfItem(expr);
            string valueStr = value.ToString();
            if (myType != null)
            {
                // Matched on the lower-cased Type.Name, for example "boolean", "int32", "int64" or
                // "double".
                switch ((Nullable.GetUnderlyingType(myType) ?? myType).Name.ToLower())
                {
                    case "bool":
                    case "bool?":
                    case "boolean":
                        // Booleans become the yes/no text of BooleenHelper.
                        valueStr = BooleenHelper.GetBooleenOuiNon(value.ToString());
                        break;
                    case "int":
                    case "int?":
                    case "int32":
                        int val = ConversionHelper.ConvertStringToInt(value.ToString());
                        // N0 prints no decimals and groups thousands with the current culture's
                        // separator.
                        valueStr = val.ToString("N0");
                        break;
                    case "long":
                    case "int64":
                    case "long?":
                        long longValue = ConversionHelper.ConvertStringToLong(value.ToString());
                        valueStr = longValue.ToString("N0");
                        break;
                    case "double?":
                    case "double":
                        // The double goes through ConvertStringToDouble first and is then printed
                        // with the "#0.00" pattern.
                        double val2 = ConversionHelper.ConvertStringToDouble(value.ToString());
                        valueStr = val2.ToString("#0.00");
                        break;
                    case "string":
                        valueStr = value.ToString();
                        break;
                    default:
                        valueStr = value.ToString();
                        break;
                }

            }

            return valueStr;
        }

        /// <summary>
        /// Value-type members arrive wrapped in a boxing conversion (UnaryExpression),
        /// reference-type members as a bare MemberExpression; any other body shape returns the
        /// "?+?" label.
        /// </summary>
        public static string GetName<T>(Expression<Func<T, object>> expr)
        {
            MemberExpression memberExpression = expr.Body as MemberExpression;
            if (memberExpression != null)
            {
                return GetName2(memberExpression);
            }
            // The operand cast throws if the conversion wraps something other than a member
            // access.
            UnaryExpression unaryExpression = expr.Body as UnaryExpression;
            if (unaryExpression != null)
            {
                return GetName2((MemberExpression)unaryExpression.Operand);
            }
            // Such a label matches none of the keyword tests, so the column gets default width and
            // formatting.
            return "?+?";
        }

        /// <summary>
        /// Fields use their Description or their own name; properties go through GererPropertyInfo;
        /// other members return "?-?".
        /// </summary>
        private static string GetName2(MemberExpression member)
        {
            FieldInfo fieldInfo = member.Member as FieldInfo;
            if (fieldInfo != null)
            {
                // A Description attribute on the field wins over the field name.
                DescriptionAttribute desc = fieldInfo.GetCustomAttribute(typeof(DescriptionAttribute)) as DescriptionAttribute;
                if (desc != null)
                    return desc.Description;
                return fieldInfo.Name;
            }
            PropertyInfo propInfo = member.Member as PropertyInfo;
            if (propInfo != null)
            {
                return GererPropertyInfo(propInfo);
            }

            return "?-?";
        }

        /// <summary>
        /// A Description attribute wins; otherwise known property names map to fixed French labels,
        /// and any other name is returned as is.
        /// </summary>
        private static string GererPropertyInfo(PropertyInfo propertInfo)
        {
            // A Description here replaces the fixed labels, which changes the "année", "revenu"
            // and width keyword checks made on them.
            DescriptionAttribute desc2 = propertInfo.GetCustomAttribute(typeof(DescriptionAttribute)) as DescriptionAttribute;
            if (desc2 != null)
                return desc2.Description;
            // These labels drive formatting elsewhere: "Année" marks the year column and "Revenu
            // …" triggers currency conversion.
            if (propertInfo.Name == "Annee")
                return "Année";
            else if (propertInfo.Name == "Nom")
                return "Régime";
            else if (propertInfo.Name == "RevenusAnnuel")
                return "Revenu annuel";
            else if (propertInfo.Name == "RevenuRevalorise")
                return "Revenu revalorisé";
            else if (propertInfo.Name == "PointsAutres")
                return "RCI, ASV, PCV, section C";
            else if (propertInfo.Name == "PointsArrco")
                return "Arrco, CNAVPL";
            else if (propertInfo.Name == "TotalPointsAgirc")
                return "Agirc, RCo, section B";
            else if (propertInfo.Name == "PointsAgircArrco")
                return "Agirc-Arrco";
            else if (propertInfo.Name == "PointsIrcantec")
                return "Ircantec";

            return propertInfo.Name;
        }

        /// <summary>
        /// Returns a type only for a boxed member access; string and other reference-type members
        /// yield null, so no type-based formatting applies.
        /// </summary>
        private static Type GetTypeOfItem<T>(Expression<Func<T, object>> expr)
        {
            // Same operand cast as GetName, so it relies on the same member-access shape.
            UnaryExpression unaryExpression = expr.Body as UnaryExpression;
            if (unaryExpression != null)
            {
                return GetTypeOfItem2((MemberExpression)unaryExpression.Operand);
            }
            return null;
        }

        /// <summary>
        /// Declared type of the field or property, so nullable members report their Nullable type.
        /// </summary>
        private static Type GetTypeOfItem2(MemberExpression member)
        {
            FieldInfo fieldInfo = member.Member as FieldInfo;
            if (fieldInfo != null)
            {
                return fieldInfo.FieldType;
            }
            PropertyInfo propInfo = member.Member as PropertyInfo;
            if (propInfo != null)
            {
                return propInfo.PropertyType;
            }

            return null;
        }

        /// <summary>
        /// Builds one new item per input item, in the same order, leaving the input list unchanged.
        /// </summary>
        internal static List<AnneeCarriere> GetNewRdc(List<AnneeCarriere> carrieres)
        {
            List<AnneeCarriere> listCarriere = new List<AnneeCarriere>();
            foreach (var c in carrieres)
            {
                // Each copy comes from DuplicateAnneeCarriereSuivante, passed the year before the
                // item's own year.
                var ac = c.DuplicateAnneeCarriereSuivante(c.Annee - 1);
                listCarriere.Add(ac);
            }
            return listCarriere;
        }
    }
}
