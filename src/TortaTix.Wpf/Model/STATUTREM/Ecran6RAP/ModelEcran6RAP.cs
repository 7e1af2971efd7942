/*
 * Empty screen model; all its members come from ModelEcranStatutRem.
 */
namespace TortaTix.Wpf.Model.STATUTREM.Ecran6RAP
{
    public class ModelEcran6RAP : ModelEcranStatutRem
    {
    }
}
