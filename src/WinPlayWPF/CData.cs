/*
 * Keeps per-user watch history in LiteDB files under the local application-data folder. CWatchData
 * holds video and PDF bookmarks plus accumulated video seconds in one collection, separated by a $
 * or @ prefix on the content key, in a file named per package. CAdBannerWatchData counts
 * impressions per banner in a second file. Each method opens its own LiteDatabase and disposes it
 * before returning, so no connection is held between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using LiteDB;
using System.IO;

namespace WinPlayWPF
{
    class CWatchData
    {
        const string tblWatchData = "watchData";

        /// <summary>
        /// Makes Guid the document id, so FindById looks records up by the prefixed content key.
        /// </summary>
        [BsonId]
        public string Guid { get; set; }
        public int bookMark { get; set; }
        public int viewCount { get; set; }

        public int viewSeconds { get; set; }

        /// <summary>
        /// A path prefix, not a complete file name: GetDataBaseFile appends the package ID with no
        /// separator, e.g. ...\db.d plus 123 gives ...\db.d123.
        /// </summary>
        internal static readonly string _dbPath;
        static CWatchData()
        {
            _dbPath = Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), App.APPDATA_FOLDER_PRODUCERCOMPANY), "db.d");
        }

        internal static string GetDataBaseFile()
        {
            return _dbPath + App.SERVER.VideoData.PackageID;
        }

        /// <summary>
        /// Removes only the current package's watch file; the banner impression file is kept.
        /// </summary>
        public static void ClearAllData()
        {
            File.Delete(GetDataBaseFile());
        }
        public static void SaveVideoBookmark(string contentGuid, int bm) { CWatchData.UpdateBookmark("$" + contentGuid, bm); }
        public static void SavePDFBookmark(string contentGuid, int bm) { CWatchData.UpdateBookmark("@" + contentGuid, bm); }

        /// <summary>
        /// Never below 2: a missing record yields 1 from GetBookmark and becomes 2, a stored 0 also
        /// becomes 2, while a stored 30 is returned as 30.
        /// </summary>
        public static int GetVideoBookmark(string contentGuid) { return Math.Max(2, GetBookmark("$" + contentGuid)); }
        public static int GetPDFBookmark(string contentGuid) { return GetBookmark("@" + contentGuid); }

        /// <summary>
        /// Upsert: a missing key is inserted with viewCount 1, then the bookmark is set and the
        /// record updated; existing records keep their viewCount and viewSeconds.
        /// </summary>
        private static void UpdateBookmark(string strGuid, int bm)
        {
            using (var db = new LiteDatabase(GetDataBaseFile()))
            {
                var col = db.GetCollection<CWatchData>(tblWatchData);

                CWatchData rec;
                if ((rec = col.FindById(strGuid)) == null)
                {
                    rec = new CWatchData { Guid = strGuid, bookMark = bm, viewCount = 1 };
                    col.Insert(rec);
                }
                rec.bookMark = bm;
                col.Update(rec);
            }
        }

        private static int GetBookmark(string strGuid)
        {
            using (var db = new LiteDatabase(GetDataBaseFile()))
            {
                var col = db.GetCollection<CWatchData>(tblWatchData);
                CWatchData rec;
                if ((rec = col.FindById(strGuid)) == null) { return 1; }
                return rec.bookMark;
            }
        }

        public static int GetVideoViewSeconds(string strGuid)
        {
            // The $ prefix is added here, so callers pass the bare guid and this reads the same
            // record as the video bookmark.
            strGuid = "$" + strGuid;
            using (var db = new LiteDatabase(GetDataBaseFile()))
            {
                var col = db.GetCollection<CWatchData>(tblWatchData);
                CWatchData rec;
                if ((rec = col.FindById(strGuid)) == null) { return 0; }
                return rec.viewSeconds;
            }
        }

        public static void AddVideoViewSeconds(string strGuid, int seconds)
        {
            strGuid = "$" + strGuid;
            using (var db = new LiteDatabase(GetDataBaseFile()))
            {
                var col = db.GetCollection<CWatchData>(tblWatchData);

                CWatchData rec;
                if ((rec = col.FindById(strGuid)) == null)
                {
                    // A record first created here starts with bookmark 0, which GetVideoBookmark
                    // later reports as 2.
                    rec = new CWatchData { Guid = strGuid, bookMark = 0, viewCount = 0, viewSeconds = 0 };
                    col.Insert(rec);
                }
                rec.viewSeconds += seconds;
                col.Update(rec);
            }
        }
    }

    class CAdBannerWatchData
    {
        const string tblBannerWatchData = "bwdData";

        /// <summary>
        /// false turns off automatic ids, so the caller's bannerID is stored as the document id.
        /// </summary>
        [BsonId(false)]
        public int bannerID { get; set; }
        public int impressions { get; set; }

        internal static readonly string _dbPath;
        static CAdBannerWatchData()
        {
            _dbPath = Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), App.APPDATA_FOLDER_PRODUCERCOMPANY), "bwdb.d");
        }

        public static void incrementImpressions(int banner)
        {
            using (var db = new LiteDatabase(_dbPath))
            {
                var col = db.GetCollection<CAdBannerWatchData>(tblBannerWatchData);
                CAdBannerWatchData rec;

                // The first impression of a banner inserts a count of 1; later ones add 1 to the
                // stored count.
                if ((rec = col.FindById(banner)) == null)
                {
                    rec = new CAdBannerWatchData { bannerID = banner, impressions = 1 };
                    col.Insert(rec);
                }
                else
                {
                    rec.impressions += 1;
                    col.Update(rec);
                }
            }
        }

        public static int getImpressions(List<CAdCampaignImageLinks> activeBanners)
        {
            int retVal = 0;

            using (var db = new LiteDatabase(_dbPath))
            {
                var col = db.GetCollection<CAdBannerWatchData>(tblBannerWatchData);

                // Only stored banners whose ID appears in activeBanners are summed, each once
                // because of the break; e.g. stored 1:3, 2:5, 7:2 with active IDs 1 and 7 gives 5,
                // and an empty list gives 0.
                var all = col.FindAll();
                foreach (var x in all)
                {
                    foreach (var y in activeBanners)
                    {
                        if (y.id == x.bannerID) { retVal += x.impressions; break; }
                    }
                }
            }

            return retVal;
        }
    }
}
