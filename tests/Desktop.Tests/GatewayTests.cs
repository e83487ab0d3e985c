/*
 * Builds the correspondence rows and stored files that the preview and gateway tests share, then
 * checks the document gateway's copy out and the document rights against them. PreviewData's
 * constructor clears its id range and temp folder, inserts users, groups, a genealogy with a
 * workflow team and copy-out folder, stores four text files through FileManager and ties their
 * FILE_IDs to three documents. Dispose runs the same cleanup and deletes the users' form temp
 * folders. xUnit builds a new instance for each fact, so every test starts from these rows.
 * GatewayTests fills the COPYOUT schema's input table and reads per-row results and an error table
 * back.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using Nucleus_GateWay;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>
    /// The rows and stored files of the preview's jobs: a correspondence of tprev_send to tprev_rcpt (cc tprev_cc) with a
    /// body, an attached file and a stored document, and a forward of it by tprev_rcpt.
    /// </summary>
    public abstract class PreviewData : FormTests, IDisposable
    {
        /// <summary>
        /// Covers every id, login, group and file name the constructor or any test inserts,
        /// including the SCREEN_RIGHTS, OBJECT_RIGHTS, ORDER_MASTER and DOC_WORKFLOW rows that
        /// single tests add. The FILE_INDEX rows go by their tprev_ names, which also removes the
        /// -99061 row the gateway test adds. Running it before the inserts as well as in Dispose
        /// clears rows that an aborted run left behind, so the inserts cannot collide with them.
        /// </summary>
        const string sCleanup =
            "DELETE FROM DOC_WORKFLOW WHERE IDOC_ID BETWEEN 99061 AND 99069; DELETE FROM CORRESPONDENCE_LINK WHERE REPLY_CORR_ID BETWEEN 99061 AND 99069;" +
            "DELETE FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID BETWEEN 99061 AND 99069; DELETE FROM DOC_CORRESPONDENCE WHERE CORR_ID BETWEEN 99061 AND 99069;" +
            "DELETE FROM DOC_REF_DOC WHERE IDOC_ID BETWEEN 99061 AND 99069; DELETE FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO BETWEEN 99061 AND 99069;" +
            "DELETE FROM DOC_INFO_REV WHERE IDOC_ID BETWEEN 99061 AND 99069; DELETE FROM DOC_INFO WHERE IDOC_ID BETWEEN 99061 AND 99069;" +
            "DELETE FROM FILE_INDEX WHERE ORIGINAL_F_NAME LIKE 'tprev_%'; DELETE FROM DP_LEVEL_DOC WHERE GENO_KEY = 99061; DELETE FROM ORDER_MASTER WHERE ORDER_ID = 99061;" +
            "DELETE FROM GENEALOGY WHERE GENO_KEY = 99061; DELETE FROM WF_TEAM_MST WHERE WF_TEAM_ID = 99061;" +
            "DELETE FROM SCREEN_RIGHTS WHERE GROUP_CODE BETWEEN 99061 AND 99062; DELETE FROM OBJECT_RIGHTS WHERE GROUP_CODE BETWEEN 99061 AND 99062;" +
            "DELETE FROM USERS_IN_GROUP WHERE LOGIN_NAME LIKE 'tprev_%'; DELETE FROM USER_GROUP_MSTR WHERE GROUP_CODE BETWEEN 99061 AND 99062;" +
            "DELETE FROM USER_MSTR WHERE LOGIN_NAME LIKE 'tprev_%'";

        /// <summary>
        /// Rebuilt by each constructor; holds the files to store, the copy-out folder, the xdg
        /// setup of PreviewTests.Opened and the folders single tests create.
        /// </summary>
        protected static readonly string sTemp = Path.Combine(Path.GetTempPath(), "tprev");
        /// <summary>
        /// Written below as genealogy 99061's COMMON_COPY_OUT_PATH, so the preview tests expect
        /// saved files to land below it.
        /// </summary>
        protected static readonly string sCopyOutPath = Path.Combine(sTemp, "copyout");
        /// <summary>
        /// FILE_IDs the file store hands back for the report, which is attached to the
        /// correspondence through DOC_INFO_ASSO, and for the drawing list, which is document
        /// 99062's file; the gateway test feeds both as input.
        /// </summary>
        protected int iReportFileId, iDrawingsFileId;

        public PreviewData()
        {
            // Deleting first removes files from earlier runs. CreateDirectory then rebuilds sTemp
            // as well, because it creates every missing parent.
            if (Directory.Exists(sTemp))
                Directory.Delete(sTemp, true);
            Directory.CreateDirectory(sCopyOutPath);
            // In this data tprev_send and tprev_rcpt are in group 99061, tprev_cc is in no group
            // and group 99062 has no members. The rights tests rely on this.
            Db.Exec(sCleanup,
                "INSERT INTO USER_MSTR (LOGIN_NAME,LOGIN_ID,USER_NAME) VALUES ('tprev_send',99061,'Sam Sender'),('tprev_rcpt',99062,'Rita Recipient'),('tprev_cc',99063,'Carl Copy')",
                "INSERT INTO USER_GROUP_MSTR VALUES (99061,'Preview testers'),(99062,'Archivists')",
                "INSERT INTO USERS_IN_GROUP VALUES ('tprev_send',99061),('tprev_rcpt',99061)",
                "INSERT INTO GENEALOGY (GENO_KEY,GENEALOGY_STRING) VALUES (99061,'Correspondence/Outgoing')",
                "INSERT INTO WF_TEAM_MST VALUES (99061,'Reviewers')",
                "INSERT INTO DP_LEVEL_DOC (GENO_KEY,WORK_FLOW_TEAM_ID,COMMON_COPY_OUT_PATH) VALUES (99061,99061,'" + sCopyOutPath + "')");

            // The files must be stored before DOC_INFO is inserted, because their FILE_IDs go into
            // those rows.
            int iBodyId = Store(Path.Combine(sTemp, "tprev_CORR-1.html"), "<html><body><p>Please find the site report attached.</p></body></html>");
            int iForwardId = Store(Path.Combine(sTemp, "tprev_FWD-1.html"), "<html><body><p>FYI, see the original below.</p></body></html>");
            iReportFileId = Store(Path.Combine(sTemp, "tprev_report.txt"), "Site report, week 11: foundations poured.");
            iDrawingsFileId = Store(Path.Combine(sTemp, "tprev_drawings.txt"), "Drawing list rev B: A-101, A-102.");
            // Document 99061 is the correspondence body, 99062 a plain document with no genealogy,
            // and 99063 tprev_rcpt's forward. Only 99061 has TRACK_MAIL 1. DOC_REF_DOC makes 99062
            // an attachment of 99061 and 99061 the forwarded original of 99063.
            // CORRESPONDENCE_LINK ties the forward back to its main correspondence.
            Db.Exec("INSERT INTO DOC_INFO (IDOC_ID,DOC_NO,DOC_DESCRIPTION,GENO_KEY,FILE_ID,CREATED_BY) VALUES " +
                    "(99061,'TPREV-CORR-1','Site report',99061," + iBodyId + ",'tprev_send'),(99062,'TPREV-DOC-1','Drawing list',NULL," + iDrawingsFileId + ",'tprev_send')," +
                    "(99063,'TPREV-FWD-1','FW: Site report',99061," + iForwardId + ",'tprev_rcpt')",
                "INSERT INTO DOC_CORRESPONDENCE (CORR_ID,IDOC_ID,MAIL_FROM,MAIL_TO,MAIL_CC,MAIL_SUBJECT,MAIL_RECEIPT_DATE,CORR_ISSUE_DATE,TRACK_MAIL,CORR_MODE) VALUES " +
                    "(99061,99061,'tprev_send','tprev_rcpt;','tprev_cc','Site report','2025-03-14 09:30','2025-03-14 09:30',1,1)," +
                    "(99063,99063,'tprev_rcpt','tprev_cc;',NULL,'FW: Site report','2025-03-15 10:00','2025-03-15 10:00',0,3)",
                "INSERT INTO CORRESPONDENCE_RECIPIENTS (CORR_ID,RECIPIENTS_TYPE,RECIPIENTS) VALUES (99061,0,'tprev_rcpt'),(99061,1,'tprev_cc'),(99063,0,'tprev_cc')",
                "INSERT INTO DOC_INFO_ASSO (DOC_ID_ASSO,FILE_ID,LINK_OBJECT_ID,ASSOCIATION_TYPE) VALUES (99061," + iReportFileId + ",99061,1)",
                "INSERT INTO DOC_REF_DOC (IDOC_ID,REF_IDOC_ID,REF_INT_REV_NO,REF_VERSION_NO) VALUES (99061,99062,0,0),(99063,99061,0,0)",
                "INSERT INTO CORRESPONDENCE_LINK VALUES (99061,99063)");
        }

        public void Dispose()
        {
            // The form temp folders sit below the program's folder, not below sTemp, so they are
            // removed separately for each test login.
            Db.Exec(sCleanup);
            foreach (string sLogin in new[] { "tprev_send", "tprev_rcpt", "tprev_cc" })
                if (Directory.Exists(TempFolder(sLogin)))
                    Directory.Delete(TempFolder(sLogin), true);
        }

    }

    /// <summary>The document gateway and the document rights under the preview's copy out.</summary>
    public class GatewayTests : PreviewData
    {
        [Fact]
        public void The_gateway_copies_stored_files_and_reports_the_missing_and_the_forbidden_ones()
        {
            // The rights row leaves tprev_rcpt without Read on document 99062. The FILE_INDEX row
            // gives -99061 an index entry with no stored file, while -99062 gets no row at all.
            Db.Exec("INSERT INTO OBJECT_RIGHTS VALUES (1,99062,99062,1)",
                    "INSERT INTO FILE_INDEX (FILE_ID,ORIGINAL_F_NAME,FILE_TYPE) VALUES (-99061,'tprev_queued.txt','.txt')");
            // Signing in as tprev_rcpt makes the gateway check the rights for that user.
            Tools oTools = Db.NewTools("tprev_rcpt");
            cDocument oDocument = new cDocument(ref oTools);
            DataSet oDs = null;
            string sErr = string.Empty;
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oDocument.GetSchema_Document(NucleusEnumerators.Document.Operations.COPYOUT, ref oDs, ref sErr));
            // Four inputs: a readable file, the file of a document the user may not read, a file
            // indexed but not uploaded, and an unknown id.
            foreach (int iFileId in new[] { iReportFileId, iDrawingsFileId, -99061, -99062 })
                oDs.Tables["INPUT_MAIN"].Rows.Add(1, iFileId);

            // With mixed results the call is expected to return PROCESS_IN_PROGRESS. Tables[0]
            // keeps one row per input, in input order.
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.PROCESS_IN_PROGRESS, oDocument.CopyDocument(ref oDs, ref sErr));
            DataRow[] oRows = oDs.Tables[0].Select();
            // The forbidden drawing list still counts as processed (status 1) but gets CAN_COPY 0.
            // Only the readable report gets a file URL.
            Assert.Equal(new object[] { 1, 1, 0, 0 }, oRows.Select(r => r["_PROCESS_STATUS_"]));
            Assert.Equal(new object[] { 1, 0, 0, 0 }, oRows.Select(r => r["CAN_COPY"]));
            Assert.StartsWith("file://", oRows[0]["FILE_URL"].ToString());
            // Only the three refused inputs appear in the error table, in input order.
            Assert.Equal(new object[] { "tprev_rcpt has no Read access to Document 99062.", "Physical file not yet uploaded.", "File -99062 does not exist." },
                         oDs.Tables[1].Select().Select(r => r["ERROR_MESSAGE"]));

            // A run with one input that fails is expected to return Failure and put that input's
            // message in sErr.
            oDs.Tables["INPUT_MAIN"].Rows.Clear();
            oDs.Tables["INPUT_MAIN"].Rows.Add(1, -99061);
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Failure, oDocument.CopyDocument(ref oDs, ref sErr));
            Assert.Equal("Physical file not yet uploaded.", sErr);
        }

        [Fact]
        public void Document_rights_open_grant_deny_and_refuse_invalid_parameters()
        {
            // The default login is used here; SM_CheckSecurity is always given the user to check.
            Tools oTools = Db.NewTools();
            WSecurity.CSecurity oSecurity = new WSecurity.CSecurity(ref oTools);
            string sErr = string.Empty;
            // Before any OBJECT_RIGHTS row exists for document 99062, Read is granted.
            Assert.True(oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, 99062, "tprev_rcpt", WSecurity.CSecurity.SecurityAccess.Read, ref sErr));
            // Once rows exist for groups 99061 and 99062, tprev_rcpt, a member of 99061, keeps
            // Read but lacks Send. tprev_cc, in no group, loses Read.
            Db.Exec("INSERT INTO OBJECT_RIGHTS VALUES (1,99062,99061,1),(1,99062,99062,3)");
            Assert.True(oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, 99062, "tprev_rcpt", WSecurity.CSecurity.SecurityAccess.Read, ref sErr));
            Assert.False(oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, 99062, "tprev_rcpt", WSecurity.CSecurity.SecurityAccess.Send, ref sErr));
            Assert.Equal("tprev_rcpt has no Send access to Document 99062.", sErr);
            Assert.False(oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, 99062, "tprev_cc", WSecurity.CSecurity.SecurityAccess.Read, ref sErr));
            // Object id 0 is refused with false and a fixed message rather than being looked up.
            Assert.False(oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, 0, "tprev_rcpt", WSecurity.CSecurity.SecurityAccess.Read, ref sErr));
            Assert.Equal("Program error. Invalid parameters.", sErr);
        }
    }
}
