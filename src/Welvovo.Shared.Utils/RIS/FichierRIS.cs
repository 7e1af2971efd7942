/*
 * Turns a French pension career statement into a dictionary of career years keyed by year and
 * scheme acronym, reading either a PDF through iText or raw text. The text is classified by marker
 * strings and then normalised by NettoyerTexte, so that single tabs, newlines and five-star runs
 * become the separators every pattern depends on. TraitementCarriere drives the parse in a fixed
 * order: it reads the scheme sections one by one, merges the base career rows into the same
 * dictionary, adds complementary points, and folds IRCANTEC entries in last. FormatValide is
 * shared state that several of these steps overwrite along the way.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Text;
using System.IO;
using System.Diagnostics;
using Welvovo.Model.Entity;
using Welvovo.Model.Extensions;
using iText.Kernel.Pdf;
using iText.Kernel.Pdf.Canvas.Parser;
using iText.Kernel.Pdf.Canvas.Parser.Listener;

namespace Welvovo.Shared.Utils.RIS
{
    /// <summary>
    /// One instance holds one source path, plus the FormatValide and _IsType2 flags that its
    /// methods rewrite while parsing. Successive or concurrent calls on the same instance therefore
    /// see each other's flag changes.
    /// </summary>
    public class FichierRIS
    {
        /// <summary>
        /// Set by the constructor only when the path ends in .pdf, in any letter case. Every PDF
        /// method throws FileLoadException while this is null.
        /// </summary>
        private readonly string pdfFile;
        /// <summary>
        /// Receives any path that does not end in .pdf. After construction exactly one of pdfFile
        /// and imgFile is non-null.
        /// </summary>
        private readonly string imgFile;
        /// <summary>
        /// Starts true only for a .pdf path and is then overwritten. It becomes false when the
        /// reader cannot close, when no career row or no five-star run is found, or when parsing
        /// throws. It becomes true once rows are found.
        /// </summary>
        public bool FormatValide { get; set; }
        /// <summary>
        /// Reset to false before each scheme's parameters are built. The CAVEC and IRCANTEC
        /// branches set it when they choose their wider layout. DeterminerIndex reads it only for
        /// CAVEC, where it moves the quarters column one group later.
        /// </summary>
        private bool _IsType2 { get; set; }
        public bool OptionGrouperMSAetRG { get; set; }
        /// <summary>
        /// The extension test ignores case, so a path ending .PDF is valid and stored as the PDF
        /// source. Any other path is stored as an image path and leaves FormatValide false.
        /// </summary>
        public FichierRIS(string fileToImport)
        {
            if (this.ValiderDocument(fileToImport))
            {
                this.FormatValide = true;
            }
            if (Path.GetExtension(fileToImport).ToLower() == ".pdf")
            {
                pdfFile = fileToImport;
            }
            else
            {
                imgFile = fileToImport;
            }
        }
        /// <summary>
        /// Only page 1 is searched for the DAICRIS, DAICMAREL and X297A00 markers. When none of
        /// them is present, ExtraireTexte reads the whole document and the Agirc-Arrco statement
        /// headings are searched in that text instead.
        /// </summary>
        public ETypeFichierRis GetTypeFichierRis()
        {
            if (pdfFile == null)
            {
                throw new FileLoadException("Aucun fichier PDF chargé");
            }

            PdfReader reader = new PdfReader(pdfFile);
            string content;
            try
            {
                PdfDocument doc = new PdfDocument(reader);
                SimpleTextExtractionStrategy strategy = new SimpleTextExtractionStrategy();
                // A new strategy is created here, so content holds the text of page 1 only.
                content = PdfTextExtractor.GetTextFromPage(doc.GetPage(1), strategy);
            }
            catch (Exception)
            {
                reader.Close();
                throw;
            }
            // If closing fails, the document is treated as unclassifiable: FormatValide is cleared
            // and Inconnu is returned before any marker test.
            try
            {
                reader.Close();
            }
            catch (Exception)
            {
                this.FormatValide = false;
                return ETypeFichierRis.Inconnu;
            }

            if (content.Contains("DAICRIS"))
            {
                // The position of DAICRISE01V is taken in a copy with spaces removed, 11 is added
                // to it, and four characters are cut at that position from the same copy.
                // Those characters are parsed as an integer. A value of 238 or more selects
                // Ris2023 and anything lower, or a missing marker, selects Ris2021. A slice that
                // is not numeric makes int.Parse throw FormatException.
                string contentSansEspaces = content.Replace(" ", "");
                int indexVersion = contentSansEspaces.IndexOf("DAICRISE01V");
                if(indexVersion > -1 && int.Parse(contentSansEspaces.Substring(indexVersion + 11, 4)) >= 238)
                {
                    return ETypeFichierRis.Ris2023;
                }
                else
                {
                    return ETypeFichierRis.Ris2021;
                }
            }
            else if (content.Contains("DAICMAREL"))
            {
                return ETypeFichierRis.EstimationRetraite;
            }
            else if (content.Contains("X297A00"))
            {
                return ETypeFichierRis.AncienRis;
            }
            else
            {
                // Replaces the page-1 text with the text of all pages, so both Agirc-Arrco
                // headings are searched across the whole document.
                content = ExtraireTexte();
                if (content.Contains("Votre relevé de points Agirc-Arrco"))
                {
                    return ETypeFichierRis.RelevéAgircArrco2023;
                }
                else if (content.Contains("RETRAITE COMPLÉMENTAIRE DES SALARIÉS DU SECTEUR PRIVÉ"))
                {
                    return ETypeFichierRis.RelevéAgircArrco;
                }
                else
                {
                    return ETypeFichierRis.Inconnu;
                }
            }
        }
        /// <summary>
        /// Requires a PDF path. iText extraction errors propagate to the caller, while a failure on
        /// Close only clears FormatValide and the text is still returned.
        /// </summary>
        public string ExtraireTexte()
        {
            if (pdfFile == null)
            {
                throw new FileLoadException("Aucun fichier PDF chargé");
            }
            
            string content = string.Empty;
            PdfReader reader = new PdfReader(pdfFile);
            try
            {
                PdfDocument doc = new PdfDocument(reader);
                SimpleTextExtractionStrategy strategy = new SimpleTextExtractionStrategy();
                int page = 1;
                // The same SimpleTextExtractionStrategy is reused for every page, and it appends each
                // page to its accumulated result. The loop stops one page short, and for a one-page
                // document it never runs, leaving page at 1.
                for (; page < doc.GetNumberOfPages(); page++)
                {
                    PdfTextExtractor.GetTextFromPage(doc.GetPage(page), strategy);
                }
                // page now equals the page count, so this last call adds the final page and returns
                // the text of every page read so far.
                content = PdfTextExtractor.GetTextFromPage(doc.GetPage(page), strategy);
            }
            catch (Exception)
            {
                reader.Close();
                throw;
            }

            try
            {
                reader.Close();
            }
            catch (Exception)
            {
                this.FormatValide = false;
            }

            return content;
        }
        /// <summary>
        /// Checks only that an image path exists and then returns an empty string.
        /// TraitementCarriere turns an empty text into an empty result with FormatValide false.
        /// </summary>
        public string ExtraireTexteAvecOCR()
        {
            string texte = string.Empty;
            if (imgFile == null)
            {
                throw new FileLoadException("Aucun fichier image chargé");
            }

            return texte;
        }
        /// <summary>
        /// Source of the text for ExtraireCarriere(). It takes raw text from the PDF when there is
        /// one, otherwise from the image path, and passes it through NettoyerTexte so the patterns
        /// see normalised separators.
        /// </summary>
        public string ExtraireTexteNettoyé()
        {
            // Le fichier PDF est préférentiellement utilisé par rapport au fichier image
            string pdfFileContent;
            if (pdfFile != null)
            {
                pdfFileContent = this.ExtraireTexte();
            }
            else
            {
                pdfFileContent = this.ExtraireTexteAvecOCR();
            }

            return this.NettoyerTexte(pdfFileContent);
        }
        /// <summary>
        /// Cuts the complementary-points section out of cleaned text and returns every pattern
        /// match inside it, in text order. The out flag tells the caller which group numbering the
        /// matches follow: true means the 18 alternatives of the accented Agirc-Arrco layout, false
        /// the nine older ones. Five-star and X297A00 matches are included so the caller can follow
        /// page breaks.
        /// </summary>
        public MatchCollection ExtrairePointsArrcoAgirc(string texteNettoyé, out bool version2019)
        {
            version2019 = false;
            try
            {
                // On se place au début du paragraphe relatif aux points complémentaires
                int indexPremierParagraphePointsArrco = texteNettoyé.IndexOf("RETRAITE COMPLEMENTAIRE DES SALARIES DU SECTEUR PRIVE", StringComparison.CurrentCulture);
                // Unaccented heading: the section runs from the heading to the first five-star run
                // after TOTAL DES POINTS, so the total row is part of the matched text.
                // version2019 stays false here.
                if (indexPremierParagraphePointsArrco > -1)
                {
                    version2019 = false;
                    int indexTotalDesPoints = texteNettoyé.IndexOf("TOTAL DES POINTS", indexPremierParagraphePointsArrco, StringComparison.CurrentCulture);
                    indexTotalDesPoints = indexTotalDesPoints == -1 ? -1 : texteNettoyé.IndexOf("*****", indexTotalDesPoints, StringComparison.CurrentCulture);
                    if (indexTotalDesPoints != -1)
                    {
                        texteNettoyé = texteNettoyé.Substring(indexPremierParagraphePointsArrco, indexTotalDesPoints - indexPremierParagraphePointsArrco);
                    }
                    else
                    {
                        texteNettoyé = string.Empty;
                    }
                }
                else if ((indexPremierParagraphePointsArrco = texteNettoyé.IndexOf("RETRAITE COMPLÉMENTAIRE DES SALARIÉS DU SECTEUR PRIVÉ", StringComparison.CurrentCulture)) > -1)
                {
                    // Accented heading: version2019 depends on AGIRC-ARRCO appearing anywhere in
                    // the text, not only inside this section. The section ends just before TOTAL
                    // DES POINTS, which must follow the heading, or else the text becomes empty.
                    if (texteNettoyé.IndexOf("AGIRC-ARRCO", StringComparison.CurrentCulture) > -1)
                    {
                        version2019 = true;
                    }
                    int indexTotalDesPoints = texteNettoyé.IndexOf("TOTAL DES POINTS", indexPremierParagraphePointsArrco, StringComparison.CurrentCulture);
                    if(indexTotalDesPoints != -1)
                    {
                        texteNettoyé = texteNettoyé.Substring(indexPremierParagraphePointsArrco, indexTotalDesPoints - indexPremierParagraphePointsArrco);
                    }
                    else
                    {
                        texteNettoyé = string.Empty;
                    }
                }
                else
                {
                    // No known heading is present. An empty text gives an empty collection,
                    // because every alternative needs at least one character.
                    texteNettoyé = string.Empty;
                }

                // The alternatives are joined with | and their groups are numbered left to right,
                // so each capture has a fixed absolute index. In the 2019 branch, six alternatives
                // cover four point columns (groups 1-6, 7-11, 12-16, 17-21, 22-25, 26-30), six
                // cover three (31-35 to 51-54) and six cover two (55-58 to 70-72). The type
                // mappers and the year lists depend on these numbers, so adding, removing or
                // reordering a capturing group shifts everything after it.
                StringBuilder patternLigneRdC = new StringBuilder();
                // Correspond à une ligne de relevé de carrière du type (avec 5 étoils en cas d'année en cours)
                // 1968	*****	18/05/1968			18150	78	0	0
                //       *****           20/09/1978			21710	/	5			
                //               12/07/1986			19692	/	4			
                //       *****           12/07/1988			22148	/	6			
                //         	     4EOEM	12/07/1989	133335,00	A	36900	64	1406	580
                //         	7000000	4EOEM	12/07/1990	138746,00	A	38500	64	261	498						
                //         	5533100	4EOEM	12/07/1991	148995,00	A	40500	64	0	68						
                //         	6571600	4EOEM	12/07/1992	165442,50	A	42500	64	0	592						
                //         	*****	4EOE	12/07/1993	187022,00	A	44600	64	0	1002				
                // Le pattern a été séparé pour le traitement
                if (version2019)
                {
                    // Lignes à 4 colonnes : année courante suivie de 5 étoiles
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t)([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)\t([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)\t(\*{5})(?:\r\n|\r|\n)\t(?:[^\r\n]*)");
                    // Lignes à 4 colonnes avec année
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t)([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 4 colonnes composées d'une année réelle et d'une année due au mois de décembre
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t)([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)\t([\d| ]+,(?:\d{2}))\s*([0-9]{4,4})(?: |)(?:\r\n|\r|\n)\t(?:[^\r\n\*]*)");
                    // Lignes à 4 colonnes sans année suivies de 5 étoiles
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t)([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)\t([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)\t(\*{5})(?:\r\n|\r|\n)\t(?:[^\r\n]*)");
                    // Lignes à 4 colonnes sans année
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t)([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 4 colonnes avec dates complètes
                    patternLigneRdC.Append(@"|/\s*(?:[0-9]{2}/[0-9]{2}/[0-9]{4}|/)\t(?:[0-9]{2}/[0-9]{2}/([0-9]{4})|/)\s*(?:[^\r\n]*)\t([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 3 colonnes : année courante suivie de 5 étoiles
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)\t(\*{5})(?:\r\n|\r|\n)\t(?:[^\r\n]*)");
                    // Lignes à 3 colonnes avec année
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 3 colonnes composées d'une année réelle et d'une année due au mois de décembre
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+,(?:\d{2}))\s*([0-9]{4,4})(?: |)(?:\r\n|\r|\n)\t(?:[^\r\n\*]*)");
                    // Lignes à 3 colonnes sans année suivies de 5 étoiles
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)\t(\*{5})(?:\r\n|\r|\n)\t(?:[^\r\n]*)");
                    // Lignes à 3 colonnes sans année
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 3 colonnes avec dates complètes
                    patternLigneRdC.Append(@"|/\s*(?:[0-9]{2}/[0-9]{2}/[0-9]{4}|/)\t(?:[0-9]{2}/[0-9]{2}/([0-9]{4})|/)\s*(?:[^\r\n]*)\t([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 2 colonnes : année courante suivie de 5 étoiles
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)\t(\*{5})(?:\r\n|\r|\n)\t(?:[^\r\n]*)");
                    // Lignes à 2 colonnes avec année
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 2 colonnes composées d'une année réelle et d'une année due au mois de décembre
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+,(?:\d{2}))\s*([0-9]{4,4})(?: |)(?:\r\n|\r|\n)\t(?:[^\r\n\*]*)");
                    // Lignes à 2 colonnes sans année suivies de 5 étoiles
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)\t(\*{5})(?:\r\n|\r|\n)\t(?:[^\r\n]*)");
                    // Lignes à 2 colonnes sans année
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+,(?:\d{2}))");
                    // Lignes à 2 colonnes avec dates complètes
                    patternLigneRdC.Append(@"|/\s*(?:[0-9]{2}/[0-9]{2}/[0-9]{4}|/)\t(?:[0-9]{2}/[0-9]{2}/([0-9]{4})|/)\s*(?:[^\r\n]*)\t([\d| ]+,(?:\d{2}))\t([\d| ]+,(?:\d{2}))");
                }
                else
                {
                    // Pattern pour l'année courante avec 5 étoiles
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)");
                    // Pattern pour les autres années
                    //                                                     1976     17/06/76                    2 029,00                    10                  15               0           2               /                   31/12/76
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)");
                    // Pattern pour les lignes composées de laune année réelle et d'une année due au mois de décembre 
                    //                                                                  18/08/78       22/02/96            1 462,00                                 3   11	                  0	                0   	1978
                    patternLigneRdC.Append(@"|/\s*(?:[0-9]{2}/[0-9]{2}/[0-9]{4}|/)\t(?:[0-9]{2}/[0-9]{2}/([0-9]{4})|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)\t([\d| ]+)");
                    // Patterns identiques à ceux précédents sauf pour l'année courante sur 4 chiffres
                    //                                                       1978         23/08/78        23/08/78            144,00                  3	4	                 0	          1	1978
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)");
                    // In the older numbering this alternative is groups 15-16: dates, an amount
                    // and one number column, with no year. ObtenirIndexTypeLigneDePointsArrcoAgirc
                    // maps group 15 to type 14, so type+1 is the amount.
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)");
                    // Groups 17-19: a year taken from the second full date, then an amount and one
                    // number. The regex tries alternatives left to right at each position, so the
                    // longer forms above win wherever both would fit.
                    patternLigneRdC.Append(@"|/\s*(?:[0-9]{2}/[0-9]{2}/[0-9]{4}|/)\t(?:[0-9]{2}/[0-9]{2}/([0-9]{4})|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))\t([\d| ]+)");
                    // Groups 20-21 hold a year and an amount. The next two alternatives keep only
                    // the amount (group 22), or the full-date year and the amount (groups 23-24).
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))");
                    // Pattern pour les autres années
                    patternLigneRdC.Append(@"|\s*(?:[0-9]{2}/[0-9]{2}|/)\t(?:[0-9]{2}/[0-9]{2}|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))");
                    // Pattern pour les lignes composées d'une année réelle et d'une année due au mois de décembre 
                    //                                                                  18/08/78       22/02/96            1 462,00	                             3	11                   0	            0	1978
                    patternLigneRdC.Append(@"|/\s*(?:[0-9]{2}/[0-9]{2}/[0-9]{4}|/)\t(?:[0-9]{2}/[0-9]{2}/([0-9]{4})|/)\s*(?:[^\r\n]*)(?:\t| )([\d| ]+,(?:\d{2}))");
                }
                // Fin de la carrière de PL avec 5 étoiles
                patternLigneRdC.Append(@"|\*{5}");
                // Non pertinent car on ne lit pas les points des régimes
                patternLigneRdC.Append(@"|X297A00");

                // The section text, which may be empty, is searched with the joined pattern.
                // Matches come back in order of position and never overlap.
                return Regex.Matches(texteNettoyé, patternLigneRdC.ToString());
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtrairePointsArrcoAgirc() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Applies one scheme's section rule: the text runs from the start heading to the first
        /// five-star run that follows the end marker, and the end marker is searched only after the
        /// heading. If any of the three is missing, the text becomes empty, and every scheme
        /// pattern then yields no matches because each needs a year or a date.
        /// </summary>
        public MatchCollection ExtraireLignesReleveDeCarrierePL_SSI_MSA(string texteNettoyé, string identifiantDebutTexte, string identifiantFinTexte, string patternLigneRdC)
        {
            try
            {
                // On se place au début du paragraphe relatif à la carrière PL
                int indexPremierParagrapheCarriere = texteNettoyé.IndexOf(identifiantDebutTexte, StringComparison.CurrentCulture);
                if (indexPremierParagrapheCarriere > -1)
                {
                    // The end marker is the first TOTAL or Totaux that appears after the start
                    // heading.
                    int indexDernierParagrapheCarriere = texteNettoyé.IndexOf(identifiantFinTexte, indexPremierParagrapheCarriere, StringComparison.CurrentCulture);
                    if(indexDernierParagrapheCarriere > -1)
                    { 
                        indexDernierParagrapheCarriere = texteNettoyé.IndexOf("*****", indexDernierParagrapheCarriere, StringComparison.CurrentCulture);
                        if (indexDernierParagrapheCarriere > -1)
                        {
                            // Example: a heading at 1000, an end marker at 1500 and stars at 1520
                            // keep characters 1000 to 1519; the stars themselves are excluded.
                            texteNettoyé = texteNettoyé.Substring(indexPremierParagrapheCarriere, indexDernierParagrapheCarriere - indexPremierParagrapheCarriere);
                        }
                        else
                        {
                            texteNettoyé = string.Empty;
                        }
                    }
                    else
                    {
                        texteNettoyé = string.Empty;
                    }
                }
                else
                {
                    texteNettoyé = string.Empty;
                }
                return Regex.Matches(texteNettoyé, patternLigneRdC);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtraireLignesReleveDeCarrierePL_MSA() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Walks the matches of one scheme section in order, skips the marker matches, works out
        /// each row's year, converts the row and merges it into a new dictionary keyed by year and
        /// acronym. A year is printed only on some rows, so the year found for one row is carried
        /// to the yearless rows that follow it.
        /// </summary>
        private Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireCarrierePL_SSI_MSA(MatchCollection lignesRdC, RegimesDeRetraite regEnum)
        {
            try
            {
                Dictionary<Tuple<int, string>, AnneeCarriere> carrière = new Dictionary<Tuple<int, string>, AnneeCarriere>();
                if (lignesRdC == null || lignesRdC.Count == 0)
                {
                    // Called once per handled scheme, so FormatValide after the scheme loop
                    // reflects the last scheme processed. TraitementCarriere overwrites it
                    // afterwards.
                    this.FormatValide = false;
                    return carrière;
                }

                this.FormatValide = true;

                AnneeCarriere uneAnnéeDeCarrière = null;
                bool nouvellePage = true;               // Nouvelle page
                bool dernièreLigneAnnéeEnCours = false; // Suite du changement de page
                bool rechercheEnAvant = true;
                int anneeCourante = 0;                  // Pour espacement de plusieurs années sans année
                // Absolute group numbers that hold a year in this scheme's pattern. The default 1
                // is the year group of the first alternative.
                List<int> indexAnneeCourante = new List<int>() { 1 };
                if (regEnum == RegimesDeRetraite.CAVOM) // Cavom a 2 colonnes pour les index années
                {
                    // CAVOM's second alternative starts at group 7 because the first one has six
                    // groups.
                    indexAnneeCourante = new List<int>() { 1, 7 };
                }
                if (regEnum == RegimesDeRetraite.MSA) // MSA a plusieurs colonnes pour les index années
                {
                    // In the MSA pattern, the alternatives that begin with a year start at groups
                    // 1, 7, 14, 20 and 25. The later alternatives carry no year.
                    indexAnneeCourante = new List<int>() { 1, 7, 14, 20, 25 };
                }

                for (int i = 0; i < lignesRdC.Count; i++)
                {
                    Match m = lignesRdC[i];
                    // nouvellePage is true at the start and after any X297A00 marker, and stays
                    // true until the next data row.
                    nouvellePage = nouvellePage || m.Value == @"X297A00";
                    if (m.Value == @"X297A00")
                    {
                        continue;
                    }
                    if (m.Value == "*****")
                    {
                        // Stars seen right after a page marker, or before any data row, leave the
                        // flag false. Stars after a data row set it, so the next yearless row
                        // searches backward for its year instead of forward.
                        dernièreLigneAnnéeEnCours = !nouvellePage;
                        continue;
                    }
                    nouvellePage = false;
                    // Keeps anneeCourante unless this row has its own non-zero year in one of the
                    // listed groups. When the result would be 0, the neighbouring matches are
                    // searched.
                    anneeCourante = this.ObtenirAnneeCourante(anneeCourante, i, lignesRdC, dernièreLigneAnnéeEnCours, indexAnneeCourante);
                    uneAnnéeDeCarrière = this.ObtenirAnneeDeCarriere(m, regEnum, anneeCourante);
                    this.AjouterOuModifierAnneeDeCarrierePL_SSI_MSA(uneAnnéeDeCarrière, carrière);
                    // After the first data row, and after a row that followed stars, the year is
                    // cleared so that the next row works out its own. Otherwise the year carries
                    // over: for example, 2004 read on one row stays in force for the yearless rows
                    // below it. The | operator evaluates both plain flags.
                    if (dernièreLigneAnnéeEnCours | rechercheEnAvant)
                    {
                        anneeCourante = 0;
                        dernièreLigneAnnéeEnCours = false;
                        rechercheEnAvant = false;
                    }
                }
                return carrière;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtraireCarrierePL_SSI_MSA() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// MSA rows have their own group layout. Every other scheme goes through
        /// ConvertirLigneDeCarrierePL_SSI.
        /// </summary>
        private AnneeCarriere ObtenirAnneeDeCarriere(Match m, RegimesDeRetraite regEnum, int annéeCourante)
        {
            if (regEnum == RegimesDeRetraite.MSA)
            {
                return this.ConvertirLigneDeCarriereMSA(m, annéeCourante);
            }
            else
            { 
                return this.ConvertirLigneDeCarrierePL_SSI(m, regEnum, annéeCourante);
            }
        }
        /// <summary>
        /// A new year-and-acronym pair is added as it is. An existing one keeps the latest end date
        /// and the earliest set start date, sums income, points and flags, and caps quarters at 4.
        /// Example: 3 stored quarters plus 2 from a second row gives Math.Min(5, 4) = 4.
        /// </summary>
        private void AjouterOuModifierAnneeDeCarrierePL_SSI_MSA(AnneeCarriere anneeDeCarriere, Dictionary<Tuple<int, string>, AnneeCarriere> uneCarrière)
        {
            var tupleRecherché = new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme);

            // Il peut y avoir des doubles année + régime pour les indépendants (SSI) et les autres assimilés (RSA) avec les techniques de différenation des régimes utilisées qui sont au mix à la date de fin.
            // Dans ce cas, il faut les agréger en faisant le min des dates de début, le max des dates de fin et l'addition des revenus.
            if (uneCarrière.ContainsKey(tupleRecherché))
            {
                // Mise à jour de la date fin
                if (anneeDeCarriere.DateFin > uneCarrière[tupleRecherché].DateFin)
                {
                    uneCarrière[tupleRecherché].DateFin = anneeDeCarriere.DateFin;
                }
                // Mise à jour de la date de début s'il la trouve déjà ne peut pas lui être supérieure car le RIS donne les bonnes dates
                // MIN(DateDebut, CoalesceDate(@DateDebut, CAST('1900-01-01' as Date))) AS DateDebut,
                if (uneCarrière[tupleRecherché].DateDebut == DateTime.MinValue || (anneeDeCarriere.DateDebut != DateTime.MinValue && anneeDeCarriere.DateDebut < uneCarrière[tupleRecherché].DateDebut))
                {
                    // DateTime.MinValue means no start date was parsed. A stored MinValue is
                    // always replaced, and an incoming MinValue never replaces a date that is
                    // already set.
                    uneCarrière[tupleRecherché].DateDebut = anneeDeCarriere.DateDebut;
                }
                // Addition des revenus si mutliples sur 1 année avec plusieurs régimes SSI (PL80 + SSIART par exemple)
                uneCarrière[tupleRecherché].RevenusAnnuel = uneCarrière[tupleRecherché].RevenusAnnuel + anneeDeCarriere.RevenusAnnuel;
                // Addition des trimestres si mutliples sur 1 année avec plusieurs régimes SSI (PL80 + SSIART par exemple) plafonnée à 4
                uneCarrière[tupleRecherché].Trimestres = Math.Min(uneCarrière[tupleRecherché].Trimestres + anneeDeCarriere.Trimestres, 4);
                // Once either row hints at assimilated quarters, the merged year keeps that flag.
                uneCarrière[tupleRecherché].PossedePotentiellementTrimestresAssimiles |= anneeDeCarriere.PossedePotentiellementTrimestresAssimiles;
                // Addition des points
                uneCarrière[tupleRecherché].PointsArrco += anneeDeCarriere.PointsArrco;
                uneCarrière[tupleRecherché].PointsAgircTB += anneeDeCarriere.PointsAgircTB;
                uneCarrière[tupleRecherché].PointsAgircTC += anneeDeCarriere.PointsAgircTC;
                uneCarrière[tupleRecherché].PointsAutres += anneeDeCarriere.PointsAutres;
            }
            else
            {
                // The converted object itself is stored, so later merges change this same instance
                // in place.
                uneCarrière.Add(new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme), anneeDeCarriere);
            }
        }
        /// <summary>
        /// Loops over every RegimesDeRetraite value in declaration order. Values with no case in
        /// ObtenirParametresExtraction come back as NON TRAITE and are skipped. Each handled scheme
        /// gets its own section cut, pattern and conversion, and the results are copied into one
        /// shared dictionary.
        /// </summary>
        private Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireToutesCarrieresPL_SSI_MSA(string texteNettoyé)
        {
            string identifiantDebutTexte = string.Empty;
            string identifiantFinTexte = string.Empty;
            StringBuilder patternLigneRdC = new StringBuilder();
            Dictionary<Tuple<int, string>, AnneeCarriere> toutesCarrièrePL_SSI_MSA = new Dictionary<Tuple<int, string>, AnneeCarriere>();

            try
            {
                // Cleared once here; the conversion of each handled scheme then overwrites it.
                this.FormatValide = false;

                // Traitement de chaque régime retraite champ par champ : RG, PL et SSI
                foreach (RegimesDeRetraite regEnum in Enum.GetValues(typeof(RegimesDeRetraite)))
                {
                    // The flag and the builder are reset for each scheme, because
                    // ObtenirParametresExtraction sets only what its own case needs.
                    // DeterminerIndex later reads _IsType2 for the same scheme during conversion,
                    // so this order must hold.
                    this._IsType2 = false;
                    patternLigneRdC.Clear();
                    this.ObtenirParametresExtraction(regEnum, texteNettoyé, ref identifiantDebutTexte, ref identifiantFinTexte, ref patternLigneRdC);
                    // The five-star and X297A00 alternatives are appended after the scheme
                    // pattern. Their groups, if any, therefore come last and do not shift the
                    // scheme's own group numbers.
                    if (identifiantDebutTexte != "NON TRAITE")
                    {
                        // Fin de la carrière de PL avec 5 étoiles
                        patternLigneRdC.Append(@"|\*{5}");
                        // Non pertinent car on ne lit pas les points des régimes
                        patternLigneRdC.Append(@"|X297A00");

                        // Results are merged with AjouterOuModifierAnneeDeCarrierePL_SSI_MSA, so
                        // two schemes that produce the same year and acronym are combined. This can
                        // happen when employer texts from two schemes are both reclassified to the
                        // same acronym, such as CHOMAGE, for one year. Duplicates within a single
                        // scheme were already merged.
                        ExtraireCarrierePL_SSI_MSA(ExtraireLignesReleveDeCarrierePL_SSI_MSA(texteNettoyé, identifiantDebutTexte, identifiantFinTexte, patternLigneRdC.ToString()), regEnum).ToList().ForEach(x => this.AjouterOuModifierAnneeDeCarrierePL_SSI_MSA(x.Value, toutesCarrièrePL_SSI_MSA));
                    }
                }
                return toutesCarrièrePL_SSI_MSA;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtraireToutesCarrieresPL_SSI_MSA() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Fills the start heading, end marker and row pattern for one scheme. Where a heading may
        /// be printed with or without accents, or broken across two lines, the first variant
        /// present in the text is chosen. The final variant is used without a check, and the
        /// section cut then finds nothing if it is absent. DeterminerIndex,
        /// RemplirPointsAnneeDeCarriere and the MSA converter all depend on the group numbers of
        /// these patterns.
        /// </summary>
        private void ObtenirParametresExtraction(RegimesDeRetraite regEnum, string texteNettoyé, ref string identifiantDebutTexte, ref string identifiantFinTexte, ref StringBuilder patternLigneRdC)
        {
            switch (regEnum)
            {
                // SSICO and SSIART share one section and one pattern; the scheme value only
                // decides the acronym the rows receive. Groups 1-5 hold year, start, end, label
                // and points, and the yearless alternative fills groups 6-9, which matches
                // DeterminerIndex's shift of 4.
                case RegimesDeRetraite.SSICO:
                case RegimesDeRetraite.SSIART:
                    if (texteNettoyé.IndexOf("RETRAITE COMPLÉMENTAIRE DES INDÉPENDANTS") > -1)
                    {
                        identifiantDebutTexte = @"RETRAITE COMPLÉMENTAIRE DES INDÉPENDANTS";
                    }
                    else if (texteNettoyé.IndexOf("RETRAITE COMPLÉMENTAIRE DES TRAVAILLEURS INDÉPENDANTS") > -1)
                    {
                        identifiantDebutTexte = @"RETRAITE COMPLÉMENTAIRE DES TRAVAILLEURS INDÉPENDANTS";
                    }
                    else
                    {
                        identifiantDebutTexte = @"RETRAITE COMPLEMENTAIRE DES TRAVAILLEURS INDEPENDANTS";
                    }
                    // The first five-star run after the first TOTAL that follows the heading
                    // closes the section.
                    identifiantFinTexte = "TOTAL";
                    //                                                            |1         2        3                  4                    5                     6
                    //                                                            |1968	    /	     /	                17 900	                11	                129 690,00
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*(\d+,\d{2})");
                    //                                                            |1970	    03/70         /	                                                0.10
                    patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*(\d+,\d{2})");
                    // SSI points are read later through indexTrim 5: group 5 on a row with a year,
                    // group 9 on a yearless row.
                    break;
                case RegimesDeRetraite.CAVP:
                    // CAVP has a single heading wording, so the heading is not searched for here.
                    identifiantDebutTexte = @"CAISSE D'ASSURANCE VIEILLESSE DES PHARMACIENS";
                    identifiantFinTexte = "Totaux";
                    // Groups 1-7: year, start, end, one quarter digit, then one amount with one
                    // decimal and two with two decimals. There is no label group, which is why
                    // DeterminerIndex reads the quarters at group 4 for CAVP.
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([0-9])\s*(\d+,\d{1})\s*(\d+,\d{2})\s*(\d+,\d{2})");
                    break;
                case RegimesDeRetraite.CIPAV:
                    // The Interprofessional fund is searched under two titles, accented ones
                    // first, with an unaccented fallback.
                    if (texteNettoyé.IndexOf("CAISSE DE RETRAITE INTERPROFESSIONNELLE DES PROFESSIONS LIBÉRALES") > -1)
                    {
                        identifiantDebutTexte = @"CAISSE DE RETRAITE INTERPROFESSIONNELLE DES PROFESSIONS LIBÉRALES";
                    }
                    else if (texteNettoyé.IndexOf("CAISSE INTERPROFESSIONNELLE DE PRÉVOYANCE ET D'ASSURANCE VIEILLESSE") > -1)
                    {
                        identifiantDebutTexte = @"CAISSE INTERPROFESSIONNELLE DE PRÉVOYANCE ET D'ASSURANCE VIEILLESSE";
                    }
                    else
                    {
                        identifiantDebutTexte = @"CAISSE INTERPROFESSIONNELLE DE PREVOYANCE ET D'ASSURANCE VIEILLESSE";
                    }
                    // Every liberal fund except the independents closes its section at Totaux,
                    // followed by the next five-star run.
                    identifiantFinTexte = "Totaux";
                    //                                                              |1   2     3       4        5       6
                    //                                                              |2005 /     /       Aide     8       13 284,60
                    //                                                              |1967 /     /       Aide     8       12 358,00
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d{1,3}[ \d{3}]*,\d{1})\s*([^\t\r\n]*)");
                    break;
                case RegimesDeRetraite.CARPIMKO:
                    // The two-line headings are searched with the tab and newline that separate
                    // their lines, which NettoyerTexte keeps because a single line break is not
                    // collapsed.
                    if (texteNettoyé.IndexOf("CAISSE AUTONOME DE RETRAITE ET DE PRÉVOYANCE\t\nDES AUXILIAIRES MÉDICAUX LIBÉRAUX") > -1)
                    {
                        identifiantDebutTexte = "CAISSE AUTONOME DE RETRAITE ET DE PRÉVOYANCE\t\nDES AUXILIAIRES MÉDICAUX LIBÉRAUX";
                    }
                    else if (texteNettoyé.IndexOf("Caisse Autonome de Retraite et de Prévoyance des Infirmiers,\t\nMasseurs-Kinésithérapeutes, Pédicures-Podologues, Orthophonistes et Orthoptistes") > -1)
                    {
                        identifiantDebutTexte = "Caisse Autonome de Retraite et de Prévoyance des Infirmiers,\t\nMasseurs-Kinésithérapeutes, Pédicures-Podologues, Orthophonistes et Orthoptistes";
                    }
                    else
                    {
                        identifiantDebutTexte = "Caisse Autonome de Retraite et de Prevoyance des Infirmiers,\t\nMasseurs-Kinesitherapeutes, Pedicures-Podologues, Orthophonistes et Orthoptistes";
                    }
                    identifiantFinTexte = "Totaux";
                    //                                                              |1   2     3       K        5       6
                    //                                                              |2005 17/05  14/05   CARPIMKO  6       2 568,00
                    //                                                              |2003 /      01/06   Caf      6       1 528,00
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d+,\d{1})\s*(\d+,\d{2})\s*(\d+,\d{2})");
                    break;
                case RegimesDeRetraite.CARMF:
                    // The accented title is preferred; otherwise the unaccented one is used
                    // without a check.
                    if (texteNettoyé.IndexOf("CAISSE AUTONOME DE RETRAITE DES MÉDECINS DE FRANCE") > -1)
                    {
                        identifiantDebutTexte = @"CAISSE AUTONOME DE RETRAITE DES MÉDECINS DE FRANCE";
                    }
                    else
                    {
                        identifiantDebutTexte = @"CAISSE AUTONOME DE RETRAITE DES MEDECINS DE FRANCE";
                    }
                    identifiantFinTexte = "Totaux";
                    //                                                             |1   2     3       4                         5     6       7
                    //                                                             |2011 01/01  /       Affiliation AGA + R7     9     2 935,10 76 422,00 77 676,00
                    //                                                             |2011 /      12/12  Affiliation AGA + R7     9     3 417,30 /          77 676,00
                    //                                                             |2008 15/06  14/06  Affiliation AGA + R7     8     2 219,40 160 109,00
                    //                                                             |2009 /      12/02  Versement Obligatoire R7 8     4 900,00 203 540,00
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d+,\d{1})\s*(\d+,\d{2})\s*(\d+,\d{2})");
                    break;
                case RegimesDeRetraite.CAVAMAC:
                    // Both variants include the tab and newline of a heading that spans two lines.
                    if (texteNettoyé.IndexOf("CAISSE D'ALLOCATION VIEILLESSE DES AGENTS GÉNÉRAUX ET DES MANDATAIRES\t\nNON SALARIÉS DE L'ASSURANCE ET DE LA CAPITALISATION") > -1)
                    {
                        identifiantDebutTexte = "CAISSE D'ALLOCATION VIEILLESSE DES AGENTS GÉNÉRAUX ET DES MANDATAIRES\t\nNON SALARIÉS DE L'ASSURANCE ET DE LA CAPITALISATION";
                    }
                    else
                    {
                        identifiantDebutTexte = "CAISSE D'ALLOCATION VIEILLESSE DES AGENTS GENERAUX ET DES MANDATAIRES\t\nNON SALARIES DE L'ASSURANCE ET DE LA CAPITALISATION";
                    }
                    identifiantFinTexte = "Totaux";
                    // Seven groups, the last being the rest of the row. Quarters are read at group
                    // 5 and points from the groups after it.
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d+,\d{1})\s*([^\t\r\n]*)");
                    break;
                case RegimesDeRetraite.CARCDSF:
                    identifiantDebutTexte = "CAISSE AUTONOME DE RETRAITE DES CHIRURGIENS DENTISTES\t\nET DES SAGES-FEMMES";
                    identifiantFinTexte = "Totaux";
                    // Rows of this scheme receive the acronym CARCDSF-CD, which is set in
                    // ConvertirLigneDeCarrierePL_SSI and kept as it is by RemplirAnneeDeCarriere.
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d+,\d{1})\s*(\d+,\d{2})\s*(\d+,\d{2})");
                    break;
                case RegimesDeRetraite.CNBF:
                    identifiantDebutTexte = @"CAISSE NATIONALE DES BARREAUX FRANCAIS";
                    identifiantFinTexte = "Totaux";
                    //                               |1   2     3      4                                    5     6           
                    //                               |2014 /     1/01   Avocat au Barreau de LA ROCHELLE    9     26 048,00
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*([^\t\r\n]*)");
                    break;
                case RegimesDeRetraite.CARPV:
                    if (texteNettoyé.IndexOf("CAISSE AUTONOME DE RETRAITES ET DE PRÉVOYANCE DES VÉTÉRINAIRES") > -1)
                    {
                        identifiantDebutTexte = @"CAISSE AUTONOME DE RETRAITES ET DE PRÉVOYANCE DES VÉTÉRINAIRES";
                    }
                    else
                    {
                        identifiantDebutTexte = @"CAISSE AUTONOME DE RETRAITE ET DE PREVOYANCE DES VETERINAIRES";
                    }
                    identifiantFinTexte = "Totaux";
                    //                              |2004 /      01/06  CARPIMKO         6     22,90
                    //                              |2001 /      01/01  Caf              6     10,67
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d+,\d{1})\s*([^\t\r\n]*)");
                    break;
                case RegimesDeRetraite.CAVOM:
                    // Three spellings are tried: a plain newline, a tab and newline, and an
                    // unaccented tab-and-newline version.
                    if (texteNettoyé.IndexOf("CAISSE D'ASSURANCE VIEILLESSE DES OFFICIERS MINISTÉRIELS,\nDES OFFICIERS PUBLICS ET DES COMPAGNIES JUDICIAIRES") > -1)
                    {
                        identifiantDebutTexte = "CAISSE D'ASSURANCE VIEILLESSE DES OFFICIERS MINISTÉRIELS,\nDES OFFICIERS PUBLICS ET DES COMPAGNIES JUDICIAIRES";
                    }
                    else if (texteNettoyé.IndexOf("CAISSE D'ASSURANCE VIEILLESSE DES OFFICIERS MINISTÉRIELS,\t\nDES OFFICIERS PUBLICS ET DES COMPAGNIES JUDICIAIRES") > -1)
                    {
                        identifiantDebutTexte = "CAISSE D'ASSURANCE VIEILLESSE DES OFFICIERS MINISTÉRIELS,\t\nDES OFFICIERS PUBLICS ET DES COMPAGNIES JUDICIAIRES";
                    }
                    else
                    {
                        identifiantDebutTexte = "CAISSE D'ASSURANCE VIEILLESSE DES OFFICIERS MINISTERIELS,\t\nDES OFFICIERS PUBLICS ET DES COMPAGNIES JUDICIAIRES";
                    }
                    identifiantFinTexte = "Totaux";
                    //                              |2012	Etudes de Notaires       9     22,4
                    //                              |2006	Avocat au Barreau de PARIS     9     7,8
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([0-9])\s*(\d+,\d{1})\s*([^\t\r\n]*)");
                    // The first alternative has no label, so its quarter digit is group 4. This
                    // second alternative adds a label and takes groups 7-13. DeterminerIndex
                    // detects it through group 7 and shifts it so the quarters land on group 11.
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([0-9])\s*(\d{1,3}[ \d{3}]*,\d{1})\s*([^\t\r\n]*)");
                    break;
                case RegimesDeRetraite.CAVEC:
                    if (texteNettoyé.IndexOf("CAISSE D'ASSURANCE VIEILLESSE DES EXPERTS-COMPTABLES\t\nET DES COMMISSAIRES AUX COMPTES") > -1)
                    {
                        identifiantDebutTexte = "CAISSE D'ASSURANCE VIEILLESSE DES EXPERTS-COMPTABLES\t\nET DES COMMISSAIRES AUX COMPTES";
                    }
                    else
                    {
                        identifiantDebutTexte = "CAISSE D'ALLOCATION VIEILLESSE DES EXPERTS-COMPTABLES\t\nET DES COMMISSAIRES AUX COMPTES";
                    }
                    identifiantFinTexte = "Totaux";
                    // If Cotisant libéral appears anywhere in the text, the labelled
                    // two-alternative pattern is chosen and _IsType2 is set, which moves CAVEC's
                    // quarters offset from 4 to 5.
                    if (texteNettoyé.IndexOf("Cotisant libéral") > -1)
                    {
                        //                              2014    /       /		/	    5	54 060,00	Expert comptable
                        // Cotisants libéraux
                        // Version 2 pour accepter un mix des patterns au lieu de 2 patterns différents pour les 2 situations
                        patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t([0-9])\s*(\d+,\d{1})\s*([^\t\r\n]*)");
                        // Yearless rows fill groups 8-13. DeterminerIndex reaches them through its
                        // group 8 test, giving shift 6, and reads quarters at group 11.
                        patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t([0-9])\s*(\d+,\d{1})\s*([^\t\r\n]*)");
                        _IsType2 = true;
                    }
                    else
                    {
                        // Maladie
                        //                               |2001   /	01/10    / Maladie                                              6	7 596,00
                        patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([0-9])\s*(\d+,\d{1})\s*([^\t\r\n]*)");
                    }
                    break;
                case RegimesDeRetraite.IRCANTEC: 
                    // Three spellings of the two-line heading are tried, accented with a tab and
                    // newline first.
                    if (texteNettoyé.IndexOf("RETRAITE COMPLÉMENTAIRE DES AGENTS NON TITULAIRES DE L'ÉTAT\t\nET DES COLLECTIVITÉS PUBLIQUES ET DES ÉLUS LOCAUX") > -1)
                    {
                        identifiantDebutTexte = "RETRAITE COMPLÉMENTAIRE DES AGENTS NON TITULAIRES DE L'ÉTAT\t\nET DES COLLECTIVITÉS PUBLIQUES ET DES ÉLUS LOCAUX";
                    }
                    else if (texteNettoyé.IndexOf("RETRAITE COMPLÉMENTAIRE DES AGENTS NON TITULAIRES DE L'ÉTAT\nET DES COLLECTIVITÉS PUBLIQUES ET DES ÉLUS LOCAUX") > -1)
                    {
                        identifiantDebutTexte = "RETRAITE COMPLÉMENTAIRE DES AGENTS NON TITULAIRES DE L'ÉTAT\nET DES COLLECTIVITÉS PUBLIQUES ET DES ÉLUS LOCAUX";
                    }
                    else
                    {
                        identifiantDebutTexte = "RETRAITE COMPLEMENTAIRE DES AGENTS NON TITULAIRES DE L'ETAT\t\nET DES COLLECTIVITES PUBLIQUES ET DES ELUS LOCAUX";
                    }
                    identifiantFinTexte = "TOTAL DES POINTS IRCANTEC";
                    // The end marker chooses the layout. With TOTAL DES POINTS IRCANTEC, rows have
                    // two numeric columns. Otherwise TOTAUX DES POINTS IRCANTEC closes the
                    // section, a looser pattern splits each row into free fields, and _IsType2 is
                    // set, although DeterminerIndex only consults it for CAVEC.
                    if (texteNettoyé.IndexOf(identifiantFinTexte) > -1)
                    {
                        //                         |!   2     3       4            5           6
                        //                         |2007  01/07    31/07       4 882	       28
                        patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\r\n]*)\t([\d| ]+)\t([\d| ]+)");
                        // The first alternative fills groups 1-6 and this yearless one fills
                        // groups 7-11. RemplirPointsAnneeDeCarriere sums the groups at indexType+6
                        // and indexType+7 into PointsAutres.
                        patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\r\n]*)\t([\d| ]+)\t([\d| ]+)");
                    }
                    else
                    {
                        identifiantFinTexte = "TOTAUX DES POINTS IRCANTEC";
                        //                         |!   2     3       4            5           6               7               8
                        //                         |1987 17/10  31/10  Sal t file 9 200 32 83,00 5	                Délégué
                        patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\s*([^\t\r\n]*)");
                        // Each free field runs up to the next tab or line break, so which field a
                        // value falls into depends on how the row is divided by tabs.
                        patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\s*([^\t\r\n]*)");
                        _IsType2 = true;
                    }
                    break;
                case RegimesDeRetraite.MSA:
                    // The MSA section starts at a two-line heading naming both the basic and the
                    // complementary non-salaried agricultural schemes.
                    if(texteNettoyé.IndexOf("RETRAITE DE BASE DES NON SALARIÉS AGRICOLES\t\nRETRAITE COMPLÉMENTAIRE OBLIGATOIRE DES NON SALARIÉS AGRICOLES") > -1)
                    {
                        identifiantDebutTexte = "RETRAITE DE BASE DES NON SALARIÉS AGRICOLES\t\nRETRAITE COMPLÉMENTAIRE OBLIGATOIRE DES NON SALARIÉS AGRICOLES";
                    } 
                    else 
                    {
                        identifiantDebutTexte = "RETRAITE DE BASE DES NON SALARIES AGRICOLES\t\nRETRAITE COMPLEMENTAIRE OBLIGATOIRE DES NON SALARIES AGRICOLES";
                    }
                    // The first TOTAL after the heading, then the next five-star run, closes the
                    // section.
                    identifiantFinTexte = "TOTAL";

                    // 1960 01/03   Chef d'exploitation 2
                    //                                                            |1960	01/03	/	                           Chef d'exploitation	        	2
                    patternLigneRdC.Append(@"([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)(?:\r\n|\r|\n) (\d+)\t(\d+)");
                    //                                                            |1969	01/03	/	                           Chef d'exploitation	        0	275,00
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t(\d{1})(?:\r\n|\r|\n)(?:\t| )(\d+)\t([\d| ]+)");
                    // Groups 14-19: year, dates, label and a one-digit quarter count, with a
                    // number on the next line after a space.
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t(\d{1})(?:\r\n|\r|\n) (\d+)");
                    // Groups 20-24: the same row without the continuation line. The year groups 1,
                    // 7, 14, 20 and 25 are those listed for MSA in ExtraireCarrierePL_SSI_MSA.
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t(\d{1})");
                    // Patterns jusqu'à 2006
                    //                                                             |3104946	1938	1/1	à		             Aide familial	             2	RETRAITE DE BASE DES NON SALARIES AGRICOLES	1938, 1938
                    patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\s*(\d+)");
                    //»»»	                                                        |2/1	1/1	à		          Donnée de sociétés II CAE		5 521 415		 Salarié	                                2	595	
                    patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t(\d{1})\s*(\d+)\t(\d+)");
                    // Groups 36-40: a yearless row with dates, label, quarter digit and one
                    // number. ObtenirIndexLigneDeCarriereMSA maps group 36 to type 35, so type+1
                    // and type+2 are the dates.
                    patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)\t(\d{1})\s*(\d+)");
                    // Groups 41-43: yearless rows with only dates and a label. They convert with 0
                    // quarters and no points.
                    patternLigneRdC.Append(@"|([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\t([^\t\r\n]*)");
                    break;
                default:
                    // This sentinel makes ExtraireToutesCarrieresPL_SSI_MSA skip every scheme that
                    // has no case above.
                    identifiantDebutTexte = @"NON TRAITE";
                    identifiantFinTexte = "NON TRAITE";
                    break;
            }
        }
        /// <summary>
        /// Finds the base-career heading by trying known wordings in a fixed order, accented ones
        /// first, and returns its position. The order matters because the last wording tried is a
        /// prefix of several earlier ones. For some wordings, the ref end marker is also changed
        /// from the caller's TOTAL to Total trimestres régime général.
        /// </summary>
        private int ObtenirIndexDebutReleveDeCarriere(string texteNettoyé, ref string identifiantFinTexte)
        {
            string identifiantDebutCarrière = string.Empty;
            if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS DU PRIVÉ, SALARIÉS AGRICOLES") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS DU PRIVÉ, SALARIÉS AGRICOLES";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS, SALARIÉS AGRICOLES") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS, SALARIÉS AGRICOLES";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS, TRAVAILLEURS INDÉPENDANTS") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS, TRAVAILLEURS INDÉPENDANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS DU PRIVÉ, ARTISANS OU COMMERCANTS") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS DU PRIVÉ, ARTISANS OU COMMERCANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS DU PRIVÉ, SALARIÉS AGRICOLES,\t\nTRAVAILLEURS INDÉPENDANTS") > -1)
            {
                identifiantDebutCarrière = "RETRAITE DE BASE DES SALARIÉS DU PRIVÉ, SALARIÉS AGRICOLES,\t\nTRAVAILLEURS INDÉPENDANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS DU SECTEUR PRIVÉ") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS DU SECTEUR PRIVÉ";
                // This wording's section closes at the quarter-total row instead of at TOTAL.
                identifiantFinTexte = @"Total trimestres régime général";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS AGRICOLES") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS AGRICOLES";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLE") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLE";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES, SALARIES AGRICOLES") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIES, SALARIES AGRICOLES";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES, TRAVAILLEURS INDEPENDANTS") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIES, TRAVAILLEURS INDEPENDANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES DU PRIVE, ARTISANS OU COMMERCANTS") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIES DU PRIVE, ARTISANS OU COMMERCANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLES,\t\nTRAVAILLEURS INDEPENDANTS") > -1)
            {
                identifiantDebutCarrière = "RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLES,\t\nTRAVAILLEURS INDEPENDANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES DU SECTEUR PRIVE") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIES DU SECTEUR PRIVE";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES ARTISANS OU COMMERCANTS") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES ARTISANS OU COMMERCANTS";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS DU RÉGIME GÉNÉRAL\t\nDE SÉCURITE SOCIALE") > -1)
            {
                identifiantDebutCarrière = "RETRAITE DE BASE DES SALARIÉS DU RÉGIME GÉNÉRAL\t\nDE SÉCURITE SOCIALE";
                identifiantFinTexte = @"Total trimestres régime général";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIES DU REGIME GENERAL\t\nDE SECURITE SOCIALE") > -1)
            {
                identifiantDebutCarrière = "RETRAITE DE BASE DES SALARIES DU REGIME GENERAL\t\nDE SECURITE SOCIALE";
                identifiantFinTexte = @"Total trimestres régime général";
            }
            else if (texteNettoyé.IndexOf("RETRAITE DE BASE DES SALARIÉS DU PRIVÉ") > -1)
            {
                identifiantDebutCarrière = @"RETRAITE DE BASE DES SALARIÉS DU PRIVÉ";
            }
            // Uses the same culture-sensitive comparison as the other section lookups.
            return identifiantDebutCarrière.Length == 0 ? -1 : texteNettoyé.IndexOf(identifiantDebutCarrière, StringComparison.CurrentCulture);
        }
        /// <summary>
        /// Cuts the base-career section and matches every row form inside it. The section ends at
        /// the first five-star run after the end marker. It is dropped completely when the
        /// statement says, before that marker, that the data could not be returned or are not
        /// available.
        /// </summary>
        public MatchCollection ExtraireLignesReleveDeCarriere(string texteNettoyé)
        {
            try
            {
                // Despite its name, this variable carries the end marker: TOTAL, unless the
                // heading lookup replaces it.
                string identifiantDebutCarrière = "TOTAL";
                // The ref argument may come back as Total trimestres régime général.
                int indexDebutDeCarriere = this.ObtenirIndexDebutReleveDeCarriere(texteNettoyé, ref identifiantDebutCarrière);
                if (indexDebutDeCarriere < 0)
                {
                    return Regex.Matches("", "");
                }
                // On recherche la fin du paragraphe relatif à la carrière
                int indexFinCarriere = texteNettoyé.IndexOf(identifiantDebutCarrière, indexDebutDeCarriere, StringComparison.CurrentCulture);
                if (indexFinCarriere > -1)
                {
                    // A notice counts only when it lies strictly after the heading and before the
                    // end marker. A notice placed after the marker leaves the section intact.
                    if ((texteNettoyé.IndexOf("n'ont pu vous être restituées", indexDebutDeCarriere, StringComparison.CurrentCulture) > indexDebutDeCarriere
                        && texteNettoyé.IndexOf("n'ont pu vous être restituées", indexDebutDeCarriere, StringComparison.CurrentCulture) < indexFinCarriere)
                        || (texteNettoyé.IndexOf("n'ont pas pu être restituées", indexDebutDeCarriere, StringComparison.CurrentCulture) > indexDebutDeCarriere
                        && texteNettoyé.IndexOf("n'ont pas pu être restituées", indexDebutDeCarriere, StringComparison.CurrentCulture) < indexFinCarriere)
                        || (texteNettoyé.IndexOf("ne sont pas disponibles", indexDebutDeCarriere, StringComparison.CurrentCulture) > indexDebutDeCarriere
                        && texteNettoyé.IndexOf("ne sont pas disponibles", indexDebutDeCarriere, StringComparison.CurrentCulture) < indexFinCarriere)
                        )
                    {
                        texteNettoyé = string.Empty;
                    }
                    else
                    {
                        // The section extends past the end marker to the next five-star run, so
                        // the total rows are included in the matched text.
                        indexFinCarriere = texteNettoyé.IndexOf("*****", indexFinCarriere, StringComparison.CurrentCulture);
                        if (indexFinCarriere > -1)
                        {
                            texteNettoyé = texteNettoyé.Substring(indexDebutDeCarriere, indexFinCarriere - indexDebutDeCarriere);
                        }
                        else
                        {
                            texteNettoyé = string.Empty;
                        }
                    }
                }
                else
                {
                    texteNettoyé = string.Empty;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtraireLignesReleveDeCarriere() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }

            // Absolute group numbers: 1-8, 9-16, 17-23, 24-31, 32-39 and 40-47 belong to
            // alternatives that start with a year; 48-53, 54-59, 60-63 and 64-66 belong to
            // alternatives without one. ObtenirIndexLigneDeCarriere and the year list in
            // TraitementCarriere depend on these numbers, so any change to the alternatives must
            // update both.
            StringBuilder patternLigneRdC = new StringBuilder();
            //                  |1   2     3       Données de sociétés III - CAE         2   450,00
            //                  |*   3     4       Rattrachage des cotisations RSI octroyées               1   0
            patternLigneRdC.Append(
                "\\s*([0-9]{4,4})\\s*([0-9]{2}/[0-9]{2}|/)\\t([0-9]{2}/[0-9]{2}|/)\\s*([^\\t\\r\\n]*)\\s*([^\\t\\r\\n]*)\\t([\\d| ]+)\\t(FRF|€)(?:\\s*)([0-9])");
            //                  |3104946	1938	1/1	à			Aide familial	            2	RETRAITE DE BASE DES NON SALARIES AGRICOLES	1938, 1938
            patternLigneRdC.Append(@"|\s*([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\t([\d| ]+)\s*(FRF|€)(?:\s*)([0-9])");
            //                  |2009   IMPOTS SUR LES REVENUS PROFESSIONNELS     188,00	3.87	|FRF |3	RETRAITE DE BASE DES SALARIES, SALARIES AGRICOLES,	 l'Assurance retraite
            //                  |2014	SECURITE SOCIALE          VIEILLESSE	7 008,00	3.88	|€   |3	RETRAITE DE BASE DES SALARIÉS DU RÉGIME GÉNÉRAL DE SÉCURITÉ SOCIALE	 l'Assurance retraite
            //                  |1982	Salarié G P	8,170.00	A	4
            //                  |1985	Sal artis	314,00	B	1	Travailleurs indépendants	Artisan
            //                  |2011	Etudes de Notaires	12 095,00	FRF	5	RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLES,	 /
            patternLigneRdC.Append(@"|\s*([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\t(FRF|€)(?:\s*)([0-9])");
            //                  |1971	M  *	3,000.00	A	2	Chômage et assimilé	Chômage et assimilé
            patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*()()()(?:\s*)([0-9])");
            //                  |1966	Sal pieces	1 316,00	MA	4	l'Assurance retraite	   +
            patternLigneRdC.Append(@"|([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)()()(?:\s*)([0-9])");
            //                  |1947	Sal an 1/4 +	1 008,00	MA
            //                  |1947	Sal an 1/4 +	1 008,00	A
            patternLigneRdC.Append(@"|\s*([0-9]{4,4})\s*([0-9]{2}/[0-9]{2}|/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\t()(a)(?:\s*)([0-9])");
            // Distinction des différentes années réelles partial quarter + référençable de  
            //                  	|2015	31/06	/		            Chômage	                                                                     0	37 642,00	Chômage et assimilé	Chômage et assimilé	2		
            //                  	|2015	01/05	01/07		        Salarié          	                                                         2	12 419,00	FRF	                5     4        RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLES,	 l'Assurance retraite
            patternLigneRdC.Append(@"|\s*([0-9]{2}/[0-9]{2}|(?<=\t)/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\t([\d| ]+)\t(FRF|€)");
            //                  |2010	Salarié Informatique	24 075,00€	5	RETRAITE DE BASE DES SALARIES DU PRIVE, ARTISANS OU COMMERCANTS	 Volontaire
            patternLigneRdC.Append(@"|\s*([0-9]{2}/[0-9]{2}|(?<=\t)/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)\s*([^\t\r\n]*)\t([\d| ]+)\s*(FRF|€)");
            // Lignes de chômage de l'Assurance retraite
            patternLigneRdC.Append(@"|\s*([0-9]{2}/[0-9]{2}|(?<=\t)/)\t([0-9]{2}/[0-9]{2}|/)\s*( l'Assurance retraite)\s*(Chômage)");
            //                  |31/12  /	Chômage	                                            22       0.65	   € 3.42	 01/12/1996	Chômage et assimilé	SANS EMPLOYEUR		0	RETRAITE DE BASE DES SALARIES DU PRIVE, SALARIES AGRICOLES,	 l'Assurance retraite
            patternLigneRdC.Append(@"|\s*([0-9]{2}/[0-9]{2}|(?<=\t)/)\t([0-9]{2}/[0-9]{2}|/)\s*([^\t\r\n]*)");
            // Fin de la carrière de PL avec 5 étoiles
            //                  |*****
            patternLigneRdC.Append(@"|\*{5}");
            // Non pertinent car on ne lit pas les points des régimes
            patternLigneRdC.Append(@"|X297A00");

            // The empty groups () in some alternatives keep the offsets aligned with the first
            // form. Relative to the year group, +4 is the employer, and +5, +6 and +7 are the
            // amount, currency and quarter columns. Where a form has no such column, the group is
            // simply empty.
            return Regex.Matches(texteNettoyé, patternLigneRdC.ToString());
        }
        /// <summary>
        /// Requires a loaded path; ExtraireTexteNettoyé decides whether the PDF or the image path
        /// supplies the text.
        /// </summary>
        public Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireCarriere()
        {
            string texteNettoyé = this.ExtraireTexteNettoyé();
            return this.TraitementCarriere(texteNettoyé);
        }
        /// <summary>
        /// Chooses the career entry that a points row is added to. The preferred acronym comes from
        /// the row text: CHOMAGE, SA_MSA for ENTREPRISES AGRICOLES, otherwise RG. If that key is
        /// missing for the year, RG, then SA_MSA, then CHOMAGE are tried. If still nothing is
        /// found, an entry is created. Example: year 1990, a CHOMAGE row and only (1990, RG) stored
        /// returns the RG key.
        /// </summary>
        private Tuple<int, string> ObtenirTupleAModifier(int annéeCourante, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, Match m)
        {
            Tuple<int, string> tupleRecherché;

            if (m.Value.Contains("CHOMAGE"))
            {
                tupleRecherché = new Tuple<int, string>(annéeCourante, "CHOMAGE");
            }
            else if (m.Value.Contains("ENTREPRISES AGRICOLES"))
            {
                tupleRecherché = new Tuple<int, string>(annéeCourante, "SA_MSA");
            }
            else
            {
                tupleRecherché = new Tuple<int, string>(annéeCourante, "RG");
            }
            // The fallback runs only when the preferred key is missing. Its last attempt is
            // CHOMAGE even for a row that does not contain that word.
            if (!carrière.ContainsKey(tupleRecherché))
            {
                tupleRecherché = new Tuple<int, string>(annéeCourante, "RG");
                if (!carrière.ContainsKey(tupleRecherché))
                {
                    tupleRecherché = new Tuple<int, string>(annéeCourante, "SA_MSA");
                }
                if (!carrière.ContainsKey(tupleRecherché))
                {
                    tupleRecherché = new Tuple<int, string>(annéeCourante, "CHOMAGE");
                }
            }
            // The dictionary is changed here: a new entry with only the year and acronym set is
            // added, CHOMAGE for a CHOMAGE row and RG otherwise.
            if (!carrière.ContainsKey(tupleRecherché))
            {
                if (m.Value.Contains("CHOMAGE"))
                {
                    tupleRecherché = new Tuple<int, string>(annéeCourante, "CHOMAGE");
                    carrière.Add(
                    tupleRecherché,
                    new AnneeCarriere()
                    {
                        Annee = annéeCourante,
                        Regime = new Regime()
                        {
                            Acronyme = "CHOMAGE",
                        }
                    });
                }
                else
                {
                    tupleRecherché = new Tuple<int, string>(annéeCourante, "RG");
                    carrière.Add(
                    tupleRecherché,
                    new AnneeCarriere()
                    {
                        Annee = annéeCourante,
                        Regime = new Regime()
                        {
                            Acronyme = "RG",
                        }
                    });
                }
            }
            return tupleRecherché;
        }
        /// <summary>
        /// Returns the offset from indexTypeLigne to the combined Agirc-Arrco column, which is 2
        /// unless a layout flag applies. For 2023, type 2 also sets indexTC to 5, so a row of that
        /// type reads the combined value at group 6 and the TC value at group 7. With both flags
        /// false, the result is 2 and both ref values are left unchanged.
        /// </summary>
        private int ObtenirIndexAgircArrco(bool version2021, bool version2023, ref int indexTypeLigne, ref int indexTC)
        {
            int indexAgircArrco = 2;
            if (version2021)
            {
                indexAgircArrco = 2;
                switch (indexTypeLigne)
                {
                    case 1:
                        indexAgircArrco = 3;
                        break;
                    case 8:
                        indexAgircArrco = 4;
                        break;
                    case 16:
                        indexAgircArrco = 2;
                        break;
                }
                // For 2021 the type is moved by 3 after the switch, so the cases match the type
                // before the shift. Example: type 8 gives offset 4, and the caller then reads
                // group 11 + 4 = 15.
                indexTypeLigne = indexTypeLigne + 3;
            }
            if (version2023)
            {
                indexAgircArrco = 2;
                switch (indexTypeLigne)
                {
                    case 2:
                        indexAgircArrco = 4;
                        indexTC = 5;
                        break;
                    case 9:
                        indexAgircArrco = 4;
                        break;
                    case 14:
                        indexAgircArrco = 4;
                        break;
                    case 20:
                        indexAgircArrco = 2;
                        break;
                    case 23:
                        indexAgircArrco = 2;
                        break;
                    default:
                        break;
                }
            }

            return indexAgircArrco;
        }

        /// <summary>
        /// Ajoute les points Arrcoe et Agircs à la carrière
        /// </summary>
        protected void AjouterPointsComplementaireCarriere(int annéeCourante, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, Match m, bool version2021, int indexTypeLigne, bool version2023)
        {
            try
            {
                Tuple<int, string> tupleRecherché = this.ObtenirTupleAModifier(annéeCourante, carrière, m);
                int indexTC = 0;
                // indexTypeLigne is passed by reference and may come back shifted by 3 for the
                // 2021 layout. Every later group read uses the shifted value.
                int indexAgircArrco = this.ObtenirIndexAgircArrco(version2021, version2023, ref indexTypeLigne, ref indexTC);
                // Cherche uniquement des points dans la zone Points AGIRC-ARRCO
                double pointsAgircArrco = ConversionHelper.ConvertStringToDouble(m.Groups[indexTypeLigne + indexAgircArrco].Value);
                // Values of zero or below are not added to the combined total.
                if (pointsAgircArrco > 0)
                {
                    carrière[tupleRecherché].PointsAgircArrco += pointsAgircArrco;
                }
                if (version2023)
                {
                    // Before 2019 the combined value is also counted as Arrco points.
                    if (carrière[tupleRecherché].Annee < 2019)
                    {
                        carrière[tupleRecherché].PointsArrco += pointsAgircArrco;
                    }
                    if (indexTC > 0)
                    {
                        double pointsAgircTC = ConversionHelper.ConvertStringToDouble(m.Groups[indexTypeLigne + indexTC].Value);
                        // The TC share is split off and both shares are divided by the same
                        // constant. The combined value added above is then removed from
                        // PointsAgircArrco, and from PointsArrco before 2019. Example: 100
                        // combined with 30 TC gives TB = 70 / 0.347791548 ≈ 201.27 and TC = 30 /
                        // 0.347791548 ≈ 86.26, with no net change to the combined total.
                        double pointsAgircTB = (pointsAgircArrco - pointsAgircTC) / 0.347791548;
                        pointsAgircTC /= 0.347791548;
                        carrière[tupleRecherché].PointsAgircTC += pointsAgircTC;
                        carrière[tupleRecherché].PointsAgircTB += pointsAgircTB;
                        // Retraits pour éviter de doubler les points Arrco et Agirc
                        if (carrière[tupleRecherché].Annee < 2019)
                        {
                            carrière[tupleRecherché].PointsArrco -= pointsAgircArrco;
                        }
                        carrière[tupleRecherché].PointsAgircArrco -= pointsAgircArrco;
                    }
                    // EstCadre depends on the entry's accumulated TC total, so an earlier row can
                    // already have caused it to be set.
                    if (carrière[tupleRecherché].PointsAgircTC > 0)
                    {
                        carrière[tupleRecherché].EstCadre = true;
                    }
                }
                else
                {
                    AjouterPointsComplementaireVersionAnterieures(tupleRecherché, annéeCourante, carrière, m, version2021, indexTypeLigne);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtraireCarriere() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                // A failure clears FormatValide before the exception reaches TraitementCarriere,
                // which clears it again and rethrows.
                this.FormatValide = false;
                throw;
            }
        }
        /// <summary>
        /// Reads Arrco points from the first column after the type index, then branches on the
        /// year. From 2019, the combined column is handed to AjouterPointsArrcoVersionAnterieures.
        /// Before 2019, the next two columns are read as the TB and TC integers.
        /// </summary>
        private void AjouterPointsComplementaireVersionAnterieures(Tuple<int, string> tupleRecherché, int annéeCourante, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, Match m, bool version2021, int indexTypeLigne)
        {
            // On rows that start with a year, this is the column just after the year. On yearless
            // rows it is the first captured column, because those types are numbered one below
            // their first group.
            double pointsArrco = ConversionHelper.ConvertStringToDouble(m.Groups[indexTypeLigne + 1].Value);
            if (pointsArrco > 0)
            {
                carrière[tupleRecherché].PointsArrco += pointsArrco;
            }
            if (annéeCourante >= 2019)
            {
                AjouterPointsArrcoVersionAnterieures(tupleRecherché, carrière, m, version2021, indexTypeLigne);
            }
            else
            {
                // A fr-FR culture whose group separator is replaced by a plain space lets
                // AllowThousands read 1 406 as 1406. Values with a decimal comma fail TryParse and
                // are skipped.
                System.Globalization.CultureInfo CIF = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR");
                CIF.NumberFormat.NumberGroupSeparator = " ";
                if (int.TryParse(m.Groups[indexTypeLigne + 2].Value, System.Globalization.NumberStyles.AllowThousands, CIF, out int tb))
                {
                    carrière[tupleRecherché].PointsAgircTB += tb;
                }
                if (int.TryParse(m.Groups[indexTypeLigne + 3].Value, System.Globalization.NumberStyles.AllowThousands, CIF, out int tc))
                {
                    carrière[tupleRecherché].PointsAgircTC += tc;
                }
            }
            // Checks the entry's running totals, so any earlier row with TB or TC points keeps it
            // marked as executive.
            if (carrière[tupleRecherché].PointsAgircTB > 0 || carrière[tupleRecherché].PointsAgircTC > 0)
            {
                carrière[tupleRecherché].EstCadre = true;
            }
        }
        /// <summary>
        /// Picks the combined column from the row's type in the 2019 numbering. Types 1-30 are
        /// four-column rows read at +4, types 31-54 are three-column rows read at +3, and types 55
        /// and above are two-column rows read at +2; in each case this is the last points column.
        /// Example: type 31 reads group 34.
        /// </summary>
        private void AjouterPointsArrcoVersionAnterieures(Tuple<int, string> tupleRecherché, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, Match m, bool version2021, int indexTypeLigne)
        {
            double pointsAgircArrco = 0;
            // With version2021, only the shifted types 11, 4 and 19 are recognised, which are 8, 1
            // and 16 plus the shift of 3 applied in ObtenirIndexAgircArrco.
            if ((version2021 && indexTypeLigne == 11) || (!version2021 && indexTypeLigne >= 1 && indexTypeLigne < 31))
            {
                pointsAgircArrco = ConversionHelper.ConvertStringToDouble(m.Groups[indexTypeLigne + 4].Value);
            }
            else if ((version2021 && indexTypeLigne == 4) || (!version2021 && indexTypeLigne >= 31 && indexTypeLigne < 55))
            {
                pointsAgircArrco = ConversionHelper.ConvertStringToDouble(m.Groups[indexTypeLigne + 3].Value);
            }
            else if ((version2021 && indexTypeLigne == 19) || (!version2021 && indexTypeLigne >= 55))
            {
                pointsAgircArrco = ConversionHelper.ConvertStringToDouble(m.Groups[indexTypeLigne + 2].Value);
            }
            if (!version2021 && indexTypeLigne < 55 && pointsAgircArrco > 0)
            {
                carrière[tupleRecherché].PointsAgircArrco += pointsAgircArrco;
            }
        }
        /// <summary>
        /// Builds one AnneeCarriere from text fields taken from a match. Dates are parsed with
        /// DateTime.TryParse under the current culture, so dd/MM/yyyy strings need a culture that
        /// puts the day first. Quarters that fail int.TryParse become 0.
        /// </summary>
        private AnneeCarriere RemplirAnneeDeCarriere(int annee, string sDateDebut, string sDateFin, string sRegime, string sEmployeur, string sSalaireAnnuel, string sMonnaie, string sNbTrimestres)
        {
            try
            {
                AnneeCarriere anneeDeCarriere = null;
                DateTime dateDebut = DateTime.MinValue;
                DateTime dateFin = DateTime.MinValue;

                anneeDeCarriere = new AnneeCarriere()
                {
                    Annee = annee,
                };
                // On failure TryParse sets the output to DateTime.MinValue, so an empty date from
                // a slash column becomes MinValue, which the merge methods treat as unset.
                DateTime.TryParse(sDateDebut, out dateDebut);
                anneeDeCarriere.DateDebut = dateDebut;
                DateTime.TryParse(sDateFin, out dateFin);
                anneeDeCarriere.DateFin = dateFin;
                anneeDeCarriere.Employeur = sEmployeur;
                // Agricultural rows described as salaried activity are moved to SA_MSA. This
                // applies only when the caller passes exactly MSA; the MSA converter may already
                // pass MSA_AF or a similar acronym.
                if(sRegime == "MSA")
                {
                    if(sEmployeur == "Activité salariée" || sEmployeur == "ACTIVITÉ SALARIÉ")
                    {
                        sRegime = "SA_MSA";
                    }
                }
                // These three acronyms are kept as given. All others go through
                // EnumHelper.GetValueFromLibelleRIS and are stored as the name of the resulting
                // RegimesDeRetraite value.
                if(sRegime == "SSICO" || sRegime == "SSIART" || sRegime == "CARCDSF-CD")
                {
                    anneeDeCarriere.Regime = new Regime()
                    {
                        Acronyme = sRegime
                    };
                }
                else
                {
                    anneeDeCarriere.Regime = new Regime()
                    {
                        Acronyme = EnumHelper.GetValueFromLibelleRIS<RegimesDeRetraite>(sRegime).ToString()
                    };
                }
                // Spaces are removed first, so 12 419,00 becomes 12419,00, and a newline is
                // appended before the text is passed to ConversionHelper.ConvertStringToDouble.
                double revenusAnnuel = ConversionHelper.ConvertStringToDouble($"{System.Text.RegularExpressions.Regex.Replace(sSalaireAnnuel, @" ", "")}\n");
                anneeDeCarriere.RevenusAnnuel = revenusAnnuel;
                anneeDeCarriere.Monnaie = EnumHelper.GetValueFromLibelleRIS<Welvovo.Model.Entity.Monnaies>(sMonnaie);
                int.TryParse(sNbTrimestres, out int nbTrimestres);
                anneeDeCarriere.Trimestres = nbTrimestres;
                // IRCANTEC rows skip the employer-based reclassification, so they keep the
                // IRCANTEC acronym that TraiterCarrieesIrcantec looks for.
                if(anneeDeCarriere.Regime.Acronyme != "IRCANTEC")
                {
                    this.DeterminerRegimesAutresSituations(anneeDeCarriere);
                }
                
                return anneeDeCarriere;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.RemplirAnneeDeCarriere() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Uses substring tests on the employer text. The first test only flags possible
        /// assimilated quarters. Example: Chômage et assimilé sets that flag and then receives the
        /// acronym CHOMAGE.
        /// </summary>
        private void DeterminerRegimesAutresSituations(AnneeCarriere anneeDeCarriere)
        {
            if (anneeDeCarriere.Employeur.Contains("Chômage et assimilé")
                        || anneeDeCarriere.Employeur.Contains("Chômage")
                        || anneeDeCarriere.Employeur.Contains("Chomage")
                        || anneeDeCarriere.Employeur.Contains("Trimestres assimilés")
                        || anneeDeCarriere.Employeur.Contains("Maladie, maternité, accident du travail")
                        || anneeDeCarriere.Employeur.Contains("Maladie,AT ou invalidité")
                        || anneeDeCarriere.Employeur.Contains("Militaire, guerre")
                        || anneeDeCarriere.Employeur.Contains("Service militaire")
                        || anneeDeCarriere.Employeur.Contains("Service national")
                        || anneeDeCarriere.Employeur.Contains("Assurance vieillesse des parents au foyer")
                        || anneeDeCarriere.Employeur.Contains("Allocation vieillesse des parents au foyer")
                        || anneeDeCarriere.Employeur.Contains("ALLOCATION POUR JEUNE ENFANT")
                        || anneeDeCarriere.Employeur.Contains("ALLOCATION PARENTALE D'ÉDUCATION")
                        || anneeDeCarriere.Employeur.Contains("COMPLÉMENT FAMILIAL")
                        || anneeDeCarriere.Employeur.Contains("Trimestres rachat RSI"))
            {
                anneeDeCarriere.PossedePotentiellementTrimestresAssimiles = true;
            }
            // AF is assigned before the chain runs, so a text matching both this test and a chain
            // entry ends up with the chain's acronym.
            if (anneeDeCarriere.Employeur.Contains("Trimestres équivalents"))
            {
                anneeDeCarriere.Regime.Acronyme = "AF";
            }
            // The chain is ordered: unemployment, then sickness, service, parent-at-home and
            // buy-back. The bare Maladie test also catches any other text containing that word,
            // without setting the assimilated flag.
            if (anneeDeCarriere.Employeur.Contains("Chômage et assimilé")
                        || anneeDeCarriere.Employeur.Contains("Chômage")
                        || anneeDeCarriere.Employeur.Contains("Chomage")
                        || anneeDeCarriere.Employeur.Contains("Trimestres assimilés")) { anneeDeCarriere.Regime.Acronyme = "CHOMAGE"; }
            else if (anneeDeCarriere.Employeur.Contains("Maladie, maternité, accident du travail")
                        || anneeDeCarriere.Employeur.Contains("Maladie,AT ou invalidité")
                        || anneeDeCarriere.Employeur.Contains("Maladie")) { anneeDeCarriere.Regime.Acronyme = "MALADIE"; }
            else if (anneeDeCarriere.Employeur.Contains("Militaire, guerre")
                        || anneeDeCarriere.Employeur.Contains("Service militaire")
                        || anneeDeCarriere.Employeur.Contains("Service national")) { anneeDeCarriere.Regime.Acronyme = "SERVICE"; }
            else if (anneeDeCarriere.Employeur.Contains("Assurance vieillesse des parents au foyer")
                        || anneeDeCarriere.Employeur.Contains("Allocation vieillesse des parents au foyer")
                        || anneeDeCarriere.Employeur.Contains("ALLOCATION POUR JEUNE ENFANT")
                        || anneeDeCarriere.Employeur.Contains("ALLOCATION PARENTALE D'ÉDUCATION")
                        || anneeDeCarriere.Employeur.Contains("COMPLÉMENT FAMILIAL")) { anneeDeCarriere.Regime.Acronyme = "AVPF"; }
            else if (anneeDeCarriere.Employeur.Contains("Trimestres rachat RSI")) { anneeDeCarriere.Regime.Acronyme = "RACHAT_TX_DUREE"; }
        }
        /// <summary>
        /// Sets indexType, the shift that converts first-alternative group numbers into those of
        /// the alternative that matched, and indexTrim, the offset of the quarters column. A
        /// non-empty group 1 means the first alternative, with shift 0. Groups 6, 7 and 8 start
        /// later alternatives and give shifts 4, 5 and 6. Example: a yearless SSI row reads its
        /// dates at groups 6-7, its label at 8 and its points at 9.
        /// </summary>
        private void DeterminerIndex(Match ligneRdC, RegimesDeRetraite regEnum, ref int indexType, ref int indexTrim)
        {
            indexType = 0;
            if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value))
            {
                // RG PL SSICO
                indexType = 0;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[6].Value))
            {
                // SSIART
                indexType = 4;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[7].Value))
            {
                // AGIART
                indexType = 5;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[8].Value))
            {
                // MSA
                indexType = 6;
            }
            
            // The default offset of 5 suits patterns that have a year, start, end and label before
            // the quarter digit.
            indexTrim = 5;
        
            // Schemes whose pattern has no label read quarters at offset 4. Where a labelled
            // second alternative exists, its shift of 5 is changed to 6 with offset 5, so that
            // with a year at group 7 the quarters land on group 11.
            switch (regEnum)
            {
                case RegimesDeRetraite.CIPAV:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CARPIMKO:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CARMF:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CNBF:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CPRN:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CARPV:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CAVOM:
                    indexTrim = 4;
                    if (indexType == 5) // AGIART
                    {
                        // Gérer la différence CAVOM pour AGIART
                        indexType = 6;
                        indexTrim = 5;
                    }
                    break;
                case RegimesDeRetraite.CAVEC:
                    indexTrim = 4;
                    if (indexType == 5) // AGIART
                    {
                        // Gérer la différence CAVOM pour AGIART
                        indexType = 6;
                        indexTrim = 5;
                    }
                    break;
                case RegimesDeRetraite.CAVAMAC:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.CAVP:
                    indexTrim = 4;
                    if (indexType == 5) // AGIART
                    {
                        // Gérer la différence CAVOM pour AGIART
                        indexType = 6;
                        indexTrim = 5;
                    }
                    break;
                case RegimesDeRetraite.CARCDSF:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.IRCANTEC:
                    indexTrim = 5;
                    break;
                case RegimesDeRetraite.MSA:
                    indexTrim = 5;
                    break;
                default:
                    break;
            }
            // CAVEC's labelled layout places the quarter digit one group later: group 5 on rows
            // with a year, and group 11 on yearless rows with shift 6.
            if (regEnum ==  RegimesDeRetraite.CAVEC && this._IsType2)
            {
                indexTrim = indexTrim + 1;
            }
        }
        /// <summary>
        /// Converts one scheme row. The year comes from the caller, or from group 1 when the caller
        /// passes 0. Dates are completed with that year. Income is fixed at 0 and currency at €.
        /// RemplirPointsAnneeDeCarriere then reads the points columns using the same indexes.
        /// </summary>
        private AnneeCarriere ConvertirLigneDeCarrierePL_SSI(Match ligneRdC, RegimesDeRetraite regEnum, int annéeCourante)
        {
            try
            {
                string employeur;
                string sDateDebut;
                string sDateFin;
                string sNbTrimestres = string.Empty;
                string sRegime = string.Empty;
                string salaireAnnuel;
                sDateDebut = string.Empty;
                sDateFin = string.Empty;
                int indexType = 0;
                int indexTrim = 0;

                this.DeterminerIndex(ligneRdC, regEnum, ref indexType, ref indexTrim);

                if (regEnum == RegimesDeRetraite.CARCDSF)
                {
                    sRegime = "CARCDSF-CD";
                }
                else
                {
                    sRegime = regEnum.ToString();
                }

                // When the caller passes 0, group 1 must hold the row's year, or int.Parse throws
                // FormatException.
                if (annéeCourante == 0)
                {
                    annéeCourante = int.Parse(ligneRdC.Groups[1]?.Value);
                }

                // A slash in a date column means no date. For example, 17/05 with year 2005
                // becomes 17/05/2005.
                if (ligneRdC.Groups[indexType + 2].Value != "/")
                {
                    sDateDebut = ligneRdC.Groups[indexType + 2].Value + "/" + annéeCourante.ToString();
                }

                if (ligneRdC.Groups[indexType + 3].Value != "/")
                {
                    sDateFin = ligneRdC.Groups[indexType + 3].Value + "/" + annéeCourante.ToString();
                }
                // Patterns without a label have indexTrim 4, and their group at type+4 is the
                // quarter digit, so the employer is left empty.
                if (indexTrim > 4)
                {
                    employeur = ligneRdC.Groups[indexType + 4].Value;
                }
                else
                {
                    employeur = string.Empty;
                }
                // SSI rows have no quarters column, and their indexTrim points at the points value
                // instead. IRCANTEC fields are not read as quarters either. Both keep an empty
                // quarter string, which becomes 0.
                if (regEnum != RegimesDeRetraite.SSICO && regEnum != RegimesDeRetraite.SSIART && regEnum != RegimesDeRetraite.IRCANTEC)
                {
                    sNbTrimestres = ligneRdC.Groups[indexType + indexTrim].Value;
                }

                salaireAnnuel = "0";

                AnneeCarriere anneeCarriere = this.RemplirAnneeDeCarriere(annéeCourante, sDateDebut, sDateFin, sRegime, employeur, salaireAnnuel, "€", sNbTrimestres);

                // The same indexType and indexTrim are passed, so points are read from the
                // alternative that actually matched.
                this.RemplirPointsAnneeDeCarriere(anneeCarriere, ligneRdC, regEnum, indexType, indexTrim);

                return anneeCarriere;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ConvertirLigneDeCarrierePL_SSI() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Reads the points columns relative to the quarters offset. Only values above zero are
        /// assigned, so a missing column leaves the property as it was.
        /// </summary>
        private void RemplirPointsAnneeDeCarriere(AnneeCarriere ac, Match ligneRdC, RegimesDeRetraite regEnum, int indexType, int indexTrim) 
        {
            double pointsAutres;
            double pointsAgircTB;
            switch (regEnum)
            {
                case RegimesDeRetraite.SSICO:
                case RegimesDeRetraite.SSIART:
                    // For SSI schemes, indexTrim plus the shift addresses the single points value,
                    // which is stored as PointsAutres.
                    pointsAutres = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + indexTrim].Value);
                    if (pointsAutres > 0)
                    {
                        ac.PointsAutres = pointsAutres;
                    }
                    break;
                case RegimesDeRetraite.CNBF:
                    // CNBF's column after the quarter digit is the rest of the row, and its
                    // numeric value is stored as AgircTB.
                    pointsAgircTB = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + indexTrim + 1].Value);
                    if (pointsAgircTB > 0)
                    {
                        ac.PointsAgircTB = pointsAgircTB;
                    }
                    break;
                case RegimesDeRetraite.IRCANTEC:
                    // Two fixed columns at type+6 and type+7: the first is assigned to
                    // PointsAutres and the second is added to it.
                    double pointsIrcantedT1 = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + 6].Value);
                    if (pointsIrcantedT1 > 0)
                    {
                        ac.PointsAutres = pointsIrcantedT1;
                    }
                    double pointsIrcantedT2 = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + 7].Value);
                    if (pointsIrcantedT2 > 0)
                    {
                        ac.PointsAutres += pointsIrcantedT2;
                    }
                    break;
                default:
                    // The three columns after the quarters are Arrco, AgircTB and PointsAutres;
                    // for CARPIMKO rows these are groups 6, 7 and 8.
                    double pointsArrco = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + indexTrim + 1].Value);
                    if (pointsArrco > 0)
                    {
                        ac.PointsArrco = pointsArrco;
                    }
                    pointsAgircTB = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + indexTrim + 2].Value);
                    if (pointsAgircTB > 0)
                    {
                        ac.PointsAgircTB = pointsAgircTB;
                    }
                    pointsAutres = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + indexTrim + 3].Value);
                    if (pointsAutres > 0)
                    {
                        ac.PointsAutres = pointsAutres;
                    }
                    break;
            }
        }
        /// <summary>
        /// Identifies which MSA alternative matched from its first group. Types 1, 7, 14, 20 and 25
        /// start with a year and are returned unchanged. The yearless alternatives starting at 30,
        /// 36 and 41 are returned one lower, so type+1 and type+2 are always the date groups.
        /// Returns 1 when none of these groups is set.
        /// </summary>
        private int ObtenirIndexLigneDeCarriereMSA(Match ligneRdC)
        {
            int indexType = 1;
            if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value))
            {
                // MSASA - Salarié
                indexType = 1;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[7].Value))
            {
                // MSASA - Aide familial
                indexType = 7;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[14].Value))
            {
                // MSASA - Salarié
                indexType = 14;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[20].Value))
            {
                // MSASA - Aide familial
                indexType = 20;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[25].Value))
            {
                // MSASA - Salarié
                indexType = 25;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[30].Value))
            {
                // MSASA - Aide familial
                indexType = 29;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[36].Value))
            {
                // MSASA - Salarié
                indexType = 35;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[41].Value))
            {
                // MSASA - Aide familial
                indexType = 40;
            }
            return indexType;
        }
        /// <summary>
        /// Converts one MSA row. The label selects the acronym among MSA and its family variants.
        /// Activité salariée texts passed as MSA are later turned into SA_MSA by
        /// RemplirAnneeDeCarriere. Income is 0 and currency is €.
        /// </summary>
        private AnneeCarriere ConvertirLigneDeCarriereMSA(Match ligneRdC, int annéeCourante)
        {
            try
            {
                string sRegime;
                string sDateDebut;
                string sDateFin;
                string sNbTrimestres = "0";
                string employeur = string.Empty;
                sDateDebut = string.Empty;
                sDateFin = string.Empty;

                int indexType = this.ObtenirIndexLigneDeCarriereMSA(ligneRdC);
                
                if (annéeCourante == 0)
                {
                    annéeCourante = int.Parse(ligneRdC.Groups[indexType]?.Value);
                }

                if (ligneRdC.Groups[indexType + 1].Value != "/")
                {
                    sDateDebut = ligneRdC.Groups[indexType + 1].Value + "/" + annéeCourante.ToString();
                }

                if (ligneRdC.Groups[indexType + 2].Value != "/")
                {
                    sDateFin = ligneRdC.Groups[indexType + 2].Value + "/" + annéeCourante.ToString();
                }

                employeur = ligneRdC.Groups[indexType + 3].Value;
                sRegime = "MSA";
                // The tests run in order, so a label containing both Aide familial and another
                // keyword receives MSA_AF.
                if(employeur.Contains("Aide familial"))
                {
                    sRegime = "MSA_AF";
                }
                else if (employeur.Contains("Conjoint participant"))
                {
                    sRegime = "MSA_CP";
                }
                else if (employeur.Contains("Conjoint collaborateur principal") || employeur.Contains("Conjoint de chef d'exploitation") || employeur.Contains("Collaborateur"))
                {
                    sRegime = "MSA_CC_P";
                }
                else if (employeur.Contains("Conjoint collaborateur secondaire"))
                {
                    sRegime = "MSA_CC_S";
                }

                // Alternatives with a quarter digit read it at type+4 and keep their type. The
                // others keep "0" quarters and step the type down by one, so their points are read
                // at type+4 and type+5. Example: type 1 reads Arrco from group 5 and AgircTB from
                // group 6, while type 7 reads quarters from group 11, Arrco from 12 and AgircTB
                // from 13.
                switch (indexType)
                {
                    case 7:
                    case 14:
                    case 20:
                    case 29:
                    case 35:
                        // Sans points octogone (sauf pour carpimko et cardcsf)
                        sNbTrimestres = ligneRdC.Groups[indexType + 4].Value;
                        break;
                    default:
                        indexType--;
                        break;
                }

                string salaireAnnuel = "0";

                AnneeCarriere anneeCarriere = this.RemplirAnneeDeCarriere(annéeCourante, sDateDebut, sDateFin, sRegime, employeur, salaireAnnuel, "€", sNbTrimestres);

                double pointsArcco = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + 5].Value);
                if (pointsArcco > 0)
                {
                    anneeCarriere.PointsArrco = pointsArcco;
                }
                double pointsAgirc = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + 6].Value);
                if (pointsAgirc > 0)
                {
                    anneeCarriere.PointsAgircTB = pointsAgirc;
                }

                return anneeCarriere;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ConvertirLigneDeCarriereMSA() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Applies the same idea to the base-career pattern. Year alternatives at 1, 9, 17, 24, 32
        /// and 40 are returned unchanged. Yearless ones at 48, 54, 60 and 64 are returned one
        /// lower, so type+1 and type+2 are the dates in every case.
        /// </summary>
        private int ObtenirIndexLigneDeCarriere(Match ligneRdC)
        {
            int indexType = 1;
            if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value))
            {
                // RG - Salarié / Indépendant / autres
                indexType = 1;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[9].Value))
            {
                // MSASA - Salarié
                indexType = 9;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[17].Value))
            {
                // RG - Salarié / Indépendant / autres
                indexType = 17;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[24].Value))
            {
                // RG - Salarié / Indépendant / autres
                indexType = 24;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[32].Value))
            {
                // RG Chomage
                indexType = 32;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[40].Value))
            {
                // RG - Salarié / Indépendant / autres
                indexType = 40;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[48].Value))
            {
                // RG Chomage
                indexType = 47;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[54].Value))
            {
                // RG Chomage
                indexType = 53;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[60].Value))
            {
                // RG Chomage
                indexType = 59;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[64].Value))
            {
                // RG Chomage et assimilé
                indexType = 63;
            }
            return indexType;
        }
        /// <summary>
        /// Converts one base-career row. The year comes from the caller, or from group 1 when the
        /// caller passes 0, and dates are completed with it. Whether the row has its own scheme
        /// column decides where the scheme and employer are read from.
        /// </summary>
        private AnneeCarriere ConvertirLigneDeCarriere(Match ligneRdC, int anneeCourante, string sRegimePrecédent)
        {
            try
            {
                
                string sEmployeur;
                string sDateDebut;
                string sDateFin;
                string sNbTrimestres;
                string sRegime = string.Empty;
                string sMonnaie;
                string salaireAnnuel;
                sDateDebut = string.Empty;
                sDateFin = string.Empty;

                int indexType = this.ObtenirIndexLigneDeCarriere(ligneRdC);

                if (anneeCourante == 0)
                {
                    anneeCourante = int.Parse(ligneRdC.Groups[1]?.Value);
                }

                if (ligneRdC.Groups[indexType + 1].Value != "/")
                {
                    sDateDebut = ligneRdC.Groups[indexType + 1].Value + "/" + anneeCourante.ToString();
                }

                if (ligneRdC.Groups[indexType + 2].Value != "/")
                {
                    sDateFin = ligneRdC.Groups[indexType + 2].Value + "/" + anneeCourante.ToString();
                }

                // When type+4 is set, type+3 is the scheme text and type+4 the employer. Otherwise
                // the previous row's acronym is reused and type+3 is the employer. Chef
                // d'entreprise, and Conjoint collaborateur under l'Assurance retraite or CHOMAGE,
                // are relabelled Indépendants before the acronym lookup.
                if (!string.IsNullOrEmpty(ligneRdC.Groups[indexType+ 4].Value))
                {
                    sRegime = ligneRdC.Groups[indexType + 3].Value;
                    sEmployeur = ligneRdC.Groups[indexType + 4].Value;
                    if ((sEmployeur == "Chef d'entreprise" || sEmployeur == "Conjoint collaborateur") && (sRegime == "l'Assurance retraite" || sRegime == "CHOMAGE"))
                    {
                        sRegime = "Indépendants";
                    }
                }
                else
                {
                    sRegime = sRegimePrecédent;
                    sEmployeur = ligneRdC.Groups[indexType + 3].Value;
                    if (sEmployeur == "Chef d'entreprise")
                    {
                        sRegime = "Indépendants";
                    } 
                }
                // Spaces are removed from group +5, so 12 419,00 becomes 12419,00.
                sNbTrimestres = System.Text.RegularExpressions.Regex.Replace(ligneRdC.Groups[indexType + 5].Value, " ", "");

                // The alternative starting at group 17 has one column fewer than the first two, so
                // its later fields are read one group earlier.
                if (indexType == 17)
                {
                    salaireAnnuel = ligneRdC.Groups[indexType + 5].Value;
                    sMonnaie = ligneRdC.Groups[indexType + 6].Value;
                }
                else
                {
                    salaireAnnuel = ligneRdC.Groups[indexType + 6].Value;
                    sMonnaie = ligneRdC.Groups[indexType + 7].Value;
                }

                // Arguments are passed by position. Group +5, held in sNbTrimestres, fills the
                // income parameter; group +6 fills the currency parameter; group +7 fills the
                // quarters parameter. These are the amount, currency and quarter columns of the
                // first alternative.
                return this.RemplirAnneeDeCarriere(anneeCourante, sDateDebut, sDateFin, sRegime, sEmployeur, sNbTrimestres, salaireAnnuel, sMonnaie);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ConvertirLigneDeCarriere() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }

        }
        /// <summary>
        /// Maps a match in the 2019 layout to its type by testing the first group of each of the 18
        /// alternatives. Alternatives that begin with a year return that group, and the others
        /// return one less, so type+1 is always the first points column. Returns 0 when none of
        /// these groups is set.
        /// </summary>
        protected int ObtenirIndexTypeLigneDePointsArrcoAgircVersion2019(Match ligneRdC)
        {
            try
            {
                int indexType = 0;

                if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value))
                {
                    indexType = 1;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[7].Value))
                {
                    indexType = 7;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[12].Value))
                {
                    indexType = 11;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[17].Value))
                {
                    indexType = 16;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[22].Value))
                {
                    indexType = 21;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[26].Value))
                {
                    indexType = 26;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[31].Value))
                {
                    indexType = 31;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[36].Value))
                {
                    indexType = 36;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[40].Value))
                {
                    indexType = 39;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[44].Value))
                {
                    indexType = 43;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[48].Value))
                {
                    indexType = 47;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[51].Value))
                {
                    indexType = 51;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[55].Value))
                {
                    indexType = 55;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[59].Value))
                {
                    indexType = 59;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[62].Value))
                {
                    indexType = 61;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[65].Value))
                {
                    indexType = 64;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[68].Value))
                {
                    indexType = 67;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[70].Value))
                {
                    indexType = 70;
                }

                return indexType;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ConvertirLigneDePointsArrcoAgircVersion2019() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Applies the same mapping to the nine older alternatives, whose first groups are 1, 5, 8,
        /// 12, 15, 17, 20, 22 and 23.
        /// </summary>
        protected int ObtenirIndexTypeLigneDePointsArrcoAgirc(Match ligneRdC)
        {
            try
            {
                int indexType = 0;

                if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value))
                {
                    indexType = 1;
                }
                else if(!string.IsNullOrEmpty(ligneRdC.Groups[5].Value))
                {
                    indexType = 4;
                }
                else if(!string.IsNullOrEmpty(ligneRdC.Groups[8].Value))
                {
                    indexType = 8;
                }

                // The second chain starts with a separate if, but a match fills only one
                // alternative's groups, so at most one branch in the two chains applies.
                if (!string.IsNullOrEmpty(ligneRdC.Groups[12].Value))
                {
                    indexType = 12;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[15].Value))
                {
                    indexType = 14;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[17].Value))
                {
                    indexType = 17;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[20].Value))
                {
                    indexType = 20;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[22].Value))
                {
                    indexType = 21;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[23].Value))
                {
                    indexType = 23;
                }

                return indexType;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ConvertirLigneDePointsArrcoAgirc() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }
        /// <summary>
        /// Scans neighbouring matches one at a time, forward or backward from i, asking the other
        /// overload for each one with a start year of 0, and returns the first positive year.
        /// Returns 0 if the scan reaches the end. Each yearless neighbour it probes starts its own
        /// scan, so the call nesting grows by one for every yearless neighbour.
        /// </summary>
        internal int ObtenirAnneeCourante(int i, MatchCollection lignesRdC, bool dernièreLigneAnnéeEnCours, List<int> indexAnneeCourante, bool rechercheEnAvant)
        {
            int annéeCourante = 0;

            if(rechercheEnAvant)
            {
                for (int j = i + 1; j < lignesRdC.Count; j++)
                {
                    annéeCourante = ObtenirAnneeCourante(0, j, lignesRdC, dernièreLigneAnnéeEnCours, indexAnneeCourante);
                    if (annéeCourante > 0)
                    {
                        return annéeCourante;
                    }
                }
            }
            else
            {
                for (int j = i - 1; j >= 0; j--)
                {
                    annéeCourante = ObtenirAnneeCourante(0, j, lignesRdC, dernièreLigneAnnéeEnCours, indexAnneeCourante);
                    if (annéeCourante > 0)
                    {
                        return annéeCourante;
                    }
                }
            }
            return annéeCourante;
        }
        /// <summary>
        /// Returns the first non-zero year found in this match's year groups, or otherwise the year
        /// passed in. Only when that is 0 are neighbours searched: backward after a five-star row,
        /// forward otherwise. Example: for a yearless first row followed by a 1991 row, the forward
        /// search returns 1991.
        /// </summary>
        protected int ObtenirAnneeCourante(int annéeCourante,  int j, MatchCollection lignesRdC, bool dernièreLigneAnnéeEnCours, List<int> indexAnneeCourante)
        {
            int iAnneeCourante = 0;
            Match m = lignesRdC[j];
            foreach (var index in indexAnneeCourante)
            {
                if (!string.IsNullOrEmpty(m.Groups[index].Value) && int.Parse(m.Groups[index].Value) != 0)
                {
                    iAnneeCourante = int.Parse(m.Groups[index].Value);
                    break;
                }
            }

            if (iAnneeCourante > 0 && annéeCourante != iAnneeCourante)
            {
                annéeCourante = iAnneeCourante;
            }
            // Year groups match exactly four digits, so int.Parse above always receives digits
            // when the group is set.
            if (annéeCourante == 0)
            {
                if (dernièreLigneAnnéeEnCours)
                {
                    annéeCourante = ObtenirAnneeCourante(j, lignesRdC, dernièreLigneAnnéeEnCours, indexAnneeCourante, false);
                }
                else
                {
                    annéeCourante = ObtenirAnneeCourante(j, lignesRdC, dernièreLigneAnnéeEnCours, indexAnneeCourante, true);
                }
            }
            return annéeCourante;
        }
        /// <summary>
        /// Normalises extracted text in a fixed order. First, a long run of one repeated character
        /// becomes five stars, which the character filter then keeps.
        /// </summary>
        protected string NettoyerTexte(string pdfFileContent)
        {
            string ptrStarToReplace = @"(¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿¿)";
            pdfFileContent = Regex.Replace(pdfFileContent, ptrStarToReplace, @"*****");
            ptrStarToReplace = @"([^\n\r\t \w\.'*+&,;:€/:-]|\u0153|\u00BA)";
            // Characters other than word characters, tab, space, line breaks and the listed
            // punctuation are removed, and œ and º are removed as well. Then tab runs become one
            // tab, runs of two or more spaces become a tab, and two or more line breaks, even with
            // a space or tab attached, become one newline. Because spaces are turned into tabs
            // after the tab rule, a tab beside converted spaces can remain doubled.
            var content = Regex.Replace(Regex.Replace(Regex.Replace(Regex.Replace(pdfFileContent, ptrStarToReplace, string.Empty), @"(?:\t){2,}", "\t"), @"(?: ){2,}", "\t"), @"(?:\r\n|\r|\n| \r\n| \r| \n|\r\n |\r |\n |\t\r\n|\t\r|\t\n|\r\n\t|\r\t|\n\t){2,}", "\n");
            // A word of four or more characters repeated after a single whitespace is kept once,
            // ignoring case, so TOTAL TOTAL becomes TOTAL.
            var regPattern = @"\b(\w{4,}?)\s\1\b";
            return Regex.Replace(content, regPattern, "$1", RegexOptions.IgnoreCase);
        }
        /// <summary>
        /// Valid here means only that the extension is .pdf in any letter case; the file itself is
        /// not opened.
        /// </summary>
        private bool ValiderDocument(string @file)
        {
            if (Path.GetExtension(@file).ToLower() == ".pdf")
            {
                return true;
            }

            return false;
        }
        /// <summary>
        /// Parses raw text without a PDF. The text classifier decides the route: AncienRis uses
        /// this class's own text parser, Ris2021 uses an ExtractionRIS created with a fixed file
        /// name, and every other kind yields an empty list. The values are returned in dictionary
        /// enumeration order with no explicit sorting.
        /// </summary>
        public List<AnneeCarriere> AnalyseRISWebApi(string textOriginal)
        {

            Dictionary<Tuple<int, string>, AnneeCarriere> Carrière = new Dictionary<Tuple<int, string>, AnneeCarriere>();
            switch (this.GetTypeFichierRis(textOriginal))
            {
                case ETypeFichierRis.AncienRis:
                    Carrière = ExtraireCarriere(textOriginal);
                    break;
                case ETypeFichierRis.Ris2021:
                    var fichierRIS = new ExtractionRIS("ImportRISWebAPI.pdf");
                    Carrière = fichierRIS.ExtraireCarriere(textOriginal);
                    break;
                default:
                    break;
            }

            return Carrière.Select(c => c.Value).ToList();
        }
        /// <summary>
        /// Text-only counterpart of the PDF classifier. It does not read the DAICRIS version, so
        /// every DAICRIS text is Ris2021, and it has no check for the 2023 Agirc-Arrco heading.
        /// Null or empty text throws FileLoadException.
        /// </summary>
        public ETypeFichierRis GetTypeFichierRis(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                throw new FileLoadException("Aucun fichier PDF chargé");
            }

            if (text.Contains("DAICRIS"))
            {
                return ETypeFichierRis.Ris2021;
            }
            else if (text.Contains("DAICMAREL"))
            {
                return ETypeFichierRis.EstimationRetraite;
            }
            else if (text.Contains("X297A00"))
            {
                return ETypeFichierRis.AncienRis;
            }
            else
            {
                if (text.Contains("RETRAITE COMPLÉMENTAIRE DES SALARIÉS DU SECTEUR PRIVÉ"))
                {
                    return ETypeFichierRis.RelevéAgircArrco;
                }
                else
                {
                    return ETypeFichierRis.Inconnu;
                }
            }
        }
        /// <summary>
        /// Cleans the given text and runs the same pipeline as ExtraireCarriere().
        /// </summary>
        public Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireCarriere(string texteNonNettoye)
        {
            string texteNettoyé = this.NettoyerTexte(texteNonNettoye);
            return this.TraitementCarriere(texteNettoyé);
        }
        /// <summary>
        /// Runs the full parse in a required order. Scheme sections come first, so base-career rows
        /// merge into that dictionary. Points come next, so they attach to entries created from
        /// rows. IRCANTEC folding comes last, because it moves IRCANTEC points into RG or SA_MSA
        /// entries.
        /// </summary>
        private Dictionary<Tuple<int, string>, AnneeCarriere> TraitementCarriere(string texteNettoye)
        {
            // Variables
            int annéeCourante = 0;                  // Pour espacement de plusieurs années sans année

            bool dernièreLigneAnnéeEnCours = false; // Suite du changement de page
            // Counts consecutive five-star matches since the last data row.
            int nb5Etoiles = 0;                     // Pour arrêt sur 2 retours de ligne (Octogone)
            // Counts data rows that follow five or more consecutive five-star matches; the loop
            // stops at the second such row.
            int indexDebutDernière5Etoiles = 0;     // Pour arrêt de la recherche points Arrco/Agirc
            string sRegimePrecédent = string.Empty;

            try
            {
                // Every section cut ends at a five-star run, so text without one cannot yield any
                // section and is reported as an invalid format.
                if (string.IsNullOrEmpty(texteNettoye) || texteNettoye.IndexOf("*****") == -1)
                {
                    this.FormatValide = false;
                    return new Dictionary<Tuple<int, string>, AnneeCarriere>();
                }

                // Built before the base rows are checked, and discarded when the base section
                // yields no rows.
                Dictionary<Tuple<int, string>, AnneeCarriere> toutesCarrièrePL_SSI_MSA = ExtraireToutesCarrieresPL_SSI_MSA(texteNettoye);

                MatchCollection lignesRdC = ExtraireLignesReleveDeCarriere(texteNettoye);
                if (lignesRdC == null || lignesRdC.Count == 0)
                {
                    this.FormatValide = false;
                    return new Dictionary<Tuple<int, string>, AnneeCarriere>();
                }

                this.FormatValide = true;

                AnneeCarriere anneeDeCarriere = null;

                bool premièreNouvellePage = true;
                bool rechercheEnAvant = true;

                // Year groups of the base-career pattern: the first group of each alternative that
                // starts with a year.
                List<int> indexAnneeCourante = new List<int>() { 1, 9, 17, 24, 32, 40 };

                for (int i = 0; i < lignesRdC.Count; i++)
                {
                    Match m = lignesRdC[i];
                    if (this.PageSuivante(m, ref premièreNouvellePage, ref dernièreLigneAnnéeEnCours, ref nb5Etoiles))
                        continue;

                    // A data row after five or more consecutive star matches starts a new block.
                    // Example: a run of 5 stars, data, then a run of 6 stars stops the loop before
                    // the row that follows the second run.
                    if (nb5Etoiles >= 5)
                        indexDebutDernière5Etoiles++;

                    if (indexDebutDernière5Etoiles == 2)
                        break;

                    nb5Etoiles = 0;

                    // Sert à résoudre les problèmes d'alignement sur les colonnes LG ou
                    premièreNouvellePage = false;

                    annéeCourante = ObtenirAnneeCourante(annéeCourante, i, lignesRdC, dernièreLigneAnnéeEnCours, indexAnneeCourante);

                    // The previous row's acronym is passed in so that rows without a scheme column
                    // inherit it.
                    anneeDeCarriere = this.ConvertirLigneDeCarriere(m, annéeCourante, sRegimePrecédent);
                    sRegimePrecédent = anneeDeCarriere.Regime.Acronyme;

                    // Same year reset as in ExtraireCarrierePL_SSI_MSA: after the first row, and
                    // after a row that followed stars, the next row works out its own year.
                    if (dernièreLigneAnnéeEnCours | rechercheEnAvant)
                    {
                        annéeCourante = 0;
                        dernièreLigneAnnéeEnCours = false;
                        rechercheEnAvant = false;
                    }
                    // Merging comes before the RG/SSICO adjustment, because the adjustment looks
                    // up both entries in the dictionary.
                    this.AjouterOuModifierAnneeDeCarriere(anneeDeCarriere, toutesCarrièrePL_SSI_MSA);
                    this.TraitementSpecifiqueLignesMultiples(anneeDeCarriere, toutesCarrièrePL_SSI_MSA);
                }
                // Points are imported after the rows so that they attach to entries already built;
                // entries that are missing are created by ObtenirTupleAModifier.
                this.ImporterPointsArrcoAgirc(texteNettoye, toutesCarrièrePL_SSI_MSA);
                this.TraiterCarrieesIrcantec(toutesCarrièrePL_SSI_MSA);

                return toutesCarrièrePL_SSI_MSA;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"FichierRIS.ExtraireCarriere() : {ex.Message}{System.Environment.NewLine}{ex.StackTrace}");
                this.FormatValide = false;
                throw;
            }
        }
        /// <summary>
        /// Returns true for the two marker matches so the caller skips them. X297A00 sets
        /// nouvellePage. A five-star match adds to nb5Etoiles and sets dernièreLigneAnnéeEnCours
        /// only when no page marker has been seen since the last data row.
        /// </summary>
        private bool PageSuivante(Match m, ref bool nouvellePage, ref bool dernièreLigneAnnéeEnCours, ref int nb5Etoiles)
        {
            nouvellePage = nouvellePage || m.Value == @"X297A00";
            if (m.Value == @"X297A00")
            {
                return true;
            }
            if (m.Value == "*****")
            {
                dernièreLigneAnnéeEnCours = !nouvellePage;
                nb5Etoiles++;
                return true;
            }

            return false;
        }
        /// <summary>
        /// Acts only when the row's year has both an RG and an SSICO entry; keys are unique, so a
        /// count above 1 makes both lookups safe. When one scheme has more than twice the other's
        /// income but fewer quarters, the two quarter counts are swapped. Example: RG 30 000 with 2
        /// quarters and SSICO 5 000 with 4 gives 10 000 &lt; 30 000 and 2 &lt; 4, so RG gets 4 and
        /// SSICO gets 2.
        /// </summary>
        private void TraitementSpecifiqueLignesMultiples(AnneeCarriere anneeDeCarriere, Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            // Modification des résultats des carrières qui sont 2 fois RG et SSICO à la fois : on garde le régime qui donne le plus grand nombre de trimestres dans le régime avec les revenus pris en compte
            if (carrière.Count(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == "RG" || t.Key.Item2 == "SSICO")) > 1)
            {
                AnneeCarriere acRG = carrière[new Tuple<int, string>(anneeDeCarriere.Annee, "RG")];
                AnneeCarriere acSSICO = carrière[new Tuple<int, string>(anneeDeCarriere.Annee, "SSICO")];
                if ((acSSICO.RevenusAnnuel * 2 < acRG.RevenusAnnuel) && (acRG.Trimestres < acSSICO.Trimestres))
                {
                    int t = acRG.Trimestres;
                    acRG.Trimestres = acSSICO.Trimestres;
                    acSSICO.Trimestres = t;
                }
                else if ((acRG.RevenusAnnuel * 2 < acSSICO.RevenusAnnuel) && (acSSICO.Trimestres < acRG.Trimestres))
                {
                    int t = acRG.Trimestres;
                    acRG.Trimestres = acSSICO.Trimestres;
                    acSSICO.Trimestres = t;
                }
            }
        }
        /// <summary>
        /// Same merge as AjouterOuModifierAnneeDeCarrierePL_SSI_MSA, except that quarters are
        /// summed without the cap of 4 and points are not summed. Example: 3 stored quarters plus 2
        /// gives 5.
        /// </summary>
        private void AjouterOuModifierAnneeDeCarriere(AnneeCarriere anneeDeCarriere, Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            var tupleRecherché = new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme);

            // Il peut y avoir des doubles année + régime pour les indépendants (SSI) et les autres assimilés (RSA) avec les techniques de différenation des régimes utilisées qui sont au mix à la date de fin.
            // Dans ce cas, il faut les agréger en faisant le min des dates de début, le max des dates de fin et l'addition des revenus.
            if (carrière.ContainsKey(tupleRecherché))
            {
                // Mise à jour de la date fin
                if (anneeDeCarriere.DateFin > carrière[tupleRecherché].DateFin)
                {
                    carrière[tupleRecherché].DateFin = anneeDeCarriere.DateFin;
                }
                // Mise à jour de la date de début s'il la trouve déjà ne peut pas lui être supérieure car le RIS donne les bonnes dates
                // MIN(DateDebut, CoalesceDate(@DateDebut, CAST('1900-01-01' as Date))) AS DateDebut,
                if (carrière[tupleRecherché].DateDebut == DateTime.MinValue || (anneeDeCarriere.DateDebut != DateTime.MinValue && anneeDeCarriere.DateDebut < carrière[tupleRecherché].DateDebut))
                {
                    carrière[tupleRecherché].DateDebut = anneeDeCarriere.DateDebut;
                }
                // Addition des revenus si mutliples sur 1 année avec plusieurs régimes SSI (PL80 + SSIART par exemple)
                carrière[tupleRecherché].RevenusAnnuel = carrière[tupleRecherché].RevenusAnnuel + anneeDeCarriere.RevenusAnnuel;
                // Addition des trimestres si mutliples sur 1 année avec plusieurs régimes SSI (PL80 + SSIART par exemple)
                carrière[tupleRecherché].Trimestres += anneeDeCarriere.Trimestres;
                // The assimilated-quarters flag stays set once any merged row carries it.
                carrière[tupleRecherché].PossedePotentiellementTrimestresAssimiles |= anneeDeCarriere.PossedePotentiellementTrimestresAssimiles;
            }
            else
            {
                carrière.Add(new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme), anneeDeCarriere);
            }
        }
        /// <summary>
        /// Groups that hold a year in each points pattern. For 2019 these are the year-first
        /// alternatives plus the year-at-end groups 16, 43 and 64. For the older pattern they are
        /// groups 1, 8, 12, 17, 20 and 23.
        /// </summary>
        private List<int> ObtenirIndexDesAnneesArrcoAgirc(bool version2019)
        {
            if (version2019)
            {
                return new List<int>() { 1, 7, 16, 26, 31, 36, 43, 51, 55, 59, 64, 70 };
            }
            else
            {
                return new List<int>() { 1, 8, 12, 17, 20, 23 };
            }
        }
        /// <summary>
        /// Walks the points matches with the same page-marker and year logic as the career loop.
        /// Each row is added through AjouterPointsComplementaireCarriere with the 2021 and 2023
        /// flags false.
        /// </summary>
        private void ImporterPointsArrcoAgirc(string texteNettoye, Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            int annéeCourante = 0;                          // Pour espacement de plusieurs années sans année
            bool nouvellePage = true;                       // Continuité du changement de page
            bool dernièreLigneAnnéeEnCours = false;         // Suite du changement de page
            MatchCollection matchCollection = ExtrairePointsArrcoAgirc(texteNettoye, out bool version2019);
            if (matchCollection == null)
            {
                return;
            }

            bool rechercheEnAvant = true;

            List<int> indexAnneeCourante = this.ObtenirIndexDesAnneesArrcoAgirc(version2019);
            for (int i = 0; i < matchCollection.Count; i++)
            {
                Match m = matchCollection[i];
                nouvellePage = nouvellePage || m.Value == @"X297A00";
                if (m.Value == @"X297A00")
                {
                    continue;
                }
                if (m.Value == "*****")
                {
                    dernièreLigneAnnéeEnCours = !nouvellePage;
                    continue;
                }
                nouvellePage = false;

                // The numbering flag returned by ExtrairePointsArrcoAgirc decides which type
                // mapper reads the match.
                int indexTypeLigne = version2019
                    ? this.ObtenirIndexTypeLigneDePointsArrcoAgircVersion2019(m)
                    : this.ObtenirIndexTypeLigneDePointsArrcoAgirc(m);

                // In the 2019 numbering, types 1, 16, 31, 43, 55 and 64 are the alternatives
                // ending in a captured five-star group. Such a row closes its year: if it has no
                // year it searches backward, and the year is cleared after it.
                switch (indexTypeLigne)
                {
                    case 1:
                    case 16:
                    case 31:
                    case 43:
                    case 55:
                    case 64:
                        dernièreLigneAnnéeEnCours = true;
                        break;
                }

                annéeCourante = ObtenirAnneeCourante(annéeCourante, i, matchCollection, dernièreLigneAnnéeEnCours, indexAnneeCourante);
                this.AjouterPointsComplementaireCarriere(annéeCourante, carrière, m, false, indexTypeLigne, false);

                if (dernièreLigneAnnéeEnCours | rechercheEnAvant)
                {
                    annéeCourante = 0;
                    dernièreLigneAnnéeEnCours = false;
                    rechercheEnAvant = false;
                }
            }
        }
        /// <summary>
        /// Moves each IRCANTEC entry's PointsAutres into PointsIrcantec of the same year's RG
        /// entry, or else its SA_MSA entry, or else a newly created RG entry, and then removes the
        /// IRCANTEC entry.
        /// </summary>
        private void TraiterCarrieesIrcantec(Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            foreach (var anneeIrcantec in carrière.Where(t => t.Value.Regime.Acronyme == "IRCANTEC").ToList())
            {
                Tuple<int, string> tupleRecherché = new Tuple<int, string>(anneeIrcantec.Value.Annee, "RG");
                if (!carrière.ContainsKey(tupleRecherché))
                {
                    tupleRecherché = new Tuple<int, string>(anneeIrcantec.Value.Annee, "SA_MSA");
                }
                if (!carrière.ContainsKey(tupleRecherché))
                {
                    tupleRecherché = new Tuple<int, string>(anneeIrcantec.Value.Annee, "RG");
                    carrière.Add(
                        tupleRecherché,
                        new AnneeCarriere()
                        {
                            Annee = anneeIrcantec.Value.Annee,
                            Regime = new Regime()
                            {
                                Acronyme = "RG"
                            }
                        });
                }
                carrière[tupleRecherché].PointsIrcantec += anneeIrcantec.Value.PointsAutres;
                // Removal is possible during the loop because it iterates over a ToList snapshot
                // of the entries.
                carrière.Remove(anneeIrcantec.Key);
            }
        }
    }
}
