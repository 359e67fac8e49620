/*
 * Keeps one PC code in a single row with id 1 in the database file from
 * CWatchData.GetDataBaseFile, opening and closing the database on each call.
 */
using LiteDB;
using System.Web.Script.Serialization;

namespace WinPlayWPF
{
    internal class CLicenseDB
    {
        private const string tblDB = "tblDB";

        [BsonId(true)]
        public int id { get; set; }
        public string PCCode { get; set; }

        public static void SetPCCode(string code)
        {
            using (var db = new LiteDatabase(CWatchData.GetDataBaseFile()))
            {
                var cardsDB = db.GetCollection<CLicenseDB>(tblDB);
                // Inserts only when no row 1 exists, so the first stored code stays and later
                // calls change nothing.
                if (cardsDB.FindById(1) == null)
                {
                    cardsDB.Insert(new CLicenseDB() { PCCode = code });
                }
            }
        }

        public static string GetPCCode()
        {
            using (var db = new LiteDatabase(CWatchData.GetDataBaseFile()))
            {
                var cardsDB = db.GetCollection<CLicenseDB>(tblDB);
                var code = cardsDB.FindById(1);

                // When no code is stored, the result is an empty string, not null.
                if (code == null)
                {
                    return "";
                }

                return code.PCCode;
            }
        }
    }
}
