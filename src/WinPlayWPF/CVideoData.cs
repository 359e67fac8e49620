using System.Collections.Generic;

namespace WinPlayWPF
{
    /// <summary>
    /// What MediaController reads from the head of the opened package, and the addresses it
    /// serves the package's video at.
    /// </summary>
    class CVideoData
    {
        public string PackageID { get; set; }
        public string VideoName { get; set; }
        public string ReadableVideoName { get; set; }
        public string VideoGuid { get; set; }
        public string CustomerID { get; set; }
        public int VideoDuration { get; set; }
        public int VideoLength { get; set; }
        public int FreeSeconds { get; set; }
        public int WatchTimeMultiplier { get; set; }
        // null for a package without PDF pages; else index 0 is unused and index i holds the
        // length of page i.
        public List<int> PDFPages { get; set; }
        public string ServerURL { get; set; }
        public string TCPServerURL { get; set; }
    }

    /// <summary>
    /// The PDF pages of the open package met so far, kept in memory.
    /// </summary>
    class CPDFPageData
    {
        public int Index { get; set; }
        public byte[] Page { get; set; }

        private static readonly List<CPDFPageData> pages = new List<CPDFPageData>();
        private static string pagesGuid;

        public static void AddPDFPage(CPDFPageData page)
        {
            lock (pages)
            {
                ForOpenPackage();
                pages.RemoveAll(x => x.Index == page.Index);
                pages.Add(page);
            }
        }

        public static CPDFPageData findPageByIndex(int iIndex)
        {
            lock (pages)
            {
                ForOpenPackage();
                return pages.Find(x => x.Index == iIndex);
            }
        }

        // The pages kept belong to one package; opening another one drops them.
        private static void ForOpenPackage()
        {
            string guid = App.SERVER.VideoData.VideoGuid;
            if (guid != pagesGuid)
            {
                pages.Clear();
                pagesGuid = guid;
            }
        }
    }
}
