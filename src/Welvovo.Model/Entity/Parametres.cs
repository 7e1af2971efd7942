/*
 * Application settings row: the database path, the notification display time and maximum count, an
 * import flag, an account code and password, and the IsCtaEnable flag.
 */
namespace Welvovo.Model.Entity
{
    public class Parametres
    {
        public string DbPath { get; set; }

        public long Id { get; set; }
        public long? TempsAffichageNotifications { get; set; }
        public long? NbreNotificationsMax { get; set; }
        public bool ImportedDatas { get; set; }

        public string CodeClientWelvovo { get; set; }
        public string MdpWelvovo { get; set; }

        public bool IsCtaEnable { get; set; }
    }
}
