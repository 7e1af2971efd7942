/*
 * CsvHelper mapping from CSV column names to AdresseClient members. The commune name and postcode
 * columns go through the nested Ville object rather than through properties on the address itself.
 */
using CsvHelper.Configuration;

namespace Welvovo.Model.Entity
{
    public sealed class AdressMap : ClassMap<AdresseClient>
    {
        public AdressMap()
        {
            Map(m => m.Champ1)
                .Name("Champ1");
            Map(m => m.Ville.ViCommune)
                .Name("NomVille");
            Map(m => m.Ville.ViCodepostal)
                .Name("CodePostal");
            Map(m => m.TypeAdresse)
                .Name("TypeAdresse");
            Map(m => m.Id)
                .Name("Id");
            Map(m => m.ClientId)
                .Name("ClientId");

        }
     }
}
