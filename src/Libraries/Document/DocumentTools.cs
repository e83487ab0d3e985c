#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Nucleus_GateWay;
using Shared;
using WSecurity;

#endregion

namespace Document
{
    /// <summary>The document module's calls on documents and correspondence.</summary>
    public class DocumentTools
    {
        /// <summary>How AddReferenceForCorres finds the documents a correspondence refers to: chosen among the stored
        /// documents (Wrench), or a new document made of a file (Customized).</summary>
        public enum ReferenceAddType { Wrench, Customized }

        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public DocumentTools(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Properties|

        /// <summary>The details are loaded to show the document to the user: DocumentDetailsLoad then marks a
        /// correspondence read by the signed-in user if the user is one of its recipients (read tracking).</summary>
        public bool bFromDocDetailsLoad { get; set; }

        /// <summary>The form that calls: the owner of the dialogs shown.</summary>
        public Form FrmCalledFrom { get; set; }

        /// <summary>Get_Documents lists every stored document (else only correspondence).</summary>
        public bool bIsWrench { get; set; }

        #endregion

        #region |Details|

        /// <summary>
        /// The details of document iDocId in oDs.Tables[0] (one row, none for an unknown id): every column of DOC_INFO
        /// and, for a correspondence, of DOC_CORRESPONDENCE; ORIGINAL_F_NAME and FILE_TYPE of its file, ORDER_NO of its
        /// project, GENEALOGY_STRING of its genealogy. 1, or -1 with the error text.
        /// </summary>
        public int DocumentDetailsLoad(int iDocId, ref DataSet oDs, ref string sErr)
        {
            if (oTools.Query("SELECT DI.*, DC.*, FI.ORIGINAL_F_NAME, FI.FILE_TYPE, OM.ORDER_NO, G.GENEALOGY_STRING FROM DOC_INFO DI " +
                             "LEFT JOIN DOC_CORRESPONDENCE DC ON DC.IDOC_ID = DI.IDOC_ID LEFT JOIN FILE_INDEX FI ON FI.FILE_ID = DI.FILE_ID " +
                             "LEFT JOIN ORDER_MASTER OM ON OM.ORDER_ID = DI.ORDER_ID LEFT JOIN GENEALOGY G ON G.GENO_KEY = DI.GENO_KEY " +
                             "WHERE DI.IDOC_ID = @p0", new object[] { iDocId }, ref oDs, ref sErr) != 1)
                return -1;
            if (bFromDocDetailsLoad && oDs.Tables[0].Rows.Count > 0 && oDs.Tables[0].Rows[0]["CORR_ID"] != DBNull.Value)
            {
                DataSet oRead = null;
                if (oTools.Query("UPDATE CORRESPONDENCE_RECIPIENTS SET READ_STATUS = 1, READ_ON = LOCALTIMESTAMP(0) " +
                                 "WHERE CORR_ID = @p0 AND RECIPIENTS = @p1 AND READ_ON IS NULL",
                                 new object[] { oDs.Tables[0].Rows[0]["CORR_ID"], oTools.LoginName }, ref oRead, ref sErr) != 1)
                    return -1;
            }
            return 1;
        }

        /// <summary>DocumentDetailsLoad for the callers that pass the DataSet and the error as out (C# cannot overload
        /// on ref and out alone, so this one takes the document id as long).</summary>
        public int DocumentDetailsLoad(long iDocId, out DataSet oDs, out string sErr)
        {
            oDs = null;
            sErr = string.Empty;
            return DocumentDetailsLoad((int)iDocId, ref oDs, ref sErr);
        }

        #endregion

        #region |Workflow|

        /// <summary>
        /// Hands document iDocId to the workflow team of its genealogy (DP_LEVEL_DOC.WORK_FLOW_TEAM_ID) for review and
        /// approval: a DOC_WORKFLOW row, WF_STATUS 1 if bStart (started at once), else 0 (assigned, for the team to
        /// start). 1, or -1 with the error text (also when the genealogy has no team).
        /// </summary>
        public int AssignWorkflow(int iDocId, bool bStart, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT DL.WORK_FLOW_TEAM_ID FROM DOC_INFO DI INNER JOIN DP_LEVEL_DOC DL ON DL.GENO_KEY = DI.GENO_KEY " +
                             "WHERE DI.IDOC_ID = @p0 AND DL.WORK_FLOW_TEAM_ID IS NOT NULL", new object[] { iDocId }, ref oDs, ref sErr) != 1)
                return -1;
            if (oDs.Tables[0].Rows.Count == 0)
            {
                sErr = "No workflow team is set for the genealogy of document " + iDocId + ".";
                return -1;
            }
            if (oTools.Query("INSERT INTO DOC_WORKFLOW (IDOC_ID, WF_TEAM_ID, ASSIGNED_BY, ASSIGNED_ON, WF_STATUS) VALUES (@p0, @p1, @p2, LOCALTIMESTAMP(0), @p3)",
                             new object[] { iDocId, oDs.Tables[0].Rows[0]["WORK_FLOW_TEAM_ID"], oTools.LoginName, bStart ? 1 : 0 }, ref oDs, ref sErr) != 1)
                return -1;
            return 1;
        }

        #endregion

        #region |Templates and title block|

        /// <summary>
        /// The HTML body templates of correspondence (CORR_TEMPLATE_MSTR) for genealogy iGenoKey (all for 0): oDs.Tables[0]
        /// TEMPLATE_ID, TEMPLATE_NAME, EXT_FILE_ID (its file in the file store), GENO_KEY, ORDER_ID (0: any project) and
        /// TEMPLATE_TYPE: 'Common', 'Project Dependent' (project iOrderId's) or 'Other Project Dependent'. 1, or -1.
        /// </summary>
        public int GetTemplatesInfoCorrespondence(int iOrderId, int iGenoKey, ref DataSet oDs, ref string sErr)
        {
            return oTools.Query("SELECT TEMPLATE_ID, TEMPLATE_NAME, EXT_FILE_ID, GENO_KEY, COALESCE(ORDER_ID, 0) AS ORDER_ID, " +
                                "CASE WHEN ORDER_ID IS NULL THEN 'Common' WHEN ORDER_ID = @p0 THEN 'Project Dependent' ELSE 'Other Project Dependent' END AS TEMPLATE_TYPE " +
                                "FROM CORR_TEMPLATE_MSTR WHERE @p1 <= 0 OR GENO_KEY = @p1 ORDER BY TEMPLATE_NAME", new object[] { iOrderId, iGenoKey }, ref oDs, ref sErr);
        }

        /// <summary>
        /// Fills the title block of document iDocId's HTML file at sPath (a file made from a template): each {FIELD} that
        /// names a property of the document (a DOC_INFO or DOC_CORRESPONDENCE column, ORDER_NO, GENEALOGY_STRING, a custom
        /// property CHAR_xx) becomes its value, in the file and in the file store. bUpdated: something was filled.
        /// </summary>
        public int UpdateTitleBlockForCorrespondence(int iDocId, string sPath, out bool bUpdated, out string sErr)
        {
            bUpdated = false;
            sErr = string.Empty;
            try
            {
                string sText = File.ReadAllText(sPath);
                string[] sFilled = { sText };
                int iFileId = 0;
                if (FillDocumentFields(iDocId, sFilled, ref iFileId, ref sErr) != 1)
                    return -1;
                bUpdated = sFilled[0] != sText;
                if (!bUpdated)
                    return 1;
                File.WriteAllText(sPath, sFilled[0]);
                return new FileManager.FileManager(ref oTools).Overwrite(iFileId, sPath, ref sErr);
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Each of sTexts with each {FIELD} that names a property of document iDocId replaced by its value (dates in
        /// the user's format, the values of a list joined by ", "); iFileId gets the document's FILE_ID. 1, or -1.</summary>
        internal int FillDocumentFields(int iDocId, string[] sTexts, ref int iFileId, ref string sErr)
        {
            DataSet oDoc = null;
            DataSet oCustom = null;
            if (new DocumentTools(ref oTools).DocumentDetailsLoad(iDocId, ref oDoc, ref sErr) != 1
                || oTools.Query("SELECT CHAR_FIELD, STRING_AGG(CHAR_VALUE, ', ' ORDER BY CHAR_VALUE) AS CHAR_VALUE FROM CUSTOM_OBJECT_CHAR_DETAILS " +
                                "WHERE OBJECT_ID = @p0 GROUP BY CHAR_FIELD", new object[] { iDocId }, ref oCustom, ref sErr) != 1)
                return -1;
            if (oDoc.Tables[0].Rows.Count == 0)
            {
                sErr = "Document " + iDocId + " does not exist.";
                return -1;
            }
            DataRow oRow = oDoc.Tables[0].Rows[0];
            Dictionary<string, string> oValues = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (DataColumn oColumn in oRow.Table.Columns)
                oValues[oColumn.ColumnName] = oRow[oColumn] is DateTime ? ((DateTime)oRow[oColumn]).ToString(oTools.sLocalDateTimeFormat) : oRow[oColumn].ToString();
            foreach (DataRow oValue in oCustom.Tables[0].Rows)
                oValues[oValue["CHAR_FIELD"].ToString()] = oValue["CHAR_VALUE"].ToString();
            for (int i = 0; i < sTexts.Length; i++)
                sTexts[i] = Regex.Replace(sTexts[i], @"\{(\w+)\}", o => oValues.ContainsKey(o.Groups[1].Value) ? oValues[o.Groups[1].Value] : o.Value);
            int.TryParse(oRow["FILE_ID"].ToString(), out iFileId);
            return 1;
        }

        #endregion

        #region |References|

        /// <summary>
        /// Documents for correspondence oDsIn.Tables[0] (IDOC_ID, REVISION_NO, DOC_NO) to refer to: chosen among the stored
        /// documents that have a file (Wrench), or made of a file the user picks (Customized: a new document of the
        /// correspondence's genealogy and project, numbered by the file's name). oDsReferences.Tables[0] gets them
        /// (IDOC_ID, DOC_NO, VERSION_NO, INT_REV_NO, FILE_ID, FILE_TYPE; no rows when cancelled). bNotAdded: a chosen one
        /// was left out (it is the correspondence itself). 1, or -1 with the error text.
        /// </summary>
        public int AddReferenceForCorres(DataSet oDsIn, ReferenceAddType eType, ref DataSet oDsReferences, ref bool bNotAdded, ref string sErr)
        {
            const string sDocuments = "SELECT DI.IDOC_ID, DI.DOC_NO, DI.DOC_DESCRIPTION, DI.VERSION_NO, DI.INT_REV_NO, DI.REV_NO_VALUE, DI.FILE_ID, FI.FILE_TYPE " +
                                      "FROM DOC_INFO DI INNER JOIN FILE_INDEX FI ON FI.FILE_ID = DI.FILE_ID ";
            int iCorrDocId = Convert.ToInt32(oDsIn.Tables[0].Rows[0]["IDOC_ID"]);
            try
            {
                if (eType == ReferenceAddType.Wrench)
                {
                    if (oTools.Query(sDocuments + "ORDER BY DI.DOC_NO", new object[0], ref oDsReferences, ref sErr) != 1)
                        return -1;
                    DataTable oDocuments = oDsReferences.Tables[0];
                    using (Search.frmSearch oSearch = new Search.frmSearch("Select Documents", true))
                    {
                        oSearch.SetRows(oDocuments, "IDOC_ID", new[] { "DOC_NO", "DOC_DESCRIPTION", "REV_NO_VALUE" }, new[] { "Document No", "Description", "Revision" });
                        List<DataRow> lstChosen = oSearch.ShowDialog(FrmCalledFrom) == DialogResult.OK ? oSearch.SelectedRows : new List<DataRow>();
                        bNotAdded = lstChosen.Exists(o => Convert.ToInt32(o["IDOC_ID"]) == iCorrDocId);
                        foreach (DataRow oRow in oDocuments.Rows.Cast<DataRow>().ToList())
                            if (!lstChosen.Contains(oRow) || Convert.ToInt32(oRow["IDOC_ID"]) == iCorrDocId)
                                oDocuments.Rows.Remove(oRow);
                    }
                    return 1;
                }

                using (OpenFileDialog oOpen = new OpenFileDialog { Title = "New Document" })
                {
                    if (oOpen.ShowDialog(FrmCalledFrom) != DialogResult.OK)
                        return oTools.Query(sDocuments + "WHERE FALSE", new object[0], ref oDsReferences, ref sErr);
                    DataSet oCorr = null;
                    if (DocumentDetailsLoad(iCorrDocId, ref oCorr, ref sErr) != 1)
                        return -1;
                    cDocument oGateway = new cDocument(ref oTools);
                    DataSet oDs = null;
                    oGateway.GetSchema_Document(NucleusEnumerators.Document.Operations.AddDocument, ref oDs, ref sErr);
                    DataRow oMain = oDs.Tables[GatewaySchema.INPUT_MAIN].Rows.Add();
                    oMain["PROCESS_ID"] = 1;
                    oMain["DOC_NO"] = Path.GetFileNameWithoutExtension(oOpen.FileName);
                    oMain["DOC_DESCRIPTION"] = Path.GetFileName(oOpen.FileName);
                    foreach (string sColumn in new[] { "GENO_KEY", "ORDER_ID", "REV_SERIES_ID" })
                        oMain[sColumn] = oCorr.Tables[0].Rows.Count > 0 ? oCorr.Tables[0].Rows[0][sColumn] : DBNull.Value;
                    oMain["DOC_TYPE"] = 1;
                    oMain["IS_RELEASED"] = 0;
                    if (oGateway.AddDocument(ref oDs, out sErr, true, true) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                        return -1;
                    int iFileId = Convert.ToInt32(oMain["FILE_ID"]);
                    string sUrl = string.Empty;
                    int iVersionNo = 0;
                    if (new cFileManager(ref oTools).UploadFile(oOpen.FileName, ref sUrl, ref iVersionNo, ref sErr, Convert.ToInt32(oMain["GENO_KEY"] == DBNull.Value ? 0 : oMain["GENO_KEY"])) != 1
                        || oGateway.ManageFile(ref iFileId, Path.GetFileName(oOpen.FileName), sUrl, oOpen.FileName, iVersionNo, ref sErr, Path.GetFileName(oOpen.FileName)) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                    {
                        string sUndo = string.Empty;
                        DataSet oDelete = null;
                        oGateway.GetSchema_Document(NucleusEnumerators.Document.Operations.Delete, ref oDelete, ref sUndo);
                        oDelete.Tables[0].Rows.Add(1, oMain["IDOC_ID"], 0);
                        oGateway.DeleteDocument(ref oDelete, ref sUndo);
                        return -1;
                    }
                    return oTools.Query(sDocuments + "WHERE DI.IDOC_ID = @p0", new object[] { Convert.ToInt32(oMain["IDOC_ID"]) }, ref oDsReferences, ref sErr);
                }
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Makes document iDocId refer to revision iIntRevNo, version iVersionNo of document iRefDocId (DOC_REF_DOC;
        /// a reference that exists stays as it is). 1, or -1 with the error text.</summary>
        public int LinkDocument(ref string sErr, int iDocId, int iRefDocId, int iVersionNo, int iIntRevNo)
        {
            DataSet oDs = null;
            return oTools.Query("INSERT INTO DOC_REF_DOC (IDOC_ID, REF_IDOC_ID, REF_INT_REV_NO, REF_VERSION_NO) SELECT @p0, @p1, @p2, @p3 WHERE NOT EXISTS " +
                                "(SELECT 1 FROM DOC_REF_DOC WHERE IDOC_ID = @p0 AND REF_IDOC_ID = @p1 AND REF_INT_REV_NO = @p2 AND REF_VERSION_NO = @p3)",
                                new object[] { iDocId, iRefDocId, iIntRevNo, iVersionNo }, ref oDs, ref sErr);
        }

        /// <summary>Document iDocId no longer refers to revision iIntRevNo of document iRefDocId (the gateway's
        /// DeLinkDocument; iVersionNo: 0). 1, or -1 with the error text.</summary>
        public int DelinkDocument(int iDocId, int iRefDocId, int iVersionNo, int iIntRevNo, ref string sErr)
        {
            cDocument oGateway = new cDocument(ref oTools);
            DataSet oDs = null;
            oGateway.GetSchemaDelinkDocument(ref oDs, ref sErr);
            oDs.Tables[0].Rows.Add(1, iRefDocId, iIntRevNo, iDocId, 0);
            return oGateway.DeLinkDocument(ref oDs, ref sErr) == NucleusEnumerators.ReturnCode_Nucleus.Success ? 1 : -1;
        }

        /// <summary>
        /// Deletes document iDocId and all that belongs to it (the gateway's DeleteDocument), if the user may edit it
        /// (WSecurity, EditMode). dRemoved gets the number of documents removed. bReserved1, bReserved2, sOperation: true,
        /// false and "remove" in every call. 1, or -1 with the error text.
        /// </summary>
        public int Remove(int iDocId, bool bReserved1, bool bReserved2, ref decimal dRemoved, ref string sErr, string sOperation)
        {
            if (!new CSecurity(ref oTools).SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, iDocId, oTools.LoginName, CSecurity.SecurityAccess.EditMode, ref sErr))
                return -1;
            cDocument oGateway = new cDocument(ref oTools);
            DataSet oDs = null;
            oGateway.GetSchema_Document(NucleusEnumerators.Document.Operations.Delete, ref oDs, ref sErr);
            oDs.Tables[0].Rows.Add(1, iDocId, 0);
            if (oGateway.DeleteDocument(ref oDs, ref sErr) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                return -1;
            dRemoved = 1;
            return 1;
        }

        /// <summary>Keeps document iDocId in the user's personal folder iFolderId (PERSONAL_FOLDER_DOCS), where it was made.
        /// 1, or -1 with the error text.</summary>
        public int UpdateInPersonalFolder(int iFolderId, int iDocId, ref string sErr)
        {
            DataSet oDs = null;
            return oTools.Query("INSERT INTO PERSONAL_FOLDER_DOCS (FOLDER_ID, IDOC_ID, LOGIN_NAME) VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING",
                                new object[] { iFolderId, iDocId, oTools.LoginName }, ref oDs, ref sErr);
        }

        /// <summary>Asks the suite's other servers (SERVER_MST, all but this one) for a copy of document iDocId
        /// (REPLICATION_REQUEST). 1, or -1 with the error text.</summary>
        public int RaiseReplicationRequest(int iDocId, ref string sErr)
        {
            DataSet oDs = null;
            return oTools.Query("INSERT INTO REPLICATION_REQUEST (IDOC_ID, SERVER_ID, REQUESTED_BY, REQUESTED_ON) " +
                                "SELECT @p0, SERVER_ID, @p1, LOCALTIMESTAMP FROM SERVER_MST WHERE SERVER_ID <> @p2",
                                new object[] { iDocId, oTools.LoginName, oTools.LogOnServerID }, ref oDs, ref sErr);
        }

        /// <summary>
        /// Lets the user choose one document (iSelectMode 1): every stored document if bIsWrench, else the correspondence,
        /// the ones of project iOrderId first. oDs.Tables[0] gets the chosen one (IDOC_ID, DOC_NO, DOC_DESCRIPTION,
        /// ORDER_ID, ORDER_NO), no row when cancelled. sDocNo, iDocId: the document chosen before. 1, or -1.
        /// </summary>
        public int Get_Documents(ref DataSet oDs, int iSelectMode, int iOrderId, string sDocNo, int iDocId, ref string sErr)
        {
            if (oTools.Query("SELECT DI.IDOC_ID, DI.DOC_NO, DI.DOC_DESCRIPTION, DI.ORDER_ID, OM.ORDER_NO FROM DOC_INFO DI LEFT JOIN ORDER_MASTER OM ON OM.ORDER_ID = DI.ORDER_ID " +
                             "WHERE @p1 OR EXISTS (SELECT 1 FROM DOC_CORRESPONDENCE DC WHERE DC.IDOC_ID = DI.IDOC_ID) ORDER BY (DI.ORDER_ID = @p0) DESC, DI.DOC_NO",
                             new object[] { iOrderId, bIsWrench }, ref oDs, ref sErr) != 1)
                return -1;
            DataTable oDocuments = oDs.Tables[0];
            using (Search.frmSearch oSearch = new Search.frmSearch("Select Document", false))
            {
                oSearch.SetRows(oDocuments, "IDOC_ID", new[] { "DOC_NO", "DOC_DESCRIPTION", "ORDER_NO" }, new[] { "Document No", "Description", "Project" });
                DataRow oChosen = oSearch.ShowDialog(FrmCalledFrom) == DialogResult.OK ? oSearch.SelectedRows[0] : null;
                foreach (DataRow oRow in oDocuments.Rows.Cast<DataRow>().ToList())
                    if (oRow != oChosen)
                        oDocuments.Rows.Remove(oRow);
            }
            return 1;
        }

        #endregion

        #region |Revision series|

        /// <summary>The revisions of series iRevSeriesId in order: oDs.Tables[0] REV_SERIES_ID, INTERNAL_REV_NO,
        /// EXTERNAL_REV_NO. 1, or -1.</summary>
        public int GetRevisionSeriesDetailsForDocument(int iRevSeriesId, ref DataSet oDs, ref string sErr)
        {
            return oTools.Query("SELECT REV_SERIES_ID, INTERNAL_REV_NO, EXTERNAL_REV_NO FROM REV_SERIES_DTL_MSTR WHERE REV_SERIES_ID = @p0 ORDER BY INTERNAL_REV_NO",
                                new object[] { iRevSeriesId }, ref oDs, ref sErr);
        }

        /// <summary>The revision series of genealogy iGenoKey (DP_LEVEL_DOC.REVISION_SERIES_ID): iRevSeriesId and its
        /// revisions (no rows when the genealogy names none). 1, or -1.</summary>
        public int GetGenealogyRevisionSeries(int iGenoKey, ref int iRevSeriesId, ref DataSet oDs, ref string sErr)
        {
            if (oTools.Query("SELECT REVISION_SERIES_ID FROM DP_LEVEL_DOC WHERE GENO_KEY = @p0 AND REVISION_SERIES_ID > 0", new object[] { iGenoKey }, ref oDs, ref sErr) != 1)
                return -1;
            if (oDs.Tables[0].Rows.Count > 0)
                iRevSeriesId = Convert.ToInt32(oDs.Tables[0].Rows[0][0]);
            return GetRevisionSeriesDetailsForDocument(oDs.Tables[0].Rows.Count > 0 ? iRevSeriesId : 0, ref oDs, ref sErr);
        }

        /// <summary>The revisions of the default series (SYS_CONFIG.DEFAULT_REV_SERIES_ID). 1, or -1.</summary>
        public int DefaultRevisionSeries(ref DataSet oDs)
        {
            string sErr = string.Empty;
            return oTools.Query("SELECT R.REV_SERIES_ID, R.INTERNAL_REV_NO, R.EXTERNAL_REV_NO FROM REV_SERIES_DTL_MSTR R INNER JOIN SYS_CONFIG SC " +
                                "ON SC.DEFAULT_REV_SERIES_ID = R.REV_SERIES_ID ORDER BY R.INTERNAL_REV_NO", new object[0], ref oDs, ref sErr);
        }

        /// <summary>True if sRevNo is a revision (EXTERNAL_REV_NO) of series iRevSeriesId.</summary>
        public bool CheckRevNoBelongsToSeries(string sRevNo, int iRevSeriesId)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            return oTools.Query("SELECT 1 FROM REV_SERIES_DTL_MSTR WHERE REV_SERIES_ID = @p0 AND EXTERNAL_REV_NO = @p1", new object[] { iRevSeriesId, sRevNo.Trim() }, ref oDs, ref sErr) == 1
                   && oDs.Tables[0].Rows.Count > 0;
        }

        #endregion

        #region |Files and mails|

        /// <summary>The name of the file at sPath without and with its extension, and the extension.</summary>
        public void GetOriginalFileName(string sPath, out string sFileName, out string sOriginalFullName, out string sExtension)
        {
            sFileName = Path.GetFileNameWithoutExtension(sPath);
            sOriginalFullName = Path.GetFileName(sPath);
            sExtension = Path.GetExtension(sPath);
        }

        /// <summary>
        /// Asks what to do with a mail message dropped on a correspondence (oMail: its parts, genealogy iGenoKey): attach the
        /// message with the files it carries (iOption 0) or alone (1). iDocId, iMailId stay (no correspondence is opened:
        /// eMode View). 0 when answered, and also when cancelled (iOption -1).
        /// </summary>
        public int PromptMailChoice(DataSet oMail, int iGenoKey, ref int iOption, ref int iDocId, ref int iMailId, WBizLogics.CEnum.MultipleDocumentAccessMode eMode, ref string sErr)
        {
            switch (MessageBox.Show(FrmCalledFrom, "Attach the files the mail carries as well?\n\nYes: the mail and its attachments\nNo: the mail message only",
                                    oTools.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
            {
                case DialogResult.Yes: iOption = 0; break;
                case DialogResult.No: iOption = 1; break;
                default: iOption = -1; break;
            }
            return 0;
        }

        #endregion
    }
}
