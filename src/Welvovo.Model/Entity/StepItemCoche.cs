/*
 * Records an optional int tick value for each study, step and screen code.
 */
namespace Welvovo.Model.Entity
{
    public class StepItemCoche
    {

        public int Id { get; set; }
        public long IdEtude { get; set; }
        public virtual Etude Etude { get; set; }
        public int IdStep { get; set; }
        public string CodeEcran { get; set; }
        public int? Coche { get; set; }

    }
}
