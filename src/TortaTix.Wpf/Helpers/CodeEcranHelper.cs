/*
 * Screen-code string constants, declared const so they are inlined wherever they are used.
 */
namespace TortaTix.Wpf.Helpers
{
    public static class CodeEcranHelper
    {
        public const string Rachat = "BRCE_RACHAT";
    }
}
