/*
 * Tool record with id, name and acronym, referenced by IdOutil.
 */
namespace TortaTix.Wpf.Model.Authentification
{
    public class Outil
    {
        public int Id { get; set; }
        public string Nom { get; set; }
        public string Acronyme { get; set; }
    }
}
