/*
 * Plain data holders for account records. ObjectAccountModel wraps an array of these records in
 * its records property.
 */
using System;

namespace TelviVelRaldavia.Model
{
    public class AccountsRecords
    {
        public string id { get; set; }
        public string name { get; set; }
        public string password_torveren_space { get; set; }
        /// <summary>
        /// The nullable dates are null when no value was assigned.
        /// </summary>
        public DateTime? licence_expiration_date { get; set; }
        public bool current_subscription { get; set; }
        public string licence_number { get; set; }
        public DateTime? number_station_installed { get; set; }
        public DateTime? date_last_connection_c { get; set; }
    }

    public class ObjectAccountModel
    {
        public AccountsRecords[] records { get; set; }
    }
}
