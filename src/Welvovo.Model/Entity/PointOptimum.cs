/*
 * One point of pay against disposable income and dividends. Hypotheses reach it through
 * PointRemarquable and PointRevenuDisponible rows, which both reference it.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class PointOptimum
    {
        public int Id { get; set; }
        public double Remuneration { get; set; }
        public double RevenuDisponible  { get; set; }
        public double Dividendes    { get; set; }

        public ICollection<PointRemarquable> PointsRemarquables { get; set; }
        public ICollection<PointRevenuDisponible> PointsRevenuDisponible { get; set; }
    }
}
