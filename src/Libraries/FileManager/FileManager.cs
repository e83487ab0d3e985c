#region |Using directives|

using System;
using System.Data;
using System.IO;
using Shared;

#endregion

namespace FileManager
{
    /// <summary>
    /// The suite's file store: a FILE_INDEX row per file (FILE_ID, original name, type) and the file itself,
    /// named by its FILE_ID, in the folder Tools.FileStorePath. Everything that stores or fetches a file by
    /// FILE_ID goes through here. Status 1, or -1 with the error text.
    /// </summary>
    public class FileManager
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public FileManager(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |File store|

        /// <summary>Stores a copy of the file under a new FILE_ID (counter NEXT_FILE_ID of SYS_COUNTERS).</summary>
        public int Add(ref int iFileId, string sFilePath, ref string sErr)
        {
            int iId = 0;
            try
            {
                if (oTools.GetNextID("NEXT_FILE_ID", "SYS_COUNTERS", ref iId, ref sErr) != 1)
                    return -1;
                Directory.CreateDirectory(oTools.FileStorePath);
                File.Copy(sFilePath, StoredFile(oTools, iId), true);

                DataSet oDs = null;
                if (oTools.Query("INSERT INTO FILE_INDEX (FILE_ID, ORIGINAL_F_NAME, FILE_TYPE, FILE_COMPOSITION) VALUES (@p0, @p1, @p2, 0)",
                                 new object[] { iId, Path.GetFileName(sFilePath), Path.GetExtension(sFilePath) }, ref oDs, ref sErr) != 1)
                {
                    File.Delete(StoredFile(oTools, iId));
                    return -1;
                }
                iFileId = iId;
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Copies the stored file iFileId to sTargetPath.</summary>
        public int Copy(int iFileId, string sTargetPath, ref string sErr)
        {
            try
            {
                if (!File.Exists(StoredFile(oTools, iFileId)))
                {
                    sErr = "File " + iFileId + " is not in the file store.";
                    return -1;
                }
                File.Copy(StoredFile(oTools, iFileId), sTargetPath, true);
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Copy as the callers that pass a fourth argument call it (0 in every call).</summary>
        public int Copy(int iFileId, string sTargetPath, ref string sErr, int iOption)
        {
            return Copy(iFileId, sTargetPath, ref sErr);
        }

        /// <summary>Copy for the callers that pass the error as out (C# cannot overload on ref and out alone,
        /// so this one takes the fourth argument as long).</summary>
        public int Copy(int iFileId, string sTargetPath, out string sErr, long iOption)
        {
            sErr = string.Empty;
            return Copy(iFileId, sTargetPath, ref sErr);
        }

        /// <summary>Replaces the content of the stored file iFileId with the file at sFilePath.</summary>
        public int Overwrite(int iFileId, string sFilePath, ref string sErr)
        {
            try
            {
                if (!File.Exists(StoredFile(oTools, iFileId)))
                {
                    sErr = "File " + iFileId + " is not in the file store.";
                    return -1;
                }
                File.Copy(sFilePath, StoredFile(oTools, iFileId), true);
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Overwrite, for a correspondence's main file.</summary>
        public int OverwriteCorrespondence(int iFileId, string sFilePath, ref string sErr)
        {
            return Overwrite(iFileId, sFilePath, ref sErr);
        }

        /// <summary>Where the store keeps file iFileId: in the folder Tools.FileStorePath, named by its FILE_ID.</summary>
        internal static string StoredFile(Tools oTools, int iFileId)
        {
            return Path.Combine(oTools.FileStorePath, iFileId.ToString());
        }

        #endregion
    }
}
