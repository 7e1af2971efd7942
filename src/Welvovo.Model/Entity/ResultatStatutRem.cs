/*
 * Groups the result of one pay-status situation: its situation type, its notable pay points, the
 * disposable-income points and its rubric lines.
 */
using Microsoft.EntityFrameworkCore.Metadata.Internal;
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class ResultatStatutRem
    {
        public enum ETypesSituation
        {
            ACTUELLE,
            OPTIMISEE,
            COMPAREE,
            COMPAREEOPTIMISEE,
            Salarie = 7,
            Undefined = 8,
        }

        public enum ETYPE_REMUNERATION
        {
            ACTUEL, MINIMUM, MAXIMUM, OPTIMUM,
            POINT_REVENU_DISPONIBLE_OPTIMUM = 4,
        }
        public ETypesSituation TypeSituation { get; set; }
        /// <summary>
        /// A SortedDictionary keyed by this enum iterates in declaration order, ACTUEL, MINIMUM,
        /// MAXIMUM, OPTIMUM, whatever order the points are added in.
        /// </summary>
        public SortedDictionary<ETYPE_REMUNERATION, PointOptimum> PointsRemarquables { get; set; } = new SortedDictionary<ETYPE_REMUNERATION, PointOptimum>();
        public List<PointOptimum> PointsRevenuDisponible { get; set; } = new List<PointOptimum>();
        /// <summary>
        /// Unlike the two collections above, this one starts null.
        /// </summary>
        public List<Rubrique> Rubriques { get; set; }
    }

}
