/*
 * Holds one offer read from the club feed; DataService.GetClubItems fills it, building Link from
 * the lien, mail subject and body.
 */
namespace TelviVel.Model
{
    /// <summary>
    /// Une offre du club (élément File du flux clubData.xml)
    /// </summary>
    public class ClubItem
    {
        public enum eClubType
        {
            /// <summary>
            /// OFFRE is the zero value, so a type that fails to parse becomes OFFRE.
            /// </summary>
            OFFRE,
            NEWSLETTER,
            LINK
        }

        public int Id { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public string Link { get; set; }
        public string MailSubject { get; set; }
        public string MailBody { get; set; }
        public string LblButton { get; set; }
        public eClubType Type { get; set; }
    }
}
