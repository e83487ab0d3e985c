/*
 * Picks the in-place editor for each row of the document-properties grid, keeps the track and
 * confidential check values stored as 0 or 1, and moves an expected reply receipt date to the
 * calendar's end time. It also loads an order's external resources and merges their email
 * addresses into the To and CC boxes. The grid handlers share form state: the properties dataset,
 * the current property name in sPropertyFieldName, and the view id and type used to find the
 * ORDER_ID row. FillExtRes copies ORDER_RESOURCES_EXT into a one-table DataSet, and the two
 * textbox methods read the first table of such a DataSet. The textbox methods validate the
 * existing box text through a lazily created oMailTools and leave the parsed entries in oDsTo or
 * oDsCC.
 */
#region NameSpaces
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Windows.Forms;
using Nucleus_GateWay;
using Shared;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Registrator;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using DevExpress.XtraLayout;
using DevExpress.XtraLayout.Utils;
using DevExpress.XtraNavBar;
using DevExpress.XtraGrid.Views.Grid.Handler;
using static Shared.NucleusEnumerators;
using System.Reflection;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.Controls;
using System.Xml.Serialization;
using WMsg;
#endregion 
namespace Correspondence
{
	public partial class frmNewCorrespondence : System.Windows.Forms.Form
	{
        #region Declarations

        /// <summary>
        /// Runs for every cell the grid draws or edits, but only cells of the value column get a
        /// chosen editor. The row is read from grdDocProperties.MainView and not from sender.
        /// </summary>
        private void grdviewDoc_CustomRowCellEdit(object sender, CustomRowCellEditEventArgs e)
        {
            // Any exception here, such as a missing column in the row, is discarded, and the cell
            // keeps whatever editor it already had.
            try
            {
                if (e.Column != gcPropertyValue)
                    return;

                DataRow oDrv = ((GridView)grdDocProperties.MainView).GetDataRow(e.RowHandle);
                string sFieldName = oDrv["FIELD_NAME"].ToString();

                // TryParse writes 0 when it fails, so an empty or non-numeric IS_CUSTOM ends as 0,
                // not -1, and the row is handled as a system property.
                int iIsCustom = -1;
                int.TryParse(oDrv["IS_CUSTOM"].ToString(), out iIsCustom);

                // First check current field is a custom or system property.
                if (iIsCustom != 1)
                {
                    // Its is system property. This means properties is already defined and we  have hard code to show related control only.
                    switch (sFieldName)
                    {
                        // All of these system fields share the one rpiButton item, so any change
                        // made to that item's settings reaches every one of them.
                        case "ORDER_ID": // Create a Button Control
                        case "GENO_KEY":
                        case "DOC_NO":
                        case "CORRESPONDENCE_REF_NO":
                        case "REPLAY_EXPECTED_FROM":
                        case "REPLY_RECEIVED_BY":
                        case "TO_BE_REPLIED_BY":

                            e.RepositoryItem = rpiButton;
                            break;
                        case "END_OF_LIFE":
                        case "EXPECTED_REPLY_RECEIPT_DATE":
                        case "LETTER_DATE":
                        case "CORR_ISSUE_DATE":
                        case "EXPECTED_REPLY_DATE":
                        case "REPLAY_RECEIPT_DATE":
                        case "EXT_AGENCY_TRN_RCPT_DATE":
                        case "CORR_RECEIPT_DATE": // Create a Date control for entering Date
                            e.RepositoryItem = rpiDate;
                            break;
                        case "REPLY_REQUIRED":
                            e.RepositoryItem = rpiCmbYesNo;
                            break;
                        case "TRACK_MAIL":
                            e.RepositoryItem = rpiCheckTrack;
                            break;
                        case "CONFIDENTIAL_MAIL":
                            e.RepositoryItem = rpiCheckConfidential;
                            break;
                        case "AGEING_DAYS_PRIORITY":
                            e.RepositoryItem = rpiCombo;
                            break;
                        // These names and the default branch both get rpiText, so any system field
                        // name not listed above falls back to a plain text editor.
                        case "CLIENT_DOC_NO":
                        case "VENDOR_DOC_NO":
                        case "DOC_DESCRIPTION":
                        case "EXT_AGENCY_TRN_NO":
                            e.RepositoryItem = rpiText;
                            break;
                        default:
                            e.RepositoryItem = rpiText;
                            break;
                    }
                }
                else
                {
                    // Get details about custom property for cureent property row handle
                    // If any custom property has loVs then use button edit to get selected value.
                    int iLov = 0;
                    // Any positive IS_LOV gives the button editor, whatever the data type. An
                    // empty or non-numeric value parses to 0 and falls through to the data type
                    // check.
                    int.TryParse(oDrv["IS_LOV"].ToString(), out iLov);
                    if (iLov > 0)
                    {
                        e.RepositoryItem = rpiButton;
                    }
                    else
                    {
                        // If custom property doesnot have any lov then prepare control depending on field data type.
                        int iDataType = 0;
                        // An empty or non-numeric DATA_TYPE parses to 0, so such a row gets the
                        // numeric editor, not the text editor. Only codes 0, 2 and 3 get a special
                        // editor; every other code gets text.
                        int.TryParse(oDrv["DATA_TYPE"].ToString(), out iDataType);
                        if (iDataType == 3)
                        {
                            e.RepositoryItem = rpiDate;
                        }
                        else if (iDataType == 0 || iDataType == 2)
                        {
                            e.RepositoryItem = rpiNumeric;
                        }
                        else
                            e.RepositoryItem = rpiText;
                    }
                }
            }
            catch (Exception oException)
            {
            }
        }

        /// <summary>
        /// Commits the check box state to the TRACK_MAIL row and writes the same 0 or 1 into both
        /// DEFAULT_VALUE and DEFAULT_VALUE_INTERNAL. Errors are logged and never shown.
        /// </summary>
        private void rpiCheckTrack_CheckStateChanged(object sender, EventArgs e)
        {
            DataRow[] drAry = null;
            string sVal = string.Empty;
            try
            {
                // PostEditor must come first so the state just toggled reaches the data row.
                // Without it, DEFAULT_VALUE would still hold the previous state when it is read
                // below.
                grdviewDoc.PostEditor();
                grdviewDoc.RefreshData();
                // AcceptChanges marks every row in the whole properties dataset as unchanged.
                // Edits made before this point therefore no longer show up as pending changes.
                oDsCorrespondenceProperties.AcceptChanges();
                drAry = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='TRACK_MAIL'");
                if (drAry != null && drAry.Length > 0 )
                {
                    sVal = drAry[0]["DEFAULT_VALUE"].ToString();
                    // Only the exact strings "0" and "1" are rewritten. An empty value or any
                    // other text is left alone, and then DEFAULT_VALUE_INTERNAL is not touched.
                    if (sVal.Length > 0)
                    {
                        if (sVal == "0")
                        {
                            drAry[0]["DEFAULT_VALUE"] = 0;
                            drAry[0]["DEFAULT_VALUE_INTERNAL"] = 0;

                        }
                        else if (sVal == "1")
                        {
                            drAry[0]["DEFAULT_VALUE"] = 1;
                            drAry[0]["DEFAULT_VALUE_INTERNAL"] = 1;
                        }
                    }
                }
            }
            catch (Exception oEx)
            {
                try
                {
                    oTools.ErrorLog(oEx.ToString(), oEx.Message, "rpiCmbYesNo_SelectedValueChanged", this.Name, this.GetType().Namespace);
                }
                catch
                {
                }
            }
            finally
            {
                drAry = null;
            }
        }

        /// <summary>
        /// Does the same as the track handler, but for the CONFIDENTIAL_MAIL row. It uses the same
        /// posting and AcceptChanges sequence, and it rewrites only "0" or "1".
        /// </summary>
        private void rpiCheckConfidential_CheckStateChanged(object sender, EventArgs e)
        {
            DataRow[] drAry = null;
            string sVal = string.Empty;
            try
            {
                grdviewDoc.PostEditor();
                grdviewDoc.RefreshData();
                oDsCorrespondenceProperties.AcceptChanges();
                drAry = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CONFIDENTIAL_MAIL'");
                if (drAry != null && drAry.Length > 0)
                {
                    sVal = drAry[0]["DEFAULT_VALUE"].ToString();
                    if (sVal.Length > 0)
                    {
                        if (sVal == "0")
                        {
                            drAry[0]["DEFAULT_VALUE"] = 0;
                            drAry[0]["DEFAULT_VALUE_INTERNAL"] = 0;

                        }
                        else if (sVal == "1")
                        {
                            drAry[0]["DEFAULT_VALUE"] = 1;
                            drAry[0]["DEFAULT_VALUE_INTERNAL"] = 1;
                        }
                    }
                }
            }
            catch (Exception oEx)
            {
                try
                {
                    oTools.ErrorLog(oEx.ToString(), oEx.Message, "rpiCmbYesNo_SelectedValueChanged", this.Name, this.GetType().Namespace);
                }
                catch
                {
                }
            }
            finally
            {
                drAry = null;
            }
        }

        /// <summary>
        /// Only when the current property is EXPECTED_REPLY_RECEIPT_DATE does it look up the
        /// order's calendar for the new day. It then replaces the entered value with that day's
        /// END_TIME, or else its DAY_END_TIME. For every date field, the final value is parsed into
        /// odttime.
        /// </summary>
        private void rpiDate_EditValueChanging(object sender, DevExpress.XtraEditors.Controls.ChangingEventArgs e)
        {
            cUtilities oUtilities = new cUtilities(ref oTools);
            NucleusEnumerators.ReturnCode_Nucleus iReturnCode = NucleusEnumerators.ReturnCode_Nucleus.Failure;
            string sErrMessage = string.Empty;
            int iOrderId = -1;
            DataSet QCalendar = new DataSet();
            DateTime dtNewvalue = default(DateTime);
            DateTime dtOldvalue = default(DateTime);
            try
            {
                // check whether the property being changed is EXPECTED_REPLY_RECEIPT_DATE 
                if (sPropertyFieldName == "EXPECTED_REPLY_RECEIPT_DATE")
                {
                    // A text that does not parse leaves dtNewvalue at DateTime.MinValue. A null
                    // OldValue, as on a first entry into an empty cell, leaves dtOldvalue at
                    // MinValue, so any real date counts as changed.
                    DateTime.TryParse(e.NewValue.ToString(), out dtNewvalue);
                    if  (e.OldValue!=null)
                        DateTime.TryParse(e.OldValue.ToString(), out dtOldvalue);
                    DataRow[] foundRows;
                    // searching in properties on the basis of property field name 
                    foundRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'" + "AND VIEW_ID=" + iPropertyViewValue + " AND VIEW_TYPE=" + iViewType);
                    if (foundRows != null && foundRows.Length > 0)
                    {
                        // iOrderId stays -1 when no ORDER_ID row exists. If a row exists but its
                        // internal value does not parse, iOrderId becomes 0.
                        int.TryParse(foundRows[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrderId);
                    }
                    //if Date is changed than only below code will execute
                    if (dtOldvalue.Date != dtNewvalue.Date)
                    {
                        // The result is used only on Success and only when the first table has at
                        // least one row. Otherwise the user's value passes through unchanged.
                        iReturnCode = oUtilities.GetCalendarDetailsOfTheDay(dtNewvalue, iOrderId, ref QCalendar, ref sErrMessage);
                        if (iReturnCode == NucleusEnumerators.ReturnCode_Nucleus.Success)
                        {
                            if (QCalendar != null && QCalendar.Tables.Count > 0 && QCalendar.Tables[0].Rows.Count > 0)
                            {
                                // Calendar defined with end time than use the end time 
                                if (QCalendar.Tables[0].Rows[0]["END_TIME"].ToString().Length > 0)
                                {
                                    DateTime dtEndTime;
                                    // If END_TIME does not parse, dtEndTime is DateTime.MinValue,
                                    // and that value is what gets written back.
                                    DateTime.TryParse(QCalendar.Tables[0].Rows[0]["END_TIME"].ToString(),out dtEndTime);
                                    // Setting e.NewValue during EditValueChanging replaces the
                                    // value the editor accepts. It is stored as a string in the
                                    // local date-time format.
                                    e.NewValue = dtEndTime.ToString(oTools.sLocalDateTimeFormat);
                                }
                                else if (QCalendar.Tables[0].Rows[0]["DAY_END_TIME"].ToString().Length > 0)
                                {
                                    //else calendar defined with day end time than use the day end time 
                                    DateTime dtDayEndTime;
                                    DateTime.TryParse(QCalendar.Tables[0].Rows[0]["DAY_END_TIME"].ToString(),out dtDayEndTime);
                                    e.NewValue = dtDayEndTime.ToString(oTools.sLocalDateTimeFormat);
                                }
                            }
                        }
                    }

                }
                // Runs for every date property, not just the receipt date. A null NewValue throws
                // here, the catch discards the error, and odttime keeps its previous value.
                DateTime.TryParse(e.NewValue.ToString(), out odttime);
            }
            catch (Exception oException)
            {
            }
        }
        
        

        /// <summary>
        /// For REPLAY_EXPECTED_FROM this hides the text part of rpiButton, so only the button can
        /// be used. rpiButton is the item shared by every button field, and nothing in this handler
        /// restores the style.
        /// </summary>
        private void rpiButton_Click(object sender, EventArgs e)
        {
            try
            {
                if (sPropertyFieldName == "REPLAY_EXPECTED_FROM")
                    rpiButton.TextEditStyle = TextEditStyles.HideTextEditor;
            }
            catch (Exception oException)
            {
            }
        }

        /// <summary>
        /// Asks the project gateway for only the ExtResources part of the order's details under the
        /// current login. It returns 1 on success and -1 on a gateway failure or exception. On
        /// success without an ORDER_RESOURCES_EXT table, oDsExtResource is left as the caller
        /// passed it.
        /// </summary>
        private int FillExtRes(int iOrderId, ref DataSet oDsExtResource)
        {
            DataSet QQuery = new DataSet();
            int iReturnCode = -1;
            string sErrorMessageCode = string.Empty;
            List<NucleusEnumerators.Project.ProjectProperties> oProperties = new List<NucleusEnumerators.Project.ProjectProperties>();
            cProject oProjectGateWay = new cProject(ref oTools);
            try
            {
                oProperties.Add(NucleusEnumerators.Project.ProjectProperties.ExtResources);
                iReturnCode = (int)oProjectGateWay.GetProjectDetails(iOrderId, oTools.LoginName, ref QQuery, oProperties, ref sErrorMessageCode);
                if (iReturnCode != (int)NucleusEnumerators.ReturnCode_Nucleus.Success)
                {
                    iReturnCode = -1;
                    return iReturnCode;
                }
                else
                {
                    iReturnCode = 1;
                }
                if (QQuery != null && QQuery.Tables.Count > 0)
                {
           
                    if (QQuery.Tables.Contains("ORDER_RESOURCES_EXT"))
                    {
                        oDsExtResource = new DataSet();
                        // Clone copies only the schema, and Merge then copies the rows. This gives
                        // a table not owned by QQuery, because a DataTable belongs to at most one
                        // DataSet and adding the original would throw.
                        oDsExtResource.Tables.Add(QQuery.Tables["ORDER_RESOURCES_EXT"].Clone());
                        oDsExtResource.Tables[0].Merge(QQuery.Tables["ORDER_RESOURCES_EXT"]);
                    }
                }
               
            }
            catch (Exception oException)
            {
                iReturnCode = -1;
                try
                {
                    oTools.ErrorLog(oException.ToString(), oException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, this.Name, this.GetType().Namespace);
                }
                catch
                {
                }
                // The warning box appears only when the exception message has non-blank text. The
                // error is logged either way.
                if (oException.Message.ToString().Trim().Length > 0) MessageBox.Show(oException.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            return iReturnCode;
        }

        /// <summary>
        /// Appends each external resource email not yet in the To box, after rewriting the existing
        /// To entries in their validated form.
        /// </summary>
        private void ExternalResourcesToTextboxes(DataSet oDsExtRes)
        {
            Utilities.DocumentTools oDocTools = null;
            StringBuilder sEmailIds = new StringBuilder();
            string sToLogins = string.Empty;
            string sEmailIdToExtRes = string.Empty;

            try
            {
                oDocTools = new Utilities.DocumentTools(ref oTools);
                if (oDsExtRes != null && oDsExtRes.Tables.Count > 0 && oDsExtRes.Tables[0].Rows.Count > 0)
                {
                    sEmailIdToExtRes = string.Empty;
                    //buid semicolon separated Email Ids
                    for (int i = 0; i < oDsExtRes.Tables[0].Rows.Count; i++)
                    {
                        sEmailIdToExtRes = oDsExtRes.Tables[0].Rows[i]["EMAIL_ADDRESS"].ToString();

                        if (!txtTo.Text.ToString().Contains(sEmailIdToExtRes))
                            sEmailIds.Append(sEmailIdToExtRes + "; ");
                    }
                    if (sEmailIds != null && sEmailIds.Length > 0)
                    {
                        // Validation runs only when the box is non-empty and CompileSQL returns
                        // non-empty text. A -1 result throws sErr, which is caught below, logged
                        // and shown, and the box is left unchanged.
                        if (this.txtTo.Text != string.Empty && oTools.CompileSQL(this.txtTo.Text.ToString()) != string.Empty)
                        {
                            if (oMailTools == null) oMailTools = new Utilities.MailTools(ref oTools);
                            if (oMailTools.ValidateLoginAndMailIdInList(this.txtTo.Text.ToString(), ref oDsTo, ref sToLogins, 0, "To", false, ref sErr) == -1) throw (new Exception(sErr));
                        }

                        // When no validation ran, sToLogins is empty, so the box is cleared and
                        // rebuilt from whatever the form-level oDsTo currently holds.
                        if (sToLogins != string.Empty)
                            this.txtTo.Text = sToLogins.ToString();
                        else
                        {
                            this.txtTo.Text = "";
                            if (oDsTo != null && oDsTo.Tables.Count > 0 && oDsTo.Tables[0].Rows.Count > 0)
                            {
                                for (int i = 0; i < oDsTo.Tables[0].Rows.Count; i++)
                                {
                                    // Each row is written as LOGIN_NAME(USER_NAME); with no space
                                    // between entries.
                                    txtTo.Text = txtTo.Text + oDsTo.Tables[0].Rows[i]["LOGIN_NAME"].ToString() + "(" + oDsTo.Tables[0].Rows[i]["USER_NAME"].ToString() + ");";
                                }
                            }
                        }

                        //append Email to to parameters
                        if (this.txtTo.Text.ToString().Length > 0)
                            this.txtTo.Text = this.txtTo.Text + " " + sEmailIds.ToString();
                        else
                            this.txtTo.Text = sEmailIds.ToString();
                    }

                }
            }
            catch (Exception oException)
            {
                try
                {
                    oTools.ErrorLog(oException.ToString(), oException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, this.Name, this.GetType().Namespace);
                }
                catch
                {
                }
                if (oException.Message.ToString().Trim().Length > 0) MessageBox.Show(oException.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Mirrors the To version for the CC box. It passes index 1 and "CC" to the validator and
        /// keeps the parsed entries in oDsCC, and it follows the same substring test, rebuild and
        /// append steps.
        /// </summary>
        private void ExternalResourcesCcTextboxes(DataSet oDsExtRes)
        {
            Utilities.DocumentTools oDocTools = null;
            StringBuilder sEmailIds = new StringBuilder();
            string sCCLogins = string.Empty;
            string sEmailIdToExtRes = string.Empty;

            try
            {
                oDocTools = new Utilities.DocumentTools(ref oTools);
                if (oDsExtRes != null && oDsExtRes.Tables.Count > 0 && oDsExtRes.Tables[0].Rows.Count > 0)
                {
                    sEmailIdToExtRes = string.Empty;
                    //buid semicolon separated Email Ids
                    for (int i = 0; i < oDsExtRes.Tables[0].Rows.Count; i++)
                    {
                        sEmailIdToExtRes = oDsExtRes.Tables[0].Rows[i]["EMAIL_ADDRESS"].ToString();

                        // This uses the same substring test as the To box, so an address contained
                        // inside a longer address already in the box is skipped.
                        if (!txtcC.Text.ToString().Contains(sEmailIdToExtRes))
                            sEmailIds.Append(sEmailIdToExtRes + "; ");
                    }
                    if (sEmailIds != null && sEmailIds.Length > 0)
                    {
                        if (this.txtcC.Text != string.Empty && oTools.CompileSQL(this.txtcC.Text.ToString()) != string.Empty)
                        {
                            if (oMailTools == null) oMailTools = new Utilities.MailTools(ref oTools);
                            if (oMailTools.ValidateLoginAndMailIdInList(this.txtcC.Text.ToString(), ref oDsCC, ref sCCLogins, 1, "CC", false, ref sErr) == -1) throw (new Exception(sErr));
                        }

                        if (sCCLogins != string.Empty)
                            this.txtcC.Text = sCCLogins.ToString();
                        else
                        {
                            this.txtcC.Text = "";
                            // Rebuilds the box from oDsCC only when validation produced no login
                            // text. Each entry is written as LOGIN_NAME(USER_NAME); in the same
                            // way as for To.
                            if (oDsCC != null && oDsCC.Tables.Count > 0 && oDsCC.Tables[0].Rows.Count > 0)
                            {
                                for (int i = 0; i < oDsCC.Tables[0].Rows.Count; i++)
                                {
                                    txtcC.Text = txtcC.Text + oDsCC.Tables[0].Rows[i]["LOGIN_NAME"].ToString() + "(" + oDsCC.Tables[0].Rows[i]["USER_NAME"].ToString() + ");";
                                }
                            }
                        }

                        //append user defined string to the 'cc' parameters  
                        if (this.txtcC.Text.ToString().Length > 0)
                            this.txtcC.Text = this.txtcC.Text + " " + sEmailIds.ToString();
                        else
                            this.txtcC.Text = sEmailIds.ToString();
                    }
                }
            }
            catch (Exception oException)
            {
                try
                {
                    oTools.ErrorLog(oException.ToString(), oException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, this.Name, this.GetType().Namespace);
                }
                catch
                {
                }
                if (oException.Message.ToString().Trim().Length > 0) MessageBox.Show(oException.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        #endregion

        /// <summary>
        /// Releases the designer's components container, if one was created, before the base form
        /// disposes its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }

}
