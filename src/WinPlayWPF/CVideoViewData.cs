using LiteDB;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;

namespace WinPlayWPF
{
    /// <summary>
    /// The seconds the user has watched of each video, as the subscription service counts them,
    /// and the seconds watched on this PC since it last answered.
    /// </summary>
    public class CVideoViewData
    {
        private const string tblViewData = "tblviewdata";

        internal static readonly string _dbPath = System.IO.Path.Combine(
                                              System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), App.APPDATA_FOLDER_PRODUCERCOMPANY), "dbvvd.dbm");

        [BsonId]
        public string VideoGuid { get; set; }
        public int ViewSeconds { get; set; }
        public int newViewSeconds { get; set; }

        public static bool ImportAllRecords(List<CVideoViewData> allRecords)
        {
            try
            {
                File.Delete(_dbPath);
            }
            catch
            {
                return false;
            }
            if (allRecords == null) return true;
            // The service has counted what was sent to it, so nothing imported is pending.
            allRecords.ForEach(x => x.newViewSeconds = 0);

            using (var db = new LiteDatabase(_dbPath))
            {
                db.GetCollection<CVideoViewData>(tblViewData).Insert(allRecords);
                return true;
            }
        }

        public static string GetJSONForNewRecords()
        {
            using (var db = new LiteDatabase(_dbPath))
            {
                var dirty = db.GetCollection<CVideoViewData>(tblViewData).Find(x => x.newViewSeconds > 0).ToList();
                return new JavaScriptSerializer().Serialize(dirty);
            }
        }

        public static void AddViewSeconds(string videoGuid, int seconds)
        {
            if (seconds <= 0) return;
            using (var db = new LiteDatabase(_dbPath))
            {
                var col = db.GetCollection<CVideoViewData>(tblViewData);
                CVideoViewData rec = col.FindById(videoGuid) ?? new CVideoViewData { VideoGuid = videoGuid };
                rec.ViewSeconds += seconds;
                rec.newViewSeconds += seconds;
                col.Upsert(rec);
            }
        }

        /// <summary>
        /// The login id as it goes into the service's address: letters and digits stay, every
        /// other character becomes an underscore ("a.b@c.d" gives "a_b_c_d").
        /// </summary>
        public static string EMailToUnderscoredSafe(string email)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in email)
            {
                sb.Append(char.IsLetterOrDigit(c) ? c : '_');
            }
            return sb.ToString();
        }
    }
}
