/*
 * Sets up the single DEFAULT_VALUE column of the correspondence property grid so that each focused
 * property row gets a suitable editor. Focusing a row stores it in oSelectedDataRows and calls
 * SelectEditor. SelectEditor resets the shared repository editors, then picks one by FIELD_NAME
 * from fixed lists; fields the chain does not match go to CustomPropertyColumnCreation, which
 * reads their metadata from oDsCustom and builds a numeric, text, date or list editor. List fields
 * are filled by LoadLov from the oDsCustomLov cache, and CUSTOM_LOV_MSTR is queried only on a
 * cache miss, while ShowLovValues opens a search dialog and writes the picks back as comma-joined
 * values and IDs. These methods share form fields such as sPropertyFieldName, oSelectedDataRows
 * and oDsCustomLov, and most of them log exceptions through oTools.ErrorLog instead of raising
 * them.
 */
namespace Correspondence
{
    using System;
    using System.Data;
    using System.Linq;
    using System.Windows.Forms;
    using Shared;
    using Utilities;
    using CustomProperties;
    using Document;
    using DevExpress.XtraGrid;
    using DevExpress.XtraGrid.Columns;

    /// <summary>
    ///  This is for New Correspondence Properties
    /// </summary>
    public partial class frmNewCorrespondence : Form
    {
        /// <summary>
        /// FocusedRowChanged is for each Row selection 
        /// based on Selection editor is loaded.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">Event args e.</param>
        private void grdviewDoc_FocusedRowChanged(object sender, DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs e)
        {
            string sErr = string.Empty;
            try
            {
                int[] iSelectedRows = new int[100];
                // Only the first selected row is used below; with multi-select the other handles
                // are ignored.
                iSelectedRows = (this.grdDocProperties.FocusedView as DevExpress.XtraGrid.Views.Base.ColumnView).GetSelectedRows();
                if (iSelectedRows.Length != 0)
                {
                    // The array is sized to the selection but only element 0 is filled, and later
                    // code reads element 0 alone, so the other slots stay null.
                    oSelectedDataRows = new DataRow[iSelectedRows.Length];
                    oSelectedDataRows[0] = (this.grdDocProperties.FocusedView as DevExpress.XtraGrid.Views.Base.ColumnView).GetDataRow(iSelectedRows[0]);
					// iDocDescriptionMap records for the rest of the form whether the focused row
					// is the DOC_DESCRIPTION property (1) or not (0).
					if (oSelectedDataRows[0]["FIELD_NAME"].ToString() == "DOC_DESCRIPTION")
                        iDocDescriptionMap = 1;
                    else
                        iDocDescriptionMap = 0;
                    // The 1/-1 result is not inspected here; SelectEditor logs its own failures.
                    SelectEditor(oSelectedDataRows, ref sErr);
                }
            }
            catch (Exception Ex)
            {
                // Logging is wrapped again so a failure inside ErrorLog cannot escape the event
                // handler.
                try
                {
                    oTools.ErrorLog(Ex.ToString(), Ex.Message, "grdviewDoc_FocusedRowChanged", this.Name, "Correspondence");
                }
                catch
                {
                }
            }
            finally
            {
            }
        }

        /// <summary>
        /// SelectEditor is for loading editor based on fieldtype.
        /// </summary>
        /// <param name="oSelectedRow">Selected Row.</param>
        /// <param name="sErr">Error Message.</param>
        /// <returns>returns 1 for Success and -1 for Failure.</returns>
        private int SelectEditor(DataRow[] oSelectedRow, ref string sErr)
        {
            string sTempErr = string.Empty;
            Document.DocumentTools oDocTools = null;
            try
            {
                // Every call first restores the shared repository editors to a baseline, because
                // branches below change them (for example AGEING_DAYS_PRIORITY shows rpiCombo's
                // second button) and those settings would otherwise carry over to the next focused
                // row.
                grdviewDoc.OptionsBehavior.Editable = true;
                sTypedDocumentNo = string.Empty;
                rpiCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor;
                rpiComboAuto.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard;
                rpiComboAuto.ShowDropDown = DevExpress.XtraEditors.Controls.ShowDropDown.Never;
                 
                rpiCombo.MaxLength = 0;
                rpiCombo.Buttons[1].Visible = false;
                rpiButton.Buttons[0].Visible = true;
                rpiButton.Buttons[1].Visible = true;
                // The reset above still runs when there is nothing to configure; an empty
                // selection or missing property data counts as success (1).
                if (oSelectedRow == null || oSelectedRow.Length == 0)
                    return 1;
                if (oDsCorrespondenceProperties == null || oDsCorrespondenceProperties.Tables.Count == 0)
                    return 1;

                // These form fields are set for each focused row, and CustomPropertyColumnCreation
                // and ShowLovValues read sPropertyFieldName. TryParse leaves 0 when IS_CUSTOM or
                // IS_LOV is empty or not numeric, so such rows are treated as non-custom.
                sPropertyFieldName = oSelectedRow[0]["FIELD_NAME"].ToString();
                int.TryParse(oSelectedRow[0]["IS_CUSTOM"].ToString(), out iIsCustom);
                int.TryParse(oSelectedRow[0]["IS_LOV"].ToString(), out iLov);

                #region "GENO"
                if (sPropertyFieldName == "GENO_KEY")
                {
                    // GENO_KEY uses the button editor; because the non-DOC_NO branch below runs
                    // afterwards, rpiButton ends up read-only while the column itself stays
                    // editable.
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiButton;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                }
                #endregion
                #region "ORDER_ID"
                // ORDER_ID gets its editor in the button-editor list further down; this block
                // changes nothing.
                if (sPropertyFieldName == "ORDER_ID")
                {
                }
                #endregion
                #region "TEXT BOX"
                // DOC_NO is tested in its own if, apart from the chain that follows, so it then
                // runs through that chain too and, matching none of it, reaches the custom
                // fallback, which acts only when IS_CUSTOM is 1.
                if (sPropertyFieldName == "DOC_NO")
                {
                    rpiButton.MaxLength = 100;
                    rpiButton.ReadOnly = false;
                    // bCanchangeNumbering decides whether the document number can be edited; in
                    // both cases the column shows rpiButton with a 100-character limit.
                    if (this.bCanchangeNumbering)
                    {

                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiButton;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;

                    }
                    else
                    {
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiButton;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = true;
                    }
                }
                else
                {
                    // Every other field leaves rpiButton read-only; only CORRESPONDENCE_REF_NO and
                    // REPLAY_EXPECTED_FROM reopen it below.
                    rpiButton.Buttons[1].Visible = true;
                    rpiButton.ReadOnly = true;
                }
                // From here on a single if/else-if chain runs: the else before the DATE TIME
                // region binds to the following if across the region directives, so at most one of
                // these branches applies to a field.
                if (sPropertyFieldName == "ORDER_ID"
                    || sPropertyFieldName == "REPLY_RECEIVED_BY" || sPropertyFieldName == "REPLAY_EXPECTED_FROM" || sPropertyFieldName == "TO_BE_REPLIED_BY" || sPropertyFieldName == "CORRESPONDENCE_REF_NO" || sPropertyFieldName == "MAIN_DOCUMENT")
                {
                    // Typing limits for the two editable button fields: 100 for the reference
                    // number and 32 for REPLAY_EXPECTED_FROM; the other listed fields keep
                    // rpiButton read-only.
                    if (sPropertyFieldName == "CORRESPONDENCE_REF_NO")
                    {
                        rpiButton.MaxLength = 100;
                        rpiButton.ReadOnly = false;
                    }
                    else if (sPropertyFieldName == "REPLAY_EXPECTED_FROM")
                    {
                        rpiButton.MaxLength = 32;
                        rpiButton.ReadOnly = false;
                    }
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiButton;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;

                }
                else
                #endregion TEXT BOX
                #region "DATE TIME"
                if (sPropertyFieldName == "END_OF_LIFE" || sPropertyFieldName == "EXPECTED_REPLY_RECEIPT_DATE"
                      || sPropertyFieldName == "LETTER_DATE" || sPropertyFieldName == "EXPECTED_REPLY_DATE" || sPropertyFieldName == "REPLAY_RECEIPT_DATE" || sPropertyFieldName == "EXT_AGENCY_TRN_RCPT_DATE" || sPropertyFieldName == "CORR_RECEIPT_DATE")
                {
                    // Date fields get the date editor and show their values in
                    // oTools.sLocalDateTimeFormat.
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiDate;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].DisplayFormat.FormatString = oTools.sLocalDateTimeFormat;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                }
                else if (sPropertyFieldName == "CORR_ISSUE_DATE")
                {
                    // CORR_ISSUE_DATE is shown in the local date format but cannot be edited; its
                    // ColumnEdit is not reassigned, so the column keeps the editor set for the
                    // previously focused row.
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].DisplayFormat.FormatString = oTools.sLocalDateTimeFormat;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = true;
                }
                #endregion
                #region "INT_REV_NO"
                else if (sPropertyFieldName == "INT_REV_NO" || sPropertyFieldName == "REV_NO_VALUE")
                {
                }
                #endregion
                #region "REPLY_REQUIRED"
                else if (sPropertyFieldName == "REPLY_REQUIRED")
                {
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiCmbYesNo;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                }
                #endregion
                #region "TRACK_MAIL"
                else if (sPropertyFieldName == "TRACK_MAIL")
                {
                    // When iOperation is 2 nothing changes, so the column keeps the editor and
                    // edit flags the previous row left.
                    if (this.iOperation != 2)
                    {
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiCheckTrack;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                    }
                }
                #endregion
                #region "CONFIDENTIAL_MAIL"
                else if (sPropertyFieldName == "CONFIDENTIAL_MAIL")
                {
                    // Same iOperation rule as TRACK_MAIL: for operation 2 the column settings from
                    // the previous row remain.
                    if (this.iOperation != 2)
                    {
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiCheckConfidential;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                    }
                }
                #endregion
                #region "AGEING_DAYS_PRIORITY"
                else if (sPropertyFieldName.Equals("AGEING_DAYS_PRIORITY"))
                {
                    // rpiCombo's item list is rebuilt from the three eAgeingDaysPriority names on
                    // every call, and its second button, hidden by the reset above, is shown only
                    // for this field.
                    rpiCombo.Buttons[1].Visible = true;
                    rpiCombo.Items.Clear();
                    rpiCombo.Items.Add(Enumerators.eAgeingDaysPriority.Normal.ToString());
                    rpiCombo.Items.Add(Enumerators.eAgeingDaysPriority.Medium.ToString());
                    rpiCombo.Items.Add(Enumerators.eAgeingDaysPriority.High.ToString());
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiCombo;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                }
                #endregion
                #region "IM_CORR_CLIENT_DOC_NO"
                else if (sPropertyFieldName == "CLIENT_DOC_NO" || sPropertyFieldName == "VENDOR_DOC_NO" || sPropertyFieldName == "DOC_DESCRIPTION" || sPropertyFieldName == "EXT_AGENCY_TRN_NO")
                {
                    // The plain text editor is shared, so its MaxLength is set for each field: 100
                    // for client and vendor document numbers, 255 for the description, 250 for the
                    // external agency transaction number.
                    if (sPropertyFieldName == "CLIENT_DOC_NO" || sPropertyFieldName == "VENDOR_DOC_NO")
                    {
                        rpiText.MaxLength = 100;
                    }
                    else if (sPropertyFieldName == "DOC_DESCRIPTION")
                    {
                        rpiText.MaxLength = 255;
                    }
                    else if (sPropertyFieldName == "EXT_AGENCY_TRN_NO")
                    {
                        rpiText.MaxLength = 250;
                    }
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiText;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                }
                #endregion
                else
                {
                    // Fields matched by no branch, including DOC_NO and GENO_KEY, get a custom
                    // editor only when IS_CUSTOM parsed as 1; otherwise the column keeps its
                    // previous editor.
                    if (iIsCustom == 1)
                    {
                        this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                        if (sPropertyFieldName.Length > 0)
                        {
                            CustomPropertyColumnCreation();
                        }
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "SelectEditor", this.Name, "Correspondence");
                }
                catch
                { }
            }
            finally
            {
            }
            // Reached only after an exception was caught and logged.
            return -1;
        }

        /// <summary>
        /// CustomPropertyColumnCreation method for initializing custom properties.
        /// </summary>
        private void CustomPropertyColumnCreation()
        {
            int iCanAdd = 0;
            int iVisible = 0;
            int iObsolete = 0;
            DataRow[] foundRows = null;
            int iDataType = -1;
            int iFieldLength = -1;
            int iDecimalPoints = -1;
            int iClassId = -1;
            int iCharId = -1;
            string sErrorLog = string.Empty;
            try
            {
                rpiComboAuto.DropDownItemHeight = 0;
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    // The property name passes through oTools.CompileSQL before it is placed in
                    // the DataTable.Select filter; only the first matching metadata row is used.
                    foundRows = oDsCustom.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropertyFieldName) + "'");
                    if (foundRows != null && foundRows.Length != 0)
                    {
                        // CAN_ADD and IS_OBSOLETE decide editability below: the column is editable
                        // only when CAN_ADD is 1 and IS_OBSOLETE is not 1, so a missing or
                        // non-numeric CAN_ADD (parsed as 0) makes it read-only.
                        int.TryParse(foundRows[0]["CAN_ADD"].ToString(), out iCanAdd);
                        int.TryParse(foundRows[0]["CAN_VIEW"].ToString(), out iVisible);
                        int.TryParse(foundRows[0]["IS_OBSOLETE"].ToString(), out iObsolete);
                        // An empty LOV_TYPE skips all editor setup and leaves the column as
                        // SelectEditor left it; a non-numeric LOV_TYPE makes Convert.ToInt32
                        // throw, which is caught and logged.
                        if (foundRows[0]["LOV_TYPE"].ToString().Length > 0)
                        {
                            // A positive LOV_TYPE selects the list editor, whose values are found
                            // by CLASS_ID and CHAR_ID and loaded into rpiComboAuto by LoadLov.
                            if (Convert.ToInt32(foundRows[0]["LOV_TYPE"].ToString()) > 0)
                            {
                                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                                {
                                    // This repeats the lookup above with the same filter, so
                                    // foundRows ends up holding the same rows.
                                    foundRows = oDsCustom.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropertyFieldName) + "'");
                                    if (foundRows != null && foundRows.Length != 0)
                                    {
                                        int.TryParse(foundRows[0]["CLASS_ID"].ToString(), out iClassId);
                                        int.TryParse(foundRows[0]["CHAR_ID"].ToString(), out iCharId);
                                    }
                                }
                                // If CLASS_ID or CHAR_ID fail to parse, TryParse overwrites the
                                // initial -1 with 0 and LoadLov looks up that pair.
                                LoadLov(iClassId, iCharId, false, ref sErrorLog);
                                rpiButton.Buttons[1].Visible = false;
                                rpiButton.ReadOnly = true;
                                this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                                this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiComboAuto;
                                if (iCanAdd == 1 && iObsolete != 1)
                                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                                else
                                    this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                            }
                            else
                            {
                                // Without a DATA_TYPE no editor is assigned. FIELD_SIZE and
                                // DECIMAL_SIZE stay -1 when empty, and a non-numeric value parses
                                // to 0.
                                if (foundRows[0]["DATA_TYPE"].ToString().Length > 0)
                                {
                                    int.TryParse(foundRows[0]["DATA_TYPE"].ToString(), out iDataType);
                                    if (foundRows[0]["FIELD_SIZE"].ToString().Length > 0)
                                    {
                                        int.TryParse(foundRows[0]["FIELD_SIZE"].ToString(), out iFieldLength);
                                    }
                                    if (foundRows[0]["DECIMAL_SIZE"].ToString().Length > 0)
                                    {
                                        int.TryParse(foundRows[0]["DECIMAL_SIZE"].ToString(), out iDecimalPoints);
                                    }
                                    // Data type 0 gets a numeric editor whose maximum is 10^size-1
                                    // and whose minimum is one digit shorter: FIELD_SIZE 5 gives
                                    // 99999 and -9999. A FIELD_SIZE above 28 makes
                                    // Convert.ToDecimal overflow, which ends in the catch below.
                                    if (iDataType == 0)
                                    {
                                        rpiNumeric.MaxValue = Convert.ToDecimal(Math.Pow(10, Convert.ToDouble(iFieldLength)) - 1);
                                        rpiNumeric.MinValue = 0 - Convert.ToDecimal(Math.Pow(10, Convert.ToDouble(iFieldLength - 1)) - 1);
                                        // IsFloatValue is off only for exactly 0 decimal places;
                                        // an empty DECIMAL_SIZE (-1) turns it on.
                                        if (iDecimalPoints == 0)
                                            rpiNumeric.IsFloatValue = false;
                                        else
                                            rpiNumeric.IsFloatValue = true;
                                        rpiNumeric.Mask.EditMask = "";
                                        string sTemp = string.Empty;
                                        // The edit mask gets one # for each of FIELD_SIZE minus
                                        // DECIMAL_SIZE: size 5 with 2 decimals gives ###. When
                                        // that count is 0 or less the mask stays empty.
                                        for (int i1 = 0; i1 < (iFieldLength - iDecimalPoints); i1++)
                                        {
                                            sTemp = sTemp + "#";
                                        }
                                        if (sTemp.Length > 0)
                                        {
                                            rpiNumeric.Mask.EditMask = sTemp;
                                        }
                                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiNumeric;
                                        if (iCanAdd == 1 && iObsolete != 1)
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                                        else
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                                    }
                                    else if (iDataType == 1)
                                    {
                                        // Data type 1 gets the text editor, limited to FIELD_SIZE
                                        // characters.
                                        rpiText.MaxLength = iFieldLength;
                                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiText;
                                        if (iCanAdd == 1 && iObsolete != 1)
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                                        else
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                                    }
                                    else if (iDataType == 2)
                                    {
                                        // Data type 2 gets a decimal editor; these power-of-ten
                                        // limits are replaced at the end of this branch by the
                                        // nines value built alongside the mask.
                                        rpiNumeric.MaxValue = Convert.ToDecimal(Math.Pow(10, Convert.ToDouble(iFieldLength)) - 1);
                                        rpiNumeric.MinValue = 0 - Convert.ToDecimal(Math.Pow(10, Convert.ToDouble(iFieldLength - 1)) - 1);
                                        if (iFieldLength == 0)
                                            rpiNumeric.IsFloatValue = false;
                                        else
                                            rpiNumeric.IsFloatValue = true;
                                        rpiNumeric.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric;
                                        string sTemp = string.Empty;
                                        string sTemp1 = string.Empty;
                                        // The mask and the limit are built together: # and 9 for
                                        // each integer digit, then a point and one of each for
                                        // every decimal place. FIELD_SIZE 6 with DECIMAL_SIZE 2
                                        // gives mask ####.## and limits 9999.99 and -9999.99.
                                        for (int i1 = 0; i1 < (iFieldLength - iDecimalPoints); i1++)
                                        {
                                            sTemp += "#";
                                            sTemp1 += "9";
                                        }
                                        if (iDecimalPoints > 0)
                                        {
                                            sTemp += ".";
                                            sTemp1 += ".";
                                            for (int i1 = 0; i1 < iDecimalPoints; i1++)
                                            {
                                                sTemp += "#";
                                                sTemp1 += "9";
                                            }
                                        }
                                        rpiNumeric.Mask.EditMask = sTemp;
                                        // When both loops add nothing, for example when FIELD_SIZE
                                        // and DECIMAL_SIZE are both 0, sTemp1 is empty and the
                                        // branch ends in an exception, so no editor is assigned
                                        // and the error is logged.
                                        rpiNumeric.MaxValue = Convert.ToDecimal(sTemp1);
                                        rpiNumeric.MinValue = 0 - Convert.ToDecimal(sTemp1);
                                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiNumeric;
                                        if (iCanAdd == 1 && iObsolete != 1)
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                                        else
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                                    }
                                    else if (iDataType == 3)
                                    {
                                        
                                        // Data type 3 gets the date editor, whose display and
                                        // input mask both use oTools.sLocalDateTimeFormat; other
                                        // DATA_TYPE values leave the column unchanged.
                                        rpiDate.DisplayFormat.FormatString = oTools.sLocalDateTimeFormat;
                                        rpiDate.Mask.EditMask = oTools.sLocalDateTimeFormat;
                                        rpiDate.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.DateTime;
                                        this.grdviewDoc.Columns["DEFAULT_VALUE"].ColumnEdit = rpiDate;
                                        if (iCanAdd == 1 && iObsolete != 1)
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = true;
                                        else
                                            this.grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.AllowEdit = false;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception Ex)
            {
                try
                {
                    // A failing ErrorLog call is swallowed so the error does not reach
                    // SelectEditor.
                    oTools.ErrorLog(Ex.ToString(), Ex.Message, "CustomPropertyColumnCreation", this.Name, "Correspondence");
                }
                catch
                {
                }
            }
            finally
            {
            }
        }

        /// <summary>
        /// LoadLov method for loading LOV values.
        /// </summary>
        /// <param name="iClassId">ClassId.</param>
        /// <param name="iCharId">CharId.</param>
        /// <param name="bRefresh">Refresh binding.</param>
        /// <param name="sErr">Error Message.</param>
        /// <returns>returns 1 for Success and -1 for Failure.</returns>
        private int LoadLov(int iClassId, int iCharId, bool bRefresh, ref string sErr)
        {
            int iErr = -1;
            string sSelect = string.Empty;
            string[] Sql = new string[1];
            DataRow[] drLov = null;
            DataSet dsLov = new DataSet();
            System.Collections.Generic.List<object> lstLov = new System.Collections.Generic.List<object>();
            try
            {
                // oDsCustomLov caches LOV rows across calls. The cache is searched only when its
                // first table has rows; otherwise it is replaced with an empty DataSet so that the
                // Merge below has a target.
                if (oDsCustomLov != null && oDsCustomLov.Tables.Count > 0 && oDsCustomLov.Tables[0].Rows.Count > 0)
                {
                    drLov = oDsCustomLov.Tables[0].Select(string.Format("CLASS_ID = {0} and CHAR_ID = {1}", iClassId, iCharId));
                    if (drLov != null && drLov.Length != 0)
                    {
                        // Distinct keeps one entry per LOV_VALUE, so the values A, B, A give A and
                        // B.
                        System.Collections.Generic.List<object> lstvalues = drLov.AsEnumerable().Select(myRow => myRow["LOV_VALUE"]).Distinct().ToList();
                        lstLov.AddRange(lstvalues);
                    }
                }
                else
                    oDsCustomLov = new DataSet();

                // A cache miss, including an empty cache, falls back to querying CUSTOM_LOV_MSTR
                // for the class and character, ordered by LOV_VALUE.
                if (drLov == null || drLov.Length.Equals(0))
                {
                    Sql[0] = string.Format(@"*,SELECT LOV_ID,CLASS_ID,CHAR_ID, LOV_VALUE, LOV_DESCRIPTION,0 AS SELECTED,0 AS LOGIC 
                                FROM CUSTOM_LOV_MSTR  WHERE CLASS_ID =  {0} And CHAR_ID = {1} order by LOV_VALUE ", iClassId, iCharId);
                    iErr = oTools.GetData(oTools.Native, Sql, ref dsLov, ref sErr);

                    if (dsLov != null && dsLov.Tables.Count > 0)
                    {
                        // Merging the fetched rows into the cache lets a later call for the same
                        // class and character find them without another query.
                        oDsCustomLov.Merge(dsLov);
                        System.Collections.Generic.List<object> lstLovValues = dsLov.Tables[0].AsEnumerable().Select(myRow => myRow["LOV_VALUE"]).Distinct().ToList();
                        lstLov.AddRange(lstLovValues);
                    }
                }
                // The combo items are replaced, not appended; with no values the list is cleared
                // so values from the previously focused field do not remain.
                if (lstLov.Count > 0)
                {
                    this.rpiComboAuto.Items.Clear();
                    this.rpiComboAuto.Items.AddRange(lstLov);
                }
                else
                {
                    if(this.rpiComboAuto.Items.Count >0)
                        this.rpiComboAuto.Items.Clear();
                }
                // Returns 1 even when no values were found and -1 only after an exception, which
                // is swallowed without logging; this catch does not set sErr.
                return 1;
            }
            catch (Exception)
            {
            }
            return -1;
        }

        /// <summary>
        /// ShowLovValues is for Loading Lov Values in seperate Search Form.
        /// </summary>
        private void ShowLovValues()
        {
            int iClassId = -1;
            int iCharId = -1;
            string sLOVValues = string.Empty;
            string sCharValue = string.Empty;
            DataRow[] foundRows = null;
            DataTable dtLOv = new DataTable();
            Custom oCustom = null;
            string sError = string.Empty;
            DataRow[] drRows = null;
            bool bWrenchDriveEnabled = false;
            try
            {
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    // Both lookups use the current sPropertyFieldName: the oDsCustom metadata
                    // supplies CLASS_ID and CHAR_ID, and the property row supplies the current
                    // DEFAULT_VALUE. If either lookup finds nothing, the method does nothing.
                    foundRows = oDsCustom.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropertyFieldName) + "'");
                    drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(sPropertyFieldName) + "'");

                    if (foundRows != null && foundRows.Length != 0 && drRows != null && drRows.Length != 0)
                    {
                        int.TryParse(foundRows[0]["CLASS_ID"].ToString(), out iClassId);
                        int.TryParse(foundRows[0]["CHAR_ID"].ToString(), out iCharId);
                        sCharValue = foundRows[0]["CHAR_VALUE"].ToString();
                        // DEFAULT_VALUE holds the chosen values as a comma-separated list.
                        sLOVValues = drRows[0]["DEFAULT_VALUE"].ToString();
                        if (oDsCustomLov != null && oDsCustomLov.Tables.Count > 0)
                        {
                            oDsCustomLov.Tables[0].DefaultView.RowFilter = "CHAR_ID=" + iCharId;
                            // Commas become quote-comma-quote so the list fits an IN clause: A,B
                            // becomes A','B and the filter reads LOV_VALUE in ('A','B'). The
                            // resulting table holds the cached rows for the values already chosen,
                            // and it is passed to the dialog.
                            sLOVValues = sLOVValues.Replace(",", "','");
                            oDsCustomLov.Tables[0].DefaultView.RowFilter = string.Format("CHAR_ID={0} AND LOV_VALUE in ('{1}')", iCharId, oTools.CompileSQL(sLOVValues));
                            dtLOv = oDsCustomLov.Tables[0].DefaultView.ToTable();
                        }


                        // The dialog receives the class, the character and the rows already
                        // chosen; bWrenchDriveEnabled is always false here.
                        CustomProperties.frmSearchLOV FSD = new CustomProperties.frmSearchLOV(ref oTools, iClassId, iCharId, 0, 0, 0, dtLOv, false);
                        FSD.WrenchDriveEnabled = bWrenchDriveEnabled;
                        FSD.StartPosition = FormStartPosition.CenterScreen;
                        DataSet dsLov;
                        try
                        {
                            // The order's internal ID is read from the ORDER_ID property row; if
                            // reading it fails, the error is ignored and iOrderID is not set.
                            DataRow[] drOrderId = this.oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                            int OrderId = 0;
                            if (drOrderId != null && drOrderId.Length > 0)
                            {
                                int.TryParse(drOrderId[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out OrderId);
                                FSD.iOrderID = OrderId;
                            }
                        }
                        catch
                        { }
                        try
                        {
                            // When the focused row already has values, they are passed to the
                            // dialog with bfromAddDocument set; any error here, such as
                            // oSelectedDataRows being null, is ignored.
                            if (this.oSelectedDataRows[0]["DEFAULT_VALUE"].ToString().Length > 0)
                            {
                                FSD.sLOVvalues = this.oSelectedDataRows[0]["DEFAULT_VALUE"].ToString();
                                FSD.bfromAddDocument = true;
                            }

                        }
                        catch
                        { 
                        }
                        // ShowDialog blocks until the dialog closes, and the picked rows are then
                        // read from coDs.
                        FSD.ShowDialog();
                        dsLov = FSD.coDs;
                        if (dsLov != null && dsLov.Tables.Count > 0 && dsLov.Tables[0].Rows.Count > 0)
                        {
                            string sLovValues = string.Empty;
                            string sLovValueIds = string.Empty;
                            // Values and IDs are joined in the same row order and the trailing
                            // comma is cut: rows (A,1) and (B,2) give DEFAULT_VALUE A,B and
                            // DEFAULT_VALUE_INTERNAL 1,2.
                            foreach (DataRow rowLov in dsLov.Tables[0].Rows)
                                sLovValues = sLovValues + rowLov["LOV_VALUE"].ToString() + ",";
                            foreach (DataRow rowLov in dsLov.Tables[0].Rows)
                                sLovValueIds = sLovValueIds + rowLov["LOV_ID"].ToString() + ",";
                            if (oSelectedDataRows != null && oSelectedDataRows.Length != 0)
                            {
                                // The active grid editor's text is updated too. If no editor is
                                // active, the cast gives null and the resulting
                                // NullReferenceException goes to the outer catch, after both row
                                // values have already been written.
                                oSelectedDataRows[0]["DEFAULT_VALUE"] = sLovValues.Substring(0, sLovValues.Length - 1);
                                oSelectedDataRows[0]["DEFAULT_VALUE_INTERNAL"] = sLovValueIds.Substring(0, sLovValueIds.Length - 1);
                                (this.grdviewDoc.ActiveEditor as Control).Text = oSelectedDataRows[0]["DEFAULT_VALUE"].ToString();
                            }
                            if (oCustom == null)
                                oCustom = new Custom(ref oTools);
                            // CollectingCustomLovs receives the cache by ref together with the
                            // picks; a -1 result is turned into an exception so that it gets
                            // logged.
                            if (oCustom.CollectingCustomLovs(ref oDsCustomLov, dsLov, iCharId, false, ref sError,0) == -1)
                                throw new Exception(sError);
                        }
                        else
                        {
                            // Even with no picks, CollectingCustomLovs is still called with dsLov
                            // as the dialog returned it, which may be null.
                            if (oCustom == null)
                                oCustom = new Custom(ref oTools);
                            if (oCustom.CollectingCustomLovs(ref oDsCustomLov, dsLov, iCharId, false, ref sError,0) == -1)
                                throw new Exception(sError);

                            try
                            {
                                // The row value and the editor text are cleared only when the
                                // dialog's sLOVvalues is empty; any error in this step is ignored.
                                if (oSelectedDataRows != null && oSelectedDataRows.Length != 0 && FSD.sLOVvalues.Length == 0)
                                {
                                    oSelectedDataRows[0]["DEFAULT_VALUE"] = string.Empty;
                                    (this.grdviewDoc.ActiveEditor as Control).Text = string.Empty;
                                }
                            }
                            catch
                            { }
                        }
                    }
                }
            }
            catch (Exception Ex)
            {
                try
                {
                    // As in the other methods, a failing ErrorLog call is swallowed.
                    oTools.ErrorLog(Ex.ToString(), Ex.Message, "ShowLovValues", this.Name, "Correspondence");
                }
                catch
                {
                }
            }
            finally
            {
            }
        }
    }
}
