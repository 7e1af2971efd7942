/*
 * Plain holder for one audit result line: a numeric code, a second string code, a label, an
 * optional result type, a comment and the result text.
 */
namespace Welvovo.Model.Entity
{
    public  class ResultatAuditPrevoyance
    {
        public int DruCode { get; set; }
        public string DruCodeWelvovo { get; set; }
        public string DruLibelle { get; set; }
        public int? DruTyperesultat { get; set; }
        public string DruCommentaire { get; set; }
        public string Resultat { get; set; }

        public ResultatAuditPrevoyance()
        {
        }
    }
}
