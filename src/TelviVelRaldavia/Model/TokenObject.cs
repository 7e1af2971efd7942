/*
 * Holds a single access token string, null until assigned.
 */
namespace TelviVelRaldavia.Model
{
    public class TokenObject
    {
        public string access_token { get; set; }
    }
}
