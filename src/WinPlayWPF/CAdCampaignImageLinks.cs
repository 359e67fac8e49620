/*
 * Keeps a local LiteDB store of ad banners. ImportAllRecords replaces the store with a fresh list.
 * downloadAdBanners fetches each banner image into a .dat file beside App.LICENPATH. getNextAd
 * picks the least-shown banner whose file exists and loads it, and registerAdClick counts clicks.
 * Local views and clicks build up in newImpressions and newClicks until GetJSONForNewRecords
 * encodes them, and the next import deletes the database and zeroes them. Each method opens and
 * disposes its own LiteDatabase on _dbPath, so calls share no connection.
 */
using LiteDB;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Media.Imaging;
using System.IO;
using System.Threading;
using System.Net;
using System.Windows.Media;

namespace WinPlayWPF
{
    public class CAdCampaignImageLinks
    {
        /// <summary>
        /// Every query here uses this collection name; renaming it would leave rows already stored
        /// under the old name unread.
        /// </summary>
        private const string tblAdData = "tbladdata";

        /// <summary>
        /// The database file is dbtxa.dbm in the company folder under the user's local application
        /// data; ImportAllRecords deletes this file outright.
        /// </summary>
        internal static readonly string _dbPath= System.IO.Path.Combine(
                                              System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), App.APPDATA_FOLDER_PRODUCERCOMPANY), "dbtxa.dbm");

        [BsonId(true)]
        public int id { get; set; }
        public int AdCampaignIDFK { get; set; }
        public string ImageSrc { get; set; }
        public string ImageHref { get; set; }
        public string Text { get; set; }
        /// <summary>
        /// Clicks and Impressions hold the totals as imported; nothing in this class changes them.
        /// </summary>
        public int Clicks { get; set; }
        public int Impressions { get; set; }
       
       /// <summary>
       /// These count activity since the last import; a row with either above zero is dirty and
       /// goes into GetJSONForNewRecords.
       /// </summary>
       public int newClicks { get; set; }
       public int newImpressions { get; set; }

        /// <summary>
        /// Returns false without importing if the old file can't be deleted. The counters are
        /// zeroed so imported rows start clean, and the whole list goes into the new database in
        /// one Insert.
        /// </summary>
        public static bool ImportAllRecords(List<CAdCampaignImageLinks> allRecords)
        {
            try
            {
                File.Delete(_dbPath);
            }
            catch
            {
                return false;
            }
            allRecords.ForEach(x =>
            {
                x.newClicks = 0;
                x.newImpressions = 0;
            });

            using (var db = new LiteDatabase(_dbPath))
            {
                var cardsDB = db.GetCollection<CAdCampaignImageLinks>(tblAdData);

                cardsDB.Insert(allRecords);
                return true;
            }
        }

        /// <summary>
        /// Both counters only ever rise from zero in this class, so a positive sum means at least
        /// one local view or click.
        /// </summary>
        private static List<CAdCampaignImageLinks> GetDirtyRecords()
        {
            using (var db = new LiteDatabase(_dbPath))
            {
                var cardsDB = db.GetCollection<CAdCampaignImageLinks>(tblAdData);

                return cardsDB.Find(x => (x.newImpressions+x.newClicks)>0).ToList();
            }
        }

        /// <summary>
        /// Packs each dirty row as id, 'a', clicks, 'b', impressions, 'c', with nothing between
        /// rows: id 7 with 2 clicks and 5 views plus id 9 with 0 and 1 gives "7a2b5c9a0b1c". With
        /// no dirty rows the result is an empty string.
        /// </summary>
        public static string GetJSONForNewRecords()
        {
            StringBuilder sbReturn = new StringBuilder();
            var allDirty = GetDirtyRecords();

            foreach(var row in allDirty)
            {
                sbReturn.AppendFormat("{0}a{1}b{2}c", row.id, row.newClicks, row.newImpressions);
            }

            return sbReturn.ToString();
        }

        /// <summary>
        /// Returns null when the campaign total from CAdBannerWatchData.getImpressions exceeds
        /// adMaxImpressions, or when no banner file exists and loads.
        /// </summary>
        public static BitmapImage getNextAd(int adCampaignID, int adMaxImpressions, out string href, out int adBannerID)
        {
            href = null;
            adBannerID = 0;
            
            using (var db = new LiteDatabase(_dbPath))
            {
                var ads = db.GetCollection<CAdCampaignImageLinks>(tblAdData);
                // Least-shown banners come first, counting the views since the last import, ties
                // broken by fewer clicks, so the loop below rotates impressions evenly across the
                // campaign.
                var adGrouped = ads.Find(y => y.AdCampaignIDFK == adCampaignID).OrderBy(x => x.Impressions + x.newImpressions).ThenBy(x => x.Clicks).ToList();
                int totalImpressions = CAdBannerWatchData.getImpressions(adGrouped);
                if (totalImpressions > adMaxImpressions)
                    return null;

                for (int i = 0; i < adGrouped.Count; i++)
                {
                    var ad = adGrouped[i];
                    // Banners not yet downloaded are skipped, so an ad can appear only after
                    // downloadAdBanners has saved its file.
                    var adImage = getAdFilePathFromId(ad.id);
                    if (File.Exists(adImage))
                    {
                        // The view is counted and stored before the bitmap is decoded. A file that
                        // fails to load still gains an impression, and href and adBannerID keep
                        // that banner while the loop tries the next one.
                        ad.newImpressions++;
                        ads.Update(ad);
                        href = ad.ImageHref;
                        adBannerID = ad.id;
                        CAdBannerWatchData.incrementImpressions(adBannerID);
                        try
                        {
                            // OnLoad reads the whole file now, so the .dat file is not held open
                            // after the call returns; the options count only when set before
                            // EndInit.
                            var image = new BitmapImage();
                            image.BeginInit();
                            image.CacheOption = BitmapCacheOption.OnLoad;
                            image.CreateOptions = BitmapCreateOptions.IgnoreImageCache;
                            image.UriSource = new Uri(adImage);
                            image.EndInit();
                            return image;
                        }
                        catch
                        {
                        }

                    }
                        
                }
            }
            return null;
        }

        /// <summary>
        /// Adds one to newClicks of the banner with this id; an unknown id changes nothing.
        /// </summary>
        public static void registerAdClick(int bannerID)
        {
            using (var db = new LiteDatabase(_dbPath))
            {
                var ads = db.GetCollection<CAdCampaignImageLinks>(tblAdData);
                var ad = ads.FindById(bannerID);
                if (ad != null)
                {
                    ad.newClicks++;
                    ads.Update(ad);
                }
            }
        }

        /// <summary>
        /// Builds A{id}.dat, for example A12.dat for id 12, in adDir or, when adDir is null or
        /// empty, in the folder of App.LICENPATH.
        /// </summary>
        private static string getAdFilePathFromId(int id, string adDir = null)
        {
            if (string.IsNullOrEmpty(adDir))
                adDir = Path.GetDirectoryName(App.LICENPATH);

            return Path.Combine(adDir, "A" + id + ".dat");
        }

        /// <summary>
        /// Reads all rows on the calling thread and closes the database before queuing the
        /// downloads. The background work uses only that snapshot, and the method returns before
        /// any file is fetched.
        /// </summary>
        public static void downloadAdBanners()
        {
            List<CAdCampaignImageLinks> allLinks;

            using (var db = new LiteDatabase(_dbPath))
            {
                allLinks = db.GetCollection<CAdCampaignImageLinks>(tblAdData).FindAll().ToList();
            }

            ThreadPool.QueueUserWorkItem(k => 
            {
                string adDir = Path.GetDirectoryName(App.LICENPATH);
                foreach (var link in allLinks)
                {
                    bool isError = false;
                    WebRequest request=null;

                    // An existing file, whether a saved image or the text fallback below, is never
                    // fetched again.
                    string filename = getAdFilePathFromId(link.id, adDir);
                    if (!File.Exists(filename))
                    {
                        try
                        {
                            // Each step sets isError instead of throwing, so one failing banner
                            // does not stop the loop over the rest.
                            request = WebRequest.Create(link.ImageSrc);
                        }
                        catch
                        {
                            isError = true;
                        }

                        if (!isError)
                        {
                            // If required by the server, set the credentials.
                            request.Credentials = CredentialCache.DefaultCredentials;
                            // Get the response.
                            HttpWebResponse response = null;
                            try
                            {
                                response = (HttpWebResponse)request.GetResponse();
                            }
                            catch
                            {
                                isError = true;
                            }

                            if (!isError)
                            {
                                using (response)
                                {
                                    // Any status other than 200 OK counts as a failure and takes
                                    // the text fallback.
                                    if (response.StatusCode != HttpStatusCode.OK)
                                    {
                                        isError = true;
                                    }
                                    else
                                    {
                                        Stream stream = null;
                                        try
                                        {
                                            stream = response.GetResponseStream();
                                        }
                                        catch
                                        {
                                            isError = true;
                                        }

                                        if (!isError)
                                        {
                                            using (stream)
                                            {
                                                System.Drawing.Image image = null;
                                                try
                                                {
                                                    // Decoding through System.Drawing with validation on
                                                    // checks that the body is an image before anything
                                                    // is written.
                                                    image = System.Drawing.Image.FromStream(stream, true, true);
                                                }
                                                catch
                                                {
                                                    isError = true;
                                                }

                                                if (!isError)
                                                {
                                                    using (image)
                                                    {
                                                        try
                                                        {
                                                            image.Save(filename);
                                                        }
                                                        catch
                                                        {
                                                            isError = true;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            

                            // On any failure the banner's Text is written under the image file
                            // name. The file then exists, so later calls skip this banner's
                            // download.
                            if (isError)
                            {
                                try
                                {
                                    File.WriteAllText(filename, link.Text);
                                }
                                catch { }
                            }
                        }
                    }
                }
            });
        }
    }

    /// <summary>
    /// Groups three lists; ActiveAds uses the same row type that ImportAllRecords stores.
    /// </summary>
    public class CVideoViewDataResponse
    {
        public List<CSubscriptionResponse> Response { get; set; }
        public List<CVideoViewData> VideoViewData { get; set; }
        public List<CAdCampaignImageLinks> ActiveAds { get; set; }
    }
}
