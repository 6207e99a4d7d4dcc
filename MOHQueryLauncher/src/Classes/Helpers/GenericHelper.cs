/*
 * Holds two string helpers: the prefix that QueryHelper puts before the exception messages it
 * returns, and a filter for invalid path characters.
 */
using System.IO;
using System.Linq;

namespace MOHQueryLauncher.Classes.Helpers
{
    public static class GenericHelper
    {
        public static string getStartOfExceptionMessage()
        {
            return "Exception caught: ";
        }

        public static string stripInvalidCharsFromRegistryStr(string path)
        {
            char[] invalidChars = Path.GetInvalidPathChars();
            // Keeps all other characters in their original order, e.g. "C:\Games|" becomes
            // "C:\Games"; a null path throws.
            return new string(path.Where(c => !invalidChars.Contains(c)).ToArray());
        }
    }
}
