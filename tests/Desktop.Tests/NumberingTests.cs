/*
 * Draws numbers from NumberGen on NUM_TEMPLATE_MSTR rows and checks the pattern's fill, the stored
 * counter and the choice of template by module. There is no constructor: each test runs the
 * cleanup itself before its insert, and Dispose runs it again afterwards.
 */
using System;
using System.Data;
using NumberGenerator;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>Document numbers from numbering templates.</summary>
    public class NumberingTests : IDisposable
    {
        const string sCleanup = "DELETE FROM NUM_TEMPLATE_MSTR WHERE TEMPLATE_ID BETWEEN 990701 AND 990709";

        public void Dispose()
        {
            Db.Exec(sCleanup);
        }

        /// <summary>
        /// Builds the one-row table of field name and value that the pattern's placeholders are
        /// filled from; here {DISPLN_CODE} becomes "QA".
        /// </summary>
        static DataSet Fields(string sField, string sValue)
        {
            DataSet oDs = new DataSet();
            DataTable oFields = oDs.Tables.Add();
            oFields.Columns.Add("FIELD_NAME", typeof(string));
            oFields.Columns.Add("VALUE", typeof(string));
            oFields.Rows.Add(sField, sValue);
            return oDs;
        }

        [Fact]
        public void A_number_drawn_twice_from_one_template_differs_and_follows_its_pattern()
        {
            // LAST_NO 41 means the first draw is 42, padded by {####} to 0042. {NOT_MAPPED} has no
            // field and comes out empty, as the expected strings show.
            Db.Exec(sCleanup, "INSERT INTO NUM_TEMPLATE_MSTR (TEMPLATE_ID, TEMPLATE_NAME, MODULE_ID, NUM_PATTERN, LAST_NO) " +
                              "VALUES (990701, 'Letters', 990700, 'L/{DISPLN_CODE}/{DATE:yyyy}/{####}{NOT_MAPPED}', 41)");
            Tools oTools = Db.NewTools();
            NumberGen oGen = new NumberGen(ref oTools);
            string sFirst = string.Empty, sSecond = string.Empty, sErr = string.Empty;
            DataSet oDsFlags = null;
            int iTemplateId = 0;

            // "TEMPLATE" makes the first argument a template id; the call also reports that id
            // back in iTemplateId.
            Assert.Equal(1, oGen.Generate(990701, "TEMPLATE", Type.Missing, ref sFirst, ref sErr, Fields("DISPLN_CODE", "QA"), ref oDsFlags, ref iTemplateId, true));
            // the other argument order
            Assert.Equal(1, oGen.Generate(990701, "TEMPLATE", Type.Missing, ref sSecond, ref sErr, Fields("DISPLN_CODE", "QA"), true, ref oDsFlags, ref iTemplateId));

            Assert.Equal("L/QA/" + DateTime.Now.Year + "/0042", sFirst);
            Assert.Equal("L/QA/" + DateTime.Now.Year + "/0043", sSecond);
            Assert.Equal(990701, iTemplateId);
            // After two draws the stored counter has moved from 41 to 43.
            Assert.Equal(43, Db.Get("*,SELECT LAST_NO FROM NUM_TEMPLATE_MSTR WHERE TEMPLATE_ID = 990701").Tables[0].Rows[0][0]);
        }

        [Fact]
        public void A_module_numbers_with_its_default_template_and_an_unknown_template_is_refused()
        {
            // Two templates share module 990700; only 990703 has IS_DEFAULT 1. Neither has a
            // LAST_NO, so the first number is 001.
            Db.Exec(sCleanup,
                "INSERT INTO NUM_TEMPLATE_MSTR (TEMPLATE_ID, TEMPLATE_NAME, MODULE_ID, IS_DEFAULT, NUM_PATTERN) VALUES " +
                "(990702, 'Other', 990700, 0, 'O-{###}'), (990703, 'Default', 990700, 1, 'M-{###}')");
            Tools oTools = Db.NewTools();
            NumberGen oGen = new NumberGen(ref oTools);
            string sNumber = string.Empty, sErr = string.Empty;
            DataSet oDsFlags = new DataSet();
            int iTemplateId = 0;

            // "MODULE" makes the first argument a module id, and its default template is used.
            Assert.Equal(1, oGen.Generate(990700, "MODULE", Type.Missing, ref sNumber, ref sErr, new DataSet(), ref oDsFlags, ref iTemplateId, true));
            Assert.Equal("M-001", sNumber);
            Assert.Equal(990703, iTemplateId);

            // An unknown template returns -1, empties sNumber (which still held M-001) and names
            // the id in sErr.
            Assert.Equal(-1, oGen.Generate(990709, "TEMPLATE", Type.Missing, ref sNumber, ref sErr, new DataSet(), ref oDsFlags, ref iTemplateId, true));
            Assert.Equal(string.Empty, sNumber);
            Assert.Contains("990709", sErr);
        }
    }
}
