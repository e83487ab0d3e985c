/*
 * Drives frmMailPreview on PreviewData's rows, opened the way the program's start opens it with
 * "preview" and a document id, signed in as a chosen test user. The helpers select an attachment
 * and click its context menu item inside Dialogs.While, so every modal window that follows is
 * answered from a timer: save dialogs, message boxes, nested previews, the status window and
 * tracking. Opened points the desktop opener at a script that appends each opened file's text to a
 * list file. The tests then check labels, files written below copy-out folders, and
 * CORRESPONDENCE_RECIPIENTS and DOC_WORKFLOW rows. After changing rows, a test opens a new form.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Correspondence;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>frmMailPreview, opened as the program's start opens it ("preview IDOC_ID"), on the rows of PreviewData.</summary>
    public class PreviewTests : PreviewData
    {
        /// <summary>
        /// Each call gets new Tools, so each form runs under its own session for sLoginName.
        /// </summary>
        static Form Open(string sLoginName, int iDocId)
        {
            return Open(Db.NewTools(sLoginName), "preview", iDocId.ToString());
        }

        /// <summary>Selects the attachment and clicks its context menu item (View or Copy Out).</summary>
        static List<string> Attachment(Form oForm, string sName, string sMenuItem, Action<Form> oAnswer)
        {
            // Selecting only the named item makes the menu act on that one attachment. The result
            // lists the dialogs' texts in order and is empty when none opened.
            ListView oList = Find<ListView>(oForm, "lsvAttachment");
            foreach (ListViewItem oItem in oList.Items)
                oItem.Selected = oItem.Text == sName;
            return Dialogs.While(() => oList.ContextMenuStrip.Items[sMenuItem].PerformClick(), oAnswer);
        }

        /// <summary>Answers the save dialog with sPath (typed into its file name box, not the file type box).</summary>
        static Action<Form> SaveAs(string sPath)
        {
            // The file type box is the plain ComboBox whose text holds a "*" pattern, so the name
            // box is the other one. Used on a message box that has no combo box, Single throws,
            // and Dialogs.While records the error and closes that box.
            return f =>
            {
                f.Controls.OfType<ComboBox>().Single(c => c.GetType() == typeof(ComboBox) && !c.Text.Contains("*")).Text = sPath;
                Dialogs.Click(f, "Save");
            };
        }

        /// <summary>
        /// Runs oAction with the desktop's opener (xdg-open) set, for text files, to a program that lists the files it
        /// is given; returns the contents of the files opened.
        /// </summary>
        internal static List<string> Opened(Action oAction)
        {
            // mimeapps.list maps text/plain to the desktop entry, whose Exec runs open.sh on the
            // file. The script appends the file's text and a newline to sList. The stored texts
            // are single lines with no trailing newline, so each opened file adds exactly one
            // line.
            string sXdg = Path.Combine(sTemp, "xdg"), sList = Path.Combine(sTemp, "opened");
            Directory.CreateDirectory(Path.Combine(sXdg, "applications"));
            File.WriteAllText(Path.Combine(sXdg, "mimeapps.list"), "[Default Applications]\ntext/plain=tprev-open.desktop\n");
            File.WriteAllText(Path.Combine(sXdg, "open.sh"), "cat \"$1\" >> " + sList + "; echo >> " + sList + "\n");
            File.WriteAllText(Path.Combine(sXdg, "applications", "tprev-open.desktop"),
                "[Desktop Entry]\nType=Application\nName=Test opener\nExec=sh " + Path.Combine(sXdg, "open.sh") + " %f\nMimeType=text/plain;\n");
            // The previous values are restored in finally, even when the action or the wait
            // throws.
            string sConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), sData = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", sXdg);
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", sXdg);
            try
            {
                // sList persists across calls within a test, so only the lines after the earlier
                // count belong to this action.
                int iBefore = File.Exists(sList) ? File.ReadAllLines(sList).Length : 0;
                oAction();
                // The opener runs apart from the form, so this polls for up to 10 seconds for the
                // list to grow. The extra 300 ms lets a later write finish. If nothing opens, an
                // empty list is returned.
                Stopwatch oWatch = Stopwatch.StartNew();
                while (oWatch.ElapsedMilliseconds < 10000 && (!File.Exists(sList) || File.ReadAllLines(sList).Length == iBefore))
                    System.Threading.Thread.Sleep(100);
                System.Threading.Thread.Sleep(300);
                return File.Exists(sList) ? File.ReadAllLines(sList).Skip(iBefore).ToList() : new List<string>();
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", sConfig);
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", sData);
            }
        }

        [Fact]
        public void Preview_shows_the_header_downloads_the_body_lists_the_attachments_and_marks_the_mail_read()
        {
            // Opened as the recipient, so the form shows the reply button and marks that user's
            // row read.
            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                // The caption is the DOC_NO, a dash, then the subject.
                Assert.Equal("TPREV-CORR-1-Site report", oForm.Text);
                Assert.Equal("TPREV-CORR-1", Find<Label>(oForm, "lblDocNo").Text);
                Assert.Equal("tprev_send", Find<Label>(oForm, "lblFrom").Text);
                Assert.Equal(new DateTime(2025, 3, 14, 9, 30, 0).ToString(), Find<Label>(oForm, "lblDate").Text);
                // Each recipient is shown as login followed by the user name in brackets, with a
                // trailing semicolon.
                Assert.Equal("tprev_rcpt(Rita Recipient);", Find<TextBox>(oForm, "txtTo").Text);
                Assert.Equal("tprev_cc(Carl Copy);", Find<TextBox>(oForm, "txtCC").Text);
                Assert.Equal("Site report", Find<TextBox>(oForm, "txtSub").Text);
                Assert.True(Button(oForm, "tsbReply").Available);    // not the creator
                Assert.False(Button(oForm, "tsbMainCorres").Available);

                // Mono's WebBrowser has no engine (its Url stays empty): the body is checked where the form put it
                Assert.Contains("Please find the site report attached.", File.ReadAllText(Path.Combine(TempFolder("tprev_rcpt"), "tprev_CORR-1.html")));
                // The associated file is listed under its file name and the referenced document
                // under its DOC_NO.
                Assert.Equal(new[] { "tprev_report.txt", "TPREV-DOC-1" },
                             Find<ListView>(oForm, "lsvAttachment").Items.Cast<ListViewItem>().Select(i => i.Text));
            }
            // Ordering by login puts tprev_cc's row first. Only the reader's row changes.
            DataTable oRead = Db.Get("*,SELECT RECIPIENTS, READ_STATUS, READ_ON FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID=99061 ORDER BY RECIPIENTS").Tables[0];
            Assert.Equal(0, oRead.Rows[0]["READ_STATUS"]);                  // tprev_cc
            Assert.Equal(DBNull.Value, oRead.Rows[0]["READ_ON"]);
            Assert.Equal(1, oRead.Rows[1]["READ_STATUS"]);                  // tprev_rcpt, who opened it
            Assert.NotEqual(DBNull.Value, oRead.Rows[1]["READ_ON"]);
        }

        [Fact]
        public void Opening_an_attachment_copies_it_to_the_attachments_folder_and_opens_it()
        {
            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                // Assert.Empty checks that View opened no dialog; the answer closes one if it
                // does.
                List<string> lstOpened = Opened(() => Assert.Empty(Attachment(oForm, "tprev_report.txt", "viewToolStripMenuItem", f => f.Close())));
                Assert.Equal(new[] { "Site report, week 11: foundations poured." }, lstOpened);
                // The file is copied under its own name; the referenced document below it is
                // copied as its DOC_NO plus the stored file's extension.
                Assert.True(File.Exists(Path.Combine(TempFolder("tprev_rcpt"), "Attachments", "tprev_report.txt")));

                lstOpened = Opened(() => Assert.Empty(Attachment(oForm, "TPREV-DOC-1", "viewToolStripMenuItem", f => f.Close())));
                Assert.Equal(new[] { "Drawing list rev B: A-101, A-102." }, lstOpened);
                Assert.True(File.Exists(Path.Combine(TempFolder("tprev_rcpt"), "Attachments", "TPREV-DOC-1.txt")));
            }
        }

        [Fact]
        public void A_stored_document_referenced_at_an_older_revision_opens_that_revision_with_a_warning()
        {
            // DOC_INFO now says revision 1, while DOC_REF_DOC still references 99062 at revision
            // 0. The preview is expected to open revision 0's file from DOC_INFO_REV and warn.
            int iOldFileId = Store(Path.Combine(sTemp, "tprev_drawings_rev0.txt"), "Drawing list rev A: A-101.");
            Db.Exec("UPDATE DOC_INFO SET INT_REV_NO=1 WHERE IDOC_ID=99062",
                    "INSERT INTO DOC_INFO_REV (IDOC_ID,INT_REV_NO,VERSION_NO,FILE_ID) VALUES (99062,0,0," + iOldFileId + ")");

            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                List<string> lstTexts = null;
                // Clicking OK dismisses the warning, after which the older file is handed to the
                // opener.
                List<string> lstOpened = Opened(() => lstTexts = Attachment(oForm, "TPREV-DOC-1", "viewToolStripMenuItem", f => Dialogs.Click(f, "OK")));
                Assert.Equal(new[] { "The attached revision/version of this document is not its latest one." }, lstTexts);
                Assert.Equal(new[] { "Drawing list rev A: A-101." }, lstOpened);
            }
        }

        [Fact]
        public void Copy_out_writes_the_attachments_and_where_the_rights_show_it_the_correspondence_below_the_configured_folder()
        {
            // Grants tsbCopyCorres through group 99061, which tprev_rcpt belongs to, so the
            // copy-correspondence button shows.
            Db.Exec("INSERT INTO SCREEN_RIGHTS VALUES ('Correspondence.exe','frmMailPreview','tsbCopyCorres',99061,1,NULL)");
            string sElsewhere = Path.Combine(sTemp, "elsewhere");
            Directory.CreateDirectory(sElsewhere);

            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                // Only the Save As dialog appears, and the stored content is written where it was
                // pointed.
                Assert.Equal(new[] { "Save As" }, Attachment(oForm, "tprev_report.txt", "saveToolStripMenuItem", SaveAs(Path.Combine(sCopyOutPath, "tprev_report.txt"))));
                Assert.Equal("Site report, week 11: foundations poured.", File.ReadAllText(Path.Combine(sCopyOutPath, "tprev_report.txt")));

                Attachment(oForm, "TPREV-DOC-1", "saveToolStripMenuItem", SaveAs(Path.Combine(sCopyOutPath, "tprev_drawings.txt")));
                Assert.Equal("Drawing list rev B: A-101, A-102.", File.ReadAllText(Path.Combine(sCopyOutPath, "tprev_drawings.txt")));

                // the genealogy's copy-out folder is the rule: a path outside it gets nothing, and the user is told
                Assert.Equal(new[] { "Save As", "Copy Out path should begin with " + sCopyOutPath },
                             Attachment(oForm, "tprev_report.txt", "saveToolStripMenuItem", f => { if (f.Text == "Save As") SaveAs(Path.Combine(sElsewhere, "tprev_report.txt"))(f); else Dialogs.Click(f, "OK"); }));
                Assert.False(File.Exists(Path.Combine(sElsewhere, "tprev_report.txt")));

                // The correspondence button saves the downloaded HTML body.
                ToolStripItem oCopyOut = Button(oForm, "tsbCopyCorres");
                Assert.True(oCopyOut.Available);
                Dialogs.While(() => oCopyOut.PerformClick(), SaveAs(Path.Combine(sCopyOutPath, "tprev_CORR-1.html")));
                Assert.Contains("Please find the site report attached.", File.ReadAllText(Path.Combine(sCopyOutPath, "tprev_CORR-1.html")));
            }
            // With the genealogy's path cleared, a new form enforces no folder.
            Db.Exec("UPDATE DP_LEVEL_DOC SET COMMON_COPY_OUT_PATH=NULL WHERE GENO_KEY=99061");
            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                Attachment(oForm, "tprev_report.txt", "saveToolStripMenuItem", SaveAs(Path.Combine(sElsewhere, "tprev_report.txt")));
                Assert.True(File.Exists(Path.Combine(sElsewhere, "tprev_report.txt")));   // no rule: any folder
            }
        }

        [Fact]
        public void Copy_out_of_a_projects_correspondence_is_below_the_projects_folder()
        {
            string sProjectPath = Path.Combine(sTemp, "project");
            Directory.CreateDirectory(sProjectPath);
            // The project's path replaces the genealogy's, which is cleared here, once document
            // 99061 is assigned to the project.
            Db.Exec("UPDATE DP_LEVEL_DOC SET COMMON_COPY_OUT_PATH=NULL WHERE GENO_KEY=99061",
                    "INSERT INTO ORDER_MASTER (ORDER_ID,ORDER_NO,COMMON_COPY_OUT_PATH) VALUES (99061,'TPREV-PRJ','" + sProjectPath + "')",
                    "UPDATE DOC_INFO SET ORDER_ID=99061 WHERE IDOC_ID=99061");
            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                // The genealogy folder is now refused, so nothing is written there.
                Attachment(oForm, "tprev_report.txt", "saveToolStripMenuItem", SaveAs(Path.Combine(sCopyOutPath, "tprev_report.txt")));
                Assert.False(File.Exists(Path.Combine(sCopyOutPath, "tprev_report.txt")));
                Attachment(oForm, "tprev_report.txt", "saveToolStripMenuItem", SaveAs(Path.Combine(sProjectPath, "tprev_report.txt")));
                Assert.True(File.Exists(Path.Combine(sProjectPath, "tprev_report.txt")));
            }
        }

        [Fact]
        public void Copy_out_of_a_document_the_user_may_not_read_lists_it_in_the_status_window_and_writes_nothing()
        {
            // sCopyOutPath starts empty each test, so Assert.Empty at the end proves nothing was
            // written.
            Db.Exec("INSERT INTO OBJECT_RIGHTS VALUES (1,99062,99062,1)");   // only Archivists may read TPREV-DOC-1
            string sMessage = null;
            DataTable oList = null;

            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                // The status window opens instead of a save dialog; its grid rows are read before
                // OK closes it.
                List<string> lstTexts = Attachment(oForm, "TPREV-DOC-1", "saveToolStripMenuItem", f =>
                {
                    sMessage = Find<Label>(f, "lblMessage").Text;
                    oList = (DataTable)Find<DataGridView>(f, "grdList").DataSource;
                    Dialogs.Click(f, "OK");
                });
                Assert.DoesNotContain("Save As", lstTexts);
            }
            Assert.Equal("Copy Out operation status for the following documents.", sMessage);
            Assert.Single(oList.Rows);
            // The row names the stored file's original name, not the DOC_NO shown in the list.
            Assert.Equal("tprev_drawings.txt", oList.Rows[0]["NAME"]);
            Assert.Equal("tprev_rcpt has no Read access to Document 99062.", oList.Rows[0]["ERROR_MESSAGE"]);
            Assert.Empty(Directory.GetFiles(sCopyOutPath));
        }

        [Fact]
        public void A_forward_shows_its_main_correspondence_and_its_forwarded_original_in_a_nested_preview()
        {
            // tprev_cc opens the forward, which CORRESPONDENCE_LINK ties to 99061.
            using (Form oForm = Open("tprev_cc", 99063))
            {
                Assert.True(Button(oForm, "tsbMainCorres").Available);
                string sNested = null;
                Dialogs.While(() => Button(oForm, "tsbMainCorres").PerformClick(), f => { sNested = f.Text; f.Close(); });
                Assert.Equal("TPREV-CORR-1-Site report", sNested);

                sNested = null;
                // The forwarded original is listed by its DOC_NO, and View opens it in a nested
                // preview, not the desktop opener.
                Attachment(oForm, "TPREV-CORR-1", "viewToolStripMenuItem", f => { sNested = f.Text; f.Close(); });
                Assert.Equal("TPREV-CORR-1-Site report", sNested);
            }
        }

        [Fact]
        public void Tracking_is_offered_to_the_sender_of_a_tracked_mail_only_and_opens_the_tracking_window()
        {
            // This first open as tprev_rcpt marks their row read, which gives the "Read by 1"
            // total checked below.
            using (Form oForm = Open("tprev_rcpt", 99061))   // the recipient reads it
                Assert.False(Button(oForm, "tsbTracking").Available);
            using (Form oForm = Open("tprev_rcpt", 99063))   // sent by tprev_rcpt, not tracked
                Assert.False(Button(oForm, "tsbTracking").Available);
            using (Form oForm = Open("tprev_send", 99061))
            {
                Assert.False(Button(oForm, "tsbReply").Available);   // the start opens the sender's mail as its creator's
                Assert.True(Button(oForm, "tsbTracking").Available);
                string sInfo = null;
                List<string> lstTexts = Dialogs.While(() => Button(oForm, "tsbTracking").PerformClick(), f =>
                {
                    sInfo = Find<Label>(f, "lblInfo").Text;
                    f.Close();
                });
                // Only the tracking window opened during the click.
                Assert.Single(lstTexts);
                Assert.Equal("This Message was sent on " + new DateTime(2025, 3, 14).ToString("dd-MMMM-yyyy") + "\nStatus Totals : Read by 1 recipients", sInfo);
            }
        }

        [Fact]
        public void Where_the_rights_show_Review_it_hands_the_correspondence_to_the_genealogys_workflow_team()
        {
            // The screen right on tsbReview goes to group 99061, so the recipient sees the button.
            Db.Exec("INSERT INTO SCREEN_RIGHTS VALUES ('Correspondence.exe','frmMailPreview','tsbReview',99061,1,NULL)");
            using (Form oForm = Open("tprev_rcpt", 99061))
            {
                Assert.True(Button(oForm, "tsbReview").Available);
                // Clicking hands the document to DP_LEVEL_DOC's WORK_FLOW_TEAM_ID, 99061, assigned
                // by the clicking user with status 0.
                Button(oForm, "tsbReview").PerformClick();
            }
            DataTable oRows = Db.Get("*,SELECT WF_TEAM_ID, ASSIGNED_BY, WF_STATUS FROM DOC_WORKFLOW WHERE IDOC_ID=99061").Tables[0];
            Assert.Single(oRows.Rows);
            Assert.Equal(99061, oRows.Rows[0]["WF_TEAM_ID"]);
            Assert.Equal("tprev_rcpt", oRows.Rows[0]["ASSIGNED_BY"]);
            Assert.Equal(0, oRows.Rows[0]["WF_STATUS"]);

            Db.Exec("UPDATE DP_LEVEL_DOC SET WORK_FLOW_TEAM_ID=NULL WHERE GENO_KEY=99061");   // no team: nothing assigned
            using (Form oForm = Open("tprev_rcpt", 99061))
                Button(oForm, "tsbReview").PerformClick();
            // The single row is the one from the first click; the second click added none.
            Assert.Single(Db.Get("*,SELECT 1 FROM DOC_WORKFLOW WHERE IDOC_ID=99061").Tables[0].Rows);
        }
    }
}
