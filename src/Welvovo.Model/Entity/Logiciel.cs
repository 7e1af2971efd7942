/*
 * Records a software licence held by a user and maps its numeric CodeLogiciel to a mission. The
 * report limit fields are runtime only and are not stored.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class Logiciel
    {
        public int Id { get; set; }
        public int CodeLogiciel { get; set; }
        [NotMapped]
        public EMission MissionType { get { return GetMission(); } }
        public int? IdUtilisateur { get; set; }        
        public virtual User IdUtilisateurNavigation { get; set; }
        public string Nom { get; set; }
        [NotMapped]
        public int NombreRapportsMax { get; set; }
        [NotMapped]
        public bool LimiteAtteinte { get; set; }

        /// <summary>
        /// Casts CodeLogiciel to ELogiciel and picks the matching EMission. StrategieRetraite and
        /// ZoomCarriere both give SR, and any code without a case gives Indetermine. MissionType
        /// calls this on every read and always gets a value.
        /// </summary>
        public EMission GetMission()
        {
            ELogiciel logiciel = (ELogiciel)this.CodeLogiciel;
            switch (logiciel)
            {
                case ELogiciel.StrategieRetraite:
                    return EMission.SR;
                case ELogiciel.RetraiteExpress:
                    return EMission.RetraiteExpress;
                case ELogiciel.StatutConjoint:
                    return EMission.Conjoint;
                case ELogiciel.Bonus:
                    return EMission.Bonus;
                case ELogiciel.ERE:
                    return EMission.ERE;
                case ELogiciel.AuditPrevoyance:
                    return EMission.AP;
                case ELogiciel.ZoomCarriere:
                    return EMission.SR;
                case ELogiciel.StatutRem:
                    return EMission.SREM;
                default:
                    return EMission.Indetermine;
            }
        }
    }
}
