/*
 * Renders a report table as an HTML table string for the study report. Lines are emitted in Ordre
 * order, each with a CSS class chosen from its line type, colour and bold flags. Each value is
 * formatted in French number style with a unit. Contribution-style tables take their column spans
 * from the data; the others give each line a three-column title cell followed by one cell per
 * value.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System;
using System.Globalization;
using System.Linq;
using System.Text;

namespace TortaTix.Wpf.Helpers.STATUTREM
{
    public static class StatutRemTableauxHtmlHelper
    {
        public static string GetTableauxSrem(TableauRapport tableau, EtudeSrem etude)
        {
            StringBuilder TblContent = new StringBuilder();
            int nbTotalCol = 0;
            bool estTypeTableauCotisation = false;

            // These types have no title cell; every value carries its own NombreColonne span.
            if (tableau.TypeTableau is TypeTableau.ChargeSociales or
                TypeTableau.SituationCarriere or
                TypeTableau.RegimeSpecialCarriere or
                TypeTableau.CotisationRetraite)
            {
                estTypeTableauCotisation = true;
            }

            // Full width, used for lines without values: for contribution tables it is the first
            // line's NombreColonne, otherwise the first line's value count plus the three title
            // columns, so 2 values give 5.
            nbTotalCol = estTypeTableauCotisation is true ? tableau.ElementLignes[0].NombreColonne : tableau.ElementLignes[0].ValeurLignes.Count + 3;

            TblContent.Append("<table class=\"m30 content-table\">\n");
            foreach (var elementLigne in tableau.ElementLignes.OrderBy(l => l.Ordre))
            {
                // Sorts the values in place on the line, so the caller's table keeps this order.
                elementLigne.ValeurLignes = elementLigne.ValeurLignes.OrderBy(p => p.Ordre).ToList();
                CouleurElementLigne(out string classLigne, elementLigne.TypeLigne, elementLigne.EstFondColore, elementLigne.EstGras);
                string ligne = CreeLigne(elementLigne, classLigne, estTypeTableauCotisation, nbTotalCol);
                TblContent.Append(ligne);
            }
            TblContent.Append("</table>");

            return TblContent.ToString();
        }

        private static string CreeLigne(ElementLigne elementLigne, string classLigne, bool estTypeTableauCotisation, int nbTotalCol)
        {
            string ligne = "<tr class=\"" + classLigne + "\">";

            // Colonne Titre
            if (estTypeTableauCotisation is false)
            {
                // A title normally spans three columns; a line with no values spans the full
                // width, such as 5, so it fills the row alone.
                int nbColTotal = 3;

                if (elementLigne.ValeurLignes.Any() is false)
                    nbColTotal = nbTotalCol;

                ligne += $"<td colspan={nbColTotal}>";

                if (elementLigne.IconFleche)
                {
                    ligne += "<i class=\"fa-solid fa-arrow-turn-down-right\"></i>";
                }

                // Two spaces separate the optional arrow from the label.
                ligne += "  " + elementLigne.LibelleLigne + "</td>";
            }

            // Colonnes valeurs
            foreach (var valeurLigne in elementLigne.ValeurLignes)
            {
                ligne += "<td";

                // des tableaux cotisation ont une valeur avec un colspan > 1
                if (estTypeTableauCotisation)
                {
                    // For contribution tables the span comes from each value, so a NombreColonne
                    // of 2 gives colspan=2.
                    ligne += $" colspan={valeurLigne.NombreColonne}";
                }

                Format(out string texteValeur, valeurLigne);

                ligne += ">" + texteValeur + "</td>";
            }

            ligne += "</tr>";
            return ligne;
        }

        /// <summary>
        /// Only coloured lines get a type-specific class; a coloured line of an unlisted type gets
        /// none, and an uncoloured line always gets normal-sans-fond-couleur. Example: a coloured,
        /// bold SousTotal gives "sousTotal font-normal gras ".
        /// </summary>
        private static void CouleurElementLigne(out string classLigne, TypeLigneTableau typeLigneTableau, bool estFondColor, bool estGras)
        {
            classLigne = "";

            string gras = estGras ? "gras " : "";

            if (estFondColor)
            {
                switch (typeLigneTableau)
                {
                    case TypeLigneTableau.FormeJuridique:
                        classLigne += "formeJuridiqueEtFiscal font-titre ";
                        break;

                    case TypeLigneTableau.EnTeteAvecFondColor:
                        classLigne += "enTeteAvecTypeSituation font-titre ";
                        break;

                    case TypeLigneTableau.SousTitreAvecChiffre:
                        classLigne += "titreAvecChiffre font-titre ";
                        break;

                    case TypeLigneTableau.EnTeteSansFondColor:
                        classLigne += "normal-en-tete font-normal ";
                        break;

                    case TypeLigneTableau.SoustitreCentreGras:
                    case TypeLigneTableau.SousTitreAvecFondColor:
                    case TypeLigneTableau.EnTeteGestionFamille:
                    case TypeLigneTableau.EnTeteBoldCouvertureAuditAssuranceCollective:
                    case TypeLigneTableau.TitreCentreeObservation:
                        classLigne += "style-En-tete font-titre ";
                        break;

                    case TypeLigneTableau.LigneSansFondColor:
                    case TypeLigneTableau.LigneColonneDernierAvecFondColor:
                        // Assigning instead of appending gives the same result, as the class is
                        // still empty at this point.
                        classLigne = "normal-avec-fond-couleur font-normal ";
                        break;

                    case TypeLigneTableau.SousTotal:
                        classLigne = "sousTotal font-normal ";
                        break;

                    case TypeLigneTableau.ChiffreSousLigneAvecFondColor:
                        classLigne = "ligneAvecChiffreFondColorTotal font-normal ";
                        break;
                }
            }
            else
            {
                classLigne += "normal-sans-fond-couleur font-normal ";
            }

            classLigne += gras;
        }

        public static void Format(out string texteValeur, ValeurLigne valeurLigne)
        {
            // Null or empty values are returned unchanged, with no unit.
            if (string.IsNullOrEmpty(valeurLigne.Valeur))
            {
                texteValeur = valeurLigne.Valeur;
                return;
            }
            // Parsing uses the current culture; a value that does not parse is kept as text and
            // leaves valeur at 0.
            if (decimal.TryParse(valeurLigne.Valeur, out decimal valeur))
            {
                if (valeurLigne.Rubrique == 44278 || valeurLigne.Rubrique == 48621 || valeurLigne.Rubrique == 549013)
                {
                    // (Réévalué / revalorisé) La valeur est affichée avec 3 chiffres après la virgule.
                    texteValeur = valeur.ToString("N3", CultureInfo.GetCultureInfo("fr-FR"));
                }
                else
                {
                    // Rounds to a whole number without grouping, so 1234.4 gives "1234".
                    texteValeur = valeur.ToString("0", CultureInfo.GetCultureInfo("fr-FR"));
                }
            }
            else
            {
                texteValeur = valeurLigne.Valeur;
            }

            // Euro and rate results get a unit suffix. A Boolean result replaces the text with Oui
            // only when the parsed value is 1, so "abc" or 0 give Non.
            switch (valeurLigne.TypeResultat)
            {
                case ETypeResultat.ImpactEnEuro:
                    texteValeur += " €";
                    break;
                case ETypeResultat.ImpactEnTaux:
                    texteValeur += " %";
                    break;
                case ETypeResultat.Booleen:

                    if (valeur == 1)
                    {
                        texteValeur = "Oui";
                    }
                    else
                    {
                        texteValeur = "Non";
                    }
                    break;
            }
        }
    }
}
