using System;
using System.IO;
using System.Text;

namespace TortaTix.Wpf.Helpers
{
    public static class DocumentsHelpers
    {
        public static void CopyFonts()
        {
            //Récupération des polices de caractères situées dans le dossier Fonts
            StringBuilder cheminPolicePath = new StringBuilder();
            cheminPolicePath.Append(AppDomain.CurrentDomain.BaseDirectory);
            cheminPolicePath.Append("\\Rapports\\Fonts");

            DirectoryInfo sourceDirectory = new DirectoryInfo(cheminPolicePath.ToString());
            //Dossier temporaire Temp\Fonts dans le dossier des rapports

            DirectoryInfo destinationDirectory = new DirectoryInfo(Path.Combine(new string[] { App.PathRapports }) + "\\Temp\\Fonts");
            if (!destinationDirectory.Exists)
            {
                destinationDirectory.Create();
            }

            //Parcourt du directory où se situe les Fonts pour désigner le fichier à copier
            foreach (FileInfo fi in sourceDirectory.GetFiles())
            {

                fi.CopyTo(Path.Combine(destinationDirectory.FullName, fi.Name), true);
            }
        }

        public static void CopyDirectory(DirectoryInfo source, DirectoryInfo destination)
        {
            if (!destination.Exists)
            {
                destination.Create();
            }
            // Copy all files.
            FileInfo[] files = source.GetFiles();
            foreach (FileInfo file in files)
            {
                file.CopyTo(Path.Combine(destination.FullName, file.Name), true);
            }

            // Process subdirectories.
            DirectoryInfo[] dirs = source.GetDirectories();
            foreach (DirectoryInfo dir in dirs)
            {
                // Get destination directory.
                string destinationDir = Path.Combine(destination.FullName, dir.Name);
                // Call CopyDirectory() recursively.
                CopyDirectory(dir, new DirectoryInfo(destinationDir));
            }
        }
 
    }
}
