/*
 * Links a client, by id, to a relation type of spouse or associate; the type is nullable, so a
 * relation can be stored without one.
 */
namespace Welvovo.Model.Entity
{
    public class RelationClient
    {
        public long Id { get; set; }
        public ETypeRelationClient? Type { get; set; }
        public int IdClient { get; set; }

        public enum ETypeRelationClient : short
        {
            Conjoint,
            Associé
        }

        public virtual Client IdClientNavigation { get; set; }
    }
}
