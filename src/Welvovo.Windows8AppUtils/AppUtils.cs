/*
 * Reads the operating system caption through a WMI query and uses it to decide whether installed
 * packages are searched and which store addresses are returned. Three protocol URIs, held in
 * static read-only fields, are handed to the shell to open the companion apps. Store addresses
 * come back as a list of strings. When the caption matches neither version test, that list holds a
 * French warning first and a store address second. No state changes after the static fields are
 * created, so the methods can be called in any order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management; // WMI queries
using Windows.ApplicationModel; // Please reference the WinRT assembly Windows.Winmd!
using Windows.Foundation; // Add a reference to Windows.Winmd by using the “Add Reference” option in Solution Explorer.
using Windows.Management.Deployment; // OS Managmenet
using Windows.System; // For the launcher

namespace Welvovo.Windows8AppUtils
{
    public static class AppUtils
    {
        /// <summary>
        /// Built once when the class is first used; if any of these strings failed to parse, the
        /// type initializer would throw and no member of the class could be used.
        /// </summary>
        private static readonly Uri uriMadelin = new System.Uri(@"com.welvovo.calculateurmadelin:");
        private static readonly Uri uriPerp = new System.Uri(@"com.welvovo.optimiseurperp:");
        private static readonly Uri uriRachat = new System.Uri(@"com.welvovo.calculateurrachat:");

        /// <summary>
        /// Adapted from http://www.codeproject.com/Tips/558952/Get-Actual-Operating-System-Name-using-Csharp get the current OS Name.
        /// </summary>
        private static string GetOSFriendlyName()
        {
            string operatingSystemFriendlyName = string.Empty;
            // Only the first Caption returned is kept; if the query yields no instance, the result
            // stays the empty string and fails every later version test.
            using (System.Management.ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT Caption FROM Win32_OperatingSystem"))
            using (System.Management.ManagementObjectCollection results = searcher.Get())
            {
                foreach (System.Management.ManagementObject mo in results)
                {
                    operatingSystemFriendlyName = mo["Caption"].ToString();
                    break;
                }
            }
            return operatingSystemFriendlyName;
        }

        /// <summary>
        /// Informal check http://stackoverflow.com/questions/21513934/windows-8-1-universal-how-to-check-if-an-app-is-installed-and-to-lauch-it
        /// </summary>
        public static bool IsAppInstalled(string appName)
        {
            string osName = GetOSFriendlyName();
            // A plain substring check on the caption, so any caption containing "11", "10" or "8" takes
            // this path; any other caption returns false without querying packages.
            if (osName.Contains("11") || osName.Contains("10") || osName.Contains("8"))
            {
                PackageManager pkgManager = new PackageManager();
                IEnumerable<Package> packagesForUser = pkgManager.FindPackagesForUser("");
                foreach (Package p in packagesForUser)
                {
                    // Compares with the package identity name exactly and case-sensitively, and
                    // returns at the first match.
                    if (p.Id.Name == appName)
                        return true;
                }
            }
            return false;
        }

        /// <summary>
        /// For debug purpose only: http://msdn.microsoft.com/en-us/library/windows/apps/BR225658
        /// </summary> 
        private static void DisplayPackageInfo(Package package)
        {
            // Any exception raised while reading package properties, such as the install location,
            // is caught and ignored, so output may stop partway.
            try
            {
                Console.WriteLine("Name: {0}", package.Id.Name);
                Console.WriteLine("FullName: {0}", package.Id.FullName);
                Console.WriteLine("Version: {0}.{1}.{2}.{3}", package.Id.Version.Major, package.Id.Version.Minor, package.Id.Version.Build, package.Id.Version.Revision);
                Console.WriteLine("Publisher: {0}", package.Id.Publisher);
                Console.WriteLine("PublisherId: {0}", package.Id.PublisherId);
                Console.WriteLine("Installed Location: {0}", package.InstalledLocation.Path);
                Console.WriteLine("IsFramework: {0}", package.IsFramework);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Launch the Calculateur Madelin app on Windows 8.1
        /// </summary>
        public static void LaunchAppOptimiseurMadelin()
        {
            // The protocol string goes to the shell, which opens whatever app is registered for
            // that scheme.
            System.Diagnostics.Process.Start(uriMadelin.ToString());
        }

        public static void LaunchAppOptimiseurPerp()
        {
            System.Diagnostics.Process.Start(uriPerp.ToString());
        }

        public static void LaunchAppOptimiseurRachat()
        {
            System.Diagnostics.Process.Start(uriRachat.ToString());
        }

        /// <summary>
        /// Simple call to Microsoft store
        /// </summary>  
        public static void DefaultLaunchPerpAsync()
        {
            // The returned operation is not awaited, so this method returns before the store opens
            // and the success value is never read.
            IAsyncOperation<bool> async = Launcher.LaunchUriAsync(new Uri("ms-windows-store://pdp/?productid=9NBLGGH4VNSZ"));
        }

        /// <summary>
        /// Get list of url strings corresponding to access to Microsoft Store, based on Operating System.
        /// </summary>
        public static List<string> GetUrlAppOptimiseurMadelinOnStore()
        {
            // http://technet.microsoft.com/fr-fr/library/hh443743.aspx for understanding Store
            // http://social.technet.microsoft.com/Forums/fr-FR/os14iso-fr/thread/a762b56a-c8dd-4290-bb82-66ba4c93b31b test to detect OS.
            List<string> storeUrlGroup = new List<string>();
            string osName = GetOSFriendlyName();
            // The tests run in order and the first match wins; for example, "Microsoft Windows 10
            // Pro" yields a one-entry list holding the first address.
            if (osName.Contains("10") || osName.Contains("11"))
                storeUrlGroup.Add(@"https://www.microsoft.com/store/apps/9nblggh5xbrt");
            else if (osName.Contains("8"))
                storeUrlGroup.Add(@"http://apps.microsoft.com/windows/app/36007866-5a6c-4c00-9c8c-77314df83d66");
            else
            {
                // In this branch index 0 is warning text whose sentences are separated by
                // Environment.NewLine, so callers cannot treat every entry as an address.
                storeUrlGroup.Add(string.Format(@"Nous ne détectons pas correctement la version de votre système d'exploitation." +
                    "{0}Il se peut qu'il soit incompatible avec les optimiseurs." +
                    "{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine));
                // Index 1 repeats the address from the "8" branch.
                storeUrlGroup.Add(@"http://apps.microsoft.com/windows/app/36007866-5a6c-4c00-9c8c-77314df83d66");
            }

            // The list is never empty: it has one entry on a recognised version and two otherwise.
            return storeUrlGroup;
        }
    }
}
