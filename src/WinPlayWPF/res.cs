using System.IO;

namespace WinPlayWPF
{
    /// <summary>
    /// The assemblies that App.Main's resolver loads when they are not found beside the program.
    /// LiteDB's is embedded from its package. The media-player interop assemblies and the WPF
    /// toolkit are not used by this build and are not to be had, so their entries hold nothing.
    /// </summary>
    static class res
    {
        internal static byte[] LiteDB { get { return ReadEmbedded("LiteDB.dll"); } }
        internal static byte[] AxInterop_WMPLib { get { return null; } }
        internal static byte[] Interop_WMPLib { get { return null; } }
        internal static byte[] WPFToolkit { get { return null; } }

        private static byte[] ReadEmbedded(string name)
        {
            using (Stream stream = typeof(res).Assembly.GetManifestResourceStream(name))
            using (MemoryStream ms = new MemoryStream())
            {
                stream.CopyTo(ms);
                return ms.ToArray();
            }
        }
    }
}
