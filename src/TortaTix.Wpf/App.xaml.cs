/*
 * Static application settings set when the type is initialized: database path, report and tools
 * folders, culture and the telemetry helper.
 */
using System;
using System.Globalization;
using System.IO;
using System.Windows;
using TortaTix.Wpf.Helpers;

namespace TortaTix.Wpf
{
    /// <summary>
    /// Chemins, base et culture de l'application ; le démarrage est dans App.Demarrage.cs.
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// Under the machine-wide application data folder, so every user account opens the same
        /// database file.
        /// </summary>
        public static string DbPath { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Welvovo", "baseWelvovo.sqlite");

        public static string PWord { get; set; } = string.Empty;

        /// <summary>
        /// Kept in the user's Personal folder. It ends with a directory separator so a file name
        /// can be appended directly, and startup creates the folder.
        /// </summary>
        public static string PathRapports { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Welvovo", "Rapports") + Path.DirectorySeparatorChar;

        public static string PathDocsArgusEtKits { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Welvovo", "Outils");

        /// <summary>
        /// Read once from application settings when the class is initialized.
        /// </summary>
        public static string PathDordabex { get; set; } = TortaTix.Wpf.Properties.Settings.Default.Dordabex;

        /// <summary>
        /// Fixed to French (France), independent of the machine's culture.
        /// </summary>
        public static CultureInfo AppCulture { get; set; } = new CultureInfo("fr-FR");

        public static ApplicationInsightHelper InsightHelper { get; set; }
    }
}
