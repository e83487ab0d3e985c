/*
 * Fills in the new-correspondence form when replying to or forwarding an existing document, and
 * handles the To and Cc recipient boxes, the template list and the user's signature. OnReply and
 * OnForward both load the parent document into the shared oDocDetails through DocumentTools. They
 * derive the subject and recipients, copy order and reference values into
 * oDsCorrespondenceProperties, download linked files, and pass the parent's header fields to
 * HandleHtmlEditor to build the quoted body. The recipient boxes share a placeholder convention:
 * an empty box shows gray italic prompt text, and its Tag holds the same text. FillToUser and
 * FillCcUser check that Tag, clear the prompt, and append semicolon-separated "LOGIN(USER NAME)"
 * entries. GetTemplateDetails binds the template combo box, and GetSignatureTemplate reads the
 * user's signature HTML for the current mode into a byte array.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Resources;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using DevExpress.XtraNavBar;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using System.IO;
using System.Web.UI;
using System.Web.UI.HtmlControls;

using WMsg;
using Shared;
using Utilities;
using CustomizedControls;
using FileManager;
using HtmlAgilityPack;
using DevExpress.XtraRichEdit;
using DevExpress.XtraRichEdit.API.Native;
using DevExpress.XtraRichEdit.Layout;
using System.Data.SqlClient;

using prg1 = MailBee.Mime;


namespace Correspondence
{
    public partial class frmNewCorrespondence : System.Windows.Forms.Form
    {
        #region Events
        /// <summary>
        /// Prepares the form for a reply or a reply-all, chosen by bReply or bReplyAll, from the
        /// document iParent_Doc_id. Any exception, including a failed load or download, is logged
        /// and swallowed, so the form can be left partly filled. sErr is a by-value parameter, so
        /// error text written through the ref calls stays local and never reaches the caller.
        /// </summary>
        private void OnReply(string sErr)
        {
            String sDocSubject = string.Empty;
            string sTo = string.Empty;
            string sCc = string.Empty;
            string sFrom = string.Empty;
            string sMailReceiptDate = string.Empty;
            string sModifyCc = string.Empty;
            string sModifyTo = string.Empty;
            string[] sTables = new string[1];
            int Status = -1;
            string sLogin_From = string.Empty;
            string sUserName_From = string.Empty;
            DataSet ds_From = new DataSet();
            try
            {
                Document.DocumentTools oDocTools = new Document.DocumentTools(ref oTools);
                oDocTools.bFromDocDetailsLoad = true;
                // A return value of zero or less counts as failure, and the sErr text it produced
                // becomes the logged exception message.
                iRet = oDocTools.DocumentDetailsLoad(iParent_Doc_id, ref oDocDetails, ref sErr);
                if (iRet <= 0)
                    throw new Exception(sErr);
                // With no detail row the method returns silently, so the following check always
                // holds and the rest runs only when row 0 exists.
                if (oDocDetails == null || oDocDetails.Tables.Count == 0 || oDocDetails.Tables[0].Rows.Count == 0)
                    return;
                if (oDocDetails != null && oDocDetails.Tables.Count > 0 && oDocDetails.Tables[0].Rows.Count > 0)
                {
                    string sParent_Doc_no = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();
                    sParentDocNo = sParent_Doc_no;
                    sDocSubject = txtSubject.Text = (oDocDetails.Tables[0].Rows[0]["DOC_DESCRIPTION"].ToString()).Trim();                   
                    // Adds "Re: " unless the trimmed description already starts with "RE:" in any
                    // letter case. For example, "re: budget" is kept as it is and "Budget" becomes
                    // "Re: Budget". The length test keeps Substring(0, 3) from running on text
                    // shorter than three characters, so "ab" becomes "Re: ab". The prefix is
                    // joined to the untrimmed description.
                    if (txtSubject.Text.Length <= 2 || !txtSubject.Text.Substring(0, 3).ToUpper().Equals("RE:"))
                    {
                        txtSubject.Text = "Re: " + oDocDetails.Tables[0].Rows[0]["DOC_DESCRIPTION"].ToString();
                    }
                    // When ORDER_ID is empty or not numeric, TryParse sets iOrder_id to 0.
                    Int32.TryParse(oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString(), out this.iOrder_id);

                    sOrderNo = oDocDetails.Tables[0].Rows[0]["ORDER_NO"].ToString();                  
                    // From here sDocSubject holds MAIL_SUBJECT, and that value goes to
                    // HandleHtmlEditor; the trimmed description above only feeds txtSubject.
                    sDocSubject = oDocDetails.Tables[0].Rows[0]["MAIL_SUBJECT"].ToString();
                    // For a plain reply, To becomes just the parent's sender as "LOGIN(USER
                    // NAME)", and only if MAIL_FROM matches a USER_MSTR login. With no match txtTo
                    // stays empty and gets the placeholder further down.
                    if (bReply)
                    {
                        txtTo.Text = string.Empty;
                        if (oDocDetails.Tables[0].Rows[0]["MAIL_FROM"].ToString().Trim().Length > 0)
                        {
                            // Each sTables entry is a query prefixed with "*,", and GetData
                            // returns one result table per entry. MAIL_FROM goes through
                            // CompileSQL before it is placed inside the N'...' literal.
                            sTables[0] = "*,SELECT LOGIN_NAME,USER_NAME FROM USER_MSTR WHERE LOGIN_NAME=N'" + oTools.CompileSQL(oDocDetails.Tables[0].Rows[0]["MAIL_FROM"].ToString()) + "'";
                            iRet = oTools.GetData(oTools.Native, sTables, ref ds_From, ref sErr);
                            if (iRet == 1 && ds_From != null && ds_From.Tables.Count > 0 && ds_From.Tables[0].Rows.Count > 0)
                            {
                                sLogin_From = ds_From.Tables[0].Rows[0]["LOGIN_NAME"].ToString();
                                sUserName_From = ds_From.Tables[0].Rows[0]["USER_NAME"].ToString();
                                if (sLogin_From.Length > 0 && sUserName_From.Length > 0)
                                {
                                    string sLogin_UserName_From = sLogin_From + "(" + sUserName_From + ")";
                                    // In this branch sTo starts empty, so the split yields nothing
                                    // and sTo becomes ";LOGIN(USER NAME);". sTo is overwritten
                                    // with MAIL_TO further down, so only txtTo carries the result.
                                    string[] sValue = sTo.Trim().Split(new char[1] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                                    sValue = sValue.Where(s => s.Trim() != sLogin_UserName_From).ToArray();
                                    sTo = string.Join(";", sValue.ToArray());

                                    sTo = sTo + ";" + sLogin_UserName_From + ";";
                                    txtTo.Text += sLogin_UserName_From;
                                    
                                }

                            }
                        }
                    }
                    else if (bReplyAll)
                    {
                        // Reply-all builds To as the sender followed by the parent's MAIL_TO, and
                        // Cc from MAIL_CC. It then drops the current user's login from both lists.
                        sFrom = oDocDetails.Tables[0].Rows[0]["MAIL_FROM"].ToString();
                        sCc = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                        sTo = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                        if (sTo != null && sTo.Length > 0)
                        {
                            sTo = string.Empty;
                            sTo = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString().Trim();
                            if (sFrom != null && sFrom.Length > 0)
                            {
                                // The sender is looked up only when MAIL_TO is non-empty. Any
                                // existing copy of the sender's entry is removed and the entry is
                                // put first. For example, MAIL_TO "b(B);a(A)" with sender a gives
                                // "a(A);b(B);".
                                sTables[0] = "*, SELECT LOGIN_NAME,USER_NAME FROM USER_MSTR WHERE LOGIN_NAME = N'" + oTools.CompileSQL(sFrom) + "'";
                                Status = oTools.GetData(oTools.Native, sTables, ref ds_From, ref sErr);
                                if (Status == 1 && ds_From != null && ds_From.Tables.Count > 0 && ds_From.Tables[0].Rows.Count > 0)
                                {
                                    sLogin_From = ds_From.Tables[0].Rows[0]["LOGIN_NAME"].ToString();
                                    sUserName_From = ds_From.Tables[0].Rows[0]["USER_NAME"].ToString();
                                    if (sLogin_From.Length > 0 && sUserName_From.Length > 0)
                                    {
                                        string sLogin_UserName_From = sLogin_From + "(" + sUserName_From + ")";
                                        string[] sValue = sTo.Trim().Split(new char[1] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                                        sValue = sValue.Where(s => s.Trim() != sLogin_UserName_From).ToArray();
                                        sTo = string.Join(";", sValue.ToArray());

                                        sTo = sLogin_UserName_From + ";" + sTo + ";";                                        
                                    }
                                }
                            }
                        }
                        if (sCc != null && sCc.Length > 0)
                        {
                            sCc = string.Empty;
                            sCc = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString().Trim();
                        }
                        // Filtering compares whole trimmed entries to this login text, so it
                        // removes only an entry that is exactly that text.
                        string sLogin_UserName = oTools.LoginName;

                        if(sTo != null && sTo.Length > 0)
                        {
                            string[] sValues = sTo.Trim().Split(new char[1] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                            sValues = sValues.Where(s => s.Trim() != sLogin_UserName).ToArray();
                            sModifyTo = string.Join(";", sValues.ToArray());
                        }
                        if (sCc != null && sCc.Length > 0)
                        {
                            string[] sValues = sCc.Trim().Split(new char[1] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                            sValues = sValues.Where(s => s.Trim() != sLogin_UserName).ToArray();
                            sModifyCc = string.Join(";", sValues.ToArray());
                        }
                                               
                        txtTo.Text = string.Empty;
                        txtcC.Text = string.Empty;
                        // If filtering leaves To or Cc empty, for example when To held only the
                        // current user, the box shows the raw parent value instead of being blank.
                        if(sModifyTo != null && sModifyTo.Length > 0)
                        {
                            txtTo.Text = sModifyTo ;
                        }
                        else
                        {
                            txtTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                        }
                        if(sModifyCc != null && sModifyCc.Length > 0)
                        {
                            txtcC.Text = sModifyCc ;
                        }
                        else
                        {
                            txtcC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                        }
                        
                    }
                    // The raw header fields are re-read from the parent after either branch. They
                    // are used only for the quoted header passed to HandleHtmlEditor, not for the
                    // recipient boxes.
                    sFrom = oDocDetails.Tables[0].Rows[0]["MAIL_FROM"].ToString();
                    sCc = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                    sTo = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                    sMailReceiptDate = oDocDetails.Tables[0].Rows[0]["MAIL_RECEIPT_DATE"].ToString();
                   
                    // Calls the To box's validation handler directly, passing null sender and null
                    // event args.
                    txtTo_Validating(null, null);                  
                    
                    // LInkedFilesDownload reports failure through sErr. Non-empty text jumps to
                    // the catch block, which skips the editor, the property prefill and the
                    // placeholder setup.
                    LInkedFilesDownload(ref sErr);
                    if (sErr != null)
                        if (sErr.Length > 0)
                            throw new Exception(sErr);                 

                    // sParentContent is used as it stands; OnForward instead captures
                    // htmlMessage.Html into it just before this call.
                    HandleHtmlEditor(true, sParentContent, sDocSubject, sFrom, sTo, sCc, sMailReceiptDate, sParent_Doc_no);
                    SetReplyGenealogy();
                    this.txtTo.ForeColor = System.Drawing.Color.Black;
                    this.txtTo.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);

                    this.txtcC.ForeColor = System.Drawing.Color.Black;
                    this.txtcC.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);

                    // Prefills property rows found by FIELD_NAME. ORDER_ID gets the parent's order
                    // id and number, CORRESPONDENCE_REF_NO gets the parent's id and number, and
                    // DOC_DESCRIPTION gets the final subject. Missing rows are skipped.
                    if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0)
                    {
                        DataRow[] drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                        if (drRows.Length != 0)
                        {
                            drRows[0]["DEFAULT_VALUE_INTERNAL"] = this.iOrder_id;
                            drRows[0]["DEFAULT_VALUE"] = sOrderNo;                            
                        }

                        drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CORRESPONDENCE_REF_NO'");
                        if (drRows.Length != 0)
                        {
                            drRows[0]["DEFAULT_VALUE_INTERNAL"] = iParent_Doc_id;
                            drRows[0]["DEFAULT_VALUE"] = sParent_Doc_no;
                        }

                        drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_DESCRIPTION'");
                        if (drRows.Length != 0)
                        {
                            drRows[0]["DEFAULT_VALUE"] = txtSubject.Text;                            
                        }                        

                        // AcceptChanges makes these prefilled values the unchanged baseline, so
                        // they no longer carry a Modified row state.
                        oDsCorrespondenceProperties.AcceptChanges();
                    }
                    // An empty To box gets the gray italic prompt. Its Tag is set to the same text
                    // so FillToUser can recognise and clear it. Cc is handled the same way below.
                    if (txtTo.Text == string.Empty || txtTo.Text == "Type User(s) for Action here.")
                    {
                        txtTo.Font = new Font("Tahama", 8, FontStyle.Italic);//Tahama,8pt,style=Italic
                        this.txtTo.ForeColor = System.Drawing.Color.Gray;
                        txtTo.Text = "Type User(s) for Action here.";
                        txtTo.Tag = "Type User(s) for Action here.";
                    }
                    
                    if (txtcC.Text == string.Empty || txtcC.Text == "Type User(s) for Information here.")
                    {
                        txtcC.Font = new Font("Tahama", 8, FontStyle.Italic);//Tahama,8pt,style=Italic
                        this.txtcC.ForeColor = System.Drawing.Color.Gray;
                        txtcC.Text = "Type User(s) for Information here.";
                        txtcC.Tag = "Type User(s) for Information here.";
                    }                   
                   
                }
            }
            catch (Exception ex)
            {
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, " OnReply ", this.Name, " Correspondence");
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Prepares a forward of iParent_Doc_id. Unlike OnReply it returns errors as text instead
        /// of logging them. A missing detail row raises "Failed to get correspondence details.",
        /// and any exception's message becomes the return value. On success it returns sErr as it
        /// stands after the load and download calls.
        /// </summary>
        private string OnForward(string sErr)
        {
            int iFileID = 0;
            string sDocSubject = string.Empty;
            string sFrom = string.Empty;
            string sTo = string.Empty;
            string sCc = string.Empty;
            string sMailReceiptDate = string.Empty;
            try
            {
            Document.DocumentTools oDocTools = new Document.DocumentTools(ref oTools);
            oDocTools.bFromDocDetailsLoad = true;
            iRet = oDocTools.DocumentDetailsLoad(iParent_Doc_id, ref oDocDetails, ref sErr);
            if (iRet <= 0)
                throw new Exception(sErr);
            if (oDocDetails == null || oDocDetails.Tables.Count == 0 || oDocDetails.Tables[0].Rows.Count == 0)
                throw new Exception("Failed to get correspondence details.");
            if (oDocDetails != null && oDocDetails.Tables.Count > 0 && oDocDetails.Tables[0].Rows.Count > 0)
            {
                string sParent_Doc_no = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();
                // The "FW: " prefix is always added, even when the description already starts with
                // it.
                txtSubject.Text = "FW: " + oDocDetails.Tables[0].Rows[0]["DOC_DESCRIPTION"].ToString();

                Int32.TryParse(oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString(), out this.iOrder_id);

                sDocSubject = oDocDetails.Tables[0].Rows[0]["MAIL_SUBJECT"].ToString();
                Int32.TryParse(oDocDetails.Tables[0].Rows[0]["FILE_ID"].ToString(), out iFileID);

                int DOC_RECORD_REV_NO = 0;
                Int32.TryParse(oDocDetails.Tables[0].Rows[0]["VERSION_NO"].ToString(), out DOC_RECORD_REV_NO);

                int INT_REV_NO = 0;
                Int32.TryParse(oDocDetails.Tables[0].Rows[0]["INT_REV_NO"].ToString(), out INT_REV_NO);


                sFrom = oDocDetails.Tables[0].Rows[0]["MAIL_FROM"].ToString();
                sCc = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                sTo = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                sMailReceiptDate = oDocDetails.Tables[0].Rows[0]["MAIL_RECEIPT_DATE"].ToString();

                // CreateAttachmentDataset fills oDsAttachments; when it has rows, the attachment
                // panel (Panel1 of splitContainer2) is expanded.
                CreateAttachmentDataset();
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    splitContainer2.Panel1Collapsed = false;
                }

                // Properties are prefilled only when the parent has a positive order id, but
                // AcceptChanges runs either way.
                if (iOrder_id > 0)
                {
                    // Here the order values are copied as text straight from the detail row,
                    // whereas OnReply uses the parsed iOrder_id.
                    DataRow[] drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                    if (drRows.Length != 0)
                    {
                        drRows[0]["DEFAULT_VALUE"] = oDocDetails.Tables[0].Rows[0]["ORDER_NO"].ToString();
                        drRows[0]["DEFAULT_VALUE_INTERNAL"] = oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString();
                    }

                    drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CORRESPONDENCE_REF_NO'");
                    if (drRows.Length != 0)
                    {
                        drRows[0]["DEFAULT_VALUE_INTERNAL"] = iParent_Doc_id;
                        drRows[0]["DEFAULT_VALUE"] = sParent_Doc_no;
                    }

                    drRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_DESCRIPTION'");
                    if (drRows.Length != 0)
                    {
                        drRows[0]["DEFAULT_VALUE"] = txtSubject.Text;
                    }
                }
                oDsCorrespondenceProperties.AcceptChanges();

                // DocumentID holds the parent id only for the duration of LInkedFilesDownload. If
                // that download reports an error, the exception skips the reset to 0.
                DocumentID = iParent_Doc_id;
                LInkedFilesDownload(ref sErr);
                if (sErr != null)
                    if (sErr.Length > 0)
                        throw new Exception(sErr);
                DocumentID = 0;

                // The editor's current HTML is captured as the parent content before
                // HandleHtmlEditor rebuilds the body.
                sParentContent = htmlMessage.Html;
                HandleHtmlEditor(true, sParentContent, sDocSubject, sFrom, sTo, sCc, sMailReceiptDate, sParent_Doc_no);                

            }
            return sErr;
            }
            catch (Exception ex)
            {
                return sErr = ex.Message;
            }

        }

        /// <summary>
        /// Checks the recipient boxes. It resolves To and Cc into sToLoginNames and sCcLoginNames
        /// with Get_SendUsers_List, then checks both lists with ValidateLoginAndMailId. At the
        /// first failure that has an invalid caption it shows a warning listing those names and
        /// returns. Exceptions are swallowed.
        /// </summary>
        private void SelectUsers(int iTextType)
        {
            Search.CommomSearch oCommonSearch = new Search.CommomSearch(ref oTools);
            DataSet oDs = new DataSet();
            DataSet oDocsDs = new DataSet();
            MailTools oMailTools = new MailTools(ref oTools);
            sToLoginNames = string.Empty;
            sCcLoginNames = string.Empty;
            bool bResult = false;
            string sMessage = string.Empty;
            string sInValidCaption = string.Empty;
            // Each call creates a new CacheManager and replaces oDsToCopy with a copy of oDsTo,
            // before any check runs.
            oCacheManager = new CacheManager(ref oTools);
            oDsToCopy = new DataSet();
            oDsToCopy = oDsTo.Copy();
            
            try
            {
                //***To check for blank ctrl when clicking on other ctrl***//
                if (bCheckToUser == true && txtTo.Text.Equals(string.Empty))
                {
                    RunningTextToCcUser(false, 1, 0);
                }
                if (bCheckCc == true && txtcC.Text.Equals(string.Empty))
                {
                    RunningTextToCcUser(false, 0, 1);
                }
                //***END***//
                if (txtTo.Text.Length > 0)
                {                    
                    // A false result with no caption is not reported, and checking simply moves
                    // on.
                    bResult = Get_SendUsers_List(txtTo.Text, ref sToLoginNames, ref sInValidCaption);
                    if (bResult == false)
                    {
                        if (sInValidCaption.Length > 0)
                        {
                            MessageBox.Show(MsgManager.GetMessage("M_1614") + sInValidCaption, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                    }
                }
                if (txtcC.Text.Length > 0)
                {
                    bResult = Get_SendUsers_List(txtcC.Text, ref sCcLoginNames, ref sInValidCaption);
                    if (bResult == false)
                    {
                        if (sInValidCaption.Length > 0)
                        {
                            MessageBox.Show(MsgManager.GetMessage("M_1608") + sInValidCaption, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                    }
                }
                // Any result other than 1 stops here; the warning is shown only when there is
                // invalid text to list.
                if (oMailTools.ValidateLoginAndMailId(ref oDocsDs, sToLoginNames, sCcLoginNames, "", true, false, true, ref sInValidCaption) != 1)
                {
                    if (sInValidCaption.Length > 0)
                    {
                        MessageBox.Show(MsgManager.GetMessage("M_1613") + sInValidCaption, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                    else
                    {
                        return;
                    }
                }

            }
            catch
            {

            }
        }
        #endregion

        #region User-Defined

        /// <summary>
        /// Appends each distinct LOGIN_NAME and USER_NAME pair from the table to To as
        /// ";LOGIN(USER)". ToTable(true, ...) collapses duplicate pairs into one entry. Entries are
        /// added after any text already present. For example, an empty box with rows a and b gives
        /// "a(A);b(B)", and a box holding "x(X)" gives "x(X);a(A)". An empty table restores the
        /// placeholder instead.
        /// </summary>
        private void FillToUser(DataTable oDtToUser)
        {
            DataTable oDtToUserDistinct = new DataTable();
            try
            {
                oDtToUserDistinct = new DataView(oDtToUser).ToTable(true, "LOGIN_NAME", "USER_NAME");
                if (oDtToUserDistinct != null && oDtToUserDistinct.Rows.Count > 0)
                {
                    this.txtTo.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
                    this.txtTo.ForeColor = System.Drawing.Color.Black;
                    // The placeholder is recognised by its Tag, not its text; clearing the Tag
                    // marks the box as holding real entries.
                    if (txtTo.Tag != null && txtTo.Tag.ToString() == "Type User(s) for Action here.")
                    {                        
                        txtTo.Text = string.Empty;
                        txtTo.Tag = null;
                    }                    
                    foreach (DataRow dr in oDtToUserDistinct.Rows)
                    {
                        txtTo.Text = this.txtTo.Text + ";" + (dr["LOGIN_NAME"].ToString()).Trim() + "(" + (dr["USER_NAME"].ToString()).Trim() + ")";
                    }
                    // At least one entry has just been appended, so the text is non-empty and the
                    // one-character search is in range. Only a single leading semicolon is
                    // removed.
                    if (this.txtTo.Text.IndexOf(";", 0, 1) != -1)
                    {
                        this.txtTo.Text = this.txtTo.Text.Substring(1);
                    } 
                }
                else
                {                    
                    RunningTextToCcUser(false, 1, 0);
                }
            }
            finally
            {
                oDtToUserDistinct = null;
            }
        }

        /// <summary>
        /// Cc counterpart of FillToUser, with the same distinct-pair, append and leading-semicolon
        /// handling, using the Cc placeholder text.
        /// </summary>
        private void FillCcUser(DataTable oDtCcUser)
        {
            DataTable oDtCcUserDistinct = new DataTable();
            try
            {                
                oDtCcUserDistinct = new DataView(oDtCcUser).ToTable(true, "LOGIN_NAME", "USER_NAME");                
                if (oDtCcUserDistinct != null && oDtCcUserDistinct.Rows.Count > 0)
                {
                    if (txtcC.Tag != null && txtcC.Tag.ToString() == "Type User(s) for Information here.")
                    {                        
                        txtcC.Text = string.Empty;
                        txtcC.Tag = null;
                    }
                    this.txtcC.ForeColor = System.Drawing.Color.Black;
                    this.txtcC.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
                    foreach (DataRow dr in oDtCcUserDistinct.Rows)
                    {
                        txtcC.Text = txtcC.Text + ";" + (dr["LOGIN_NAME"].ToString()).Trim() + "(" + (dr["USER_NAME"].ToString()).Trim() + ")";
                    }
                    if (this.txtcC.Text.IndexOf(";", 0, 1) != -1)
                    {
                        this.txtcC.Text = this.txtcC.Text.Substring(1);
                    }
                }
                else
                {
                    RunningTextToCcUser(false, 0, 1);
                }
            }
            finally
            {
                oDtCcUserDistinct = null;
            }
        }

        /// <summary>
        /// Puts the gray italic prompt into each box that is enabled and empty or whitespace-only.
        /// It sets the Tag so the fill methods can later tell the prompt from real entries.
        /// </summary>
        private void RunningTextToCcUser(bool bFlag, int iToTxtBx, int iCcTxtBx)
        {
            bool bCheckTo = false;
            bool bCheckCc = false;
            try
            {

                if (txtTo.Text.Trim().Length == 0 && txtTo.Enabled == true)
                {
                    // The TextChanged handler is detached before the prompt is written, so that
                    // writing the prompt does not raise it. The finally block reattaches only the
                    // handlers detached here, so each box keeps a single subscription. Removal
                    // works because delegates to the same method compare equal.
                    txtTo.TextChanged -= new System.EventHandler(txtTo_TextChanged);
                    bCheckTo = true;
                    txtTo.Font = new Font("Tahama", 8, FontStyle.Italic);//Tahama,8pt,style=Italic
                    this.txtTo.ForeColor = System.Drawing.Color.Gray;
                    txtTo.Text = "Type User(s) for Action here.";
                    txtTo.Tag = "Type User(s) for Action here.";
                }
                if (txtcC.Text.Trim().Length == 0 && txtcC.Enabled == true)
                {
                    txtcC.TextChanged -= new System.EventHandler(txtcC_TextChanged);
                    bCheckCc = true;
                    txtcC.Font = new Font("Tahama", 8, FontStyle.Italic);//Tahama,8pt,style=Italic
                    this.txtcC.ForeColor = System.Drawing.Color.Gray;
                    txtcC.Text = "Type User(s) for Information here.";
                    txtcC.Tag = "Type User(s) for Information here.";
                }
                
            }
            catch (Exception ex)
            {
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "RunningTextToCcUser ", this.Name, " Workflow");
                }
                catch
                {
                }
            }
            finally
            {
                if (bCheckTo)
                {
                        txtTo.TextChanged += new System.EventHandler(txtTo_TextChanged);
                }
                if (bCheckCc)
                {
                        txtcC.TextChanged += new System.EventHandler(txtcC_TextChanged);
                }
            }
        }

        /// <summary>
        /// Returns 1 without changing iPriority or sErr.
        /// </summary>
        private int GetPriority(ref int iPriority, ref string sErr)
        {
            int iRet = 1;
            try
            {
                    iRet = 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
            }
            return iRet;
        }

        /// <summary>
        /// Loads templates for the order and iSelectedGenealogy into oDsTemplateInfo and binds them
        /// to cmbTemplates with a blank first row. It returns 1 on success and -1 when a genealogy
        /// or order is given but no template matches. It returns 0 after an error, which is logged
        /// and shown to the user.
        /// </summary>
        private int GetTemplateDetails(int iGenoKey, int iOrderID)
        {
            Document.DocumentTools oCorresTools = new Document.DocumentTools(ref oTools);
            DataRow[] dr = null;
            string sErr = string.Empty;
            string sFilterTemplateID = string.Empty;
            DataRow[] dr1 = null;
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            try
            {

                //--To get Current Order Search
                if (!(iOrderID > 0))
                    iOrderID = 0;

                oCorresTools.GetTemplatesInfoCorrespondence(iOrderID, iSelectedGenealogy, ref oDsTemplateInfo, ref sErr);
                if (iGenoKey > 0 || iOrderID > 0)
                {
                    if (oDsTemplateInfo != null && oDsTemplateInfo.Tables.Count > 0 && oDsTemplateInfo.Tables[0].Rows.Count > 0)
                    {
                        // Exact GENO_KEY and ORDER_ID matches come first. Otherwise it falls back
                        // to order-0 templates that are not "Other Project Dependent". For
                        // example, GENO_KEY 5 with order 12 and no exact rows uses the rows with
                        // GENO_KEY=5 and ORDER_ID=0, minus that type.
                        dr = oDsTemplateInfo.Tables[0].Select(" GENO_KEY=" + iGenoKey + " And ORDER_ID=" + iOrderID + "");

                        if (dr.Length == 0)
                        {
                            dr = oDsTemplateInfo.Tables[0].Select(" GENO_KEY=" + iGenoKey + " And ORDER_ID= 0 AND TEMPLATE_TYPE<>'Other Project Dependent'");
                        }
                        if (dr.Length != 0)
                        {
                            // The matches are copied into a cloned table first, because clearing
                            // the source table detaches the rows that Select returned. The copies
                            // are then imported back.
                            DataTable dtSelected = oDsTemplateInfo.Tables[0].Clone();
                            foreach (DataRow drSelected in dr)
                                dtSelected.ImportRow(drSelected);
                            oDsTemplateInfo.Tables[0].Rows.Clear();
                            for (int i = 0; i < dr.Length; i++)
                            {
                                oDsTemplateInfo.Tables[0].ImportRow(dtSelected.Rows[i]);
                            }
                            // A blank row at index 0 lets the combo show no choice, and its
                            // TEMPLATE_ID of -1 tells it apart from real templates.
                            DataRow drTempInfo = oDsTemplateInfo.Tables[0].NewRow();
                            drTempInfo["TEMPLATE_NAME"] = string.Empty;
                            drTempInfo["TEMPLATE_ID"] = -1;
                            oDsTemplateInfo.Tables[0].Rows.InsertAt(drTempInfo, 0);
                            cmbTemplates.DisplayMember = "TEMPLATE_NAME";
                            cmbTemplates.ValueMember = "TEMPLATE_ID";
                            cmbTemplates.DataSource = oDsTemplateInfo.Tables[0];
                        }
                        else
                        {
                            return -1;
                        }
                    }
                    else
                    {
                        return -1;
                    }
                }
                else
                {
                    //To get all templates except, current order templates.
                    if (oDsTemplateInfo != null && oDsTemplateInfo.Tables.Count > 0 && oDsTemplateInfo.Tables[0].Rows.Count > 0)
                    {
                        DataRow drTempInfo = oDsTemplateInfo.Tables[0].NewRow();
                        drTempInfo["TEMPLATE_NAME"] = string.Empty;
                        drTempInfo["TEMPLATE_ID"] = -1;
                        oDsTemplateInfo.Tables[0].Rows.InsertAt(drTempInfo, 0);
                        cmbTemplates.DisplayMember = "TEMPLATE_NAME";
                        cmbTemplates.ValueMember = "TEMPLATE_ID";
                        cmbTemplates.DataSource = oDsTemplateInfo.Tables[0];
                    }
                }
                return 1;
            }
            catch (Exception ex)
            {
                try
                {
                    // Errors are logged under the "showDocumentProperties" label.
                    oTools.ErrorLog(ex.ToString(), ex.Message, "showDocumentProperties", this.Name, "Correspondence");
                }
                catch
                {
                }
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return 0;
            }
            finally
            {
                // oDsTemplateInfo is cleared after binding. The combo still holds its DataTable as
                // DataSource, but the field is null for any later code.
                oCorresTools = null;
                oDsTemplateInfo = null;
                dr = null;
            }
        }

        /// <summary>
        /// Reads the user's signature HTML into bHtmlByte, choosing it by correspondence mode. Mode
        /// 1 is used with no parent, 2 for reply or reply-all, and 3 for forward, with mode 0
        /// queried in the same call as a fallback. bHtmlByte is left as it was when nothing is
        /// found or any error occurs, since exceptions are swallowed.
        /// </summary>
        private void GetSignatureTemplate(ref byte[] bHtmlByte)
        {
            string[] sTables = new string[2];
            int iFileID_Sign = 0;
            try
            {
                //-- To get Signature based on Mode
                string sErr = string.Empty;
                int Status;
                DataSet oDsFiles = new DataSet();
                string sLoginName = oTools.LoginName;

                if (iParent_Doc_id <= 0)
                {
                    sTables[0] = "*, SELECT TOP 1 CORR_MODE,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE=1 and LOGIN_NAME=N'" + oTools.CompileSQL(sLoginName) + "'";
                }
                else
                {
                    if (bReply || bReplyAll)
                    {
                        sTables[0] = "*, SELECT TOP 1 CORR_MODE,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE=2 and LOGIN_NAME=N'" + oTools.CompileSQL(sLoginName) + "'";
                    }
                    else if (bForward)
                    {
                        sTables[0] = "*, SELECT TOP 1 CORR_MODE,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE=3 and LOGIN_NAME=N'" + oTools.CompileSQL(sLoginName) + "'";
                    }
                }

                // The mode-0 row comes back as the second result table and is used only when the
                // mode-specific query returns no row.
                sTables[1] = "*, SELECT TOP 1 CORR_MODE,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE=" + 0 + " and LOGIN_NAME=N'" + oTools.CompileSQL(sLoginName) + "'";

                Status = oTools.GetData(oTools.Native, sTables, ref oDsFiles, ref sErr);
                if (Status <= 0)
                    return;

                if (oDsFiles == null || oDsFiles.Tables.Count == 0)
                {
                    return;
                }
                // Removing the empty first table makes the mode-0 result Tables[0]. For example,
                // with no mode-2 row and a mode-0 row with FILE_ID 40, file 40 is used. With
                // neither row the method returns without changes.
                if (oDsFiles.Tables[0].Rows.Count == 0 && oDsFiles.Tables[1].Rows.Count > 0)
                {
                    oDsFiles.Tables.Remove(oDsFiles.Tables[0]);
                }
                else if (oDsFiles.Tables[0].Rows.Count == 0 && oDsFiles.Tables[1].Rows.Count == 0)
                    return;
                Int32.TryParse(oDsFiles.Tables[0].Rows[0]["FILE_ID"].ToString(), out iFileID_Sign);
                    if (!Directory.Exists(oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\"))
                        Directory.CreateDirectory(oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\");
                    // Builds the target path as
                    // ApplicationPath\<login>_SignTemplates\<login>_<mode>.html. For login jdoe
                    // and mode 2 that gives ...\jdoe_SignTemplates\jdoe_2.html, so each mode has
                    // its own cached file.
                    string sTargetPath = oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\" + oTools.LoginName + "_" + oDsFiles.Tables[0].Rows[0]["CORR_MODE"].ToString() + ".html";
                    FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
                    // A Copy result other than 1 throws, and the empty catch ends the method with
                    // bHtmlByte unchanged.
                    if (oFileManager.Copy(iFileID_Sign, sTargetPath, ref sErr) != 1)
                    {
                        throw new Exception(sErr);
                    }
                    if (File.Exists(sTargetPath))
                    {
                        // The file is returned as raw bytes, with no text decoding done here.
                        bHtmlByte = File.ReadAllBytes(sTargetPath);
                    }
            }
            catch (Exception)
            {
            }
        }
        #endregion
    }
}
