/*
 * Turns dates into French labels for ages and last-modified times. The two age strings share one
 * calculation of years and months, and GetYears gives completed years. FormatModifiedDate picks a
 * relative wording from the time elapsed up to the current local time.
 */
using System;

namespace Welvovo.Controls.Base.Extensions
{
    /// <summary>
    /// Extension des dates et heures de .Net
    /// </summary>
    public static class DateTimeExtension
    {
        /// <summary>
        /// Retourne l'age via une chaine format "Nb ans, Nb mois"
        /// </summary>
        public static string ToAgeShortString(this DateTime date, DateTime dateOfBirth)
        {
            if (dateOfBirth > date)
                throw new InvalidOperationException ("Date must be higher than birthDate");

            var ans = 0;
            var mois = 0;

            // Borrowing a month when the day of the month is not yet reached, and a year when the
            // months go negative, gives completed years and months. Example: with the same month a
            // year apart and days 10 against 20, mois becomes -1, then ans is 0 and mois is 11,
            // giving "0 ans, 11 mois".
            mois = date.Month - dateOfBirth.Month;
            ans = date.Year - dateOfBirth.Year;

            if (date.Day < dateOfBirth.Day)
            {
                mois--;
            }

            if (mois < 0)
            {
                ans--;
                mois += 12;
            }

            string pluriel = ((ans==1) ? (string.Empty):("s"));

            if (mois != 0)
                return String.Format("{0} an{1}, {2} mois", ans, pluriel, mois);
            else
                return String.Format("{0} an{1}", ans, pluriel);

        }

        public static string ToAgeLongString(this DateTime date, DateTime dateOfBirth)
        {
            if (dateOfBirth > date)
                throw new InvalidOperationException("Date must be higher than birthDate");

            var ans = 0;
            var mois = 0;

            mois = date.Month - dateOfBirth.Month;
            ans = date.Year - dateOfBirth.Year;

            if (date.Day < dateOfBirth.Day)
            {
                mois--;
            }

            if (mois < 0)
            {
                ans--;
                mois += 12;
            }

            // Counts the days left over after moving the birth date forward by the completed years
            // and months.
            int nbDays = (date - dateOfBirth.AddMonths(ans*12 + mois)).Days;

            return String.Format("{0} an{1}, {2} mois et {3} jour{4}", ans, (ans==1) ? ("") : ("s"), mois, nbDays, (nbDays == 1) ? ("") : ("s"));
        }


        /// <summary>
        /// Retourne l'age en années
        /// </summary>
        public static int GetYears(this DateTime date, DateTime dateOfBirth)
        {
            if (dateOfBirth > date)
                throw new InvalidOperationException("Date must be higher than birthDate");

            // Moving date back by the year difference and comparing it with the birth date detects
            // a birthday not yet reached: a difference of 10 with the birthday still ahead gives
            // 9.
            int years = date.Year - dateOfBirth.Year; // Ecart en années

            if (dateOfBirth > date.AddYears(-years))
                years--;

            return years;
        }

        public static string FormatModifiedDate(this DateTime dateModif)
        {
            // ecartDate is the current time minus the modification time. Between 1 and 24 hours it
            // is rounded up to whole hours, so 2 h 40 min shows as "moins de 3 h".
            var ecartDate = (DateTime.Now - dateModif);
            bool isCurrentYear = dateModif.Year == DateTime.Now.Year;
            // This short date and time, in the current culture, is kept for any modification made
            // in another calendar year.
            string returnText = dateModif.ToShortDateString() + " " + dateModif.ToShortTimeString();
       

            // par défaut
            if (isCurrentYear)
            {
                // A modification time in the future gives a negative span and so lands in the
                // under-an-hour branch.
                if (ecartDate.TotalHours < 1)
                {
                    // date < 1heure
                    returnText = GetTextToReturnLess1Hour(ecartDate);
                }
                else if (ecartDate.TotalHours >= 1 && ecartDate.TotalHours < 24)
                {
                    // 1 heure <= date < 24 heures
                    returnText = "Modifiée il y a moins de " + (ecartDate.Hours + 1) + " h";
                }
                else if (ecartDate.TotalDays >= 1)
                {
                    // date >= 24 heures
                    returnText = GetTextToReturnOver1Day(dateModif, ecartDate);
                }
            }

            return returnText;
        }

        /// <summary>
        /// Counts elapsed 24-hour periods, not calendar days, so 30 hours ago reads "hier" even
        /// when it is two calendar days back. Three days or more gives the long date with the year
        /// number removed.
        /// </summary>
        private static string GetTextToReturnOver1Day (DateTime dateModif, TimeSpan ecartDate)
        {
            string returnText = string.Empty;

            // date >= 24 heures
            if (ecartDate.TotalDays >= 1 && ecartDate.TotalDays < 2)
            {
                returnText = "Modifiée hier";
            }
            else if (ecartDate.TotalDays >= 2 && ecartDate.TotalDays < 3)
            { 
                returnText = "Modifiée avant-hier";
            }
            else if (ecartDate.TotalDays >= 3)
            { 
                returnText = "Modifiée le " + dateModif.ToLongDateString().Replace(dateModif.Year.ToString(), string.Empty);
            }

            return returnText;
        }

        /// <summary>
        /// Uses the Minutes component of the span: up to 5 gives "à l'instant", then come buckets
        /// up to 15, 30 and 45, and 46 to 59 reads as under one hour. Example: 20 minutes gives
        /// "moins de 30 min".
        /// </summary>
        private static string GetTextToReturnLess1Hour(TimeSpan ecartDate)
        {
            var returnText = string.Empty;

            // date < 1heure
            if (ecartDate.Minutes <= 5)
            {
                returnText = "Modifiée à l'instant";
            }
            if (ecartDate.Minutes > 5 && ecartDate.Minutes <= 15)
            {
                returnText = "Modifiée il y a moins de 15 min";
            }
            if (ecartDate.Minutes > 15 && ecartDate.Minutes <= 30)
            {
                returnText = "Modifiée il y a moins de 30 min";
            }
            if (ecartDate.Minutes > 30 && ecartDate.Minutes <= 45)
            {
                returnText = "Modifiée il y a moins de 45 min";
            }
            if (ecartDate.Minutes > 45 && ecartDate.Minutes < 60)
            {
                returnText = "Modifiée il y a moins de 1 h";
            }

            return returnText;
        }

    }
}
