/*
 * Value row of a lookup: a code and a label, ten numbered text values and one unnumbered RvValeur.
 * All values are held as strings, whatever they contain.
 */
namespace Welvovo.Model.Entity
{
    public class RechercheValeurs
    {
        public string RvCode { get; set; }
        public string RvLibelle { get; set; }
        public string RvValeur1 { get; set; }
        public string RvValeur2 { get; set; }
        public string RvValeur3 { get; set; }
        public string RvValeur4 { get; set; }
        public string RvValeur5 { get; set; }
        public string RvValeur6 { get; set; }
        public string RvValeur7 { get; set; }
        public string RvValeur8 { get; set; }
        public string RvValeur9 { get; set; }
        public string RvValeur10 { get; set; }
        public string RvValeur { get; set; }
    }
}
