/*
 * Maps a mission to the page type that opens its study: simplified retirement review, group
 * insurance audit or status information.
 */
using TortaTix.Wpf.Views.Pages;
using Welvovo.Model.Entity;
using System;

namespace TortaTix.Wpf.Helpers
{
    public static class TypeHelper
    {
        public static Type GetTypeEtude(EMission missionId)
        {
            // Missions without a case keep this null, so callers must handle a null type.
            Type typeEtude = null;

            switch (missionId)
            {
                case EMission.RetraiteExpress :
                    typeEtude = typeof(BilanRetraite);
                    break;

                case EMission.AuditAssuranceCollective :
                    typeEtude = typeof(AuditPrevoyance);
                    break;

                case EMission.InformationStatut :
                    typeEtude = typeof(StatutRem);
                    break;
            }

            return typeEtude;
        }
    }
}
