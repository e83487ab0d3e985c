/*
 * Drives the compose form as a user would and checks both what it shows and what it writes to the
 * database. Each test opens the form for a login with the arguments the program start takes ("new"
 * with a genealogy key, "open" with a document id, "preview", "tracking"). It then acts by calling
 * the controls' protected event methods through reflection and answers each dialog those actions
 * raise through Dialogs.While. xUnit builds a new instance for every test, so the constructor's
 * cleanup and seed and Dispose's cleanup bracket each one. Every row and file the tests make
 * carries the tcmp_ prefix or a key from 99091 to 99099, which is how sCleanup finds them again.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Correspondence;
using DevExpress.ExpressApp.HtmlPropertyEditor.Win;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>
    /// The compose form (frmNewCorrespondence), opened as the program's start opens it ("new [GENO_KEY]", "open IDOC_ID"):
    /// tcmp_send writes to tcmp_to and tcmp_cc in the genealogy Correspondence/Letters (99091). tcmp_send has a signature
    /// for new mails.
    /// </summary>
    public class ComposeTests : FormTests, IDisposable
    {
        // the rows of tcmp_send's correspondence and documents, and of the mails they sent
        const string sDocs = "SELECT IDOC_ID FROM DOC_INFO WHERE CREATED_BY LIKE 'tcmp_%'";
        /// <summary>
        /// In LIKE the underscore stands for any one character, so 'tcmp_%' takes every value of at
        /// least five characters beginning with tcmp; the seeded logins tcmp_send, tcmp_to and
        /// tcmp_cc all match.
        /// </summary>
        const string sCorrs = "SELECT CORR_ID FROM DOC_CORRESPONDENCE WHERE MAIL_FROM LIKE 'tcmp_%'";
        /// <summary>
        /// The queue's recipients and attachments are found through MAIL_QUEUE by this subquery, so
        /// they have to be deleted before the queue rows themselves.
        /// </summary>
        const string sMails = "SELECT MAIL_ID FROM MAIL_QUEUE WHERE MAIL_FROM LIKE 'tcmp_%'";
        /// <summary>
        /// The order matters because sDocs, sCorrs and sMails find their rows through DOC_INFO,
        /// DOC_CORRESPONDENCE and MAIL_QUEUE: each delete using one of them comes before the delete
        /// of that parent table, and file rows reached through DOC_INFO_ASSO go before the
        /// associations. Seeded documents such as 99091 have no CREATED_BY, so the IDOC_ID range
        /// removes them, and the delete on ORIGINAL_F_NAME takes whatever tcmp_-named file rows
        /// remain. Users go last, after their group memberships.
        /// </summary>
        static readonly string sCleanup =
            "DELETE FROM CORRESPONDENCE_LINK WHERE PARENT_CORR_ID IN (" + sCorrs + ") OR REPLY_CORR_ID IN (" + sCorrs + ");" +
            "DELETE FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID IN (" + sCorrs + "); DELETE FROM DOC_CORRESPONDENCE WHERE MAIL_FROM LIKE 'tcmp_%';" +
            "DELETE FROM MAIL_QUEUE_RECIPIENTS WHERE MAIL_ID IN (" + sMails + "); DELETE FROM MAIL_QUEUE_ATTACHMENTS WHERE MAIL_ID IN (" + sMails + ");" +
            "DELETE FROM MAIL_QUEUE WHERE MAIL_FROM LIKE 'tcmp_%';" +
            "DELETE FROM FILE_INDEX WHERE FILE_ID IN (SELECT FILE_ID FROM DOC_INFO_ASSO WHERE LINK_OBJECT_ID IN (" + sDocs + "));" +
            "DELETE FROM DOC_INFO_ASSO WHERE LINK_OBJECT_ID IN (" + sDocs + "); DELETE FROM DOC_REF_DOC WHERE IDOC_ID IN (" + sDocs + ");" +
            "DELETE FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID IN (" + sDocs + "); DELETE FROM REPLICATION_REQUEST WHERE IDOC_ID IN (" + sDocs + ");" +
            "DELETE FROM DOC_INFO_VER WHERE IDOC_ID IN (" + sDocs + "); DELETE FROM DOC_INFO_REV WHERE IDOC_ID IN (" + sDocs + ");" +
            "DELETE FROM FILE_INDEX WHERE FILE_ID IN (SELECT FILE_ID FROM DOC_INFO WHERE CREATED_BY LIKE 'tcmp_%'); DELETE FROM DOC_INFO WHERE CREATED_BY LIKE 'tcmp_%';" +
            "DELETE FROM DOC_INFO WHERE IDOC_ID BETWEEN 99091 AND 99099; DELETE FROM CORR_TEMPLATE_MSTR WHERE TEMPLATE_ID BETWEEN 99091 AND 99099;" +
            "DELETE FROM MAIL_SETTINGS_USR WHERE LOGIN_NAME LIKE 'tcmp_%'; DELETE FROM USER_CACHE WHERE LOGIN_NAME LIKE 'tcmp_%'; DELETE FROM USER_PERSONAL_SETTINGS WHERE LOGIN_NAME LIKE 'tcmp_%';" +
            "DELETE FROM CORRESPONDENCE_SIGNATURE WHERE LOGIN_NAME LIKE 'tcmp_%'; DELETE FROM FILE_INDEX WHERE ORIGINAL_F_NAME LIKE 'tcmp_%';" +
            "DELETE FROM CUSTOM_LOV_MSTR WHERE CHAR_ID = 99091; DELETE FROM CUSTOM_OBJECT_TYPE_CHAR_LINK WHERE CHAR_ID = 99091;" +
            "DELETE FROM CUSTOM_CHAR_MSTR WHERE CHAR_ID = 99091; DELETE FROM REV_SERIES_DTL_MSTR WHERE REV_SERIES_ID = 99091; DELETE FROM PROJECT_VIEW WHERE ORDER_ID = 99091; DELETE FROM CUSTOM_CLASS_MSTR WHERE CLASS_ID = 99091;" +
            "DELETE FROM ORDER_RESOURCES_EXT WHERE ORDER_ID BETWEEN 99091 AND 99099; DELETE FROM ORDER_MASTER WHERE ORDER_ID BETWEEN 99091 AND 99099;" +
            "DELETE FROM OBJECT_GENO_FIELDS WHERE GENO_KEY BETWEEN 99091 AND 99099; DELETE FROM OBJECT_GENO_VIEW_LINK WHERE GENO_KEY BETWEEN 99091 AND 99099;" +
            "DELETE FROM DP_LEVEL_DOC WHERE GENO_KEY BETWEEN 99091 AND 99099; DELETE FROM GENEALOGY WHERE GENO_KEY BETWEEN 99091 AND 99099;" +
            "DELETE FROM USERS_IN_GROUP WHERE LOGIN_NAME LIKE 'tcmp_%'; DELETE FROM USER_GROUP_MSTR WHERE GROUP_CODE BETWEEN 99091 AND 99099;" +
            "DELETE FROM USER_MSTR WHERE LOGIN_NAME LIKE 'tcmp_%'";

        /// <summary>
        /// Every file the tests write goes under sTemp; sPickup is where sent mails end up as
        /// files, which the Send test reads back. The constructor deletes the whole folder first,
        /// so no file of an earlier test is counted.
        /// </summary>
        protected static readonly string sTemp = Path.Combine(Path.GetTempPath(), "tcmp"), sPickup = Path.Combine(sTemp, "pickup");
        /// <summary>
        /// Field initialisers run before the constructor body, so this holds the thread's culture
        /// from before the switch to en-GB, and Dispose puts it back.
        /// </summary>
        readonly System.Globalization.CultureInfo oCulture = System.Threading.Thread.CurrentThread.CurrentCulture;

        public ComposeTests()
        {
            // The tracking test formats today with dd-MMMM-yyyy, whose month name follows the
            // current culture, so the expected text uses en-GB names.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-GB");   // App.config's Culture

            if (Directory.Exists(sTemp))
                Directory.Delete(sTemp, true);
            Directory.CreateDirectory(sTemp);
            // Cleanup runs before the seed as well as in Dispose, so rows left by a run that
            // stopped before Dispose cannot clash with the fixed keys inserted next.
            Db.Exec(sCleanup);
            // Seeds each test's starting point: sender, To and Cc users, the group TCMP_SITE
            // holding tcmp_to and tcmp_cc but not the sender, genealogy 99091 with its
            // correspondence settings, project TCMP-PRJ whose MAIL_ID lands in Cc when picked,
            // stored document TCMP-DOC-1, the custom property Discipline (field CHAR_91, values
            // Civil and Electrical) and tcmp_send's signature. Store's result is spliced in as the
            // FILE_ID of the row. The view fields are copied from genealogy 1's view 3 with blank
            // defaults, plus CHAR_91 as a custom, non-mandatory field with SL_NO 99.
            Db.Exec(                "INSERT INTO USER_MSTR (LOGIN_NAME,LOGIN_ID,USER_NAME,EXT_MAIL_ID) VALUES ('tcmp_send',99091,'Sam Sender','sam@example.com')," +
                    "('tcmp_to',99092,'Tom To','tom@example.com'),('tcmp_cc',99093,'Cora Copy','cora@example.com')",
                "INSERT INTO USER_GROUP_MSTR VALUES (99091,'TCMP_SITE')",
                "INSERT INTO USERS_IN_GROUP VALUES ('tcmp_to',99091),('tcmp_cc',99091)",
                "INSERT INTO GENEALOGY (GENO_KEY,GENEALOGY_STRING) VALUES (99091,'Correspondence/Letters')",
                "INSERT INTO DP_LEVEL_DOC (GENO_KEY,GENO_CORRES,CORR_SOURCE,CORRESPONDENCE_TYPE,CAN_CHANGE_NUM_LOGIC) VALUES (99091,1,1,1,1)",
                "INSERT INTO ORDER_MASTER (ORDER_ID,ORDER_NO,MAIL_ID) VALUES (99091,'TCMP-PRJ','site@example.com')",
                "INSERT INTO DOC_INFO (IDOC_ID,DOC_NO,DOC_DESCRIPTION,FILE_ID) VALUES (99091,'TCMP-DOC-1','Drawing list'," + Store(Path.Combine(sTemp, "tcmp_drawings.txt"), "Drawing list rev B") + ")",
                "INSERT INTO CUSTOM_CLASS_MSTR VALUES (99091)",
                "INSERT INTO CUSTOM_CHAR_MSTR (CHAR_ID,CHAR_NAME,CLASS_ID,DATA_TYPE,LOV_TYPE) VALUES (99091,'Discipline',99091,1,1)",
                "INSERT INTO CUSTOM_OBJECT_TYPE_CHAR_LINK (CHAR_ID,OBJECT_TYPE,FIELD_NAME) VALUES (99091,0,'CHAR_91')",
                "INSERT INTO CUSTOM_LOV_MSTR (LOV_ID,CLASS_ID,CHAR_ID,LOV_VALUE,LOV_DISPLAY) VALUES (99091,99091,99091,'Civil','Civil'),(99092,99091,99091,'Electrical','Electrical')",
                // the genealogy shows the seed's correspondence view (3) and the custom property
                "INSERT INTO OBJECT_GENO_VIEW_LINK (VIEW_ID,GENO_KEY,IS_SELECTED_VIEW) VALUES (3,99091,1)",
                "INSERT INTO OBJECT_GENO_FIELDS (GENO_KEY,VIEW_ID,FIELD_NAME,GROUP_ID,IS_MANDATORY,DEFAULT_VALUE,DEFAULT_VALUE_INTERNAL,IS_CORRESPONDENCE,IS_SELECTED_VIEW,IS_CUSTOM,SL_NO) " +
                    "SELECT 99091,3,FIELD_NAME,GROUP_ID,IS_MANDATORY,'','',IS_CORRESPONDENCE,1,IS_CUSTOM,SL_NO FROM OBJECT_GENO_FIELDS WHERE GENO_KEY=1 AND VIEW_ID=3 " +
                    "UNION ALL SELECT 99091,3,'CHAR_91',1,0,'','',0,1,1,99",
                "INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (99091,'tcmp_send'," +
                    Store(Path.Combine(sTemp, "tcmp_sign.html"), "<p>Kind regards, Sam</p>") + ",1)");
        }

        /// <summary>
        /// xUnit calls Dispose after every test, a failing one too, so the culture and the database
        /// are restored whatever the test left behind; being virtual, a derived class can extend
        /// it.
        /// </summary>
        public virtual void Dispose()
        {
            System.Threading.Thread.CurrentThread.CurrentCulture = oCulture;
            Db.Exec(sCleanup);
        }

        /// <summary>
        /// Opens the form as sLoginName with args as on the program's command line, for example
        /// "new" and "99091", or "open" and a document id. The pickup folder is set on the Tools
        /// before the form exists, so mail the form sends lands in sPickup, where the Send test
        /// reads it.
        /// </summary>
        protected static Form Open(string sLoginName, params string[] args)
        {
            Tools oTools = Db.NewTools(sLoginName);
            oTools.MailPickupDirectory = sPickup;   // App.config's MailPickupDirectory
            return Open(oTools, args);
        }

        /// <summary>The property grid's row of the field.</summary>
        protected static DataRow Property(Form oForm, string sFieldName)
        {
            // The grid's DataSource may be a DataTable or a DataView; for a view its whole Table
            // is searched, so a row hidden by the view's filter is still found. The first matching
            // row is returned, and null when there is none, which tests use to check that a field
            // such as DOC_NO is absent.
            object oSource = Find<DevExpress.XtraGrid.GridControl>(oForm, "grdDocProperties").DataSource;
            DataRow[] oRows = (oSource as DataTable ?? ((DataView)oSource).Table).Select("FIELD_NAME='" + sFieldName + "'");
            return oRows.Length > 0 ? oRows[0] : null;
        }

        /// <summary>Clicks the property's value in the grid, as the user does, and returns the editor that opens there.</summary>
        protected static Control Edit(Form oForm, string sFieldName)
        {
            // The cells are a DataGridView hosted inside the GridControl. Every group is expanded
            // first so each property row has a cell to click, and the value column is the one
            // whose header equals the caption of the view's DEFAULT_VALUE column.
            DevExpress.XtraGrid.GridControl oGrid = Find<DevExpress.XtraGrid.GridControl>(oForm, "grdDocProperties");
            DevExpress.XtraGrid.Views.Grid.GridView oView = (DevExpress.XtraGrid.Views.Grid.GridView)oGrid.MainView;
            oView.ExpandAllGroups();
            DataGridView oCells = oGrid.Controls.OfType<DataGridView>().Single();
            int iValue = oCells.Columns.Cast<DataGridViewColumn>().Single(c => c.HeaderText == oView.Columns["DEFAULT_VALUE"].Caption).Index;
            // Each row's value cell is made current in turn and the view's focused data row read
            // back until the row of sFieldName comes up. Moving the current cell also closes an
            // editor left open by an earlier Edit, which is how a test commits a value before
            // checking it.
            for (int i = 0; i < oCells.Rows.Count; i++)
            {
                oCells.CurrentCell = oCells.Rows[i].Cells[iValue];
                DataRow oRow = oView.GetFocusedDataRow();
                if (oRow == null || oRow["FIELD_NAME"].ToString() != sFieldName)
                    continue;
                // OnCellClick opens the editor in the clicked cell; DoEvents lets it be created,
                // and Single then demands exactly one BaseEdit among the grid's child controls.
                Invoke(oCells, "OnCellClick", new DataGridViewCellEventArgs(iValue, i));
                Application.DoEvents();
                return oCells.Controls.OfType<DevExpress.XtraEditors.BaseEdit>().Single();
            }
            // No row matched: the message gives the cell row count, the view's filter and row
            // count, and FIELD_NAME/VIEW_ID/VIEW_TYPE of each of its rows, showing which fields
            // the genealogy's view brought.
            throw new InvalidOperationException("no property " + sFieldName + " in " + oCells.Rows.Count + " " + ((DataView)oView.DataSource).RowFilter + " " + ((DataView)oView.DataSource).Count + string.Join(",", ((DataView)oView.DataSource).ToTable().Rows.Cast<DataRow>().Select(r => r["FIELD_NAME"] + "/" + r["VIEW_ID"] + "/" + r["VIEW_TYPE"])));
        }

        /// <summary>Clicks the editor's button ("x" picks, ">" clears, as the form tags them) and answers the dialogs it opens.</summary>
        protected static List<string> Press(Control oEditor, string sButton, Action<Form> oAnswer)
        {
            // The button is found by its text; Single fails if the editor has none or several with
            // that text.
            Button oButton = oEditor.Controls.OfType<Button>().Single(b => b.Text == sButton);   // not selectable: PerformClick would not click it
            // Dialogs.While runs the click and hands each dialog raised to oAnswer; the dialog
            // texts it returns let a test assert which dialogs appeared, an empty list meaning
            // none.
            return Dialogs.While(() => Invoke(oButton, "OnClick", EventArgs.Empty), oAnswer);
        }

        /// <summary>Calls a control's protected event method, as the user's action would.</summary>
        protected static void Invoke(Control oControl, string sMethod, EventArgs e)
        {
            // GetMethod matches the exact runtime type of e, so a KeyEventArgs finds
            // OnKeyDown(KeyEventArgs) and EventArgs.Empty finds OnClick(EventArgs); with no match
            // it returns null and Invoke throws. The call dispatches to the control's override and
            // raises its event as the user's action would, and an exception from the form arrives
            // wrapped in TargetInvocationException.
            oControl.GetType().GetMethod(sMethod, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance, null, new[] { e.GetType() }, null)
                .Invoke(oControl, new object[] { e });
        }

        protected static int Count(string sTable)
        {
            // sTable is appended after FROM as it stands, so it may carry a WHERE clause, as in
            // "DOC_INFO WHERE CREATED_BY = 'tcmp_send'". Convert.ToInt32 accepts whatever integer
            // type the database returns for COUNT(*).
            return Convert.ToInt32(Db.Get("*,SELECT COUNT(*) AS N FROM " + sTable).Tables[0].Rows[0]["N"]);
        }

        /// <summary>
        /// Counting DOC_INFO before and after shows that opening a new draft writes no document
        /// row, although a document number is already shown.
        /// </summary>
        [Fact]
        public void New_opens_a_blank_draft_with_the_signature_the_genealogys_properties_and_a_document_number()
        {
            int iDocs = Count("DOC_INFO");
            // Passing 99091 preselects the seeded genealogy, so its fields, DOC_NO among them, are
            // present from the start; DOC_DESCRIPTION's mandatory flag comes from genealogy 1's
            // view fields copied by the seed.
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                Assert.Contains("<p>Kind regards, Sam</p>", Find<HtmlEditor>(oForm, "htmlMessage").Html);
                Assert.Equal("", Find<Control>(oForm, "txtSubject").Text);
                Assert.Equal("Type User(s) for Action here.", Find<Control>(oForm, "txtTo").Text);
                Assert.Equal("Correspondence/Letters", Property(oForm, "GENO_KEY")["DEFAULT_VALUE"]);
                Assert.Matches(@"^COR-\d{4}-\d{5}$", Property(oForm, "DOC_NO")["DEFAULT_VALUE"].ToString());
                // LETTER_DATE holds a date and a time, so only its first ten characters, the date
                // in dd-MM-yyyy, are compared with today.
                Assert.Equal(DateTime.Now.ToString("dd-MM-yyyy"), Property(oForm, "LETTER_DATE")["DEFAULT_VALUE"].ToString().Substring(0, 10));
                Assert.Equal(1, Property(oForm, "DOC_DESCRIPTION")["IS_MANDATORY"]);
            }
            Assert.Equal(iDocs, Count("DOC_INFO"));
        }

        /// <summary>Types into the recipient box at its end, a key at a time, as the user does.</summary>
        protected static void Type(Control oBox, string sText)
        {
            // Each character is appended, the caret moved to the end and a key-up raised, so the
            // box sees the text after every keystroke; Keys.A is sent for every character, whether
            // letter, '+', ';' or '@'. The box must be a RichTextBox, or the cast throws.
            foreach (char c in sText)
            {
                oBox.Text += c;
                ((RichTextBox)oBox).SelectionStart = oBox.Text.Length;
                Invoke(oBox, "OnKeyUp", new KeyEventArgs(Keys.A));
            }
        }

        /// <summary>
        /// A whole key press, down then up, for keys whose effect the tests rely on, such as Return
        /// to take a suggestion or the semicolon to end an entry.
        /// </summary>
        protected static void Press(Control oBox, Keys eKey)
        {
            Invoke(oBox, "OnKeyDown", new KeyEventArgs(eKey));
            Invoke(oBox, "OnKeyUp", new KeyEventArgs(eKey));
        }

        [Fact]
        public void To_and_Cc_take_logins_groups_and_addresses_typed_or_picked_and_refuse_an_unknown_login()
        {
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                Control txtTo = Find<Control>(oForm, "txtTo"), txtcC = Find<Control>(oForm, "txtcC");
                Invoke(txtTo, "OnEnter", EventArgs.Empty);
                Assert.Equal("", txtTo.Text);
                // tcmp_t suggests tcmp_to alone, since tcmp_send and tcmp_cc already differ at the
                // sixth character.
                Type(txtTo, "tcmp_t");
                ListBox oList = (ListBox)oForm.Controls.Find("lstSuggestion", true)[0];
                Assert.Equal(new[] { "tcmp_to(Tom To)" }, oList.Items.Cast<string>());
                Press(txtTo, Keys.Return);
                Type(txtTo, "+tcmp_si");
                // The items are sorted before comparing, so only which suggestions appear is
                // checked, not their order.
                Assert.Equal(new[] { "+TCMP_SITE", "tcmp_cc(Cora Copy)", "tcmp_to(Tom To)" }, oList.Items.Cast<string>().OrderBy(s => s));
                Press(txtTo, Keys.OemSemicolon);
                Type(txtTo, "ext@example.org;");
                Assert.Equal("tcmp_to(Tom To);+TCMP_SITE;ext@example.org;", txtTo.Text);
                Invoke(txtTo, "OnValidating", new System.ComponentModel.CancelEventArgs());
                Assert.Equal("Yes", Property(oForm, "REPLY_REQUIRED")["DEFAULT_VALUE"]);   // the first To entry is asked to reply

                // the To button lists the users, the typed ones checked; the groups and addresses stay
                Assert.Equal(new[] { "Select Users" }, Dialogs.While(() => Find<Button>(oForm, "btnTo").PerformClick(), Pick("tcmp_to", "tcmp_send")));
                // After the picker the checked users come first, then the address, then the group,
                // with no closing ';'.
                Assert.Equal("tcmp_to(Tom To);tcmp_send(Sam Sender);ext@example.org;+TCMP_SITE", txtTo.Text);
                Assert.Equal(new[] { "Select Users" }, Dialogs.While(() => Find<Button>(oForm, "btnCc").PerformClick(), Pick("tcmp_cc")));
                Assert.Equal("tcmp_cc(Cora Copy)", txtcC.Text);

                // Text is set directly, without OnEnter or OnValidating; Send's single dialog
                // names nobody as the only invalid entry, so tcmp_cc(Cora Copy) in the same box
                // passes.
                txtcC.Text = "tcmp_cc(Cora Copy);nobody";
                Find<Control>(oForm, "txtSubject").Text = "Site visit";
                Assert.Equal(new[] { "These users or e-mail addresses are not valid: nobody" },
                             Dialogs.While(() => Button(oForm, "tsbSend").PerformClick(), f => Dialogs.Click(f, "OK")));
            }
        }

        /// <summary>Answers the genealogy tree by choosing the node.</summary>
        protected static Action<Form> Genealogy(string sGenealogy)
        {
            // The node is looked up across the whole tree by its full text, for example
            // Correspondence/Letters; Single throws unless exactly one node has that text.
            return f =>
            {
                TreeView oTree = Find<TreeView>(f, "tvGenealogy");
                oTree.SelectedNode = Nodes(oTree.Nodes).Single(n => n.Text == sGenealogy);
                Dialogs.Click(f, "OK");
            };
        }

        /// <summary>Answers a search list: selects the row (checks the rows, in a list with check boxes) shown as given, then OK.</summary>
        protected static Action<Form> Pick(params string[] sTexts)
        {
            // Every item is written, not only the named ones, so an item the form had checked or
            // selected beforehand is cleared unless named; with check boxes several items can be
            // picked at once.
            return f =>
            {
                ListView oList = Find<ListView>(f, "lsvRows");
                foreach (ListViewItem oItem in oList.Items)
                    if (oList.CheckBoxes)
                        oItem.Checked = sTexts.Contains(oItem.Text);
                    else
                        oItem.Selected = sTexts.Contains(oItem.Text);
                Dialogs.Click(f, "OK");
            };
        }

        static IEnumerable<TreeNode> Nodes(TreeNodeCollection oNodes)
        {
            // Flattens the tree depth-first, each node followed by all its descendants, so a node
            // at any level can be matched.
            return oNodes.Cast<TreeNode>().SelectMany(n => new[] { n }.Concat(Nodes(n.Nodes)));
        }

        /// <summary>
        /// Opened with "new" and no genealogy, the form has no DOC_NO row until a genealogy is
        /// picked. Each property is then set through its own editor and checked in its grid row:
        /// the shown value in DEFAULT_VALUE, the key in DEFAULT_VALUE_INTERNAL.
        /// </summary>
        [Fact]
        public void Properties_take_the_genealogy_project_number_reply_dates_priority_and_custom_values()
        {
            using (Form oForm = Open("tcmp_send", "new"))
            {
                Assert.Null(Property(oForm, "DOC_NO"));
                Assert.Equal(new[] { "Select Genealogy" }, Press(Edit(oForm, "GENO_KEY"), "x", Genealogy("Correspondence/Letters")));
                Assert.Equal("Correspondence/Letters", Property(oForm, "GENO_KEY")["DEFAULT_VALUE"]);
                Assert.Equal("99091", Property(oForm, "GENO_KEY")["DEFAULT_VALUE_INTERNAL"].ToString());
                string sNumber = Property(oForm, "DOC_NO")["DEFAULT_VALUE"].ToString();
                Assert.Matches(@"^COR-\d{4}-\d{5}$", sNumber);

                Assert.Equal(new[] { "Select Project" }, Press(Edit(oForm, "ORDER_ID"), "x", Pick("TCMP-PRJ")));
                Assert.Equal("TCMP-PRJ", Property(oForm, "ORDER_ID")["DEFAULT_VALUE"]);
                Assert.Equal("99091", Property(oForm, "ORDER_ID")["DEFAULT_VALUE_INTERNAL"].ToString());
                Assert.Equal("site@example.com", Find<Control>(oForm, "txtcC").Text);

                // The ">" button clears without any dialog, hence Assert.Empty; the number stays
                // empty until "x" is pressed and its dialog accepted, which yields a number
                // different from the first.
                Assert.Empty(Press(Edit(oForm, "DOC_NO"), ">", f => f.Close()));    // cleared, a new one is drawn
                Assert.Equal("", Property(oForm, "DOC_NO")["DEFAULT_VALUE"]);
                Assert.Equal(new[] { "Document Number" }, Press(Edit(oForm, "DOC_NO"), "x", f => Dialogs.Click(f, "OK")));
                Assert.Matches(@"^COR-\d{4}-\d{5}$", Property(oForm, "DOC_NO")["DEFAULT_VALUE"].ToString());
                Assert.NotEqual(sNumber, Property(oForm, "DOC_NO")["DEFAULT_VALUE"]);

                // The values set through REPLY_REQUIRED, AGEING_DAYS_PRIORITY, LETTER_DATE and
                // CHAR_91 are checked only after the Edit of DOC_DESCRIPTION, because each Edit
                // moves the current cell and so closes the editor before it.
                Edit(oForm, "REPLY_REQUIRED").Controls.OfType<ComboBox>().Single().SelectedItem = "Yes";
                Assert.Equal(new[] { "Select User" }, Press(Edit(oForm, "REPLAY_EXPECTED_FROM"), "x", Pick("tcmp_to")));
                Assert.Equal("tcmp_to", Property(oForm, "REPLAY_EXPECTED_FROM")["DEFAULT_VALUE_INTERNAL"]);
                Assert.Equal("tcmp_to(Tom To);", Find<Control>(oForm, "txtTo").Text);
                Edit(oForm, "AGEING_DAYS_PRIORITY").Controls.OfType<ComboBox>().Single().SelectedItem = "High";
                Edit(oForm, "LETTER_DATE").Text = "02-03-2026 10:30";
                Assert.Equal(new[] { "List of Values" }, Press(Edit(oForm, "CHAR_91"), "x", Pick("Electrical")));
                Edit(oForm, "DOC_DESCRIPTION");   // leaves the last editor
                Assert.Equal("Yes", Property(oForm, "REPLY_REQUIRED")["DEFAULT_VALUE"]);
                Assert.Equal("High", Property(oForm, "AGEING_DAYS_PRIORITY")["DEFAULT_VALUE"]);
                // For High the expected reply date is today plus two days, at 18:00.
                Assert.Equal(DateTime.Today.AddDays(2).ToString("dd-MM-yyyy") + " 18:00", Property(oForm, "EXPECTED_REPLY_RECEIPT_DATE")["DEFAULT_VALUE"]);   // high: 2 days
                Assert.Equal("02-03-2026 10:30", Property(oForm, "LETTER_DATE")["DEFAULT_VALUE"]);
                Assert.Equal("Electrical", Property(oForm, "CHAR_91")["DEFAULT_VALUE"]);
            }
        }

        [Fact]
        public void Picking_projects_keeps_what_To_and_Cc_hold_and_adds_each_projects_external_addresses()
        {
            Db.Exec("INSERT INTO ORDER_MASTER (ORDER_ID,ORDER_NO) VALUES (99092,'TCMP-PRJ2'),(99093,'TCMP-PRJ3')",
                    "INSERT INTO ORDER_RESOURCES_EXT VALUES (99092,'Ann Architect','ann@example.org'),(99093,'Ben Builder','ben@example.org')");
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                Control txtTo = Find<Control>(oForm, "txtTo"), txtcC = Find<Control>(oForm, "txtcC");
                foreach (var oBox in new[] { Tuple.Create(txtTo, "tcmp_to(Tom To);+TCMP_SITE;ext@example.org"), Tuple.Create(txtcC, "tcmp_cc(Cora Copy);") })
                {
                    Invoke(oBox.Item1, "OnEnter", EventArgs.Empty);
                    oBox.Item1.Text = oBox.Item2;
                    Invoke(oBox.Item1, "OnValidating", new System.ComponentModel.CancelEventArgs());
                }
                Press(Edit(oForm, "ORDER_ID"), "x", Pick("TCMP-PRJ2"));
                Press(Edit(oForm, "ORDER_ID"), "x", Pick("TCMP-PRJ3"));
                // Existing entries keep their ';' separators, while each picked project's external
                // address is appended to both To and Cc as the address, ';' and a blank; picking
                // the second project keeps the first one's address.
                Assert.Equal("tcmp_to(Tom To);+TCMP_SITE;ext@example.org;ann@example.org; ben@example.org; ", txtTo.Text);
                Assert.Equal("tcmp_cc(Cora Copy);ann@example.org; ben@example.org; ", txtcC.Text);

                Find<Control>(oForm, "txtSubject").Text = "Site visit";
                Assert.Equal(new[] { "Correspondence sent successfully." }, Dialogs.While(() => Button(oForm, "tsbSend").PerformClick(), f => Dialogs.Click(f, "OK")));
                // The stored recipients expand TCMP_SITE into its members: tcmp_to, typed and in
                // the group, gives one To row, and tcmp_cc appears under To through the group and
                // under Cc by name. Type 0 holds To, 1 Cc, sorted by type then recipient.
                Assert.Equal(new[] { "0/ann@example.org", "0/ben@example.org", "0/ext@example.org", "0/tcmp_cc", "0/tcmp_to", "1/ann@example.org", "1/ben@example.org", "1/tcmp_cc" },
                             Column("SELECT RECIPIENTS_TYPE, RECIPIENTS FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = " + Saved()["CORR_ID"] + " ORDER BY 1, 2"));
            }
        }

        /// <summary>Composes a correspondence of tcmp_send to tcmp_to and the group TCMP_SITE, Cc tcmp_cc and an address, with a body,
        /// a high priority, a custom value, a file from disk and a stored document (TCMP-DOC-1).</summary>
        protected static void Compose(Form oForm, string sSubject)
        {
            // Each recipient box gets OnEnter, the text, then OnValidating, as a user entering and
            // leaving it. The report file is written to disk before the file dialog is answered
            // with its path. The dialogs' texts are not checked here; a test that needs them
            // asserts them itself.
            Control txtTo = Find<Control>(oForm, "txtTo"), txtcC = Find<Control>(oForm, "txtcC");
            Invoke(txtTo, "OnEnter", EventArgs.Empty);
            txtTo.Text = "tcmp_to(Tom To);+TCMP_SITE";
            Invoke(txtTo, "OnValidating", new System.ComponentModel.CancelEventArgs());
            Invoke(txtcC, "OnEnter", EventArgs.Empty);
            txtcC.Text = "tcmp_cc(Cora Copy);partner@example.org";
            Invoke(txtcC, "OnValidating", new System.ComponentModel.CancelEventArgs());
            Find<Control>(oForm, "txtSubject").Text = sSubject;
            Find<HtmlEditor>(oForm, "htmlMessage").Html = "<p>The site opens on Monday.</p>";
            Edit(oForm, "AGEING_DAYS_PRIORITY").Controls.OfType<ComboBox>().Single().SelectedItem = "High";
            Press(Edit(oForm, "CHAR_91"), "x", Pick("Electrical"));
            string sReport = Path.Combine(sTemp, "tcmp_report.txt");
            File.WriteAllText(sReport, "Site report, week 11");
            Dialogs.While(() => Attach(oForm, "tsmbFileFromDisk").PerformClick(), OpenFile(sReport));
            Dialogs.While(() => Attach(oForm, "tsmsbWrenchDocument").PerformClick(), Pick("TCMP-DOC-1"));
        }

        /// <summary>The correspondence tcmp_send saved last: DOC_INFO and DOC_CORRESPONDENCE.</summary>
        protected static DataRow Saved()
        {
            // The newest document by IDOC_ID among correspondence sent from tcmp_send, with its
            // body file's name; the LEFT JOIN keeps a document without a file row, and Rows[0]
            // throws when tcmp_send has none.
            return Db.Get("*,SELECT DI.*, DC.*, FI.ORIGINAL_F_NAME FROM DOC_INFO DI INNER JOIN DOC_CORRESPONDENCE DC ON DC.IDOC_ID = DI.IDOC_ID " +
                          "LEFT JOIN FILE_INDEX FI ON FI.FILE_ID = DI.FILE_ID WHERE DC.MAIL_FROM = 'tcmp_send' ORDER BY DI.IDOC_ID DESC").Tables[0].Rows[0];
        }

        protected static string[] Column(string sSql)
        {
            // Each row becomes its columns joined with '/', for example RECIPIENTS_TYPE 0 and
            // RECIPIENTS tcmp_to give "0/tcmp_to"; a NULL column gives an empty part.
            return Db.Get("*," + sSql).Tables[0].Rows.Cast<DataRow>().Select(r => string.Join("/", r.ItemArray)).ToArray();
        }

        /// <summary>
        /// One form saves twice, first adding the draft, then updating it, after which the draft is
        /// reopened with "open" and the saved document id.
        /// </summary>
        [Fact]
        public void Save_stores_the_draft_and_open_shows_it_as_saved()
        {
            string sNumber, sNewDoc = Path.Combine(sTemp, "tcmp_method.txt");
            File.WriteAllText(sNewDoc, "Method statement");
            int iDocId;
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                // With an empty subject Save refuses with the mandatory-properties message, and no
                // DOC_INFO row of tcmp_send exists.
                Compose(oForm, "");
                Assert.Equal(new[] { "Please fill in all mandatory properties." }, Dialogs.While(() => Button(oForm, "tsbSave").PerformClick(), f => Dialogs.Click(f, "OK")));
                Assert.Equal(0, Count("DOC_INFO WHERE CREATED_BY = 'tcmp_send'"));
                Find<Control>(oForm, "txtSubject").Text = "Site visit";
                // The number is read before saving because the saved DOC_NO and the form title,
                // number, '-' and subject, must both match it.
                sNumber = Property(oForm, "DOC_NO")["DEFAULT_VALUE"].ToString();
                Assert.Equal(new[] { "Correspondence successfully added." }, Dialogs.While(() => Button(oForm, "tsbSave").PerformClick(), f => Dialogs.Click(f, "OK")));
                Assert.Equal(sNumber + "-Site visit", oForm.Text);

                DataRow oSaved = Saved();
                iDocId = (int)oSaved["IDOC_ID"];
                // A saved draft is not released (IS_RELEASED 0), and the High priority is stored
                // as 1.
                Assert.Equal(new object[] { sNumber, "Site visit", 99091, 0, 1 }, new[] { oSaved["DOC_NO"], oSaved["MAIL_SUBJECT"], oSaved["GENO_KEY"], oSaved["IS_RELEASED"], oSaved["AGEING_DAYS_PRIORITY"] });
                Assert.Equal(sNumber + ".html", oSaved["ORIGINAL_F_NAME"]);
                Assert.Contains("<p>The site opens on Monday.</p>", Stored((int)oSaved["FILE_ID"]));
                // The group in To is stored as its members, so tcmp_cc is listed under To (0) as
                // well as under Cc (1).
                Assert.Equal(new[] { "0/tcmp_cc", "0/tcmp_to", "1/partner@example.org", "1/tcmp_cc" },
                             Column("SELECT RECIPIENTS_TYPE, RECIPIENTS FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = " + oSaved["CORR_ID"] + " ORDER BY 1, 2"));
                Assert.Equal(new[] { "CHAR_91/Electrical" }, Column("SELECT CHAR_FIELD, CHAR_VALUE FROM CUSTOM_OBJECT_CHAR_DETAILS WHERE OBJECT_ID = " + iDocId));
                // The file from disk becomes a DOC_INFO_ASSO association to a stored file of the
                // same name and content, while the stored document becomes a DOC_REF_DOC reference
                // to 99091.
                DataRow oReport = Db.Get("*,SELECT A.FILE_ID, F.ORIGINAL_F_NAME FROM DOC_INFO_ASSO A INNER JOIN FILE_INDEX F ON F.FILE_ID = A.FILE_ID WHERE A.LINK_OBJECT_ID = " + iDocId).Tables[0].Rows[0];
                Assert.Equal("tcmp_report.txt", oReport["ORIGINAL_F_NAME"]);
                Assert.Equal("Site report, week 11", Stored((int)oReport["FILE_ID"]));
                Assert.Equal(new[] { "99091" }, Column("SELECT REF_IDOC_ID FROM DOC_REF_DOC WHERE IDOC_ID = " + iDocId));

                // a new document, made of a file, is referred to once the draft is saved
                Assert.Equal(new[] { "New Document" }, Dialogs.While(() => Attach(oForm, "tsmbNewDocument").PerformClick(), OpenFile(sNewDoc)));
                Find<Control>(oForm, "txtSubject").Text = "Site visit on Monday";
                Assert.Equal(new[] { "Correspondence successfully updated." }, Dialogs.While(() => Button(oForm, "tsbSave").PerformClick(), f => Dialogs.Click(f, "OK")));
                Assert.Equal("Site visit on Monday", Saved()["MAIL_SUBJECT"]);
                // The document made from tcmp_method.txt takes the file name without its extension
                // as its number, and is referred to beside TCMP-DOC-1.
                Assert.Equal(new[] { "TCMP-DOC-1", "tcmp_method" }, Column("SELECT D.DOC_NO FROM DOC_REF_DOC R INNER JOIN DOC_INFO D ON D.IDOC_ID = R.REF_IDOC_ID WHERE R.IDOC_ID = " + iDocId + " ORDER BY 1"));
            }

            // Reopened, the recipient boxes end with ';' unlike the typed text, and the disk file
            // is listed before the stored documents.
            using (Form oForm = Open("tcmp_send", "open", iDocId.ToString()))
            {
                Assert.Equal(sNumber + "-Site visit on Monday", oForm.Text);
                Assert.Equal("Site visit on Monday", Find<Control>(oForm, "txtSubject").Text);
                Assert.Equal("tcmp_to(Tom To);+TCMP_SITE;", Find<Control>(oForm, "txtTo").Text);
                Assert.Equal("tcmp_cc(Cora Copy);partner@example.org;", Find<Control>(oForm, "txtcC").Text);
                Assert.Contains("<p>The site opens on Monday.</p>", Find<HtmlEditor>(oForm, "htmlMessage").Html);
                Assert.Equal(new[] { "tcmp_report.txt", "TCMP-DOC-1", "tcmp_method" }, Attachments(oForm));
                Assert.Equal(sNumber, Property(oForm, "DOC_NO")["DEFAULT_VALUE"]);
                Assert.Equal("High", Property(oForm, "AGEING_DAYS_PRIORITY")["DEFAULT_VALUE"]);
                Assert.Equal("Electrical", Property(oForm, "CHAR_91")["DEFAULT_VALUE"]);
            }
        }

        /// <summary>
        /// The template is stored as a file for genealogy 99091, and the combo lists it after a
        /// blank first item; choosing it replaces the typed body but keeps the signature after it.
        /// Without (?s) in the pattern, .* does not cross a line break, so the template text and
        /// the signature must share one line of the html.
        /// </summary>
        [Fact]
        public void A_body_template_replaces_the_body_and_keeps_the_signature()
        {
            Db.Exec("INSERT INTO CORR_TEMPLATE_MSTR (TEMPLATE_ID,TEMPLATE_NAME,EXT_FILE_ID,GENO_KEY) VALUES (99091,'Site letter'," +
                    Store(Path.Combine(sTemp, "tcmp_template.html"), "<p>Dear colleagues,</p><p>the site opens on Monday.</p>") + ",99091)");
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                ComboBox oTemplates = Find<ComboBox>(oForm, "cmbTemplates");
                Assert.Equal(new[] { "", "Site letter" }, oTemplates.Items.Cast<DataRowView>().Select(r => r["TEMPLATE_NAME"].ToString()));
                Find<HtmlEditor>(oForm, "htmlMessage").Html = "<p>typed before</p>";
                oTemplates.SelectedIndex = 1;
                string sHtml = Find<HtmlEditor>(oForm, "htmlMessage").Html;
                Assert.DoesNotContain("typed before", sHtml);
                Assert.Matches("<p>the site opens on Monday.</p>.*<p>Kind regards, Sam</p>", sHtml);
            }
        }

        /// <summary>
        /// PROJECT_VIEW ties view 3 to project 99091, so a new draft in genealogy 99091 comes with
        /// TCMP-PRJ as its project; the project's revision series 99091, given one detail row, is
        /// what the saved document's REV_SERIES_ID must hold.
        /// </summary>
        [Fact]
        public void Correspondence_in_a_projects_view_is_saved_in_the_projects_revision_series()
        {
            Db.Exec("INSERT INTO PROJECT_VIEW VALUES (3,99091)", "UPDATE ORDER_MASTER SET DOC_REV_SERIES_ID = 99091 WHERE ORDER_ID = 99091",
                    "INSERT INTO REV_SERIES_DTL_MSTR VALUES (99091,0,'P1')");
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                Assert.Equal("TCMP-PRJ", Property(oForm, "ORDER_ID")["DEFAULT_VALUE"]);
                Find<Control>(oForm, "txtSubject").Text = "Site visit";
                Assert.Equal(new[] { "Correspondence successfully added." }, Dialogs.While(() => Button(oForm, "tsbSave").PerformClick(), f => Dialogs.Click(f, "OK")));
            }
            Assert.Equal(99091, Saved()["REV_SERIES_ID"]);
        }

        /// <summary>Answers the file dialog with the path (typed into its file name box, above the file type box).</summary>
        protected static Action<Form> OpenFile(string sPath)
        {
            // Only controls whose type is exactly ComboBox count, and ordering by Top takes the
            // upper one, the file name box; the path typed there is opened with the Open button.
            return f =>
            {
                f.Controls.OfType<ComboBox>().Where(c => c.GetType() == typeof(ComboBox)).OrderBy(c => c.Top).First().Text = sPath;
                Dialogs.Click(f, "Open");
            };
        }

        protected static ToolStripItem Attach(Form oForm, string sName)
        {
            // The attach commands are items of the tsmsbNewItems split button's drop-down, looked
            // up by item name; a name that is not there gives null.
            return ((ToolStripSplitButton)Button(oForm, "tsmsbNewItems")).DropDownItems[sName];
        }

        protected static string[] Attachments(Form oForm)
        {
            return Find<ListView>(oForm, "lsvAttachment").Items.Cast<ListViewItem>().Select(i => i.Text).ToArray();
        }

        /// <summary>
        /// Each refusal comes as a second dialog after Select File, so the answer fills in the file
        /// dialog and clicks OK on the message. A refused file is not listed: only the report and
        /// TCMP-DOC-1 remain as attachments.
        /// </summary>
        [Fact]
        public void Attach_takes_files_from_disk_and_stored_documents_and_refuses_restricted_types_and_large_files()
        {
            string sReport = Path.Combine(sTemp, "tcmp_report.txt"), sTool = Path.Combine(sTemp, "tcmp_tool.exe"), sLarge = Path.Combine(sTemp, "tcmp_large.pdf");
            File.WriteAllText(sReport, "Site report, week 11");
            File.WriteAllText(sTool, "MZ");
            // SetLength gives 27,262,976 bytes without writing any content, just over 25 MB, which
            // is 26,214,400 bytes.
            using (FileStream oLarge = File.Create(sLarge))
                oLarge.SetLength(26L * 1024 * 1024);   // more than the 25 MB of the seed
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                Assert.Equal(new[] { "Select File" }, Dialogs.While(() => Attach(oForm, "tsmbFileFromDisk").PerformClick(), OpenFile(sReport)));
                Assert.Equal(new[] { "Select File", "Files of this type may not be attached." },
                             Dialogs.While(() => Attach(oForm, "tsmbFileFromDisk").PerformClick(), f => { if (f.Text == "Select File") OpenFile(sTool)(f); else Dialogs.Click(f, "OK"); }));
                Assert.Equal(new[] { "Select File", "The file is larger than the 25 MB that may be attached." },
                             Dialogs.While(() => Attach(oForm, "tsmbFileFromDisk").PerformClick(), f => { if (f.Text == "Select File") OpenFile(sLarge)(f); else Dialogs.Click(f, "OK"); }));
                Assert.Equal(new[] { "Select Documents" }, Dialogs.While(() => Attach(oForm, "tsmsbWrenchDocument").PerformClick(), Pick("TCMP-DOC-1")));
                Assert.Equal(new[] { "tcmp_report.txt", "TCMP-DOC-1" }, Attachments(oForm));
                // New Document needs the correspondence saved first; here it is not, so the only
                // dialog is that message.
                Assert.Equal(new[] { "Please save the correspondence" }, Dialogs.While(() => Attach(oForm, "tsmbNewDocument").PerformClick(), f => Dialogs.Click(f, "OK")));

                // a file dropped on the list is kept with its folder, and saved with the others
                string sDropped = Path.Combine(sTemp, "tcmp_dropped.txt");
                File.WriteAllText(sDropped, "Dropped report");
                // A drop is made with a FileDrop data object holding the path, passed to the
                // list's OnDragDrop; after saving, the associations list it beside the report,
                // sorted by name.
                Invoke(Find<ListView>(oForm, "lsvAttachment"), "OnDragDrop", new DragEventArgs(new DataObject(DataFormats.FileDrop, new[] { sDropped }), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy));
                Find<Control>(oForm, "txtSubject").Text = "Site visit";
                Assert.Equal(new[] { "Correspondence successfully added." }, Dialogs.While(() => Button(oForm, "tsbSave").PerformClick(), f => Dialogs.Click(f, "OK")));
                Assert.Equal(new[] { "tcmp_dropped.txt", "tcmp_report.txt" }, Column("SELECT F.ORIGINAL_F_NAME FROM DOC_INFO_ASSO A INNER JOIN FILE_INDEX F ON F.FILE_ID = A.FILE_ID WHERE A.LINK_OBJECT_ID = " + Saved()["IDOC_ID"] + " ORDER BY 1"));
            }
        }

        /// <summary>Selects the attachment and presses the key on the list, as the user does.</summary>
        protected static List<string> Key(Form oForm, string sAttachment, Keys eKey, Action<Form> oAnswer)
        {
            // Only the named attachment stays selected, all others unselected, before the key goes
            // to the list, so the key acts on that one item.
            ListView oList = Find<ListView>(oForm, "lsvAttachment");
            foreach (ListViewItem oItem in oList.Items)
                oItem.Selected = oItem.Text == sAttachment;
            return Dialogs.While(() => Invoke(oList, "OnKeyDown", new KeyEventArgs(eKey)), oAnswer);
        }

        /// <summary>A draft of tcmp_send saved before (99095, TCMP-CORR-5) with a file attached from disk and a stored document.</summary>
        protected static void SavedDraft()
        {
            // Writes directly the rows of a saved draft: the body and the report as stored files,
            // document 99095 created by tcmp_send, its correspondence with one To recipient, an
            // association of the report file and a reference to TCMP-DOC-1 (99091). The ids fall
            // in 99091 to 99099 and the file names start with tcmp_, so sCleanup removes them.
            int iBody = Store(Path.Combine(sTemp, "tcmp_CORR-5.html"), "<p>Please see the attached report.</p>"), iReport = Store(Path.Combine(sTemp, "tcmp_report.txt"), "Site report, week 11");
            Db.Exec("INSERT INTO DOC_INFO (IDOC_ID,DOC_NO,DOC_DESCRIPTION,GENO_KEY,FILE_ID,CREATED_BY) VALUES (99095,'TCMP-CORR-5','Site visit',99091," + iBody + ",'tcmp_send')",
                    "INSERT INTO DOC_CORRESPONDENCE (CORR_ID,IDOC_ID,MAIL_FROM,MAIL_TO,MAIL_SUBJECT,CORR_MODE) VALUES (99095,99095,'tcmp_send','tcmp_to;','Site visit',1)",
                    "INSERT INTO CORRESPONDENCE_RECIPIENTS (CORR_ID,RECIPIENTS_TYPE,RECIPIENTS) VALUES (99095,0,'tcmp_to')",
                    "INSERT INTO DOC_INFO_ASSO (DOC_ID_ASSO,FILE_ID,LINK_OBJECT_ID,ASSOCIATION_TYPE) VALUES (99095," + iReport + ",99095,1)",
                    "INSERT INTO DOC_REF_DOC (IDOC_ID,REF_IDOC_ID,REF_INT_REV_NO,REF_VERSION_NO) VALUES (99095,99091,0,0)");
        }

        /// <summary>
        /// The details button is hidden while the form has no saved document; opened from a saved
        /// one, it lists the document's properties as name and value.
        /// </summary>
        [Fact]
        public void Document_details_show_the_saved_properties()
        {
            using (Form oForm = Open("tcmp_send", "new", "99091"))
                Assert.False(Button(oForm, "tsbShowDetails").Available);   // nothing saved yet
            SavedDraft();
            using (Form oForm = Open("tcmp_send", "open", "99095"))
            {
                List<string> lstDetails = null;
                // The list is read inside the answer, before the dialog closes, as first column,
                // ': ', second column.
                Assert.Equal(new[] { "Document Details - TCMP-CORR-5" }, Dialogs.While(() => Button(oForm, "tsbShowDetails").PerformClick(), f =>
                {
                    lstDetails = Find<ListView>(f, "lsvDetails").Items.Cast<ListViewItem>().Select(i => i.Text + ": " + i.SubItems[1].Text).ToList();
                    f.Close();
                }));
                Assert.Contains("Document Number: TCMP-CORR-5", lstDetails);
                Assert.Contains("Subject: Site visit", lstDetails);
                Assert.Contains("Correspondence Genealogy: Correspondence/Letters", lstDetails);
            }
        }

        /// <summary>
        /// Enter opens a saved attachment, copied into Attachments under the login's temp folder.
        /// Delete acts by kind: an unsaved file goes without a question, a saved file asks first,
        /// and a stored document offers Detach, which drops the reference but keeps the document.
        /// </summary>
        [Fact]
        public void A_saved_attachment_opens_and_removing_one_deletes_or_detaches_it()
        {
            SavedDraft();
            string sNote = Path.Combine(sTemp, "tcmp_note.txt");
            File.WriteAllText(sNote, "not to be kept");
            using (Form oForm = Open("tcmp_send", "open", "99095"))
            {
                Assert.Equal(new[] { "tcmp_report.txt", "TCMP-DOC-1" }, Attachments(oForm));
                // PreviewTests.Opened gives what was opened while its action ran, here the
                // report's stored text.
                Assert.Equal(new[] { "Site report, week 11" }, PreviewTests.Opened(() => Assert.Empty(Key(oForm, "tcmp_report.txt", Keys.Enter, f => f.Close()))));
                Assert.Equal("Site report, week 11", File.ReadAllText(Path.Combine(TempFolder("tcmp_send"), "Attachments", "tcmp_report.txt")));
                Assert.Equal(new[] { "Drawing list rev B" }, PreviewTests.Opened(() => Assert.Empty(Key(oForm, "TCMP-DOC-1", Keys.Enter, f => f.Close()))));

                Dialogs.While(() => Attach(oForm, "tsmbFileFromDisk").PerformClick(), OpenFile(sNote));
                Assert.Empty(Key(oForm, "tcmp_note.txt", Keys.Delete, f => f.Close()));   // not saved: gone without a question
                Assert.Equal(new[] { "Do you want to delete this attachment?" }, Key(oForm, "tcmp_report.txt", Keys.Delete, f => Dialogs.Click(f, "Yes")));
                Assert.Equal(new[] { "Correspondence" }, Key(oForm, "TCMP-DOC-1", Keys.Delete, f => Dialogs.Click(f, "Detach")));
                Assert.Empty(Attachments(oForm));
            }
            // Checked after the form is disposed: no association or reference of 99095 is left,
            // yet TCMP-DOC-1's own row stays.
            Assert.Equal(0, Count("DOC_INFO_ASSO WHERE LINK_OBJECT_ID = 99095"));
            Assert.Equal(0, Count("DOC_REF_DOC WHERE IDOC_ID = 99095"));
            Assert.Equal(1, Count("DOC_INFO WHERE IDOC_ID = 99091"));   // detached, not deleted
        }

        /// <summary>
        /// The form is not in a using block because a successful send disposes it, as asserted
        /// below. MAIL_SETTINGS_USR enables external mail for tcmp_send; a first Send without To
        /// users is refused, and the draft is saved before the real send.
        /// </summary>
        [Fact]
        public void Send_releases_it_to_the_recipients_inboxes_unread_tracked_and_mails_the_external_addresses()
        {
            Db.Exec("INSERT INTO MAIL_SETTINGS_USR (LOGIN_NAME,OPERATION_ID,ENABLE_EXT_MAIL) VALUES ('tcmp_send',25,1)");
            Form oForm = Open("tcmp_send", "new", "99091");
            Assert.Equal(new[] { "Please specify users in To users list." }, Dialogs.While(() => Button(oForm, "tsbSend").PerformClick(), f => Dialogs.Click(f, "OK")));
            Compose(oForm, "Site visit");
            Edit(oForm, "TRACK_MAIL").Controls.OfType<CheckBox>().Single().Checked = true;
            Dialogs.While(() => Button(oForm, "tsbSave").PerformClick(), f => Dialogs.Click(f, "OK"));   // a draft first
            Assert.Equal(new[] { "Correspondence sent successfully." }, Dialogs.While(() => Button(oForm, "tsbSend").PerformClick(), f => Dialogs.Click(f, "OK")));
            Assert.True(oForm.IsDisposed);

            DataRow oSent = Saved();
            // Sending releases the document, keeps the tracking flag and sets a receipt date, and
            // each recipient row starts unread, READ_STATUS 0.
            Assert.Equal(new object[] { 1, 1 }, new[] { oSent["IS_RELEASED"], oSent["TRACK_MAIL"] });
            Assert.NotEqual(DBNull.Value, oSent["MAIL_RECEIPT_DATE"]);
            Assert.Equal(new[] { "0/tcmp_cc/0", "0/tcmp_to/0", "1/partner@example.org/0", "1/tcmp_cc/0" },
                         Column("SELECT RECIPIENTS_TYPE, RECIPIENTS, READ_STATUS FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = " + oSent["CORR_ID"] + " ORDER BY 1, 2"));
            // Each pickup file is one mail: one carries the Cc header, the subject and the
            // attachment's file name, another is the notification to the same external address.
            string[] sMails = Directory.GetFiles(sPickup).Select(File.ReadAllText).ToArray();
            Assert.Contains(sMails, m => m.Contains("Cc: partner@example.org") && m.Contains("Subject: Site visit") && m.Contains("filename=tcmp_report.txt"));
            Assert.Contains(sMails, m => m.Contains("partner@example.org") && m.Contains("Subject: Correspondence Notification Mail"));

            // tcmp_to reads it; its read tracking lists the recipients and who has read it
            Open("tcmp_to", "preview", oSent["IDOC_ID"].ToString()).Dispose();
            // Opening the preview as tcmp_to made the one reader. The grid has a row per recipient
            // row, so tcmp_cc, in To through the group and in Cc, appears twice; READ_ON_STRING is
            // reduced to UNREAD or read and sorted, so read times do not matter.
            using (Form oTracking = Open("tcmp_send", "tracking", oSent["CORR_ID"].ToString()))
            {
                // The month name of dd-MMMM-yyyy follows the thread's culture, en-GB since the
                // constructor, and the label puts its two lines apart with a newline.
                Assert.Equal("This Message was sent on " + DateTime.Today.ToString("dd-MMMM-yyyy") + "\nStatus Totals : Read by 1 recipients", Find<Label>(oTracking, "lblInfo").Text);
                object oRows = Find<DevExpress.XtraGrid.GridControl>(oTracking, "grdCorrTracking").DataSource;
                Assert.Equal(new[] { "partner@example.org:UNREAD", "tcmp_cc:UNREAD", "tcmp_cc:UNREAD", "tcmp_to:read" },
                             (oRows as DataTable ?? ((DataView)oRows).Table).Rows.Cast<DataRow>()
                             .Select(r => r["RECIPIENTS"] + ":" + (r["READ_ON_STRING"].ToString() == "UNREAD" ? "UNREAD" : "read")).OrderBy(x => x));
            }
        }

        /// <summary>tcmp_to opens correspondence 99096 of tcmp_send in the preview and clicks the button there; oCompose gets the
        /// compose form it opens. Returns the dialogs' texts.</summary>
        protected static List<string> FromPreview(string sButton, Action<Form> oCompose)
        {
            // The preview is disposed once Dialogs.While returns. The compose form the button
            // opens goes to oCompose and any other dialog gets OK; dialogs that oCompose answers
            // inside its own Dialogs.While do not show in the list returned here.
            using (Form oPreview = Open("tcmp_to", "preview", "99096"))
                return Dialogs.While(() => ((ToolStrip)oPreview.Controls.Find("toolStrip1", true)[0]).Items[sButton].PerformClick(),
                                     f => { if (f is frmNewCorrespondence) oCompose(f); else Dialogs.Click(f, "OK"); });
        }

        /// <summary>
        /// Message 99096 from tcmp_send to tcmp_to and the group, Cc tcmp_cc, is seeded as
        /// released, and tcmp_to answers it three ways from the preview. oSave records each compose
        /// form's subject, To and Cc, checks the quoted header and parent body, chooses a genealogy
        /// where the form has none (the forward), saves and closes.
        /// </summary>
        [Fact]
        public void Reply_reply_all_and_forward_address_quote_and_link_to_the_parent()
        {
            Db.Exec("UPDATE DP_LEVEL_DOC SET CORRES_REPLY_GENO = 99091 WHERE GENO_KEY = 99091",   // replies go to the same genealogy
                    "INSERT INTO DOC_INFO (IDOC_ID,DOC_NO,DOC_DESCRIPTION,GENO_KEY,FILE_ID,CREATED_BY,IS_RELEASED) VALUES (99096,'TCMP-CORR-6','Site visit',99091," +
                        Store(Path.Combine(sTemp, "tcmp_CORR-6.html"), "<p>Please find the site report attached.</p>") + ",'tcmp_send',1)",
                    "INSERT INTO DOC_CORRESPONDENCE (CORR_ID,IDOC_ID,MAIL_FROM,MAIL_TO,MAIL_CC,MAIL_SUBJECT,MAIL_RECEIPT_DATE,CORR_MODE) " +
                        "VALUES (99096,99096,'tcmp_send','tcmp_to;+TCMP_SITE','tcmp_cc','Site visit','2026-03-02 09:30',1)",
                    "INSERT INTO CORRESPONDENCE_RECIPIENTS (CORR_ID,RECIPIENTS_TYPE,RECIPIENTS) VALUES (99096,0,'tcmp_to'),(99096,0,'tcmp_cc'),(99096,1,'tcmp_cc')");
            List<string> lstSeen = new List<string>();
            Action<Form> oSave = f =>
            {
                lstSeen.Add(Find<Control>(f, "txtSubject").Text + " | " + Find<Control>(f, "txtTo").Text + " | " + Find<Control>(f, "txtcC").Text);
                // (?s) lets .* run across the line breaks between the quoted header and the
                // parent's body.
                Assert.Matches("(?s)<b>From:</b><span lang='EN-US'> tcmp_send.*<p>Please find the site report attached.</p>", Find<HtmlEditor>(f, "htmlMessage").Html);
                if (Property(f, "DOC_NO") == null)   // a forward's genealogy is chosen
                    Press(Edit(f, "GENO_KEY"), "x", Genealogy("Correspondence/Letters"));
                // Any form other than the compose form itself is answered with OK, and the
                // answered texts must include the added message.
                Assert.Contains("Correspondence successfully added.", Dialogs.While(() => Button(f, "tsbSave").PerformClick(), g => { if (g != f) Dialogs.Click(g, "OK"); }));
                f.Close();
            };
            foreach (string sButton in new[] { "tsbReply", "tsbReplyAll", "tsbForward" })
                Assert.Equal(new[] { "New Correspondence" }, FromPreview(sButton, oSave));
            // A reply addresses the sender alone; reply all adds the original To without tcmp_to
            // and keeps Cc as the bare login; a forward starts with both placeholder texts.
            Assert.Equal(new[] { "Re: Site visit | tcmp_send(Sam Sender) | Type User(s) for Information here.",
                                 "Re: Site visit | tcmp_send(Sam Sender);+TCMP_SITE | tcmp_cc",   // all but the one who replies
                                 "FW: Site visit | Type User(s) for Action here. | Type User(s) for Information here." }, lstSeen);
            // Each new correspondence is linked to 99096 as parent, with CORR_MODE 2 for the
            // replies and 3 for the forward; sorted by subject, FW comes before Re.
            Assert.Equal(new[] { "FW: Site visit/3/99096", "Re: Site visit/2/99096", "Re: Site visit/2/99096" },
                         Column("SELECT DC.MAIL_SUBJECT, DC.CORR_MODE, L.PARENT_CORR_ID FROM DOC_CORRESPONDENCE DC INNER JOIN CORRESPONDENCE_LINK L ON L.REPLY_CORR_ID = DC.CORR_ID " +
                                "WHERE DC.MAIL_FROM = 'tcmp_to' ORDER BY 1"));
        }

        /// <summary>
        /// A second signature is saved in the Signatures dialog; after it closes, that signature
        /// follows the seeded one in the body, which the IndexOf comparison checks.
        /// </summary>
        [Fact]
        public void Email_signature_opens_the_signatures_and_appends_the_one_saved_there()
        {
            using (Form oForm = Open("tcmp_send", "new", "99091"))
            {
                List<string> lstTexts = Dialogs.While(() => Button(oForm, "tsbEmailSign").PerformClick(), f =>
                {
                    Find<ComboBox>(f, "cmbSignFor").SelectedValue = 1;
                    Find<HtmlEditor>(f, "htmlEditor1").Html = "<p>Cheers, Sam</p>";
                    Button(f, "tspSave").PerformClick();
                    f.Close();
                });
                Assert.Equal(new[] { "Signatures" }, lstTexts);
                string sHtml = Find<HtmlEditor>(oForm, "htmlMessage").Html;
                Assert.True(sHtml.IndexOf("Kind regards, Sam") < sHtml.IndexOf("<p>Cheers, Sam</p>"));
            }
        }

        /// <summary>
        /// Assert.Empty shows Cancel asks nothing; the form is disposed and the document count
        /// unchanged, so nothing was saved.
        /// </summary>
        [Fact]
        public void Cancel_closes_the_form_without_saving()
        {
            int iDocs = Count("DOC_INFO");
            Form oForm = Open("tcmp_send", "new", "99091");
            Find<Control>(oForm, "txtSubject").Text = "Not to be kept";
            Assert.Empty(Dialogs.While(() => Button(oForm, "tsbCancel").PerformClick(), f => f.Close()));
            Assert.True(oForm.IsDisposed);
            Assert.Equal(iDocs, Count("DOC_INFO"));
        }
    }
}
