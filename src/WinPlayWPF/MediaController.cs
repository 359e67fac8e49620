/*
 * Serves protected media held in a container laid out as a 1024-byte header, then the content,
 * then an optional page table and page images; the 100 KiB right after the header are masked by
 * XOR with a key derived from the header. ReadMetadata parses the header and unmasks that prefix
 * into _decryptedBytes, which each serving path lays over the raw bytes it reads inside that
 * range. Local files are served by the HttpListener with byte-range support, while remote files go
 * through the TCP listener, which forwards each player request upstream with offsets shifted by
 * 1024 and rewrites the response headers. A SetFile call pauses both servers, loads the metadata,
 * issues the xy query token that requests must carry and unpauses one server, and MCEvent reports
 * progress and fatal conditions.
 */
using System;
using System.IO;
using System.Net;
using System.Linq;
using System.Text;
using System.Threading;
using System.Security.Cryptography;
using System.Net.Sockets;
using System.Collections.Generic;

namespace WinPlayWPF {
    /// <summary>
    /// Besides running the two local servers, the class exposes the current local file as a
    /// read-only, seekable Stream whose positions start after the 1024-byte header and whose reads
    /// come back with the masked prefix already unmasked.
    /// </summary>
    public class MediaController : Stream, IDisposable {

        /// <summary>
        /// Serves local files; its prefix is only registered and started when the constructor gets
        /// a non-null url, and Dispose stops it so the blocking GetContext in Run throws and that
        /// loop ends.
        /// </summary>
        private readonly HttpListener _listener = new HttpListener();
        /// <summary>
        /// Upper bound on the bytes taken from a player's request in the single read the TCP proxy
        /// does, so a request header longer than this is cut short.
        /// </summary>
        private const int HEADERSIZE = 2048;
        /// <summary>
        /// Handshake between the accept loop in Run and its accept callback: the loop resets it,
        /// posts one BeginAcceptTcpClient and waits, and the callback sets it once the client is
        /// handed off or closed, so only one accept is pending at a time.
        /// </summary>
        private ManualResetEvent mClientConnected = new ManualResetEvent(false);
        internal CVideoData VideoData = new CVideoData();
        /// <summary>
        /// Session cookie value; -1 means none has been issued yet, and after the first
        /// non-Windows-Media request it holds the value that later requests must return in cookie
        /// x.
        /// </summary>
        private int iCookie = -1;
        /// <summary>
        /// Token that incoming requests must carry as the xy query value; -1 until
        /// getCurrentQueryString has run, and replaced on every SetFile.
        /// </summary>
        private int mQueryString = -1;
        /// <summary>
        /// Accepts the player's raw TCP connections for remote files; it is bound to the first
        /// address that localhost resolves to.
        /// </summary>
        internal TcpListenerEx mTCPListener;
        /// <summary>
        /// Set by Dispose before the TCP listener is stopped, so the accept callback fired by Stop
        /// returns at once instead of calling EndAcceptTcpClient on a stopped listener, and the
        /// accept loop exits.
        /// </summary>
        private bool killTCPListener = false;
        /// <summary>
        /// Latest upstream connection opened by the proxy, kept only so Dispose can close it; each
        /// new proxied request overwrites it.
        /// </summary>
        internal TcpClient mConnToCloud = null;
        /// <summary>
        /// Remote file being proxied; null while a local file is loaded. Both getOnwardHeader and
        /// getPageFromCloud read it.
        /// </summary>
        private Uri mCloudUri;
        /// <summary>
        /// While true, accepted TCP clients are closed at once; cleared only after a successful
        /// SetFile(Uri), and set again by a failed upstream connect or a token or user-agent
        /// mismatch.
        /// </summary>
        private bool mPauseTCPServer = false;
        /// <summary>
        /// While true, HTTP requests are aborted without a reply; only SetFile(string) clears it.
        /// </summary>
        private bool mPauseHttpServer = false;

        /// <summary>
        /// Handlers run on whatever thread raises the event, which for remote loads, proxying and
        /// remote page fetches is a thread-pool thread.
        /// </summary>
        internal event System.Action<MCEventTypes, object> MCEvent;

        /// <summary>
        /// Kinds of MCEvent; GET_PDF_PAGE_ENDS carries the page bytes (null when a remote fetch
        /// fails) as its info, and the others pass null. PW_1 is raised before a remote page table
        /// is fetched and PW_2 after it loaded.
        /// </summary>
        internal enum MCEventTypes {
            OPEN_URI_STARTED,
            OPEN_URI_ENDED_SUCCESS,
            OPEN_URI_ENDED_FAIL,
            FATAL_ERROR_LINK_BROKEN,
            FATAL_ERROR_MUST_QUIT,
            GET_PDF_PAGE_STARTS,
            GET_PDF_PAGE_ENDS,
            PW_1, PW_2,
        }
        private FileStream _fs;
        internal string _url;
        internal string _urlTCPServer;
        /// <summary>
        /// Largest chunk, 32 MiB, read from disk and written to an HTTP response at one time.
        /// </summary>
        private const int _BUFFLEN = 1024 * 1024 * 32;
        /// <summary>
        /// User-Agent recorded from the first proxied request after SetFile(Uri) cleared it; every
        /// later proxied request must contain it.
        /// </summary>
        private string mPlayerUserAgent;
        /// <summary>
        /// Unmasked copy of the first 100 KiB of content; index k holds the byte at file offset
        /// 1024 + k. It is allocated once and overwritten by each ReadMetadata call.
        /// </summary>
        private byte[] _decryptedBytes;
        /// <summary>
        /// Cached User-Agent this code sends upstream, built on first use by getUserAgent.
        /// </summary>
        private string mStrUserAgent;
        /// <summary>
        /// Both servers are started here but left paused, so nothing is served until SetFile
        /// succeeds; with a null url the HttpListener is never started, and Run's HTTP loop then
        /// ends at once because IsListening is false.
        /// </summary>
        public MediaController( string url, int tcpPort ) {
            if (null != url) {
                _url = url;
                _listener.Prefixes.Add(url);
                _listener.IgnoreWriteExceptions = true;
                _listener.Start();
            }

            // The listener binds to the first address from DNS for localhost, which may be IPv6 or
            // IPv4, while the advertised URL below names localhost.
            mTCPListener = new TcpListenerEx(Dns.GetHostEntry("localhost").AddressList[0], tcpPort);
            _urlTCPServer = string.Format("http://localhost:{0}", tcpPort);
            mTCPListener.Start();
            mPauseTCPServer = true;
            mPauseHttpServer = true;
        }

        /// <summary>
        /// Paused HTTP requests are aborted and accepted TCP clients are closed, so the player gets
        /// no data until the next SetFile.
        /// </summary>
        public void pauseServerAndCloseOpenedFileStream() {
            mPauseTCPServer = true;
            mPauseHttpServer = true;
            SafeCloseFileStream();
        }
        /// <summary>
        /// The null check lets the event be raised before any handler is attached.
        /// </summary>
        private void raiseMCEvent(MCEventTypes ev, object info) {
            if (null!=MCEvent) {
                MCEvent(ev, info);
            }
        }

        /// <summary>
        /// Opening a remote file runs on a thread pool thread and reports through OPEN_URI_STARTED
        /// and then OPEN_URI_ENDED_SUCCESS or OPEN_URI_ENDED_FAIL. A failure in the page table part
        /// does not fail the open; it only drops the page list.
        /// </summary>
        internal void SetFile(Uri uriFile) {
            mPauseTCPServer = true;
            mPauseHttpServer = true;
            SafeCloseFileStream();            
            mCloudUri = uriFile;
            raiseMCEvent(MCEventTypes.OPEN_URI_STARTED, null);
            // Every network step below is guarded by isSuccess, so the first failure skips the
            // rest and ends in OPEN_URI_ENDED_FAIL.
            ThreadPool.QueueUserWorkItem((y) => {
                bool isSuccess = true;

                // 103424 bytes is the 1024-byte header plus the 100 KiB masked prefix that
                // ReadMetadata unmasks.
                byte[] buff = new byte[103424];

                HttpWebRequest request = WebRequest.Create(uriFile) as HttpWebRequest;
                request.Proxy = null;
                request.UserAgent = getUserAgent();

                // Requests exactly the header and masked prefix, offsets 0 to 103423 inclusive.
                request.AddRange(0, buff.Length-1);
                WebResponse response = null;
                try {
                    response = request.GetResponse();
                }
                catch {
                    isSuccess = false;
                }

                if (isSuccess) {
                    using (response)
                    using (Stream stream = response.GetResponseStream()) {
                        // A MemoryStream over a fixed array cannot grow, so a response longer than
                        // buff makes Write throw, which the catch turns into failure; a shorter
                        // response is caught by the position check below.
                        using (MemoryStream ms = new MemoryStream(buff)) {
                            byte[] buffer = new byte[1024];
                            int bytesRead = 0;
                            try {
                                while ((bytesRead = stream.Read(buffer, 0, buffer.Length)) > 0) {
                                    ms.Write(buffer, 0, bytesRead);
                                }
                            }
                            catch {
                                isSuccess = false;
                            }
                            if (isSuccess) {
                                if (ms.Position != buff.Length) {
                                    isSuccess = false;
                                }
                                if (isSuccess) {
                                    // Fills VideoData and _decryptedBytes; this runs before
                                    // PDFPages is tested, because byte 1009 of the header decides
                                    // whether PDFPages is created.
                                    ReadMetadata(ms);
                                }                                
                            }
                        }
                    }
                    if (isSuccess) {
                        // Pages exist only when ReadMetadata found the page flag. Their table sits
                        // right after the content: an 8-byte big-endian page count at file offset
                        // 1024 + VideoLength, then one 8-byte size per page, then the pages.
                        if (null != VideoData.PDFPages) {
                            raiseMCEvent(MCEventTypes.PW_1, null);
                            int iPDFPages = 0;
                            byte[] count;
                            request = WebRequest.Create(uriFile) as HttpWebRequest;
                            request.Proxy = null;
                            request.UserAgent = getUserAgent();
                            // Inclusive range of the 8 count bytes. Converting a count above
                            // int.MaxValue throws, and the catch turns that into failure.
                            request.AddRange(VideoData.VideoLength+ 1024, 1024+VideoData.VideoLength+7);
                            response = null;
                            try {
                                response = request.GetResponse();
                            }
                            catch {
                                isSuccess = false;
                            }
                            if (isSuccess) {
                                using (response)
                                using (Stream stream = response.GetResponseStream()) {
                                    count = new byte[8];
                                    try {
                                        if (stream.Read(count, 0, count.Length) == 8) {
                                            if (BitConverter.IsLittleEndian) {
                                                Array.Reverse(count);
                                            }
                                            iPDFPages = Convert.ToInt32(BitConverter.ToUInt64(count, 0));
                                        }
                                        else {
                                            isSuccess = false;
                                        }
                                    }
                                    catch {
                                        isSuccess = false;
                                    }
                                }
                                if (isSuccess) {
                                    request = WebRequest.Create(uriFile) as HttpWebRequest;
                                    request.Proxy = null;
                                    request.UserAgent = getUserAgent();
                                    // For more pages than MainWindow.PDF_MAX_VERTICALLAYOUTPAGES
                                    // only the size table (8 bytes per page) is fetched and pages
                                    // are loaded later one at a time; otherwise the open-ended
                                    // range also returns every page, all read up front below.
                                    if (iPDFPages > MainWindow.PDF_MAX_VERTICALLAYOUTPAGES) {
                                        request.AddRange((1024 + VideoData.VideoLength) + 8, 1024 + VideoData.VideoLength + 7 + 8 * iPDFPages);
                                    }
                                    else {
                                        request.AddRange((1024 + VideoData.VideoLength) + 8);
                                    }
                                    response = null;
                                    try {
                                        response = request.GetResponse();
                                    }
                                    catch {
                                        isSuccess = false;
                                    }
                                }
                                MemoryStream ms = null;
                                if (isSuccess) {
                                    // Placeholder at index 0, so PDFPages[i + 1] is the size of
                                    // page i and summing PDFPages[0..i] gives page i's offset from
                                    // the start of the page data.
                                    VideoData.PDFPages.Add(0);
                                    using (response)
                                    using (Stream stream = response.GetResponseStream()) {
                                        ms = new MemoryStream();
                                        byte[] buffer = new byte[1024];
                                        int bytesRead = 0;
                                        try {
                                            while ((bytesRead = stream.Read(buffer, 0, buffer.Length)) > 0) {
                                                ms.Write(buffer, 0, bytesRead);
                                            }
                                        }
                                        catch {
                                            isSuccess = false;
                                        }
                                    }
                                }
                                using (ms) {
                                    if (isSuccess) {
                                        ms.Seek(0, SeekOrigin.Begin);
                                        byte[] count1 = new byte[8];
                                        // Fills PDFPages with one size per page; a short read or a
                                        // failed conversion ends the loop and marks failure.
                                        for (int i = 0; i < iPDFPages; i++) {
                                            try {
                                                if (ms.Read(count1, 0, count1.Length) == 8) {
                                                    if (BitConverter.IsLittleEndian) {
                                                        Array.Reverse(count1);
                                                    }
                                                    VideoData.PDFPages.Add(Convert.ToInt32(BitConverter.ToUInt64(count1, 0)));
                                                }
                                                else {
                                                    isSuccess = false;
                                                    break;
                                                }
                                            }
                                            catch {
                                                isSuccess = false;
                                                break;
                                            }
                                        }
                                        if (isSuccess) {
                                            // In the small case the page bytes follow the table in
                                            // the same stream, so pages are read in order, each
                                            // sized by its table entry.
                                            if (iPDFPages <= MainWindow.PDF_MAX_VERTICALLAYOUTPAGES) {
                                                for (int i = 0; i < iPDFPages; i++) {
                                                    byte[] buffer = new byte[VideoData.PDFPages[i + 1]];
                                                    try {
                                                        ms.Read(buffer, 0, buffer.Length);
                                                        // The first eight bytes of every page are
                                                        // overwritten with a fixed sequence before storage;
                                                        // GetNextImage and getPageFromCloud do the same to
                                                        // each page they read.
                                                        buffer[0] = 137;
                                                        buffer[1] = 80;
                                                        buffer[2] = 78;
                                                        buffer[3] = 71;
                                                        buffer[4] = 13;
                                                        buffer[5] = 10;
                                                        buffer[6] = 26;
                                                        buffer[7] = 10;
                                                        CPDFPageData.AddPDFPage(new CPDFPageData { Index = i, Page = buffer });
                                                    }
                                                    catch {
                                                        isSuccess = false;
                                                        break;
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }

                            }
                            // Resets success so the open itself still succeeds, and clears the
                            // page list through App.SERVER, which this code expects to be this
                            // same instance.
                            if (!isSuccess) {
                                isSuccess = true;
                                App.SERVER.VideoData.PDFPages = null;
                            }
                            else {
                                raiseMCEvent(MCEventTypes.PW_2, null);
                                // Count - 1 is the page total because of the placeholder; in the
                                // large case the bookmarked page is fetched now. Example: bookmark
                                // 3 gives iPage 2, whose offset is the table end plus PDFPages[0]
                                // + PDFPages[1] + PDFPages[2].
                                if ((App.SERVER.VideoData.PDFPages.Count - 1) > MainWindow.PDF_MAX_VERTICALLAYOUTPAGES) {
                                    int iPage = CWatchData.GetPDFBookmark(App.SERVER.VideoData.VideoGuid) - 1;
                                    // 8 * Count covers the 8-byte count plus one 8-byte entry per
                                    // page, because Count includes the placeholder: with 5 pages,
                                    // 8 * 6 = 48 = 8 + 5 * 8.
                                    long newPos = VideoData.VideoLength + 1024 + 8 * VideoData.PDFPages.Count;
                                    for (int i = 0; i <= iPage; i++) {
                                        newPos += VideoData.PDFPages[i];
                                    }
                                    getPageFromCloud(newPos, iPage);
                                }
                            }
                        }
                    }
                }
                // Only a successful open gets a new xy token, built into TCPServerURL, and
                // unpauses the proxy; clearing mPlayerUserAgent lets the next proxied request set
                // the user agent that later ones must match.
                if (isSuccess) {
                    VideoData.TCPServerURL = _urlTCPServer + getCurrentQueryString();
                    mPauseTCPServer = false;
                    mPlayerUserAgent = string.Empty;
                }
                raiseMCEvent(isSuccess ? MCEventTypes.OPEN_URI_ENDED_SUCCESS : MCEventTypes.OPEN_URI_ENDED_FAIL, null);
            });
        }
        /// <summary>
        /// Stores the new token in mQueryString as a side effect, so each call invalidates URLs
        /// handed out before it, and requests carrying an old token are refused.
        /// </summary>
        private string getCurrentQueryString() {
            return "?xy=" + (mQueryString = App.rand.Next(1000, 25000));
        }
        /// <summary>
        /// Opens a local file synchronously on the caller's thread. It closes any previous file
        /// first, then reads the header and masked prefix, reads the page table and unpauses only
        /// the HTTP server; exceptions from opening or reading the file reach the caller.
        /// </summary>
        public void SetFile(string strFile) {
            mPauseTCPServer = true;
            mCloudUri = null;
            VideoData.ServerURL = _url + getCurrentQueryString();
            SafeCloseFileStream();
            _fs = new FileStream(strFile, FileMode.Open, FileAccess.Read);

            using (MemoryStream ms = new MemoryStream()) {
                // The whole 103424-byte buffer is written to the MemoryStream whatever Read
                // returned, so for a shorter file the missing tail stays zero.
                byte[] buffer = new byte[103424];
                _fs.Read(buffer, 0, buffer.Length);

                ms.Write(buffer, 0, buffer.Length);

                ReadMetadata(ms);
            }

            // Leaves _fs positioned just after the page size table.
            ReadPDFPages();
            mPauseHttpServer = false;

        }


        /// <summary>
        /// Returns a page through GET_PDF_PAGE_ENDS rather than a return value: from CPDFPageData
        /// when already stored, read synchronously from the local file, or fetched from mCloudUri
        /// on a pool thread. iIndex is zero-based and its size lives at PDFPages[iIndex + 1].
        /// </summary>
        public void GetNextImage(int iIndex) {
            this.raiseMCEvent(MCEventTypes.GET_PDF_PAGE_STARTS, null);
            CPDFPageData data = CPDFPageData.findPageByIndex(iIndex);
            if (null !=data) {
                this.raiseMCEvent(MCEventTypes.GET_PDF_PAGE_ENDS, data.Page);
                return;
            }
            // Same offset rule as in SetFile(Uri): skip the header, the content and the table,
            // then add sizes of earlier pages. Example with sizes [0, 500, 700] and iIndex 1: base
            // + 0 + 500.
            long newPos = VideoData.VideoLength + 1024 + 8 * VideoData.PDFPages.Count;
            for (int i = 0; i <= iIndex; i++) {
                newPos += VideoData.PDFPages[i];
            }
            if (null!=_fs) {
                byte[] buffer = new byte[VideoData.PDFPages[iIndex + 1]];
                // _fs.Position is saved and restored because the Stream members read _fs
                // sequentially and would otherwise resume from the page data.
                long lPos = _fs.Position;
                _fs.Position = newPos;
                _fs.Read(buffer, 0, buffer.Length);
                _fs.Position = lPos;
                buffer[0] = 137;
                buffer[1] = 80;
                buffer[2] = 78;
                buffer[3] = 71;
                buffer[4] = 13;
                buffer[5] = 10;
                buffer[6] = 26;
                buffer[7] = 10;
                CPDFPageData.AddPDFPage(new CPDFPageData { Index = iIndex, Page = buffer });
                raiseMCEvent(MCEventTypes.GET_PDF_PAGE_ENDS, buffer);
                return;
            }
            // The remote fetch runs off the caller's thread; on failure GET_PDF_PAGE_ENDS is still
            // raised, with null.
            ThreadPool.QueueUserWorkItem((m) => {
                this.raiseMCEvent(MCEventTypes.GET_PDF_PAGE_ENDS, getPageFromCloud(newPos,iIndex));
            });
        }

        /// <summary>
        /// Fetches one page by byte range from mCloudUri and returns null when the index has no
        /// size entry, the request fails or the body length differs from the table size.
        /// </summary>
        private byte[] getPageFromCloud(long newPos, int iIndex) {
            byte[] buffer = null;

            // Indexing PDFPages past its end throws, and the catch returns null for a page number
            // outside the table.
            try {
                buffer = new byte[VideoData.PDFPages[iIndex + 1]];
            }
            catch {
                return null;
            }

            HttpWebRequest request = WebRequest.Create(mCloudUri) as HttpWebRequest;
            request.Proxy = null;
            request.UserAgent = getUserAgent();
            // The range is inclusive, so it spans exactly buffer.Length bytes; both ends are cast
            // to int before being sent.
            request.AddRange((int)newPos, (int)(newPos + buffer.Length - 1));

            bool isSuccess = true;
            WebResponse response = null;
            try {
                response = request.GetResponse();
            }
            catch {
                isSuccess = false;
            }

            if (isSuccess) {
                using (response)
                using (Stream stream = response.GetResponseStream()) {
                    // Writing into a MemoryStream over the page buffer fills it in place; more
                    // bytes than the table size throw and are caught, fewer fail the Position
                    // check.
                    using (MemoryStream ms = new MemoryStream(buffer)) {
                        byte[] buff = new byte[1024];
                        int bytesRead = 0;
                        try {
                            while ((bytesRead = stream.Read(buff, 0, buff.Length)) > 0) {
                                ms.Write(buff, 0, bytesRead);
                            }
                        }
                        catch {
                            isSuccess = false;
                        }
                        if (ms.Position != buffer.Length) {
                            isSuccess = false;
                        }
                    }
                }

            }
            if (!isSuccess) {
                return null;
            }
            // Only complete pages reach this point; they get the same fixed first eight bytes as
            // locally read pages, and are stored for findPageByIndex.
            buffer[0] = 137;
            buffer[1] = 80;
            buffer[2] = 78;
            buffer[3] = 71;
            buffer[4] = 13;
            buffer[5] = 10;
            buffer[6] = 26;
            buffer[7] = 10;
            CPDFPageData.AddPDFPage(new CPDFPageData { Index = iIndex, Page = buffer });
            return buffer;
        }
        

        /// <summary>
        /// Parses fixed-offset fields from the 1024-byte header into VideoData, then unmasks the
        /// next 100 KiB into _decryptedBytes. The stream must hold at least 103424 bytes; bytes not
        /// read are left as they were in the reusable buffers.
        /// </summary>
        private void ReadMetadata(MemoryStream msMetaData) {
            byte[] byTemp = new byte[1024];
            msMetaData.Position = 0;
            msMetaData.Read(byTemp, 0, 1024);
            StringBuilder sb = new StringBuilder();
            // Bytes 6 to 9 must read YUAN for bytes 10 to 15 to be taken as a decimal duration;
            // otherwise, or when they do not parse, the duration stays 0.
            for (int i = 0; i < 4; i++) {
                sb.Append(Convert.ToChar(byTemp[6+i]));
            }
            VideoData.VideoDuration = 0;
            if ("YUAN".Equals(sb.ToString())) {
                sb.Length = 0;
                for (int i = 0; i < 6; i++) {
                    sb.Append(Convert.ToChar(byTemp[10 + i]));
                }
                int value = 0;
                if (int.TryParse(sb.ToString(),out value)) {
                    VideoData.VideoDuration = value;
                }
            }
            // Text fields are fixed-width runs of single-byte characters, trimmed of padding:
            // package id at 50, name at 100, guid at 600, customer id at 700, readable name at
            // 750.
            sb.Length = 0;
            for (int i = 0; i < 5; i++) {
                sb.Append(Convert.ToChar(byTemp[50 + i]));
            }
            VideoData.PackageID = sb.ToString().Trim();
            sb.Length = 0;
            for (int i = 0; i < 150; i++) {
                sb.Append(Convert.ToChar(byTemp[100 + i]));
            }
            VideoData.VideoName = sb.ToString().Trim();
            sb.Length = 0;
            for (int i = 0; i < 32; i++) {
                sb.Append(Convert.ToChar(byTemp[600 + i]));
            }
            VideoData.VideoGuid = sb.ToString().Trim();
            sb.Length = 0;
            for (int i = 0; i < 10; i++) {
                sb.Append(Convert.ToChar(byTemp[700 + i]));
            }
            VideoData.CustomerID = sb.ToString().Trim();
            sb.Length = 0;
            for (int i = 0; i < 150; i++) {
                sb.Append(Convert.ToChar(byTemp[750 + i]));
            }
            VideoData.ReadableVideoName = sb.ToString().Trim();
            // The Y flag at byte 1009 creates an empty page list that ReadPDFPages or SetFile(Uri)
            // then fills; anything else clears it.
            if ('Y' == Convert.ToChar(byTemp[1009])) {
                VideoData.PDFPages = new List<int>();
            }
            else {
                VideoData.PDFPages = null;
            }
            // Byte 1010 is a letter counted from A and clamped to 1..10 minutes, then turned into
            // seconds. Example: D gives 3 and 180 seconds, A gives 0 raised to 1 and 60, Z gives
            // 25 capped to 10 and 600.
            VideoData.FreeSeconds = Math.Max(1, Convert.ToChar(byTemp[1010]) - 'A');
            VideoData.FreeSeconds = Math.Min(10, VideoData.FreeSeconds) * 60;
            byte[] sizebuff = new byte[8];
            // Bytes 1012 to 1019 hold the content length big-endian, so on a little-endian machine
            // they are reversed before conversion; a value above int.MaxValue makes
            // Convert.ToInt32 throw.
            Array.Copy(byTemp, 1012, sizebuff, 0, 8);
            if (BitConverter.IsLittleEndian) {
                Array.Reverse(sizebuff);
            }
            VideoData.VideoLength = Convert.ToInt32(BitConverter.ToUInt64(sizebuff, 0));
            VideoData.WatchTimeMultiplier = 0;
            // Byte 730 counts as the multiplier only when bytes 725 to 729 spell hoven; otherwise
            // it stays 0.
            if ( ('h' == byTemp[725] && 'o' == byTemp[726] && 'v' == byTemp[727] && 'e' == byTemp[728] && 'n' == byTemp[729] )) {
                VideoData.WatchTimeMultiplier = Convert.ToInt32(byTemp[730]);
            }
            
            // The key is the 32 characters of the uppercase hex MD5 of the package id, each taken
            // as one byte, so files sharing a package id share a key.
            string strMD5 = CalculateMD5Hash(VideoData.PackageID);
            byte[] pw = new byte[32];
            int i_pw = 0;
            for (i_pw = 0; i_pw < 32; i_pw++) {
                pw[i_pw] = Convert.ToByte(strMD5[i_pw]);
            }
            // Allocated on the first call and reused; the MemoryStream below writes from index 0,
            // so each call fully replaces the previous prefix.
            if (null == _decryptedBytes) {
                _decryptedBytes = new byte[100 * 1024];
            }
            using (MemoryStream ms = new MemoryStream(_decryptedBytes)) {
                // Each of the 100 blocks of 1024 bytes is XORed with the 32-byte key repeating
                // from its start; 1024 is a multiple of 32, so the reset per block keeps the key
                // aligned with the file offset.
                for (int iBlk = 0; iBlk < 100; iBlk++) {
                    msMetaData.Read(byTemp, 0, 1024);
                    i_pw = 0;
                    for (int iByte = 0; iByte < 1024; iByte++ ) {
                        if (32 == i_pw) { i_pw = 0; }
                        byTemp[iByte] ^= pw[i_pw];
                        i_pw++;
                    }
                    ms.Write(byTemp, 0, 1024);
                }
            }
        }



        /// <summary>
        /// Reads the page table from the local file, mirroring the remote path: placeholder 0, then
        /// a big-endian count at 1024 + VideoLength, then one big-endian size per page. Nothing
        /// happens when the header has no page flag.
        /// </summary>
        private void ReadPDFPages() {
            if (null != VideoData.PDFPages) {
                byte[] buffer = new byte[8];
                VideoData.PDFPages.Add(0);//index 0 no use!!
                _fs.Seek(1024 + VideoData.VideoLength, SeekOrigin.Begin);//length
                _fs.Read(buffer, 0, 8);
                if (BitConverter.IsLittleEndian) {
                    Array.Reverse(buffer);
                }
                // The same 8-byte buffer is reused, so each value must be reversed again after its
                // own read.
                int iMax = Convert.ToInt32(BitConverter.ToUInt64(buffer, 0));
                for (int i = 0; i < iMax; i++) {
                    _fs.Read(buffer, 0, 8);
                    if (BitConverter.IsLittleEndian) {
                        Array.Reverse(buffer);
                    }
                    VideoData.PDFPages.Add(Convert.ToInt32(BitConverter.ToUInt64(buffer, 0)));
                }
            }
        }

        /// <summary>
        /// Returns 32 uppercase hex characters, two per hash byte; input characters outside ASCII
        /// become question marks under ASCII encoding before hashing.
        /// </summary>
        string CalculateMD5Hash(string input) {
            using (MD5 md5 = MD5.Create()) {
                byte[] inputBytes = System.Text.Encoding.ASCII.GetBytes(input);
                byte[] hash = md5.ComputeHash(inputBytes);
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < hash.Length; i++) {
                    sb.Append(hash[i].ToString("X2"));
                }
                return sb.ToString();
            }

        }

        /// <summary>
        /// Starts two independent pool-thread loops, one taking HTTP requests for local files and
        /// one accepting TCP connections for the remote proxy; each request is then handled on its
        /// own pool thread.
        /// </summary>
        public void Run() {
            ThreadPool.QueueUserWorkItem((q) => {
                while (_listener.IsListening) {
                    HttpListenerContext context = null;
                    try {
                        context = _listener.GetContext();
                    }
                    catch {
                        break;
                    }
                    // Paused requests are aborted without a reply, and the loop keeps listening.
                    if (mPauseHttpServer) { context.Response.Abort(); continue; }
                    Cookie cookie = context.Request.Cookies["x"];
                    try {
                        // A missing xy value converts to 0 and a non-numeric one throws; either,
                        // or a stale token, ends the whole HTTP loop rather than just this
                        // request.
                        if (mQueryString != Convert.ToInt32(context.Request.QueryString["xy"])) {
                            break;
                        }
                    }
                    catch {
                        break;
                    }
                    // Windows-Media requests skip the cookie check below and later get an empty
                    // 200 reply.
                    bool isWindowsMediaRequest = context.Request.UserAgent.ToUpper().StartsWith("WINDOWS-MEDIA");
                    // The first non-Windows-Media request without cookie x is given a new cookie;
                    // any later request without it, or with a different value, terminates the
                    // process through Environment.Exit.
                    if (null == cookie) {
                        if (!isWindowsMediaRequest) {
                            if (-1 == iCookie) {
                                context.Response.SetCookie(new Cookie("x", Convert.ToString(iCookie = App.rand.Next(1000, 25000))));
                            }
                            else {
                                Environment.Exit(0);
                            }
                        }                        
                    }
                    else {
                        if ((long)Convert.ToUInt32(cookie.Value) != iCookie) {
                            Environment.Exit(0);
                        }
                    }

                    ThreadPool.QueueUserWorkItem((p) => {
                            // A request that arrives after the file was closed, or before one was
                            // opened, is aborted.
                            if (null == _fs) { (p as HttpListenerContext).Response.Abort(); return; }
                            int iVideoLength = VideoData.VideoLength;
                            HttpListenerContext ctext = p as HttpListenerContext;
                            HttpListenerResponse Response = ctext.Response;
                            Response.AddHeader("accept-ranges", "bytes;");
                            Response.StatusCode = 200;
                            Response.AddHeader("Cache-Control", "no-cache, must-revalidate;");
                            HttpListenerRequest Request = ctext.Request;
                            // Response headers set above stay on every branch; the Range header
                            // decides the body below.
                            if (isWindowsMediaRequest) {
                                App.WriteLog("UA-Windows-Media ends");
                                Response.ContentLength64 = 0;
                                Response.StatusCode = 200;
                            }
                            else {
                                // No Range header sends the whole content; one is parsed as
                                // bytes=start-end in content coordinates; more than one gets an
                                // empty 204.
                                IEnumerable<string> Range = ctext.Request.Headers.GetValues("Range");
                                int RangeHeaderCount = Range == null ? 0 : Range.Count();
                                switch (RangeHeaderCount) {
                                    case 0:
                                        {
                                            SendResponse(Response, 0, iVideoLength - 1);
                                            break;
                                        }
                                    case 1:
                                        {
                                            String RangeHeaderValue = Range.FirstOrDefault().Trim();
                                            int indexOfEquals = RangeHeaderValue.IndexOf("=");
                                            int indexOfHyphen = RangeHeaderValue.IndexOf("-");
                                            int iStart = 0, iEnd = iVideoLength - 1;
                                            // The end is read only when text follows the hyphen,
                                            // then capped at the last content byte; text that
                                            // fails to parse leaves iEnd 0, because TryParse
                                            // writes 0 on failure.
                                            if (((indexOfHyphen + 1) < RangeHeaderValue.Length) && int.TryParse(RangeHeaderValue.Substring(indexOfHyphen + 1).TrimStart(), out iEnd)) {
                                                iEnd = Math.Min(iEnd, iVideoLength - 1);
                                            }
                                            // An empty start means a suffix range. Example: length
                                            // 1000 and bytes=-100 give iEnd 100, so iStart = 900
                                            // and iEnd = 999, the last 100 bytes.
                                            string strStart = RangeHeaderValue.Substring(indexOfEquals + 1, indexOfHyphen - indexOfEquals - 1).Trim();
                                            if (string.IsNullOrEmpty(strStart)) {
                                                iStart = (iVideoLength - iEnd);
                                                iEnd = iVideoLength - 1;
                                            }
                                            else {
                                                int.TryParse(strStart, out iStart);
                                            }
                                            // A start beyond the end, such as bytes=2000- on 1000
                                            // bytes, gets an empty 416.
                                            if (iStart <= iEnd) {
                                                SendResponse(Response, iStart, iEnd);
                                            }
                                            else {
                                                App.WriteLog(string.Format("Range not satisfiable. iStart = {0}, iEnd = {1}", iStart, iEnd));
                                                Response.ContentLength64 = 0;
                                                Response.StatusCode = 416;
                                            }
                                            break;
                                        }
                                    default:
                                        {
                                            App.WriteLog("RangeHeaderCount > 1");
                                            Response.ContentLength64 = 0;
                                            Response.StatusCode = 204;
                                            break;
                                        }
                                }
                            }
                            try {
                                Response.Close();
                            }
                            catch {

                            }
                        }, context);
                }
            });

            // Accept loop for the proxy; it ends when Dispose sets killTCPListener or the listener
            // stops being active.
            ThreadPool.QueueUserWorkItem((yt) => {
                AsyncCallback processData = null;

                while (!killTCPListener && mTCPListener.Active) {
                    mClientConnected.Reset();
                    if (null == processData) {
                        // Built once and reused for every accept, since it only depends on
                        // instance fields.
                        processData = new AsyncCallback((IAsyncResult asyncState) => {
                            if (killTCPListener) { return; }
                            TcpClient client = mTCPListener.EndAcceptTcpClient(asyncState);
                            // A paused server closes the connection; otherwise the proxying moves
                            // to its own pool thread so the next accept is not held up.
                            if (!mPauseTCPServer) {
                                ThreadPool.QueueUserWorkItem((p) => {
                                    TcpClient connToCloud;
                                    byte[] byContent = new byte[103 * 1024];
                                    try {
                                        // Connects to the remote host on port 80 whatever port or
                                        // scheme mCloudUri names; failure pauses the proxy and
                                        // raises FATAL_ERROR_LINK_BROKEN.
                                        mConnToCloud = connToCloud = new TcpClient(mCloudUri.Host, 80);
                                    }
                                    catch {
                                        client.Close();
                                        mPauseTCPServer = true;
                                        raiseMCEvent(MCEventTypes.FATAL_ERROR_LINK_BROKEN, null);
                                        return;
                                    }
                                    using (TcpClient client1 = connToCloud) {
                                        using (Stream ns = client.GetStream())
                                        using (Stream ns1 = client1.GetStream())
                                        using (Stream ns2 = client1.GetStream()) {
                                            byte[] buff = new byte[HEADERSIZE];
                                            // The player's request is taken from a single read of
                                            // at most HEADERSIZE bytes and then rewritten for the
                                            // remote host.
                                            int i = ns.Read(buff, 0, buff.Length);
                                            if (i > 0) {
                                                int iFrom, iTo;
                                                byte[] onwardHeader = getOnwardHeader(buff, i, out iFrom, out iTo);
                                                ns1.Write(onwardHeader, 0, onwardHeader.Length);
                                                int iRead, iBytesToRead = byContent.Length, iTotalRead = 0;
                                                try {
                                                    // Fills byContent until it is full or the upstream
                                                    // side closes the connection, so the response header
                                                    // and up to about 103 KiB of body arrive together
                                                    // for processInwardHeader.
                                                    while (iBytesToRead > 0 && ((iRead = ns2.Read(byContent, iTotalRead, iBytesToRead)) > 0)) {
                                                        iTotalRead += iRead;
                                                        iBytesToRead -= iRead;
                                                    }
                                                }
                                                catch {
                                                    raiseMCEvent(MCEventTypes.FATAL_ERROR_LINK_BROKEN, null);
                                                    return;
                                                }
                                                // An upstream reply with no bytes sends nothing back
                                                // to the player.
                                                if (iTotalRead > 0) {
                                                    int iDataLength = 0;
                                                    long iContLength = 0;
                                                    // Returns the rewritten header plus the body bytes
                                                    // already received, with the masked prefix replaced,
                                                    // and contLength as the body bytes still to be
                                                    // relayed.
                                                    byte[] buffer = processInwardHeader(byContent, iTotalRead, out iDataLength, out iContLength);
                                                    ns.Write(buffer, 0, iDataLength);
                                                    ns.Flush();
                                                    int iFlush = 0;
                                                    long iTotalWrite = 0;
                                                    // Relays the rest of the body until contLength bytes
                                                    // are written or upstream ends, flushing every tenth
                                                    // write; a read or write error just stops relaying.
                                                    while (iTotalWrite < iContLength) {
                                                        try {
                                                            if ((iRead = ns2.Read(byContent, 0, byContent.Length)) > 0) {
                                                                ns.Write(byContent, 0, iRead);
                                                                ++iFlush;
                                                                if ((iTotalWrite += iRead) >= iContLength) { break; }
                                                            }
                                                            else {
                                                                break;
                                                            }
                                                            if (0 == iFlush % 10) {
                                                                try {
                                                                    ns.Flush();
                                                                }
                                                                catch {

                                                                }
                                                            }
                                                        }
                                                        catch {
                                                            break;
                                                        }
                                                    }
                                                    try {
                                                        ns.Flush();
                                                    }
                                                    catch {

                                                    }
                                                }
                                            }
                                        }
                                    }
                                });
                            }
                            else {
                                client.Close();
                            }
                            // Set whether the client was proxied or closed, releasing the loop to
                            // post the next accept.
                            mClientConnected.Set();
                        });
                    }
                    mTCPListener.BeginAcceptTcpClient(processData, null);
                    mClientConnected.WaitOne();
                }
            });
        }
        

        /// <summary>
        /// Rewrites the remote response header for the player, mapping file offsets back to content
        /// offsets, and lays the unmasked prefix over body bytes that fall inside it. A status
        /// other than 200, 206 or 416 is passed through unchanged.
        /// </summary>
        private byte[] processInwardHeader(byte[] byData, int length, out int dataLength, out long contLength) {
            StringBuilder sb = new StringBuilder();
            StringBuilder sbTemp = new StringBuilder();
            // Defaults to the first content byte, so a reply without Content-Range is treated as
            // starting at content offset 0 and gets the full unmasked prefix.
            long iStart = 1024;
            contLength = 0;
            bool isRangeNotSatisfiable = false;
            string strHTTP = "";
            int lastPos = 0;
            // Lines end at each LF; lastPos is left on the LF of the blank line, so the body
            // starts at lastPos + 1.
            for (lastPos = 0; lastPos < length; lastPos++) {
                sbTemp.Append(Convert.ToChar(byData[lastPos]));
                if (10 == byData[lastPos]) {
                    string temp = sbTemp.ToString();
                    sbTemp.Length = 0;
                    string x = temp.ToUpper();
                    if (!isRangeNotSatisfiable) {
                        // The status line becomes a placeholder that is replaced after the loop by
                        // strHTTP, which is the uppercased original unless the Content-Range
                        // handling switches it to 200 OK.
                        if (x.StartsWith("HTTP/")) {
                            if (!x.Contains(" 200 ") && !x.Contains(" 206 ")) {
                                if (x.Contains(" 416 ")) {
                                    isRangeNotSatisfiable = true;
                                }
                                else {
                                    dataLength = length;
                                    return byData;
                                }
                            }
                            strHTTP = x.TrimEnd();
                            sb.AppendFormat("#-QUATATEC-HEADER-#{0}", Environment.NewLine);
                            continue;
                        }
                        else if (x.StartsWith("CACHE-CONTROL:")) {
                            sb.AppendFormat("Cache-Control: no-cache, must-revalidate;{0}", Environment.NewLine);
                            continue;
                        }
                        else if (x.StartsWith("CONTENT-TYPE:")) {
                            sb.AppendFormat("Content-type: video/mp4{0}", Environment.NewLine);
                            continue;
                        }
                        else if (x.StartsWith("CONTENT-LENGTH:")) {
                            continue;
                        }
                        else if (x.StartsWith("CONTENT-RANGE: ")) {
                            StringBuilder digit = new StringBuilder();
                            foreach (char cx in temp) {
                                if (Char.IsDigit(cx)) {
                                    digit.Append(cx);
                                }
                                else if ( ('-' == cx) || ('/' == cx)) {
                                    digit.Append(' ');
                                }
                            }
                            string[] ranges = digit.ToString().Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                            if (2 == ranges.Length) {
                                ranges = new string[3] { ranges[0], ranges[1], "0" };
                            }
                            string content_range = null;
                            long new_iContLength = 0;
                            switch (ranges.Length) {
                                // Converts from file to content coordinates. Example: bytes
                                // 2048-4095/11024 gives total 10000, start 1024 and end min(3071,
                                // 1024 + 9999) = 3071, so the player sees bytes 1024-3071/10000
                                // with length 2048.
                                case 3: {
                                        long iVideoLength = VideoData.VideoLength, iBufferLength = 0;
                                        if (!long.TryParse(ranges[2], out iVideoLength)) {
                                            App.WriteLog("switch (ranges.Length) case 3 FATAL ERROR - video length missing");
                                            iVideoLength = VideoData.VideoLength;
                                        }
                                        else {
                                            iVideoLength -= 1024;
                                        }
                                        if (!long.TryParse(ranges[1], out iBufferLength)) {
                                            App.WriteLog("switch (ranges.Length) case 3 range[1] fatal error");
                                            iBufferLength = 1024 + iVideoLength - 1;
                                        }
                                        if (!long.TryParse(ranges[0], out iStart)) {
                                            App.WriteLog("switch (ranges.Length) case 3 range[0] fatal error");
                                            iStart = 1024;
                                        }
                                        long start_x = iStart - 1024, end_x = Math.Min(iBufferLength - 1024, (iStart - 1024 + iVideoLength - 1));
                                        content_range = string.Format("Content-Range: bytes {0}-{1}/{2}{3}", start_x, end_x, 0 == iVideoLength ? "*" : iVideoLength.ToString(), Environment.NewLine);
                                        new_iContLength = end_x - start_x + 1;
                                        break;
                                    }
                                default: {
                                        App.WriteLog("switch (ranges.Length) default fatal error");
                                        new_iContLength = VideoData.VideoLength;
                                        break;
                                    }
                            }
                            // A range starting at the first content byte, or one that could not be
                            // parsed, is answered as 200 OK with the full content length and no
                            // Content-Range.
                            if (null != content_range && 1024 != iStart) {
                                sb.Append(content_range);
                            }
                            else {
                                strHTTP = "HTTP/1.1 200 OK";
                                new_iContLength = VideoData.VideoLength;
                            }
                            sb.AppendFormat("CONTENT-LENGTH: {0}{1}", new_iContLength, Environment.NewLine);
                            contLength = new_iContLength;
                            continue;
                        }

                    }
                    else {
                        // For a 416 reply only Content-Range is rewritten, to the content length
                        // with an unknown range.
                        if (x.StartsWith("CONTENT-RANGE: ")) {
                            sb.AppendFormat("Content-Range: bytes */{0}{1}", VideoData.VideoLength, Environment.NewLine);
                            continue;
                        }
                    }
                    // Lines not handled above are copied as they came; the blank line ends the
                    // header.
                    sb.Append(temp);
                    if (temp.StartsWith("\r\n")) {
                        break;
                    }
                }
                
            }
            // Body byte j sits at file offset iStart + j, so it takes _decryptedBytes[iStart -
            // 1024 + j]. Example: iStart 2048 overlays 101376 bytes from index 1024.
            if (!isRangeNotSatisfiable) {
                if (iStart < (1024 * 101)) {
                    int div = (1024 * 101 - (int)iStart);
                    for (int i = 0; i < div; i++) {
                        byData[lastPos + 1 + i] = _decryptedBytes[i + (int)iStart - 1024];
                    }
                }
            }
            // The body bytes that came with the header go out with it; contLength is what is left.
            contLength -= length - lastPos - 1;
            using (MemoryStream ms = new MemoryStream()) {
                // The header is rebuilt as UTF-8 text and the body bytes received with it are
                // appended unchanged.
                sb.Replace("#-QUATATEC-HEADER-#", strHTTP);
                byte[] converted = Encoding.UTF8.GetBytes(sb.ToString());
                ms.Write(converted, 0, converted.Length);
                ms.Write(byData, lastPos + 1, length - lastPos - 1);
                byte[] buffer = ms.ToArray();
                dataLength = buffer.Length;
                return buffer;
            }
        }

        /// <summary>
        /// Builds the request sent upstream: a GET for mCloudUri with its own Host, the player's
        /// range shifted by 1024 into file offsets, this code's User-Agent and Connection close. It
        /// also checks the token and user agent, pausing the proxy and raising
        /// FATAL_ERROR_MUST_QUIT on a mismatch.
        /// </summary>
        private byte[] getOnwardHeader(byte[] byData, int length, out int from, out int to) {
            from = -1;
            to = -1;
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("GET {0} HTTP/1.1{1}", mCloudUri.PathAndQuery, Environment.NewLine);
            sb.AppendFormat("Host: {0}{1}", mCloudUri.Authority, Environment.NewLine);
            StringBuilder sbTemp = new StringBuilder();
            for (int i = 0; i < length; i++) {
                sbTemp.Append(Convert.ToChar(byData[i]));
                if (10 == byData[i]) {
                    string temp = sbTemp.ToString();
                    sbTemp.Length = 0;
                    string x = temp.ToUpper();
                    // bytes=500-999 becomes bytes=1524-2023 and bytes=500- becomes bytes=1524-; a
                    // header giving no numbers or more than two, such as several ranges, is
                    // dropped.
                    if (x.StartsWith("RANGE:")) {
                        StringBuilder digit = new StringBuilder();
                        foreach (char cx in temp) {
                            if (Char.IsDigit(cx)) {
                                digit.Append(cx);
                            }
                            else if ('-' == cx) {
                                digit.Append(' ');
                            }
                        }
                        string[] ranges = digit.ToString().Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                        switch (ranges.Length) {
                            case 1: {
                                    break;
                                }
                            case 2: {
                                    if (!int.TryParse(ranges[1], out to)) {
                                        to = -1;
                                    }
                                    break;
                                }
                            default: {
                                    to = from = -1;
                                    continue;
                                }
                        }
                        if (int.TryParse(ranges[0], out from)) {
                            sb.AppendFormat("Range: bytes={0}-{1}{2}", from + 1024, -1 != to ? (to + 1024).ToString() : string.Empty, Environment.NewLine);
                        }
                        else {
                            from = -1;
                        }
                        continue;
                    }
                    else if (x.StartsWith("HOST") || x.StartsWith("CONNECTION:")) {
                        continue;
                    }
                    else if (x.StartsWith("GET ")) {
                        if (!x.Contains("?XY=" + mQueryString)) {
                            mPauseTCPServer = true;
                            raiseMCEvent(MCEventTypes.FATAL_ERROR_MUST_QUIT, null);
                        }
                    }
                    else if (x.StartsWith("USER-AGENT:")) {
                        if (string.IsNullOrEmpty(mPlayerUserAgent)) {
                            mPlayerUserAgent = x.Substring(11).Trim();
                        }
                        if (!x.Contains(mPlayerUserAgent)) {
                            mPauseTCPServer = true;
                            raiseMCEvent(MCEventTypes.FATAL_ERROR_MUST_QUIT, null);
                        }
                    }
                    else if (temp.StartsWith("\r\n")) {
                        if ((-1 == from) && (-1 == to)) {
                            from = 0;
                            sb.AppendFormat("Range: bytes={0}-{1}", 1024, Environment.NewLine);
                        }
                        sb.AppendFormat("User-Agent: {1}{0}", Environment.NewLine, getUserAgent());
                        // One request goes out on each upstream connection, so the server closes it
                        // after the response and no read waits for bytes that never come.
                        sb.AppendFormat("Connection: close{0}", Environment.NewLine);
                        sb.Append(temp);
                        break;
                    }
                    else {
                        sb.Append(temp);
                    }
                }
            }
            string stb = sb.ToString();
            
            return Encoding.UTF8.GetBytes(stb);
        }

        /// <summary>
        /// Built on first use and cached, so the value stays fixed for the life of this instance.
        /// </summary>
        internal string getUserAgent() {
            if (null==mStrUserAgent) {
                mStrUserAgent = string.Format("{1}/{0} (drm content protection software) ", MainWindow.WINPLAY_VERSION, App.USER_AGENT);
            }
            return mStrUserAgent;
        }

        /// <summary>
        /// Streams a range that reaches the last content byte in chunks of at most 32 MiB from the
        /// player's content offset, shifted by 1024 in the file, with the unmasked prefix laid over
        /// the first chunk when the range starts inside it.
        /// </summary>
        private void SendResponseToEnd(HttpListenerResponse Response, int iStart, int iEnd) {
            long iLength = iEnd - iStart + 1;
            Response.AddHeader("content-range", string.Format("bytes {0}-{1}/{2}", iStart, iEnd, VideoData.VideoLength));
            Response.SendChunked = true;
            Response.ContentLength64 = iLength;
            Response.ContentType = "application/octet-stream";
            Response.StatusCode = 206;
            Response.AddHeader("TransferMode.DLNA.ORG", "Streaming;");
            // Requests are served at the same time, so each one reads through its own file stream
            // into its own buffer.
            using (FileStream fs = new FileStream(_fs.Name, FileMode.Open, FileAccess.Read, FileShare.Read)) {
                // Example: a 50 MiB range from 0 is sent as a 32 MiB chunk with its first 100 KiB
                // unmasked, then an 18 MiB chunk.
                byte[] buff = new byte[(int)Math.Min(_BUFFLEN, iLength)];
                fs.Seek(1024 + iStart, SeekOrigin.Begin);
                int iRead = fs.Read(buff, 0, (int)Math.Min(_BUFFLEN, iLength));
                if (iStart < (1024 * 100)) {
                    Array.Copy(_decryptedBytes, iStart, buff, 0, Math.Min((1024 * 100) - iStart, buff.Length));
                }
                bool isWriteOk = true;
                try {
                    Response.OutputStream.Write(buff, 0, iRead);
                }
                catch (Exception ex) {
                    App.WriteLog(string.Format("OS.Write: {0}", ex.Message));
                    isWriteOk = false;
                }
                // Further chunks go out only while the first write succeeded, bytes remain, the
                // file returned data and the read stayed within the requested end.
                while (isWriteOk && ((iLength -= iRead) > 0) && 
                    ((iRead = fs.Read(buff, 0, (int)Math.Min(_BUFFLEN, iLength))) > 0) &&
                            (fs.Position <= (iEnd + 1024))) {
                    Response.OutputStream.Write(buff, 0, iRead);
                }
            }
            try {
                Response.OutputStream.Flush();
                Response.OutputStream.Dispose();
            }
            catch (Exception exe) {
                App.WriteLog(string.Format("OS.Flush: {0}", exe.Message));

            }
            App.WriteLog("SendResponse Ends\r\n==========");

        }

        /// <summary>
        /// killTCPListener is set before the listener stops, so the callback woken by Stop returns
        /// without touching the stopped listener.
        /// </summary>
        public void Dispose() {
            _listener.Stop();
            _listener.Close();
            killTCPListener = true;
            mTCPListener.Stop();
            if (null != mConnToCloud) { mConnToCloud.Close(); }
            mClientConnected.Close();
            SafeCloseFileStream();
        }

        /// <summary>
        /// Safe to call repeatedly; nulling _fs makes HTTP requests abort and GetNextImage use the
        /// remote path until a new file is set.
        /// </summary>
        private void SafeCloseFileStream() {
            if (null != _fs) {
                _fs.Close();
                _fs.Dispose();
                _fs = null;
            }
        }

        /// <summary>
        /// A range ending before the last byte is answered with one buffer of at most 32 MiB, and
        /// Content-Range reports what was sent. Example: bytes=0-49999999 returns bytes 0-33554431,
        /// leaving the player to request the rest.
        /// </summary>
        private void SendResponse(HttpListenerResponse Response, int iStart, int iEnd) {
            if (iEnd == (VideoData.VideoLength - 1)) {
                SendResponseToEnd(Response, iStart, iEnd);
                return;
            }
            long iLength = iEnd - iStart + 1;
            int buffSize = 0;
            long temp = iStart;
            // Requests are served at the same time, so each one reads through its own file stream
            // into its own buffer.
            FileStream fs = new FileStream(_fs.Name, FileMode.Open, FileAccess.Read, FileShare.Read);
            fs.Seek(1024 + temp, SeekOrigin.Begin);
            buffSize = (int)Math.Min(_BUFFLEN, iLength);
            byte[] buff = new byte[buffSize];
            Response.AddHeader("content-range", string.Format("bytes {0}-{1}/{2}", iStart, iStart + buffSize - 1, VideoData.VideoLength));
            Response.ContentLength64 = buffSize;
            Response.ContentType = "application/octet-stream";
            Response.StatusCode = 206;
            Response.AddHeader("TransferMode.DLNA.ORG", "Streaming;");
            
            using (fs) {
                fs.Read(buff, 0, buffSize);
            }
            // Offsets below 100 KiB take their bytes from _decryptedBytes instead of the masked
            // file bytes.
            if (iStart < (1024 * 100)) {
                Array.Copy(_decryptedBytes, iStart, buff, 0, Math.Min((1024 * 100) - iStart, buffSize));
            }
            App.WriteLog(string.Format("Start = {0}, End = {1}, Total = {2}",iStart, iStart+buffSize-1, buffSize));
            try {
                Response.OutputStream.Write(buff, 0, buffSize);
            }
            catch (Exception ex) {
                App.WriteLog(string.Format("OS.Write: {0}", ex.Message));

            }
            try {
                Response.OutputStream.Flush();
                Response.OutputStream.Dispose();
            }
            catch (Exception exe) {
                App.WriteLog(string.Format("OS.Flush: {0}", exe.Message));

            }
            App.WriteLog("SendResponse Ends\r\n==========");

        }

        /// <summary>
        /// Both delegate to the open file stream, so they need a local file to be loaded.
        /// </summary>
        public override bool CanRead { get { return _fs.CanRead; } }
        public override bool CanSeek { get { return _fs.CanSeek; } }
        public override bool CanWrite { get { return false; } }
        public override void Flush() { throw new NotSupportedException(); }
        /// <summary>
        /// Length is the content length from the header, excluding the header and any page data.
        /// </summary>
        public override long Length { get { return VideoData.VideoLength; } }
        // Positions count from the end of the 1024-byte header.
        public override long Position { get { return _fs.Position - 1024; } set { _fs.Position = value + 1024; } }
        /// <summary>
        /// Reads at the file position, which includes the header, and replaces bytes that fall in
        /// the masked region with their unmasked copies.
        /// </summary>
        public override int Read(byte[] buffer, int offset, int count) {
            long lPos = _fs.Position;
            int iRead = _fs.Read(buffer, offset, count);
            if (lPos < (1024 * 101)) {
                Array.Copy(_decryptedBytes, lPos - 1024, buffer, offset, Math.Min((1024 * 101) - lPos, iRead));
            }
            return iRead;
        }

        /// <summary>
        /// Origin offsets are turned into an absolute content position and written to Position.
        /// Example: Seek(-10, End) with Length 1000 sets Position 990, which is file offset 2014.
        /// </summary>
        public override long Seek(long offset, SeekOrigin origin) {
            return Position = offset + (SeekOrigin.Current == origin ? Position : SeekOrigin.End == origin ? Length : 0);
        }

        public override void SetLength(long value) {
            throw new NotSupportedException();
        }

        public override void Write(byte[] buffer, int offset, int count) {
            throw new NotSupportedException();
        }

    }   // end of class MediaController
}   // end of namespace WinPlayWPF
