/*
 * Pairs a label with a file path, both plain settable strings.
 */
namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    public class Modele
    {
        public string Libelle { get; set; }

        // Chemin du fichier
        public string Chemin { get; set; }
    }
}
