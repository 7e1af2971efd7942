/*
 * One value cell of a report line, tagged with its situation, result type, column count, order and
 * an int rubric number.
 */
namespace Welvovo.Model.Entity
{
    public class ValeurLigne
    {

        public int Id { get; set; }
        public int IdElementLigne { get; set; }
        public ResultatStatutRem.ETypesSituation TypeSituation { get; set; }
        public ETypeResultat TypeResultat { get; set; }
        public string Valeur { get; set; }
        public int NombreColonne { get; set; }
        public int Ordre { get; set; }
        public int Rubrique { get; set; }


        public virtual ElementLigne ElementLigne { get; set; }


    }
}
