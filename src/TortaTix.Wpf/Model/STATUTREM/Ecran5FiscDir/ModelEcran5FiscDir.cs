/*
 * Empty internal screen model, visible only inside its assembly, inheriting ModelEcranStatutRem.
 */
namespace TortaTix.Wpf.Model.STATUTREM.Ecran5FiscDir
{
    class ModelEcran5FiscDir : ModelEcranStatutRem
    {
    }
}
