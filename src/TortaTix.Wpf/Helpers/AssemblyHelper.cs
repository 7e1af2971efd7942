/*
 * Reads an embedded resource of the executing assembly as a stream.
 */
using System;
using System.Reflection;

namespace TortaTix.Wpf.Helpers
{
    public static class AssemblyHelper
    {
        public static System.IO.Stream GetStreamFromAssembly(String resourceName)
        {
            try
            {
                // Returns null for an unknown resource name, and also after logging when the
                // lookup throws, so callers must check for null.
                return Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName);

            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                return null;
            }
        }
    }
}
