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

        /// <summary>Where mails are written instead of going to the SMTP server of SYS_CONFIG (App.config
        /// MailPickupDirectory; none = the SMTP server).</summary>
        public string MailPickupDirectory { get; set; }

        /// <summary>1: files are queued for the upload manager (IShowObj.ShowDownload), 0: uploaded at once.</summary>
        public int ShowUploadManager { get; set; }

        /// <summary>The upload manager performs the queued transfers without showing them.</summary>
        public bool NoNeedToShowProgress { get; set; }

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

        /// <summary>Runs the PostgreSQL statements, each with its values as parameters @p0, @p1 ..., in one transaction:
        /// 1, or -1 with the error text and nothing kept.</summary>
        public int Execute(string[] sSql, object[][] oValues, ref string sErr)
        {
            try
            {
                using (NpgsqlConnection oCon = new NpgsqlConnection(Native))
                {
                    oCon.Open();
                    using (NpgsqlTransaction oTran = oCon.BeginTransaction())
                    {
                        for (int i = 0; i < sSql.Length; i++)
                            using (NpgsqlCommand oCmd = new NpgsqlCommand(sSql[i], oCon, oTran))
                            {
                                for (int j = 0; j < oValues[i].Length; j++)
                                    oCmd.Parameters.AddWithValue("p" + j, oValues[i][j] ?? DBNull.Value);
                                oCmd.ExecuteNonQuery();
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

        #region |Messages|

        /// <summary>The message text followed by its code when bShowCode: "text (ENS_0000001)".</summary>
        public string GetMessage(string sText, WMsg.ErrMsgEnum eCode, bool bShowCode)
        {
            return bShowCode ? sText + " (" + eCode + ")" : sText;
        }

        /// <summary>GetMessage with the code as a number.</summary>
        public string GetMessage(string sText, int iCode, bool bShowCode)
        {
            return bShowCode ? sText + " (" + iCode + ")" : sText;
        }

        #endregion

        #region |Files|

        /// <summary>
        /// The file types that may not be attached to an object of type eObject (sub type eSubType) of genealogy iGenoKey:
        /// oDs.Tables[0] FILE_TYPE (".EXE") and IS_MODULE_RESTRICTION_EXIST (1: restricted for this kind of object,
        /// 0: everywhere), from RESTRICTED_FILE_TYPES. 1, or -1 with the error text.
        /// </summary>
        public int GetRestrictedFileTypes(ref DataSet oDs, int iGenoKey, NucleusEnumerators.Document.Objects eObject, NucleusEnumerators.Document.ObjectSubType eSubType, ref string sErr)
        {
            return Query("SELECT DISTINCT UPPER(FILE_TYPE) AS FILE_TYPE, CASE WHEN OBJECT_TYPE IS NULL THEN 0 ELSE 1 END AS IS_MODULE_RESTRICTION_EXIST " +
                         "FROM RESTRICTED_FILE_TYPES WHERE COALESCE(OBJECT_TYPE, @p0) = @p0 AND COALESCE(OBJECT_SUB_TYPE, @p1) = @p1 AND COALESCE(GENO_KEY, @p2) = @p2",
                         new object[] { (int)eObject, (int)eSubType, iGenoKey }, ref oDs, ref sErr);
        }

        /// <summary>1 if a file of lFileSize bytes may be attached (SYS_CONFIG.MAX_FILE_SIZE_MB; none = any size), else -1
        /// with the reason. bReserved: false in every call.</summary>
        public int CheckFileSizeExceedsAllowedSize(long lFileSize, bool bReserved, ref string sErr)
        {
            DataSet oDs = null;
            if (Query("SELECT MAX_FILE_SIZE_MB FROM SYS_CONFIG WHERE MAX_FILE_SIZE_MB > 0", new object[0], ref oDs, ref sErr) != 1)
                return -1;
            if (oDs.Tables[0].Rows.Count == 0 || lFileSize <= Convert.ToInt64(oDs.Tables[0].Rows[0][0]) * 1024 * 1024)
                return 1;
            sErr = "The file is larger than the " + oDs.Tables[0].Rows[0][0] + " MB that may be attached.";
            return -1;
        }

        /// <summary>The queue of file transfers that IShowObj.ShowDownload performs: oDs.Tables[0] (FILE_TRANSPORT) with
        /// IDOC_ID, FILE_ID (where the file goes), GENO_KEY, FILE_OPERATION_TYPE (0 a new file), FILE_COMPOSITION,
        /// ORIGINAL_F_NAME, CLIENT_FILE_PATH (the file to upload), ASSOCIATED_DOC. bKeep: keep the rows already queued in
        /// oDs (false: a new, empty queue).</summary>
        public int CreateDSFileTransport(ref DataSet oDs, bool bKeep)
        {
            if (bKeep && oDs != null && oDs.Tables.Contains("FILE_TRANSPORT"))
                return 1;
            oDs = new DataSet();
            DataTable oQueue = oDs.Tables.Add("FILE_TRANSPORT");
            foreach (string sColumn in new[] { "IDOC_ID", "FILE_ID", "GENO_KEY", "FILE_OPERATION_TYPE", "FILE_COMPOSITION", "ASSOCIATED_DOC" })
                oQueue.Columns.Add(sColumn, typeof(int));
            oQueue.Columns.Add("ORIGINAL_F_NAME", typeof(string));
            oQueue.Columns.Add("CLIENT_FILE_PATH", typeof(string));
            return 1;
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
