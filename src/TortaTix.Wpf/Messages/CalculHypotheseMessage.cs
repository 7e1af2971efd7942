/*
 * Message object carrying one hypothesis name, set at construction and still settable afterwards.
 */
namespace TortaTix.Wpf.Messages
{
    public class CalculHypotheseMessage
    {
        public CalculHypotheseMessage(string nomHypothese)
        {
            NomHypothese = nomHypothese;
        }

        public string NomHypothese { get; set; }
    }
}
