#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Shared;

#endregion

namespace Utilities
{
    /// <summary>The utilities' calls on documents: their associated files, opening and copying files out, reply dates.</summary>
    public class DocumentTools
    {
        /// <summary>The document the session last checked in (its IDOC_ID; -1 none).</summary>
        public static int iDocIdForCheckedInDocument = -1;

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

        /// <summary>The empty DOC_INFO_ASSO table in oDs.Tables[0], for the associations Add_Associated adds. 1, or -1.</summary>
        public int Get_Associated(ref DataSet oDs, ref string sErr)
        {
            return Get_Associated(-999, 0, 0, -1, -1, ref oDs, ref sErr);
        }

        /// <summary>
        /// Stores the file at sFilePath in the file store and associates it as oDs.Tables[0] says: each row without a
        /// DOC_ID_ASSO (ASSOCIATION_TYPE, LINK_OBJECT_ID the document, LINK_OBJECT_INT_REV_NO, DESCRIPTION ...) becomes a
        /// DOC_INFO_ASSO row of the file and gets its DOC_ID_ASSO and FILE_ID. 1, or -1 with the error text (the file is
        /// not kept).
        /// </summary>
        public int Add_Associated(string sFilePath, ref DataSet oDs, ref string sErr)
        {
            int iFileId = 0;
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            if (oFileManager.Add(ref iFileId, sFilePath, ref sErr) != 1)
                return -1;
            List<string> lstSql = new List<string>();
            List<object[]> lstValues = new List<object[]>();
            List<DataRow> lstNew = new List<DataRow>();
            DataTable oAsso = oDs.Tables[0];
            foreach (DataRow oRow in oAsso.Rows)
            {
                if (oRow["DOC_ID_ASSO"] != DBNull.Value)
                    continue;
                int iAssoId = 0;
                if (oTools.GetNextID("NEXT_ASSO_ID", "SYS_COUNTERS", ref iAssoId, ref sErr) != 1)
                    return -1;
                oRow["DOC_ID_ASSO"] = iAssoId;
                oRow["FILE_ID"] = iFileId;
                Nucleus_GateWay.cDocument.Insert(lstSql, lstValues, "DOC_INFO_ASSO", oAsso.Columns.Cast<DataColumn>()
                    .Where(o => o.ColumnName != "ORIGINAL_F_NAME" && o.ColumnName != "FILE_TYPE").ToDictionary(o => o.ColumnName, o => oRow[o]));
                lstNew.Add(oRow);
            }
            if (oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr) != 1)
            {
                foreach (DataRow oRow in lstNew)
                    oRow["DOC_ID_ASSO"] = oRow["FILE_ID"] = DBNull.Value;
                DataSet oUndo = null;
                string sUndo = string.Empty;
                oTools.Query("DELETE FROM FILE_INDEX WHERE FILE_ID = @p0", new object[] { iFileId }, ref oUndo, ref sUndo);
                File.Delete(FileManager.FileManager.StoredFile(oTools, iFileId));
                return -1;
            }
            foreach (DataRow oRow in lstNew)
                oRow["ORIGINAL_F_NAME"] = Path.GetFileName(sFilePath);
            oAsso.AcceptChanges();
            return 1;
        }

        /// <summary>Removes association iDocIdAsso (DOC_INFO_ASSO) with its file (FILE_INDEX row and stored file; Add_Associated
        /// stores a file for each). 1, or -1 with the error text.</summary>
        public int Remove_Associated(int iDocIdAsso, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT FILE_ID FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO = @p0", new object[] { iDocIdAsso }, ref oDs, ref sErr) != 1)
                return -1;
            if (oTools.Execute(new[] { "DELETE FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO = @p0", "DELETE FROM FILE_INDEX WHERE FILE_ID = @p0" },
                               new[] { new object[] { iDocIdAsso }, new object[] { oDs.Tables[0].Rows.Count > 0 ? oDs.Tables[0].Rows[0][0] : DBNull.Value } }, ref sErr) != 1)
                return -1;
            if (oDs.Tables[0].Rows.Count > 0 && oDs.Tables[0].Rows[0][0] != DBNull.Value)
                File.Delete(FileManager.FileManager.StoredFile(oTools, Convert.ToInt32(oDs.Tables[0].Rows[0][0])));
            return 1;
        }

        #endregion

        #region |Reply date|

        /// <summary>
        /// When a reply to correspondence of project iOrderId and genealogy iGenoKey, direction sDirection ("OUTGOING" or
        /// "INCOMING"), is expected: sReplyRequiredDate plus the days its reply priority iAgeingDaysPriority gives
        /// (CORR_AGEING_DAYS; the row for the genealogy, project and direction rather than one for any), counting only the
        /// working days of the calendar (WORK_CALENDAR holidays), at the end of the working day there. sEntryDate: when
        /// it was made. sExpectedDate gets the date as text. 1, or -1.
        /// </summary>
        public int GetCorrespondanceReplyDate(int iOrderId, int iGenoKey, string sDirection, int iAgeingDaysPriority, string sEntryDate, string sReplyRequiredDate, ref string sExpectedDate)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            if (oTools.Query("SELECT AGEING_DAYS FROM CORR_AGEING_DAYS WHERE AGEING_DAYS_PRIORITY = @p0 AND COALESCE(GENO_KEY, @p1) = @p1 AND COALESCE(ORDER_ID, @p2) = @p2 " +
                             "AND COALESCE(UPPER(MAIL_DIRECTION), @p3) = @p3 ORDER BY GENO_KEY IS NULL, ORDER_ID IS NULL, MAIL_DIRECTION IS NULL LIMIT 1; " +
                             "SELECT CAL_DATE FROM WORK_CALENDAR WHERE IS_HOLIDAY = 1 AND CAL_DATE IS NOT NULL AND (ORDER_ID = @p2 OR ORDER_ID IS NULL)",
                             new object[] { iAgeingDaysPriority, iGenoKey, iOrderId, (sDirection ?? string.Empty).ToUpper() }, ref oDs, ref sErr) != 1)
                return -1;
            DateTime dtExpected = Convert.ToDateTime(sReplyRequiredDate);
            HashSet<DateTime> oHolidays = new HashSet<DateTime>();
            foreach (DataRow oRow in oDs.Tables[1].Rows)
                oHolidays.Add(Convert.ToDateTime(oRow[0]).Date);
            for (int iDays = oDs.Tables[0].Rows.Count > 0 ? Convert.ToInt32(oDs.Tables[0].Rows[0][0]) : 0; iDays > 0; )
            {
                dtExpected = dtExpected.AddDays(1);
                if (!oHolidays.Contains(dtExpected.Date))
                    iDays--;
            }
            DataSet oDay = null;
            if (new Nucleus_GateWay.cUtilities(ref oTools).GetCalendarDetailsOfTheDay(dtExpected, iOrderId, ref oDay, ref sErr) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                return -1;
            foreach (string sColumn in new[] { "END_TIME", "DAY_END_TIME" })
                if (oDay.Tables[0].Rows[0][sColumn] != DBNull.Value)
                {
                    dtExpected = Convert.ToDateTime(oDay.Tables[0].Rows[0][sColumn]);
                    break;
                }
            sExpectedDate = dtExpected.ToString();
            return 1;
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
