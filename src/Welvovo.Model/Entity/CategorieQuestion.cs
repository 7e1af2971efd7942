/*
 * A question category that can nest: IdParent and IdParentNavigation point to the parent, and
 * CategorieQuestions holds the child categories.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class CategorieQuestion
    {
        public CategorieQuestion()
        {
            // Both collections start empty, so a new category can take children or screen entries
            // without null checks.
            EcranQuestions = new HashSet<EcranQuestions>();
            CategorieQuestions = new HashSet<CategorieQuestion>();
        }

        public int Id { get; set; }
        public int? IdParent { get; set; }
        public string Libelle { get; set; }
        public int? Ordre { get; set; }

        public virtual ICollection<EcranQuestions> EcranQuestions { get; set; }
        public virtual ICollection<CategorieQuestion> CategorieQuestions { get; set; }

        public virtual CategorieQuestion IdParentNavigation { get; set; }
    }
}
