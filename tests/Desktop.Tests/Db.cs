using System.Data;
using Shared;
using Xunit;

// the forms' tests share one X display and WinForms' state: one test at a time
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Desktop.Tests
{
    /// <summary>The session the tests sign in with: the program's settings, on the correspondence database.</summary>
    static class Db
    {
        public const string Connection = "Host=127.0.0.1;Port=5432;Database=correspondence;Username=app;Password=app";

        public static Tools NewTools(string sLoginName = "demo")
        {
            Tools oTools = new Tools(Connection, sLoginName, "Correspondence", System.IO.Path.GetTempPath());
            oTools.FileStorePath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "FileStore");
            return oTools;
        }

        /// <summary>Runs the statements, failing the test if they fail.</summary>
        public static void Exec(params string[] sSql)
        {
            string[] sOut = new string[sSql.Length];
            string sErr = string.Empty;
            Tools oTools = NewTools();
            Assert.True(oTools.ExecuteSQL(oTools.Native, sSql, ref sOut, ref sErr) == 1, sErr);
        }

        public static DataSet Get(params string[] sSql)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            Tools oTools = NewTools();
            Assert.True(oTools.GetData(oTools.Native, sSql, ref oDs, ref sErr) == 1, sErr);
            return oDs;
        }
    }
}
