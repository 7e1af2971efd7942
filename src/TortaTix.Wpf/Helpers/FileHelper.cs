/*
 * Reports whether an existing file is held by another process by trying to open it with no
 * sharing. A missing file counts as not locked.
 */
using System;
using System.IO;

namespace TortaTix.Wpf.Helpers
{
    public static class FileHelper
    {
        /// <summary>
        /// Méthode permettant de verifier qu'un fichier documents est bien libéré
        /// </summary>
        /// <param name="FileName">string</param>
        /// <returns>bool</returns>
        public static bool FileLocked(string FileName)
        {
            FileStream fs = null;
            if (File.Exists(FileName))
            {
                try
                {
                    fs = File.Open(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None);
                }
                catch (UnauthorizedAccessException)
                {
                    // If write access is denied, for example on a read-only file, the exclusive
                    // open is retried as read-only so this is not taken for a lock. Only a failure
                    // of that second open returns true.
                    try
                    {
                        fs = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.None);
                    }
                    catch (Exception)
                    {
                        return true;
                    }

                }
                catch (Exception)
                {
                    return true;
                }
                finally
                {
                    // The test stream is closed in every outcome, so the check itself releases the
                    // file.
                    if (fs != null)
                        fs.Close();
                }
            }
            return false;
        }

    }
}
