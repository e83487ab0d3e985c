#region |Using directives|

using System;
using System.Data;
using Shared;

#endregion

namespace Document
{
    /// <summary>The document module's calls on documents and correspondence.</summary>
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

        #region |Properties|

        /// <summary>The details are loaded to show the document to the user: DocumentDetailsLoad then marks a
        /// correspondence read by the signed-in user if the user is one of its recipients (read tracking).</summary>
        public bool bFromDocDetailsLoad { get; set; }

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
    }
}
