#region |Using directives|

using System;
using System.IO;
using Shared;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The gateway's file transfers, over the suite's file store (FileManager.FileManager).</summary>
    public class cFileManager
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public cFileManager(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Transfers|

        /// <summary>
        /// Writes stored file iFileId to sTargetPath. sFileUrl is where cDocument.CopyDocument found it (FILE_URL); the
        /// store keeps files by FILE_ID, so the id is what fetches it. oProgress: a progress display (none here).
        /// 1, or -1 with the error text.
        /// </summary>
        public int DownloadFile(string sFileUrl, string sTargetPath, ref string sErr, int iFileId, object oProgress = null)
        {
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            return oFileManager.Copy(iFileId, sTargetPath, ref sErr);
        }

        /// <summary>
        /// Uploads the file at sSourcePath into the file store under a new FILE_ID: sFileUrl gets where it is stored (for
        /// cDocument.ManageFile, which files it for its document), iVersionNo its version (0; the store keeps one).
        /// iGenoKey: the genealogy it is for (one store serves all). 1, or -1 with the error text.
        /// </summary>
        public int UploadFile(string sSourcePath, ref string sFileUrl, ref int iVersionNo, ref string sErr, int iGenoKey)
        {
            int iFileId = 0;
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            if (oFileManager.Add(ref iFileId, sSourcePath, ref sErr) != 1)
                return -1;
            sFileUrl = new Uri(Path.GetFullPath(FileManager.FileManager.StoredFile(oTools, iFileId))).AbsoluteUri;
            iVersionNo = 0;
            return 1;
        }

        /// <summary>DownloadFile for the callers that pass the error as out (C# cannot overload on ref and out alone,
        /// so this one takes the file id as long).</summary>
        public int DownloadFile(string sFileUrl, string sTargetPath, out string sErr, long iFileId)
        {
            sErr = string.Empty;
            return DownloadFile(sFileUrl, sTargetPath, ref sErr, (int)iFileId);
        }

        #endregion
    }
}
