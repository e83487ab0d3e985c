#region |Using directives|

using System;
using System.Data;
using System.IO;
using Npgsql;

#endregion

namespace Shared
{
    /// <summary>
    /// The signed-in session that every form receives: the database (Native), the data calls,
    /// and who and where the user is. PostgreSQL stands in for SQL Server: the SQL text goes through
    /// TSql.TSqlToPostgres before it is sent.
    /// </summary>
    public class Tools
    {
        #region |Class level variables|

        string sUserName = null;

        #endregion

        #region |Constructor|

        public Tools(string sNative, string sLoginName, string sApplicationName, string sApplicationPath)
        {
            Native = sNative;
            LoginName = sLoginName;
            ApplicationName = sApplicationName;
            ApplicationPath = sApplicationPath;
            WMsg.MsgManager.Native = sNative;
        }

        #endregion

        #region |Properties|

        /// <summary>The database: the connection string handed to GetData and ExecuteSQL.</summary>
        public string Native { get; set; }

        public string LoginName { get; set; }

        public string ApplicationName { get; set; }

        public string ApplicationPath { get; set; }

        public string Locale { get; set; } = "EN";

        public string sLocalDateTimeFormat { get; set; } = "dd-MM-yyyy HH:mm";

        public int LogOnServerID { get; set; } = 1;

        /// <summary>2 = the host lists communications only (sent mail).</summary>
        public int CRITERIAID { get; set; }

        /// <summary>The folder of the file store (FileManager.FileManager).</summary>
        public string FileStorePath { get; set; }

        /// <summary>The suite's main program, handed in by the start.</summary>
        public IShowObj oIShowObj { get; set; }

        /// <summary>The suite's correspondence module, handed in by the start.</summary>
        public ICorrObj oICorrObj { get; set; }

        /// <summary>The signed-in user's name from USER_MSTR (the login name if there is none).</summary>
        public string UserName
        {
            get
            {
                if (sUserName == null)
                {
                    DataSet oDs = null;
                    string sErr = string.Empty;
                    if (Query("SELECT USER_NAME FROM USER_MSTR WHERE LOGIN_NAME = @p0", new object[] { LoginName }, ref oDs, ref sErr) == 1 && oDs.Tables[0].Rows.Count > 0)
                        sUserName = oDs.Tables[0].Rows[0]["USER_NAME"].ToString();
                    else
                        return LoginName;
                }
                return sUserName;
            }
        }

        #endregion

        #region |Data|

        /// <summary>
        /// Runs the queries and returns their result tables in order in oDs (a new DataSet): each element is
        /// "*," followed by SQL, which may hold several statements (one table each) or a stored procedure
        /// called by name with its arguments; null elements are skipped. Column names come back in upper case. 1 on success, -1 with
        /// the error text in sErr.
        /// </summary>
        public int GetData(string sNative, string[] sSql, ref DataSet oDs, ref string sErr)
        {
            oDs = new DataSet();
            try
            {
                using (NpgsqlConnection oCon = new NpgsqlConnection(sNative))
                {
                    oCon.Open();
                    foreach (string sQuery in sSql)
                    {
                        // callers size the array before they know how many queries they have: no entry, no table
                        if (string.IsNullOrEmpty(sQuery))
                            continue;
                        // the token before the first comma is "*"
                        string sText = sQuery.Substring(sQuery.IndexOf(',') + 1);
                        using (NpgsqlCommand oCmd = new NpgsqlCommand(TSql.TSqlToPostgres.Translate(sText), oCon))
                            Fill(oCmd, oDs);
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>GetData for the callers that pass the DataSet and the error as out (C# cannot
        /// overload on ref and out alone, so this one takes the database as object).</summary>
        public int GetData(object oNative, string[] sSql, out DataSet oDs, out string sErr)
        {
            oDs = null;
            sErr = string.Empty;
            return GetData(Convert.ToString(oNative), sSql, ref oDs, ref sErr);
        }

        /// <summary>
        /// Runs the statements (plain SQL, no "*," prefix) in one transaction; sOut gets the rows each one
        /// touched. 1 on success; -1 with the error text in sErr, and nothing is kept.
        /// </summary>
        public int ExecuteSQL(string sNative, string[] sSql, ref string[] sOut, ref string sErr)
        {
            if (sOut == null || sOut.Length < sSql.Length)
                sOut = new string[sSql.Length];
            try
            {
                using (NpgsqlConnection oCon = new NpgsqlConnection(sNative))
                {
                    oCon.Open();
                    using (NpgsqlTransaction oTran = oCon.BeginTransaction())
                    {
                        for (int i = 0; i < sSql.Length; i++)
                        {
                            using (NpgsqlCommand oCmd = new NpgsqlCommand(TSql.TSqlToPostgres.Translate(sSql[i]), oCon, oTran))
                                sOut[i] = oCmd.ExecuteNonQuery().ToString();
                        }
                        oTran.Commit();
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>Runs one PostgreSQL query with values as parameters @p0, @p1 ... (for the new code's own SQL).</summary>
        public int Query(string sSql, object[] oValues, ref DataSet oDs, ref string sErr)
        {
            oDs = new DataSet();
            try
            {
                using (NpgsqlConnection oCon = new NpgsqlConnection(Native))
                {
                    oCon.Open();
                    using (NpgsqlCommand oCmd = new NpgsqlCommand(sSql, oCon))
                    {
                        for (int i = 0; i < oValues.Length; i++)
                            oCmd.Parameters.AddWithValue("p" + i, oValues[i] ?? DBNull.Value);
                        Fill(oCmd, oDs);
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        static void Fill(NpgsqlCommand oCmd, DataSet oDs)
        {
            using (NpgsqlDataReader oReader = oCmd.ExecuteReader())
            {
                do
                {
                    if (oReader.FieldCount == 0)
                        continue;
                    DataTable oTable = new DataTable(oDs.Tables.Count == 0 ? "Table" : "Table" + oDs.Tables.Count);
                    for (int i = 0; i < oReader.FieldCount; i++)
                    {
                        string sName = oReader.GetName(i) == "?column?" ? "Column" + (i + 1) : oReader.GetName(i).ToUpperInvariant();
                        string sColumn = sName;
                        for (int n = 1; oTable.Columns.Contains(sColumn); n++)
                            sColumn = sName + n;
                        oTable.Columns.Add(sColumn, oReader.GetFieldType(i));
                    }
                    object[] oValues = new object[oReader.FieldCount];
                    while (oReader.Read())
                    {
                        oReader.GetValues(oValues);
                        oTable.Rows.Add(oValues);
                    }
                    oTable.AcceptChanges();
                    oDs.Tables.Add(oTable);
                } while (oReader.NextResult());
            }
        }

        /// <summary>Escapes a value for a quoted SQL literal.</summary>
        public string CompileSQL(string sValue)
        {
            return (sValue ?? string.Empty).Replace("'", "''");
        }

        /// <summary>The database server's date and time, as text in the current culture.</summary>
        public int GetDate(ref string sDate, ref string sErr)
        {
            DataSet oDs = null;
            if (Query("SELECT LOCALTIMESTAMP(0)", new object[0], ref oDs, ref sErr) != 1)
                return -1;
            sDate = Convert.ToDateTime(oDs.Tables[0].Rows[0][0]).ToString();
            return 1;
        }

        /// <summary>Hands out the next number of counter column sCounter of table sTable, and counts it up.</summary>
        public int GetNextID(string sCounter, string sTable, ref int iId, ref string sErr)
        {
            DataSet oDs = null;
            string sSql = "UPDATE " + sTable + " SET " + sCounter + " = " + sCounter + " + 1 RETURNING " + sCounter + " - 1";
            if (Query(sSql, new object[0], ref oDs, ref sErr) != 1)
                return -1;
            if (oDs.Tables[0].Rows.Count == 0)
            {
                sErr = "No counter " + sCounter + " in " + sTable;
                return -1;
            }
            iId = Convert.ToInt32(oDs.Tables[0].Rows[0][0]);
            return 1;
        }

        public int ConvertToInt(string sValue)
        {
            int iValue;
            return int.TryParse(sValue, out iValue) ? iValue : 0;
        }

        /// <summary>The name without the characters that a Windows file name may not hold.</summary>
        public string RemoveIllegalCharacters_In_FileNames(string sFileName)
        {
            string sName = string.Empty;
            foreach (char c in sFileName)
                if (c >= ' ' && "\\/:*?\"<>|".IndexOf(c) < 0)
                    sName += c;
            return sName;
        }

        #endregion

        #region |Error log|

        /// <summary>Appends the error to ErrorLog.txt in the application path.</summary>
        public void ErrorLog(string sException, string sMessage, string sMethodName, string sFormName, string sModule)
        {
            File.AppendAllText(Path.Combine(ApplicationPath, "ErrorLog.txt"),
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + (sModule ?? "").Trim() + " " + sFormName + "." + sMethodName +
                " (" + LoginName + "): " + sMessage + Environment.NewLine + sException + Environment.NewLine);
        }

        #endregion
    }
}
