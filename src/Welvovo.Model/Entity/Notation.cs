/*
 * Stores a user's rating for a mission: when it was asked, an optional note and comment, and an
 * optional Anonymisation flag.
 */
using System;

namespace Welvovo.Model.Entity
{
    public class Notation
    {
        public int IdUser { get; set; }
        public int Mission { get; set; }
        public DateTime DateQuestionnement { get; set; }
        public bool? Anonymisation { get; set; }
        public int? NoteAttribuee { get; set; }
        public string Commentaire { get; set; }
        
        public virtual User IdUserNavigation { get; set; }
    }
}
