/*
 * Drives the signatures form end to end. Each test seeds users, groups and signature rows, opens
 * the form as a given login, sets controls found by name and presses toolbar buttons. It then
 * checks CORRESPONDENCE_SIGNATURE, FILE_INDEX and the stored file contents, or the enabled and
 * visible state of controls. The constructor and Dispose both run sCleanup, so rows with the tsig_
 * prefix and groups 99051 to 99053 do not carry over between tests. Dialogs.While runs an action,
 * hands each dialog it raises to a callback and returns their texts, so Assert.Empty on its result
 * means the action raised no dialog.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Correspondence;
using DevExpress.ExpressApp.HtmlPropertyEditor.Win;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>Signatures through frmSignatures, opened as the program's start opens it, and the rules under it.</summary>
    public class SignatureTests : FormTests, IDisposable
    {
        // tsig_admin is an administrator; both users are in the group Signature testers (99051), tsig_user also in 99052
        const string sCleanup =
            "DELETE FROM SCREEN_RIGHTS WHERE GROUP_CODE BETWEEN 99051 AND 99053; DELETE FROM USERS_IN_GROUP WHERE LOGIN_NAME LIKE 'tsig_%';" +
            "DELETE FROM USER_GROUP_MSTR WHERE GROUP_CODE BETWEEN 99051 AND 99053; DELETE FROM USER_MSTR WHERE LOGIN_NAME LIKE 'tsig_%';" +
            "DELETE FROM FILE_INDEX WHERE ORIGINAL_F_NAME LIKE 'tsig_%';" +
            "DELETE FROM CORRESPONDENCE_SIGNATURE WHERE LOGIN_NAME LIKE 'tsig_%'";

        public SignatureTests()
        {
            // tsig_user belongs to 99051 and 99052 but not 99053, which the screen-rights test
            // depends on.
            Db.Exec(sCleanup,
                "INSERT INTO USER_MSTR (LOGIN_NAME,LOGIN_ID,USER_NAME,USERDISABLED) VALUES ('tsig_admin',99051,'Ada',0),('tsig_user',99052,'Ugo',0)",
                "INSERT INTO USER_GROUP_MSTR VALUES (99051,'Signature testers'),(99052,'Signature testers 2'),(99053,'Signature testers 3')",
                "INSERT INTO USERS_IN_GROUP VALUES ('tsig_admin',1),('tsig_admin',99051),('tsig_user',99051),('tsig_user',99052)");
        }

        public void Dispose()
        {
            Db.Exec(sCleanup);
        }

        /// <summary>
        /// The args go to the form as the program's start receives them; an optional third argument
        /// names the login whose signatures are shown.
        /// </summary>
        static Form Open(string sLoginName, params string[] args)
        {
            return Open(Db.NewTools(sLoginName), args);
        }

        /// <summary>Stores a signature file through the file store and gives it a CORRESPONDENCE_SIGNATURE row.</summary>
        static int Store(string sLoginName, int iMode, string sHtml)
        {
            // The temp file name starts with tsig_, so the FILE_INDEX row it produces falls under
            // sCleanup. SIGN_ID is 99050 plus the mode, so mode 2 gets 99052.
            int iFileId = Store(Path.Combine(Path.GetTempPath(), "tsig_" + iMode + ".html"), sHtml);
            Db.Exec("INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (" + (99050 + iMode) + ",'" + sLoginName + "'," + iFileId + "," + iMode + ")");
            return iFileId;
        }

        static DataTable Rows(string sLoginName)
        {
            // The LEFT JOIN keeps a signature row even when its file has no FILE_INDEX row, so a
            // missing file shows up as nulls instead of a missing row.
            return Db.Get("*,SELECT S.SIGN_ID,S.CORR_MODE,S.FILE_ID,F.ORIGINAL_F_NAME,F.FILE_TYPE FROM CORRESPONDENCE_SIGNATURE S " +
                          "LEFT JOIN FILE_INDEX F ON F.FILE_ID=S.FILE_ID WHERE S.LOGIN_NAME='" + sLoginName + "' ORDER BY S.CORR_MODE").Tables[0];
        }

        [Fact]
        public void Choosing_a_mode_shows_its_stored_signature()
        {
            // The position in this array is the cmbSignFor value of each mode, from 0 to 3.
            string[] sModes = { "All", "New", "Reply", "Forward" };
            for (int i = 0; i < 4; i++)
                Store("tsig_admin", i, "<p>" + sModes[i] + " signature</p>");

            using (Form oForm = Open("tsig_admin", "signatures"))
            {
                // Each pass selects a different mode, and the inner loop checks that the editor
                // holds the selected mode's text and none of the other three.
                for (int i = 3; i >= 0; i--)
                {
                    Find<ComboBox>(oForm, "cmbSignFor").SelectedValue = i;
                    string sHtml = Find<HtmlEditor>(oForm, "htmlEditor1").Html;
                    foreach (string sMode in sModes)
                        Assert.Equal(sMode == sModes[i], sHtml.Contains("<p>" + sMode + " signature</p>"));
                }
            }
        }

        [Fact]
        public void Saving_stores_a_new_file_then_overwrites_it_keeping_one_row_per_login_and_mode()
        {
            // A real image file on disk, referenced by path in the signature HTML.
            string sImage = Path.Combine(Path.GetTempPath(), "tsig_logo.png");
            using (Bitmap oBitmap = new Bitmap(4, 4))
                oBitmap.Save(sImage, System.Drawing.Imaging.ImageFormat.Png);

            using (Form oForm = Open("tsig_admin", "signatures"))
            {
                Find<ComboBox>(oForm, "cmbSignFor").SelectedValue = 2;
                Find<HtmlEditor>(oForm, "htmlEditor1").Html = "<p>Regards, Ada</p><img src=\"" + sImage + "\">";
                // Saving raises no dialog; any dialog would be closed and its text would fail the
                // assertion.
                Assert.Empty(Dialogs.While(() => Button(oForm, "tspSave").PerformClick(), f => f.Close()));

                DataTable oRows = Rows("tsig_admin");
                Assert.Single(oRows.Rows);
                Assert.Equal(2, oRows.Rows[0]["CORR_MODE"]);
                // The stored file is named after the login and the mode.
                Assert.Equal("tsig_admin_2.html", oRows.Rows[0]["ORIGINAL_F_NAME"]);
                Assert.Equal(".html", oRows.Rows[0]["FILE_TYPE"]);
                int iFileId = (int)oRows.Rows[0]["FILE_ID"];
                string sStored = Stored(iFileId);
                Assert.Contains("<p>Regards, Ada</p>", sStored);
                Assert.Contains("<img src=\"data:image/png;base64,/9j/", sStored);   // JPEG bytes, as the form encodes them
                // The local image path does not survive the save; the image is embedded in the
                // stored HTML instead.
                Assert.DoesNotContain(sImage, sStored);

                Find<HtmlEditor>(oForm, "htmlEditor1").Html = "<p>Best, Ada</p>";
                // The second save keeps the same single row and FILE_ID and replaces the file's
                // content.
                Assert.Empty(Dialogs.While(() => Button(oForm, "tspSave").PerformClick(), f => f.Close()));

                oRows = Rows("tsig_admin");
                Assert.Single(oRows.Rows);
                Assert.Equal(iFileId, oRows.Rows[0]["FILE_ID"]);
                Assert.Contains("<p>Best, Ada</p>", Stored(iFileId));
                Assert.DoesNotContain("Regards", Stored(iFileId));
            }
        }

        [Fact]
        public void Removing_deletes_the_row_and_clears_the_editor()
        {
            Store("tsig_admin", 1, "<p>New signature</p>");
            Store("tsig_admin", 2, "<p>Reply signature</p>");

            using (Form oForm = Open("tsig_admin", "signatures"))
            {
                Find<ComboBox>(oForm, "cmbSignFor").SelectedValue = 1;
                Assert.Contains("New signature", Find<HtmlEditor>(oForm, "htmlEditor1").Html);

                // The confirmation is answered Yes and the success message OK; the returned texts
                // show both dialogs in order.
                List<string> lstTexts = Dialogs.While(() => Button(oForm, "tsbRemove").PerformClick(), f => Dialogs.Click(f, "Yes", "OK"));

                Assert.Equal(new[] { "Do you want to remove the selected signature?", "Successfully removed" }, lstTexts);
                DataTable oRows = Rows("tsig_admin");
                // Only the Reply row (mode 2) remains; removal touches the selected mode alone.
                Assert.Single(oRows.Rows);
                Assert.Equal(2, oRows.Rows[0]["CORR_MODE"]);
                Assert.DoesNotContain("New signature", Find<HtmlEditor>(oForm, "htmlEditor1").Html);
            }
        }

        [Fact]
        public void Where_the_rights_show_New_the_name_dialog_adds_a_named_entry()
        {
            // Columns by position: module, form, control, group, then a show flag and an enable
            // flag, as the commented rows in the rights test use them.
            Db.Exec("INSERT INTO SCREEN_RIGHTS VALUES ('Correspondence.exe','frmSignatures','tsbNew',99051,1,NULL)");

            using (Form oForm = Open("tsig_user", "signatures"))
            {
                // tsig_user is in 99051, so the grant makes New available.
                Assert.True(Button(oForm, "tsbNew").Available);

                // The name dialog gets "Formal" and is confirmed with OK.
                List<string> lstTexts = Dialogs.While(() => Button(oForm, "tsbNew").PerformClick(), f =>
                {
                    Find<TextBox>(f, "txtSignName").Text = "Formal";
                    Dialogs.Click(f, "OK");
                });

                Assert.Equal(new[] { "New Signature - tsig_user" }, lstTexts);
                // The private dataset is read by reflection to show the new entry exists in the
                // form before anything is saved.
                DataSet oDs = (DataSet)typeof(frmSignatures).GetField("oDsSignDetails", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oForm);
                DataRow[] oRows = oDs.Tables[0].Select("SIGN_NAME='Formal'");
                Assert.Single(oRows);
                Assert.True((int)oRows[0]["SIGN_ID"] > 0);
            }
        }

        [Fact]
        public void Only_an_administrator_may_change_another_users_signatures()
        {
            // A non-administrator viewing the administrator's signatures gets Save, Remove and New
            // disabled.
            using (Form oForm = Open("tsig_user", "signatures", "tsig_admin"))
            {
                Assert.False(Button(oForm, "tspSave").Enabled);
                Assert.False(Button(oForm, "tsbRemove").Enabled);
                Assert.False(Button(oForm, "tsbNew").Enabled);
            }
            // The administrator viewing the other user's signatures may save and remove.
            using (Form oForm = Open("tsig_admin", "signatures", "tsig_user"))
            {
                Assert.True(Button(oForm, "tspSave").Enabled);
                Assert.True(Button(oForm, "tsbRemove").Enabled);
            }
        }

        [Fact]
        public void Screen_rights_of_the_users_groups_apply_and_a_grant_wins()
        {
            Db.Exec("INSERT INTO SCREEN_RIGHTS VALUES " +
                    "('Correspondence.exe','frmSignatures','tsbClose',99051,0,NULL)," +       // hidden
                    "('Correspondence.exe','frmSignatures','cmbSignFor',99051,NULL,0)," +     // disabled, still visible
                    "('Correspondence.exe','frmSignatures','cmbSignName',99051,0,NULL)," +    // hidden by one group,
                    "('Correspondence.exe','frmSignatures','cmbSignName',99052,1,NULL)," +    // shown by another: shown
                    "('Correspondence.exe','frmSignatures','label1',99053,1,NULL)," +         // not the user's group
                    "('Correspondence.exe','frmOther','tsbRemove',99051,NULL,0)," +           // another form
                    "('Other.exe','frmSignatures','tspSave',99051,NULL,0)");                  // another module

            using (Form oForm = Open("tsig_user", "signatures"))
            {
                Assert.False(Button(oForm, "tsbClose").Available);
                Assert.False(Find<ComboBox>(oForm, "cmbSignFor").Enabled);
                Assert.True(Find<ComboBox>(oForm, "cmbSignFor").Visible);
                Assert.True(Find<ComboBox>(oForm, "cmbSignName").Visible);
                Assert.False(Find<Label>(oForm, "label1").Visible);
                // The rows for another form and another module do not apply, so these buttons stay
                // enabled.
                Assert.True(Button(oForm, "tsbRemove").Enabled);
                Assert.True(Button(oForm, "tspSave").Enabled);
                Assert.False(Button(oForm, "tsbNew").Available);   // no row: as Load left it
            }
        }

        [Fact]
        public void The_file_store_refuses_an_unknown_file_id()
        {
            // Db.NewTools() is called here without a login name.
            Tools oTools = Db.NewTools();
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            string sTarget = Path.Combine(Path.GetTempPath(), "tsig_unknown.html");
            // The target is removed first, so its absence after the refused copy proves nothing
            // was written.
            File.Delete(sTarget);
            string sErr = string.Empty;

            Assert.Equal(-1, oFileManager.Copy(-5, sTarget, ref sErr));
            Assert.Equal("File -5 is not in the file store.", sErr);
            Assert.False(File.Exists(sTarget));
            File.WriteAllText(sTarget, "x");
            sErr = string.Empty;
            // Overwrite is refused even with an existing source file, and nothing appears in the
            // store under "-5".
            Assert.Equal(-1, oFileManager.Overwrite(-5, sTarget, ref sErr));
            Assert.Equal("File -5 is not in the file store.", sErr);
            Assert.False(File.Exists(Path.Combine(oTools.FileStorePath, "-5")));
        }
    }
}
