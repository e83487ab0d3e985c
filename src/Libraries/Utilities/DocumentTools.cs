#region |Using directives|

using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using Shared;

#endregion

namespace Utilities
{
    /// <summary>The utilities' calls on documents: their associated files, opening and copying files out.</summary>
    public class DocumentTools
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public DocumentTools(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Associated files|

        /// <summary>
        /// The files associated with object iLinkObjectId (DOC_INFO_ASSO rows, e.g. a correspondence's attachments) in
        /// oDs.Tables[0], with ORIGINAL_F_NAME and FILE_TYPE of each file, at most iMaxRows of them: association
        /// iDocIdAsso only, or all for -999; revision iIntRevNo and version iVerNo of the object, or any for -1.
        /// 1, or -1 with the error text.
        /// </summary>
        public int Get_Associated(int iDocIdAsso, int iMaxRows, int iLinkObjectId, int iIntRevNo, int iVerNo, ref DataSet oDs, ref string sErr)
        {
            return oTools.Query("SELECT DIA.*, FI.ORIGINAL_F_NAME, FI.FILE_TYPE FROM DOC_INFO_ASSO DIA LEFT JOIN FILE_INDEX FI ON FI.FILE_ID = DIA.FILE_ID " +
                                "WHERE DIA.LINK_OBJECT_ID = @p2 AND (@p0 = -999 OR DIA.DOC_ID_ASSO = @p0) " +
                                "AND (@p3 = -1 OR DIA.LINK_OBJECT_INT_REV_NO = @p3) AND (@p4 = -1 OR DIA.LINK_OBJECT_VER_NO = @p4) " +
                                "ORDER BY DIA.DOC_ID_ASSO LIMIT @p1",
                                new object[] { iDocIdAsso, iMaxRows, iLinkObjectId, iIntRevNo, iVerNo }, ref oDs, ref sErr);
        }

        #endregion

        #region |Files|

        /// <summary>Opens the file with the desktop's program for its type: the shell on Windows, xdg-open elsewhere
        /// (Mono runs only executables itself). 1, or -1 with the error text.</summary>
        public int OpenFile(string sFilePath, ref string sErr)
        {
            try
            {
                if (!File.Exists(sFilePath))
                {
                    sErr = "The file " + sFilePath + " does not exist.";
                    return -1;
                }
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                    Process.Start(new ProcessStartInfo("xdg-open", "\"" + Path.GetFullPath(sFilePath) + "\"") { UseShellExecute = false });
                else
                    Process.Start(sFilePath);
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>
        /// The copy-out path rule of a project or genealogy: where the project (ORDER_MASTER) or else the genealogy
        /// (DP_LEVEL_DOC) sets a COMMON_COPY_OUT_PATH, sPath becomes it and bPickFromConfig false (files must be copied
        /// out below it); else sPath (the user's default copy-out folder) stays and bPickFromConfig is true (any
        /// folder). 1, or -1 with the error text (also when the common folder does not exist).
        /// </summary>
        public int ValidateCommonCopyOutPath(int iGenoKey, int iOrderId, ref bool bPickFromConfig, ref string sPath, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT 1 AS SOURCE, COMMON_COPY_OUT_PATH FROM ORDER_MASTER WHERE ORDER_ID = @p0 AND COMMON_COPY_OUT_PATH <> '' " +
                             "UNION ALL SELECT 2, COMMON_COPY_OUT_PATH FROM DP_LEVEL_DOC WHERE GENO_KEY = @p1 AND COMMON_COPY_OUT_PATH <> '' ORDER BY SOURCE",
                             new object[] { iOrderId, iGenoKey }, ref oDs, ref sErr) != 1)
                return -1;
            bPickFromConfig = oDs.Tables[0].Rows.Count == 0;
            if (bPickFromConfig)
                return 1;
            string sCommonPath = oDs.Tables[0].Rows[0]["COMMON_COPY_OUT_PATH"].ToString();
            if (!Directory.Exists(sCommonPath))
            {
                sErr = "The copy out folder " + sCommonPath + " does not exist.";
                return -1;
            }
            sPath = sCommonPath;
            return 1;
        }

        #endregion
    }
}
