/*
 * Repository contract for TableauRapport entities that fetches either the single report table of a
 * given TypeTableau for a study or all tables of a study by its id.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface ITableauRapportRepository : IRepository<TableauRapport>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        TableauRapport GetTableauRapportByEtude(TypeTableau typeTableau, long idEtude);

        List<TableauRapport> GetTableauRapportByIdEtude(long idEtude);
    }
}
