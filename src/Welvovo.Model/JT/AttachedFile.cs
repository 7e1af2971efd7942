/*
 * Describes a titled, linked file with an IdJT value and a kind. KindOfFile's zero member, AUCUN,
 * is what an unset kind holds.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.JT
{
    public class AttachedFile
    {
        public int IdJT { get; set; }
        public string Title { get; set; }
        public string Link { get; set; }
        public KindOfFile TheKindOfFile { get; set; }

        public enum KindOfFile
        {
            AUCUN = 0,
            PDF = 1,
            Word = 2

        }
    }
}
