/*
 * Opportunity records and their line items, each with an array wrapper.
 */
using System.Collections.Generic;

namespace TelviVelRaldavia.Model
{
    public class OpportunityRecords
    {
        public string id { get; set; }
        public bool termination { get; set; }
        public string sales_stage { get; set; }
        /// <summary>
        /// Both collections start empty rather than null, so callers can enumerate them without a
        /// null check.
        /// </summary>
        public IEnumerable<string> sell_type { get; set; } = new List<string>();
        /// <summary>
        /// This class never fills the list itself; other code must add lines to it.
        /// </summary>
        public List<LinesOpportunityRecords> listeLinesOpportrunities { get; set; } = new List<LinesOpportunityRecords>();
    }

    public class ObjectOpportunityModel
    {
        public OpportunityRecords[] records { get; set; }
    }

    public class LinesOpportunityRecords
    {
        public string opportunity_id { get; set; }
        public string product_id { get; set; }
        public int quantity { get; set; }
    }

    public class ObjectLinesOpportunityModel
    {
        public LinesOpportunityRecords[] records { get; set; }
    }
}
