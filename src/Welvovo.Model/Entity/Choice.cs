/*
 * A selectable answer label that is attached to questions through QuestionChoice link rows.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class Choice
    {
        #region Public Constructors

        public Choice()
        {
            // Starts as an empty list, so QuestionChoices is never null on a new instance.
            QuestionChoices = new List<QuestionChoice>();
        }

        #endregion Public Constructors

        #region Public Properties

        public int Id { get; set; }

        public string Libelle { get; set; }

        public virtual ICollection<QuestionChoice> QuestionChoices { get; set; }

        #endregion Public Properties
    }
}
