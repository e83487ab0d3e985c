#region |Using directives|

using System;
using System.Data;
using System.IO;
using Shared;
using WSecurity;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The Nucleus gateway's document and correspondence calls.</summary>
    public class cDocument
    {
        Tools oTools;

        public cDocument(ref Tools roTools)
        {
            oTools = roTools;
        }

        /// <summary>
        /// The recipients of correspondence iCorrId (To, then Cc) with the time each one read it:
        /// Tables[0] RECIPIENTS, READ_ON (null while unread). No rows for an unknown CORR_ID.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetMailTrackingDetails(int iCorrId, ref DataSet oDs, ref string sErr)
        {
            if (oTools.Query("SELECT RECIPIENTS, READ_ON FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = @p0 ORDER BY RECIPIENTS_TYPE, RECIPIENTS",
                             new object[] { iCorrId }, ref oDs, ref sErr) != 1)
                return NucleusEnumerators.ReturnCode_Nucleus.Error;
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>
        /// The empty input DataSet of operation eOperation: for the copy operations (COPY_DOCUMENT, COPYOUT,
        /// CopyNative, Copy) table INPUT_MAIN with PROCESS_ID and FILE_ID, one row per file to fetch.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchema_Document(NucleusEnumerators.Document.Operations eOperation, ref DataSet oDs, ref string sErr)
        {
            switch (eOperation)
            {
                case NucleusEnumerators.Document.Operations.COPY_DOCUMENT:
                case NucleusEnumerators.Document.Operations.COPYOUT:
                case NucleusEnumerators.Document.Operations.CopyNative:
                case NucleusEnumerators.Document.Operations.Copy:
                    oDs = new DataSet();
                    DataTable oInput = oDs.Tables.Add("INPUT_MAIN");
                    oInput.Columns.Add("PROCESS_ID", typeof(int));
                    oInput.Columns.Add("FILE_ID", typeof(int));
                    return NucleusEnumerators.ReturnCode_Nucleus.Success;
                default:
                    sErr = "The gateway has no schema for the operation " + eOperation + ".";
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
        }

        /// <summary>GetSchema_Document for the callers that pass the DataSet and the error as out (C# cannot overload
        /// on ref and out alone, so this one takes the operation as object).</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchema_Document(object oOperation, out DataSet oDs, out string sErr)
        {
            oDs = null;
            sErr = string.Empty;
            return GetSchema_Document((NucleusEnumerators.Document.Operations)oOperation, ref oDs, ref sErr);
        }

        /// <summary>
        /// Fetches the files of the INPUT_MAIN rows (schema of a copy operation) from the file store. Each row gets
        /// _PROCESS_STATUS_ (1: the file is stored), FILE_URL (where it is stored) and CAN_COPY (1: the user may read
        /// the documents it belongs to, WSecurity rights); the rows that fail are listed in a second table,
        /// ERROR_DETAILS (FILE_ID, ORIGINAL_F_NAME, ERROR_MESSAGE). Success when every row can be copied;
        /// PROCESS_IN_PROGRESS when only some can; Failure with the first error when none is stored.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus CopyDocument(ref DataSet oDs, ref string sErr)
        {
            try
            {
                DataTable oInput = oDs.Tables["INPUT_MAIN"];
                if (!oInput.Columns.Contains("FILE_URL")) oInput.Columns.Add("FILE_URL", typeof(string));
                if (!oInput.Columns.Contains("_PROCESS_STATUS_")) oInput.Columns.Add("_PROCESS_STATUS_", typeof(int));
                if (!oInput.Columns.Contains("CAN_COPY")) oInput.Columns.Add("CAN_COPY", typeof(int));
                if (oDs.Tables.Contains("ERROR_DETAILS")) oDs.Tables.Remove("ERROR_DETAILS");
                DataTable oErrors = oDs.Tables.Add("ERROR_DETAILS");
                oErrors.Columns.Add("FILE_ID", typeof(int));
                oErrors.Columns.Add("ORIGINAL_F_NAME", typeof(string));
                oErrors.Columns.Add("ERROR_MESSAGE", typeof(string));

                int iStored = 0;
                CSecurity oSecurity = new CSecurity(ref oTools);
                foreach (DataRow oRow in oInput.Rows)
                {
                    int iFileId = Convert.ToInt32(oRow["FILE_ID"]);
                    DataSet oFile = null;
                    if (oTools.Query("SELECT FI.ORIGINAL_F_NAME, D.IDOC_ID FROM FILE_INDEX FI LEFT JOIN (" +
                                     "SELECT IDOC_ID, FILE_ID FROM DOC_INFO UNION SELECT IDOC_ID, FILE_ID FROM DOC_INFO_REV UNION " +
                                     "SELECT IDOC_ID, FILE_ID FROM DOC_INFO_VER UNION SELECT LINK_OBJECT_ID, FILE_ID FROM DOC_INFO_ASSO" +
                                     ") D ON D.FILE_ID = FI.FILE_ID WHERE FI.FILE_ID = @p0", new object[] { iFileId }, ref oFile, ref sErr) != 1)
                        return NucleusEnumerators.ReturnCode_Nucleus.Failure;

                    string sStored = Path.Combine(oTools.FileStorePath, iFileId.ToString());
                    string sError = null;
                    oRow["_PROCESS_STATUS_"] = 0;
                    oRow["CAN_COPY"] = 0;
                    if (oFile.Tables[0].Rows.Count == 0)
                        sError = "File " + iFileId + " does not exist.";
                    else if (!File.Exists(sStored))
                        sError = "Physical file not yet uploaded.";
                    else
                    {
                        iStored++;
                        oRow["_PROCESS_STATUS_"] = 1;
                        oRow["FILE_URL"] = new Uri(Path.GetFullPath(sStored)).AbsoluteUri;
                        oRow["CAN_COPY"] = 1;
                        foreach (DataRow oDoc in oFile.Tables[0].Rows)
                        {
                            string sDenied = string.Empty;
                            if (oDoc["IDOC_ID"] != DBNull.Value &&
                                !oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, Convert.ToInt32(oDoc["IDOC_ID"]), oTools.LoginName, CSecurity.SecurityAccess.Read, ref sDenied))
                            {
                                oRow["CAN_COPY"] = 0;
                                sError = sDenied;
                            }
                        }
                    }
                    if (sError != null)
                        oErrors.Rows.Add(iFileId, oFile.Tables[0].Rows.Count > 0 ? oFile.Tables[0].Rows[0]["ORIGINAL_F_NAME"] : null, sError);
                }
                oDs.AcceptChanges();

                if (oErrors.Rows.Count == 0)
                    return NucleusEnumerators.ReturnCode_Nucleus.Success;
                if (iStored == 0)
                {
                    sErr = oErrors.Rows[0]["ERROR_MESSAGE"].ToString();
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                }
                return NucleusEnumerators.ReturnCode_Nucleus.PROCESS_IN_PROGRESS;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
        }

        /// <summary>CopyDocument for the callers that pass the error as out (C# cannot overload on ref and out alone,
        /// so this one has a third parameter, which they leave out).</summary>
        public NucleusEnumerators.ReturnCode_Nucleus CopyDocument(ref DataSet oDs, out string sErr, int iOption = 0)
        {
            sErr = string.Empty;
            return CopyDocument(ref oDs, ref sErr);
        }

        /// <summary>
        /// Where correspondence iDocId (IDOC_ID) comes from: table correspondence_info (IDOC_ID, CORR_ID, DOC_NO,
        /// MAIL_SUBJECT, CORR_MODE) lists the correspondences it replies to or forwards, and theirs in turn, up to the
        /// first (links in CORRESPONDENCE_LINK). iIntRevNo: the revision (0, the current; links are per correspondence).
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetUsageInformation(ref DataSet oDs, int iDocId, int iIntRevNo, ref string sErr)
        {
            if (oTools.Query("WITH RECURSIVE UP (CORR_ID) AS (" +
                             "SELECT L.PARENT_CORR_ID FROM CORRESPONDENCE_LINK L INNER JOIN DOC_CORRESPONDENCE DC ON DC.CORR_ID = L.REPLY_CORR_ID WHERE DC.IDOC_ID = @p0 " +
                             "UNION SELECT L.PARENT_CORR_ID FROM CORRESPONDENCE_LINK L INNER JOIN UP ON L.REPLY_CORR_ID = UP.CORR_ID) " +
                             "SELECT DC.IDOC_ID, DC.CORR_ID, DI.DOC_NO, DC.MAIL_SUBJECT, DC.CORR_MODE FROM UP " +
                             "INNER JOIN DOC_CORRESPONDENCE DC ON DC.CORR_ID = UP.CORR_ID LEFT JOIN DOC_INFO DI ON DI.IDOC_ID = DC.IDOC_ID ORDER BY DC.IDOC_ID",
                             new object[] { iDocId }, ref oDs, ref sErr) != 1)
                return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            oDs.Tables[0].TableName = "correspondence_info";
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }
    }
}
