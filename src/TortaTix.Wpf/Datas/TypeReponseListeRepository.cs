/*
 * Repository for answer lists that adds nothing to the generic base except access to the shared
 * context.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class TypeReponseListeRepository : Repository<TypeReponseListes>, ITypeReponseListeRepository
    {

        public TypeReponseListeRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
