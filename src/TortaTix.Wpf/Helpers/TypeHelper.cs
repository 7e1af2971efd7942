/*
 * Maps a mission to the page type that opens its study: retirement strategy, protection
 * audit or pay-status study.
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
                case EMission.SR :
                    typeEtude = typeof(BilanRetraite);
                    break;

                case EMission.AP :
                    typeEtude = typeof(AuditPrevoyance);
                    break;

                case EMission.SREM :
                    typeEtude = typeof(StatutRem);
                    break;
            }

            return typeEtude;
        }
    }
}
