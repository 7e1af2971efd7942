/*
 * Links one legal form to two TypeReponseListes entries, one in the form list and one in the tax
 * regime list. Each entry is located by a list id and an id inside that list.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class FormeJuridiqueTypeReponsesList
    {
        public int IdFormeJuridique { get; set; }
        public long IdListeFormeJuridique { get; set; }
        public long IdDansLaListeFormeJuridique { get; set; }
        public long IdListeRegimeFiscal { get; set; }
        public long IdDansLaListeRegimeFiscal { get; set; }
        public string AideRegFiscIndisponible { get; set; }

        /// <summary>
        /// IsChecked and IsEnabled are screen state only and are not stored.
        /// </summary>
        [NotMapped]
        public bool IsChecked { get; set; }
        [NotMapped]
        public bool IsEnabled { get; set; }
        
        public FormeJuridique ObjFormeJuridique { get; set; }
        public TypeReponseListes ObjFormeJuridiqueTypeReponsesList { get; set; }
        public TypeReponseListes ObjRegimeFiscalTypeReponsesList { get; set; }
    }
}
