// Stand-in for WinRT's Windows.Management.Deployment.PackageManager: this machine has no store package
// registry, so no package is installed for any user.
using System.Collections.Generic;
using Windows.ApplicationModel;

namespace Windows.Management.Deployment
{
    public sealed class PackageManager
    {
        public IEnumerable<Package> FindPackagesForUser(string userSecurityId)
        {
            return new List<Package>();
        }
    }
}
