/*
 * Builds the admin screen's view model against a live database and checks that its client CSV
 * export writes a file that exists. Initialisation runs only if the shared client database object
 * is still null. A client query runs beside the export, and the file's bytes are checked only when
 * that query returned tables.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;
using System;
using System.IO;
using System.Linq;
using System.Windows;
using ZendaTro;
using System.Data;
using TelviVel.Services;

namespace TelviVel.ViewModels.Tests
{
    [TestClass()]
    public class AdminPageViewModelTests
    {
        [TestMethod()]
        public void AdminPageViewModelTest()
        {
            if (DorvoTor.ObjGestionBDClient == null)
                TortaTixTest.InitApplicationHelper.InitApplication();
            DataService dataService = new DataService();

            DataSet dsClients = null;
            dsClients = Client.SelectClient(null, Client.eChampsRecherche.Aucun, null, null);

            AdminPageViewModel view = new AdminPageViewModel(dataService);

            Assert.IsNotNull(view);
            Assert.IsNotNull(view.UtilisateurCourant);

            PrivateObject privateObject = new PrivateObject(view);
            // The private export is called by reflection with a prefix that has no separator, so a
            // current directory of C:\bin gives C:\bin_TestUnitaire_.
            string filePath = (string)privateObject.Invoke("ExporterClientsCSV", Environment.CurrentDirectory + "_TestUnitaire_");
            Assert.IsFalse(string.IsNullOrEmpty(filePath));
            Assert.IsTrue(File.Exists(filePath));

            if (dsClients.Tables.Count > 0)
                Assert.IsTrue(File.ReadAllBytes(filePath).Any());
        }

        [TestMethod()]
        public void CleanupTest()
        {
        }
    }
}
