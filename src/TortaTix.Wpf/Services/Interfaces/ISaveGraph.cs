/*
 * Declares an Init step that receives the selected hypothesis and its study.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Services.Interfaces
{
    public interface ISaveGraph
    {
        void Init(Hypothese selectedHypothese, Etude etude);
    }
}
