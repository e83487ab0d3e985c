#region |Using directives|

using System;
using System.Data;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Shared;

#endregion

namespace NumberGenerator
{
    /// <summary>
    /// Document numbers from numbering templates (NUM_TEMPLATE_MSTR). A template's NUM_PATTERN is text in
    /// which {FIELD} stands for the value the caller maps to FIELD (oDsMapFields.Tables[0]: FIELD_NAME, VALUE),
    /// {DATE:format} for the server's date in that format and {###} for the template's counter, as many digits
    /// as there are #. The counter (LAST_NO) counts up each time a number is drawn, so no two numbers of a
    /// template are the same.
    /// Modes: "TEMPLATE" numbers with template iId; "CAN_CHANGE_TEMPLATE" proposes template iId but the user
    /// may take another of its module; "MODULE" proposes the default template of module iId (an object type,
    /// 19 = correspondence). Unless bHideForm, a dialog shows the number before it is drawn: read-only, or
    /// open to the user's own number where the template's CAN_EDIT_NUMBER is 1.
    /// </summary>
    public class NumberGen
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public NumberGen(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Generate|

        /// <summary>
        /// Draws a number (see the class): sNumber gets it and iTemplateId its template; oDsUpdateFlag.Tables[0]
        /// gets a row (TEMPLATE_ID, LAST_NO) for the counter it advanced. 1 on success, also when the user
        /// cancels the dialog (sNumber empty); -1 with sErr when there is no such template or the database fails.
        /// </summary>
        /// <param name="oMissing">The callers pass Type.Missing.</param>
        public int Generate(int iId, string sMode, object oMissing, ref string sNumber, ref string sErr, DataSet oDsMapFields,
                            ref DataSet oDsUpdateFlag, ref int iTemplateId, bool bHideForm)
        {
            DataSet oDs = null;
            sNumber = string.Empty;
            try
            {
                string sSql = "SELECT TEMPLATE_ID, TEMPLATE_NAME, NUM_PATTERN, CAN_EDIT_NUMBER, LAST_NO FROM NUM_TEMPLATE_MSTR ";
                string sModeKey = (sMode ?? string.Empty).Trim().ToUpperInvariant();
                switch (sModeKey)
                {
                    case "TEMPLATE":
                        sSql += "WHERE TEMPLATE_ID = @p0";
                        break;
                    case "CAN_CHANGE_TEMPLATE":
                        sSql += "WHERE MODULE_ID = (SELECT MODULE_ID FROM NUM_TEMPLATE_MSTR WHERE TEMPLATE_ID = @p0) ORDER BY TEMPLATE_ID <> @p0, TEMPLATE_ID";
                        break;
                    case "MODULE":
                        sSql += "WHERE MODULE_ID = @p0 ORDER BY IS_DEFAULT DESC, TEMPLATE_ID";
                        break;
                    default:
                        sErr = "Unknown numbering mode " + sMode + ".";
                        return -1;
                }
                if (oTools.Query(sSql, new object[] { iId }, ref oDs, ref sErr) != 1)
                    return -1;
                if (oDs.Tables[0].Rows.Count == 0)
                {
                    sErr = "No numbering template " + (sModeKey == "MODULE" ? "for module " : "") + iId + ".";
                    return -1;
                }
                DataRow oTemplate = oDs.Tables[0].Rows[0];
                if (!bHideForm)
                {
                    using (frmNumberGen oForm = new frmNumberGen(oDs.Tables[0], sModeKey != "TEMPLATE", oDsMapFields))
                    {
                        oForm.StartPosition = FormStartPosition.CenterScreen;
                        if (oForm.ShowDialog() != DialogResult.OK)
                            return 1;
                        oTemplate = oForm.oTemplate;
                        if (oForm.sOwnNumber != null)
                        {
                            sNumber = oForm.sOwnNumber;
                            iTemplateId = Convert.ToInt32(oTemplate["TEMPLATE_ID"]);
                            return 1;
                        }
                    }
                }

                DataSet oDsDrawn = null;
                if (oTools.Query("UPDATE NUM_TEMPLATE_MSTR SET LAST_NO = LAST_NO + 1 WHERE TEMPLATE_ID = @p0 RETURNING TEMPLATE_ID, LAST_NO, LOCALTIMESTAMP AS DRAWN_ON",
                                 new object[] { oTemplate["TEMPLATE_ID"] }, ref oDsDrawn, ref sErr) != 1)
                    return -1;
                DataRow oDrawn = oDsDrawn.Tables[0].Rows[0];
                sNumber = Compose(oTemplate["NUM_PATTERN"].ToString(), Convert.ToInt32(oDrawn["LAST_NO"]), Convert.ToDateTime(oDrawn["DRAWN_ON"]), oDsMapFields);
                iTemplateId = Convert.ToInt32(oDrawn["TEMPLATE_ID"]);

                if (oDsUpdateFlag == null)
                    oDsUpdateFlag = new DataSet();
                if (oDsUpdateFlag.Tables.Count == 0)
                    oDsUpdateFlag.Tables.Add("UPDATE_FLAG");
                foreach (string sColumn in new[] { "TEMPLATE_ID", "LAST_NO" })
                    if (!oDsUpdateFlag.Tables[0].Columns.Contains(sColumn))
                        oDsUpdateFlag.Tables[0].Columns.Add(sColumn, typeof(int));
                DataRow oFlag = oDsUpdateFlag.Tables[0].NewRow();
                oFlag["TEMPLATE_ID"] = iTemplateId;
                oFlag["LAST_NO"] = oDrawn["LAST_NO"];
                oDsUpdateFlag.Tables[0].Rows.Add(oFlag);
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "Generate", "NumberGen", "NumberGenerator"); }
                catch { }
                return -1;
            }
        }

        /// <summary>Generate with bHideForm before the update flags.</summary>
        public int Generate(int iId, string sMode, object oMissing, ref string sNumber, ref string sErr, DataSet oDsMapFields,
                            bool bHideForm, ref DataSet oDsUpdateFlag, ref int iTemplateId)
        {
            return Generate(iId, sMode, oMissing, ref sNumber, ref sErr, oDsMapFields, ref oDsUpdateFlag, ref iTemplateId, bHideForm);
        }

        /// <summary>The pattern with its fields, date and counter filled in.</summary>
        internal static string Compose(string sPattern, int iCounter, DateTime dtOn, DataSet oDsMapFields)
        {
            return Regex.Replace(sPattern, @"\{([^{}]+)\}", delegate (Match oPart)
            {
                string sPart = oPart.Groups[1].Value;
                if (sPart.Trim('#').Length == 0)
                    return iCounter.ToString().PadLeft(sPart.Length, '0');
                if (sPart.StartsWith("DATE:", StringComparison.OrdinalIgnoreCase))
                    return dtOn.ToString(sPart.Substring(5), CultureInfo.InvariantCulture);
                if (oDsMapFields != null && oDsMapFields.Tables.Count > 0 && oDsMapFields.Tables[0].Columns.Contains("FIELD_NAME"))
                    foreach (DataRow oField in oDsMapFields.Tables[0].Rows)
                        if (string.Equals(oField["FIELD_NAME"].ToString(), sPart, StringComparison.OrdinalIgnoreCase))
                            return oField["VALUE"].ToString().Trim();
                return string.Empty;
            });
        }

        #endregion
    }
}
