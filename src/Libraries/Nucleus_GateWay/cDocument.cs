#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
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
        /// The empty input DataSet of operation eOperation, INPUT_MAIN with a row per object: for the copy operations
        /// (COPY_DOCUMENT, COPYOUT, CopyNative, Copy) PROCESS_ID and FILE_ID, a file to fetch; for Delete PROCESS_ID,
        /// IDOC_ID and INT_REV_NO; for RELEASE_DOC and RemoveAll PROCESS_ID and IDOC_ID; for AddDocument the tables of
        /// AddDocument.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchema_Document(NucleusEnumerators.Document.Operations eOperation, ref DataSet oDs, ref string sErr)
        {
            string[] sColumns;
            switch (eOperation)
            {
                case NucleusEnumerators.Document.Operations.AddDocument:
                    oDs = DocumentSchema(true);
                    return NucleusEnumerators.ReturnCode_Nucleus.Success;
                case NucleusEnumerators.Document.Operations.COPY_DOCUMENT:
                case NucleusEnumerators.Document.Operations.COPYOUT:
                case NucleusEnumerators.Document.Operations.CopyNative:
                case NucleusEnumerators.Document.Operations.Copy:
                    sColumns = new[] { "PROCESS_ID", "FILE_ID" };
                    break;
                case NucleusEnumerators.Document.Operations.Delete:
                    sColumns = new[] { "PROCESS_ID", "IDOC_ID", "INT_REV_NO" };
                    break;
                case NucleusEnumerators.Document.Operations.RELEASE_DOC:
                case NucleusEnumerators.Document.Operations.RemoveAll:
                    sColumns = new[] { "PROCESS_ID", "IDOC_ID" };
                    break;
                default:
                    sErr = "The gateway has no schema for the operation " + eOperation + ".";
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
            oDs = new DataSet();
            DataTable oInput = oDs.Tables.Add(GatewaySchema.INPUT_MAIN);
            foreach (string sColumn in sColumns)
                oInput.Columns.Add(sColumn, typeof(int));
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>GetSchema_Document for the callers that pass the DataSet and the error as out (C# cannot overload
        /// on ref and out alone, so this one takes the operation as object).</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchema_Document(object oOperation, out DataSet oDs, out string sErr)
        {
            oDs = null;
            sErr = string.Empty;
            return GetSchema_Document((NucleusEnumerators.Document.Operations)oOperation, ref oDs, ref sErr);
        }

        /// <summary>The files of the documents, IDOC_ID and FILE_ID: their own, their revisions', their versions' and
        /// the files associated with them.</summary>
        const string sDocumentFiles = "SELECT IDOC_ID, FILE_ID FROM DOC_INFO UNION SELECT IDOC_ID, FILE_ID FROM DOC_INFO_REV UNION " +
                                      "SELECT IDOC_ID, FILE_ID FROM DOC_INFO_VER UNION SELECT LINK_OBJECT_ID, FILE_ID FROM DOC_INFO_ASSO";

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
                    if (oTools.Query("SELECT FI.ORIGINAL_F_NAME, D.IDOC_ID FROM FILE_INDEX FI LEFT JOIN (" + sDocumentFiles + ") D ON D.FILE_ID = FI.FILE_ID WHERE FI.FILE_ID = @p0",
                                     new object[] { iFileId }, ref oFile, ref sErr) != 1)
                        return NucleusEnumerators.ReturnCode_Nucleus.Failure;

                    string sStored = FileManager.FileManager.StoredFile(oTools, iFileId);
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

        #region |Saving|

        // the input tables of AddDocument and UpdateDocument; their columns are text, as the callers put "" for "no value"
        static readonly string[] sMainColumns = { "PROCESS_ID", "IDOC_ID", "DOC_NO", "DOC_DESCRIPTION", "SHEET_NO", "ORDER_ID", "SHEET_SIZE",
            "END_OF_LIFE", "REV_SERIES_ID", "USER_REV_NO_VALUE", "USER_REV_SERIES_ID", "USER_REV_NO_INDEX", "USER_REV_NO_STATUS", "REV_NO_INDEX",
            "CLIENT_DOC_NO", "VENDOR_DOC_NO", "IS_PHYSICAL_FILE_AVAILABLE", "TEMPLATE_FILE_NAME", "DOC_TYPE", "TEMPLATE_ID", "FILE_COMPOSITION",
            "GENO_KEY", "EXT_AGENCY_TRN_NO", "EXT_AGENCY_TRN_RCPT_DATE", "DOC_ORIGIN_TYPE", "DOC_ORIGIN", "LCS_CODE", "DOC_WF_TEAM_ID", "IS_RELEASED" };
        static readonly string[] sCorrespondenceColumns = { "PROCESS_ID", "IDOC_ID", "MAIL_FROM", "MAIL_TO", "MAIL_CC", "MAIL_SUBJECT", "MAIL_DIRECTION",
            "REPLY_REQUIRED", "EXPECTED_REPLY_RECEIPT_DATE", "REPLY_RECEIVED_BY", "REPLAY_EXPECTED_FROM", "EXPECTED_REPLY_DATE", "TO_BE_REPLIED_BY",
            "LETTER_DATE", "CORR_ISSUE_DATE", "CORR_RECEIPT_DATE", "MAIL_RECEIPT_DATE", "AGEING_DAYS_PRIORITY", "TRACK_MAIL", "IS_CONFIDENTIAL",
            "SHORT_MESSAGE", "IS_READ", "CORR_SOURCE", "CORR_MODE", "FETCH_MODE", "HAS_ATTACHMENT", "REPLY_STATUS", "GROUP_CAPTION" };
        static readonly string[] sRecipientColumns = { "PROCESS_ID", "IDOC_ID", "RECIPIENTS_TYPE", "RECIPIENTS", "READ_STATUS", "RECIPIENTS_MODE", "GROUP_TYPE", "GROUP_ID" };
        static readonly string[] sCustomColumns = { "PROCESS_ID", "OBJECT_ID", "OBJECT_TYPE", "CHAR_FIELD", "CHAR_VALUE", "LOV_ID" };

        /// <summary>The column types of the database's tables, read once.</summary>
        static readonly Dictionary<string, DataTable> oTableColumns = new Dictionary<string, DataTable>();

        /// <summary>
        /// The input of AddDocument (bAdd) or UpdateDocument: INPUT_MAIN (the DOC_INFO row), INPUT_DOC_CORRESPONDENCE
        /// (the DOC_CORRESPONDENCE row), CORRESPONDENCE_RECIPIENTS, DOCUMENT_CUSTOM_PROPERTY (CUSTOM_OBJECT_CHAR_DETAILS
        /// rows); for AddDocument also ADDITIONAL_VALUES (one row: CORRESPONDENCE_REF_NO, PARENT_CORR_ID, the
        /// correspondence it replies to) and DOC_LCS_HISTORY.
        /// </summary>
        static DataSet DocumentSchema(bool bAdd)
        {
            DataSet oDs = new DataSet();
            AddTable(oDs, GatewaySchema.INPUT_MAIN, sMainColumns);
            AddTable(oDs, GatewaySchema.INPUT_DOC_CORRESPONDENCE, sCorrespondenceColumns);
            AddTable(oDs, GatewaySchema.CORRESPONDENCE_RECIPIENTS, sRecipientColumns);
            AddTable(oDs, GatewaySchema.DOCUMENT_CUSTOM_PROPERTY, sCustomColumns);
            if (bAdd)
            {
                AddTable(oDs, "ADDITIONAL_VALUES", "CORRESPONDENCE_REF_NO", "PARENT_CORR_ID").Rows.Add();
                AddTable(oDs, "DOC_LCS_HISTORY", "USER_REV_SERIES_ID", "USER_REV_NO_INDEX", "USER_REV_NO_VALUE");
            }
            return oDs;
        }

        static DataTable AddTable(DataSet oDs, string sName, params string[] sColumns)
        {
            DataTable oTable = oDs.Tables.Add(sName);
            foreach (string sColumn in sColumns)
                oTable.Columns.Add(sColumn, typeof(string));
            return oTable;
        }

        /// <summary>
        /// Adds the document of oDs (schema of GetSchema_Document(AddDocument), filled) in one transaction, all or nothing:
        /// DOC_INFO with its revision and version rows (DOC_INFO_REV, DOC_INFO_VER; REV_NO_INDEX is the revision), the
        /// correspondence (DOC_CORRESPONDENCE) if INPUT_DOC_CORRESPONDENCE has a row, its recipients (a "+GROUP" one, or a
        /// +GROUP that MAIL_TO or MAIL_CC names, becomes a row per member of the group), the link to the correspondence it
        /// replies to (ADDITIONAL_VALUES.PARENT_CORR_ID), the custom property values (OBJECT_ID = the new IDOC_ID) and the
        /// life cycle history. bFileTransitState: the document's file is still to come (uploaded by ManageFile or the upload
        /// manager into the FILE_ID reserved here, in FILE_INDEX with FILE_COMPOSITION). bReturnIds: INPUT_MAIN gets
        /// IDOC_ID, FILE_ID and CORR_ID of the new rows. Failure with the error text, and nothing written.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus AddDocument(ref DataSet oDs, out string sErr, bool bFileTransitState, bool bReturnIds)
        {
            sErr = string.Empty;
            try
            {
                DataRow oMain = oDs.Tables[GatewaySchema.INPUT_MAIN].Rows[0];
                List<string> lstSql = new List<string>();
                List<object[]> lstValues = new List<object[]>();
                int iDocId = 0, iFileId = 0, iCorrId = 0;
                if (oTools.GetNextID("NEXT_DOC_ID", "SYS_COUNTERS", ref iDocId, ref sErr) != 1)
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;

                Dictionary<string, object> oDoc = Values(oMain, "DOC_INFO");
                int iIntRevNo;
                int.TryParse(oMain["REV_NO_INDEX"].ToString(), out iIntRevNo);
                oDoc["IDOC_ID"] = iDocId;
                oDoc["CREATED_BY"] = oTools.LoginName;
                oDoc["INT_REV_NO"] = Math.Max(iIntRevNo, 0);
                oDoc["VERSION_NO"] = 0;
                DataSet oRevNo = null;
                if (oTools.Query("SELECT EXTERNAL_REV_NO FROM REV_SERIES_DTL_MSTR WHERE REV_SERIES_ID = @p0 AND INTERNAL_REV_NO = @p1",
                                 new object[] { Get(oDoc, "REV_SERIES_ID"), oDoc["INT_REV_NO"] }, ref oRevNo, ref sErr) != 1)
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                oDoc["REV_NO_VALUE"] = oDoc.ContainsKey("USER_REV_NO_VALUE") ? oDoc["USER_REV_NO_VALUE"] : oRevNo.Tables[0].Rows.Count > 0 ? oRevNo.Tables[0].Rows[0][0] : DBNull.Value;
                if (bFileTransitState)
                {
                    if (oTools.GetNextID("NEXT_FILE_ID", "SYS_COUNTERS", ref iFileId, ref sErr) != 1)
                        return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                    Insert(lstSql, lstValues, "FILE_INDEX", Values(oMain, "FILE_INDEX"), "FILE_ID", iFileId);
                    oDoc["FILE_ID"] = iFileId;
                }
                Insert(lstSql, lstValues, "DOC_INFO", oDoc);
                Insert(lstSql, lstValues, "DOC_INFO_REV", Subset(oDoc, "IDOC_ID", "INT_REV_NO", "VERSION_NO", "FILE_ID", "GENO_KEY", "ORDER_ID"));
                Insert(lstSql, lstValues, "DOC_INFO_VER", Subset(oDoc, "IDOC_ID", "INT_REV_NO", "VERSION_NO", "FILE_ID"));

                DataTable oCorrespondence = oDs.Tables[GatewaySchema.INPUT_DOC_CORRESPONDENCE];
                if (oCorrespondence != null && oCorrespondence.Rows.Count > 0)
                {
                    if (oTools.GetNextID("NEXT_CORR_ID", "SYS_COUNTERS", ref iCorrId, ref sErr) != 1)
                        return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                    Dictionary<string, object> oCorr = Values(oCorrespondence.Rows[0], "DOC_CORRESPONDENCE");
                    oCorr["CORR_ID"] = iCorrId;
                    oCorr["IDOC_ID"] = iDocId;
                    DataTable oAdditional = oDs.Tables["ADDITIONAL_VALUES"];
                    int iParentCorrId = 0;
                    if (oAdditional != null && oAdditional.Rows.Count > 0)
                    {
                        foreach (KeyValuePair<string, object> oValue in Values(oAdditional.Rows[0], "DOC_CORRESPONDENCE"))
                            oCorr[oValue.Key] = oValue.Value;
                        int.TryParse(oAdditional.Rows[0]["PARENT_CORR_ID"].ToString(), out iParentCorrId);
                    }
                    Insert(lstSql, lstValues, "DOC_CORRESPONDENCE", oCorr);
                    if (AddRecipients(lstSql, lstValues, oDs.Tables[GatewaySchema.CORRESPONDENCE_RECIPIENTS], oCorrespondence.Rows[0], iCorrId, ref sErr) != 1)
                        return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                    if (iParentCorrId > 0)
                        Link(lstSql, lstValues, iParentCorrId, iCorrId);
                }
                AddCustomValues(lstSql, lstValues, oDs.Tables[GatewaySchema.DOCUMENT_CUSTOM_PROPERTY], iDocId);
                DataTable oHistory = oDs.Tables["DOC_LCS_HISTORY"];
                if (oHistory != null)
                    foreach (DataRow oRow in oHistory.Rows)
                    {
                        Dictionary<string, object> oStep = Values(oRow, "DOC_LCS_HISTORY");
                        oStep["IDOC_ID"] = iDocId;
                        oStep["LCS_CODE"] = Get(oDoc, "LCS_CODE");
                        oStep["CHANGED_BY"] = oTools.LoginName;
                        oStep["CHANGED_ON"] = DateTime.Now;
                        Insert(lstSql, lstValues, "DOC_LCS_HISTORY", oStep);
                    }

                if (oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr) != 1)
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                if (bReturnIds)
                {
                    DataTable oInput = oDs.Tables[GatewaySchema.INPUT_MAIN];
                    foreach (string sColumn in new[] { "IDOC_ID", "FILE_ID", "CORR_ID" })
                        if (!oInput.Columns.Contains(sColumn))
                            oInput.Columns.Add(sColumn, typeof(string));
                    oMain["IDOC_ID"] = iDocId;
                    oMain["FILE_ID"] = iFileId;
                    oMain["CORR_ID"] = iCorrId;
                    oInput.AcceptChanges();
                }
                return NucleusEnumerators.ReturnCode_Nucleus.Success;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
        }

        /// <summary>The empty input of UpdateDocument: the tables of AddDocument without ADDITIONAL_VALUES and
        /// DOC_LCS_HISTORY (rows name their document by IDOC_ID). 1.</summary>
        public int GetSchemaUpdateDocument(ref DataSet oDs, ref string sErr)
        {
            oDs = DocumentSchema(false);
            return 1;
        }

        /// <summary>
        /// Writes the changes of oDs (schema of GetSchemaUpdateDocument) to document INPUT_MAIN.IDOC_ID in one transaction:
        /// the values given in INPUT_MAIN and INPUT_DOC_CORRESPONDENCE ("" empties a value, a value left unset stays); the
        /// recipients as AddDocument writes them, in place of the old ones (a group whose rows are not given is taken from
        /// the +GROUP entries of MAIL_TO and MAIL_CC); the custom property values, when rows are given, in place of the old
        /// ones. bReserved: false in every call. 1, or -1 with the error text and nothing changed.
        /// </summary>
        public int UpdateDocument(ref DataSet oDs, ref string sErr, bool bReserved)
        {
            try
            {
                DataRow oMain = oDs.Tables[GatewaySchema.INPUT_MAIN].Rows[0];
                int iDocId = Convert.ToInt32(oMain["IDOC_ID"]);
                List<string> lstSql = new List<string>();
                List<object[]> lstValues = new List<object[]>();
                Dictionary<string, object> oDoc = Values(oMain, "DOC_INFO");
                oDoc.Remove("IDOC_ID");
                Update(lstSql, lstValues, "DOC_INFO", oDoc, "IDOC_ID", iDocId);
                Dictionary<string, object> oRev = Subset(oDoc, "GENO_KEY", "ORDER_ID");
                if (oRev.Count > 0)
                    Update(lstSql, lstValues, "DOC_INFO_REV", oRev, "IDOC_ID", iDocId);

                DataTable oCorrespondence = oDs.Tables[GatewaySchema.INPUT_DOC_CORRESPONDENCE];
                if (oCorrespondence.Rows.Count > 0)
                {
                    DataSet oCurrent = null;
                    if (oTools.Query("SELECT CORR_ID, MAIL_TO, MAIL_CC FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0", new object[] { iDocId }, ref oCurrent, ref sErr) != 1)
                        return -1;
                    if (oCurrent.Tables[0].Rows.Count == 0)
                    {
                        sErr = "Document " + iDocId + " is not a correspondence.";
                        return -1;
                    }
                    DataRow oCorrRow = oCorrespondence.Rows[0];
                    int iCorrId = Convert.ToInt32(oCurrent.Tables[0].Rows[0]["CORR_ID"]);
                    Dictionary<string, object> oCorr = Values(oCorrRow, "DOC_CORRESPONDENCE");
                    oCorr.Remove("IDOC_ID");
                    Update(lstSql, lstValues, "DOC_CORRESPONDENCE", oCorr, "CORR_ID", iCorrId);
                    foreach (string sColumn in new[] { "MAIL_TO", "MAIL_CC" })
                        if (oCorrRow[sColumn] == DBNull.Value)
                            oCorrRow[sColumn] = oCurrent.Tables[0].Rows[0][sColumn];
                    lstSql.Add("DELETE FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = @p0");
                    lstValues.Add(new object[] { iCorrId });
                    if (AddRecipients(lstSql, lstValues, oDs.Tables[GatewaySchema.CORRESPONDENCE_RECIPIENTS], oCorrRow, iCorrId, ref sErr) != 1)
                        return -1;
                }
                DataTable oCustom = oDs.Tables[GatewaySchema.DOCUMENT_CUSTOM_PROPERTY];
                if (oCustom.Rows.Count > 0)
                {
                    lstSql.Add("DELETE FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID = @p0");
                    lstValues.Add(new object[] { iDocId });
                    AddCustomValues(lstSql, lstValues, oCustom, iDocId);
                }
                return oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr);
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Releases the documents of INPUT_MAIN (schema of RELEASE_DOC): DOC_INFO.IS_RELEASED 1, the
        /// correspondence is sent. 1, or -1 with the error text.</summary>
        public int ReleaseDocs(ref DataSet oDs, ref string sErr)
        {
            DataTable oInput = oDs.Tables[GatewaySchema.INPUT_MAIN];
            return oTools.Execute(oInput.Rows.Cast<DataRow>().Select(o => "UPDATE DOC_INFO SET IS_RELEASED = 1 WHERE IDOC_ID = @p0").ToArray(),
                                  oInput.Rows.Cast<DataRow>().Select(o => new object[] { Convert.ToInt32(o["IDOC_ID"]) }).ToArray(), ref sErr);
        }

        /// <summary>
        /// Deletes the documents of INPUT_MAIN (schema of Delete) with everything that belongs to them: revisions and
        /// versions, the correspondence with its recipients and links, associated files, references from and to it,
        /// custom values, workflow, rights and requests; their FILE_INDEX rows and stored files. Undoes AddDocument when
        /// the file can't be saved. INT_REV_NO: the revision (a correspondence has one; the document goes).
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus DeleteDocument(ref DataSet oDs, ref string sErr)
        {
            const string sFiles = "SELECT FILE_ID FROM (" + sDocumentFiles + ") D WHERE IDOC_ID = @p0";
            const string sCorr = "SELECT CORR_ID FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0";
            string[] sDelete = {
                "DELETE FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID IN (" + sCorr + ")",
                "DELETE FROM CORRESPONDENCE_LINK WHERE PARENT_CORR_ID IN (" + sCorr + ") OR REPLY_CORR_ID IN (" + sCorr + ")",
                "DELETE FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0",
                "DELETE FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID = @p0",
                "DELETE FROM DOC_REF_DOC WHERE IDOC_ID = @p0 OR REF_IDOC_ID = @p0",
                "DELETE FROM DOC_WORKFLOW WHERE IDOC_ID = @p0",
                "DELETE FROM DOC_LCS_HISTORY WHERE IDOC_ID = @p0",
                "DELETE FROM PERSONAL_FOLDER_DOCS WHERE IDOC_ID = @p0",
                "DELETE FROM REPLICATION_REQUEST WHERE IDOC_ID = @p0",
                "DELETE FROM OBJECT_RIGHTS WHERE OBJECT_TYPE = " + (int)NucleusEnumerators.Nucleus_Objects.Document + " AND OBJECT_ID = @p0",
                "DELETE FROM FILE_INDEX WHERE FILE_ID IN (" + sFiles + ")",
                "DELETE FROM DOC_INFO_ASSO WHERE LINK_OBJECT_ID = @p0",
                "DELETE FROM DOC_INFO_VER WHERE IDOC_ID = @p0",
                "DELETE FROM DOC_INFO_REV WHERE IDOC_ID = @p0",
                "DELETE FROM DOC_INFO WHERE IDOC_ID = @p0" };
            try
            {
                foreach (DataRow oRow in oDs.Tables[GatewaySchema.INPUT_MAIN].Rows)
                {
                    object[] oDocId = { Convert.ToInt32(oRow["IDOC_ID"]) };
                    DataSet oFiles = null;
                    if (oTools.Query(sFiles, oDocId, ref oFiles, ref sErr) != 1
                        || oTools.Execute(sDelete, sDelete.Select(o => oDocId).ToArray(), ref sErr) != 1)
                        return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                    foreach (DataRow oFile in oFiles.Tables[0].Rows)
                        if (oFile["FILE_ID"] != DBNull.Value)
                            File.Delete(FileManager.FileManager.StoredFile(oTools, Convert.ToInt32(oFile["FILE_ID"])));
                }
                return NucleusEnumerators.ReturnCode_Nucleus.Success;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
        }

        /// <summary>
        /// Files an uploaded file (cFileManager.UploadFile: sFileUrl) under FILE_ID iFileId, the id AddDocument reserved,
        /// as sOriginalName (or sFileName); with iFileId 0 the uploaded file keeps its own id, which iFileId gets.
        /// sSourcePath, iVersionNo: where it came from and its version (0; the store keeps one).
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus ManageFile(ref int iFileId, string sFileName, string sFileUrl, string sSourcePath, int iVersionNo, ref string sErr, string sOriginalName)
        {
            try
            {
                int iUploadedId = Convert.ToInt32(Path.GetFileName(new Uri(sFileUrl).LocalPath));
                string sName = string.IsNullOrEmpty(sOriginalName) ? sFileName : sOriginalName;
                List<string> lstSql = new List<string>();
                List<object[]> lstValues = new List<object[]>();
                if (iFileId > 0 && iFileId != iUploadedId)
                {
                    File.Copy(FileManager.FileManager.StoredFile(oTools, iUploadedId), FileManager.FileManager.StoredFile(oTools, iFileId), true);
                    lstSql.Add("DELETE FROM FILE_INDEX WHERE FILE_ID = @p0");
                    lstValues.Add(new object[] { iUploadedId });
                }
                else
                    iFileId = iUploadedId;
                lstSql.Add("UPDATE FILE_INDEX SET ORIGINAL_F_NAME = @p1, FILE_TYPE = @p2 WHERE FILE_ID = @p0");
                lstValues.Add(new object[] { iFileId, sName, Path.GetExtension(sName) });
                if (oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr) != 1)
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                if (iFileId != iUploadedId)
                    File.Delete(FileManager.FileManager.StoredFile(oTools, iUploadedId));
                return NucleusEnumerators.ReturnCode_Nucleus.Success;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
        }

        /// <summary>The recipient rows of correspondence iCorrId to insert: the given rows, a "+GROUP" one as a row per
        /// active member of the group (GROUP_ID, GROUP_NAME); the members of a +GROUP in MAIL_TO (To) or MAIL_CC (Cc) that
        /// no given row stands for; a login once per To or Cc. -1 with the error text for a group that does not exist.</summary>
        int AddRecipients(List<string> lstSql, List<object[]> lstValues, DataTable oGiven, DataRow oCorrespondence, int iCorrId, ref string sErr)
        {
            DataSet oGroups = null;
            if (oTools.Query("SELECT G.GROUP_CODE, G.GROUP_DESC, U.LOGIN_NAME FROM USER_GROUP_MSTR G LEFT JOIN USERS_IN_GROUP UIG ON UIG.GROUP_CODE = G.GROUP_CODE " +
                             "LEFT JOIN USER_MSTR U ON U.LOGIN_NAME = UIG.LOGIN_NAME AND U.USERDISABLED = 0 ORDER BY U.LOGIN_NAME", new object[0], ref oGroups, ref sErr) != 1)
                return -1;
            List<Dictionary<string, object>> lstRows = new List<Dictionary<string, object>>();
            foreach (DataRow oRow in oGiven.Rows)
            {
                Dictionary<string, object> oRecipient = Values(oRow, "CORRESPONDENCE_RECIPIENTS");
                string sRecipient = Get(oRecipient, "RECIPIENTS").ToString().Trim();
                int iType = Convert.ToInt32(Get(oRecipient, "RECIPIENTS_TYPE") == DBNull.Value ? 0 : oRecipient["RECIPIENTS_TYPE"]);
                if (sRecipient.StartsWith("+"))
                {
                    if (!AddMembers(lstRows, oGroups.Tables[0], sRecipient.Substring(1).Trim(), iType, Get(oRecipient, "GROUP_TYPE"), ref sErr))
                        return -1;
                    continue;
                }
                DataRow[] oGroup = oGroups.Tables[0].Select("GROUP_CODE = " + (Get(oRecipient, "GROUP_ID") == DBNull.Value ? -1 : oRecipient["GROUP_ID"]));
                if (oGroup.Length > 0)
                    oRecipient["GROUP_NAME"] = oGroup[0]["GROUP_DESC"];
                oRecipient["RECIPIENTS"] = sRecipient;
                oRecipient["RECIPIENTS_TYPE"] = iType;
                lstRows.Add(oRecipient);
            }
            for (int iType = 0; iType < 2; iType++)
                foreach (string sEntry in oCorrespondence[iType == 0 ? "MAIL_TO" : "MAIL_CC"].ToString().Split(';', ','))
                {
                    string sGroup = sEntry.Trim().TrimStart('+').Trim();
                    if (sEntry.Trim().StartsWith("+") && !lstRows.Exists(o => (int)o["RECIPIENTS_TYPE"] == iType && string.Equals(Get(o, "GROUP_NAME").ToString(), sGroup, StringComparison.OrdinalIgnoreCase))
                        && !AddMembers(lstRows, oGroups.Tables[0], sGroup, iType, DBNull.Value, ref sErr))
                        return -1;
                }
            HashSet<string> oListed = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (Dictionary<string, object> oRecipient in lstRows)
                if (oListed.Add(oRecipient["RECIPIENTS_TYPE"] + ":" + oRecipient["RECIPIENTS"]))
                    Insert(lstSql, lstValues, "CORRESPONDENCE_RECIPIENTS", oRecipient, "CORR_ID", iCorrId);
            return 1;
        }

        /// <summary>A recipient row (To for iType 0, Cc for 1) for each active member of group sGroup (oGroups: GROUP_CODE,
        /// GROUP_DESC, LOGIN_NAME). False with the error text if there is no such group.</summary>
        static bool AddMembers(List<Dictionary<string, object>> lstRows, DataTable oGroups, string sGroup, int iType, object oGroupType, ref string sErr)
        {
            DataRow[] oMembers = oGroups.Select("GROUP_DESC = '" + sGroup.Replace("'", "''") + "'");
            if (oMembers.Length == 0)
            {
                sErr = "The group " + sGroup + " does not exist.";
                return false;
            }
            foreach (DataRow oMember in oMembers.Where(o => o["LOGIN_NAME"] != DBNull.Value))
                lstRows.Add(new Dictionary<string, object> { { "RECIPIENTS_TYPE", iType }, { "RECIPIENTS", oMember["LOGIN_NAME"] }, { "READ_STATUS", 0 },
                    { "RECIPIENTS_MODE", (int)NucleusEnumerators.DocCorrEnum.RecipientMode.NUCLEUS_REGISTER_GROUP },
                    { "GROUP_TYPE", oGroupType == DBNull.Value ? (int)NucleusEnumerators.GroupType.To : oGroupType },
                    { "GROUP_ID", oMember["GROUP_CODE"] }, { "GROUP_NAME", oMember["GROUP_DESC"] } });
            return true;
        }

        /// <summary>The custom property values of oCustom as CUSTOM_OBJECT_CHAR_DETAILS rows of document iDocId.</summary>
        void AddCustomValues(List<string> lstSql, List<object[]> lstValues, DataTable oCustom, int iDocId)
        {
            foreach (DataRow oRow in oCustom.Rows)
            {
                Dictionary<string, object> oValue = Values(oRow, "CUSTOM_OBJECT_CHAR_DETAILS");
                oValue["OBJECT_ID"] = iDocId;
                Insert(lstSql, lstValues, "CUSTOM_OBJECT_CHAR_DETAILS", oValue);
            }
        }

        /// <summary>
        /// The values of oRow for the columns that table sTable has, converted to the table's column types; "" is NULL, an
        /// unset value (DBNull) is left out.
        /// </summary>
        Dictionary<string, object> Values(DataRow oRow, string sTable)
        {
            DataTable oColumns;
            lock (oTableColumns)
                if (!oTableColumns.TryGetValue(sTable, out oColumns))
                {
                    DataSet oDs = null;
                    string sErr = string.Empty;
                    if (oTools.Query("SELECT * FROM " + sTable + " LIMIT 0", new object[0], ref oDs, ref sErr) != 1)
                        throw new ApplicationException(sErr);
                    oTableColumns[sTable] = oColumns = oDs.Tables[0];
                }
            Dictionary<string, object> oValues = new Dictionary<string, object>();
            foreach (DataColumn oColumn in oRow.Table.Columns)
            {
                object oValue = oRow[oColumn];
                if (!oColumns.Columns.Contains(oColumn.ColumnName) || oValue == DBNull.Value)
                    continue;
                Type oType = oColumns.Columns[oColumn.ColumnName].DataType;
                DateTime dtValue;
                if (oValue.ToString().Trim().Length == 0)
                    oValues[oColumn.ColumnName] = DBNull.Value;
                else if (oType == typeof(DateTime))
                    oValues[oColumn.ColumnName] = DateTime.TryParse(oValue.ToString(), CultureInfo.CurrentCulture, DateTimeStyles.None, out dtValue) ? dtValue
                                                  : DateTime.Parse(oValue.ToString(), CultureInfo.InvariantCulture);
                else
                    oValues[oColumn.ColumnName] = Convert.ChangeType(oType == typeof(string) ? oValue : oValue.ToString().Trim(), oType, CultureInfo.InvariantCulture);
            }
            return oValues;
        }

        static object Get(Dictionary<string, object> oValues, string sColumn)
        {
            object oValue;
            return oValues.TryGetValue(sColumn, out oValue) ? oValue : DBNull.Value;
        }

        static Dictionary<string, object> Subset(Dictionary<string, object> oValues, params string[] sColumns)
        {
            return sColumns.Where(oValues.ContainsKey).ToDictionary(o => o, o => oValues[o]);
        }

        /// <summary>An INSERT of oValues (and of sKey = oKey, when given) into sTable.</summary>
        internal static void Insert(List<string> lstSql, List<object[]> lstValues, string sTable, Dictionary<string, object> oValues, string sKey = null, object oKey = null)
        {
            if (sKey != null)
                oValues[sKey] = oKey;
            lstSql.Add("INSERT INTO " + sTable + " (" + string.Join(", ", oValues.Keys) + ") VALUES (" +
                       string.Join(", ", oValues.Keys.Select((o, i) => "@p" + i)) + ")");
            lstValues.Add(oValues.Values.ToArray());
        }

        /// <summary>An UPDATE of sTable setting oValues where sKey = oKey (nothing when there are no values).</summary>
        static void Update(List<string> lstSql, List<object[]> lstValues, string sTable, Dictionary<string, object> oValues, string sKey, object oKey)
        {
            if (oValues.Count == 0)
                return;
            lstSql.Add("UPDATE " + sTable + " SET " + string.Join(", ", oValues.Keys.Select((o, i) => o + " = @p" + i)) + " WHERE " + sKey + " = @p" + oValues.Count);
            lstValues.Add(oValues.Values.Concat(new[] { oKey }).ToArray());
        }

        #endregion

        #region |Links|

        /// <summary>The empty input of LinkCorrespondence: INPUT_MAIN with PROCESS_ID, PARENT_CORR_ID and REPLY_CORR_ID.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchemaLinkCorrespondence(ref DataSet oDs, out string sErr)
        {
            sErr = string.Empty;
            oDs = new DataSet();
            AddTable(oDs, GatewaySchema.INPUT_MAIN, "PROCESS_ID", "PARENT_CORR_ID", "REPLY_CORR_ID");
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>Links each reply or forward REPLY_CORR_ID of INPUT_MAIN to the correspondence PARENT_CORR_ID it answers
        /// or passes on (CORRESPONDENCE_LINK; a link that exists stays as it is).</summary>
        public NucleusEnumerators.ReturnCode_Nucleus LinkCorrespondence(ref DataSet oDs, out string sErr)
        {
            sErr = string.Empty;
            List<string> lstSql = new List<string>();
            List<object[]> lstValues = new List<object[]>();
            try
            {
                foreach (DataRow oRow in oDs.Tables[GatewaySchema.INPUT_MAIN].Rows)
                    Link(lstSql, lstValues, Convert.ToInt32(oRow["PARENT_CORR_ID"]), Convert.ToInt32(oRow["REPLY_CORR_ID"]));
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return NucleusEnumerators.ReturnCode_Nucleus.Failure;
            }
            return oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr) == 1 ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        static void Link(List<string> lstSql, List<object[]> lstValues, int iParentCorrId, int iReplyCorrId)
        {
            lstSql.Add("INSERT INTO CORRESPONDENCE_LINK (PARENT_CORR_ID, REPLY_CORR_ID) VALUES (@p0, @p1) ON CONFLICT DO NOTHING");
            lstValues.Add(new object[] { iParentCorrId, iReplyCorrId });
        }

        /// <summary>The empty input of DeLinkDocument: INPUT_MAIN with PROCESS_ID, REF_IDOC_ID, REF_INT_REV_NO, IDOC_ID and
        /// INT_REV_NO.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchemaDelinkDocument(ref DataSet oDs, ref string sErr)
        {
            oDs = new DataSet();
            AddTable(oDs, GatewaySchema.INPUT_MAIN, "PROCESS_ID", "REF_IDOC_ID", "REF_INT_REV_NO", "IDOC_ID", "INT_REV_NO");
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>Removes the references of INPUT_MAIN: document IDOC_ID no longer refers to revision REF_INT_REV_NO of
        /// document REF_IDOC_ID (DOC_REF_DOC).</summary>
        public NucleusEnumerators.ReturnCode_Nucleus DeLinkDocument(ref DataSet oDs, ref string sErr)
        {
            DataTable oInput = oDs.Tables[GatewaySchema.INPUT_MAIN];
            return oTools.Execute(oInput.Rows.Cast<DataRow>().Select(o => "DELETE FROM DOC_REF_DOC WHERE IDOC_ID = @p0 AND REF_IDOC_ID = @p1 AND COALESCE(REF_INT_REV_NO, 0) = @p2").ToArray(),
                                  oInput.Rows.Cast<DataRow>().Select(o => new object[] { Convert.ToInt32(o["IDOC_ID"]), Convert.ToInt32(o["REF_IDOC_ID"]), Convert.ToInt32(o["REF_INT_REV_NO"]) }).ToArray(),
                                  ref sErr) == 1 ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        #endregion

        #region |Details|

        // the tables of a document's details, in this order after the ones asked for
        static readonly string[] sDetailTables = { "DOC_INFO", "DOC_CORRESPONDENCE", "CORR_RECIPIENTS", "ASSO_ATTACHMENT", "DOC_REFERENCES",
                                                   "CORRESPONDENCE_LINK", "DOC_INFO_REV", "DOC_INFO_VER", "CUSTOM_PROPERTIES" };
        static readonly string[] sDetailQueries = {
            "SELECT DI.*, OM.ORDER_NO, G.GENEALOGY_STRING, FI.ORIGINAL_F_NAME, FI.FILE_TYPE FROM DOC_INFO DI LEFT JOIN ORDER_MASTER OM ON OM.ORDER_ID = DI.ORDER_ID " +
                "LEFT JOIN GENEALOGY G ON G.GENO_KEY = DI.GENO_KEY LEFT JOIN FILE_INDEX FI ON FI.FILE_ID = DI.FILE_ID WHERE DI.IDOC_ID = @p0",
            "SELECT * FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0",
            "SELECT CR.* FROM CORRESPONDENCE_RECIPIENTS CR INNER JOIN DOC_CORRESPONDENCE DC ON DC.CORR_ID = CR.CORR_ID WHERE DC.IDOC_ID = @p0 ORDER BY CR.RECIPIENTS_TYPE, CR.RECIPIENTS",
            "SELECT DIA.*, FI.ORIGINAL_F_NAME, FI.FILE_TYPE, DI.REV_NO_VALUE, DIA.LINK_OBJECT_ID AS MAIN_IDOC_ID FROM DOC_INFO_ASSO DIA " +
                "LEFT JOIN FILE_INDEX FI ON FI.FILE_ID = DIA.FILE_ID LEFT JOIN DOC_INFO DI ON DI.IDOC_ID = DIA.LINK_OBJECT_ID WHERE DIA.LINK_OBJECT_ID = @p0 ORDER BY DIA.DOC_ID_ASSO",
            "SELECT DRD.REF_IDOC_ID, DRD.REF_INT_REV_NO, DRD.REF_VERSION_NO, DRD.IDOC_ID AS MAIN_IDOC_ID, RD.DOC_NO, RD.REV_NO_VALUE, " +
                "COALESCE(V.FILE_ID, RD.FILE_ID) AS FILE_ID, FI.ORIGINAL_F_NAME, FI.FILE_TYPE FROM DOC_REF_DOC DRD INNER JOIN DOC_INFO RD ON RD.IDOC_ID = DRD.REF_IDOC_ID " +
                "LEFT JOIN DOC_INFO_VER V ON V.IDOC_ID = DRD.REF_IDOC_ID AND V.INT_REV_NO = DRD.REF_INT_REV_NO AND V.VERSION_NO = DRD.REF_VERSION_NO " +
                "LEFT JOIN FILE_INDEX FI ON FI.FILE_ID = COALESCE(V.FILE_ID, RD.FILE_ID) WHERE DRD.IDOC_ID = @p0 ORDER BY RD.DOC_NO",
            "SELECT L.* FROM CORRESPONDENCE_LINK L INNER JOIN DOC_CORRESPONDENCE DC ON DC.CORR_ID IN (L.PARENT_CORR_ID, L.REPLY_CORR_ID) WHERE DC.IDOC_ID = @p0",
            "SELECT * FROM DOC_INFO_REV WHERE IDOC_ID = @p0 ORDER BY INT_REV_NO, VERSION_NO",
            "SELECT * FROM DOC_INFO_VER WHERE IDOC_ID = @p0 ORDER BY INT_REV_NO, VERSION_NO",
            "SELECT * FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID = @p0 ORDER BY CHAR_FIELD" };

        /// <summary>
        /// The details of document iDocId: every table of the details (DOC_INFO with ORDER_NO, GENEALOGY_STRING and its
        /// file's ORIGINAL_F_NAME and FILE_TYPE; DOC_CORRESPONDENCE; CORR_RECIPIENTS; ASSO_ATTACHMENT, the associated files
        /// with ORIGINAL_F_NAME, REV_NO_VALUE and MAIN_IDOC_ID; DOC_REFERENCES, the documents it refers to with DOC_NO,
        /// FILE_ID of the revision referred to, ORIGINAL_F_NAME, REV_NO_VALUE, MAIN_IDOC_ID; CORRESPONDENCE_LINK;
        /// DOC_INFO_REV; DOC_INFO_VER; CUSTOM_PROPERTIES), the ones that lstProperties asks for filled and first, in the
        /// order asked (All: all of them; ID: DOC_INFO; CorrRecepients: CORR_RECIPIENTS; Relationship_Structure: the
        /// attachments, references and links; NotForm_DocumentReferences: DOC_REFERENCES), the others empty after them.
        /// iIntRevNo: the revision (a correspondence has one).
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetDocumentDetails(int iDocId, int iIntRevNo, List<NucleusEnumerators.Document.DocumentProperties> lstProperties, ref DataSet oDs, ref string sErr)
        {
            List<string> lstAsked = new List<string>();
            foreach (NucleusEnumerators.Document.DocumentProperties eProperty in lstProperties)
                switch (eProperty)
                {
                    case NucleusEnumerators.Document.DocumentProperties.All: lstAsked.AddRange(sDetailTables); break;
                    case NucleusEnumerators.Document.DocumentProperties.ID: lstAsked.Add("DOC_INFO"); break;
                    case NucleusEnumerators.Document.DocumentProperties.CorrRecepients: lstAsked.Add("CORR_RECIPIENTS"); break;
                    case NucleusEnumerators.Document.DocumentProperties.ASSO_ATTACHMENT: lstAsked.Add("ASSO_ATTACHMENT"); break;
                    case NucleusEnumerators.Document.DocumentProperties.Relationship_Structure: lstAsked.AddRange(new[] { "ASSO_ATTACHMENT", "DOC_REFERENCES", "CORRESPONDENCE_LINK" }); break;
                    default: lstAsked.Add("DOC_REFERENCES"); break;
                }
            oDs = new DataSet();
            foreach (string sTable in lstAsked.Concat(sDetailTables).Distinct())
            {
                // a table not asked for comes with its columns only
                DataSet oDetail = null;
                if (oTools.Query(sDetailQueries[Array.IndexOf(sDetailTables, sTable)] + (lstAsked.Contains(sTable) ? "" : " LIMIT 0"), new object[] { iDocId }, ref oDetail, ref sErr) != 1)
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                DataTable oTable = oDetail.Tables[0];
                oDetail.Tables.Remove(oTable);
                oTable.TableName = sTable;
                oDs.Tables.Add(oTable);
            }
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>GetDocumentDetails for the callers that pass the error as out (C# cannot overload on ref and out alone,
        /// so this one takes the document id as long).</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetDocumentDetails(long iDocId, int iIntRevNo, List<NucleusEnumerators.Document.DocumentProperties> lstProperties, ref DataSet oDs, out string sErr)
        {
            sErr = string.Empty;
            return GetDocumentDetails((int)iDocId, iIntRevNo, lstProperties, ref oDs, ref sErr);
        }

        #endregion
    }
}
