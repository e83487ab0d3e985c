#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Shared;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The gateway's helpers: the list of errors that an operation on several objects returns, the user's
    /// cache, the working calendar, the external e-mail addresses.</summary>
    public class cUtilities
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public cUtilities(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Error list|

        /// <summary>
        /// Turns the error rows of an operation (Tables[0], such as CopyDocument's ERROR_DETAILS) into the list the
        /// help window shows: table ERROR_TABLE with SL_NO, NAME (the file name, else the document number, else the
        /// file id), ERROR_MESSAGE and FILE_ID (when the rows have one). 1, or -1 with the error text.
        /// </summary>
        public int CreateErrorTable(ref DataSet oDs, ref string sErr)
        {
            try
            {
                DataTable oSource = oDs.Tables[0];
                DataTable oList = new DataTable("ERROR_TABLE");
                oList.Columns.Add("SL_NO", typeof(int));
                oList.Columns.Add("NAME", typeof(string));
                oList.Columns.Add("ERROR_MESSAGE", typeof(string));
                if (oSource.Columns.Contains("FILE_ID"))
                    oList.Columns.Add("FILE_ID", typeof(int));
                foreach (DataRow oRow in oSource.Rows)
                {
                    string sName = string.Empty;
                    foreach (string sColumn in new[] { "ORIGINAL_F_NAME", "DOC_NO", "FILE_ID" })
                        if (sName.Length == 0 && oSource.Columns.Contains(sColumn))
                            sName = oRow[sColumn].ToString();
                    DataRow oItem = oList.Rows.Add(oList.Rows.Count + 1, sName, oSource.Columns.Contains("ERROR_MESSAGE") ? oRow["ERROR_MESSAGE"].ToString() : string.Empty);
                    if (oSource.Columns.Contains("FILE_ID"))
                        oItem["FILE_ID"] = oRow["FILE_ID"];
                }
                oDs = new DataSet();
                oDs.Tables.Add(oList);
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        /// <summary>
        /// Shows sMessage over the list of oDs.Tables[0] (from CreateErrorTable) until the user closes it. iFileId gets
        /// the FILE_ID of the row selected then, if the list has one, else -1. iOption: 0, the list only.
        /// </summary>
        public void ShowHelpWindow(DataSet oDs, string sMessage, int iOption, ref int iFileId)
        {
            using (frmHelpWindow oWindow = new frmHelpWindow(oTools.ApplicationName, sMessage, oDs.Tables[0]))
            {
                oWindow.ShowDialog();
                iFileId = oWindow.SelectedFileId;
            }
        }

        #endregion

        #region |Cache|

        /// <summary>The empty input of CreateCache: INPUT_MAIN with PROCESS_ID, CACHE_TYPE, CACHE_ITEM_TYPE, CACHE_ITEM_ID and
        /// CACHE_VALUE, a row per entry.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchemaCreateCache(ref DataSet oDs, ref string sErr)
        {
            oDs = new DataSet();
            DataTable oInput = oDs.Tables.Add("INPUT_MAIN");
            foreach (string sColumn in new[] { "PROCESS_ID", "CACHE_TYPE", "CACHE_ITEM_TYPE" })
                oInput.Columns.Add(sColumn, typeof(int));
            oInput.Columns.Add("CACHE_ITEM_ID", typeof(string));
            oInput.Columns.Add("CACHE_VALUE", typeof(string));
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>Keeps the entries of INPUT_MAIN in the signed-in user's cache (USER_CACHE), replacing the value an entry
        /// (CACHE_TYPE, CACHE_ITEM_TYPE, CACHE_ITEM_ID) had.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus CreateCache(ref DataSet oDs, ref string sErr)
        {
            List<string> lstSql = new List<string>();
            List<object[]> lstValues = new List<object[]>();
            foreach (DataRow oRow in oDs.Tables["INPUT_MAIN"].Rows)
            {
                lstSql.Add("INSERT INTO USER_CACHE (LOGIN_NAME, CACHE_TYPE, CACHE_ITEM_TYPE, CACHE_ITEM_ID, CACHE_VALUE, MODIFIED_ON) VALUES (@p0, @p1, @p2, @p3, @p4, LOCALTIMESTAMP) " +
                           "ON CONFLICT (LOGIN_NAME, CACHE_TYPE, CACHE_ITEM_TYPE, CACHE_ITEM_ID) DO UPDATE SET CACHE_VALUE = EXCLUDED.CACHE_VALUE, MODIFIED_ON = EXCLUDED.MODIFIED_ON");
                lstValues.Add(new object[] { oTools.LoginName, oRow["CACHE_TYPE"], oRow["CACHE_ITEM_TYPE"], oRow["CACHE_ITEM_ID"].ToString(), oRow["CACHE_VALUE"] });
            }
            return oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr) == 1 ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        /// <summary>The signed-in user's cache entries of type iCacheType for item sCacheItemId: oDs.Tables[0]
        /// CACHE_ITEM_TYPE, CACHE_ITEM_ID, CACHE_VALUE, the latest first. iModuleId: the module that asks.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetCacheDetails(ref DataSet oDs, int iModuleId, int iCacheType, string sCacheItemId, out string sErr)
        {
            sErr = string.Empty;
            return oTools.Query("SELECT CACHE_ITEM_TYPE, CACHE_ITEM_ID, CACHE_VALUE FROM USER_CACHE WHERE LOGIN_NAME = @p0 AND CACHE_TYPE = @p1 AND CACHE_ITEM_ID = @p2 " +
                                "ORDER BY MODIFIED_ON DESC", new object[] { oTools.LoginName, iCacheType, sCacheItemId ?? string.Empty }, ref oDs, ref sErr) == 1
                ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        #endregion

        #region |Calendar and addresses|

        /// <summary>
        /// The working calendar of day dtDay for project iOrderId (its own calendar where WORK_CALENDAR has one, else the
        /// company's): one row of END_TIME (the day's own end time, if the calendar gives that day one), DAY_END_TIME (the
        /// usual end of a working day) and IS_HOLIDAY, the times on that day.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetCalendarDetailsOfTheDay(DateTime dtDay, int iOrderId, ref DataSet oDs, ref string sErr)
        {
            const string sCalendar = "FROM WORK_CALENDAR WHERE (ORDER_ID = @p1 OR ORDER_ID IS NULL) AND ";
            return oTools.Query("SELECT CAST(@p0 AS date) + (SELECT END_TIME " + sCalendar + "CAL_DATE = CAST(@p0 AS date) ORDER BY ORDER_ID NULLS LAST LIMIT 1) AS END_TIME, " +
                                "CAST(@p0 AS date) + (SELECT END_TIME " + sCalendar + "CAL_DATE IS NULL ORDER BY ORDER_ID NULLS LAST LIMIT 1) AS DAY_END_TIME, " +
                                "COALESCE((SELECT IS_HOLIDAY " + sCalendar + "CAL_DATE = CAST(@p0 AS date) ORDER BY ORDER_ID NULLS LAST LIMIT 1), 0) AS IS_HOLIDAY",
                                new object[] { dtDay, iOrderId }, ref oDs, ref sErr) == 1
                ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        /// <summary>
        /// The external e-mail addresses there are to write to: the projects' external resources (ORDER_RESOURCES_EXT) in
        /// oDs.Tables[0] EMAIL_ADDRESS, RESOURCE_NAME, ORDER_ID, limited by sWhere (the caller's SQL condition on these
        /// columns, e.g. "ISNULL(ORDER_ID, 5) = 5") when given. sLoginName, iModuleId: who asks, from which module (19 the
        /// correspondence); the other arguments are null and 0 in every call.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetExternalEMailIds(string sLoginName, int iModuleId, ref DataSet oDs, ref string sErr, object oReserved1,
                                                                         string sWhere, int iReserved2, int iReserved3, object oReserved4)
        {
            return oTools.Query("SELECT * FROM (SELECT DISTINCT EMAIL_ADDRESS, RESOURCE_NAME, ORDER_ID FROM ORDER_RESOURCES_EXT) T" +
                                (string.IsNullOrEmpty(sWhere) ? "" : " WHERE " + sWhere) + " ORDER BY EMAIL_ADDRESS", new object[0], ref oDs, ref sErr) == 1
                ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        #endregion
    }
}
