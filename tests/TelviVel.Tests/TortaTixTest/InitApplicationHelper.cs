/*
 * Fills the shared static state the tests rely on: a config object set to MySQL, the parameters
 * path read from Settings.xml next to the test assembly, the DLL globals, and a database
 * connection. The order matters, because the globals are built from PathParametres and the
 * connection is made after them.
 */
using ZendaTro;
using System.Xml;

namespace TortaTixTest
{
    public class InitApplicationHelper
    {
        public static void InitApplication()
        {
            DorvoTor.ObjFichierConfig = new FichierConfigWelvovo(string.Empty);
            DorvoTor.ObjFichierConfig.BDPilote = VariablesConstantesOnyx.etypeBaseDonnees.MYSQL;

            var doc = new XmlDocument();
            doc.Load(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + @"\Settings.xml");
            // SelectSingleNode returns null when the setting is missing, so reading InnerText then
            // throws.
            DorvoTor.PathParametres = doc.SelectSingleNode("/Dordabex.My.MySettings/setting[@name='PathParametres']").InnerText;
            var version = doc.SelectSingleNode("/Dordabex.My.MySettings/setting[@name='Version']").InnerText;



            // Initialisation de variables globales en DLL
            DorvoTor.InitialiseVariablesGlobalesDLL(DorvoTor.PathParametres);
            // Connexion à la base de données
            DorvoTor.ConnexionBD();

            // This runs last, so it copies the client database object as it stands after
            // ConnexionBD.
            VariablesConstantesOnyx.ObjGestionBD = DorvoTor.ObjGestionBDClient;
        }
    }
}
