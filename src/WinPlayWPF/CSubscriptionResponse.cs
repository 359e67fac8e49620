using LiteDB;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace WinPlayWPF
{
    /// <summary>
    /// A subscription of the logged-in user, as the subscription service answers it, kept on
    /// this PC between starts.
    /// </summary>
    public class CSubscriptionResponse
    {
        private const string tblSubscriptions = "tblsubscriptions";

        internal static readonly string _dbPath = System.IO.Path.Combine(
                                              System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), App.APPDATA_FOLDER_PRODUCERCOMPANY), "dbsubs.dbm");

        [BsonId(true)]
        public int id { get; set; }
        // The package that the subscription opens (CVideoData.PackageID).
        public string PackageID { get; set; }
        // The day from which the service has to be asked again before a package opens.
        public DateTime NextLogon { get; set; }
        // The day the service answered; a later one means the PC's clock was set back.
        public DateTime SyncDate { get; set; }

        public static List<CSubscriptionResponse> GetAllSubscriptions()
        {
            using (var db = new LiteDatabase(_dbPath))
            {
                return db.GetCollection<CSubscriptionResponse>(tblSubscriptions).FindAll().ToList();
            }
        }

        public static void UpdateLicenses(List<CSubscriptionResponse> allSubscriptions)
        {
            // The stored subscriptions are replaced by the ones the service answered.
            File.Delete(_dbPath);
            using (var db = new LiteDatabase(_dbPath))
            {
                db.GetCollection<CSubscriptionResponse>(tblSubscriptions).Insert(allSubscriptions);
            }
        }
    }
}
