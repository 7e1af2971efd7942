/*
 * Checks only that building the main view model on a new data service gives a non-null object.
 */
using TelviVel.Services;
using Microsoft.VisualStudio.TestTools.UnitTesting;
using ZendaTro;

namespace TelviVel.ViewModels.Tests
{
    [TestClass()]
    public class MainViewModelTests
    {
        [TestMethod()]
        public void MainViewModelTest()
        {
            Assert.IsNotNull(new MainViewModel(new DataService()));
        }

        [TestMethod()]
        public void CheckNewActuNotificationTest()
        {
        }

        [TestMethod()]
        public void CleanupTest()
        {
        }
    }
}
