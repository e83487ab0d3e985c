/*
 * Exercises the database helpers through a Tools instance from Db.NewTools: GetData turns prefixed
 * SQL strings into DataSet tables, and ExecuteSQL runs several statements as one unit. Both
 * methods return 1 on success and -1 on failure, with the error text in the string argument.
 * Db.Exec and Db.Get prepare and check rows outside the tested calls.
 */
using System.Data;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    public class DataTests
    {
        [Fact]
        public void GetData_returns_one_table_per_statement_in_order_with_upper_case_columns()
        {
            Tools oTools = Db.NewTools();
            DataSet oDs = null;
            string sErr = string.Empty;
            // Three entries yield four tables because the second holds two statements split by a
            // semicolon; the third shows a leading space before the prefix is accepted.
            string[] sSql = { "*,SELECT 1 AS first", "*, SELECT 2 AS Second; SELECT 3 AS c, 4 AS c", " *,SELECT 'x' AS last" };

            Assert.Equal(1, oTools.GetData(oTools.Native, sSql, ref oDs, ref sErr));
            Assert.Equal(4, oDs.Tables.Count);
            Assert.Equal(1, oDs.Tables[0].Rows[0]["FIRST"]);
            Assert.Equal(2, oDs.Tables[1].Rows[0][0]);
            // The repeated alias c comes back upper-cased as C, and its duplicate as C1, so the
            // value 4 is read through C1.
            Assert.Equal(new[] { "C", "C1" }, new[] { oDs.Tables[2].Columns[0].ColumnName, oDs.Tables[2].Columns[1].ColumnName });
            Assert.Equal(4, oDs.Tables[2].Rows[0]["C1"]);
            Assert.Equal("x", oDs.Tables[3].Rows[0]["LAST"]);

            // the callers written against the newer library pass out arguments
            Assert.Equal(1, oTools.GetData(oTools.Native, sSql, out DataSet oDsOut, out sErr));
            Assert.Equal(4, oDsOut.Tables.Count);

            // the preview sizes its array before it knows how many queries it has: null entries give no table
            Assert.Equal(1, oTools.GetData(oTools.Native, new[] { "*,SELECT 1 AS A", null }, ref oDs, ref sErr));
            Assert.Single(oDs.Tables);
        }

        [Fact]
        public void GetData_returns_minus_one_and_the_error_text()
        {
            Tools oTools = Db.NewTools();
            DataSet oDs = new DataSet();
            string sErr = string.Empty;

            // The first statement is valid but the second fails, so the whole call returns -1 and
            // sErr carries the database message.
            Assert.Equal(-1, oTools.GetData(oTools.Native, new[] { "*,SELECT 1", "*,SELECT X FROM NO_SUCH_TABLE" }, ref oDs, ref sErr));
            Assert.Contains("no_such_table", sErr);
        }

        [Fact]
        public void ExecuteSQL_keeps_all_statements_or_none()
        {
            Tools oTools = Db.NewTools();
            string sErr = string.Empty;
            string[] sOut = new string[2];
            // Removes rows left by an earlier failed run so the inserts below do not collide with
            // them.
            Db.Exec("DELETE FROM CORRESPONDENCE_SIGNATURE WHERE SIGN_ID IN (990101, 990102)");

            Assert.Equal(-1, oTools.ExecuteSQL(oTools.Native, new[] {
                "INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (990101,N'demo',1,0)",
                "INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (990101,N'demo',1,1)" }, ref sOut, ref sErr));
            Assert.Contains("duplicate key", sErr);
            // Both inserts use SIGN_ID 990101, so the second breaks the key; zero rows afterwards
            // proves the first insert was undone too.
            Assert.Equal(0, Db.Get("*,SELECT SIGN_ID FROM CORRESPONDENCE_SIGNATURE WHERE SIGN_ID=990101").Tables[0].Rows.Count);

            Assert.Equal(1, oTools.ExecuteSQL(oTools.Native, new[] {
                "INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (990101,N'demo',1,0)",
                "INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (990102,N'demo',1,1)" }, ref sOut, ref sErr));
            // sOut gets one "1" per statement.
            Assert.Equal(new[] { "1", "1" }, sOut);
            Db.Exec("DELETE FROM CORRESPONDENCE_SIGNATURE WHERE SIGN_ID IN (990101, 990102)");
        }
    }
}
