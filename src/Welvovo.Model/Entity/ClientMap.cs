/*
 * Maps Client properties to CSV columns by header name for CsvHelper, covering the civil fields
 * only. The Id column is headed ClientId. The spouse's birth date, the addresses and the display
 * values are not in this map.
 */
using CsvHelper.Configuration;

namespace Welvovo.Model.Entity
{
    public sealed class ClientMap : ClassMap<Client>
    {
        public ClientMap()
        {
            Map(m => m.Id).Name("ClientId");
            Map(m => m.Nom).Name("Nom");
            Map(m => m.Prenom).Name("Prenom");
            Map(m => m.DateDeNaissance).Name("DateDeNaissance");
            Map(m => m.Titre).Name("Titre");
            Map(m => m.Genre).Name("Genre");
            Map(m => m.Telephone).Name("Telephone");
            Map(m => m.Mail).Name("Mail");
            Map(m => m.RaisonSociale).Name("RaisonSociale");
            Map(m => m.HasEnfants).Name("HasEnfants");
            Map(m => m.NombreEnfant).Name("NombreEnfant");
            Map(m => m.SituationMatrimoniale).Name("SituationMatrimoniale");
            Map(m => m.Commentaire).Name("Commentaire");
        }
    }
}
