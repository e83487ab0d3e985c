/*
 * Exercises the gateway calls that saving and sending a correspondence rely on, against a live
 * database. The constructor runs sCleanup, inserts four users and a group holding two of them, and
 * recreates an empty temp folder whose pickup subfolder receives outgoing mail. Dispose runs
 * sCleanup again, so each test starts and ends with no rows of the sender. NewCorrespondence
 * builds the AddDocument input from the gateway's own schema. Add stores that input and returns
 * the ids the gateway writes back. Recipients reads the stored recipient rows back as strings in a
 * fixed order, so a test can compare them with an array.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Nucleus_GateWay;
using Shared;
using Utilities;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>
    /// The gateway's rules that saving and sending a correspondence rest on, with the datasets filled as the compose form
    /// fills them. Users tsave_from (the sender), tsave_a and tsave_b (group "Save testers", 99081), tsave_c.
    /// </summary>
    public class SaveSendTests : IDisposable
    {
        /// <summary>
        /// The three subqueries select what the sender produced; sCleanup and the tests' own
        /// queries embed them.
        /// </summary>
        const string sDocs = "SELECT IDOC_ID FROM DOC_INFO WHERE CREATED_BY = 'tsave_from'";
        const string sCorrs = "SELECT CORR_ID FROM DOC_CORRESPONDENCE WHERE MAIL_FROM = 'tsave_from'";
        const string sMails = "SELECT MAIL_ID FROM MAIL_QUEUE WHERE MAIL_FROM = 'tsave_from'";
        /// <summary>
        /// Each child table is emptied before the table its subquery reads: links and recipients
        /// before DOC_CORRESPONDENCE, custom values, FILE_INDEX, versions and revisions before
        /// DOC_INFO, and queue recipients and attachments before MAIL_QUEUE. In the other order the
        /// subqueries would find no rows and leave their children behind. FILE_INDEX is also
        /// cleared by a 'tsave_%' name, which covers files stored apart from any document, such as
        /// the report in the SendMail test.
        /// </summary>
        static readonly string sCleanup =
            "DELETE FROM CORRESPONDENCE_LINK WHERE PARENT_CORR_ID IN (" + sCorrs + ") OR REPLY_CORR_ID IN (" + sCorrs + ");" +
            "DELETE FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID IN (" + sCorrs + "); DELETE FROM DOC_CORRESPONDENCE WHERE MAIL_FROM = 'tsave_from';" +
            "DELETE FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID IN (" + sDocs + "); DELETE FROM FILE_INDEX WHERE FILE_ID IN (SELECT FILE_ID FROM DOC_INFO WHERE CREATED_BY = 'tsave_from');" +
            "DELETE FROM FILE_INDEX WHERE ORIGINAL_F_NAME LIKE 'tsave_%'; DELETE FROM DOC_INFO_VER WHERE IDOC_ID IN (" + sDocs + ");" +
            "DELETE FROM DOC_INFO_REV WHERE IDOC_ID IN (" + sDocs + "); DELETE FROM DOC_INFO WHERE CREATED_BY = 'tsave_from';" +
            "DELETE FROM MAIL_QUEUE_RECIPIENTS WHERE MAIL_ID IN (" + sMails + "); DELETE FROM MAIL_QUEUE_ATTACHMENTS WHERE MAIL_ID IN (" + sMails + ");" +
            "DELETE FROM MAIL_QUEUE WHERE MAIL_FROM = 'tsave_from'; DELETE FROM USERS_IN_GROUP WHERE LOGIN_NAME LIKE 'tsave_%';" +
            "DELETE FROM USER_GROUP_MSTR WHERE GROUP_CODE = 99081; DELETE FROM USER_MSTR WHERE LOGIN_NAME LIKE 'tsave_%'";
        /// <summary>
        /// Each test instance deletes and recreates this folder, so files from an earlier run never
        /// reach a test.
        /// </summary>
        static readonly string sTemp = Path.Combine(Path.GetTempPath(), "tsave");
        /// <summary>
        /// A single Tools for the sender; every gateway object below takes it by ref.
        /// </summary>
        Tools oTools;

        public SaveSendTests()
        {
            // Cleanup runs before the inserts, so rows left by an aborted run cannot collide with
            // the fixed LOGIN_IDs and group code.
            Db.Exec(sCleanup,
                "INSERT INTO USER_MSTR (LOGIN_NAME,LOGIN_ID,USER_NAME) VALUES ('tsave_from',99081,'Sue Sender'),('tsave_a',99082,'Ann A'),('tsave_b',99083,'Bob B'),('tsave_c',99084,'Cid C')",
                "INSERT INTO USER_GROUP_MSTR VALUES (99081,'Save testers')",
                "INSERT INTO USERS_IN_GROUP VALUES ('tsave_a',99081),('tsave_b',99081)");
            // Recreating the folder leaves the pickup subfolder absent, and the notification test
            // relies on that before anything is sent.
            if (Directory.Exists(sTemp))
                Directory.Delete(sTemp, true);
            Directory.CreateDirectory(sTemp);
            oTools = Db.NewTools("tsave_from");
            // Outgoing mail is written as files into this folder, where the tests read it back.
            oTools.MailPickupDirectory = Path.Combine(sTemp, "pickup");
        }

        public void Dispose()
        {
            Db.Exec(sCleanup);
        }

        /// <summary>The input of AddDocument as the compose form fills it (MappDocumentPropertiestoNucleus): a
        /// correspondence sDocNo to sTo, copied to sCc, with the recipient rows of those lists.</summary>
        DataSet NewCorrespondence(string sDocNo, string sTo, string sCc)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            // The schema call has to come first: it supplies every table and column that the rows
            // below fill.
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, new cDocument(ref oTools).GetSchema_Document(NucleusEnumerators.Document.Operations.AddDocument, ref oDs, ref sErr));
            DataRow oMain = oDs.Tables["INPUT_MAIN"].NewRow();
            // PROCESS_ID 1 is the value that every correspondence and recipient row below also
            // carries, and that shared value ties them to this main row.
            oMain["PROCESS_ID"] = 1; oMain["DOC_NO"] = sDocNo; oMain["DOC_DESCRIPTION"] = "Site visit"; oMain["SHEET_NO"] = "1"; oMain["ORDER_ID"] = -2;
            oMain["REV_SERIES_ID"] = 1; oMain["REV_NO_INDEX"] = 0; oMain["DOC_TYPE"] = 2; oMain["FILE_COMPOSITION"] = 0; oMain["IS_RELEASED"] = 0;
            oDs.Tables["INPUT_MAIN"].Rows.Add(oMain);
            DataRow oCorr = oDs.Tables["INPUT_DOC_CORRESPONDENCE"].NewRow();
            oCorr["PROCESS_ID"] = 1; oCorr["MAIL_TO"] = sTo; oCorr["MAIL_CC"] = sCc; oCorr["MAIL_SUBJECT"] = "Site visit"; oCorr["MAIL_FROM"] = "tsave_from";
            oCorr["MAIL_DIRECTION"] = 1; oCorr["REPLY_REQUIRED"] = 1; oCorr["EXPECTED_REPLY_RECEIPT_DATE"] = "2025/04/01 18:00:00"; oCorr["IS_READ"] = 0; oCorr["CORR_SOURCE"] = 1;
            oDs.Tables["INPUT_DOC_CORRESPONDENCE"].Rows.Add(oCorr);
            // iType 0 walks sTo and 1 walks sCc. An entry containing '@' gets null and 2 in the
            // two flag columns; any other entry gets "0" and 1. For example, "tsave_a;+Save
            // testers" plus an address gives three To rows. Because empty entries are dropped, an
            // empty sCc adds no rows.
            for (int iType = 0; iType < 2; iType++)
                foreach (string sEntry in (iType == 0 ? sTo : sCc).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                    oDs.Tables["CORRESPONDENCE_RECIPIENTS"].Rows.Add(1, null, iType, sEntry, sEntry.Contains("@") ? null : "0", sEntry.Contains("@") ? 2 : 1, 1);
            return oDs;
        }

        /// <summary>
        /// Asserts success with the gateway's error text as the failure message. It then reads
        /// FILE_ID, CORR_ID and IDOC_ID, which AddDocument writes back into the first INPUT_MAIN
        /// row of the dataset passed by ref.
        /// </summary>
        int Add(DataSet oDs, ref int iFileId, ref int iCorrId)
        {
            string sErr;
            Assert.True(new cDocument(ref oTools).AddDocument(ref oDs, out sErr, true, true) == NucleusEnumerators.ReturnCode_Nucleus.Success, sErr);
            DataRow oMain = oDs.Tables["INPUT_MAIN"].Rows[0];
            iFileId = Convert.ToInt32(oMain["FILE_ID"]);
            iCorrId = Convert.ToInt32(oMain["CORR_ID"]);
            return Convert.ToInt32(oMain["IDOC_ID"]);
        }

        /// <summary>
        /// Each row comes back as type:recipient:group:read status, with COALESCE turning a missing
        /// group into an empty field, so a Cc user reads "1:tsave_c::0". Sorting by type and then
        /// name puts To rows first, in alphabetical order.
        /// </summary>
        static List<string> Recipients(int iCorrId)
        {
            return Db.Get("*,SELECT RECIPIENTS_TYPE || ':' || RECIPIENTS || ':' || COALESCE(GROUP_NAME, '') || ':' || READ_STATUS FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = " + iCorrId +
                          " ORDER BY RECIPIENTS_TYPE, RECIPIENTS").Tables[0].Rows.Cast<DataRow>().Select(o => o[0].ToString()).ToList();
        }

        [Fact]
        public void AddDocument_WritesTheDocumentCorrespondenceRecipientsAndValuesItIsGiven_AndItsFileComesInto_TheReservedId()
        {
            // The To list names a user, the group and an external address; Cc names one user.
            DataSet oDs = NewCorrespondence("TSAVE-1", "tsave_a;+Save testers;site@example.org", "tsave_c");
            oDs.Tables["DOCUMENT_CUSTOM_PROPERTY"].Rows.Add(1, "7", 10, "CHAR_01", "blue", null);
            int iFileId = 0, iCorrId = 0;
            int iDocId = Add(oDs, ref iFileId, ref iCorrId);

            DataRow oDoc = Db.Get("*,SELECT DI.DOC_NO, DI.CREATED_BY, DI.REV_NO_VALUE, DI.FILE_ID, DI.IS_RELEASED, DC.IDOC_ID AS CORR_DOC, DC.MAIL_TO, DC.EXPECTED_REPLY_RECEIPT_DATE, " +
                                  "(SELECT COUNT(*) FROM DOC_INFO_REV R WHERE R.IDOC_ID = DI.IDOC_ID AND R.FILE_ID = DI.FILE_ID) AS REVS, " +
                                  "(SELECT COUNT(*) FROM DOC_INFO_VER V WHERE V.IDOC_ID = DI.IDOC_ID) AS VERS FROM DOC_INFO DI INNER JOIN DOC_CORRESPONDENCE DC ON DC.CORR_ID = " + iCorrId +
                                  " WHERE DI.IDOC_ID = " + iDocId).Tables[0].Rows[0];
            // COUNT(*) comes back as a 64-bit value, hence 1L, and the reply date stored from its
            // string form reads back as a DateTime.
            Assert.Equal(new object[] { "TSAVE-1", "tsave_from", "0", iFileId, 0, iDocId, "tsave_a;+Save testers;site@example.org", new DateTime(2025, 4, 1, 18, 0, 0), 1L, 1L },
                         oDoc.ItemArray);
            // the group stands for its members; tsave_a, named as well, is listed once
            Assert.Equal(new[] { "0:site@example.org::0", "0:tsave_a::0", "0:tsave_b:Save testers:0", "1:tsave_c::0" }, Recipients(iCorrId));
            Assert.Equal("CHAR_01=blue", Db.Get("*,SELECT CHAR_FIELD || '=' || CHAR_VALUE FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID = " + iDocId).Tables[0].Rows[0][0]);

            // the file the form saves goes into the FILE_ID reserved for it (FileSave: UploadFile, then ManageFile)
            string sBody = Path.Combine(sTemp, "TSAVE-1.html"), sUrl = string.Empty, sErr = string.Empty;
            File.WriteAllText(sBody, "<p>Visit on Monday</p>");
            // iStoredId starts at the FILE_ID that AddDocument reserved. ManageFile takes it by
            // ref, and the next assertion checks it comes back unchanged.
            int iVersionNo = 0, iStoredId = iFileId;
            // UploadFile reports success as 1 and fills sUrl and iVersionNo, which ManageFile then
            // consumes.
            Assert.True(new cFileManager(ref oTools).UploadFile(sBody, ref sUrl, ref iVersionNo, ref sErr, 0) == 1, sErr);
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, new cDocument(ref oTools).ManageFile(ref iStoredId, "TSAVE-1.html", sUrl, sBody, iVersionNo, ref sErr, "TSAVE-1.html"));
            Assert.Equal(iFileId, iStoredId);
            // The file store keeps each file under its FILE_ID as the file name.
            Assert.Equal("<p>Visit on Monday</p>", File.ReadAllText(Path.Combine(oTools.FileStorePath, iFileId.ToString())));
            Assert.Equal("TSAVE-1.html", Db.Get("*,SELECT ORIGINAL_F_NAME FROM FILE_INDEX WHERE FILE_ID = " + iFileId).Tables[0].Rows[0][0]);
            // No second FILE_INDEX row with this name means the save reused the reserved id
            // instead of taking a new one.
            Assert.Empty(Db.Get("*,SELECT 1 FROM FILE_INDEX WHERE ORIGINAL_F_NAME = 'TSAVE-1.html' AND FILE_ID <> " + iFileId).Tables[0].Rows);
        }

        [Fact]
        public void AddDocument_ThatFailsOnARow_WritesNothing()
        {
            // The FILE_INDEX count is taken before the call, so the test can show the failed add
            // leaves no file row behind.
            int iFiles = Convert.ToInt32(Db.Get("*,SELECT COUNT(*) FROM FILE_INDEX").Tables[0].Rows[0][0]);
            // The To entry of over 300 characters is the row that makes the add fail.
            DataSet oDs = NewCorrespondence("TSAVE-2", "tsave_a;" + new string('x', 300) + "@example.org", "");
            string sErr;
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Failure, new cDocument(ref oTools).AddDocument(ref oDs, out sErr, true, true));
            Assert.NotEmpty(sErr);
            // With two queries, Db.Get gives two tables; flattening their rows shows that neither
            // the document nor the correspondence was kept.
            Assert.Empty(Db.Get("*," + sDocs, "*," + sCorrs).Tables.Cast<DataTable>().SelectMany(o => o.Rows.Cast<DataRow>()));
            Assert.Equal(iFiles, Convert.ToInt32(Db.Get("*,SELECT COUNT(*) FROM FILE_INDEX").Tables[0].Rows[0][0]));

            // A leading '+' marks a group name, and a group that does not exist fails the whole
            // add with this exact message.
            oDs = NewCorrespondence("TSAVE-3", "+No such group", "");
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Failure, new cDocument(ref oTools).AddDocument(ref oDs, out sErr, true, true));
            Assert.Equal("The group No such group does not exist.", sErr);
            Assert.Empty(Db.Get("*," + sDocs).Tables[0].Rows);
        }

        [Fact]
        public void UpdateDocument_OnSend_ReplacesTheRecipients_KeepsTheMembersOfANamedGroup_AndReleaseDocsReleases()
        {
            int iFileId = 0, iCorrId = 0;
            int iDocId = Add(NewCorrespondence("TSAVE-4", "tsave_a", "tsave_c"), ref iFileId, ref iCorrId);

            // as UpdateDocCorres fills it: the lists' users as rows, a +GROUP only in MAIL_TO (the form has no rows of it)
            DataSet oDs = null;
            string sErr = string.Empty;
            cDocument oGateway = new cDocument(ref oTools);
            // This schema call reports success as the integer 1 rather than the enum.
            Assert.Equal(1, oGateway.GetSchemaUpdateDocument(ref oDs, ref sErr));
            // Rows.Add fills columns by position, so these values depend on the column order of
            // the update schema.
            oDs.Tables["INPUT_MAIN"].Rows.Add(2, iDocId, "TSAVE-4", "Site visit, final");
            DataRow oCorr = oDs.Tables["INPUT_DOC_CORRESPONDENCE"].NewRow();
            // The empty reply date is stored as NULL, which the assertion on the re-read row
            // checks as DBNull.
            oCorr["PROCESS_ID"] = 2; oCorr["IDOC_ID"] = iDocId; oCorr["MAIL_TO"] = "tsave_c;+Save testers"; oCorr["MAIL_CC"] = ""; oCorr["EXPECTED_REPLY_RECEIPT_DATE"] = "";
            oCorr["MAIL_SUBJECT"] = "Site visit, final";
            oDs.Tables["INPUT_DOC_CORRESPONDENCE"].Rows.Add(oCorr);
            oDs.Tables["CORRESPONDENCE_RECIPIENTS"].Rows.Add(2, iDocId, 0, "tsave_c", 0, 2, 1);
            Assert.True(oGateway.UpdateDocument(ref oDs, ref sErr, false) == 1, sErr);
            // The stored list is replaced, not merged. tsave_c moves from Cc to To, and the group
            // expands into its two members under its name. tsave_a, gone from the new list as a
            // single user, comes back only as a group member.
            Assert.Equal(new[] { "0:tsave_a:Save testers:0", "0:tsave_b:Save testers:0", "0:tsave_c::0" }, Recipients(iCorrId));
            DataRow oRow = Db.Get("*,SELECT DI.DOC_DESCRIPTION, DC.MAIL_SUBJECT, DC.EXPECTED_REPLY_RECEIPT_DATE, DC.REPLY_REQUIRED FROM DOC_INFO DI INNER JOIN DOC_CORRESPONDENCE DC " +
                                  "ON DC.IDOC_ID = DI.IDOC_ID WHERE DI.IDOC_ID = " + iDocId).Tables[0].Rows[0];
            // REPLY_REQUIRED keeps the 1 it was added with, although the update row does not set
            // it.
            Assert.Equal(new object[] { "Site visit, final", "Site visit, final", DBNull.Value, 1 }, oRow.ItemArray);

            // The same variable receives the RELEASE_DOC schema, because the call replaces the
            // dataset through ref.
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oGateway.GetSchema_Document(NucleusEnumerators.Document.Operations.RELEASE_DOC, ref oDs, ref sErr));
            oDs.Tables["INPUT_MAIN"].Rows.Add(2, iDocId);
            Assert.True(oGateway.ReleaseDocs(ref oDs, ref sErr) == 1, sErr);
            Assert.Equal(1, Db.Get("*,SELECT IS_RELEASED FROM DOC_INFO WHERE IDOC_ID = " + iDocId).Tables[0].Rows[0][0]);
        }

        [Fact]
        public void ValidateLoginAndMailId_SplitsUsersGroupsAndAddresses()
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            MailTools oMailTools = new MailTools(ref oTools);
            // The group is matched as "+save testers" and the Cc login as "TSAVE_C", so both
            // lookups ignore case. The display name in parentheses and the space before the
            // address do not stop a match. The output lists To users, then group members, then the
            // address, with the address in both name columns, and the Cc user last with CC 1.
            Assert.Equal(1, oMailTools.ValidateLoginAndMailId(ref oDs, "tsave_a(Ann A);+save testers; site@example.org", "TSAVE_C", "", true, false, true, ref sErr));
            Assert.Equal(new[] { "tsave_a/Ann A/0/0", "tsave_b/Bob B/0/0", "site@example.org/site@example.org/0/1", "tsave_c/Cid C/1/0" },
                         oDs.Tables[0].Rows.Cast<DataRow>().Select(o => o["LOGIN_NAME"] + "/" + o["USER_NAME"] + "/" + o["CC"] + "/" + o["EXT_MAIL_ID"]));

            // the list's form: the users for the picker, and the list as the box shows it
            string sMailIds = string.Empty;
            // In the list form only the named user becomes a row. sMailIds echoes the list with a
            // trailing ';', keeping the group and the address as typed.
            Assert.Equal(1, oMailTools.ValidateLoginAndMailIdInList("tsave_a(Ann A);+Save testers;site@example.org", ref oDs, ref sMailIds, 0, "To", false, ref sErr));
            Assert.Equal(new[] { "tsave_a" }, oDs.Tables[0].Rows.Cast<DataRow>().Select(o => o["LOGIN_NAME"].ToString()));
            Assert.Equal("tsave_a(Ann A);+Save testers;site@example.org;", sMailIds);
        }

        [Fact]
        public void ValidateLoginAndMailId_RejectsAnUnknownLogin_AndAMalformedAddress()
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            // The valid tsave_a is not reported. Each bad entry is named after message M_1613,
            // separated by "; ", with the To entry before the Cc entry.
            Assert.Equal(-1, new MailTools(ref oTools).ValidateLoginAndMailId(ref oDs, "tsave_a;tsave_nobody(No Body)", "site@@example", "", true, false, true, ref sErr));
            Assert.Equal(WMsg.MsgManager.GetMessage("M_1613") + "tsave_nobody; site@@example", sErr);
        }

        [Fact]
        public void AReply_IsLinkedToItsParent_Once()
        {
            int iFileId = 0, iParentCorrId = 0, iReplyCorrId = 0;
            int iParentId = Add(NewCorrespondence("TSAVE-5", "tsave_a", ""), ref iFileId, ref iParentCorrId);
            // the reply names the parent's number as its reference (AddasReply finds its CORR_ID) ...
            DataSet oReply = NewCorrespondence("TSAVE-6", "tsave_from", "");
            // The schema already provides row 0 of ADDITIONAL_VALUES, since NewCorrespondence adds
            // none.
            oReply.Tables["ADDITIONAL_VALUES"].Rows[0]["CORRESPONDENCE_REF_NO"] = "TSAVE-5";
            oReply.Tables["ADDITIONAL_VALUES"].Rows[0]["PARENT_CORR_ID"] = iParentCorrId;
            int iReplyId = Add(oReply, ref iFileId, ref iReplyCorrId);
            // ... and SaveDocument links it to the mail it replies to
            DataSet oDs = new DataSet();
            string sErr;
            cDocument oGateway = new cDocument(ref oTools);
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oGateway.GetSchemaLinkCorrespondence(ref oDs, out sErr));
            // Positional values: process id, the parent's CORR_ID, then the reply's CORR_ID.
            oDs.Tables["INPUT_MAIN"].Rows.Add(1, iParentCorrId, iReplyCorrId);
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oGateway.LinkCorrespondence(ref oDs, out sErr));

            // The count is checked after both AddDocument with PARENT_CORR_ID and
            // LinkCorrespondence have run; exactly one row means the pair is not stored twice.
            Assert.Equal(1L, Db.Get("*,SELECT COUNT(*) FROM CORRESPONDENCE_LINK WHERE REPLY_CORR_ID = " + iReplyCorrId + " AND PARENT_CORR_ID = " + iParentCorrId).Tables[0].Rows[0][0]);
            Assert.Equal("TSAVE-5", Db.Get("*,SELECT CORRESPONDENCE_REF_NO FROM DOC_CORRESPONDENCE WHERE CORR_ID = " + iReplyCorrId).Tables[0].Rows[0][0]);
            sErr = string.Empty;
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oGateway.GetUsageInformation(ref oDs, iReplyId, 0, ref sErr));
            // The usage information of the reply lists the parent document as its correspondence.
            Assert.Equal(new object[] { iParentId }, oDs.Tables["correspondence_info"].Rows.Cast<DataRow>().Select(o => o["IDOC_ID"]));
        }

        [Fact]
        public void TheNotificationMail_GoesToTheInboxOfUsers_AndForExternalAddresses_LandsInThePickupFolder()
        {
            int iFileId = 0, iCorrId = 0;
            int iDocId = Add(NewCorrespondence("TSAVE-7", "tsave_a", ""), ref iFileId, ref iCorrId);
            // as SendNotificationMail fills it
            cMail oMail = new cMail(ref oTools);
            DataSet oDs = null;
            string[] sErrors = null;
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oMail.GetSchema(NucleusEnumerators.Mail.Operations.SEND_EMAIL_MAIN, ref oDs, ref sErrors));
            DataRow oMain = oDs.Tables["INPUT_MAIN"].NewRow();
            oMain["PROCESS_ID"] = 1; oMain["SUBJECT"] = "Correspondence Notification Mail"; oMain["MESSAGE"] = "<html>You have received a correspondence.</html>";
            oMain["OBJECT_ID"] = iDocId; oMain["OBJECT_TYPE"] = (NucleusEnumerators.Nucleus_Objects)19; oMain["PRIORITY"] = 0; oMain["OPERATION_ID"] = 25;
            oDs.Tables["INPUT_MAIN"].Rows.Add(oMain);
            // The internal recipient is tsave_c, who is not on the correspondence, and the
            // external one is an address.
            oDs.Tables["INPUT_MAIL_RECIPIENTS_INTERNAL"].Rows.Add(1, "tsave_c", 1);
            oDs.Tables["INPUT_MAIL_RECIPIENTS_EXTERNAL"].Rows.Add(1, "site@example.org", 0);
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oMail.MailOperations(NucleusEnumerators.Mail.Operations.SEND_EMAIL_MAIN, ref oDs, ref sErrors));
            // Queueing the mail against the document adds the internal user to its recipient rows
            // as a Cc (type 1); the external address gets no row.
            Assert.Equal(new[] { "0:tsave_a::0", "1:tsave_c::0" }, Recipients(iCorrId));
            // Queueing alone writes nothing; the constructor left the pickup folder absent.
            Assert.False(Directory.Exists(oTools.MailPickupDirectory));

            DataSet oSend = null;
            oMail.GetSchema(NucleusEnumerators.Mail.Operations.SEND_MAIL, ref oSend, ref sErrors);
            // SEND_EMAIL_MAIN writes the queued MAIL_ID back into its INPUT_MAIN row, and this is
            // what SEND_MAIL sends.
            oSend.Tables["INPUT_MAIN"].Rows.Add(1, Convert.ToInt32(oDs.Tables["INPUT_MAIN"].Rows[0]["MAIL_ID"]), 1, 0);
            Assert.Equal(NucleusEnumerators.ReturnCode_Nucleus.Success, oMail.MailOperations(NucleusEnumerators.Mail.Operations.SEND_MAIL, ref oSend, ref sErrors));
            // Single asserts that exactly one file was written, the message for the external
            // address.
            string sMail = File.ReadAllText(Directory.GetFiles(oTools.MailPickupDirectory).Single());
            Assert.Contains("To: site@example.org", sMail);
            Assert.Contains("Subject: Correspondence Notification Mail", sMail);
            Assert.Contains("You have received a correspondence.", sMail);
            // The queue row's STATUS becomes 1 once the mail has gone out.
            Assert.Equal(1, Db.Get("*,SELECT STATUS FROM MAIL_QUEUE WHERE MAIL_FROM = 'tsave_from'").Tables[0].Rows[0][0]);
        }

        [Fact]
        public void SendMail_MailsTheCorrespondenceWithItsFiles_ToTheExternalAddressesOnly()
        {
            string sReport = Path.Combine(sTemp, "tsave_report.txt"), sErr = string.Empty;
            File.WriteAllText(sReport, "Week 12: roof on.");
            int iReportId = 0;
            // The report goes into the file store first; Add sets iReportId to its FILE_ID.
            Assert.True(new FileManager.FileManager(ref oTools).Add(ref iReportId, sReport, ref sErr) == 1, sErr);
            DataSet oTo = null;
            MailTools oMailTools = new MailTools(ref oTools);
            // This builds the recipient table: tsave_a and an address in To, and a second address
            // in Cc.
            Assert.Equal(1, oMailTools.ValidateLoginAndMailId(ref oTo, "tsave_a;site@example.org", "office@example.org", "", true, false, true, ref sErr));
            // the attachments as SendCorrespondence lists them: IDOC_ID holds the FILE_ID
            DataSet oFiles = new DataSet();
            oFiles.Tables.Add().Columns.Add("IDOC_ID", typeof(int));
            oFiles.Tables[0].Columns.Add("ORIGINAL_F_NAME", typeof(string));
            oFiles.Tables[0].Rows.Add(iReportId, "tsave_report.txt");

            Assert.True(oMailTools.SendMail("tsave_from", oTo, "Site visit", "<html><p>Report attached.</p></html>", oFiles, 0, "24", 0,
                                            (Enumerators.Mail.ExternalMailList)3, ref sErr) == 1, sErr);
            string sMail = File.ReadAllText(Directory.GetFiles(oTools.MailPickupDirectory).Single());
            Assert.Contains("To: site@example.org", sMail);
            Assert.Contains("Cc: office@example.org", sMail);
            // The internal user appears nowhere in the written message.
            Assert.DoesNotContain("tsave_a", sMail);
            Assert.Contains("filename=tsave_report.txt", sMail);
            // The attachment's text is carried base64-encoded in the message.
            Assert.Contains(Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes("Week 12: roof on.")), sMail);
        }
    }
}
