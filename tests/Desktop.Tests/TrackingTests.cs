/*
 * Opens the tracking form through the base class's Open for one correspondence id, then reads its
 * info label and the DataTable bound to its grid. Each test seeds or clears rows under CORR_ID
 * 990301, and Dispose deletes them.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Correspondence;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>Read tracking through frmCorrespondenceTracking, opened as the program's start opens it.</summary>
    public class TrackingTests : FormTests, IDisposable
    {
        const string sCleanup = "DELETE FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID=990301; DELETE FROM DOC_CORRESPONDENCE WHERE CORR_ID=990301";

        public void Dispose()
        {
            Db.Exec(sCleanup);
        }

        static Form Open(int iCorrId, out string sInfo, out DataTable oRows)
        {
            Form oForm = Open(Db.NewTools(), "tracking", iCorrId.ToString());
            sInfo = oForm.Controls.Find("lblInfo", true)[0].Text;
            // The grid's DataSource is cast to DataTable, so the cast throws if the form binds
            // some other type.
            oRows = (DataTable)((DevExpress.XtraGrid.GridControl)oForm.Controls.Find("grdCorrTracking", true)[0]).DataSource;
            return oForm;
        }

        [Fact]
        public void Tracking_shows_the_send_date_who_read_when_and_the_count_of_readers()
        {
            // One recipient has read the message and one has not, so the totals line counts 1.
            Db.Exec(sCleanup,
                "INSERT INTO DOC_CORRESPONDENCE (CORR_ID, MAIL_FROM, TRACK_MAIL, CORR_ISSUE_DATE) VALUES (990301, 'demo', 1, '2025-03-14 09:30')",
                "INSERT INTO CORRESPONDENCE_RECIPIENTS (CORR_ID, RECIPIENTS_TYPE, RECIPIENTS, READ_STATUS, READ_ON) VALUES " +
                "(990301, 0, 'asmith', 1, '2025-03-14 11:05'), (990301, 1, 'bjones', 0, NULL)");

            using (Open(990301, out string sInfo, out DataTable oRows))
            {
                // The expected date uses the current culture's month name, as the form's text
                // does, so both sides agree on any machine.
                Assert.Equal("This Message was sent on " + new DateTime(2025, 3, 14).ToString("dd-MMMM-yyyy") + "\nStatus Totals : Read by 1 recipients", sInfo);
                Assert.Equal(2, oRows.Rows.Count);
                Assert.Equal("asmith", oRows.Rows[0]["RECIPIENTS"]);
                // A read row carries READ_ON as DateTime.ToString() in the current culture; an
                // unread row carries UNREAD instead.
                Assert.Equal(new DateTime(2025, 3, 14, 11, 5, 0).ToString(), oRows.Rows[0]["READ_ON_STRING"]);
                Assert.Equal("bjones", oRows.Rows[1]["RECIPIENTS"]);
                Assert.Equal("UNREAD", oRows.Rows[1]["READ_ON_STRING"]);
            }
        }

        [Fact]
        public void Tracking_of_an_unknown_correspondence_shows_no_recipients()
        {
            // Deleting first leaves no correspondence and no recipients under this id.
            Db.Exec(sCleanup);

            using (Open(990301, out string sInfo, out DataTable oRows))
            {
                // With no correspondence row, the label keeps its prefix but has no date and no
                // totals line.
                Assert.Equal("This Message was sent on ", sInfo);
                Assert.Empty(oRows.Rows);
            }
        }
    }
}
