/*
 * One chart point per scenario: a header, up to two values and the kind of each value. It is a
 * plain class without change notification, so GenererDatas fills each point before publishing it.
 */
namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques
{
    public class GraphiqueData
    {
        public int Id { get; set; }
        public string EnteteData { get; set; }
        public double YValue { get; set; }
        public double Value1 { get; set; }
        public string Label1 { get; set; }
        public string Label2 { get; set; }
        public KIND_OF_GRAPH_VALUE KIND_GRAPH_VALUE1 { get; set; }
        public KIND_OF_GRAPH_VALUE KIND_GRAPH_VALUE2 { get; set; }
        public double Value2 { get; set; }
        public bool EstPointRemarquableACTUEL { get; set; }
        public bool EstPointRemarquableOPTIMUM { get; set; }

        /// <summary>
        /// AUCUNE comes first, so it is the default kind; KIND_GRAPH_VALUE2 keeps it on
        /// single-value charts.
        /// </summary>
        public enum KIND_OF_GRAPH_VALUE
        {
            AUCUNE,
            NOMBRE,
            CURRENCY
        }
    }
}
