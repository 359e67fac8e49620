using System;

namespace PLayer
{
    public static class MachineName
    {
        /// <summary>
        /// The machine's name with its system's name and version.
        /// </summary>
        public static string GetWindowsVersion()
        {
            return Environment.MachineName + " (" + Environment.OSVersion.VersionString + ")";
        }
    }
}
