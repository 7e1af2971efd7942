using log4net;
using System;

namespace TortaTix.Wpf.Helpers
{
    /// <summary>
    /// Class statique permettant d'écrire des messages dans les fichiers de logs
    /// </summary>
    public static class LogHelper
    {
        /// <summary>
        /// Type du log permettant de récupérer les messages d'erreur dans les bons logs
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(LogHelper));

        /// <summary>
        /// Mesage d'erreur dans le dossier errors du fichier log
        /// </summary>
        /// <param name="e">Message d'exception</param>
        public static void MessageError(Exception e)
        {
            log.Error("Erreur dans la methode " + e.TargetSite.ToString() + " de " + e.TargetSite.DeclaringType.FullName);
            log.Error("Message d'erreur : " + e.Message);
            log.Error("StackTrace : " + e.StackTrace);
        }

        /// <summary>
        /// Message d'informations dans le dossier infos du fichier log
        /// </summary>
        /// <param name="message">Message d'exception</param>
        public static void MessageInfo(string message)
        {
            log.Info(message);
        }

        /// <summary>
        /// Message d'erreur FATAL dans le dossier errors du fichier log
        /// </summary>
        /// <param name="e">Message d'exception</param>
        public static void MessageFatal(Exception e)
        {
            log.Fatal("Erreur dans la methode " + e.TargetSite.ToString() + " de " + e.TargetSite.DeclaringType.FullName);
            log.Fatal("Message d'erreur : " + e.Message);
            log.Error("StackTrace : " + e.StackTrace);
        }

        /// <summary>
        /// Message d'avertissement dans le dossier warns du fichier log
        /// </summary>
        /// <param name="message">Message d'exception</param>
        public static void MessageWarning(string message)
        {
            log.Warn(message);
        }

        /// <summary>
        /// Message de mise au point dans le fichier log
        /// </summary>
        public static void MessageDebug(string message, TimeSpan? duree = null, string statut = null)
        {
            log.Debug(duree.HasValue ? $"{message} ({duree.Value.TotalMilliseconds} ms{(statut == null ? "" : " / " + statut)})" : message);
        }

        public static void MessagePersonnalise(Exception e, string message)
        {
            log.Fatal(message);
            log.Fatal("Erreur dans la methode " + e.TargetSite.ToString() + " de " + e.TargetSite.DeclaringType.FullName);
            log.Fatal("Message d'erreur : " + e.Message);
            log.Error("StackTrace : " + e.StackTrace);
        }
    }
}
