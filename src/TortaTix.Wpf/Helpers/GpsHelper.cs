/*
 * Loads a locally stored GPS HTML page into an HtmlAgilityPack document, or returns null when the
 * page name is empty or the file is absent. GenerateStreamFromString first copies the file into a
 * memory stream, so the document keeps no open handle on the file.
 */
using System.IO;
using System.Text;
using HtmlAgilityPack;

namespace TortaTix.Wpf.Helpers
{
    public static class GpsHelper
    {
        public static HtmlDocument RecupererPageHtmlGps(string nomDossier, string nomPage)
        {
            HtmlDocument htmlDoc = new HtmlDocument();
            string siecleDossier = string.Empty;
            StringBuilder path = new StringBuilder();

            // Example: folder salaries with page 3 gives <base>GPS/salaries/salaries3.html, and
            // any other folder X with page 2 gives <base>GPS/TNS/X/X2.html. PathDocsArgusEtKits
            // has to end with a separator.
            if (nomDossier == "salaries")
            {
                siecleDossier = "salaries";
                path.Append(App.PathDocsArgusEtKits);
                path.Append(@"GPS/");
                path.Append(siecleDossier);
                path.Append(@"/");
                path.Append(nomDossier);
                path.Append(nomPage);
                path.Append(".html");

            }
            else
            {
                siecleDossier = "TNS";
                path.Append(App.PathDocsArgusEtKits);
                path.Append(@"GPS/");
                path.Append(siecleDossier);
                path.Append(@"/");
                path.Append(nomDossier);
                path.Append(@"/");
                path.Append(nomDossier);
                path.Append(nomPage);
                path.Append(".html");

            }

            if (!string.IsNullOrEmpty(nomPage) && !string.IsNullOrEmpty(path.ToString()))
            {

                try
                {
                    if (File.Exists(path.ToString()))
                    {
                        Stream stream = GenerateStreamFromString(path.ToString());
                        htmlDoc.Load(stream, Encoding.UTF8);
                        return htmlDoc;
                    }
                    else
                    {
                        return null;
                    } 
                }
                catch (FileNotFoundException ex)
                {
                    LogHelper.MessageError(ex);
                    return null;
                }
            }

            return null;
        }

        private static Stream GenerateStreamFromString(string pathPage)
        {
            if (File.Exists(pathPage))
            {
                using (StreamReader readerHtml = File.OpenText(pathPage))
                {
                    string textData;
                    MemoryStream ms = new MemoryStream();
                    // The writer is flushed but not disposed, because disposing it would close ms.
                    // Rewinding to position 0 lets Load read from the start. Lines are rewritten
                    // with Environment.NewLine endings.
                    StreamWriter writer = new StreamWriter(ms);
                    while ((textData = readerHtml.ReadLine()) != null)
                    {
                        writer.WriteLine(textData);
                    }
                    writer.Flush();
                    ms.Position = 0;
                    return ms;
                }
            }
            else
            {
                return null;
            }
        }
    }
}
