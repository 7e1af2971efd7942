namespace TelviVel.Model
{
    /// <summary>
    /// Une alerte d'actualité (table ALERTES du service web)
    /// </summary>
    public class Actus
    {
        public int Id { get; set; }
        public string Title { get; set; }
        public string Date { get; set; }
        public string Content { get; set; }
        public string Video { get; set; }
    }

    /// <summary>
    /// Un document joint à une alerte d'actualité
    /// </summary>
    public class FileLinkActu
    {
        public int NumActu { get; set; }
        public string Title { get; set; }
        public string Link { get; set; }
    }
}
