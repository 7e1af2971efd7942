/*
 * Picks the icon for a study from its mission: health formalities get the health icon, and every
 * other mission, listed or not, gets the mission icon. A null study throws when MissionId is read.
 */
using Welvovo.FontWelvovo;
using Welvovo.Model.Entity;

namespace Welvovo.Controls.Base.Extensions
{
    public static class EtudeExtension
    {

        public static FontWelvovoIconEnum GetFontWelvovoIcon(this Etude etude)
        {
            switch (etude.MissionId)
            {
                case EMission.FORMALITE_SANTE:
                    return FontWelvovoIconEnum.HEALTH;
                case EMission.FORMALITE_ADMINISTRATIVE:
                    return FontWelvovoIconEnum.MISSION;
                case EMission.PATRIMOINE:
                case EMission.SR:
                case EMission.INVESTISSEMENT:
                case EMission.PREVISION:
                default:
                    return FontWelvovoIconEnum.MISSION;
            }
        }
    }
}
