/*
 * Inserts four values of one characteristic, one of them tied by CUSTOM_PROJECT_LOV to project
 * 990799, and checks both the value list shown by frmSearchLOV and Custom.GetLovValue. The
 * constructor and Dispose run the same cleanup, so each test sees only these rows.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using CustomProperties;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>Lists of values of custom properties: the choice in the list and the check of a value.</summary>
    public class ListOfValuesTests : IDisposable
    {
        /// <summary>
        /// Project links are deleted by LOV_ID range before the characteristic's master rows.
        /// </summary>
        const string sCleanup = "DELETE FROM CUSTOM_PROJECT_LOV WHERE LOV_ID BETWEEN 990701 AND 990709; DELETE FROM CUSTOM_LOV_MSTR WHERE CHAR_ID = 990701";

        public ListOfValuesTests()
        {
            Db.Exec(sCleanup,
                "INSERT INTO CUSTOM_LOV_MSTR (LOV_ID, CLASS_ID, CHAR_ID, LOV_VALUE, LOV_DESCRIPTION) VALUES " +
                "(990701, 990701, 990701, 'Alpha', 'first'), (990702, 990701, 990701, 'Beta', 'second'), " +
                "(990703, 990701, 990701, 'Gamma', 'third'), (990704, 990701, 990701, 'Delta', 'of project 990799 only')",
                "INSERT INTO CUSTOM_PROJECT_LOV (LOV_ID, ORDER_ID) VALUES (990704, 990799)");
        }

        public void Dispose()
        {
            Db.Exec(sCleanup);
        }

        [Fact]
        public void The_values_checked_in_the_list_of_the_project_come_back_to_the_caller()
        {
            Tools oTools = Db.NewTools();
            // iOrderID 990798 is not the project Delta is tied to, so Delta is expected to stay
            // out of the list. The sLOVvalues "Beta" comes back pre-checked.
            using (frmSearchLOV oForm = new frmSearchLOV(ref oTools, 990701, 990701, 0, 0, 0, new DataTable(), false)
                   { iOrderID = 990798, sLOVvalues = "Beta", bfromAddDocument = true })
            {
                oForm.Show();
                Application.DoEvents();
                ListView oList = (ListView)oForm.Controls.Find("lsvRows", true)[0];
                Assert.Equal(new[] { "Alpha", "Beta", "Gamma" }, oList.Items.Cast<ListViewItem>().Select(o => o.Text));
                Assert.Equal(new[] { "Beta" }, oList.Items.Cast<ListViewItem>().Where(o => o.Checked).Select(o => o.Text));

                // Index 2 is Gamma, given the order asserted above.
                oList.Items[2].Checked = true;
                ((Button)oForm.Controls.Find("btnOK", true)[0]).PerformClick();

                Assert.Equal(DialogResult.OK, oForm.DialogResult);
                // Checked values are joined with a comma in list order, and coDs carries one row
                // per checked value with its LOV_ID.
                Assert.Equal("Beta,Gamma", oForm.sLOVvalues);
                Assert.Equal(new[] { 990702, 990703 }, oForm.coDs.Tables[0].Rows.Cast<DataRow>().Select(o => Convert.ToInt32(o["LOV_ID"])));
            }
        }

        [Fact]
        public void A_value_outside_the_list_is_refused()
        {
            Tools oTools = Db.NewTools();
            Custom oCustom = new Custom(ref oTools);

            Assert.Equal(990702, oCustom.GetLovValue(990701, 990701, "Beta"));
            // With Omega added, the same lookup yields 0 instead of Beta's 990702.
            Assert.Equal(0, oCustom.GetLovValue(990701, 990701, "Beta,Omega"));
        }
    }
}
