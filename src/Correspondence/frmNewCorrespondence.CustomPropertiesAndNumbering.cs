/*
 * Builds and adjusts the property-grid rows of a new correspondence, all held in
 * oDsCorrespondenceProperties.Tables[0], where each row is keyed by FIELD_NAME, VIEW_ID and
 * VIEW_TYPE and carries DEFAULT_VALUE, DEFAULT_VALUE_INTERNAL, a label and a group caption. Custom
 * field definitions from oDsCustom are merged in as IS_CUSTOM rows, group captions get letter
 * prefixes, and date defaults are reformatted. Values inherited from a personal folder or from
 * oDsPFProperties2Inherit are copied onto matching rows. Numbering reads the ORDER_ID row to find
 * the order's project template and fills an empty DOC_NO row through NumberGenerator, falling back
 * to iDefaultNumTemplateID. Most methods catch their exceptions and log or report them instead of
 * throwing, so a failure can leave the table only partly updated.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Reflection;
using System.Globalization;
using Shared;
using Nucleus_GateWay;

namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        #region FillCustomProperties
        /// <summary>
        /// Has three paths. With custom definitions and views 1 or 2 at view type 0, it appends a
        /// row for each definition that is not yet in the view. With definitions and any other
        /// view, it fills in blank labels and drops custom rows that are still blank. Either way a
        /// mandatory pass then follows. Without definitions it deletes every custom row.
        /// </summary>
        private void FillCustomProperties(int iViewId)
        {
            try
            {
                // Only this branch merges definitions. The else branch below strips all custom
                // rows, so a form with no custom definitions shows no custom fields.
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    if (oDsCorrespondenceProperties == null ||
                    oDsCorrespondenceProperties.Tables.Count == 0) return;

                    DataRow[] oRows;
                    DataRow oNewrow;
                    // For views 1 and 2 with view type 0, missing custom fields are created. For
                    // any other view, only rows that already exist are completed or pruned; none
                    // are added except by the mandatory pass further down.
                    if ((iViewId.Equals(1) || iViewId.Equals(2)) && iViewType == 0)
                    {
                        foreach (DataRow Dr in oDsCustom.Tables[0].Rows)
                        {
                            // The match also requires IS_CUSTOM=1 for this view and type. A
                            // standard row with the same FIELD_NAME therefore does not stop a
                            // custom row from being added.
                            oRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + Dr["FIELD_NAME"].ToString()
                            + "' AND VIEW_ID = " + iViewId + " AND VIEW_TYPE=" + iViewType + " AND IS_CUSTOM=1");
                            if ((oRows == null || oRows.Length == 0))
                            {
                                oNewrow = oDsCorrespondenceProperties.Tables[0].NewRow();
                                oNewrow["FIELD_NAME"] = Dr["FIELD_NAME"];
                                // A DBNull value turns into "" through ToString, so only a stored
                                // "1" counts as mandatory. For example, CHAR_NAME "Grade" with
                                // IS_MANDATORY 1 becomes the label "Grade*".
                                if (Dr["IS_MANDATORY"].ToString().Length > 0 && Dr["IS_MANDATORY"].ToString() == "1")
                                    oNewrow["FIELD_DESCRIPTION"] = Dr["CHAR_NAME"] + "*";
                                else
                                    oNewrow["FIELD_DESCRIPTION"] = Dr["CHAR_NAME"];
                                oNewrow["DEFAULT_VALUE"] = Dr["DEFAULT_VALUE"];
                                oNewrow["IS_MANDATORY"] = Dr["IS_MANDATORY"];
                                oNewrow["IS_CUSTOM"] = 1;
                                oNewrow["IS_LOV"] = Dr["LOV_TYPE"];
                                // Rows added in this branch always go to group 4 with the caption
                                // "Custom Details". The mandatory pass below instead picks its
                                // group from the first CHAR_ row.
                                oNewrow["GROUP_ID"] = 4;
                                oNewrow["VIEW_ID"] = iViewId;
                                // GENO_KEY is taken from the form's iSelectedGenealogy, so new
                                // custom rows follow the genealogy selected at the time of the
                                // call.
                                oNewrow["GENO_KEY"] = iSelectedGenealogy;
                                oNewrow["VIEW_TYPE"] = iViewType;
                                oNewrow["DATA_TYPE"] = Dr["DATA_TYPE"];
                                oNewrow["GROUP_DESCRIPTION"] = "Custom Details";
                                oDsCorrespondenceProperties.Tables[0].Rows.Add(oNewrow);
                            }
                        }
                    }
                    else
                    {
                        foreach (DataRow Dr in oDsCustom.Tables[0].Rows)
                        {
                            // Matches custom rows with this FIELD_NAME in any view whose label is
                            // blank or a bare "*". It copies the caption, LOV type and data type
                            // from the definition into them. The caption is written without a
                            // star.
                            DataRow[] oRowList1 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + Dr["FIELD_NAME"].ToString()
                            + "' AND ISNULL(IS_CUSTOM,0)=1  AND (ISNULL(FIELD_DESCRIPTION,'') ='' OR ISNULL(FIELD_DESCRIPTION,'') ='*') ");
                            if (oRowList1 != null && oRowList1.Length != 0)
                            {
                                foreach (DataRow OrowNew in oRowList1)
                                {
                                    OrowNew["FIELD_DESCRIPTION"] = Dr["CHAR_NAME"];
                                    OrowNew["IS_LOV"] = Dr["LOV_TYPE"];
                                    OrowNew["DATA_TYPE"] = Dr["DATA_TYPE"];
                                }
                            }
                        }
                        //Remove Rows 
                        try
                        {
                            // Custom rows in this view whose label is still blank got no caption
                            // from any definition, so they are removed. Select returns a separate
                            // array, so removing rows from the table inside the loop does not
                            // disturb the loop itself.
                            DataRow[] oRemRows = 
                            oDsCorrespondenceProperties.Tables[0].Select("ISNULL(FIELD_DESCRIPTION,'') =''" +
                            "AND ISNULL(IS_CUSTOM,0)=1 AND VIEW_TYPE=" + iViewType + "AND VIEW_ID=" + iViewId);
                            // The empty catch around this removal lets the mandatory pass below
                            // run even if a removal fails.
                            if (oRemRows != null && oRemRows.Length != 0)
                            {
                                foreach (System.Data.DataRow drRemove in oRemRows)
                                {
                                    oDsCorrespondenceProperties.Tables[0].Rows.Remove(drRemove);
                                }
                            }
                        }
                        catch{}
                    }
                    //Assign the Property data.
                    //Gets the Default name & value of property grid first
                    try
                    {
                        string sDefaultPropertyName = "Custom Details";
                        int iDefaultGroupId = 4;
                        // The group for mandatory rows added below comes from the first row whose
                        // FIELD_NAME starts with CHAR_. If there is no such row, it falls back to
                        // "Custom Details" and 4. A GROUP_ID that is not numeric makes TryParse
                        // set the id to 0.
                        DataRow[] oCharRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME LIKE 'CHAR_%'");
                        if (oCharRows.Length != 0)
                        {
                            sDefaultPropertyName = oCharRows[0]["GROUP_DESCRIPTION"].ToString();
                            int.TryParse(oCharRows[0]["GROUP_ID"].ToString(), out iDefaultGroupId);
                        }
                        DataRow[] oDr = null;
                        DataRow[] oMandatoryRows = null;
                        // This pass runs for every view, including views 1 and 2. It makes sure
                        // each definition with IS_MANDATORY=1 has a row for this view and view
                        // type.
                        oMandatoryRows = oDsCustom.Tables[0].Select("IS_MANDATORY=1");

                        if (oMandatoryRows.Length != 0)
                        {
                            for (int iCount = 0; iCount < oMandatoryRows.Length; iCount++)
                            {
                                oDr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + 
                                oMandatoryRows[iCount]["FIELD_NAME"] + "' AND VIEW_ID=" + iViewId + " AND VIEW_TYPE=" + iViewType);

                                // A mandatory field with no row in this view gets a new row whose
                                // label always ends in '*'. It uses the default group found above
                                // rather than group 4.
                                if (oDr.Length == 0)
                                {
                                    oNewrow = oDsCorrespondenceProperties.Tables[0].NewRow();
                                    oNewrow["FIELD_NAME"] = oMandatoryRows[iCount]["FIELD_NAME"];
                                    oNewrow["FIELD_DESCRIPTION"] = oMandatoryRows[iCount]["CHAR_NAME"] + "*";
                                    oNewrow["DEFAULT_VALUE"] = oMandatoryRows[iCount]["DEFAULT_VALUE"];
                                    oNewrow["IS_MANDATORY"] = oMandatoryRows[iCount]["IS_MANDATORY"];
                                    oNewrow["IS_CUSTOM"] = 1;
                                    oNewrow["IS_LOV"] = oMandatoryRows[iCount]["LOV_TYPE"];
                                    oNewrow["DATA_TYPE"] = oMandatoryRows[iCount]["DATA_TYPE"];
                                    oNewrow["GROUP_ID"] = iDefaultGroupId;
                                    oNewrow["VIEW_ID"] = iViewId;
                                    oNewrow["GENO_KEY"] = iSelectedGenealogy;
                                    oNewrow["VIEW_TYPE"] = iViewType;
                                    oNewrow["GROUP_DESCRIPTION"] = sDefaultPropertyName;
                                    oDsCorrespondenceProperties.Tables[0].Rows.Add(oNewrow);
                                }
                                else
                                {
                                    if (oDr.Length != 0)
                                    {
                                        // When the row exists, every row with this FIELD_NAME is
                                        // checked, in all views. A label that is not exactly
                                        // CHAR_NAME plus "*" is reset to the bare CHAR_NAME. For
                                        // example, "Old*" or "Grade" both become "Grade", while
                                        // "Grade*" is left alone.
                                        DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME ='" + oMandatoryRows[iCount]["FIELD_NAME"] + "'");
                                        if (dr.Length != 0)
                                        {
                                            foreach (DataRow dr1 in dr)
                                            {
                                                if (!dr1["FIELD_DESCRIPTION"].ToString().Equals(oMandatoryRows[iCount]["CHAR_NAME"].ToString() + "*"))
                                                {
                                                    dr1["FIELD_DESCRIPTION"] = oMandatoryRows[iCount]["CHAR_NAME"];
                                                    // AcceptChanges commits the edited row, so its
                                                    // RowState goes back to Unchanged and the label
                                                    // change does not show as a pending edit.
                                                    dr1.AcceptChanges();
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch{}
                }
                else
                {
                    if (oDsCorrespondenceProperties == null ||
                    oDsCorrespondenceProperties.Tables.Count == 0) return;
                    DataRow[] oRowList2 = null;
                    // With no custom definitions, every row marked IS_CUSTOM is deleted, whatever
                    // its view or view type.
                    oRowList2 = oDsCorrespondenceProperties.Tables[0].Select("ISNULL(IS_CUSTOM,0)=1");
                    if (oRowList2 != null && oRowList2.Length != 0)
                    {
                        foreach (DataRow OrowNew in oRowList2)
                            oDsCorrespondenceProperties.Tables[0].Rows.Remove(OrowNew);
                    }
                }
            }
            catch (Exception errExp)
            {
                // The log entry is tagged with the method name string exactly as written here.
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "FilleCustomProperties", this.Name, "Document"); }
                catch { }
            }
            finally { }
        }
        #endregion FillCustomProperties

        #region PropertiesShowBasedOnGroupCaption
        /// <summary>
        /// Method to show the customprops based on groupcaption in grid.
        /// </summary>
        /// <param name="iSelectedView">int</param>
        /// <returns></returns>
        private void PropertiesShowBasedOnGroupCaption(int iSelectedView)
        {
            // Takes the rows of iSelectedView and iViewType, lists their distinct group captions,
            // and gives each caption a letter prefix in list order: "A." for the first, "B." for
            // the second, and so on. On the way it adds a trailing '*' to the label of each
            // mandatory row that lacks one.
            DataSet oRowList = null;
            DataTable oNewTable = null;
            DataRow[] oRows = null;
            int iCount = 0;
            string sValue = string.Empty;
            string rsErr = string.Empty;
            try
            {
                DataRow[] foundRows = oDsCorrespondenceProperties.Tables[0].Select("VIEW_ID=" + iSelectedView + " AND VIEW_TYPE=" + iViewType);
                if (foundRows != null && foundRows.Length != 0)
                {
                    oRowList = new DataSet();
                    // Merge puts the matched rows into a new DataSet. The distinct caption list is
                    // then built from that set rather than from the table the loop renames.
                    oRowList.Merge(foundRows);
                }
                if (oRowList != null && oRowList.Tables.Count > 0 && oRowList.Tables[0].Rows.Count > 0)
                {
                    oNewTable = new DataTable();
                    // ToTable with distinct=true returns one row for each different
                    // GROUP_DESCRIPTION value. The position of a row in this table decides which
                    // letter its group gets.
                    oNewTable = new DataView(oRowList.Tables[0]).ToTable(true, "GROUP_DESCRIPTION");
                }
                if (oNewTable != null && oNewTable.Rows.Count > 0)
                {
                    foreach (DataRow dr in oNewTable.Rows)
                    {
                        iCount++;
                        // Converts the running 1-based group count into the prefix letter held in
                        // sValue. For example, the third group gets "C".
                        ConVertValuetoStrig(iCount, ref sValue, ref rsErr);
                        // Looks up the group's rows in the live table by the caption value from
                        // the distinct list, limited to the same view and view type.
                        oRows = oDsCorrespondenceProperties.Tables[0].Select("GROUP_DESCRIPTION ='" + oTools.CompileSQL(dr["GROUP_DESCRIPTION"].ToString())
                        + "'AND VIEW_ID=" + iSelectedView + " AND VIEW_TYPE=" + iViewType);
                        foreach (DataRow drNew in oRows)
                        {
                            // The star is added only when IS_MANDATORY is exactly "1" and the
                            // label does not already end in '*'. This keeps repeat calls from
                            // producing labels such as "Grade**".
                            if (drNew["IS_MANDATORY"].ToString().Equals("1"))
                                if (!drNew["FIELD_DESCRIPTION"].ToString().EndsWith("*"))
                                    drNew["FIELD_DESCRIPTION"] = drNew["FIELD_DESCRIPTION"] + "*";
                            // A caption that already starts with the current letter and '.' is
                            // left as it is. Otherwise everything up to and including the first
                            // '.' is dropped and the new letter is put in front. For example,
                            // "A.General" as the second group gives IndexOf 1 and Substring(2,
                            // 9-1-1=7), which is "General", so the caption becomes "B.General".
                            if (!drNew["GROUP_DESCRIPTION"].ToString().StartsWith(sValue + "."))
                            {
                                string sGroupDesc = string.Empty;
                                if (drNew["GROUP_DESCRIPTION"].ToString().Contains("."))
                                {
                                    sGroupDesc = drNew["GROUP_DESCRIPTION"].ToString().
                                    Substring((drNew["GROUP_DESCRIPTION"].ToString().IndexOf(".") + 1), (drNew["GROUP_DESCRIPTION"].ToString().Length - 1
                                    - drNew["GROUP_DESCRIPTION"].ToString().IndexOf(".")));
                                    drNew["GROUP_DESCRIPTION"] = sValue + "." + sGroupDesc;
                                }
                                else
                                    drNew["GROUP_DESCRIPTION"] = (sValue + "." + drNew["GROUP_DESCRIPTION"].ToString());
                            }
                        }  //End foreach
                    }
                }
            }
            catch (Exception errExp)
            {
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "ShowBasedOnGroupCaption", this.Name, "Document"); }
                catch { }
            }
            finally
            {
                oNewTable = null;
                oRowList = null;
                oRows = null;
            }
        }

        /// <summary>
        /// converts int value to string value like "A","B".....ect
        /// </summary>
        /// <param name="iCount">int</param>
        /// <param name="sValue">string</param>
        /// <param name="rsErr">Message</param>
        /// <returns></returns>
        private int ConVertValuetoStrig(int iCount, ref string sValue, ref string rsErr)
        {
            // Maps the position to a capital letter by character code. 1 gives 65 ('A') and 3
            // gives 67 ('C'), so both branches give iCount + 64. The letter goes out through
            // sValue. The method returns RET_SUCCESS, or RET_FAILURE after logging an exception.
            int itempVal = 0;
            try
            {
                if (iCount == 1)
                    itempVal = 65; //Ascii value of text "A"
                else
                    itempVal = iCount + 64;
                sValue = new string((char)itempVal, 1);
                return SalesEdge.AppConstants.RET_SUCCESS;
            }
            catch (Exception errExp)
            {
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "ConVertValuetoStrig", this.Name, "Document"); }
                catch { }
                return SalesEdge.AppConstants.RET_FAILURE;
            }
            finally
            {

            }
        }
        #endregion PropertiesShowBasedOnGroupCaption

        #region ConvertDateTimetoLocalDateTime
        /// <summary>
        /// Reformats non-empty date defaults in view iViewID into oTools.sLocalDateTimeFormat. It
        /// covers the fixed date fields listed below first, then custom fields whose definition
        /// marks them as a date that is not an LOV. Convert.ToDateTime parses with the current
        /// culture, and the output uses en-US culture rules. One value that cannot be parsed
        /// throws, the catch logs it, and any rows after it are left unconverted.
        /// </summary>
        private void ConvertDateTimetoLocalDateTime(int iViewID)
        {
            DataRow[] RowArr = null;
            DataRow[] RowArrCustom = null;
            DataRow[] oDr = null;
            try
            {
                // If oDsCorrespondenceProperties is null, the negated test is already true, so ||
                // stops before Tables[0] is read. The method then returns without touching
                // anything.
                if (!(oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count != 0)
                || oDsCorrespondenceProperties.Tables[0].Rows.Count == 0) return;
                RowArr = oDsCorrespondenceProperties.Tables[0].Select("(FIELD_NAME ='END_OF_LIFE'"
                + " OR FIELD_NAME ='EXT_AGENCY_TRN_RCPT_DATE' OR FIELD_NAME ='EXPECTED_REPLY_RECEIPT_DATE' OR FIELD_NAME ='LETTER_DATE'" 
                + " OR FIELD_NAME ='CORR_ISSUE_DATE' OR FIELD_NAME ='EXPECTED_REPLY_DATE' OR FIELD_NAME ='CORR_RECEIPT_DATE') AND VIEW_ID="
                + iViewID + " AND VIEW_TYPE=" + iViewType);
                if ((RowArr != null && RowArr.Length != 0))
                {
                    foreach (DataRow Dr in RowArr)
                    {
                        // Empty defaults are skipped, so blank dates stay blank instead of failing
                        // to parse.
                        if (Dr["DEFAULT_VALUE"].ToString().Length > 0)
                        {
                            // CORR_ISSUE_DATE gets the same format and culture as the other listed
                            // date fields.
                            if (Dr["FIELD_NAME"].ToString() == "CORR_ISSUE_DATE")
                            {
                                Dr["DEFAULT_VALUE"] = Convert.ToDateTime(Dr["DEFAULT_VALUE"].ToString()).ToString(oTools.sLocalDateTimeFormat, CultureInfo.CreateSpecificCulture("en-US"));
                            }
                            else
                            {
                                Dr["DEFAULT_VALUE"] = Convert.ToDateTime(Dr["DEFAULT_VALUE"].ToString()).ToString(oTools.sLocalDateTimeFormat, CultureInfo.CreateSpecificCulture("en-US"));
                            }
                        }
                    }
                }

                // The custom-field pass needs oDsCustom, because only a field's definition tells
                // whether it holds a date.
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    RowArrCustom = oDsCorrespondenceProperties.Tables[0].Select("IS_CUSTOM=1 AND VIEW_ID="
                    + iViewID + " AND VIEW_TYPE=" + iViewType);
                    if (RowArrCustom != null && RowArrCustom.Length != 0)
                    {
                        foreach (DataRow Dr in RowArrCustom)
                        {
                            if (Dr["DEFAULT_VALUE"].ToString().Length > 0)
                            {
                                // Finds the definition for this custom field. The field counts as
                                // a date only if its DATA_TYPE equals SalesEdge.DataType.DateValue
                                // and its LOV_TYPE is not 1, so date fields picked from a list
                                // keep their stored value.
                                oDr = oDsCustom.Tables[0].Select("FIELD_NAME ='" + Dr["FIELD_NAME"].ToString() + "'AND DATA_TYPE = " + ((int)SalesEdge.DataType.DateValue) + " AND LOV_TYPE <> 1");
                                if (oDr != null && oDr.Length != 0)
                                {
                                    Dr["DEFAULT_VALUE"] = Convert.ToDateTime(Dr["DEFAULT_VALUE"].ToString()).ToString(oTools.sLocalDateTimeFormat, CultureInfo.CreateSpecificCulture("en-US"));
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception errExp)
            {
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "ConvertDateTimetoLocalDateTime", this.Name, "Document"); }
                catch { }
            }
            finally { }
        }
        #endregion ConvertDateTimetoLocalDateTime

        #region Project & Folder Inheritance
        /// <summary>
        /// Copies the personal folder property values into the correspondence properties.
        /// </summary>
        /// <param name="sErr"></param>
        /// <returns></returns>
        private bool ShowInheritPropertyPF(ref string sErr)
        {
            // For each personal-folder row with a non-blank FIELD_NAME and DEFAULT_VALUE, it
            // copies both value columns onto the first property row with that FIELD_NAME, whatever
            // its view. ORDER_ID and GENO_KEY are never copied. It returns true also when either
            // data set is empty, and false with the message in sErr on an exception.
            bool bRetVal = false;
            string sFieldName = string.Empty;
            DataRow[] dr = null;
            try
            {
                if (oDsPrsnlFldr != null && oDsPrsnlFldr.Tables.Count > 0 && oDsPrsnlFldr.Tables[0].Rows.Count > 0)
                {
                    if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                    {
                        for (int iCount = 0; iCount < oDsPrsnlFldr.Tables[0].Rows.Count; iCount++)
                        {
                            sFieldName = string.Empty;
                            // A DBNull name turns into "" through ToString, so rows with no field
                            // name are skipped.
                            if (oDsPrsnlFldr.Tables[0].Rows[iCount]["FIELD_NAME"] != null && oDsPrsnlFldr.Tables[0].Rows[iCount]["FIELD_NAME"].ToString().Trim() != string.Empty)
                            {

                                sFieldName = oDsPrsnlFldr.Tables[0].Rows[iCount]["FIELD_NAME"].ToString().Trim();
                                // These two fields are skipped here even when the folder holds a
                                // value for them.
                                if (sFieldName == "ORDER_ID" || sFieldName == "GENO_KEY")
                                    continue;
                                dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sFieldName) + "'");
                                // Only a non-blank DEFAULT_VALUE causes an overwrite. Once it
                                // does, DEFAULT_VALUE_INTERNAL is copied as well, even if that one
                                // is blank.
                                if (dr != null && dr.Length != 0 && oDsPrsnlFldr.Tables[0].Rows[iCount]["DEFAULT_VALUE"] != null && oDsPrsnlFldr.Tables[0].Rows[iCount]["DEFAULT_VALUE"].ToString().Trim() != string.Empty)
                                {
                                    dr[0]["DEFAULT_VALUE"] = oDsPrsnlFldr.Tables[0].Rows[iCount]["DEFAULT_VALUE"].ToString().Trim();
                                    dr[0]["DEFAULT_VALUE_INTERNAL"] = oDsPrsnlFldr.Tables[0].Rows[iCount]["DEFAULT_VALUE_INTERNAL"].ToString().Trim();
                                }
                            }
                        }
                        // Commits all copied values at once, so the grid data shows them as
                        // unchanged rows rather than edits.
                        oDsCorrespondenceProperties.AcceptChanges();
                    }
                }
                bRetVal = true;
            }
            catch (Exception errExp)
            {
                sErr = errExp.Message.ToString();
                bRetVal = false;
            }
            finally
            {
                sFieldName = string.Empty;
                dr = null;
            }
            return bRetVal;
        }

        /// <summary>
        /// Applies each PROPERTY_NAME/PROPERTY_VALUE pair from oDsPFProperties2Inherit, trimmed, to
        /// the first matching row of view iPropertyViewValue and type iViewType, or to the subject
        /// box. Each name is handled by its own case. Unlike most methods here, an error is shown
        /// in a warning box before it is logged.
        /// </summary>
        private void InheritPFDocProps()
        {
            DataRow[] dr = null;
            string sPropDefaultValue = string.Empty;
            string sPropfieldName = string.Empty;
            string sName = string.Empty;

            try
            {
                if (oDsPFProperties2Inherit != null && oDsPFProperties2Inherit.Tables.Count > 0 && oDsPFProperties2Inherit.Tables[0].Rows.Count > 0)
                {
                    if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                    {
                        for (int iCount = 0; iCount < oDsPFProperties2Inherit.Tables[0].Rows.Count; iCount++)
                        {
                            sName = string.Empty;
                            if (oDsPFProperties2Inherit.Tables[0].Rows[iCount]["PROPERTY_NAME"] != null && oDsPFProperties2Inherit.Tables[0].Rows[iCount]["PROPERTY_NAME"].ToString().Trim().Length > 0)
                            {
                                sPropfieldName = sName = oDsPFProperties2Inherit.Tables[0].Rows[iCount]["PROPERTY_NAME"].ToString().Trim();
                                sPropDefaultValue = oDsPFProperties2Inherit.Tables[0].Rows[iCount]["PROPERTY_VALUE"].ToString().Trim();
                                switch (sName)
                                {
                                    // GEN_STR_DISP_STYLE_CODE, ORDER_NO and WF_TEAM_NAME are
                                    // matched by cases that leave the property rows unchanged.
                                    case "GEN_STR_DISP_STYLE_CODE":
                                        break;
                                    case "DOC_STATUS":
                                        if (oTools.ConvertToInt(sPropDefaultValue) == 1)
                                        {
                                        }
                                        break;
                                    case "CLIENT_DOC_NO":
                                    case "VENDOR_DOC_NO":
                                        // Document numbers have no separate code, so the display
                                        // column and the internal column both get the same
                                        // inherited text.
                                        dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropfieldName) + "' AND VIEW_ID =" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                                        if (dr != null && dr.Length != 0)
                                        {
                                            dr[0]["DEFAULT_VALUE"] = sPropDefaultValue;
                                            dr[0]["DEFAULT_VALUE_INTERNAL"] = sPropDefaultValue;
                                        }
                                        break;
                                    case "MAIL_DIRECTION":
                                        //Mail Direction
                                        dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropfieldName) + "' AND VIEW_ID =" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                                        if (dr != null && dr.Length != 0)
                                        {
                                            // Code 1 is shown as "Outgoing" and any other code as
                                            // "Incoming", while the internal column keeps the raw
                                            // code. For example, "1" shows "Outgoing" and stores
                                            // "1".
                                            dr[0]["DEFAULT_VALUE"] = (oTools.ConvertToInt(sPropDefaultValue) == 1 ? "Outgoing" : "Incoming");
                                            dr[0]["DEFAULT_VALUE_INTERNAL"] = sPropDefaultValue;
                                        }
                                        break;
                                    case "ORDER_NO":
                                        break;
                                    case "WF_TEAM_NAME":
                                        break;
                                    case "DOC_DESCRIPTION":
                                        // The subject box is set only for a non-empty value, so a
                                        // blank inherited description does not wipe out text
                                        // already entered.
                                        if (sPropDefaultValue != string.Empty)
                                            txtSubject.Text = sPropDefaultValue.ToString();
                                        break;
                                    default:
                                        // A CHAR_ property is applied only when its TABLE_PREFIX
                                        // marks it as a custom object characteristic. Only
                                        // DEFAULT_VALUE is set, and DEFAULT_VALUE_INTERNAL is left
                                        // as it was.
                                        if (sName.StartsWith("CHAR_")) // SHOULD BE FROM CHAR PROEPRTIES'
                                        {
                                            if (oDsPFProperties2Inherit.Tables[0].Rows[iCount]["TABLE_PREFIX"].ToString().Equals("CUSTOM_OBJECT_CHAR_DETAILS."))
                                            {
                                                dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropfieldName) + "' AND VIEW_ID =" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                                                if (dr != null && dr.Length != 0)
                                                {
                                                    dr[0]["DEFAULT_VALUE"] = sPropDefaultValue;
                                                }
                                            }
                                        }
                                        break;
                                }
                            }
                        }
                        // Commits all inherited values together after the loop.
                        oDsCorrespondenceProperties.AcceptChanges();
                    }
                }
            }
            catch (Exception errExp)
            {
                MessageBox.Show(errExp.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "InheritPFDocProps", this.Name, "Document"); }
                catch { }
            }
            finally
            {
                dr = null;
            }
        }       
        #endregion Project & Folder Inheritance

        #region Number Generation

        /// <summary>
        /// Runs the numbering steps in a fixed order. When sOrderNo is set, the project mapping may
        /// first blank DOC_NO. That blanking is what lets the next step act, because it only fills
        /// a DOC_NO row whose DEFAULT_VALUE is ''. Without an order number, an existing DOC_NO is
        /// kept.
        /// </summary>
        private void FillDOCPropertiesBasedOnCommonVariable()
        {
            string rsErr = string.Empty;
            int iTemplateId = -1;

            try
            {
                if (sOrderNo.Length > 0) { MappDocNumberbasedonProjectGenealogy(); }
                iTemplateId = FillDocNumberBasedonAutoGenerateTemplate(ref rsErr);
            }
            catch (Exception errExp)
            {
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "FillDOCPropertiesBasedOnCommonVariable", this.Name, "Document"); }
                catch { }
            }
            finally { }
        }

        /// <summary>
        /// Blanks the DOC_NO default so that a new number is generated from the project's template.
        /// This happens only when the order's project has a template and its CAN_CHANGE_NUM_LOGIC
        /// flag allows the change.
        /// </summary>
        private void MappDocNumberbasedonProjectGenealogy()
        {
            int iRetVal = -1;
            bool bCanChangeTemplate = false;
            try
            {
                //Map the Doc No template based on the Project No selected.
                iRetVal = HasDocumentTemplateBasedOnProjectGenealogy(ref bCanChangeTemplate);
                // Both conditions must hold: the lookup returned 1 and the project allows the
                // numbering logic to change.
                if (iRetVal == 1 & bCanChangeTemplate)
                {
                    if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                    {
                        // Every DOC_NO row is cleared, in all views, not only the current one.
                        DataRow[] drList = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_NO'");
                        foreach (DataRow dr in drList)
                            dr["DEFAULT_VALUE"] = string.Empty;
                    }
                }
                
            }
            catch (Exception errExp)
            {
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "MappDocNumberbasedonProjectGenealogy", this.Name, "Document"); }
                catch { }
            }
            finally { }
        }

        /// <summary>
        /// Follows the ORDER_ID row's internal value to ORDER_MASTER.GENO_KEY, then to that
        /// project's template id and change flag in DP_LEVEL_PROJECT. It returns RET_SUCCESS only
        /// when the template id is positive, and -1 in every other case, including exceptions,
        /// which it swallows. bCanChangeTemplate is written only when the project row is found.
        /// </summary>
        private int HasDocumentTemplateBasedOnProjectGenealogy(ref bool bCanChangeTemplate)
        {
            int iRetVal = -1;
            int iResult = SalesEdge.AppConstants.RET_FAILURE;
            string[] sSQLArr = new string[1]; string[] sSQLArr1 = new string[1];
            string sSqlStr = string.Empty;
            DataSet oDsDocHeader = new DataSet();
            DataSet oDsOrder = new DataSet();
            int iOrderID = -1; int iGenoKey = -1; int iDocNoTemplateId = -1; int iCanChangeTemplate = -1;

            try
            {
                // Only a non-empty ORDER_ID internal value in the current view counts. A value
                // that is not numeric makes TryParse give 0, and the method returns -1.
                DataRow[] drOrder = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID' AND DEFAULT_VALUE_INTERNAL <> ''"
                + " AND VIEW_ID =" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                if (drOrder != null && drOrder.Length != 0)
                    int.TryParse(drOrder[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrderID);
                if (iOrderID <= 0) return iRetVal;
                sSQLArr[0] = "*,select GENO_KEY from ORDER_MASTER where ORDER_ID=" + iOrderID;
                iResult = oTools.GetData(oTools.Native, sSQLArr, ref oDsOrder, ref sSqlStr);
                if (iResult > 0)
                {
                    if (oDsOrder != null && oDsOrder.Tables.Count > 0 && oDsOrder.Tables[0].Rows.Count > 0)
                    {
                        // A GENO_KEY that cannot be parsed becomes 0, and the project query still
                        // runs with that key.
                        int.TryParse(oDsOrder.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iGenoKey);
                        sSQLArr1[0] = "*,select PROJECT_NUM_TMPL_ID,CAN_CHANGE_NUM_LOGIC from DP_LEVEL_PROJECT where GENO_KEY=" + iGenoKey;
                        iResult = oTools.GetData(oTools.Native, sSQLArr1, ref oDsDocHeader, ref sSqlStr);
                        if (iResult > 0 && oDsDocHeader != null && oDsDocHeader.Tables.Count > 0 && oDsDocHeader.Tables[0].Rows.Count > 0)
                        {
                            int.TryParse(oDsDocHeader.Tables[0].Rows[0]["PROJECT_NUM_TMPL_ID"].ToString(), out iDocNoTemplateId);
                            int.TryParse(oDsDocHeader.Tables[0].Rows[0]["CAN_CHANGE_NUM_LOGIC"].ToString(), out iCanChangeTemplate);
                            // Only a stored value of exactly 1 allows the template to change; any
                            // other value, including an empty one, does not.
                            if (iCanChangeTemplate == 1)
                                bCanChangeTemplate = true;
                            else
                                bCanChangeTemplate = false;

                            if (iDocNoTemplateId > 0)
                                iRetVal = SalesEdge.AppConstants.RET_SUCCESS;
                        }
                    }
                }
                return iRetVal;
            }
            catch
            {
                return iRetVal;
            }
        }
       
        /// <summary>
        /// Generates a number for the empty DOC_NO row of the current view. It tries the order's
        /// project template first, then iDefaultNumTemplateID. It returns RET_SUCCESS even when
        /// there is no empty DOC_NO row or no number could be made. It returns RET_FAILURE after
        /// logging an exception, for example a non-numeric ORDER_ID reaching Convert.ToInt32.
        /// </summary>
        private int FillDocNumberBasedonAutoGenerateTemplate(ref string rsErr)
        {
            string sGenNumberExt = string.Empty;
            string sGeneratedNumber = string.Empty;
            string sDocNo = string.Empty;
            string sDocDescription = string.Empty;
            string sDocDate = string.Empty;
            string sGenErr = string.Empty;
            int iTemplateID = -1;
            string[] sSQLArr = null;
            DataSet oDsDocHeader = null;
            int iRetVal = -1;
            NumberGenerator.NumberGen oNG = null;
            DataSet oDsParams = null;
            DataSet oDsOverRiddenProp = null;
            DataSet oDSCheckOverRiddenValReturned = null;
            int iItems = -1;
            DataSet oDsTemp = null;
            try
            {
                oDsTemp = new DataSet();

                // Nothing is generated when DOC_NO already has a value, so a number entered by
                // hand or inherited is kept.
                DataRow[] docNorows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_NO'" + "AND DEFAULT_VALUE =" +
                "'' AND VIEW_ID =" + iPropertyViewValue + "  AND VIEW_TYPE=" + iViewType);
                if (docNorows != null && docNorows.Length != 0)
                {
                    oNG = new NumberGenerator.NumberGen(ref oTools);
                    sSQLArr = new string[1];
                    oDsParams = new DataSet();
                    // The current view's ORDER_ID row is merged into oDsParams. The project lookup
                    // below runs only when that row exists and its internal value is not empty.
                    oDsParams.Merge(oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID' AND DEFAULT_VALUE_INTERNAL <> ''"
                    + " AND VIEW_ID =" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType));

                    if (oDsParams != null && oDsParams.Tables.Count > 0 && oDsParams.Tables[0].Rows.Count > 0)
                    {
                        // Uses one query that joins the project to the order through GENO_KEY.
                        // This reaches the same template that
                        // HasDocumentTemplateBasedOnProjectGenealogy finds with two queries.
                        sSQLArr[0] = "*,SELECT PROJECT_NUM_TMPL_ID,CAN_CHANGE_NUM_LOGIC,OM.ORDER_ID FROM DP_LEVEL_PROJECT DLP "
                    + " INNER JOIN ORDER_MASTER OM ON DLP.GENO_KEY = OM.GENO_KEY WHERE ORDER_ID ="
                    + Convert.ToInt32(oDsParams.Tables[0].Rows[0]["DEFAULT_VALUE_INTERNAL"].ToString()); 

                        iRetVal = oTools.GetData(oTools.Native, sSQLArr, ref oDsDocHeader, ref sGenErr);
                        if (oDsDocHeader != null && oDsDocHeader.Tables.Count > 0 && oDsDocHeader.Tables[0].Rows.Count > 0)
                        {
                            int.TryParse(oDsDocHeader.Tables[0].Rows[0]["PROJECT_NUM_TMPL_ID"].ToString(), out iTemplateID);
                            // Generate runs only for a positive template id. An exception inside
                            // it is swallowed, which leaves sDocNo empty so the fallback below
                            // still runs.
                            if (iTemplateID > 0)
                            {
                                try
                                {
                                    oDsOverRiddenProp = new DataSet();
                                    oDSCheckOverRiddenValReturned = new DataSet();
                                    iItems = -1;
                                    iRetVal = oNG.Generate(iTemplateID, "TEMPLATE", System.Type.Missing, ref sDocNo, ref sGenErr,
                                    oDsOverRiddenProp, true, ref oDSCheckOverRiddenValReturned, ref iItems);
                                }
                                catch { }
                            }
                        }
                    }
                  
                    // The common default template is tried only when the project template gave no
                    // number, and only if its id is positive.
                    if (sDocNo.Length == 0)
                    {
                        //Get the doc no template id from the common variables
                         if(iDefaultNumTemplateID > 0)
                         {
                         try
                         {
                             oDsOverRiddenProp = new DataSet();
                             oDSCheckOverRiddenValReturned = new DataSet();
                             iItems = -1;
                             iRetVal = oNG.Generate(iDefaultNumTemplateID, "TEMPLATE", System.Type.Missing, ref sGeneratedNumber, ref sGenErr,
                                 oDsOverRiddenProp, true, ref oDSCheckOverRiddenValReturned, ref iItems);
                         }
                         catch 
                         { 
                         }
                         }
                    }
                    // Precedence: the project-template number first, then the default-template
                    // number. If neither exists, DOC_NO stays empty. Surrounding spaces are
                    // trimmed before the value is stored in the first matching row.
                    if (sDocNo.Length > 0)
                        docNorows[0]["DEFAULT_VALUE"] = sDocNo.Trim();
                    else if (sGeneratedNumber.Length > 0)
                        docNorows[0]["DEFAULT_VALUE"] = sGeneratedNumber.Trim();
                    else if (this.sDocumentNum.Length > 0)
                    { }
                }
                return SalesEdge.AppConstants.RET_SUCCESS;

            }
            catch (Exception errExp)
            {
                try { oTools.ErrorLog(errExp.ToString(), errExp.Message, "FillDocNumberBasedonAutoGenerateTemplate", this.Name, "Document"); }
                catch { }
                return SalesEdge.AppConstants.RET_FAILURE;
            }
            finally
            {
                oNG = null;
                oDsDocHeader = null;
                oDsTemp = null;
                oDsParams = null;
            }
        }

        #endregion Number Generation
               
        #region Reply

        /// <summary>
        /// Finds the correspondence id of the parent document by joining DOC_CORRESPONDENCE to
        /// DOC_INFO on IDOC_ID and matching DOC_NO. The N prefix makes the literal a Unicode
        /// string. If several rows match, the first one's CORR_ID is used.
        /// </summary>
        private int AddasReply(string sParentDocNo, ref int iParentCorMailId, ref string rsErr)
        {
            int iRetVal = SalesEdge.AppConstants.RET_FAILURE;
            StringBuilder sbQuery = null;
            string[] sSqlArr = new string[1];
            int iResult = -1;
            DataSet oDsCor = null;
            try
            {
                sbQuery = new StringBuilder();

                sbQuery.Append(" *, SELECT  DOC_INFO.IDOC_ID,DOC_CORRESPONDENCE.CORR_ID ");
                sbQuery.Append(" FROM DOC_CORRESPONDENCE ");
                sbQuery.Append(" INNER JOIN DOC_INFO ON DOC_INFO.IDOC_ID = DOC_CORRESPONDENCE.IDOC_ID ");
                sbQuery.Append(" WHERE DOC_INFO.DOC_NO  =N'" + oTools.CompileSQL(sParentDocNo) + "'");

                sSqlArr[0] = sbQuery.ToString();
                iResult = oTools.GetData(oTools.Native, sSqlArr, ref oDsCor, ref rsErr);

                // The bracketed test fails when the query did not return RET_SUCCESS or returned
                // no table. If oDsCor is null, the negation is true and || stops before Tables[0]
                // is read. On any of these outcomes, or when there are no rows, rsErr gets message
                // M_7157 and RET_FAILURE is returned.
                if (!(iResult == SalesEdge.AppConstants.RET_SUCCESS && oDsCor != null && oDsCor.Tables.Count != 0) || oDsCor.Tables[0].Rows.Count == 0)
                {
                    rsErr = WMsg.MsgManager.GetMessage("M_7157");
                    return iRetVal;
                }

                // A CORR_ID that cannot be parsed makes TryParse set iParentCorMailId to 0, yet
                // the method still reports success.
                int.TryParse(oDsCor.Tables[0].Rows[0]["CORR_ID"].ToString(), out iParentCorMailId);

                iRetVal = SalesEdge.AppConstants.RET_SUCCESS;
            }
            catch (Exception errExp)
            {
                // An exception puts its message in rsErr and leaves iRetVal at RET_FAILURE.
                rsErr = errExp.Message.ToString();
            }
            finally
            {
                sbQuery = null;
                oDsCor = null;
            }
            return iRetVal;
        }

        #endregion

        /// <summary>
        /// The tooltip is set again on every hover from the box's current text, so it always shows
        /// the latest edit, in full even when the text is wider than the box.
        /// </summary>
        private void txtTo_MouseHover(object sender, EventArgs e)
        {
            try
            {
                toolTip1.SetToolTip(txtTo, txtTo.Text);
            }
            catch { }
        }

        /// <summary>
        /// Does the same for txtcC, refreshing its tooltip from the current text on each hover.
        /// </summary>
        private void txtcC_MouseHover(object sender, EventArgs e)
        {
            try
            {
                toolTip1.SetToolTip(txtcC, txtcC.Text);
            }
            catch { }
        }

        private void grdDocProperties_Click(object sender, EventArgs e)
        {

        }
    }
}
