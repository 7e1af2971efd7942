/*
 * Carries one situation of the pay-status payload: whether it is the current or proposed one, its
 * legal and tax form text, and its merged answers.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public class JsonSituation
    {
        public ETypesSituation TypeSituation { get; set; }
        public string FormeJuridiqueEtFiscalText { get; set; }
        public List<Reponse> LesReponses { get; set; }
    }
}
