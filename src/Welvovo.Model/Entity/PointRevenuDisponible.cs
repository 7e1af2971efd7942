/*
 * Links a hypothesis to a PointOptimum in the same way as PointRemarquable, but without a pay
 * type.
 */
namespace Welvovo.Model.Entity
{
    public class PointRevenuDisponible
    {
        public int Id { get; set; }
        
        public int PointOptimumId { get; set; }
        public PointOptimum PointOptimum    { get; set; }
        
        public long IdHypothese { get; set; }
        public Hypothese Hypothese { get; set; }        
    }
}
