/*
 * Calls the data service's methods and checks that each one responds: InitWS must return true, and
 * GetInfos and GetClubItems must return non-null results.
 */
using Microsoft.VisualStudio.TestTools.UnitTesting;

namespace TelviVel.Services.Tests
{
    [TestClass()]
    public class DataServiceTests
    {
        private IDataService dataService;
        public DataServiceTests()
        {
            // MSTest makes a new instance of the test class for each test method, so every test
            // gets its own DataService.
            dataService = new DataService();

        }

        [TestMethod()]
        public void InitWSTest()
        {
            Assert.IsTrue(dataService.InitWS());
        }

        [TestMethod()]
        public void GetInfosTest()
        {
            Assert.IsNotNull(dataService.GetInfos());
        }

        [TestMethod()]
        public void GetClubItemsTest()
        {
            Assert.IsNotNull(dataService.GetClubItems());
        }
    }
}
