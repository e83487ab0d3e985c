#region |Using directives|

using System;
using System.Data;
using Shared;

#endregion

namespace CustomProperties
{
    /// <summary>
    /// Custom properties (characteristics, CUSTOM_CHAR_MSTR) of a genealogy, their lists of values
    /// (CUSTOM_LOV_MSTR, a value tied to projects in CUSTOM_PROJECT_LOV only offered for those projects)
    /// and the values a document holds (CUSTOM_OBJECT_CHAR_DETAILS, one row per value).
    /// </summary>
    public class Custom
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public Custom(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Properties|

        /// <summary>The project (ORDER_ID) whose lists of values apply; 0 = none.</summary>
        public int iOrderID { get; set; }

        /// <summary>ShowCustomCharValues also shows the values in a dialog.</summary>
        public bool OpenShowDialogue { get; set; } = true;

        #endregion

        #region |Methods|

        /// <summary>The values of list iCharId of class iClassId that project iOrderId may use (all when
        /// iOrderId is 0): LOV_ID, CLASS_ID, CHAR_ID, LOV_VALUE, LOV_DESCRIPTION, SELECTED (0), LOGIC (0).</summary>
        internal static int GetLovs(Tools oTools, int iClassId, int iCharId, int iOrderId, ref DataSet oDs, ref string sErr)
        {
            return oTools.Query("SELECT LOV_ID, CLASS_ID, CHAR_ID, LOV_VALUE, LOV_DESCRIPTION, 0 AS SELECTED, 0 AS LOGIC FROM CUSTOM_LOV_MSTR L " +
                                "WHERE CLASS_ID = @p0 AND CHAR_ID = @p1 AND (@p2 <= 0 OR NOT EXISTS (SELECT 1 FROM CUSTOM_PROJECT_LOV P WHERE P.LOV_ID = L.LOV_ID) " +
                                "OR EXISTS (SELECT 1 FROM CUSTOM_PROJECT_LOV P WHERE P.LOV_ID = L.LOV_ID AND P.ORDER_ID = @p2)) ORDER BY LOV_VALUE",
                                new object[] { iClassId, iCharId, iOrderId }, ref oDs, ref sErr);
        }

        /// <summary>
        /// Whether sValue (one value, or several separated by commas) belongs to list iCharId of class iClassId:
        /// the LOV_ID of its first value, or 0 when a value is not in the list.
        /// </summary>
        public int GetLovValue(int iCharId, int iClassId, string sValue)
        {
            DataSet oDs = null;
            string sErr = string.Empty;
            int iLovId = 0;
            try
            {
                if (GetLovs(oTools, iClassId, iCharId, iOrderID, ref oDs, ref sErr) != 1)
                    throw new Exception(sErr);
                foreach (string sPart in (sValue ?? string.Empty).Split(','))
                {
                    DataRow[] oFound = Array.FindAll(oDs.Tables[0].Select(), o => o["LOV_VALUE"].ToString() == sPart.Trim());
                    if (oFound.Length == 0)
                        return 0;
                    if (iLovId == 0)
                        iLovId = Convert.ToInt32(oFound[0]["LOV_ID"]);
                }
                return iLovId;
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "GetLovValue", "Custom", "CustomProperties"); }
                catch { }
                return 0;
            }
        }

        /// <summary>
        /// The values that document iObjectId holds for the custom properties of genealogy iGenoKey: oDs.Tables[0]
        /// with FIELD_NAME, CHAR_NAME, CHAR_VALUE and LOV_IDS (several values of a list joined by commas), a row
        /// for each property that has a value. With OpenShowDialogue they are also shown. 1, or -1 with sErr.
        /// </summary>
        /// <remarks>The compose form passes 0, 0, 1, 0 or 1, false, false, false for the other arguments.</remarks>
        public int ShowCustomCharValues(int iGenoKey, int iObjectId, int iReserved1, int iReserved2, ref DataSet oDs, int iReserved3, int iReserved4,
                                        bool bReserved5, ref string sErr, bool bReserved6, bool bReserved7)
        {
            try
            {
                if (oTools.Query("SELECT C.FIELD_NAME, C.CHAR_NAME, STRING_AGG(V.CHAR_VALUE, ',' ORDER BY V.CHAR_VALUE) AS CHAR_VALUE, " +
                                 "STRING_AGG(CAST(V.LOV_ID AS varchar), ',' ORDER BY V.CHAR_VALUE) AS LOV_IDS " +
                                 "FROM (SELECT DISTINCT CHAR_ID, FIELD_NAME, CHAR_NAME FROM GET_CUSTOM_CHAR_DETAILS(@p0, 0, @p1)) C " +
                                 "INNER JOIN CUSTOM_OBJECT_CHAR_DETAILS V ON V.CHAR_FIELD = C.FIELD_NAME AND V.OBJECT_ID = @p2 " +
                                 "WHERE COALESCE(V.CHAR_VALUE, '') <> '' GROUP BY C.CHAR_ID, C.FIELD_NAME, C.CHAR_NAME ORDER BY C.CHAR_ID",
                                 new object[] { iGenoKey, oTools.LoginName, iObjectId }, ref oDs, ref sErr) != 1)
                    return -1;
                if (OpenShowDialogue)
                {
                    using (Search.frmSearch oShow = new Search.frmSearch("Custom Properties", false))
                    {
                        oShow.SetRows(oDs.Tables[0], "FIELD_NAME", new[] { "CHAR_NAME", "CHAR_VALUE" }, new[] { "Property", "Value" });
                        oShow.ShowDialog();
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "ShowCustomCharValues", "Custom", "CustomProperties"); }
                catch { }
                return -1;
            }
        }

        /// <summary>
        /// Keeps the values chosen for list iCharId (oDsChosen.Tables[0], rows as frmSearchLOV returns them) in the
        /// form's cache of list values oDsCustomLov: the chosen ones are added if missing and get SELECTED 1, the
        /// list's others SELECTED 0. Nothing changes when nothing was chosen (oDsChosen null). 1, or -1 with sErr.
        /// </summary>
        public int CollectingCustomLovs(ref DataSet oDsCustomLov, DataSet oDsChosen, int iCharId, bool bReserved, ref string sErr, int iReserved)
        {
            try
            {
                if (oDsCustomLov == null)
                    oDsCustomLov = new DataSet();
                if (oDsChosen == null || oDsChosen.Tables.Count == 0)
                    return 1;
                DataTable oChosen = oDsChosen.Tables[0];
                if (oDsCustomLov.Tables.Count == 0)
                    oDsCustomLov.Tables.Add(oChosen.Clone());
                DataTable oCache = oDsCustomLov.Tables[0];
                foreach (DataRow oRow in oCache.Rows)
                    if (Convert.ToInt32(oRow["CHAR_ID"]) == iCharId)
                        oRow["SELECTED"] = oChosen.Select("LOV_ID = " + Convert.ToInt32(oRow["LOV_ID"])).Length > 0 ? 1 : 0;
                foreach (DataRow oRow in oChosen.Rows)
                {
                    if (oCache.Select("LOV_ID = " + Convert.ToInt32(oRow["LOV_ID"])).Length > 0)
                        continue;
                    oCache.ImportRow(oRow);
                    oCache.Rows[oCache.Rows.Count - 1]["SELECTED"] = 1;
                }
                oCache.AcceptChanges();
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "CollectingCustomLovs", "Custom", "CustomProperties"); }
                catch { }
                return -1;
            }
        }

        #endregion
    }
}
