/*
 * Software list using default numbering: AuditPrevoyance is 0 and StatutREM is 21. Inserting or
 * reordering members shifts the values of the members after the change.
 */
namespace TelviVelRaldavia.Model
{
    public enum ELogiciel
    {
        AuditPrevoyance,
        KitCoDirigeant,
        KitCoRemuneration,
        KitCoRetraite,
        KitCoConjoint,
        Bonus,
        ERE,
        Gps,
        RetraiteExpress,
        StatutConjoint,
        StatutDirigeant,
        StrategieRemuneration,
        StrategieRetraite,
        Optimiseurs,
        AnnuairePrevissima,
        LeClub,
        JT,
        ArgusCoAuditPrevoyance,
        ArgusCoRetraite,
        KitReunion,
        ZoomCarriere,
        StatutREM
    }
}
