/*
 * Links a hypothesis to a PointOptimum and tags the link with a pay type. This lets the same point
 * appear for several hypotheses and pay types.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class PointRemarquable
    {
        public int Id { get; set; }
        public ResultatStatutRem.ETYPE_REMUNERATION TypeRemuneration { get; set; }
        
        public int PointOptimumId { get; set; }
        public PointOptimum PointOptimum    { get; set; }

        public long IdHypothese { get; set; }
        public Hypothese Hypothese { get; set; }
    }
}
