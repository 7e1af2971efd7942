/*
 * Initialises settings and the database connection every time, then checks that the roles screen's
 * view model builds on a data service and has a non-null aUser.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;
using TelviVel.Services;

namespace TelviVel.ViewModels.Tests
{
    [TestClass()]
    public class GestionRolesViewModelTests
    {
        [TestMethod()]
        public void GestionRolesViewModelTest()
        {
            TortaTixTest.InitApplicationHelper.InitApplication();
            GestionRolesViewModel view = new GestionRolesViewModel(new DataService());

            Assert.IsNotNull(view);
            Assert.IsNotNull(view.aUser);
        }
    }
}
