/*
 * Checks that, after its private FindMaj runs, the sign-in view model has VisibilityMaj set to
 * Visible. Unlike the admin and roles tests, it calls no initialisation helper first.
 */
using TelviVel.Services;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using ZendaTro;
using System.Windows;

namespace TelviVel.ViewModels.Tests
{
    [TestClass]
    public class IdentificationViewModelTests
    {
        [TestMethod()]
        public void IdentificationViewModelTest()
        {
            IDataService dataService = new DataService();
            IdentificationViewModel view = new IdentificationViewModel(dataService);
            MainViewModel viewMain = new MainViewModel(dataService);

            // The view model is built again after a MainViewModel is made on the same data
            // service, and only this second instance is checked.
            view = new IdentificationViewModel(dataService);

            PrivateObject privateObject = new PrivateObject(view);
            privateObject.Invoke("FindMaj");

            Assert.AreEqual(view.VisibilityMaj, Visibility.Visible);
        }

        [TestMethod()]
        public void LogoutTest()
        {

        }

        [TestMethod()]
        public void CleanupTest()
        {
        }
    }
}
