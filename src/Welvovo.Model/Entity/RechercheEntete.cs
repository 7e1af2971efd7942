/*
 * Header row of a lookup, with a code and a label, a value type and up to ten reference slots.
 * Each slot is made of a numeric type and a text value, and ReTyperefN goes with ReRefN for N from
 * one to ten. Any slot may be left null.
 */
namespace Welvovo.Model.Entity
{
    public class RechercheEntete
    {
        public string ReCode { get; set; }
        public string ReLibelle { get; set; }
        public long? ReTyperef1 { get; set; }
        public string ReRef1 { get; set; }
        public long? ReTyperef2 { get; set; }
        public string ReRef2 { get; set; }
        public long? ReTyperef3 { get; set; }
        public string ReRef3 { get; set; }
        public long? ReTyperef4 { get; set; }
        public string ReRef4 { get; set; }
        public long? ReTyperef5 { get; set; }
        public string ReRef5 { get; set; }
        public long? ReTyperef6 { get; set; }
        public string ReRef6 { get; set; }
        public long? ReTyperef7 { get; set; }
        public string ReRef7 { get; set; }
        public long? ReTyperef8 { get; set; }
        public string ReRef8 { get; set; }
        public long? ReTyperef9 { get; set; }
        public string ReRef9 { get; set; }
        public long? ReTyperef10 { get; set; }
        public string ReRef10 { get; set; }
        public long? ReTypeValeur { get; set; }
    }
}
