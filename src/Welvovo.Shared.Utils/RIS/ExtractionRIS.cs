/*
 * Turns the text of a pension statement PDF into career lines keyed by (year, regime acronym),
 * each AnneeCarriere holding quarters, points, yearly income, employer and period dates.
 * TraitementCarriere runs two regex passes over a career statement: the first builds lines from
 * quarter and point entries while carrying the current year from line to line, the second merges
 * income and employer rows into those same keys, so the first must run before the second.
 * ExtrairePointsAgircArrco and ExtraireReleveCARSAT instead update a career the caller passes in.
 * Every pass cuts the text between two headings with ExtraireLignes, and the capture group that
 * holds a value tells the integration methods which pattern alternative matched. FormatValide,
 * inherited from FichierRIS, records whether the document was recognised and is set false on any
 * failure.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.Extensions;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Welvovo.Shared.Utils.RIS
{
    public partial class ExtractionRIS : FichierRIS
    {
        #region Constructeurs et propriétés

        /// <summary>
        /// Regime of the last income row turned into career lines; cleared when a heading or
        /// separator row arrives or when a row yields no regime.
        /// </summary>
        private Regime _regimePrecedent { get; set; }
        /// <summary>
        /// Employer of the last income row turned into career lines; cleared only when a heading or
        /// separator row arrives.
        /// </summary>
        private string _employeurPrecedent { get; set; }

        /// <summary>
        /// The path is handed to FichierRIS unchanged; the text is only read later, through
        /// ExtraireTexte.
        /// </summary>
        public ExtractionRIS(string risPdfFile) : base(risPdfFile) { }

        /// <summary>
        /// Layouts of the career statement, told apart in TraitementCarriere by the wording of the
        /// income table header; each one selects its own end heading, regime list and employer list
        /// in ExtraireLignesRis_RevenusRegimes. ris2021 is also the fallback when no known header
        /// is found.
        /// </summary>
        public enum VersionRis
        {
            ris2021,
            ris2022_2023,
            risSeptembre2023
        };

        /// <summary>
        /// Extrait la carriere depuis un relevé RIS PDF
        /// </summary>
        /// <returns>Carriere</returns>
        public Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireCarriere()
        {
            // Reads the text of the PDF given to the constructor and runs both passes on it; the
            // dictionary comes back empty when the statement is not recognised, and FormatValide
            // then says so.
            string texteExtraitDuPdf = ExtraireTexte();

            return TraitementCarriere(texteExtraitDuPdf);
        }

        /// <summary>
        /// Turns either a full dd/mm/yyyy date or a bare year into a DateTime; a bare year becomes
        /// 1 January when isDateDebut is true and 31 December otherwise. Example: "2015" with
        /// isDateDebut false is parsed as "31/12/2015". Parsing follows the current culture, and
        /// text that cannot be parsed leaves DateTime.MinValue, which callers test for before they
        /// trust the year.
        /// </summary>
        private DateTime ObtenirDate(string libelleDateOuAnnee, bool isDateDebut)
        {
            DateTime dateAnnee;
            string moisJour = (isDateDebut) ? "01/01/" : "31/12/";
            // A slash means the text is already a full date, so no day and month are put in front
            // of it.
            if (libelleDateOuAnnee.Contains("/")) DateTime.TryParse(libelleDateOuAnnee, out dateAnnee);
            else DateTime.TryParse($"{moisJour}{libelleDateOuAnnee}", out dateAnnee);
            return dateAnnee;
        }

        /// <summary>
        /// Maps a regime label from the statement, written with or without spaces between its
        /// words, to a Regime whose Acronyme comes from the regime string chosen below, or returns
        /// null when the line must be dropped. Every caller treats null as "ignore this line". With
        /// exclureLignesAvecComplémentaireSeule set, Ircantec labels and bare Agirc-Arrco labels
        /// also give null.
        /// </summary>
        private Regime ObtenirRegimeDepuisLibelleNvxRis(string libelle, bool exclureLignesAvecComplémentaireSeule = false)
        {
            string regime;

            // Labels are compared after trimming but otherwise exactly, which is why both
            // apostrophe forms and the spaceless forms each get their own case.
            switch (libelle.Trim())
            {
                case "L’Assurance retraite":
                case "L'Assurance retraite":
                case "(1) L'Assurance retraite":
                case "L’Assuranceretraite":  // <- 2023-09-12 Ajout suite à la transition RIS dématérialisé
                case "L'Assuranceretraite":  // <- 2023-09-12 Ajout suite à la transition RIS dématérialisé
                case "(1) L'Assuranceretraite":
                case "L’Assurance retraite Agirc-Arrco":  // cas de l'Agirc-Arrco complémentaire de l'AR
                case "(C) Agirc-Arrco":  // cas de l'Agirc-Arrco complémentaire de l'AR
                case "L’Assurance retraite, Agirc-Arrco":
                case "L’Assurance retraite, MSA":
                case "(C) L’Assurance retraite, MSA":  // MSA complémentaire de l'AR
                case "Ircantec":
                case "Ircantec (agent contractuel)":
                case "Ircantec (élu local)":
                case "Ircantec (contractuel de droit":
                case "Agirc-Arrco":
                case "MSA (Salarié)":
                case "L’Assurance retraite, MSA (Salarié)":
                    // Agirc-Arrco, Ircantec and salaried MSA labels share this string with
                    // L'Assurance retraite, so their points and quarters end up under the same
                    // regime key for the year.
                    regime = "l'Assurance retraite";
                    break;
                case "L’Assurance retraite (RCI)":
                case "RCI":
                    regime = "Indépendants";
                    break;
                case "La CIPAV":
                case "La CIPAV (Complémentaire)":
                case "La CIPAV(Complémentaire)":
                case "LaCIPAV":
                    regime = "CIPAV";
                    break;
                case "CAVOM":
                case "CAVOM(Complémentaire)":
                case "CAVOM (Complémentaire)":
                    regime = "CAVOM";
                    break;
                case "CAVAMAC":
                case "CAVAMAC (Complémentaire)":
                case "CAVAMAC(Complémentaire)":
                    regime = "CAVAMAC";
                    break;
                case "CARMF":
                case "CARMF (ASV)":
                case "CARMF(ASV)":
                case "CARMF (Complémentaire)":
                case "CARMF(Complémentaire)":
                case "(C) CARMF":  // CARMF complémentaire de l'AR
                case "(A) CARMF":
                    regime = "CARMF";
                    break;
                case "CAVP":
                case "CAVP (Complémentaire)":
                case "CAVP (Complémentaire - rep)":
                case "CAVP(Complémentaire)":
                case "CAVP(Complémentaire - rep)":
                case "CAVP (PCV)":
                case "CAVP(PCV)":
                    regime = "CAVP";
                    break;
                case "CARPV":
                case "CARPV (Complémentaire)":
                case "CARPV(Complémentaire)":
                    regime = "CARPV";
                    break;
                case "CARPIMKO":
                case "CARPIMKO (ASV)":
                case "CARPIMKO(ASV)":
                case "CARPIMKO (Complémentaire)":
                case "CARPIMKO(Complémentaire)":
                    regime = "CARPIMKO";
                    break;
                case "CPRN":
                case "CPRN (Section B)":
                case "CPRN(Section B)":
                case "CPRN (Section C)":
                case "CPRN(Section C)":
                case "CPRN (Complémentaire)":
                case "CPRN(Complémentaire)":
                    regime = "CPRN";
                    break;
                case "CAVEC":
                case "CAVEC (Complémentaire)":
                case "CAVEC(Complémentaire)":
                    regime = "CAVEC";
                    break;
                case "CARCDSF":
                case "CARCDSF (Complémentaire)":
                case "CARCDSF(Complémentaire)":
                    // All CARCDSF labels, PCV included, give the same string;
                    // AjouterOuModifierCarriere later lets a CARCDSF-SF income line merge into a
                    // line with this key.
                    regime = "CARCDSF-CD";
                    break;
                case "CARCDSF (PCV)":
                case "CARCDSF(PCV)":
                    regime = "CARCDSF-CD";
                    break;
                case "CNBF (Complémentaire)":
                    regime = "CNBF";
                    break;
                case "MSA (Exploitant)":
                case "MSA (RCO)":
                    regime = "MSA";
                    break;
                case "CNRACL":
                case "SRE":
                    regime = "Autres";
                    break;
                case "RAFP":
                case "IRCEC (RAAP)":
                case "IRCEC (RACL)":
                case "IRCEC (RACD)":
                    // An empty regime makes the method return null, so RAFP and IRCEC lines never
                    // create career lines.
                    regime = "";
                    break;
                default:
                    // Labels not listed above are tested by substring in this order, so a label
                    // holding both CNRACL and RAFP counts as Autres. Anything else falls through
                    // as the trimmed label itself, for GetValueFromLibelleRIS to resolve.
                    if (libelle.Contains("CNRACL") || libelle.Contains("SRE") || libelle.Contains("CRPCEN") || libelle.Contains("CNIEG"))
                        regime = "Autres";
                    else if (libelle.Contains("RAFP") || libelle.Contains("IRCEC"))
                        regime = "";
                    else if (libelle.Contains("CPRN"))
                        regime = "CPRN";
                    else
                        regime = libelle.Trim();
                    break;
            }


            // Any label holding Ircantec is cleared here, but Agirc-Arrco labels only when the
            // untrimmed label is exactly one of the two forms tested.
            if (exclureLignesAvecComplémentaireSeule)
            {
                if (libelle.Contains("Ircantec") || libelle == "Agirc-Arrco" || libelle == "(C) Agirc-Arrco")
                {
                    regime = string.Empty;
                }
            }

            // The regime string goes through GetValueFromLibelleRIS<RegimesDeRetraite>() and the
            // name of the resulting value becomes the acronym; CARCDSF-CD is the one string kept
            // as it is.
            if (!string.IsNullOrEmpty(regime))
            {
                return new Regime()
                {
                    Acronyme = regime == "CARCDSF-CD"
                    ? regime
                    : EnumHelper.GetValueFromLibelleRIS<RegimesDeRetraite>(regime).ToString()
                };
            }
            return null;
        }

        /// <summary>
        /// Dispatches one match from ExtraireLignesRis_TrimPts by which alternative matched: group
        /// 1 marks a quarters line (label, then digit in group 2), group 3 a points line led by a
        /// year (year, label, points in groups 3 to 5) and group 6 a points line without year
        /// (label and points in groups 6 and 7). anneeCourante is passed by reference from match to
        /// match, so the year set by one line applies to every following line until the next year
        /// appears.
        /// </summary>
        private void IntegrerLigneDeCarriereTrimPts(Match ligneRdC, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref int anneeCourante)
        {
            try
            {
                int idxType = 1;
                int offset = 0;
                if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value)) idxType = 1;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[3].Value))
                {
                    idxType = 3;
                    offset = 1;
                }
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[6].Value)) idxType = 6;

                // A year-led points line goes through both methods: the first only records the
                // year from group 3, the second reads label and points from groups 4 and 5 thanks
                // to the offset of 1.
                if (idxType == 1 || idxType == 3)
                {
                    IntegrerLigneDeCarriereTrimPtsLignesAvecAnnee(ligneRdC, carrière, ref anneeCourante, idxType);
                }
                if (idxType == 6 || idxType == 3)
                {
                    IntegrerLigneDeCarriereTrimPtsLignesSansAnnee(ligneRdC, carrière, ref anneeCourante, idxType, offset);
                }
            }
            catch (Exception ex)
            {
                // The error is written to the console and rethrown, so the whole extraction stops
                // at the first line that fails.
                Console.WriteLine($"ExtractionRIS.IntegrerLigneDeCarriereTrimPts() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Handles a quarters line, or the year part of a year-led points line. When the group at
        /// indexType converts to a positive number, it becomes the current year and nothing else is
        /// stored, which is what happens for group 3. Otherwise a line is built for the current
        /// year from the label in group 1 and the quarter digit in group 2, then merged into the
        /// dictionary.
        /// </summary>
        private void IntegrerLigneDeCarriereTrimPtsLignesAvecAnnee(Match ligneRdC, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref int anneeCourante, int indexType)
        {
            try
            {
                AnneeCarriere anneeDeCarriere = null;
                int annee = ConversionHelper.ConvertStringToInt(ligneRdC.Groups[indexType].Value);
                if (annee > 0)
                {
                    anneeCourante = annee;
                    return;
                }
                anneeDeCarriere = new AnneeCarriere()
                {
                    Annee = anneeCourante,
                    Regime = ObtenirRegimeDepuisLibelleNvxRis(ligneRdC.Groups[1].Value),
                    Trimestres = ConversionHelper.ConvertStringToInt(ligneRdC.Groups[2].Value)
                };
                // Labels mapped to no regime (RAFP, IRCEC, empty text) stop here and never reach
                // the dictionary.
                if (anneeDeCarriere.Regime == null) return;

                Tuple<int, string> tuple = new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme);
                // Quarters from several lines with the same year and regime are added up, for
                // example 2 and 2 give 4. For CAVP a second line with an existing key is left out
                // entirely, since neither branch below applies to it.
                if (carrière.ContainsKey(tuple) && anneeDeCarriere.Regime.Acronyme != "CAVP") // Pour la CAVP, on ne peut pas sommer les trimestres (car on peut devoir remplir un formulaire joint)
                {
                    carrière[tuple].Trimestres += anneeDeCarriere.Trimestres;
                }
                else if (!carrière.ContainsKey(tuple))
                {
                    // La régime général est différent pour les trimestres, points Agirc-Arrco, points IRCANTEC
                    // Les régimes supplémentaires RG ne devraient pas être saisis manuellement
                    // Ici, on rejette la ligne de carrière si un autre régime du RG est déjà est prit en compte pour les trimestres
                    if (((anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.RG.ToString()) ||
                        (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SSICO.ToString()) ||
                        (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SSIART.ToString()) ||
                        (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SA_MSA.ToString())))
                    {
                        // RG, SSICO, SSIART and SA_MSA share one quarters counter per year: when
                        // any of them already has a line for this year, the quarters go onto the
                        // first such line found instead of a new key. Example: 2010 RG with 3
                        // quarters, then 2010 SSICO with 1 quarter, leaves a single RG line with 4
                        // quarters.
                        if (carrière.Any(t => t.Key.Item1 == anneeDeCarriere.Annee &&
                            (t.Key.Item2 == RegimesDeRetraite.RG.ToString() ||
                            (t.Key.Item2 == RegimesDeRetraite.SSICO.ToString()) ||
                            (t.Key.Item2 == RegimesDeRetraite.SSIART.ToString()) ||
                            (t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString()))))
                        {
                            carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && 
                            (t.Key.Item2 == RegimesDeRetraite.RG.ToString() ||
                            (t.Key.Item2 == RegimesDeRetraite.SSICO.ToString()) ||
                            (t.Key.Item2 == RegimesDeRetraite.SSIART.ToString()) ||
                            (t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString()))).Value.Trimestres += anneeDeCarriere.Trimestres;
                        }
                        else
                        {
                            carrière.Add(new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme), anneeDeCarriere);
                        }
                    }
                    else
                    {
                        // Regimes outside that group get their own key per year.
                        carrière.Add(new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme), anneeDeCarriere);
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerLigneDeCarriereTrimPtsLignesAvecAnnee() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Handles a points line: the label at indexType + offset decides which points field of a
        /// fresh line for the current year receives the number in the next group, then
        /// CreerOuRemplirAnneeDeCarriere merges that line into the dictionary. The fresh line holds
        /// no quarters, so only points are added by this path.
        /// </summary>
        private void IntegrerLigneDeCarriereTrimPtsLignesSansAnnee(Match ligneRdC, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref int anneeCourante, int indexType, int offset)
        {
            try
            {
                AnneeCarriere anneeDeCarriere = new AnneeCarriere()
                {
                    Annee = anneeCourante,
                    Regime = ObtenirRegimeDepuisLibelleNvxRis(ligneRdC.Groups[indexType + offset].Value)
                };
                if (anneeDeCarriere.Regime == null) return;
                double nbPoints = ConversionHelper.ConvertStringToDouble(ligneRdC.Groups[indexType + offset + 1].Value);
                switch (ligneRdC.Groups[indexType + offset].Value.Trim())
                {
                    case "Agirc-Arrco":
                        // Example: 2018 with 120,5 points fills both PointsArrco and
                        // PointsAgircArrco with 120.5, while 2019 with the same points fills
                        // PointsAgircArrco only.
                        if (anneeDeCarriere.Annee < 2019) // Points Arrco seulement jusqu'à 2018 inclu
                        {
                            anneeDeCarriere.PointsArrco = nbPoints;
                        }
                        anneeDeCarriere.PointsAgircArrco = nbPoints;
                        break;
                    case "RCI":
                    case "L’Assurance retraite (RCI)":
                        anneeDeCarriere.PointsAutres = nbPoints;
                        break;
                    case "Ircantec":
                    case "Ircantec (agent contractuel)":
                    case "Ircantec (élu local)":
                    case "Ircantec (contractuel de droit":
                        anneeDeCarriere.PointsIrcantec = nbPoints;
                        break;
                    case "RAFP":
                        break;
                    default:
                        // Tested in this order, so a label holding both Complémentaire and (ASV)
                        // counts as TB points. Complémentaire, RCO and Section B labels go to
                        // PointsAgircTB; ASV, PCV and Section C to PointsAutres; other Agirc-Arrco
                        // labels follow the same 2019 split as above; any remaining label without
                        // RAFP goes to PointsArrco.
                        if (ligneRdC.Groups[indexType + offset].Value.Contains("Complémentaire") ||
                            ligneRdC.Groups[indexType + offset].Value.Contains("(RCO)") ||
                            ligneRdC.Groups[indexType + offset].Value.Contains("(Section B)"))
                            anneeDeCarriere.PointsAgircTB = nbPoints;
                        else if (ligneRdC.Groups[indexType + offset].Value.Contains("(ASV)") ||
                            ligneRdC.Groups[indexType + offset].Value.Contains("(PCV)") ||
                            ligneRdC.Groups[indexType + offset].Value.Contains("(Section C)"))
                            anneeDeCarriere.PointsAutres = nbPoints;
                        else if (ligneRdC.Groups[indexType + offset].Value.Contains("Agirc-Arrco") && anneeDeCarriere.Annee < 2019) // Points Arrco seulement jusqu'à 2018 inclu
                        {
                            anneeDeCarriere.PointsArrco = nbPoints;
                            anneeDeCarriere.PointsAgircArrco = nbPoints;
                        }
                        else if (ligneRdC.Groups[indexType + offset].Value.Contains("Agirc-Arrco"))
                        {
                            anneeDeCarriere.PointsAgircArrco = nbPoints;
                        }
                        else if (!ligneRdC.Groups[indexType + offset].Value.Contains("RAFP"))
                            anneeDeCarriere.PointsArrco = nbPoints; // Par défaut points Arrco car les Libellés sont "Base", "Tranche A", etc. ou Compensation, Point LIC REF
                        break;
                }
                // Every line that got this far is merged, even one whose points all stayed at
                // zero.
                CreerOuRemplirAnneeDeCarriere(anneeDeCarriere, carrière);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerLigneDeCarriereTrimPtsLignesSansAnnee() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Merges a points line into the dictionary. When the (year, acronym) key exists, quarters
        /// and every points field are summed onto it. Otherwise the new line may first absorb an
        /// existing line of the same year from another regime of the RG, SSICO, SSIART, SA_MSA
        /// group, as decided by the checks below, and is then added under its own key.
        /// </summary>
        private void CreerOuRemplirAnneeDeCarriere(AnneeCarriere anneeDeCarriere, Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            try
            {
                Tuple<int, string> tuple = new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme);
                // Sums field by field; for example an existing 40 PointsAgircArrco plus 12.5 gives
                // 52.5.
                if (carrière.ContainsKey(tuple))
                {
                    carrière[tuple].Trimestres += anneeDeCarriere.Trimestres;
                    carrière[tuple].PointsArrco += anneeDeCarriere.PointsArrco;
                    carrière[tuple].PointsAgircTB += anneeDeCarriere.PointsAgircTB;
                    carrière[tuple].PointsAgircTC += anneeDeCarriere.PointsAgircTC;
                    carrière[tuple].PointsAgircArrco += anneeDeCarriere.PointsAgircArrco;
                    carrière[tuple].PointsAutres += anneeDeCarriere.PointsAutres;
                    carrière[tuple].PointsIrcantec += anneeDeCarriere.PointsIrcantec;
                }
                else
                {
                    // Set by any of the five checks below; each one pairs the incoming regime with
                    // an existing line of the group for the same year whose tested points fields
                    // are zero.
                    bool fusionnerLigneExistante = false;
                    // Incoming RG points while an SSICO or SSIART line of the year has no
                    // PointsAutres.
                    if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.RG.ToString() &&
                        carrière.Any(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.SSICO.ToString() ||
                        t.Key.Item2 == RegimesDeRetraite.SSIART.ToString())))
                    {
                        // Pour le RG : les points Agirc-Arrco, points Irco ou points retraite, trimestres sont pris en compte
                        // et supprime les lignes de carrière sans points ou trimestres pour le SSI
                        KeyValuePair<Tuple<int, string>, AnneeCarriere> tupleSSI = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.SSICO.ToString() || t.Key.Item2 == RegimesDeRetraite.SSIART.ToString()));
                        if (tupleSSI.Value.PointsAutres == 0)
                        {
                            fusionnerLigneExistante = true;
                        }
                    }
                    // Incoming RG points while the SA_MSA line of the year has neither Arrco nor
                    // Agirc-Arrco points.
                    if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.RG.ToString() &&
                        carrière.Any(t => t.Key.Item1 == anneeDeCarriere.Annee && t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString()))
                    {
                        // Pour le RG : les points Agirc-Arrco, points Irco ou points retraite, trimestres sont pris en compte
                        // et supprime les lignes de carrière sans points ou trimestres pour le SA-MSA
                        KeyValuePair<Tuple<int, string>, AnneeCarriere> tupleSA_MSA = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString());
                        if (tupleSA_MSA.Value.PointsArrco == 0)
                        {
                            tupleSA_MSA = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString());
                            if (tupleSA_MSA.Value.PointsAgircArrco == 0)
                            {
                                fusionnerLigneExistante = true;
                            }
                        }
                    }
                    // Incoming SSICO or SSIART points while an RG or SA_MSA line of the year has
                    // neither Arrco nor Agirc-Arrco points.
                    if ((anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SSICO.ToString() || anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SSIART.ToString()) &&
                        carrière.Any(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.RG.ToString() ||
                        t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString())))
                    {
                        // Pour le RG : les points Agirc-Arrco, points Irco ou points retraite, trimestres sont pris en compte
                        // et supprime les lignes de carrière sans points ou trimestres pour le SSI
                        KeyValuePair<Tuple<int, string>, AnneeCarriere> tupleSSI = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.RG.ToString() ||
                        t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString()));
                        if (tupleSSI.Value.PointsArrco == 0)
                        {
                            tupleSSI = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.RG.ToString() ||
                            t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString()));
                            if (tupleSSI.Value.PointsAgircArrco == 0)
                            {
                                fusionnerLigneExistante = true;
                            }
                        }
                    }
                    // Incoming SA_MSA points while an SSICO or SSIART line of the year has no
                    // PointsAutres.
                    if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SA_MSA.ToString() &&
                        carrière.Any(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.SSICO.ToString() ||
                        t.Key.Item2 == RegimesDeRetraite.SSIART.ToString())))
                    {
                        // Pour le RG : les points Agirc-Arrco, points Irco ou points retraite, trimestres sont pris en compte
                        // et supprime les lignes de carrière sans points ou trimestres pour le SSI
                        KeyValuePair<Tuple<int, string>, AnneeCarriere> tupleSSI = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.SSICO.ToString() ||
                        t.Key.Item2 == RegimesDeRetraite.SSIART.ToString()));
                        if (tupleSSI.Value.PointsAutres == 0)
                        {
                            fusionnerLigneExistante = true;
                        }
                    }
                    // Incoming SA_MSA points while the RG line of the year has neither Arrco nor
                    // Agirc-Arrco points.
                    if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SA_MSA.ToString() &&
                        carrière.Any(t => t.Key.Item1 == anneeDeCarriere.Annee && t.Key.Item2 == RegimesDeRetraite.RG.ToString()))
                    {
                        // Pour le RG : les points Agirc-Arrco, points Irco ou points retraite, trimestres sont pris en compte
                        // et supprime les lignes de carrière sans points ou trimestres pour le SA-MSA
                        KeyValuePair<Tuple<int, string>, AnneeCarriere> tupleSA_MSA = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && t.Key.Item2 == RegimesDeRetraite.RG.ToString());
                        if (tupleSA_MSA.Value.PointsArrco == 0)
                        {
                            tupleSA_MSA = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && t.Key.Item2 == RegimesDeRetraite.RG.ToString());
                            if (tupleSA_MSA.Value.PointsAgircArrco == 0)
                            {
                                fusionnerLigneExistante = true;
                            }
                        }
                    }
                    // The line absorbed is the first line of the four regimes found for the year.
                    // Only its quarters and Ircantec points move to the new line, and its other
                    // points go with the removed entry. Example: a 2012 RG line with 4 quarters
                    // and no points, then 2012 SSICO with 300 PointsAutres, leaves a single SSICO
                    // line with 4 quarters and 300 points.
                    if (fusionnerLigneExistante)
                    {
                        // Certaines entreprises déclarre des trimestres sur deux lignes de carrière (correspondant à chaque CERTI session)
                        KeyValuePair<Tuple<int, string>, AnneeCarriere> tupleRG = carrière.First(t => t.Key.Item1 == anneeDeCarriere.Annee && (t.Key.Item2 == RegimesDeRetraite.RG.ToString() ||
                            t.Key.Item2 == RegimesDeRetraite.SSICO.ToString() ||
                            t.Key.Item2 == RegimesDeRetraite.SSIART.ToString() ||
                            t.Key.Item2 == RegimesDeRetraite.SA_MSA.ToString()));
                        anneeDeCarriere.Trimestres += tupleRG.Value.Trimestres;
                        // 2021-04-20 - Ircantec = additionner les points par contre prendre les points Agirc-Arrco du RG puisque risIRC apporte 0 point dans les cas rencontrés
                        anneeDeCarriere.PointsIrcantec += tupleRG.Value.PointsIrcantec;
                        carrière.Remove(tupleRG.Key); // On supprime la ligne de carrière pour le même régime et on la remplace par la ligne de carrière dont les trimestres ont été rajoutés.
                    }
                    // The key is built from the new line, so after a merge the year is held under
                    // the incoming regime instead of the removed one.
                    carrière.Add(new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme), anneeDeCarriere);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.CreerOuRemplirAnneeDeCarriere() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Tells which alternative of the income pattern matched from the first capture group set:
        /// 2 for a row with employer and income, 9 for income without employer, 15 for an employer
        /// from the fixed list such as CHÔMAGE, 19 for dates and income without regime, 24 for bare
        /// dates, 26 for employer, dates and regime without income. The last three exist only in
        /// the ris2022_2023 and risSeptembre2023 patterns. Group 1, a header or separator, returns
        /// 0 and clears the previous regime and employer.
        /// </summary>
        private int DeterminerIndexTypeLigneDeCarriereRevenusRegimes(Match ligneRdC)
        {
            int idxType = 0;
            if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value))
            {
                _regimePrecedent = null;
                _employeurPrecedent = null;
                idxType = 0;
            }
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[2].Value)) idxType = 2;
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[9].Value)) idxType = 9;
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[15].Value)) idxType = 15;
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[19].Value)) idxType = 19;
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[24].Value)) idxType = 24;
            else if (!string.IsNullOrEmpty(ligneRdC.Groups[26].Value)) idxType = 26;
            return idxType;
        }

        /// <summary>
        /// Turns one income row into one career line per calendar year it spans.
        /// RemplirProprietesAnneeDeCarriereParTypeDeLigne reads the groups of the matched
        /// alternative into offset, dates, regime, income, currency and employer. Since employer is
        /// passed by reference across rows, a row without an employer of its own keeps the last
        /// one. Each year line has its regime adjusted from the employer text and is then merged by
        /// AjouterOuModifierCarriere.
        /// </summary>
        private void IntegrerLigneDeCarriereRevenusRegimes(Match ligneRdC, Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref string employeur)
        {
            try
            {
                int idxType = DeterminerIndexTypeLigneDeCarriereRevenusRegimes(ligneRdC);

                if (idxType == 0) return;

                int offset = 0;
                Regime regime = null;
                double revenu = 0.0;
                Welvovo.Model.Entity.Monnaies monnaie = Welvovo.Model.Entity.Monnaies.EUR;
                DateTime dateDebut = DateTime.MinValue;
                DateTime dateFin = DateTime.MinValue;

                RemplirProprietesAnneeDeCarriereParTypeDeLigne(idxType, ligneRdC, ref offset, ref dateDebut, ref dateFin, ref regime, ref revenu, ref monnaie, ref employeur);

                // A zero offset or a missing regime means the row has nothing to store; only the
                // previous regime is forgotten, and the employer is kept.
                if (offset == 0 || regime == null)
                {
                    _regimePrecedent = null;
                    return;
                }

                // Income is never kept for regimes mapped to Autres.
                if (regime.Acronyme == RegimesDeRetraite.Autres.ToString())
                    revenu = 0;

                AnneeCarriere anneeDeCarriere = null;
                // Splits the period by calendar year. Example: 15/03/2010 to 30/06/2012 gives
                // 15/03/2010–31/12/2010, 01/01/2011–31/12/2011 and 01/01/2012–30/06/2012, each
                // line with the same income and regime. When the end year comes before the start
                // year, the loop does not run.
                for (int annee = dateDebut.Year; annee <= dateFin.Year; annee++)
                {
                    DateTime dateDebutRevenu = dateDebut;
                    DateTime dateFinRevenu = dateFin;
                    if (annee > dateDebut.Year) dateDebutRevenu = new DateTime(annee, 1, 1);  //jj/mm/aaaa
                    if (annee < dateFin.Year) dateFinRevenu = new DateTime(annee, 12, 31);  //jj/mm/aaaa

                    // Because employeur is passed by reference, this fixed label also becomes the
                    // employer of the following rows that carry none.
                    if (string.IsNullOrEmpty(employeur))
                        employeur = "Employeur non reconnu - potentiellement entreprise avec un chiffre";

                    string employeurLower = employeur.Trim().ToLower();
                    // The assimilated-quarters flag is raised by case-insensitive substrings
                    // naming unemployment, assimilated quarters, invalidity, military or national
                    // service, parental allowances or RSI quarter buy-back, while maladie only
                    // counts when it is the whole employer text.
                    anneeDeCarriere = new AnneeCarriere()
                    {
                        Annee = annee,
                        Regime = regime,
                        RevenusAnnuel = revenu,
                        Monnaie = monnaie,
                        Employeur = employeur,
                        DateDebut = dateDebutRevenu,
                        DateFin = dateFinRevenu,
                        TypeCarriere = ETypeCarriere.RevenusAnnuels,
                        // 2022-10-12 - Correction où les trimestres sont doublés lors de l'import de CARSAT
                        PossedePotentiellementTrimestresAssimiles =
                        (employeur != null) &&
                         (employeurLower.Contains("chômage") || employeurLower.Contains("chomage") ||
                          employeurLower.Contains("trimestres assimilés") ||
                          employeurLower == "maladie" ||
                          employeurLower.Contains("invalidité") || employeurLower.Contains("militaire") ||
                          employeurLower.Contains("service national") || employeurLower.Contains("parents au foyer") ||
                          employeurLower.Contains("jeune enfant") || employeurLower.Contains("allocation parentale") ||
                          employeurLower.Contains("complément familial") ||
                          employeurLower.Contains("trimestres rachat rsi"))
                    };

                    // Must run before the merge because the dictionary key is built from the
                    // acronym it may change. All year lines of this row reference the same Regime
                    // instance, so a change made for the first year already applies to the
                    // following years.
                    CorrigerRegimeEnFonctionDeEmployeur(anneeDeCarriere);
                    AjouterOuModifierCarriere(anneeDeCarriere, carrière);
                }
                // Only the last year line is remembered; when the loop did not run, both fields
                // become null.
                _regimePrecedent = anneeDeCarriere?.Regime;
                _employeurPrecedent = anneeDeCarriere?.Employeur;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerLigneDeCarriereRevenusRegimes() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Reads the groups of the alternative that matched, from idxType on: 2 employer, start,
        /// end, amount, currency, regime, rest; 9 the same without employer; 15 listed employer,
        /// start, end, rest; 19 start, end, amount, currency, rest; 24 start and end; 26 employer,
        /// start, end, regime, rest. A row without a regime of its own takes the acronym of the
        /// previous row, and a row without employer keeps the one passed in. offset receives the
        /// index of the start-date group, and stays 0 when the dates do not parse.
        /// </summary>
        private void RemplirProprietesAnneeDeCarriereParTypeDeLigne(int idxType, Match m, ref int offset, ref DateTime dateDebut, ref DateTime dateFin, ref Regime regime, ref double revenu, ref Welvovo.Model.Entity.Monnaies monnaie, ref string employeur)
        {
            int idxDate = idxType;
            string libelleRegime = null;
            switch (idxType)
            {
                case 2:
                    employeur = m.Groups[2].Value.Trim();
                    idxDate = 3;
                    revenu = ConversionHelper.ConvertStringToDouble(m.Groups[5].Value);
                    monnaie = EnumHelper.GetValueFromLibelleRIS<Welvovo.Model.Entity.Monnaies>(m.Groups[6].Value);
                    libelleRegime = m.Groups[7].Value + m.Groups[8].Value;
                    break;
                case 9:
                    revenu = ConversionHelper.ConvertStringToDouble(m.Groups[11].Value);
                    monnaie = EnumHelper.GetValueFromLibelleRIS<Welvovo.Model.Entity.Monnaies>(m.Groups[12].Value);
                    libelleRegime = m.Groups[13].Value + m.Groups[14].Value;
                    break;
                case 15:
                    employeur = m.Groups[15].Value.Trim();
                    idxDate = 16;
                    libelleRegime = m.Groups[18].Value;
                    break;
                case 19:
                    revenu = ConversionHelper.ConvertStringToDouble(m.Groups[21].Value);
                    monnaie = EnumHelper.GetValueFromLibelleRIS<Welvovo.Model.Entity.Monnaies>(m.Groups[22].Value);
                    break;
                case 24:
                    break;
                case 26:
                    employeur = m.Groups[26].Value.Trim();
                    idxDate = 27;
                    libelleRegime = m.Groups[29].Value + m.Groups[30].Value;
                    break;
                default:
                    return;
            }

            dateDebut = ObtenirDate(m.Groups[idxDate].Value, true);
            dateFin = ObtenirDate(m.Groups[idxDate + 1].Value, false);
            if (dateDebut == DateTime.MinValue || dateFin == DateTime.MinValue) return;
            offset = idxDate;

            if (!string.IsNullOrWhiteSpace(libelleRegime))
                regime = ObtenirRegimeDepuisLibelleNvxRis(libelleRegime, true);
            else if (_regimePrecedent != null)
                regime = new Regime() { Acronyme = _regimePrecedent.Acronyme };
        }

        /// <summary>
        /// Adds a year line from an income row to the dictionary. An existing (year, acronym) key
        /// receives the income and takes over the row's employer, dates and flags. A CARCDSF-SF
        /// line is folded into an existing CARCDSF-CD line of the same year; that line's Regime
        /// becomes CARCDSF-SF while its key keeps CARCDSF-CD. Otherwise SupprimerLignesInutiles may
        /// absorb an RG or MSA line first, and the new line is added under its own key.
        /// </summary>
        private void AjouterOuModifierCarriere(AnneeCarriere anneeDeCarriere, Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            try
            {
                Tuple<int, string> tuple = new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme);
                if (carrière.ContainsKey(tuple))
                {
                    RemplissageAnneeCarriereSelectionnee(carrière[tuple], anneeDeCarriere);
                }  // Si l'annee est bien déjà présente
                else
                {
                    if (anneeDeCarriere.Regime.Acronyme == "CARCDSF-SF")
                    {
                        tuple = new Tuple<int, string>(anneeDeCarriere.Annee, "CARCDSF-CD");
                        if (carrière.ContainsKey(tuple))
                        {
                            RemplissageAnneeCarriereSelectionnee(carrière[tuple], anneeDeCarriere, true);
                            return;
                        }
                    }

                    // Runs before Add so that an absorbed line is gone before the new key goes in;
                    // Add would throw on an existing key, which the test above has ruled out.
                    SupprimerLignesInutiles(anneeDeCarriere, carrière);
                    carrière.Add(new Tuple<int, string>(anneeDeCarriere.Annee, anneeDeCarriere.Regime.Acronyme), anneeDeCarriere);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.AjouterOuModifierCarriere() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Merges an income row into an existing line: income is summed, while employer, dates,
        /// line type and the assimilated-quarters flag are replaced by the newest row's values, so
        /// the line shows the last period merged. Quarters and points stay as the first pass left
        /// them. Example: 12 000 then 8 000 in the same year and regime give 20 000 with the second
        /// row's employer and dates.
        /// </summary>
        private void RemplissageAnneeCarriereSelectionnee(AnneeCarriere acSelectionnee, AnneeCarriere anneeDeCarriere, bool remplacementRegime = false)
        {
            acSelectionnee.RevenusAnnuel += anneeDeCarriere.RevenusAnnuel;
            if (anneeDeCarriere.RevenusAnnuel > 0)
            {
                // A row with zero income never changes the currency, so an empty row cannot switch
                // a line between FRF and euros.
                acSelectionnee.Monnaie = anneeDeCarriere.Monnaie;
            }
            acSelectionnee.Employeur = anneeDeCarriere.Employeur;
            acSelectionnee.DateDebut = anneeDeCarriere.DateDebut;
            acSelectionnee.DateFin = anneeDeCarriere.DateFin;
            acSelectionnee.TypeCarriere = anneeDeCarriere.TypeCarriere;
            acSelectionnee.PossedePotentiellementTrimestresAssimiles = anneeDeCarriere.PossedePotentiellementTrimestresAssimiles;
            if (remplacementRegime)
            {
                // Only the CARCDSF path passes true, so only that path renames the regime of an
                // existing line.
                acSelectionnee.Regime = anneeDeCarriere.Regime;
            }
        }

        /// <summary>
        /// Before a new line built from income is added, folds into it a same-year general-scheme
        /// line that still holds only what the first pass put there, so the year is not counted
        /// under two regimes. The RG line is looked up by (year, RG), the rule depends on the
        /// incoming regime, and the first rule that applies ends the method.
        /// </summary>
        private void SupprimerLignesInutiles(AnneeCarriere anneeDeCarriere, Dictionary<Tuple<int, string>, AnneeCarriere> carrière)
        {
            try
            {
                Tuple<int, string> tuple = new Tuple<int, string>(anneeDeCarriere.Annee, RegimesDeRetraite.RG.ToString());
                // AVPF takes over an RG line with no points and no income; in effect only quarters
                // move, for example 4 RG quarters become 4 AVPF quarters.
                if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.AVPF.ToString() && carrière.ContainsKey(tuple) && carrière[tuple].PointsArrco == 0 && carrière[tuple].PointsAgircArrco == 0 && carrière[tuple].PointsAgircTB == 0 && carrière[tuple].PointsAgircTC == 0 && carrière[tuple].PointsAutres == 0 && carrière[tuple].PointsIrcantec == 0 && carrière[tuple].RevenusAnnuel == 0)
                {
                    anneeDeCarriere.IdRegimeRattachementAutreSituation = 18; // On passe le régime en AF (Autres Situations). Sinon problème si plusieurs régimes différents et donc choix à faire car plusieurs régimes AVPF.
                    anneeDeCarriere.RevenusAnnuel += carrière[tuple].RevenusAnnuel;
                    anneeDeCarriere.Trimestres += carrière[tuple].Trimestres;
                    carrière.Remove(tuple); // On supprime la ligne de carrière pour avpf.
                    return;
                }
                // CHOMAGE and SERVICE take over an RG line with no income, keeping its quarters
                // and all of its points.
                if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.CHOMAGE.ToString() ||
                    anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SERVICE.ToString())
                {
                    if (carrière.ContainsKey(tuple) && carrière[tuple].RevenusAnnuel == 0)
                    {
                        anneeDeCarriere.IdRegimeRattachementAutreSituation = 18; // On passe le régime en AF (Autres Situations). Sinon problème si plusieurs régimes différents et donc choix à faire car plusieurs régimes AVPF.
                        anneeDeCarriere.Trimestres += carrière[tuple].Trimestres;
                        anneeDeCarriere.PointsArrco += carrière[tuple].PointsArrco;
                        anneeDeCarriere.PointsAgircArrco += carrière[tuple].PointsAgircArrco;
                        anneeDeCarriere.PointsAgircTB += carrière[tuple].PointsAgircTB;
                        anneeDeCarriere.PointsAgircTC += carrière[tuple].PointsAgircTC;
                        anneeDeCarriere.PointsAutres += carrière[tuple].PointsAutres;
                        anneeDeCarriere.PointsIrcantec += carrière[tuple].PointsIrcantec;
                        carrière.Remove(tuple); // On supprime la ligne de carrière du régime général.
                        return;
                    }
                }
                // SSICO and SSIART take over an RG line only when it has neither income nor
                // points, and only its quarters move.
                if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SSICO.ToString() ||
                anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SSIART.ToString())
                {
                    if (carrière.ContainsKey(tuple) && carrière[tuple].RevenusAnnuel == 0 && carrière[tuple].PointsArrco == 0 && carrière[tuple].PointsAgircArrco == 0 && carrière[tuple].PointsAgircTB == 0 && carrière[tuple].PointsAgircTC == 0 && carrière[tuple].PointsAutres == 0 && carrière[tuple].PointsIrcantec == 0)
                    {
                        anneeDeCarriere.Trimestres += carrière[tuple].Trimestres;
                        carrière.Remove(tuple); // On supprime la ligne de carrière du régime général.
                        return;
                    }
                }
                // SA_MSA takes over an RG line with no income, with all of its quarters and
                // points.
                if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.SA_MSA.ToString())
                {
                    if (carrière.ContainsKey(tuple) && carrière[tuple].RevenusAnnuel == 0)
                    {
                        anneeDeCarriere.Trimestres += carrière[tuple].Trimestres;
                        anneeDeCarriere.PointsArrco += carrière[tuple].PointsArrco;
                        anneeDeCarriere.PointsAgircArrco += carrière[tuple].PointsAgircArrco;
                        anneeDeCarriere.PointsAgircTB += carrière[tuple].PointsAgircTB;
                        anneeDeCarriere.PointsAgircTC += carrière[tuple].PointsAgircTC;
                        anneeDeCarriere.PointsAutres += carrière[tuple].PointsAutres;
                        anneeDeCarriere.PointsIrcantec += carrière[tuple].PointsIrcantec;
                        carrière.Remove(tuple); // On supprime la ligne de carrière du régime général.
                        return;
                    }
                }
                // Acronyms starting with MSA_ look at the plain MSA line of the year instead of RG
                // and take its quarters and points when it has no income.
                if (anneeDeCarriere.Regime.Acronyme.Contains(RegimesDeRetraite.MSA.ToString() + "_"))  // MSA_CC_P, MSA_CJ_P ou MSA_CJ_S
                {
                    tuple = new Tuple<int, string>(anneeDeCarriere.Annee, RegimesDeRetraite.MSA.ToString());
                    if (carrière.ContainsKey(tuple) && carrière[tuple].RevenusAnnuel == 0)
                    {
                        anneeDeCarriere.Trimestres += carrière[tuple].Trimestres;
                        anneeDeCarriere.PointsArrco += carrière[tuple].PointsArrco;
                        anneeDeCarriere.PointsAgircArrco += carrière[tuple].PointsAgircArrco;
                        anneeDeCarriere.PointsAgircTB += carrière[tuple].PointsAgircTB;
                        anneeDeCarriere.PointsAgircTC += carrière[tuple].PointsAgircTC;
                        anneeDeCarriere.PointsAutres += carrière[tuple].PointsAutres;
                        anneeDeCarriere.PointsIrcantec += carrière[tuple].PointsIrcantec;
                        carrière.Remove(tuple); // On supprime la ligne de carrière pour msa_cc_p.
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.SupprimerLignesInutiles() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Rewrites the acronym of a year line from words found in its lower-cased employer text.
        /// MSA lines are first split into SA_MSA or MSA_CC_P, then the chain below runs for every
        /// regime, first match winning, and can override that result: an MSA line with employer
        /// "Conjoint collaborateur" becomes MSA_CC_P and then SSICO. Lines matching no word keep
        /// their acronym. The Regime object is changed in place, not replaced.
        /// </summary>
        private void CorrigerRegimeEnFonctionDeEmployeur(AnneeCarriere anneeDeCarriere)
        {
            try
            {
                string employeur = (anneeDeCarriere.Employeur == null) ? string.Empty : anneeDeCarriere.Employeur.Trim().ToLower();
                if (anneeDeCarriere.Regime.Acronyme == RegimesDeRetraite.MSA.ToString())
                {
                    if (employeur.Contains("activité salariée")
                        || employeur.Contains("activité salarié"))
                    {
                        anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.SA_MSA.ToString();
                    }
                    else if (employeur.Contains("conjoint de chef\nd'exploitation"))
                    {
                        // This test needs the line break between chef and d'exploitation to be
                        // kept in the employer text; the collaborateur test below covers other
                        // wordings.
                        anneeDeCarriere.Regime.Acronyme = "MSA_CC_P";
                    }
                    else if (employeur.Contains("collaborateur"))
                    {
                        anneeDeCarriere.Regime.Acronyme = "MSA_CC_P";
                    }
                }

                // Independent-worker words come before military, midwife, unemployment, sickness
                // and the rest, so a text holding two of these takes the first in this order.
                if (employeur.Contains("chef d'entreprise") ||
                    employeur.Contains("micro-entrepreneur") ||
                    employeur.Contains("chefd'entreprise") ||
                    employeur.Contains("conjoint collaborateur") ||
                    employeur.Contains("travailleur indépendant"))
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.SSICO.ToString();
                }
                else if (employeur.Contains("militaire") || employeur.Contains("service national"))  // 2021-06-28 - si votre ligne est catégorisé "Service National, Service Militaire actif, Soldat, colonel, général..." en dernière position, il faut que ce soit le cas (SERVICE existant)
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.SERVICE.ToString();
                }
                else if (employeur.Contains("sage-femme"))
                {
                    anneeDeCarriere.Regime.Acronyme = "CARCDSF-SF";
                }
                else if (employeur.Contains("chômage") || employeur.Contains("chomage") ||
                          employeur.Contains("trimestres assimilés"))
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.CHOMAGE.ToString();
                }
                else if (employeur.Contains("maladie")) // 2023-01-26 - Prise en compte du nouveau nom de la branche Maladie = "Maladie, maternité (invalidité accident de travail)" au lieu de "Maladie, maternité, accident du travail + invalidité"
                {
                    // Maladie is tested before invalidité, so a label such as "maladie, maternité
                    // (invalidité accident de travail)" becomes MALADIE, not INVALIDITE.
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.MALADIE.ToString();
                }
                else if (employeur.Contains("invalidité") || employeur.Contains("accident du travail")) // 2023-01-26 - Prise en compte du nouveau nom de la branche Invalidité = "Invalidité (rente accident de travail)" au lieu de "Pension d'invalidité et/ou rente accidents du travail"
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.INVALIDITE.ToString();
                }
                else if (employeur.Contains("parents au foyer") || employeur.Contains("jeune enfant") || employeur.Contains("allocation parentale") || employeur.Contains("complément familial"))
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.AVPF.ToString();
                }
                else if (employeur.Contains("rachat de\ntrimestres (taux et\ndurée)") || employeur.Contains("trimestres rachat rsi")) // Spécifique pour les trimestres rachetés lors du passage au RSI
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.RACHAT_TX_DUREE.ToString();
                }
                else if (employeur.Contains("trimestres équivalents"))  // Traitement des périodes équivalent pour relezé de carrière CARSAT
                {
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.AF.ToString();
                }
                else if (employeur.Contains("rachat de\ntrimestres (taux)")) // Fraiter rachat de trimestre de la MSA
                {
                    // The taux-only buy-back wording differs from the taux et durée wording tested
                    // above, so the two never compete.
                    anneeDeCarriere.Regime.Acronyme = RegimesDeRetraite.RACHAT_TX.ToString();
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.CorrigerRegimeEnFonctionDeEmployeur() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Refreshes the Agirc-Arrco points of an existing career from a points statement or an
        /// older RIS. Agirc-Arrco, Arrco and Agirc TB and TC points are first set to zero on the
        /// caller's own objects, then the lines are read with the parser that fits typeFichier and
        /// points are added back year by year. The result wraps the AnneeCarriere objects held in
        /// the working dictionary; when the document is not recognised, it still holds the zeroed
        /// points.
        /// </summary>
        public ObservableCollection<AnneeCarriere> ExtrairePointsAgircArrco(ObservableCollection<AnneeCarriere> Carriere, ETypeFichierRis typeFichier)
        {
            // The current year and the end-of-year flag live outside the loop and are passed by
            // reference, so each line sees what the lines before it set.
            int annéeCourante = 0;
            bool dernièreLigneAnnéeEnCours = false;
            try
            {
                // Pré-processing - On remet les points AGIRC ARRCO des années de carrière à 0
                Dictionary<Tuple<int, string>, AnneeCarriere> carrière = NettoyagePointsCarriere(Carriere);

                // Pré-processing
                MatchCollection lignesRis = ExtraireLignesPointsAgircArrco(typeFichier, out bool version2019);

                // The extraction step only ever sets FormatValide to false, so a false value
                // already on the instance also leads here and no points are read.
                if (!FormatValide || lignesRis == null || lignesRis.Count == 0)
                {
                    FormatValide = false;
                }
                else
                {
                    FormatValide = true;
                    // premiereLigne and nouvellePage are only used by the older RIS layout, passed
                    // by reference so they survive from one line to the next.
                    bool premiereLigne = true;  // détection premiere ligne
                    bool nouvellePage = true;

                    switch (typeFichier) // Si les fichier est un relevé de point AGIRC ARRCO
                    {
                        case ETypeFichierRis.RelevéAgircArrco:
                            for (int i = 0; i < lignesRis.Count; i++)
                            {
                                Match ligneRdC = lignesRis[i];

                                // Traiter la ligne de carrière en fonction de son type
                                IntegrerPointsAgircArrco(ligneRdC, ref carrière, ref annéeCourante);
                            }
                            break;
                        case ETypeFichierRis.RelevéAgircArrco2023:
                            for (int i = 0; i < lignesRis.Count; i++)
                            {
                                Match ligneRdC = lignesRis[i];

                                // Traiter la ligne de carrière en fonction de son type
                                IntegrerPointsAgircArrco2023(ligneRdC, ref carrière, ref annéeCourante);
                            }
                            break;
                        default:
                            for (int i = 0; i < lignesRis.Count; i++)
                            {
                                IntegrerPointsAgircArrco(ref carrière, ref annéeCourante, ref nouvellePage, ref premiereLigne, ref dernièreLigneAnnéeEnCours, lignesRis, i, version2019);
                            }
                            break;
                    }

                }

                // Values come out in dictionary enumeration order, not sorted by year.
                return new ObservableCollection<AnneeCarriere>(carrière.Values);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtrairePointsAgircArrco() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }
        }

        /// <summary>
        /// Zeroes Agirc-Arrco, Arrco and Agirc TB and TC points on each given line in place and
        /// indexes the lines by (year, acronym); PointsAutres and PointsIrcantec keep their values.
        /// Two lines with the same year and acronym make Add throw, and a line without a Regime
        /// fails when its Acronyme is read.
        /// </summary>
        private Dictionary<Tuple<int, string>, AnneeCarriere> NettoyagePointsCarriere(ObservableCollection<AnneeCarriere> Carriere)
        {
            Dictionary<Tuple<int, string>, AnneeCarriere> carrière = new Dictionary<Tuple<int, string>, AnneeCarriere>();
            foreach (AnneeCarriere anneeCarriere in Carriere)
            {
                anneeCarriere.PointsAgircArrco = 0;
                anneeCarriere.PointsArrco = 0;
                anneeCarriere.PointsAgircTB = 0;
                anneeCarriere.PointsAgircTC = 0;

                carrière.Add(new Tuple<int, string>(anneeCarriere.Annee, anneeCarriere.Regime.Acronyme), anneeCarriere);
            }
            return carrière;
        }

        /// <summary>
        /// Reads and checks the document text, then picks the regex set for the statement type.
        /// Null is returned, with FormatValide false, for other types or when neither Agirc-Arrco
        /// heading is present. version2019 comes back true unless ExtrairePointsArrcoAgirc sets it
        /// while reading an older RIS.
        /// </summary>
        private MatchCollection ExtraireLignesPointsAgircArrco(ETypeFichierRis typeFichier, out bool version2019)
        {
            version2019 = true;
            MatchCollection lignesRis = null;
            // The combined flags accept typeFichier only when every flag it sets is one of these
            // three.
            if ((ETypeFichierRis.AncienRis | ETypeFichierRis.RelevéAgircArrco | ETypeFichierRis.RelevéAgircArrco2023).HasFlag(typeFichier))
            {
                string texteExtraitDuPdf = ExtraireTexte();
                // Only the older RIS text goes through NettoyerTexte before matching.
                if (typeFichier == ETypeFichierRis.AncienRis) texteExtraitDuPdf = NettoyerTexte(texteExtraitDuPdf);


                // Vérification que le pdf soit bien un relevé de points AGIRC ARRCO
                if (string.IsNullOrEmpty(texteExtraitDuPdf) || !texteExtraitDuPdf.Contains("Votre relevé de points Agirc-Arrco")
                    && !texteExtraitDuPdf.Contains("RETRAITE COMPLÉMENTAIRE DES SALARIÉS DU SECTEUR PRIVÉ"))
                {
                    // && binds tighter than ||, so the text is rejected when it is empty or holds
                    // neither heading.
                    FormatValide = false;
                }
                else if (typeFichier == ETypeFichierRis.RelevéAgircArrco2023)
                {
                    lignesRis = ExtraireLignesAgirArrco2023(texteExtraitDuPdf);
                }
                else if (typeFichier == ETypeFichierRis.RelevéAgircArrco)
                {
                    lignesRis = ExtraireLignesPointsAgircArrco(texteExtraitDuPdf);
                }
                else
                {
                    lignesRis = ExtrairePointsArrcoAgirc(texteExtraitDuPdf, out version2019);
                }
            }
            else
            {
                FormatValide = false;
            }
            return lignesRis;
        }

        /// <summary>
        /// Reads one line of a 2023 Agirc-Arrco statement. idxType is moved to the start-date group
        /// of whichever of the five alternatives matched: groups 1, 8 and 19 are labels, so the
        /// date follows at 2, 9 and 20, while groups 14 and 23 are the start date themselves. That
        /// date's year becomes the current year, and a date that does not parse leaves the previous
        /// year in place, before AjouterPointsComplementaireCarriere adds the points.
        /// </summary>
        private void IntegrerPointsAgircArrco2023(Match ligneRdC, ref Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref int annéeCourante)
        {
            try
            {
                int idxType = 1;
                if (!string.IsNullOrEmpty(ligneRdC.Groups[1].Value)) idxType = 2;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[8].Value)) idxType = 9;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[14].Value)) idxType = 14;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[19].Value)) idxType = 20;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[23].Value)) idxType = 23;

                if (!string.IsNullOrEmpty(ligneRdC.Groups[idxType].Value))
                {
                    // Start dates here are full dd/mm/yyyy, so ObtenirDate uses them as they are
                    // and the flag only matters for a bare year.
                    DateTime dateDebut = ObtenirDate(ligneRdC.Groups[idxType].Value, true);
                    if (dateDebut != DateTime.MinValue)
                    {
                        annéeCourante = dateDebut.Year;
                    }
                }

                AjouterPointsComplementaireCarriere(annéeCourante, carrière, ligneRdC, false, idxType, true);

            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerPointsAgircArrco() (depuis relevé points AGIRC-ARRCO) : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }
        }

        /// <summary>
        /// Reads one line of the pre-2023 Agirc-Arrco statement, whose three alternatives start at
        /// groups 1, 8 and 16 with a year column followed by start and end dates. The year column
        /// becomes 31 December of that year; when it holds only a slash, the end date two groups
        /// further on is used instead. Example: "/" with end date 30/06/2015 makes 2015 the current
        /// year. A column of spaces does not parse, so the year of the previous line is kept.
        /// </summary>
        private void IntegrerPointsAgircArrco(Match ligneRdC, ref Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref int annéeCourante)
        {
            try
            {
                int idxType = 1;
                if (!string.IsNullOrEmpty(ligneRdC.Groups[2].Value)) idxType = 1;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[9].Value)) idxType = 8;
                else if (!string.IsNullOrEmpty(ligneRdC.Groups[17].Value)) idxType = 16;

                string dateDebut = ligneRdC.Groups[idxType].Value;
                if (!string.IsNullOrEmpty(dateDebut))
                {
                    DateTime dateDebutRevenu = DateTime.MinValue;
                    if (dateDebut.Trim() == "/")
                        dateDebutRevenu = ObtenirDate(ligneRdC.Groups[idxType + 2].Value, false);
                    else
                        dateDebutRevenu = ObtenirDate(ligneRdC.Groups[idxType].Value, false);

                    if (dateDebutRevenu != DateTime.MinValue)
                    {
                        annéeCourante = dateDebutRevenu.Year;
                    }
                }

                AjouterPointsComplementaireCarriere(annéeCourante, carrière, ligneRdC, true, idxType, false);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerPointsAgircArrco() (depuis relevé points AGIRC-ARRCO) : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }
        }

        /// <summary>
        /// Reads one line of an older RIS, where the year of a points line may only be found on
        /// other lines. Page-end and year-end marker lines only update the state flags and carry no
        /// points. A year-end marker closes the current year only when no page-end marker came
        /// after the last points line. Once points are added, the year is reset to zero when the
        /// line closed the year or was the very first one, so ObtenirAnneeCourante has to find the
        /// year again for the next line.
        /// </summary>
        private void IntegrerPointsAgircArrco(ref Dictionary<Tuple<int, string>, AnneeCarriere> carrière, ref int annéeCourante, ref bool nouvellePage, ref bool premiereLigne, ref bool dernièreLigneAnnéeEnCours, MatchCollection lignesRis, int indexFor, bool version2019)
        {
            // Index list passed unchanged to ObtenirAnneeCourante.
            List<int> idxTypeACollecter = new List<int>() { 1, 7, 16, 26, 31, 36, 43, 51, 55, 59, 64, 70 };
            try
            {
                Match ligneRdC = lignesRis[indexFor];

                // Once a page-end marker is seen, nouvellePage stays true through further markers
                // until a points line clears it.
                nouvellePage = nouvellePage || (ligneRdC.Value == "X297A00");

                if (ligneRdC.Value == "X297A00") // Fin de page
                {
                    return;
                }
                else if (ligneRdC.Value == "*****") // Fin d'année
                {
                    dernièreLigneAnnéeEnCours = !nouvellePage;
                    return;
                }


                nouvellePage = false;

                // The two layouts number their groups differently, so the index comes from the
                // helper that matches version2019.
                int idxType = (version2019) ? ObtenirIndexTypeLigneDePointsArrcoAgircVersion2019(ligneRdC) : ObtenirIndexTypeLigneDePointsArrcoAgirc(ligneRdC);

                if (idxType == 1 || idxType == 16 || idxType == 31 || idxType == 43 || idxType == 55 || idxType == 64) // type dessiné avec des membres sur des lignes différentes
                {
                    dernièreLigneAnnéeEnCours = true;
                }

                #region Détermination de l'année courante
                // Pour pallier au problème pour déterminer l'année courante
                annéeCourante = ObtenirAnneeCourante(annéeCourante, indexFor, lignesRis, dernièreLigneAnnéeEnCours, idxTypeACollecter);
                #endregion

                AjouterPointsComplementaireCarriere(annéeCourante, carrière, ligneRdC, false, idxType, false);

                if (dernièreLigneAnnéeEnCours || premiereLigne)
                {
                    // Resetting to zero makes ObtenirAnneeCourante look the year up again instead
                    // of carrying it over.
                    annéeCourante = 0;
                    dernièreLigneAnnéeEnCours = false;
                    premiereLigne = false;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerPointsAgircArrco() (depuis ancien RIS) : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }
        }

        #endregion Constructeurs et propriétés
        #region Extraction PDF CARSAT

        /// <summary>
        /// Updates the caller's career from a regional fund statement: for each matched row it
        /// finds or creates the line for the current year and regime, then sets its quarters and
        /// income. The collection passed in is changed in place and returned. As for the points
        /// statement, a false FormatValide already on the instance makes the method return the
        /// collection untouched.
        /// </summary>
        public ObservableCollection<AnneeCarriere> ExtraireReleveCARSAT(ObservableCollection<AnneeCarriere> Carriere)
        {
            // State carried from row to row: current year, regime of the previous row and last
            // quarter count, used by rows that hold none of these.
            int annéeCourante = 0;
            string regimeCourant = string.Empty;
            int nbTrimestresCourant = 0;
            try
            {
                MatchCollection lignesRis = ExtraireLignesReleveCARSAT();

                if (!FormatValide || lignesRis == null || lignesRis.Count == 0)
                {
                    FormatValide = false;
                }
                else
                {
                    FormatValide = true;

                    for (int i = 0; i < lignesRis.Count; i++)
                    {
                        Match ligneRdC = lignesRis[i];

                        IntegrerLignesReleveCARSAT(ligneRdC, ref Carriere, ref annéeCourante, ref regimeCourant, ref nbTrimestresCourant);
                    }
                }


                return Carriere;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireReleveCARSAT() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }

        }

        /// <summary>
        /// Returns null and sets FormatValide false unless the text holds the statement heading.
        /// </summary>
        private MatchCollection ExtraireLignesReleveCARSAT()
        {
            MatchCollection lignesRis = null;
            string texteExtraitDuPdf = ExtraireTexte();
            if (string.IsNullOrEmpty(texteExtraitDuPdf) || texteExtraitDuPdf.IndexOf("Relevé de carrière à la date du") == -1)
            {
                FormatValide = false;
            }
            else
            {
                lignesRis = ExtraireLignesReleveCARSAT(texteExtraitDuPdf);
            }
            return lignesRis;
        }

        /// <summary>
        /// Applies one fund-statement row. idxType is the first non-empty group and so identifies
        /// the alternative: rows at 1, 7, 12, 18, 23 and 28 begin with a year column, 33 and 36
        /// carry a branch and amounts only, 38 and 42 a branch and quarters. A year in the row
        /// becomes the current year; rows before any year, and year-less rows starting with sauf,
        /// en euros or Majoration, are skipped.
        /// </summary>
        private void IntegrerLignesReleveCARSAT(Match ligneRdC, ref ObservableCollection<AnneeCarriere> carrière, ref int annéeCourante, ref string regimeCourant, ref int nbTrimestresCourant)
        {
            try
            {
                int idxType = DeterminerIndexTypeLigneDeCarriereCARSAT(ligneRdC);

                int year = ConversionHelper.ConvertStringToInt(ligneRdC.Groups[idxType].Value);
                if (year > 0)
                {
                    annéeCourante = year;
                }

                if (annéeCourante == 0 || (year == 0 && (ligneRdC.Value.StartsWith("sauf") || ligneRdC.Value.StartsWith("en euros") || ligneRdC.Value.StartsWith("Majoration"))))
                    return;

                // Kept so GestionRevenusCarsat can tell whether consecutive rows share a regime.
                string regimePrecedent = regimeCourant;
                regimeCourant = DeterminerRegimeLigneDeCarriereCARSAT(ligneRdC, idxType);
                // An empty regime marks an equivalent-periods row, which is skipped; regimeCourant
                // is still left empty, so the next row counts as a regime change.
                if (regimeCourant == string.Empty) return;

                AnneeCarriere anneeCarriereSelectionnee = DeterminerTupleAModifierLigneDeCarriereCARSAT(carrière, annéeCourante, regimeCourant);
                if (anneeCarriereSelectionnee == null) return;

                // Set on every row that reaches a line, whether or not the row carries quarters.
                anneeCarriereSelectionnee.EstTrimestresSaisieManuelle = true;
                string sRevenus = string.Empty;

                // Quarters are assigned, not added. Year-led rows hold the quarter digit two
                // groups after the year and the first amount four groups after, for example groups
                // 3 and 5 for alternative 1. Rows 33 and 36 reuse the last quarter count seen, and
                // rows 38 and 42 carry quarters but no amount.
                switch (idxType)
                {
                    case 1:
                    case 7:
                    case 12:
                    case 18:
                    case 23:
                    case 28:
                        sRevenus = ligneRdC.Groups[idxType + 4].Value;
                        anneeCarriereSelectionnee.Trimestres = ConversionHelper.ConvertStringToInt(ligneRdC.Groups[idxType + 2].Value);
                        nbTrimestresCourant = anneeCarriereSelectionnee.Trimestres;
                        break;
                    case 33:
                    case 36:
                        sRevenus = ligneRdC.Groups[idxType + 1].Value;
                        anneeCarriereSelectionnee.Trimestres = nbTrimestresCourant;
                        break;
                    case 38:
                        anneeCarriereSelectionnee.Trimestres = ConversionHelper.ConvertStringToInt(ligneRdC.Groups[idxType + 2].Value);
                        break;
                    case 42:
                        anneeCarriereSelectionnee.Trimestres = ConversionHelper.ConvertStringToInt(ligneRdC.Groups[idxType + 1].Value);
                        break;
                }
                GestionRevenusCarsat(idxType, sRevenus, anneeCarriereSelectionnee, annéeCourante, regimeCourant, regimePrecedent);
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.IntegrerLignesReleveCARSAT() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }
        }

        /// <summary>
        /// Parses the row's amount and stores it as income. A leading "0 " block is dropped first,
        /// and a value above 1 000 000 is parsed again from its first space on. For SSICO and
        /// SSIART in years up to 2001 the amount is multiplied by 6.55957, so 1 000 becomes 6
        /// 559.57. Year-led rows always replace the income; other rows replace it when the regime
        /// differs from the previous row and add to it otherwise.
        /// </summary>
        private void GestionRevenusCarsat(int indexTypeLigne, string sRevenus, AnneeCarriere acSelectionnee, int annéeCourante, string regimeCourant, string regimePrecedent)
        {
            // Example: "0 1 234,56" becomes " 1 234,56" before parsing.
            if (sRevenus.Length > 0 && sRevenus.IndexOf(" ") > -1 && sRevenus[0] == '0')
            {
                sRevenus = sRevenus.Substring(sRevenus.IndexOf(" "));
            }

            double revenu = ConversionHelper.ConvertStringToDouble(sRevenus);
            if (revenu > 1000000) // Correaction d'une erreur dans le cas où il y a un espacement entre deux chiffres de la partie à virgule
                                  // ex 178 262 , 00€ -> ici, cela devrait être 178 262,00€ mais il y une espace (souvent échappée lors de la conversion PDF -> txt)
            {
                revenu = ConversionHelper.ConvertStringToDouble(sRevenus.Substring(sRevenus.IndexOf(" ")));
            }

            if (regimeCourant == RegimesDeRetraite.SSICO.ToString() || regimeCourant == RegimesDeRetraite.SSIART.ToString())
            {
                if (annéeCourante <= 2001)
                {
                    revenu *= 6.55957; // 43 geste xml - convert Carsat - revolorisation = 6.55957 - ne doit pas être fait en 2ème line
                }
            }

            // RevenuRevalorise is reset on every row handled here.
            acSelectionnee.RevenuRevalorise = 0;

            // Gestion erreur carsat
            switch (indexTypeLigne)
            {
                case 1:
                case 12:
                    acSelectionnee.RevenusAnnuel = revenu;
                    break;
                default:
                    switch (indexTypeLigne)
                    {
                        case 7:
                        case 18:
                        case 23:
                        case 28:
                            acSelectionnee.RevenusAnnuel = revenu;
                            break;
                        default:
                            // Example: two consecutive RG rows for 2005 with 1 000 and 500, after
                            // a row of another regime, leave 1 500: the first replaces, the second
                            // adds.
                            if (regimeCourant != regimePrecedent)
                            {
                                acSelectionnee.RevenusAnnuel = revenu;
                            }
                            else
                            {
                                acSelectionnee.RevenusAnnuel = acSelectionnee.RevenusAnnuel + revenu;
                            }
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Maps the branch text of a fund-statement row to an acronym. Rows 33, 36 and 42 hold the
        /// branch in their first group, the others one group after the year. Matching is by
        /// lower-case substring in the order listed, first hit winning, so "fonct pension
        /// militaire" gives Autres before the plain militaire test is reached. An empty result
        /// makes the caller skip the row.
        /// </summary>
        private string DeterminerRegimeLigneDeCarriereCARSAT(Match ligneRdC, int indexTypeLigne)
        {
            string g;

            switch (indexTypeLigne)
            {
                case 33:
                case 36:
                case 42:
                    g = ligneRdC.Groups[indexTypeLigne].ToString().ToLower();
                    break;
                default:
                    g = ligneRdC.Groups[indexTypeLigne + 1].ToString().ToLower();
                    break;

            }

            if (g.Contains("périodes équivalentes"))
            {
                return string.Empty;
            }

            switch (g)
            {
                case string groupe when groupe.Contains("activité régime général"):
                    return "RG"; // formate OK
                case string groupe when groupe.Contains("assurance vieillesse des parents au foyer"):
                    return "AVPF"; // formate OK
                case string groupe when groupe.Contains("activité l'assurance retraite-commerçants"):
                    return "SSICO"; // formate OK
                // Commerçants and artisans both give SSICO.
                case string groupe when groupe.Contains("activité l'assurance retraite-artisans"):
                    return "SSICO"; // formate OK
                case string groupe when groupe.Contains("activité salariée agricole"):
                    return "SA_MSA"; // formate OK
                case string groupe when groupe.Contains("activité salariée cnracl"):
                    return "Autres";
                case string groupe when groupe.Contains("activité salariée crpcen"):
                    return "Autres";
                case string groupe when groupe.Contains("fonct pension militaire"):
                    return "Autres";
                case string groupe when groupe.Contains("militaire"):
                    return "SERVICE"; // formate OK
                case string groupe when groupe.Contains("chômage"):
                    return "CHOMAGE"; // formate OK
                case string groupe when groupe.Contains("maladie"):
                    return "MALADIE"; // formate OK
                case string groupe when groupe.Contains("msa (expl)"):
                    return "MSA";
                case string groupe when groupe.Contains("pension invalidité"):
                    return "INVALIDITE"; // formate OK
                case string groupe when groupe.Contains("carpimko"):
                    return "CARPIMKO"; // formate OK
                case string groupe when groupe.Contains("cipav"):
                    return "CIPAV"; // formate OK
                case string groupe when groupe.Contains("cavec"):
                    return "CAVEC"; // formate OK
                case string groupe when groupe.Contains("carmf"):
                    return "CARMF"; // formate OK
                case string groupe when groupe.Contains("cavom"):
                    return "CAVOM"; // formate OK
                case string groupe when groupe.Contains("carcdsf"):
                    return "CARCDSF-SF"; // formate OK
                case string groupe when groupe.Contains("cnbf"):
                    return "CNBF"; // formate OK
                case string groupe when groupe.Contains("cprn"):
                    return "CPRN"; // formate OK
                case string groupe when groupe.Contains("cavp"):
                    return "CAVP"; // formate OK
                case string groupe when groupe.Contains("carpv"):
                    return "CARPV"; // formate OK
                case string groupe when groupe.Contains("cavamac"):
                    return "CAVAMAC"; // formate OK
            }

            // Pour formatage défaut
            if (!g.Contains("activité salariée msa") &&
                !g.Contains("activité salariée carcd") &&
                !g.Contains("activité salariée cnracl") &&
                g.Contains("activité salariée "))
            {
                // A branch holding "activité salariée " that matched nothing above and is not MSA,
                // CARCD or CNRACL becomes ETRANGER; every other unmatched text, an empty one
                // included, falls back to RG.
                return RegimesDeRetraite.ETRANGER.ToString();
            }
            else
            {
                return RegimesDeRetraite.RG.ToString();
            }
        }

        /// <summary>
        /// Returns the first line of the collection with that year and acronym, or creates one with
        /// only year and acronym set and appends it, so every row reaching here has a line to write
        /// into.
        /// </summary>
        private AnneeCarriere DeterminerTupleAModifierLigneDeCarriereCARSAT(ObservableCollection<AnneeCarriere> carrière, int annéeCourante, string regimeCourant)
        {
            AnneeCarriere anneeCarriereSelectionnee = carrière.FirstOrDefault(ac => ac.Annee == annéeCourante && ac.Regime.Acronyme == regimeCourant);

            if (anneeCarriereSelectionnee == null)
            {
                anneeCarriereSelectionnee = new AnneeCarriere()
                {
                    Annee = annéeCourante,
                    Regime = new Regime()
                    {
                        Acronyme = regimeCourant
                    }
                };
                carrière.Add(anneeCarriereSelectionnee);
            }

            return anneeCarriereSelectionnee;
        }

        /// <summary>
        /// Index of the first group that took part in the match, even with an empty value, so a
        /// year column made of spaces or of nothing still selects its own alternative. Defaults to
        /// 1 when no group took part.
        /// </summary>
        private int DeterminerIndexTypeLigneDeCarriereCARSAT(Match ligneRdC)
        {
            int idxType = 1;
            for (int i = 1; i < ligneRdC.Groups.Count; i++)
            {
                if (ligneRdC.Groups[i].Success)
                {
                    idxType = i;
                    break;
                }
            }
            return idxType;
        }

        #endregion Extraction PDF CARSAT

        #region Traitement regex

        /// <summary>
        /// Keeps only the text from the first occurrence of identifiantDebutTexte, included, up to
        /// the next occurrence of identifiantFinTexte, excluded, then runs the pattern over it.
        /// When either heading is missing the text becomes empty, so nothing from the document is
        /// matched. Both searches are culture-sensitive. activateMultiline lets ^ match at each
        /// line start, which the ris2022_2023 and risSeptembre2023 income patterns need.
        /// </summary>
        public MatchCollection ExtraireLignes(string texte, string identifiantDebutTexte, string identifiantFinTexte, string patternLigneRdC, bool activateMultiline = false)
        {
            try
            {
                int startIndex = texte.IndexOf(identifiantDebutTexte, StringComparison.CurrentCulture);
                if (startIndex > -1)
                {
                    int endIndex = texte.IndexOf(identifiantFinTexte, startIndex, StringComparison.CurrentCulture);
                    if (endIndex > -1)
                    {
                        // Example: start found at 100 and end at 450 keeps the 350 characters from
                        // the start heading onward.
                        texte = texte.Substring(startIndex, endIndex - startIndex);
                    }
                    else
                    {
                        texte = string.Empty;
                    }
                }
                else
                {
                    texte = string.Empty;
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireLignes() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }

            if (activateMultiline)
                return Regex.Matches(texte, patternLigneRdC, RegexOptions.Multiline);
            else
                return Regex.Matches(texte, patternLigneRdC, RegexOptions.None);
        }

        /// <summary>
        /// Builds the quarters and points pattern and applies it to the per-year detail section;
        /// the spaceless headings are used when present, the spaced ones otherwise. Alternatives:
        /// label, one quarter digit and trim.; four-digit year, label and points; label and points
        /// without year. A points value is digits and spaces with an optional comma and up to two
        /// decimals, or RC.
        /// </summary>
        public MatchCollection ExtraireLignesRis_TrimPts(string texte)
        {
            try
            {
                string fin = "Détaildevotrecarrière"; // RisSept2023 - Ligne de fin sans espace
                string texteDebut = "Détailparannée";
                if (texte.IndexOf("Détailparannée") < 0)
                {
                    fin = "Détail de votre carrière"; // Les premiers RIS ne respectent pas le même format
                    texteDebut = "Détail par année";
                }

                StringBuilder sb = new StringBuilder();
                // pattern Trimestres
                sb.Append("([\\w|'|’|\\x27|\\x28|\\x29|-|\\x2D|,|\\x2C| ]*) ([0-9])(?: |)(?:trim\\. \\(A\\)|trim\\. \\(B\\)|trim\\.)");
                // At the same start position the year-led alternative is tried before the
                // year-less one, so a line beginning with four digits keeps its year in group 3.
                sb.Append("|([0-9]{4}) ([^\\t\\r\\n\\.]*) ([\\d| ]+,(?:\\d{1,2})|[\\d| ]+|RC)(?: |)(?:pts|pt)");
                // Les premiers RIS ne respectent pas l'année en début de ligne
                sb.Append("|([^\\t\\r\\n\\.]*) ([\\d| ]+,(?:\\d{1,2})|[\\d| ]+|RC)(?: |)(?:pts|pt)");

                return ExtraireLignes(texte, texteDebut, fin, sb.ToString());
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireLignesRis_TrimPts() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Builds the income and employer pattern for the given layout and applies it from the
        /// income table header, held in fin, to "Mots-clés". Groups: 1 header or separator; 2–8
        /// employer, start, end, amount, currency, regime, rest; 9–14 the same without employer;
        /// 15–18 listed employer, dates, rest; for the newer layouts also 19–23 dates, amount,
        /// currency, rest; 24–25 dates alone; 26–30 employer, dates, regime, rest. Changing an
        /// alternative shifts every later group number.
        /// </summary>
        public MatchCollection ExtraireLignesRis_RevenusRegimes(string texte, VersionRis versionRis)
        {
            try
            {
                string debut = "Mots-clés";
                // A date is either a four-digit year or dd/mm/yyyy, and both forms are accepted at
                // each date position.
                string annee = "[0-9]{4,4}|[0-9]{2}/[0-9]{2}/[0-9]{4,4}"; // Fin Demande Carrière : Remplacement dd/mm/yyyy par -
                string regimes = @"L’Assurance retraite|L'Assurance retraite|\(1\) L'Assurance retraite|La CIPAV|CAVOM|CNBF|MSA|CAVAMAC|CARPIMKO|CAVEC|CPRN|CRPCEN|CARPV|CAVP|CARMF|CARCDSF|Agirc-Arrco|Ircantec|CNRACL";
                string fin = "Employeur/activité Date début Date fin Détail Régime de base Complémentaire";
                string employeur = @"CHÔMAGE|CHOMAGE|MALADIE,(?:\r\n|\r|\n)MATERNITÉ,(?:\r\n|\r|\n)ACCIDENT DU(?:\r\n|\r|\n)TRAVAIL|INVALIDITÉ ET/OU(?:\r\n|\r|\n)ACCIDENT DU(?:\r\n|\r|\n)TRAVAIL|SERVICE NATIONAL|NON SALARIÉ(?:\r\n|\r|\n)AGRICOLE(?:\r\n|\r|\n)(?:[\w|'|-|\x2D|,|\x2C|\x3B|(?:\r\n|\r|\n)| ]{3,})|RACHAT DE(?:\r\n|\r|\n)TRIMESTRES \(TAUX ET(?:\r\n|\r|\n)DURÉE\)";

                if (versionRis == VersionRis.ris2022_2023)
                {
                    fin = "Détail de votre carrière";
                    employeur = @"CHÔMAGE|CHOMAGE|MALADIE, MATERNITÉ, ACCIDENT(?:\r\n|\r|\n)DU TRAVAIL|MALADIE,(?:\r\n|\r|\n)MATERNITE,(?:\r\n|\r|\n)ACCIDENT DU(?:\r\n|\r|\n)TRAVAIL|MALADIE,MATERNITE,ACCIDENT(?:\r\n|\r|\n)DU TRAVAIL|ACCIDENT DU TRAVAIL, MALADIE PROFESSIONNELLE|INVALIDITÉ ET/OU(?:\r\n|\r|\n)ACCIDENT DU(?:\r\n|\r|\n)TRAVAIL|SERVICE NATIONAL|NON SALARIÉ(?:\r\n|\r|\n)AGRICOLE(?:\r\n|\r|\n)(?:[\w|'|-|\x2D|,|\x2C|\x3B|(?:\r\n|\r|\n)| ]{3,})|RACHAT DE(?:\r\n|\r|\n)TRIMESTRES \(TAUX ET(?:\r\n|\r|\n)DURÉE\)"; // rajout | dans chaine MALADIE ET MATERNITE - rajout ACCIDENT DU TRAVAIL, MALADIE PROFESSIONNELLE
                } // RIS 2022/2023
                else if (versionRis == VersionRis.risSeptembre2023)
                {
                    fin = "Détaildevotrecarrière"; // RisSept2023 - Ligne de fin sans espace
                    // Agirc-Arrco is left out of this regime list, so rows naming it cannot match
                    // the regime alternatives in this layout.
                    regimes = @"L’Assuranceretraite|L'Assuranceretraite|\(1\) L'Assuranceretraite|LaCIPAV|CAVOM|CNBF|MSA|CAVAMAC|CARPIMKO|CAVEC|CPRN|CRPCEN|CARPV|CAVP|CARMF|CARCDSF|Ircantec|CNRACL"; // RisSept2023 - Disparition de l'AGIRC-ARRCO
                    employeur = @"CHÔMAGE|CHOMAGE|CHOMAGE OU CHOMAGE PARTIEL|MALADIE,MATERNITE,ACCIDENT(?:\r\n|\r|\n)DUTRAVAIL|INVALIDITÉ ET/OU(?:\r\n|\r|\n)ACCIDENT DU(?:\r\n|\r|\n)TRAVAIL|SERVICE NATIONAL|NON SALARIÉ(?:\r\n|\r|\n)AGRICOLE(?:\r\n|\r|\n)(?:[\w|'|-|\x2D|,|\x2C|\x3B|(?:\r\n|\r|\n)| ]{3,})|RACHAT DE(?:\r\n|\r|\n)TRIMESTRES \(TAUX ET(?:\r\n|\r|\n)DURÉE\)";
                } // RIS 2023/09

                StringBuilder sb = new StringBuilder();

                // pattern revenus régimes avec date condensée
                sb.Append(@"(Employeur/activité Date début Date fin Détail Régime de base Complémentaire(?:\r\n|\r|\n)|\s{10}(?:\r\n|\r|\n)Revenu\*(?:\r\n|\r|\n)|(?:\r\n|\r|\n)Revenu\*(?:\r\n|\r|\n)|Revenu\*(?:\r\n|\r|\n)|(?:\r\n|\r|\n)\s{10}(?:\r\n|\r|\n)|\s{10}(?:\r\n|\r|\n))");
                sb.Append(@"|([\w|'|-|\x2D|,|\x2C|.|\x2E|&|\x26|+|°|\x22|!|\x3B|(?:\r\n|\r|\n)| ]{3,})\s*(" + annee + @") (" + annee + @") ([\d| ]+) (FRF|EUR|€|%) (" + regimes + @")([^\t\r\n]*)");

                if (versionRis == VersionRis.ris2022_2023 || versionRis == VersionRis.risSeptembre2023) // RIS 2022/2023 // pattern revenus avec date condensée - Correction pour le RIS de 2022 (séparation de date pour anciens RIS)
                {
                    // For the newer layouts the first two alternatives are replaced but keep their
                    // group count (1, then 2–8), so later indexes stay aligned; the employer must
                    // start with a capital letter at a line start.
                    sb.Clear();
                    sb.Append(@"(Employeur/activité Date(?: |)début Date(?: |)fin Revenus\* Régime\(s\)(?:\r\n|\r|\n)|(?:\r\n|\r|\n)\s{10}(?:\r\n|\r|\n))");
                    sb.Append(@"|^([A-Z]{1}[\w|'|-|\x2D|,|\x2C|.|\x2E|&|\x26|+|°|\x22|!|\x3B|(?:\r\n|\r|\n)| ]{3,})\s*(" + annee + @") (" + annee + @") ([\d| ]+)(?: |)(FRF|EUR|€|%) (" + regimes + @")([^\t\r\n]*)");
                }


                sb.Append(@"|(" + annee + @") (" + annee + @") ([\d| ]+)(?: |)(FRF|EUR|€|%) (" + regimes + @")([^\t\r\n]*)");
                sb.Append(@"|(" + employeur + @")(?:\r\n|\r|\n|\s*)(" + annee + @") (" + annee + @") ([^\t\r\n]*)");
                if (versionRis == VersionRis.ris2022_2023 || versionRis == VersionRis.risSeptembre2023)
                {
                    sb.Append(@"|([0-9]{4,4}|[0-9]{2}/[0-9]{2}/[0-9]{4,4}) ([0-9]{4,4}|[0-9]{2}/[0-9]{2}/[0-9]{4,4}) ([\d| ]+)(?: |)(FRF|EUR|€|%)([^\t\r\n]*)"); // RIS 2022/2023 - Date non séparé des employeurs - Revenus au début
                    sb.Append(@"|(" + annee + @") (" + annee + @")"); // RIS 2022/2023 - Année de carrière mais sans revenus
                    sb.Append(@"|^([A-Z0-9]{1}[\w|'|-|\x2D|,|\x2C|.|\x2E|&|\x26|+|°|\x22|!|\x3B|(?:\r\n|\r|\n)| ]{3,})\s*(" + annee + @") (" + annee + @") (" + regimes + @")([^\t\r\n]*)");
                }

                // Multiline is on only for the newer layouts, where ^ anchors the employer
                // alternatives.
                return ExtraireLignes(texte, fin, debut, sb.ToString(), (versionRis == VersionRis.ris2022_2023 || versionRis == VersionRis.risSeptembre2023));
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireLignesRis_RevenusRegimes() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Pattern set for the pre-2023 Agirc-Arrco statement, applied between the
        /// complementary-scheme heading and TOTAL DES POINTS. Each alternative begins with a
        /// year-or-slash column and start and end dates, so they start at groups 1, 8 and 16 as
        /// IntegrerPointsAgircArrco expects; after the label and an amount they end with two, three
        /// or one further numbers.
        /// </summary>
        public MatchCollection ExtraireLignesPointsAgircArrco(string texte)
        {
            try
            {
                string debut = @"RETRAITE COMPLÉMENTAIRE DES SALARIÉS DU SECTEUR PRIVÉ";
                string fin = @"TOTAL DES POINTS";

                StringBuilder sb = new StringBuilder();

                // pattern Agirc-Arrco avec pas de fédération d'entreprise affiché
                sb.Append(@"([0-9]{4,4}|/|\s*)\s*([0-9]{2}/[0-9]{2}/[0-9]{4}|[0-9]{2}/[0-9]{2}|/) ([0-9]{2}/[0-9]{2}/[0-9]{4}|[0-9]{2}/[0-9]{2}|/)\s*([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9])|[\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9]) S\x2FC [\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9]))([\d| ]+,(?:\d{2})) (0|(?:\d{1,3})+(?:[ ][\d]{3})*) (0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Agirc-Arrco avec le premier nombre en colonne 3 sur 4 qui est un nbr de point agirc tranche B
                sb.Append(@"|([0-9]{4,4}|/|\s*)\s*([0-9]{2}/[0-9]{2}/[0-9]{4}|[0-9]{2}/[0-9]{2}|/) ([0-9]{2}/[0-9]{2}/[0-9]{4}|[0-9]{2}/[0-9]{2}|/)\s*([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9])|[\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9]) S\x2FC [\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9]))([\d| ]+,(?:\d{2})) (0|(?:\d{1,3})+(?:[ ][\d]{3})*) (0|(?:\d{1,3})+(?:[ ][\d]{3})*) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Agirc-Arrco avec pas de valeur en nbr de point agirc tranche B
                sb.Append(@"|([0-9]{4,4}|/|\s*)\s*([0-9]{2}/[0-9]{2}/[0-9]{4}|[0-9]{2}/[0-9]{2}|/) ([0-9]{2}/[0-9]{2}/[0-9]{4}|[0-9]{2}/[0-9]{2}|/)\s*([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9])|[\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9]) S\x2FC [\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,}(?:[^0-9]))([\d| ]+,(?:\d{2})) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");

                return ExtraireLignes(texte, debut, fin, sb.ToString());
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireLignesPointsAgircArrco() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Pattern set for the 2023 Agirc-Arrco statement, applied from its title to TOTAL DES
        /// POINTS. The five alternatives start at groups 1, 8, 14, 19 and 23, the order
        /// IntegrerPointsAgircArrco2023 relies on: label, amount, points and bracketed points;
        /// label, amount and points; the same without label; label and points, optionally marked
        /// (C); and dates with points only.
        /// </summary>
        public MatchCollection ExtraireLignesAgirArrco2023(string texte)
        {
            try
            {
                string debut = @"Votre relevé de points Agirc-Arrco";
                string fin = @"TOTAL DES POINTS";

                StringBuilder sb = new StringBuilder();

                // pattern Agirc-Arrco avec pas de fédération d'entreprise affiché
                sb.Append(@"([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,})(?:\r\n|\r|\n| )([0-9]{2}/[0-9]{2}/[0-9]{4}) ([0-9]{2}/[0-9]{2}/[0-9]{4})(?: ([\d| ]+,(?:\d{2})) (Fr|€)(?:\r\n|\r|\n)|(?:\r\n|\r|\n))(0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))(?:\r\n|\r|\n)\((0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))\)(?:\r\n|\r|\n)");
                // pattern Agirc-Arrco avec pas de valeur en nbr de point agirc tranche B
                sb.Append(@"|([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,})(?:\r\n|\r|\n| )([0-9]{2}/[0-9]{2}/[0-9]{4}) ([0-9]{2}/[0-9]{2}/[0-9]{4}) ([\d| ]+,(?:\d{2})) (Fr|€) (0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))(?:\r\n|\r|\n)");
                // Pattern - Pas de fédération
                sb.Append(@"|([0-9]{2}/[0-9]{2}/[0-9]{4}) ([0-9]{2}/[0-9]{2}/[0-9]{4}) ([\d| ]+,(?:\d{2})) (Fr|€) (0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Agirc-Arrco (Compensation, TOTAL) muticomplémentaire = multiplicateur (C)
                sb.Append(@"|([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|(?:\r\n|\r|\n)| ]{3,})(?:\r\n|\r|\n| )([0-9]{2}/[0-9]{2}/[0-9]{4}) ([0-9]{2}/[0-9]{2}/[0-9]{4}) (0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))(?: \(C\)(?:\r\n|\r|\n)|(?:\r\n|\r|\n))");
                // Pattern - Pas de fédération et date condensée
                sb.Append(@"|([0-9]{2}/[0-9]{2}/[0-9]{4}) ([0-9]{2}/[0-9]{2}/[0-9]{4}) (0|(?:\d{1,3})+(?:[ ][\d]{3}){0,1},(?:\d{2}))(?: \(C\)(?:\r\n|\r|\n)|(?:\r\n|\r|\n))");

                return ExtraireLignes(texte, debut, fin, sb.ToString());
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireLignesAgirArrco2023() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Pattern set for the regional fund statement, applied from its dated heading to its
        /// footnote on activity types. The ten alternatives start at groups 1, 7, 12, 18, 23, 28,
        /// 33, 36, 38 and 42, the values IntegrerLignesReleveCARSAT switches on, so adding or
        /// reordering one shifts all later numbers. Year-led rows hold a branch, two single digits
        /// and one or two amounts; the others cover rows whose year, branch or amounts wrap onto
        /// other lines.
        /// </summary>
        public MatchCollection ExtraireLignesReleveCARSAT(string texte)
        {
            try
            {
                string debut = "Relevé de carrière à la date du";
                string fin = "*Activité régime général, activité MSA salarié, activité indépendants.";

                StringBuilder sb = new StringBuilder();

                // pattern Date + Branche + Trim + €€ + €€
                sb.Append(@"([0-9]{4,4}|\s*) ([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29|\x5F| ]{2,}(?:[^0-9])) (\d{1}) (\d{1}) ([\d| ]+,(?:\d{2})) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Date + Branche + Trim + €€
                sb.Append(@"|([0-9]{4,4}|\s*) ([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29| ]{2,}(?:[^0-9])) (\d{1}) (\d{1}) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Date avec saut de ligne + Branche avec saut de ligne + Trim + €€ + €€
                sb.Append(@"|([0-9]{4,4})(?:\r\n|\r|\n)(assurance vieillesse des parents au foyer(?:\r\n|\r|\n| )régime(?:\r\n|\r|\n| )général|(?:[\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29|\x5F| ]{2,}(?:[^0-9])))(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )([\d| ]+,(?:\d{2})) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Date avec saut de ligne + Branche avec saut de ligne + Trim + €€
                sb.Append(@"|([0-9]{4,4})(?:\r\n|\r|\n)(assurance vieillesse des parents au foyer(?:\r\n|\r|\n| )régime(?:\r\n|\r|\n| )général|(?:[\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29| ]{2,}(?:[^0-9])))(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Date avec saut de ligne + Branche perso avec saut de ligne + Trim + €€ + €€
                sb.Append(@"|([0-9]{4,4})(?:\r\n|\r|\n)((?:[\p{L}|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29|\x5F| ]|[0-9]{1,}){3,}|assurance vieillesse des parents au foyer(?:\r\n|\r|\n| )régime(?:\r\n|\r|\n| )général)(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)"); // pattern Date avec saut de ligne + Branche avec retour à la ligne + Trim + €€ + €€ avec espace à la fin
                // pattern Date avec saut de ligne + Branche perso avec saut de ligne + Trim + €€
                sb.Append(@"|([0-9]{4,4}) (assurance vieillesse des parents au foyer(?:\r\n|\r|\n| )régime(?:\r\n|\r|\n| )général|(?:[\p{L}|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29|\x5F| ]|[0-9]{1,}){3,})(?:\r\n|\r|\n)(\d{1})(?:\r\n|\r|\n)(\d{1}) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)"); // pattern Date + Branche avec retour à la ligne + Trim + €€
                // pattern Branche + €€ + €€
                sb.Append(@"|([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29| ]{2,}(?:[^0-9])) ([\d| ]+,(?:\d{2})) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Branche + €€
                sb.Append(@"|([\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29| ]{2,}(?:[^0-9])) ([\d| ]+,(?:\d{2}))(?:\r\n|\r|\n)");
                // pattern Date avec saut de ligne + Branche des périodes équivalentes avec un type + Trim
                sb.Append(@"|(?:\s*)([0-9]{4,4}|\s*)(?:\r\n|\r|\n| )(maladie, maternité, accident du travail régime\ngénéral|maladie, maternité, accident du travail\nrégime général|pension invalidité et/ou rente accident du travail\nrégime général|(?:[\p{L}|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29|\x5F| ]|[0-9]{1,}){3,})(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n)");
                // pattern Branche des périodes équivalentes avec un type + Trim
                sb.Append(@"|(maladie, maternité, accident du travail régime\ngénéral|maladie, maternité, accident du travail\nrégime général|pension invalidité et/ou rente accident du travail\nrégime général|[\w|'|-|\x2D|,|\x2C|\x2E|\x2A|\x26|\x28|\x29| ]{2,}(?:[^0-9]))(?:\r\n|\r|\n| )(\d{1})(?:\r\n|\r|\n)");

                return ExtraireLignes(texte, debut, fin, sb.ToString());
            }
            catch (Exception ex)
            {
                Console.WriteLine($"ExtractionRIS.ExtraireLignesReleveCARSAT() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                throw;
            }
        }

        #endregion Traitement regex

        /// <summary>
        /// Same as the parameterless overload, but for text already extracted, so the parsing can
        /// run without reading a PDF.
        /// </summary>
        public Dictionary<Tuple<int, string>, AnneeCarriere> ExtraireCarriere(string texteExtraitDuPdf)
        {
            Dictionary<Tuple<int, string>, AnneeCarriere> carrière = TraitementCarriere(texteExtraitDuPdf);
            return carrière;
        }

        /// <summary>
        /// Runs the two passes on the statement text. The text must hold the career-statement
        /// heading, with or without spaces, and at least one quarters or points line; otherwise
        /// FormatValide is false and an empty dictionary comes back. The first pass creates the
        /// (year, regime) lines that the second fills with income, employer and dates, so the
        /// passes must stay in this order.
        /// </summary>
        private Dictionary<Tuple<int, string>, AnneeCarriere> TraitementCarriere(string texteExtraitDuPdf)
        {
            Dictionary<Tuple<int, string>, AnneeCarriere> carrière = new Dictionary<Tuple<int, string>, AnneeCarriere>();
            // Shared by every line of the first pass; lines met before the first year are stored
            // under year 0.
            int annéeCourante = 0;
            MatchCollection lignesRis = null;
            try
            {
                // Vérification que le pdf soit bien un relevé de carrière
                FormatValide = !string.IsNullOrEmpty(texteExtraitDuPdf) && ((texteExtraitDuPdf.IndexOf("Relevé de carrière") >= 0) || (texteExtraitDuPdf.IndexOf("Relevédecarrière") >= 0));

                if (FormatValide)
                {
                    lignesRis = ExtraireLignesRis_TrimPts(texteExtraitDuPdf);

                }

                // Even a recognised heading counts as invalid when no quarters or points line
                // matched.
                FormatValide = (lignesRis != null) && lignesRis.Count > 0;

                // Extraire et Remplir Carriere (Trim, Points, Nom Régimes)
                if (FormatValide)
                {
                    for (int i = 0; i < lignesRis.Count; i++)
                    {
                        Match ligneRdC = lignesRis[i];

                        // Traiter la ligne de carrière en fonction de son type
                        IntegrerLigneDeCarriereTrimPts(ligneRdC, carrière, ref annéeCourante);
                    }

                    // A ce niveau : Dictionnaire où ligne de carrière dont trimestres, point trp, point tc, point ARRCO AGIRC, point autre sont renseignés et régime renseigné

                    #region Extraire et Remplir Carriere (Côtés & Périodes, Nom Régimes)

                    VersionRis version = VersionRis.ris2021;
                    // The income table header tells the layout apart; ris2021 is kept when none of
                    // the three headers is found.
                    if (texteExtraitDuPdf.Contains("Employeur/activité Date début Date fin Détail Régime de base Complémentaire"))
                    {
                        version = VersionRis.ris2021;
                    }
                    else if (texteExtraitDuPdf.Contains("Employeur/activité Date début Date fin Revenus* Régime(s)")) // RIS 2022/2023
                    {
                        version = VersionRis.ris2022_2023;
                    } // RIS 2022/2023 and Septembre 2023
                    else if (texteExtraitDuPdf.Contains("Employeur/activité Datedébut Datefin Revenus* Régime(s)"))
                    {
                        version = VersionRis.risSeptembre2023;
                    } // RIS 2023/09

                    lignesRis = ExtraireLignesRis_RevenusRegimes(texteExtraitDuPdf, version);

                    // Starts empty, so a first row without an employer gets the fixed
                    // unrecognised-employer label set during integration.
                    string employeur = string.Empty;
                    for (int i = 0; i < lignesRis.Count; i++)
                    {
                        Match ligneRdC = lignesRis[i];

                        // Traiter la ligne de carrière en fonction de son type
                        IntegrerLigneDeCarriereRevenusRegimes(ligneRdC, carrière, ref employeur);
                    }

                    #endregion Extraire et Remplir Carriere (Côtés & Périodes, Nom Régimes)

                    // A ce niveau : Dictionnaire où ligne de carrière dont trimestres, point trp, point tc, point ARRCO AGIRC, point autre, côtes, périodes renseignés
                }

                return carrière;
            }
            catch (Exception ex)
            {
                // Any failure marks the document invalid before the exception is rethrown, so
                // callers also see FormatValide false.
                Console.WriteLine($"ExtractionRIS.ExtraireCarriere() : {ex.Message}{Environment.NewLine}{ex.StackTrace}");
                FormatValide = false;
                throw;
            }
        }

    }
}
