/*
 * Gives the French display title for each synthesis chart kind from a fixed lookup table.
 */
using System.Collections.Generic;

namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques
{
    public static class GraphiqueItems
    {
        private static readonly Dictionary<GRAPHIQUES_SYNTHESE, string> DicoGraphiquesName =
            new Dictionary<GRAPHIQUES_SYNTHESE, string>()
            {
                { GRAPHIQUES_SYNTHESE.REVENU_DISPONIBLE, "Revenu disponible" },
                { GRAPHIQUES_SYNTHESE.INDEMNITES_JOURNALIERES, "Indemnités journalières" },
                { GRAPHIQUES_SYNTHESE.CAPITAL_DECES, "Capital décès" },
                { GRAPHIQUES_SYNTHESE.PRESTATIONS_RETRAITE, "Prestations retraite" },
                { GRAPHIQUES_SYNTHESE.INVALIDITE, "Invalidité" }
            };

        public static string GetGraphiqueName(GRAPHIQUES_SYNTHESE graphiqueSyntheseKey)
        {
            // The dictionary indexer throws KeyNotFoundException for any GRAPHIQUES_SYNTHESE value
            // not in the table, so a new chart kind needs an entry here.
            return DicoGraphiquesName[graphiqueSyntheseKey];
        }
    }
}
