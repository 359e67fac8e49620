/*
 * Keeps two encrypted JSON index files under the user's roaming application data folder, one
 * listing exam history entries and one listing exam session entries. Each Get method reads its
 * index, drops entries whose FilePath no longer exists on disk, and rewrites the index only when
 * something was dropped. When the index file is missing, or any step throws, the list is rebuilt
 * by scanning the matching history or session folder through Utils and is written back. The Write
 * methods replace the index file whole, and these static paths are the only state the methods
 * share.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.Json;
using DalviVo.Models;
using DalviVo.Repositories;
using DalviVo.Utils;
using TaldenexGo_Libs;
using static DalviVo.Models.Constant;

namespace Player
{
    public class LoadFileJsonHelper
    {
        /// <summary>
        /// This folder is scanned to rebuild the history list when its index file is missing or
        /// unreadable.
        /// </summary>
        private static string historyPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\history");
        private static string listJsonPath_History = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\listjson_history.txt");

        /// <summary>
        /// These are the session counterparts of the two history paths above, and the session
        /// methods use them in the same way.
        /// </summary>
        private static string sessionPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\session");
        private static string listJsonPath_Session = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\listjson_session.txt");

        /// <summary>
        /// If the index file reads back empty, the method returns an empty list and leaves the file
        /// as it is.
        /// </summary>
        public static List<ExamHistory> GetListExamFromJsonFile_History()
        {
            var list = new List<ExamHistory>();

            try
            {
                // drop entries whose files no longer exist
                if (File.Exists(listJsonPath_History))
                {
                    var json = Utils.GetStringDataFromFilePath(listJsonPath_History);

                    if (!string.IsNullOrEmpty(json))
                    {
                        // Malformed content makes Deserialize throw, which sends control to the
                        // catch block and a full rebuild from the history folder.
                        list = JsonSerializer.Deserialize<List<ExamHistory>>(json);

                        if (list != null && list.Count > 0)
                        {
                            var removeLst = new List<int>();

                            // The loop only collects indices and removes nothing, so its counter
                            // stays aligned with the list it walks.
                            for (int i = 0; i < list.Count; i++)
                            {
                                var filePath = list[i].FilePath;

                                if (!File.Exists(filePath))
                                {
                                    removeLst.Add(i);
                                }
                            }

                            if (removeLst != null && removeLst.Count > 0)
                            {
                                // Removing from the highest index down keeps the lower pending
                                // indices valid. With missing entries at 1 and 3, removing 3 and
                                // then 1 deletes both; removing 1 first would shift the second
                                // target to 2.
                                removeLst = removeLst.OrderByDescending(x => x).ToList();
                                for (int i = 0; i < removeLst.Count; i++)
                                {
                                    list.RemoveAt(removeLst[i]);
                                }

                                // write to file 
                                WriteListViewJsonToFile_History(list);
                            }
                        }
                    }
                }
                else
                {
                    // With no index yet, the list is built from the history folder and then saved,
                    // so later calls read the index instead.
                    list = Utils.ReadExamFromDiskToJsonFile_History(historyPath);

                    // write to file listViewJson
                    WriteListViewJsonToFile_History(list);
                }
            }
            catch (Exception)
            {
                // Any failure above lands here, including one thrown while rewriting the index,
                // and the list is rebuilt from the folder. An exception raised here is not caught
                // and reaches the caller.
                list = Utils.ReadExamFromDiskToJsonFile_History(historyPath);
                WriteListViewJsonToFile_History(list);
            }

            return list;
        }

        /// <summary>
        /// The old file is deleted before the new one is created, so a failure in between leaves no
        /// index, and the next Get call rebuilds from the folder.
        /// </summary>
        public static void WriteListViewJsonToFile_History(List<ExamHistory> listJsonFile)
        {
            var contentToWrite = JsonSerializer.Serialize<List<ExamHistory>>(listJsonFile);

            // delete file 
            if (File.Exists(listJsonPath_History))
            {
                File.Delete(listJsonPath_History);
            }

            // create directory 
            var directoryPath = Path.GetDirectoryName(listJsonPath_History);
            // The folder is recreated if it was removed, because File.Create throws when the
            // directory does not exist.
            if (!Directory.Exists(directoryPath))
            {
                Directory.CreateDirectory(directoryPath);
            }

            // encrypt contentToWrite and write it
            using (FileStream fs = File.Create(listJsonPath_History))
            {
                var enc = Utils.Encrypt(contentToWrite);
                // When encryption returns null or empty, the file is still created but stays at
                // zero bytes.
                if (!string.IsNullOrEmpty(enc))
                {
                    // The true flag only affects GetPreamble, and GetBytes emits no byte-order
                    // mark, so only the UTF-8 bytes of the encrypted text are written.
                    byte[] info = new UTF8Encoding(true).GetBytes(enc);
                    fs.Write(info, 0, info.Length);
                };
            }
        }

        /// <summary>
        /// Follows the same read, prune, rebuild and rewrite flow as the history method, using the
        /// session index and the session folder.
        /// </summary>
        public static List<ExamSession> GetListExamFromJsonFile_Session()
        {
            var list = new List<ExamSession>();

            try
            {
                // drop entries whose files no longer exist
                if (File.Exists(listJsonPath_Session))
                {
                    var json = Utils.GetStringDataFromFilePath(listJsonPath_Session);

                    if (!string.IsNullOrEmpty(json))
                    {
                        list = JsonSerializer.Deserialize<List<ExamSession>>(json);

                        if (list != null && list.Count > 0)
                        {
                            var removeLst = new List<int>();

                            for (int i = 0; i < list.Count; i++)
                            {
                                var filePath = list[i].FilePath;

                                if (!File.Exists(filePath))
                                {
                                    removeLst.Add(i);
                                }
                            }

                            // An index whose files all still exist is not rewritten.
                            if (removeLst != null && removeLst.Count > 0)
                            {
                                removeLst = removeLst.OrderByDescending(x => x).ToList();
                                for (int i = 0; i < removeLst.Count; i++)
                                {
                                    list.RemoveAt(removeLst[i]);
                                }

                                // write to file 
                                WriteListViewJsonToFile_Session(list);
                            }
                        }
                    }
                }
                else
                {
                    list = Utils.ReadExamFromDiskToJsonFile_Session(sessionPath);

                    // write to file listViewJson
                    WriteListViewJsonToFile_Session(list);
                }
            }
            catch (Exception)
            {
                // A failure anywhere above triggers a rebuild from the session folder and an
                // unconditional rewrite.
                list = Utils.ReadExamFromDiskToJsonFile_Session(sessionPath);
                WriteListViewJsonToFile_Session(list);
            }

            return list;
        }

        /// <summary>
        /// Performs the same delete, create-directory, create-file and encrypted-write sequence as
        /// the history writer.
        /// </summary>
        public static void WriteListViewJsonToFile_Session(List<ExamSession> listJsonFile)
        {
            var contentToWrite = JsonSerializer.Serialize<List<ExamSession>>(listJsonFile);

            // delete file 
            if (File.Exists(listJsonPath_Session))
            {
                File.Delete(listJsonPath_Session);
            }

            // create directory 
            var directoryPath = Path.GetDirectoryName(listJsonPath_Session);
            if (!Directory.Exists(directoryPath))
            {
                Directory.CreateDirectory(directoryPath);
            }

            // encrypt contentToWrite and write it
            using (FileStream fs = File.Create(listJsonPath_Session))
            {
                var enc = Utils.Encrypt(contentToWrite);
                if (!string.IsNullOrEmpty(enc))
                {
                    byte[] info = new UTF8Encoding(true).GetBytes(enc);
                    fs.Write(info, 0, info.Length);
                };
            }
        }
    }
}
