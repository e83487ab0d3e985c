/*
 * Event handlers for a correspondence form: property-grid editors, the Save and Send toolbar
 * buttons, attachment buttons, and the To and Cc recipient boxes. Property edits land in table 0
 * of oDsCorrespondenceProperties, one row per FIELD_NAME, holding a display DEFAULT_VALUE and a
 * coded DEFAULT_VALUE_INTERNAL; several handlers then call SetDateForCorrespondance to recompute
 * dates. Save and Send both call SaveDocument first when DocumentID is not positive, and both can
 * write a reply-genealogy entry to the user-settings cache. Handlers share state through fields:
 * sPropertyFieldName is set by the auto-combo button and read by later editors, odttime is
 * consumed once by date parsing, and bCheckToUser/bCheckCc are set by validation and read when the
 * other recipient box is entered.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using System.Data;
using DevExpress.XtraEditors.Controls;
using System.ComponentModel;
using DevExpress.XtraEditors.Repository;
using System.Globalization;


using Shared;
using System.Linq;
using DevExpress.Utils;
using DevExpress.XtraRichEdit.Model;
using NumberGenerator;
using System.Runtime.Remoting;
using System.Net.WebSockets;
using Nucleus_GateWay;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraNavBar;

namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        /// <summary>
        /// Acts only when the property last picked through the auto-combo button was DOC_NO: it
        /// reads that row's DEFAULT_VALUE into sTypedDocumentNo, shows the first editor button when
        /// that value is blank, and makes the DEFAULT_VALUE column editable; failures are logged,
        /// not shown.
        /// </summary>
        void rpiButton_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                // Posting the editor first puts the typed value into the data row, so the Select
                // below reads the new text rather than the previous one.
                grdDocProperties.MainView.PostEditor();
                #region AddCorrParameters

                // With no properties dataset or no tables there is nothing to look up, so the
                // handler quits before indexing Tables[0].
                if (oDsCorrespondenceProperties == null || oDsCorrespondenceProperties.Tables.Count == 0) return;
                if (sPropertyFieldName.Length > 0 && sPropertyFieldName == "DOC_NO")
                {
                    DataRow[] drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME ='DOC_NO' ");
                    if (drArr != null && drArr.Length > 0)
                    {
                        sTypedDocumentNo = drArr[0]["DEFAULT_VALUE"].ToString();
                        if (sTypedDocumentNo.Length == 0)
                        {
                            if (rpiButton.Buttons[0].Visible == false) rpiButton.Buttons[0].Visible = true;
                        }
                        // This runs whenever a DOC_NO row exists, whether or not the number is
                        // blank.
                        grdviewDoc.Columns["DEFAULT_VALUE"].OptionsColumn.ReadOnly = false;
                    }
                }

                #endregion
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "rpiButton_EditValueChanged", this.Name, "Correspondence"); }
                catch { }
            }
            finally
            {
            }
        }
        /// <summary>
        /// Turns the REPLY_REQUIRED display text into its coded value: "No" gives 0 and "Yes" gives
        /// 1; blank or any other text leaves DEFAULT_VALUE_INTERNAL as it was. Dates are recomputed
        /// whenever the row exists, even if no code was written.
        /// </summary>
        void rpiCmbYesNo_SelectedValueChanged(object sender, EventArgs e)
        {
            DataRow[] drArr = null;
            string sValue = String.Empty;
            try
            {
                // The selected item must be posted and the view refreshed before the row is read;
                // otherwise Select sees the value from before the change.
                grdviewDoc.PostEditor();
                grdviewDoc.RefreshData();
                // Committing here marks earlier edits as unchanged; the coded value written below
                // then becomes the row's only pending change.
                oDsCorrespondenceProperties.AcceptChanges();
                drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_REQUIRED'");

                if (drArr != null && drArr.Length > 0)
                {
                    sValue = drArr[0]["DEFAULT_VALUE"].ToString();
                    if (sValue.Length > 0)
                    {
                        if (sValue == "No")
                        {
                            drArr[0]["DEFAULT_VALUE_INTERNAL"] = 0;
                        }
                        else if (sValue == "Yes")
                        {
                            drArr[0]["DEFAULT_VALUE_INTERNAL"] = 1;
                        }
                    }
                    SetDateForCorrespondance();
                }
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "rpiCmbYesNo_SelectedValueChanged", this.Name, "Correspondence"); }
                catch { }
            }
            finally
            {
                drArr = null;
            }
        }
        /// <summary>
        /// Leaving the combo and changing its selection both go through SaveComboValue; only the
        /// boolean argument differs (false here, true on selection change).
        /// </summary>
        void rpiCombo_Leave(object sender, EventArgs e)
        {
            try
            {
                SaveComboValue(false);
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "rpiCombo_SelectedIndexChanged", this.Name, "Correspondence"); }
                catch { }
            }
            finally
            {
            }
        }
        /// <summary>
        /// Same save path as on leave, called with true.
        /// </summary>
        void rpiCombo_SelectedValueChanged(object sender, EventArgs e)
        {
            try
            {
                SaveComboValue(true);
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "rpiCombo_SelectedIndexChanged", this.Name, "Correspondence"); }
                catch { }
            }
            finally
            {
            }
        }
        /// <summary>
        /// Only the editor's Delete button does anything. On the focused AGEING_DAYS_PRIORITY row
        /// with a non-zero coded value, it clears both values, recomputes dates, blanks the visible
        /// cell and refreshes the grid. Example: a coded value of 3 becomes 0 with an empty
        /// display; a value already 0 is left alone. Errors go to a warning box rather than the
        /// log.
        /// </summary>
        void rpiCombo_ButtonPressed(object sender, ButtonPressedEventArgs e)
        {
            try
            {
                if (e.Button.Kind == ButtonPredefines.Delete)
                {
                    // Without a bound data source there is no focused data row to clear.
                    if (grdDocProperties.DataSource == null) return;
                    // The pending edit is posted and committed before the focused row is read, so
                    // the check below sees the current value.
                    grdDocProperties.FocusedView.PostEditor();
                    oDsCorrespondenceProperties.AcceptChanges();
                    GridView grdview = grdDocProperties.FocusedView as GridView;
                    DataRow drDocProperties = grdview.GetFocusedDataRow();

                    if (drDocProperties != null)
                    {
                        if (drDocProperties["FIELD_NAME"].ToString() == "AGEING_DAYS_PRIORITY")
                        {
                            if (oTools.ConvertToInt(drDocProperties["DEFAULT_VALUE_INTERNAL"].ToString()) != 0)
                            {
                                drDocProperties["DEFAULT_VALUE_INTERNAL"] = 0;
                                drDocProperties["DEFAULT_VALUE"] = string.Empty;
                                // Accepting at the row level keeps the cleared values from showing
                                // as pending edits.
                                drDocProperties.AcceptChanges();
                                SetDateForCorrespondance();
                                // The data row is already cleared; this call also clears the cell
                                // editor bound to gcPropertyValue, so the grid does not show the
                                // old text.
                                grdview.SetRowCellValue(grdview.FocusedRowHandle, gcPropertyValue, string.Empty);
                                grdDocProperties.Refresh();
                                grdview.RefreshData();
                                grdview = null;
                                drDocProperties = null;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Records which property row the auto-combo button was pressed on.
        /// rpiButton_EditValueChanged and rpiDate_Leave branch on sPropertyFieldName. If the
        /// focused view is not a GridView or has no focused row, the exception is shown in a
        /// message box.
        /// </summary>
        void rpiComboAuto_ButtonClick(object sender, ButtonPressedEventArgs e)
        {
            try
            {
                if (grdDocProperties.DataSource == null) return;
                grdDocProperties.FocusedView.PostEditor();
                oDsCorrespondenceProperties.AcceptChanges();
                GridView grdview = grdDocProperties.FocusedView as GridView;
                DataRow drDocProperties = grdview.GetFocusedDataRow();
                sPropertyFieldName = drDocProperties["FIELD_NAME"].ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// The dropdown is always cancelled, so this combo never opens a list; its only action is
        /// the button click above.
        /// </summary>
        void rpiComboAuto_QueryPopUp(object sender, CancelEventArgs e)
        {
            e.Cancel = true;
        }
        /// <summary>
        /// The value is saved before dates are recomputed, so SetDateForCorrespondance works from
        /// the new date.
        /// </summary>
        void rpiDate_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                SaveDateValue();
                SetDateForCorrespondance();
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "rpiDate_EditValueChanged", this.Name, "Correspondence"); }
                catch { }
            }
            finally
            {
            }
        }
        /// <summary>
        /// On leave, the date is saved only for custom properties whose field name starts with
        /// CHAR_ (iIsCustom 1); other fields are not saved here. Any exception is silently ignored.
        /// </summary>
        void rpiDate_Leave(object sender, EventArgs e)
        {
            try
            {
                if (sPropertyFieldName.StartsWith("CHAR_") && iIsCustom == 1)
                {
                    SaveDateValue();
                }
            }
            catch { }
        }
        /// <summary>
        /// Converts typed text to a DateTime using the current culture. If odttime holds a
        /// non-midnight time, that value replaces the parsed result entirely: with odttime at
        /// 14:30, e.Value becomes odttime whatever was typed. Parse errors are swallowed and the
        /// value is left as it stands.
        /// </summary>
        void rpiDate_ParseEditValue(object sender, ConvertEditValueEventArgs e)
        {
            try
            {
                // dtemp only receives the TryParse output; the value stored comes from
                // Convert.ToDateTime.
                DateTime dtemp = new DateTime();
                if (e.Value != null && DateTime.TryParse(e.Value.ToString(), out dtemp))
                {
                    e.Value = Convert.ToDateTime(e.Value.ToString(), DateTimeFormatInfo.CurrentInfo);
                }
                if (odttime.Hour != 0 || odttime.Minute != 0) e.Value = odttime;
            }
            catch 
            { 
            }
            finally
            {
                // Resetting in finally means a stored time applies to one parse only, even when
                // conversion throws.
                odttime = new DateTime();
            }
        }
        #region Events
        /// <summary>
        /// IsReplied is cleared before closing, so a cancelled form reports no reply.
        /// </summary>
        void tsbCancel_Click(object sender, EventArgs e)
        {
            IsReplied = false;
            this.Close();
        }
        /// <summary>
        /// Saves without sending: it creates the document when DocumentID is not positive,
        /// otherwise it collects the properties, replaces the file (skipped when bHasSpectre is
        /// set) and updates the record. It then reloads the details, marks newly added attachments
        /// as saved, and may update the genealogy cache. Any thrown failure ends in a warning box.
        /// </summary>
        void tsbSave_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            string Msg = string.Empty;
            try
            {

                // Both flags are reset so the save and update calls below run on the non-send path
                // with review/release 0.
                iReviewRelease = 0;
                bClickedOnSend = false;
                try
                {
                    // Focusing and posting the grid pushes the cell currently being edited into
                    // the dataset; a failure here is ignored so the save still proceeds.
                    this.grdviewDoc.Focus();
                    grdviewDoc.PostEditor();
                }
                catch { }
                if (DocumentID <= 0)
                {
                    // SaveDocument must return 1; any other result throws its message into the
                    // warning box below.
                    if (SaveDocument(ref Msg) != 1) throw new Exception(Msg);
                    Msg = "Correspondence successfully added.";
                }
                else
                {
                    // Properties are collected into common variables before ReplaceFile and
                    // UpdateDocCorres, which come after it.
                    CollectDocPropertiesToCommonVariable();
                    if (!bHasSpectre)
                    {
                        // A non-positive ReplaceFile result ends the save here, with no update and
                        // no message from this method.
                        if (ReplaceFile() <= 0)
                            return;
                    }
                    if (UpdateDocCorres(iReviewRelease, ref sErr) <= 0)
                        throw new Exception(sErr);
                    Msg = "Correspondence successfully updated.";
                }
                // sErr is cleared so that only text left by LoadCorrespondenceDetails decides the
                // branch below.
                sErr = "";
                iRet = LoadCorrespondenceDetails(ref sErr);
                // mark the attachments as saved in db.
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    // Attachments added in this session carry ROW_STATUS 'A'; after a successful
                    // save they are switched to 'O' and committed. Example: three rows, two marked
                    // 'A', end with all three at 'O'.
                    DataRow[] drSaveAttachCheck = oDsAttachments.Tables[0].Select("ROW_STATUS='A'");
                    if (drSaveAttachCheck.Length > 0)
                    {
                        for (int iAttachCount = 0; iAttachCount < drSaveAttachCheck.Length; iAttachCount++)
                        {
                            drSaveAttachCheck[iAttachCount]["ROW_STATUS"] = "O";
                        }
                        oDsAttachments.Tables[0].AcceptChanges();
                    }
                }
                //To refresh the cache, while saving the correspondance.
                if (iRet == 1 && sErr != null)
                {
                    // The cache write is tried only when the reload returned 1 and left non-empty
                    // text in sErr. An empty sErr goes straight to the success message; a reload
                    // result other than 1 throws sErr.
                    if (sErr.Length > 0)
                    {
                        int iGenealogy = 0;
                        //get correspondance genealogy key
                        if (oDocDetails.Tables[0].Rows[0]["GENO_KEY"] != DBNull.Value)
                           int.TryParse(oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iGenealogy);
                        // The cache entry is written only when the document's genealogy differs
                        // from the default: with iDefReplyGenealogy 5 and GENO_KEY 7, the
                        // user-settings cache gets 7.
                        if (iDefReplyGenealogy != iGenealogy)
                        {
                            DataSet odsOutput = new DataSet();
                            DataRow drInputParams = null;
                            string Msgr = string.Empty;
                            NucleusEnumerators.ReturnCode_Nucleus iRetCode = NucleusEnumerators.ReturnCode_Nucleus.Failure;
                            cUtilities oUtilities = new cUtilities(ref oTools);

                            if (oUtilities.GetSchemaCreateCache(ref odsOutput, ref sErr) == NucleusEnumerators.ReturnCode_Nucleus.Failure)
                                MessageBox.Show(sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            // One INPUT_MAIN row describes the entry: process 1, user-settings
                            // cache type, the reply-genealogy item type, the genealogy value and
                            // sCacheItemId.
                            drInputParams = odsOutput.Tables["INPUT_MAIN"].NewRow();
                            drInputParams["PROCESS_ID"] = 1;
                            drInputParams["CACHE_TYPE"] = (int)CacheTypes.UserSettings;
                            drInputParams["CACHE_ITEM_TYPE"] = (int)CatCodes.cCorresCopyReplyGenealogyID;
                            drInputParams["CACHE_VALUE"] = iGenealogy;
                            drInputParams["CACHE_ITEM_ID"] = sCacheItemId;
                            odsOutput.Tables["INPUT_MAIN"].Rows.Add(drInputParams);
                            odsOutput.AcceptChanges();
                            // A failed cache write throws, so the success message below is not
                            // shown, even though the document itself was saved.
                            iRetCode = oUtilities.CreateCache(ref odsOutput, ref sErr);
                            if (iRetCode == NucleusEnumerators.ReturnCode_Nucleus.Failure)
                                throw new Exception(sErr);
                        }
                        MessageBox.Show(Msg, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else MessageBox.Show(Msg, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else throw new Exception(sErr);
            }
            catch (Exception Ex)
            {
                System.Windows.Forms.MessageBox.Show(Ex.Message, oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            }
            Cursor.Current = Cursors.Default;
        }
        void tsbEmailSign_Click(object sender, EventArgs e)
        {
            LoadSignTemplates();
        }
        void tsbShowDetails_Click(object sender, EventArgs e)
        {
            ShowDocDetails();
        }
        #region Send Correspondence
        /// <summary>
        /// Sends the correspondence. It requires To recipients, confirms an empty subject,
        /// validates To and Cc together, saves a new document first, checks Send permission, then
        /// calls SendCorrespondence. On success it reports, sets IsReplied and closes. Messages
        /// here use the Information icon, errors included.
        /// </summary>
        void tsbSend_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            // bClickedOnSend marks this as the send path; Save clears it again.
            bClickedOnSend = true;
            String Msg = String.Empty;
            try
            {
                this.grdviewDoc.PostEditor();

                // The literal hint text counts as an empty To box.
                if (String.IsNullOrWhiteSpace(txtTo.Text) || txtTo.Text == "Type User(s) for Action here.")
                    throw new System.Exception("Please specify users in To users list.");
                if (String.IsNullOrWhiteSpace(txtSubject.Text))
                {
                    // Answering No stops the send with nothing saved; Yes continues with an empty
                    // subject.
                    if (MessageBox.Show("Do you want to send this correspondence without subject?", this.oTools.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                        return;
                }

                //check for valid users
                DataSet oDsUserMailIds = new DataSet();
                Utilities.MailTools oMTools = new Utilities.MailTools(ref oTools);
                // bCheckToUser is set here as well as in To validation; txtcC_Enter reads it.
                bCheckToUser = true;
                // A result other than 1 stops the send only when a message came back; with an
                // empty message, sending continues.
                if (oMTools.ValidateLoginAndMailId(ref oDsUserMailIds, txtTo.Text, txtcC.Text, "", true, false, true, ref Msg) != 1)
                {
                    if (Msg.Length > 0)
                    {
                        throw new System.ApplicationException(Msg);
                    }
                }

                if (DocumentID <= 0)
                {
                    if (SaveDocument(ref Msg) != 1) throw new Exception(Msg);
                }
                // Either a document added by SaveDocument in this call or an existing DocumentID
                // allows the security check and send.
                if (iDocumentAdded == 1 || DocumentID > 0)
                {
                    WSecurity.CSecurity oCSecurity = new WSecurity.CSecurity(ref this.oTools);
                    // The current login must hold Send access on this document; a denial throws
                    // the returned message.
                    if (!oCSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.Document, Convert.ToInt32(DocumentID), oTools.LoginName, WSecurity.CSecurity.SecurityAccess.Send, ref Msg)) throw new Exception(Msg);
                    if (SendCorrespondence() == 1)
                    {
                        DataSet oInputParam = new DataSet();
                        string Error = string.Empty;
                        var odocument = new cDocument(ref oTools);
                        if (odocument.GetSchema_Document(NucleusEnumerators.Document.Operations.RemoveAll, ref oInputParam, ref Error) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                        {
                            throw new System.Exception(Error);
                        }
                        DataRow drInput = oInputParam.Tables["INPUT_MAIN"].NewRow();
                        drInput["PROCESS_ID"] = 1;
                        drInput["IDOC_ID"] = Convert.ToInt32(DocumentID);
                        oInputParam.Tables["INPUT_MAIN"].Rows.Add(drInput);
                        oInputParam.AcceptChanges();

                        // The success message, IsReplied and Close run only when
                        // SendCorrespondence returns 1.
                        MessageBox.Show("Correspondence sent successfully.", oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        IsReplied = true;
                        this.Close();
                    }
                }
                // Close does not leave this method, so this cache block runs after a successful
                // send too. It stores iSelectedGenealogy when it differs from iDefReplyGenealogy,
                // using the same single-row input as in Save.
                if (iDefReplyGenealogy != iSelectedGenealogy)
                {
                    DataSet odsOutput = new DataSet();
                    DataRow drInputParams = null;
                    string Msgr = string.Empty;
                    NucleusEnumerators.ReturnCode_Nucleus iRetCode = NucleusEnumerators.ReturnCode_Nucleus.Failure;
                    cUtilities oUtilities = new cUtilities(ref oTools);

                    if (oUtilities.GetSchemaCreateCache(ref odsOutput, ref Msg) == NucleusEnumerators.ReturnCode_Nucleus.Failure)
                        MessageBox.Show(Msg, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    drInputParams = odsOutput.Tables["INPUT_MAIN"].NewRow();
                    drInputParams["PROCESS_ID"] = 1;
                    drInputParams["CACHE_TYPE"] = (int)CacheTypes.UserSettings;
                    drInputParams["CACHE_ITEM_TYPE"] = (int)CatCodes.cCorresCopyReplyGenealogyID;
                    drInputParams["CACHE_VALUE"] = iSelectedGenealogy;
                    drInputParams["CACHE_ITEM_ID"] = sCacheItemId;
                    odsOutput.Tables["INPUT_MAIN"].Rows.Add(drInputParams);
                    odsOutput.AcceptChanges();
                    iRetCode = oUtilities.CreateCache(ref odsOutput, ref Msg);
                    if (iRetCode == NucleusEnumerators.ReturnCode_Nucleus.Failure)
                        throw new Exception(Msg);
                }
            }
            catch (Exception Ex)
            {
                MessageBox.Show(Ex.Message, oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            Cursor.Current = Cursors.Default;
        }
        #endregion
        #region To User(s)
        /// <summary>
        /// Validates the To text on its own and keeps the non-Cc entries in oDsTo. It then keeps
        /// REPLAY_EXPECTED_FROM consistent with the list: a login no longer listed is cleared,
        /// along with REPLY_REQUIRED. An empty expected-from is filled from the first To entry, and
        /// REPLY_REQUIRED is set to Yes (1).
        /// </summary>
        void txtTo_Validating(object sender, CancelEventArgs e)
        {
            DataSet oDsUserMailIds = new DataSet();
            Utilities.MailTools oMTools = new Utilities.MailTools(ref oTools);
            try
            {
                bCheckToUser = true;
                // A failed validation that returns a message leaves the form silently, keeping the
                // previous oDsTo and property values.
                if (oMTools.ValidateLoginAndMailId(ref oDsUserMailIds, txtTo.Text, "", "", true, false, true, ref sErr) != 1)
                {
                    if (sErr.Length > 0)
                    {
                        return;
                    }
                }
                // When no users come back, expected-from and reply-required are blanked;
                // REPLY_REQUIRED's coded value is set to null only when an expected-from row
                // exists.
                if (oDsUserMailIds == null || oDsUserMailIds.Tables.Count == 0 || oDsUserMailIds.Tables[0].Rows.Count == 0)
                {
                    DataRow[] drExpectedFrom = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLAY_EXPECTED_FROM'");
                    if (drExpectedFrom.Length > 0)
                    {
                        drExpectedFrom[0]["DEFAULT_VALUE"] = "";
                        DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_REQUIRED'");
                        if (dr.Length > 0)
                        {
                            dr[0]["DEFAULT_VALUE"] = "";
                            dr[0]["DEFAULT_VALUE_INTERNAL"] = null;
                        }
                    }
                    return;
                }
                // A copy is filtered, so oDsUserMailIds keeps its Cc rows while oDsTo ends up with
                // only CC=0 rows.
                oDsTo = oDsUserMailIds.Copy();
                string filterCriteria = string.Empty;
                int tobeRowCnt = oDsTo.Tables[0].Rows.Count;
                oDsTo.Tables[0].DefaultView.RowFilter = "CC=0";
                DataView dv = oDsTo.Tables[0].DefaultView;
                DataTable dt = dv.ToTable();
                int toRowCnt = dt.Rows.Count;
                // Tables are swapped only when the filter dropped rows. Example: 5 validated rows,
                // 2 with CC=1, give a 3-row filtered table that replaces table 0.
                if (toRowCnt < tobeRowCnt)
                {
                    if (oDsTo.Tables.Count == 2)
                    {
                        // The second table is copied before removal. Both removals target index 0
                        // because removing the first table shifts the second down; re-adding the
                        // filtered table and then the copy restores the original order.
                        DataTable dtt = oDsTo.Tables[1].Copy();
                        oDsTo.Tables.Remove(oDsTo.Tables[0]);
                        oDsTo.Tables.Remove(oDsTo.Tables[0]);
                        oDsTo.AcceptChanges();
                        oDsTo.Tables.Add(dt);
                        oDsTo.Tables.Add(dtt);
                        oDsTo.AcceptChanges();
                    }
                    else if (oDsTo.Tables.Count == 1)
                    {
                        oDsTo.Tables.Remove(oDsTo.Tables[0]);
                        oDsTo.AcceptChanges();
                        oDsTo.Tables.Add(dt);
                        oDsTo.AcceptChanges();
                    }
                }
                DataRow[] drArr1 = null;
                string strFrom = string.Empty;
                DataRow[] drArr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLAY_EXPECTED_FROM'");
                if (drArr.Length > 0)
                {
                    strFrom = drArr[0]["DEFAULT_VALUE"].ToString();
                    if (strFrom != string.Empty)
                    {
                        strFrom = drArr[0]["DEFAULT_VALUE"].ToString().Trim();
                        // Single quotes are doubled so a login containing an apostrophe still
                        // forms a valid filter expression.
                        drArr1 = oDsUserMailIds.Tables[0].Select("LOGIN_NAME ='" + strFrom.Replace("'", "''") + "'");
                        if (drArr1 != null && drArr1.Length == 0)
                        {
                            drArr[0]["DEFAULT_VALUE"] = "";
                            DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_REQUIRED'");
                            if (dr.Length > 0)
                            {
                                dr[0]["DEFAULT_VALUE"] = "";
                                dr[0]["DEFAULT_VALUE_INTERNAL"] = null;
                            }
                        }
                    }
                }
                // The row is read again because the block above may just have cleared it.
                DataRow[] drArr2 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLAY_EXPECTED_FROM'");
                if (drArr2.Length > 0)
                {
                    if (drArr2[0]["DEFAULT_VALUE"].ToString() == string.Empty)
                    {
                        string[] strUserIdArr;
                        // Without '@' the text is split on '(' and the first piece is used; with
                        // '@' it is split on ';'. Example: "USER1(First);USER2(Second)" gives
                        // "USER1". The piece is uppercased and not trimmed.
                        if (!txtTo.Text.Contains("@"))
                        {
                            strUserIdArr = txtTo.Text.ToUpper().Split(new char[] { '(' }, StringSplitOptions.RemoveEmptyEntries);
                        }
                        else
                        {
                            strUserIdArr = txtTo.Text.ToUpper().Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                        }
                        if (strUserIdArr.Length > 0)
                        {
                            drArr2[0]["DEFAULT_VALUE"] = strUserIdArr[0].ToString();
                            DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_REQUIRED'");
                            if (dr.Length > 0)
                            {
                                dr[0]["DEFAULT_VALUE"] = "Yes";
                                dr[0]["DEFAULT_VALUE_INTERNAL"] = 1;
                            }
                        }
                    }
                }
                // The expected-from and reply-required edits are committed, so they do not stay as
                // pending changes.
                oDsCorrespondenceProperties.AcceptChanges();
                txtTo.ForeColor = Color.Black;
                txtTo.Font = new Font("Tahoma", 8f, FontStyle.Regular);
            }
            catch (Exception Ex)
            {
                // The displayed text starts with a message fetched by key and ends with the
                // exception text; an empty exception message skips the box but is still logged.
                if (Ex.Message.Length > 0) System.Windows.Forms.MessageBox.Show(WMsg.MsgManager.GetMessage("M_1717") + Ex.Message, oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                try { oTools.ErrorLog(Ex.ToString(), Ex.Message, "txtToUser_Validating", this.Name, " Workflow"); }
                catch { }
            }
            finally
            {
                oMTools = null;
            }
        }
        /// <summary>
        /// If the box text equals its Tag, it is treated as the hint: the box is cleared, the Tag
        /// is dropped and normal styling is restored. The cast requires the sender to be a
        /// RichTextBox; any exception is logged.
        /// </summary>
        void txtTo_Click(object sender, EventArgs e)
        {
            try
            {
                RichTextBox rt = (RichTextBox)sender;
                string sAutoTexts = rt.Text;
                if (sAutoTexts == txtTo.Tag.ToString())
                {
                    txtTo.Text = string.Empty;
                    txtTo.Tag = null;
                    txtTo.Font = new System.Drawing.Font("Tahoma", 8f, FontStyle.Regular);
                    txtTo.ForeColor = Color.Black;
                }
            }
            catch (Exception Ex)
            {
                try { oTools.ErrorLog(Ex.ToString(), Ex.Message, "txtToUser_Click ", this.Name, " Workflow"); }
                catch { }
            }

        }
        /// <summary>
        /// If Cc has been validated and is still empty, RunningTextToCcUser is called with (false,
        /// 0, 1). When the To text contains either of two captions fetched by key, it is cleared
        /// and given normal styling.
        /// </summary>
        void txtTo_Enter(object sender, EventArgs e)
        {
            try
            {
                if (bCheckCc && txtcC.Text.Equals(string.Empty))
                    RunningTextToCcUser(false, 0, 1);
                // TextChanged is detached while the hint is cleared so the resize logic does not
                // run on this change. The finally block reattaches it even if clearing throws.
                txtTo.TextChanged -= new EventHandler(txtTo_TextChanged);
                if (txtTo.Text.Contains(WMsg.MsgManager.GetCaptions("M_8509")) || txtTo.Text.Contains(WMsg.MsgManager.GetCaptions("M_8510")))
                {
                    txtTo.Text = string.Empty;
                    txtTo.ForeColor = Color.Black;
                    txtTo.Font = new System.Drawing.Font("Tahoma", 8f, FontStyle.Regular);
                }
            }
            catch
            {
            }
            finally
            {
                txtTo.TextChanged += new EventHandler(txtTo_TextChanged);
            }

        }
        /// <summary>
        /// Past 140 characters the box becomes multiline with a vertical scrollbar. Its height is
        /// doubled only while under 40, so a 20-pixel box grows to 40 once and then stays. btnCc is
        /// aligned to the box's top.
        /// </summary>
        void txtTo_TextChanged(object sender, EventArgs e)
        {
            try
            {
                if (txtTo.Text.Length > 140)
                {
                    txtTo.Multiline = true;
                    txtTo.ScrollBars = RichTextBoxScrollBars.Vertical;
                    if (txtTo.Height < 40)
                    {
                        txtTo.Height += txtTo.Height;
                        btnCc.Top = txtTo.Top;
                    }
                }
            }
            catch (Exception Ex)
            {
                try { oTools.ErrorLog(Ex.ToString(), Ex.Message, "bbiResponseMoreInfo_ItemClick", this.Name, " Document"); }
                catch { }
            }

        }
        #endregion
        #region C C user(s)
        /// <summary>
        /// The same growth rule as the To box: past 140 characters, a 22-pixel Cc box becomes 44
        /// and stops growing, with btnCc moved to its top.
        /// </summary>
        void txtcC_TextChanged(object sender, EventArgs e)
        {
            try
            {
                if (txtcC.Text.Length > 140)
                {
                    txtcC.Multiline = true;
                    txtcC.ScrollBars = RichTextBoxScrollBars.Vertical;
                    if (txtcC.Height < 40)
                    {
                        txtcC.Height += txtcC.Height;
                        btnCc.Top = txtcC.Top;
                    }
                }
            }
            catch (Exception Ex)
            {
                try { oTools.ErrorLog(Ex.ToString(), Ex.Message, "bbiResponseMoreInfo_ItemClick", this.Name, " Document"); }
                catch { }
            }
        }
        /// <summary>
        /// Validates the Cc text on its own and keeps only CC=1 rows. It does not touch the reply
        /// properties, and on an empty result it returns without changing oDsCC.
        /// </summary>
        void txtcC_Validating(object sender, CancelEventArgs e)
        {
            DataSet oDsUserMailIds = new DataSet();
            Utilities.MailTools oMTools = new Utilities.MailTools(ref oTools);
            try
            {
                bCheckCc = true;
                if (oMTools.ValidateLoginAndMailId(ref oDsUserMailIds, "", txtcC.Text, "", true, false, true, ref sErr) != 1)
                {
                    if (sErr.Length > 0)
                    {
                        return;
                    }

                }
                if (oDsUserMailIds == null || oDsUserMailIds.Tables.Count == 0 || oDsUserMailIds.Tables[0].Rows.Count == 0)
                    return;

                // No copy is made here, so oDsCC is the same DataSet object as the validation
                // result, and the table swap below changes that object.
                oDsCC = oDsUserMailIds;
                string filterCriteria = string.Empty;
                int tobeRowCnt = oDsCC.Tables[0].Rows.Count;
                oDsCC.Tables[0].DefaultView.RowFilter = "CC=1";
                DataView dv = oDsCC.Tables[0].DefaultView;
                DataTable dt = dv.ToTable();
                int toRowCnt = dt.Rows.Count;
                // The same table-replacement scheme as in To validation, keeping any second table
                // in position 1.
                if (toRowCnt < tobeRowCnt)
                {
                    if (oDsCC.Tables.Count == 2)
                    {
                        DataTable dtt = oDsCC.Tables[1].Copy();
                        oDsCC.Tables.Remove(oDsCC.Tables[0]);
                        oDsCC.Tables.Remove(oDsCC.Tables[0]);
                        oDsCC.AcceptChanges();
                        oDsCC.Tables.Add(dt);
                        oDsCC.Tables.Add(dtt);
                        oDsCC.AcceptChanges();
                    }
                    else if (oDsCC.Tables.Count == 1)
                    {
                        oDsCC.Tables.Remove(oDsCC.Tables[0]);
                        oDsCC.AcceptChanges();
                        oDsCC.Tables.Add(dt);
                        oDsCC.AcceptChanges();
                    }
                }
                txtcC.ForeColor = Color.Black;
                txtcC.Font = new Font("Tahoma", 8f, FontStyle.Regular);
            }
            catch (Exception Ex)
            {
                if (Ex.Message.Length > 0) System.Windows.Forms.MessageBox.Show(WMsg.MsgManager.GetMessage("M_1717") + Ex.Message, oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);

                try { oTools.ErrorLog(Ex.ToString(), Ex.Message, "txtCcUser_Validating", this.Name, " Workflow"); }
                catch { }
            }
            finally
            {

                oMTools = null;
            }
        }
        /// <summary>
        /// Mirrors txtTo_Enter. If To has been validated and is empty, RunningTextToCcUser is
        /// called with (false, 1, 0); a caption fetched by key is cleared with TextChanged
        /// detached, and reattached in finally.
        /// </summary>
        void txtcC_Enter(object sender, EventArgs e)
        {
            try
            {
                if (bCheckToUser && txtTo.Text.Equals(string.Empty))
                    RunningTextToCcUser(false, 1, 0);
                txtcC.TextChanged -= new EventHandler(txtcC_TextChanged);
                if (txtcC.Text.Contains(WMsg.MsgManager.GetCaptions("M_8510")))
                {
                    txtcC.Text = string.Empty;
                    txtcC.ForeColor = Color.Black;
                    txtcC.Font = new System.Drawing.Font("Tahoma", 8f, FontStyle.Regular);
                }
            }
            catch
            {
            }
            finally
            {
                txtcC.TextChanged += new EventHandler(txtcC_TextChanged);
            }

        }
        /// <summary>
        /// Same hint-clearing rule as txtTo_Click: text equal to the Tag clears the box, drops the
        /// Tag and restores normal styling.
        /// </summary>
        void txtcC_Click(object sender, EventArgs e)
        {
            try
            {
                RichTextBox rt = (RichTextBox)sender;
                string sAutoTexts = rt.Text;
                if (sAutoTexts == txtcC.Tag.ToString())
                {
                    txtcC.Text = string.Empty;
                    txtcC.Tag = null;
                    txtcC.Font = new System.Drawing.Font("Tahoma", 8f, FontStyle.Regular);
                    txtcC.ForeColor = Color.Black;
                }
            }
            catch (Exception Ex)
            {
                try { oTools.ErrorLog(Ex.ToString(), Ex.Message, "txtcC_KeyPress ", this.Name, " Workflow"); }
                catch { }
            }

        }
        #endregion
        void tsmbFileFromDisk_Click(object sender, EventArgs e)
        {
            AttachFromDisk();
        }
        void tsmsbWrenchDocument_Click(object sender, EventArgs e)
        {
            WrenchDocument();
        }
        void tsmbNewDocument_Click(object sender, EventArgs e)
        {
            AddNewDocument();
        }
        void tsbView_Click(object sender, EventArgs e)
        {
            ViewAttachment();
        }
        /// <summary>
        /// Delete and Detach both call RemoveAttachment.
        /// </summary>
        void tsbDelete_Click(object sender, EventArgs e)
        {
            RemoveAttachment();
        }
        void tsbDetach_Click(object sender, EventArgs e)
        {
            RemoveAttachment();
        }
        
        /// <summary>
        /// To attach from disk, wrench document and compose document based on selection
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tsmsbNewItems_ButtonClick(object sender, EventArgs e)
        {
            // The cached CORR_ATTACH_TYPE picks the action: 0 attaches from disk, 1 runs
            // WrenchDocument, 2 adds a new document, and any other value does nothing. The value
            // starts at 0, so if the lookup leaves it unchanged, attach-from-disk runs.
            int iNewItemType = 0;
            try
            {
                GetUserCacheSettings("CORR_ATTACH_TYPE", ref iNewItemType);
                if (iNewItemType == 0) AttachFromDisk();
                if (iNewItemType == 1) WrenchDocument();
                if (iNewItemType == 2) AddNewDocument();
            }
            catch (Exception ex)
            {
                try { oTools.ErrorLog(ex.ToString(), ex.Message, "GetUserCacheSettings", this.Name, "Correspondence"); }
                catch { }
            }
        }
        /// <summary>
        /// Entering the subject box runs MapDescription each time it gains focus.
        /// </summary>
        void txtSubject_Enter(object sender, EventArgs e)
        {
            MapDescription();
        }

        #endregion
    }
}
