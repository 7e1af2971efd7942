/*
 * Empty screen model whose members all come from ModelEcranStatutRem.
 */
namespace TortaTix.Wpf.Model.STATUTREM.Ecran4EntreprEtFiscalite
{
    public class ModelEcran4EntreprEtFisc : ModelEcranStatutRem
    {
    }
}
