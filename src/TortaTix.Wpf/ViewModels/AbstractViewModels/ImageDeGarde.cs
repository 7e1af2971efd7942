/*
 * Holds a label and an image path as two plain settable strings.
 */
namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    public class ImageDeGarde
    { 
        public string Libelle { get; set; }

        // Chemin de l'image
        public string Chemin { get; set; }
    }

}
