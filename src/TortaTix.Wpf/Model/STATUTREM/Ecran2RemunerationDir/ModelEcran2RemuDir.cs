/*
 * Empty screen model whose members all come from ModelEcranStatutRem.
 */
namespace TortaTix.Wpf.Model.STATUTREM.Ecran2RemunerationDir
{
    public class ModelEcran2RemuDir : ModelEcranStatutRem
    {

    }
}
