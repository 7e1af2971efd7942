/*
 * Builds a mailto link with a fixed recipient and the appointment title as subject. The body holds
 * an introduction, then the dates, the places, the description and the link, in that order. Line
 * breaks in the body are written as %0D%0A, the percent-encoded CR LF pair, so they survive inside
 * the URI. The result is returned as a StringBuilder, and turning it into a string is left to the
 * caller.
 */
using Welvovo.Model.Agenda;
using System;
using System.Linq;
using System.Text;
using System.Windows;

namespace TortaTix.Wpf.Helpers
{
    public static class SendMailHelper
    {
        public static StringBuilder GetMailToString(this InfosCollectionInfo Info)
        {

            #region Variables et tests

            StringBuilder bodyMail = new StringBuilder();
            bodyMail.Append("Voici un rendez-vous Welvovo qui pourrait vous intéresser :");
            AjoutDateRdv(Info, bodyMail);
            AjoutDuLieuRdv(Info, bodyMail);

            // The description and the link are each skipped when null or empty.
            if (!String.IsNullOrEmpty(Info.Description))
                bodyMail.Append("%0D%0A%0D%0A" + Uri.EscapeDataString(Info.Description));

            if (!String.IsNullOrEmpty(Info.Link))
                bodyMail.Append("%0D%0A%0D%0ALien associé : " + Info.Link);
            #endregion

            #region Email

            StringBuilder retour = new StringBuilder();
            retour.Append("mailto:mondestinataire@adresse.example");
            retour.Append("?subject=" + Uri.EscapeDataString(Info.Titre ?? String.Empty));
            retour.Append("&body=" + bodyMail.ToString());

            #endregion

            return retour;
        }

        /// <summary>
        /// Adds nothing when DatesRdv is null or empty. One date gets a singular heading followed
        /// by the date. Several dates get a plural heading and each date followed by " . ", so
        /// dates A and B give "A . B . ".
        /// </summary>
        private static void AjoutDateRdv(InfosCollectionInfo Info, StringBuilder bodyMail)
        {
            if (Info.DatesRdv != null)
            {
                if (Info.DatesRdv.Any())
                {
                    if (Info.DatesRdv.Length == 1)
                    {
                        bodyMail.Append("%0D%0A%0D%0ADate de rendez-vous : ");
                        bodyMail.Append(Info.DatesRdv.First());
                    }
                    else
                    {
                        bodyMail.Append("%0D%0A%0D%0ADates de rendez-vous : ");
                        foreach (var item in Info.DatesRdv)
                        {
                            bodyMail.Append(item + " . ");
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Follows the same layout as the dates, using Lieux with singular or plural place
        /// headings.
        /// </summary>
        private static void AjoutDuLieuRdv(InfosCollectionInfo Info, StringBuilder bodyMail)
        {
            if (Info.Lieux != null)
            {
                if (Info.Lieux.Any())
                {
                    if (Info.Lieux.Length == 1)
                    {
                        bodyMail.Append("%0D%0A%0D%0ALieu de rendez-vous : ");
                        bodyMail.Append(Info.Lieux.First());
                    }
                    else
                    {
                        bodyMail.Append("%0D%0A%0D%0ALieux de rendez-vous : ");
                        foreach (var item in Info.Lieux)
                        {
                            bodyMail.Append(item + " . ");
                        }
                    }
                }
            }
        }
    }
}
