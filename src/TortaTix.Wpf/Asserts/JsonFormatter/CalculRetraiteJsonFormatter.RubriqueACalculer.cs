/*
 * Declares an empty part of the partial retirement formatter, and a small Rubrique type whose only
 * content is an integer Code, set by its constructor and writable afterwards.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
    }

    public class RubriqueACalculer
    {
        /// <summary>
        /// Constructeur de Rubrique
        /// </summary>
        /// <param name="rubrique"></param>
        public RubriqueACalculer(int rubrique)
        {
            Code = rubrique;
        }

        public int Code { get; set; }
    }
}
