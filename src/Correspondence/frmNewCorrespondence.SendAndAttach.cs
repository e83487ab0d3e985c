/*
 * Sends a correspondence and handles attaching files to it. SendCorrespondence checks the user's
 * external-mail setting, replaces the file, updates the document, and merges the To and CC
 * recipients into oDsTo. It then sends the main mail with the document's attachments and
 * references, and may send a notification mail built by SendNotificationMail. That notification
 * gets its view link from GetMailUrlString. AttachFromDisk checks the chosen files against
 * restricted types and size limits, then appends them to the form's shared oDsAttachments table,
 * which CreateAttachmentDataset builds. The methods share form state such as oTools, sErr, oDsTo,
 * oDsCC and iSelectedGenealogy.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Shared;
using Document;
using System.Linq;
using DevExpress.Utils.Text;
using DevExpress.Utils;
using System.IO;
using System.Web;
using System.Drawing.Imaging;
using DevExpress.XtraEditors;
using DevExpress.XtraRichEdit;
using CustomizedControls;
using Workflow;


namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        /// <summary>
        /// Returns 1 when the correspondence is sent. If ReplaceFile returns zero or less, that
        /// value is passed straight back. On any exception the error is logged, shown in a message
        /// box and -1 is returned. When oDsTo has no rows, the mail steps are skipped and 1 is
        /// still returned.
        /// </summary>
        private int SendCorrespondence()
        {
            Nucleus_GateWay.cWorkFlow oWork = new Nucleus_GateWay.cWorkFlow(ref oTools);
            DataSet oDs = new DataSet();
            NucleusEnumerators.ReturnCode_Nucleus retCode = (NucleusEnumerators.ReturnCode_Nucleus)(-1);
            NucleusEnumerators.SecurityAccess eSecurity = NucleusEnumerators.SecurityAccess.AllowNone;
            DocumentTools oDocumentTools = new DocumentTools(ref oTools);
            Nucleus_GateWay.cSecurity oSecurity = new Nucleus_GateWay.cSecurity(ref oTools);
            Workflow.cWorkFlow oWorkFlow = new Workflow.cWorkFlow(ref oTools);
            
            int iCount = 0;
            var sProjectNumber = string.Empty;          
            
            Utilities.MailTools oMailTools = new Utilities.MailTools(ref oTools);
            
            DataSet oDsAttachments = new DataSet();
            DataSet oDsDocProperties = new DataSet();

            DataSet oDsOrderNumber = null, oDsCCAndTogbMail = null;
            string[] sSQLQueryArr = new string[1];
            string[] sSQLQueryArrat = new string[1];
            DataSet dsCorrespoDel = new DataSet();
            int iDelCorrespondence = 0;
            // Both fields are set to 1 on every send. iReviewRelease is then passed to
            // UpdateDocCorres.
            iReviewRelease = 1;
            iReadUnread = 1;

            try
            {
                // Reads the user's ENABLE_EXT_MAIL setting for operation id 25. Operation id 25 is
                // also written into the notification's INPUT_MAIN row in SendNotificationMail.
                sSQLQueryArrat[0] = "*,Select ENABLE_EXT_MAIL  from MAIL_SETTINGS_USR where "
                                + "OPERATION_ID=" + 25
                                + " and LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "'";
                // A GetData result below 1 counts as failure. The error text in sErr becomes the
                // exception message, which the catch block shows to the user.
                if (oTools.GetData(oTools.Native, sSQLQueryArrat, ref dsCorrespoDel, ref sErr) < 1) throw new ApplicationException(sErr);
                if (dsCorrespoDel != null && dsCorrespoDel.Tables.Count > 0 && dsCorrespoDel.Tables[0].Rows.Count > 0)
                {
                    // A blank setting leaves iDelCorrespondence at 0. Only a value of exactly 1
                    // allows the notification mail further down.
                    if (dsCorrespoDel.Tables[0].Rows[0]["ENABLE_EXT_MAIL"].ToString() != "")
                    {
                        iDelCorrespondence = Convert.ToInt32(dsCorrespoDel.Tables[0].Rows[0]["ENABLE_EXT_MAIL"].ToString());
                    }
                }
                // Runs before ReplaceFile and UpdateDocCorres, so the document properties are
                // gathered into the form's variables before the file and document are changed.
                CollectDocPropertiesToCommonVariable();
                
                // The To and CC validation handlers are called directly, with null sender and null
                // arguments, before oDsTo and oDsCC are read below.
                txtTo_Validating(null, null);
                txtcC_Validating(null, null);

                // A result of zero or less ends the send at this point. It happens before the
                // document update and before any mail is sent.
                int resstatus = ReplaceFile();
                if (resstatus <= 0)
                    return resstatus;

                // A failed update throws before any mail goes out. The message in sErr reaches the
                // user through the catch block.
                if (UpdateDocCorres(iReviewRelease, ref sErr) <= 0) throw new Exception(sErr);

                //Merge To and CC as a single dataset
                if (oDsTo != null && oDsTo.Tables.Count > 0 && oDsTo.Tables[0].Rows.Count > 0)
                {
                    // CC rows are merged only when To already has rows. With CC recipients but no
                    // To recipients, the whole mail block is skipped.
                    if (oDsCC != null && oDsCC.Tables.Count > 0 && oDsCC.Tables[0].Rows.Count > 0)
                    {
                        // After the merge, one table holds both kinds of recipient, and its CC
                        // column (0 or 1) tells them apart. The later To and CC strings and the
                        // notification recipient lists all rely on that column.
                        oDsTo.Tables[0].Merge(oDsCC.Tables[0]);
                    }

                    string sErr1 = string.Empty;
                    // Only the ID, associated-attachment and reference properties are requested.
                    // The ASSO_ATTACHMENT and DOC_REFERENCES tables read below come from this
                    // request.
                    List<NucleusEnumerators.Document.DocumentProperties> oLIDocProperties = new List<NucleusEnumerators.Document.DocumentProperties>();
                    oLIDocProperties.Add(NucleusEnumerators.Document.DocumentProperties.ID);
                    oLIDocProperties.Add(NucleusEnumerators.Document.DocumentProperties.ASSO_ATTACHMENT);
                    oLIDocProperties.Add(NucleusEnumerators.Document.DocumentProperties.DOC_REFERENCES);

                    Nucleus_GateWay.cDocument oDoc = new Nucleus_GateWay.cDocument(ref oTools);
                    if (oDoc.GetDocumentDetails(iDocID, iRevId, oLIDocProperties, ref oDsDocProperties, ref sErr1) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                    {
                        throw new Exception(sErr1);
                    }

                    DataRow dr = null;
                    DataSet dsInternal = new DataSet();
                    // Builds the attachment list passed to SendMail and to the template generator.
                    // It has one row per associated attachment and per document reference, with
                    // file id, revision, original file name and a flag column set to 1.
                    dsInternal.Tables.Add();
                    dsInternal.Tables[0].Columns.Add("IDOC_ID", typeof(int));
                    dsInternal.Tables[0].Columns.Add("REV_NO", typeof(int));
                    dsInternal.Tables[0].Columns.Add("WRENCH_DOC", typeof(string));
                    dsInternal.Tables[0].Columns.Add("ORIGINAL_F_NAME", typeof(string));

                    // The table count must exceed 3 before ASSO_ATTACHMENT is read by name.
                    // References below need more than 7 tables.
                    if (oDsDocProperties != null
                        && oDsDocProperties.Tables.Count > 3
                        && oDsDocProperties.Tables["ASSO_ATTACHMENT"].Rows.Count > 0)
                    {
                        for (int i = 0; i < oDsDocProperties.Tables["ASSO_ATTACHMENT"].Rows.Count; i++)
                        {
                            dr = dsInternal.Tables[0].NewRow();
                            // FILE_ID and REV_NO_VALUE are converted to integers through
                            // oTools.ConvertToInt before they are stored in the integer columns.
                            dr["IDOC_ID"] = oTools.ConvertToInt(oDsDocProperties.Tables["ASSO_ATTACHMENT"].Rows[i]["FILE_ID"].ToString() ?? "0");
                            dr["REV_NO"] = oTools.ConvertToInt(oDsDocProperties.Tables["ASSO_ATTACHMENT"].Rows[i]["REV_NO_VALUE"].ToString());
                            dr["WRENCH_DOC"] = 1;
                            dr["ORIGINAL_F_NAME"] = oDsDocProperties.Tables["ASSO_ATTACHMENT"].Rows[i]["ORIGINAL_F_NAME"].ToString();
                            dsInternal.Tables[0].Rows.Add(dr);
                        }
                    }

                    // Works like the attachment loop above, so references and attachments end up
                    // together in the same dsInternal table.
                    if (oDsDocProperties != null
                        && oDsDocProperties.Tables.Count > 7
                        && oDsDocProperties.Tables["DOC_REFERENCES"].Rows.Count > 0)
                    {
                        for (int i = 0; i < oDsDocProperties.Tables["DOC_REFERENCES"].Rows.Count; i++)
                        {
                            dr = dsInternal.Tables[0].NewRow();
                            dr["IDOC_ID"] = oTools.ConvertToInt(oDsDocProperties.Tables["DOC_REFERENCES"].Rows[i]["FILE_ID"].ToString() ?? "0");
                            dr["REV_NO"] = oTools.ConvertToInt(oDsDocProperties.Tables["DOC_REFERENCES"].Rows[i]["REV_NO_VALUE"].ToString());
                            dr["WRENCH_DOC"] = 1;
                            dr["ORIGINAL_F_NAME"] = oDsDocProperties.Tables["DOC_REFERENCES"].Rows[i]["ORIGINAL_F_NAME"].ToString();
                            dsInternal.Tables[0].Rows.Add(dr);
                        }
                    }

                    DataSet oDsToInternalPowerUser = new DataSet();
                    DataSet oDsToExternalPowerUser = new DataSet();

                    // Clone copies only the schema of oDsTo. The two sets start empty with the
                    // same columns, so the copied fields below fit them.
                    oDsToInternalPowerUser = oDsTo.Clone();
                    oDsToExternalPowerUser = oDsTo.Clone();

                    // Rows with EXT_MAIL_ID 1 are copied into oDsToInternalPowerUser field by
                    // field. Rows with any other EXT_MAIL_ID value land in neither split set.
                    DataRow[] foundRowsToInternalPowerUser = oDsTo.Tables[0].Select("EXT_MAIL_ID=1");
                    if (foundRowsToInternalPowerUser.Length > 0)
                    {
                        for (int iExt = 0; iExt < foundRowsToInternalPowerUser.Length; iExt++)
                        {
                            DataRow drMail = oDsToInternalPowerUser.Tables[0].NewRow();
                            drMail["LOGIN_NAME"] = foundRowsToInternalPowerUser[iExt]["LOGIN_NAME"];
                            drMail["USER_NAME"] = foundRowsToInternalPowerUser[iExt]["USER_NAME"];
                            drMail["CC"] = foundRowsToInternalPowerUser[iExt]["CC"];
                            drMail["NO_OF_COPIES"] = foundRowsToInternalPowerUser[iExt]["NO_OF_COPIES"];
                            drMail["EXT_MAIL_ID"] = foundRowsToInternalPowerUser[iExt]["EXT_MAIL_ID"];
                            drMail["USER_SL_NO"] = foundRowsToInternalPowerUser[iExt]["USER_SL_NO"];
                            oDsToInternalPowerUser.Tables[0].Rows.Add(drMail);
                        }
                    }

                   
                    DataRow[] foundRowsToExternalPowerUser = oDsTo.Tables[0].Select("EXT_MAIL_ID=0");
                   
                    if (foundRowsToExternalPowerUser.Length > 0)
                    {
                        for (int iExt = 0; iExt < foundRowsToExternalPowerUser.Length; iExt++)
                        {
                            DataRow drMail = oDsToExternalPowerUser.Tables[0].NewRow();
                            drMail["LOGIN_NAME"] = foundRowsToExternalPowerUser[iExt]["LOGIN_NAME"];
                            drMail["USER_NAME"] = foundRowsToExternalPowerUser[iExt]["USER_NAME"];
                            drMail["CC"] = foundRowsToExternalPowerUser[iExt]["CC"];
                            drMail["NO_OF_COPIES"] = foundRowsToExternalPowerUser[iExt]["NO_OF_COPIES"];
                            drMail["EXT_MAIL_ID"] = foundRowsToExternalPowerUser[iExt]["EXT_MAIL_ID"];
                            drMail["USER_SL_NO"] = foundRowsToExternalPowerUser[iExt]["USER_SL_NO"];
                            oDsToExternalPowerUser.Tables[0].Rows.Add(drMail);
                        }
                    }
                    int iProjNumValueID = -1;
                    var iMailTemplateId = -1;
                    // iProjNumValueID stays -1 only when there are no document rows. int.TryParse
                    // sets it to 0 if GENO_KEY is present but not numeric.
                    if (oDsDocProperties != null && oDsDocProperties.Tables.Count > 0 && oDsDocProperties.Tables[0].Rows.Count > 0) int.TryParse(oDsDocProperties.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iProjNumValueID);
                    sSQLQueryArr[0] = "*, SELECT CORR_MAIL_TEMPLATE_ID FROM DP_LEVEL_DOC WHERE GENO_KEY = " + iProjNumValueID;
                    // Looks up the correspondence mail template for that GENO_KEY. Any GetData
                    // result below 1 aborts the send.
                    if (oTools.GetData(oTools.Native, sSQLQueryArr, ref oDsCCAndTogbMail, ref sErr) < 1) throw new ApplicationException(sErr);
                    if (oDsCCAndTogbMail != null && oDsCCAndTogbMail.Tables.Count > 0 && oDsCCAndTogbMail.Tables[0].Rows.Count > 0)
                    {
                        // A non-numeric template id becomes 0 through TryParse. Because only
                        // values above 0 count as a template, that case takes the untemplated
                        // branch.
                        if (oDsCCAndTogbMail.Tables[0].Rows[0]["CORR_MAIL_TEMPLATE_ID"].ToString() != "")
                        {
                            int.TryParse(oDsCCAndTogbMail.Tables[0].Rows[0]["CORR_MAIL_TEMPLATE_ID"].ToString(), out iMailTemplateId);
                        }
                    }
                    // The main mail goes to every merged To and CC recipient. Its body is the
                    // editor's HTML wrapped in html tags, and dsInternal supplies the attachments.
                    // Any result other than 1 throws.
                    if (oMailTools.SendMail(oTools.LoginName, oDsTo, txtSubject.Text.ToString(), "<html>" + htmlMessage.Html + "</html>", dsInternal, 
                        0, ((NucleusEnumerators.Nucleus_Objects)24).ToString(),
                        0, (Shared.Enumerators.Mail.ExternalMailList)3, ref sErr) != 1) throw new ApplicationException(sErr); 
                     // Joins the login names with CC 0 using commas; for example, "ann" and "bob"
                     // become "ann,bob". With no such rows, DefaultIfEmpty yields a single null,
                     // so sTo is null. Field<int> requires CC to be a non-null integer.
                     var sTo = oDsTo.Tables[0].AsEnumerable().Where(row => row.Field<int>("CC") == 0).Select(row => row["LOGIN_NAME"].ToString()).DefaultIfEmpty().Aggregate((s1, s2) => s1 + "," + s2);
                    var sCC = oDsTo.Tables[0].AsEnumerable().Where(row => row.Field<int>("CC") == 1).Select(row => row["LOGIN_NAME"].ToString()).DefaultIfEmpty().Aggregate((s1, s2) => s1 + "," + s2);
                    sSQLQueryArr = new string[1];
                    // Assumes the first property table has a row with ORDER_ID. The ORDER_NO it
                    // finds is shown as the project number in the notification details.
                    sSQLQueryArr[0] = "*, SELECT ORDER_NO FROM ORDER_MASTER WHERE ORDER_ID = " + oDsDocProperties.Tables[0].Rows[0]["ORDER_ID"].ToString();
                    if (oTools.GetData(oTools.Native, sSQLQueryArr, ref oDsOrderNumber, ref sErr) != 1) throw new ApplicationException(sErr);
                    if (oDsOrderNumber != null && oDsOrderNumber.Tables.Count > 0 && oDsOrderNumber.Tables[0].Rows.Count > 0) sProjectNumber = oDsOrderNumber.Tables[0].Rows[0]["ORDER_NO"].ToString();

                    string mailSubject = "";
                    string mailMessage = "";                    

                    // The notification is sent only when at least one To or CC name exists and the
                    // user's ENABLE_EXT_MAIL value is 1.
                    if ((sTo != null || sCC != null) && iDelCorrespondence == 1)
                    {
                        if (iMailTemplateId > 0)
                        {                          
                            // With a template, the subject and message are generated from it.
                            // SendNotificationMail uses them as they are, because iMailTemplateId
                            // is above 0.
                            oMailTools.GenerateMessageandSubjectforWrenchCorresMail(dsInternal, -1, DocumentID, iMailTemplateId, ref mailMessage, ref mailSubject, ref sErr);                           

                            if (SendNotificationMail(iMailTemplateId, DocumentID, Int32.Parse(oDsDocProperties.Tables[0].Rows[0]["GENO_KEY"].ToString()), sTo, sCC, sProjectNumber, sCORRESPONDENCEREFNUMBER,
                                mailSubject, oDsToExternalPowerUser, oDsToInternalPowerUser, mailMessage, ref sErr) != 1) throw new ApplicationException(sErr);
                        }
                        else
                        {
                            // Without a template, SendNotificationMail uses a fixed subject and
                            // its own HTML body. The subject and message passed here only fill the
                            // Subject row and the message span of that body.
                            if (SendNotificationMail(iMailTemplateId, DocumentID, Int32.Parse(oDsDocProperties.Tables[0].Rows[0]["GENO_KEY"].ToString()), sTo, sCC, sProjectNumber, sCORRESPONDENCEREFNUMBER,
                                    oTools.CompileSQL(txtSubject.Text), oDsToExternalPowerUser, oDsToInternalPowerUser, htmlMessage.Html, ref sErr) != 1) throw new ApplicationException(sErr);
                        }                       
                    }
                }

                // Reached after a successful send, and also when oDsTo had no rows and nothing was
                // mailed.
                return 1;
            }
            catch (System.Exception e)
            {
                // Logging is wrapped on its own, so a failure while logging does not stop the
                // message box or the -1 return.
                try
                {
                    oTools.ErrorLog(e.ToString(), e.Message, "txtToUser_Validating", this.Name, " Workflow");
                }
                catch { }

                // The message box is the only place the user sees the failure reason. Callers get
                // only -1.
                MessageBox.Show(e.Message, oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return -1;
            }
        }

        /// <summary>
        /// Returns 1 on success. On an exception it returns -1 and puts the message in sErr. When
        /// iGenoMailID is above 0, the supplied subject and message are sent as they are. Otherwise
        /// a fixed subject and a generated HTML body are used. The first dataset feeds internal
        /// recipients and the second feeds external ones.
        /// </summary>
        private int SendNotificationMail(int iGenoMailID, int iObjectId, int iGenoKey, string sToUsers, string sCCUsers, string sprojectNumber, string sCorrespondenceNo,
            string smailSubject, DataSet oDsTo, DataSet oDsToExternal, string sMailMessage, ref string sErr)
        {
            int retStatus = -1;
            try
            {
                string sMailSubject = string.Empty;
                string sMailMessages = string.Empty;
                string[] sQuery = new string[1];
                Nucleus_GateWay.cMail oMail = new Nucleus_GateWay.cMail(ref oTools);
                DataSet dsinputSchema = new DataSet();
                DataSet dsCurrSchema = new DataSet();

                string generatedMailMessage = String.Empty;
                string sMailUrl = String.Empty;

                sMailSubject = smailSubject;
                sMailMessages = sMailMessage;

                // The short intro line always starts the generated body, ahead of the optional
                // link and the details table.
                var mailBodyMessage = "<span style='font-family: tahoma,arial,helvetica,sans-serif; font-size: 9pt;color:black;'>" +
                           "You have received a wrench correspondence. &nbsp" +
                            "</span>";

                #region maildetail table
                // The details table holds sender, send time, To, CC, project number,
                // correspondence number and subject. The message follows it between two rules,
                // then a fixed footer. Values are inserted into the HTML unchanged.
                var mailDetails =
               @"
                    
                    <style>
                        .extr_mail_tble,.extn_mail_footer
                        {
                            border-collapse: collapse;
 
                        }
                        .extr_mail_tble tr,.extn_mail_footer tr
                        {
                            margin:0;
                            padding:0;
                        }
                        .extr_mail_tble td,.extn_mail_footer td
                        {
                            color: #000 !important;
                            font-size: 9pt;
                            font-family:arial;
                            vertical-align:top;
                            padding:2px;
                        }
                        .extr_mail_tble .caption
                        {
                            float:left;
                            width:150pt;

                        }
                        .extr_mail_tble .value
                        {
                            width:100%;
                        }
                        span p
                        {
                        margin:0;
                        }
                    </style>
                    <br/>
                    <table class='extr_mail_tble'>
                    <tr>
                    <td class='caption'><b>From</b></td>
                    <td class='colon'>:</td>
                    <td class='value'>" + oTools.UserName + @"</td>
                    </tr>
                    <tr>
                    <td class='caption'><b>Sent</b></td>
                    <td class='colon'>:</td>
                    <td  class='value'>" + DateTime.Now.ToString() + @"</td>
                    </tr>
                    <tr>
                    <td class='caption'><b>To</b></td>
                    <td class='colon'>:</td>
                    <td class='value'>" + sToUsers + @"</td>
                    </tr>
                    <tr>
                    <td class='caption'><b>Cc</b></td>
                    <td class='colon'>:</td>
                    <td class='value'>" + sCCUsers + @"</td>
                    </tr>
                    <tr>
                    <td class='caption'><b>Project Number</b></td>
                    <td class='colon'>:</td>
                    <td class='value'>" + sprojectNumber + @"</td>
                    </tr>
                    <tr>
                    <td class='caption'><b>Correspondence Number</b></td>
                    <td class='colon'>:</td>
                    <td class='value'>" + sCorrespondenceNo + @"</td>
                    </tr>
                    <tr>
                    <td class='caption'><b>Subject</b></td>
                    <td class='colon'>:</td>
                    <td class='value'>" + smailSubject + @"</td>
                    </tr>
                    </table>
                    <hr/>
                    <span style='font-family: tahoma,arial,helvetica,sans-serif; font-size: 10pt;color:black;'>" + sMailMessage + @"</span>
                    <hr/>
                    <table class='extn_mail_footer'>
                    <tr>
                    <td>This correspondence was generated from Wrench. Please do not reply to this mail.</td></tr></table>";
                #endregion maildetail table

                // A failed link lookup does not stop the mail: the body is then built without the
                // link. Any error text GetMailUrlString wrote into sErr stays there.
                if (GetMailUrlString(iObjectId, iGenoKey, "Click this link to view the correspondence", ref sMailUrl, ref sErr) == 1)
                {
                    generatedMailMessage = "<html>" + mailBodyMessage + sMailUrl + mailDetails + "</html>";
                }
                else
                {
                    generatedMailMessage = "<html>" + mailBodyMessage + mailDetails + "</html>";
                }
                // The SEND_EMAIL_MAIN schema provides the INPUT_MAIN and recipient tables filled
                // below. If it fails, the query texts are joined with newlines into the error.
                if (oMail.GetSchema(NucleusEnumerators.Mail.Operations.SEND_EMAIL_MAIN, ref dsinputSchema, ref sQuery) !=
                    NucleusEnumerators.ReturnCode_Nucleus.Success) throw new Exception(String.Join("\n", sQuery));

                // If the schema set comes back empty, nothing is queued, yet the method still
                // returns 1.
                if (dsinputSchema != null && dsinputSchema.Tables.Count > 0)
                {
                    //----MAIN----------
                    DataRow dr = dsinputSchema.Tables["INPUT_MAIN"].NewRow();
                    // PROCESS_ID 1 is used on the main row and on every recipient row.
                    dr["PROCESS_ID"] = 1;
                    // Example: template id 7 sends the caller's subject and message. Template id
                    // -1 sends "Correspondence Notification Mail" with generatedMailMessage.
                    if (iGenoMailID > 0)
                    {
                        dr["SUBJECT"] = sMailSubject;
                        dr["MESSAGE"] = sMailMessages;
                    }
                    else
                    {
                        dr["SUBJECT"] = "Correspondence Notification Mail";
                        dr["MESSAGE"] = generatedMailMessage;
                    }
                    dr["OBJECT_ID"] = iObjectId;
                    dr["OBJECT_TYPE"] = (NucleusEnumerators.Nucleus_Objects)19;
                    dr["PRIORITY"] = 0;
                    // This is the same operation id 25 used when reading the user's
                    // ENABLE_EXT_MAIL setting.
                    dr["OPERATION_ID"] = 25;

                    dsinputSchema.Tables["INPUT_MAIN"].Rows.Add(dr);

                    //--- Recipients Internal-------

                    for (int iRecpt = 0; iRecpt < oDsTo.Tables[0].Rows.Count; iRecpt++)
                    {
                        // Names containing "@" are skipped here, so only plain login names become
                        // internal recipients.
                        if (oDsTo.Tables[0].Rows[iRecpt]["LOGIN_NAME"].ToString().Contains("@"))
                            continue;

                        dr = dsinputSchema.Tables["INPUT_MAIL_RECIPIENTS_INTERNAL"].NewRow();
                        dr["PROCESS_ID"] = 1;
                        dr["LOGIN_NAME"] = oDsTo.Tables[0].Rows[iRecpt]["LOGIN_NAME"].ToString();
                        // CC "0" gives MAIL_MODE 0. Any other CC text, including 1, gives
                        // MAIL_MODE 1.
                        if (oDsTo.Tables[0].Rows[iRecpt]["CC"].ToString().Equals("0"))
                            dr["MAIL_MODE"] = 0;
                        else
                            dr["MAIL_MODE"] = 1;
                        dsinputSchema.Tables["INPUT_MAIL_RECIPIENTS_INTERNAL"].Rows.Add(dr);

                    }
                    //--- Recipients External-------
                    for (int iRecpt = 0; iRecpt < oDsToExternal.Tables[0].Rows.Count; iRecpt++)
                    {
                        // This loop keeps only names containing "@". They are stored as
                        // EXTERNAL_MAIL_ID with the same CC-to-MAIL_MODE mapping as above.
                        if (!oDsToExternal.Tables[0].Rows[iRecpt]["LOGIN_NAME"].ToString().Contains("@"))
                        {
                            continue;
                        }
                        dr = dsinputSchema.Tables["INPUT_MAIL_RECIPIENTS_EXTERNAL"].NewRow();
                        dr["PROCESS_ID"] = 1;
                        dr["EXTERNAL_MAIL_ID"] = oDsToExternal.Tables[0].Rows[iRecpt]["LOGIN_NAME"].ToString();
                        if (oDsToExternal.Tables[0].Rows[iRecpt]["CC"].ToString().Equals("0"))
                            dr["MAIL_MODE"] = 0;
                        else
                            dr["MAIL_MODE"] = 1;
                        dsinputSchema.Tables["INPUT_MAIL_RECIPIENTS_EXTERNAL"].Rows.Add(dr);
                    }

                    // A -1 result throws only when sQuery holds messages. A -1 with an empty or
                    // null sQuery lets the method go on.
                    if ((int)oMail.MailOperations(NucleusEnumerators.Mail.Operations.SEND_EMAIL_MAIN, ref dsinputSchema, ref sQuery) == -1)
                        if (sQuery != null && sQuery.Length > 0) throw new Exception(String.Join("\n", sQuery));
                    // The send step runs only when INPUT_MAIN has a MAIL_ID column after the main
                    // operation.
                    if (dsinputSchema.Tables["INPUT_MAIN"].Columns.Contains("MAIL_ID"))
                    {
                        oMail.GetSchema(NucleusEnumerators.Mail.Operations.SEND_MAIL, ref dsCurrSchema, ref sQuery);
                        if (dsCurrSchema != null && dsCurrSchema.Tables.Count > 0)
                        {
                            for (int iCounter = 0; iCounter < dsinputSchema.Tables["INPUT_MAIN"].Rows.Count; iCounter++)
                            {
                                // Rows with a blank MAIL_ID are skipped, so no send row is created
                                // for them.
                                if (dsinputSchema.Tables["INPUT_MAIN"].Columns.Contains("MAIL_ID") && dsinputSchema.Tables["INPUT_MAIN"].Rows[iCounter]["MAIL_ID"].ToString().Trim().Length > 0)
                                {
                                    // MAIL_ID may hold several ids separated by commas; for
                                    // example, "12,15" gives two SEND_MAIL rows, for 12 and 15. A
                                    // non-numeric part makes Convert.ToInt32 throw, and the method
                                    // returns -1.
                                    var aMailID = dsinputSchema.Tables["INPUT_MAIN"].Rows[iCounter]["MAIL_ID"].ToString().Split(",".ToCharArray());

                                    foreach (string sMailID in aMailID)
                                    {
                                        dr = dsCurrSchema.Tables["INPUT_MAIN"].NewRow();
                                        dr["PROCESS_ID"] = 1;
                                        dr["MAIL_ID"] = Convert.ToInt32(sMailID);
                                        dr["EXT_MAIL_TYPE"] = 1;
                                        dr["SEND_RECEIVE"] = 0;
                                        dsCurrSchema.Tables["INPUT_MAIN"].Rows.Add(dr);
                                    }
                                }
                            }
                            // The send is started asynchronously. This method then reports success
                            // without reading the result of that call.
                            oMail.MailOperationsAsync(NucleusEnumerators.Mail.Operations.SEND_MAIL, ref dsCurrSchema, ref sQuery);
                        }
                    }


                }

                // Success is set only after every step above has finished without an exception.
                retStatus = 1;
            }
            catch (Exception ex)
            {
                // Only the message is kept for the caller. The exception is not logged here.
                sErr = ex.Message;
            }
            return retStatus;
        }

        /// <summary>
        /// Builds an HTML anchor for the correspondence view link and returns 1, or returns -1 with
        /// the error in sErr. On failure sMailUrl is left empty or partly built, so callers should
        /// use it only after a result of 1.
        /// </summary>
        private int GetMailUrlString(int documentId, int geneoId, string linkText, ref string sMailUrl, ref string sErr)
        {
            int retStatus = -1;
            try
            {
                sMailUrl = string.Empty;
                string sEncryptedString = string.Empty;
                string[] sQuery = new string[1];
                DataSet dsMastData = null;
                // Only the first row's INTERNAL_ATOM_URL is used as the base address.
                sQuery[0] = "*, SELECT INTERNAL_ATOM_URL FROM SERVER_MST ";
                if (oTools.GetData(oTools.Native, sQuery, ref dsMastData, ref sErr) != 1) throw new ApplicationException(sErr);
                // A blank URL throws the "not configured" message. When there are no rows at all,
                // this check passes, but Rows[0] on the next line throws and the method returns
                // -1.
                if (dsMastData != null && dsMastData.Tables.Count > 0 && dsMastData.Tables[0].Rows.Count > 0 &&
                    dsMastData.Tables[0].Rows[0]["INTERNAL_ATOM_URL"].ToString().Trim().Length == 0) throw new ApplicationException("Internal web url not configured. Failed to send notification mail");
                // The trimmed base is kept, and the view path is appended to it further down.
                sMailUrl = dsMastData.Tables[0].Rows[0]["INTERNAL_ATOM_URL"].ToString().Trim();
                // For document 42 and geneoId 7 this gives
                // "DocumentID=42&VersionNo=0&GenoKey=7&ViewID=-1&IsLatesetRevision=true&DocumentStatus=1".
                // That text is then encrypted, stripped of null characters and URL-encoded.
                string sQueryString = "DocumentID=" + documentId.ToString() + "&VersionNo=0&GenoKey=" + geneoId.ToString() + "&ViewID=-1&IsLatesetRevision=true&DocumentStatus=1";
                //Encrypt the query string
                if (Shared.Cryptography.Encrypt_String(sQueryString, ref sEncryptedString, ref sErr) != 1) throw new ApplicationException(sErr);
                // removing null characters from the encrypted string
                sEncryptedString = sEncryptedString.Replace("\0", "");
                // Encode the query string
                sMailUrl = sMailUrl + "/Correspondence/ViewCorrespondence?" + HttpUtility.UrlEncode(sEncryptedString);
                // The anchor's href is the full view URL, and linkText is its visible text.
                sMailUrl = "<a href=" + sMailUrl + " target='_blank' style='cursor:pointer' title='Ctrl+Click to follow link'>" + linkText + "</a>";
                retStatus = 1;
            }
            catch (Exception ex)
            {
                // The error is returned through sErr. Callers such as SendNotificationMail decide
                // whether the failure matters.
                sErr = ex.Message;
            }
            return retStatus;
        }

        #region File Operations - Belsano/Disk

        /// <summary>
        /// Files are added only when every selected file passes both the restricted-type check and
        /// the size check. The first failing file shows a message and stops the whole selection.
        /// Any exception is swallowed, so failures surface only through those messages.
        /// </summary>
        private void AttachFromDisk()
        {
            DataRow dr;
            string FromFile = string.Empty;
            string FileName = string.Empty;
            string FileType = string.Empty;
            string sPath = sCorrespondenceAttachmentPath;
            DataSet oDs = new DataSet();
            // Makes sure oDsAttachments has its schema before rows are added. Existing rows are
            // kept, so repeated calls add to the list.
            CreateAttachmentDataset();

            try
            {
                OpenFileDialog dlgOpenFile = new OpenFileDialog();
                // Several files can be chosen at once, and each one is checked and added
                // separately.
                dlgOpenFile.Multiselect = true;
                dlgOpenFile.Title = "Select File";
                if (dlgOpenFile.ShowDialog() == DialogResult.OK)
                {
                    int iRetValStatus = -1;
                    DataRow dr1 = null;
                    DataRow[] oRow = null;
                    string restrictedFile = string.Empty;
                    DataSet dsFileTypes = new DataSet();

                    // Each selected file gets a row with its full path and its upper-cased
                    // extension; for example, "C:\docs\plan.pdf" gives ".PDF".
                    dsFileTypes.Tables.Add("FILE_TYPES");
                    dsFileTypes.Tables[0].Columns.Add(new DataColumn("PATH", typeof(string)));
                    dsFileTypes.Tables[0].Columns.Add(new DataColumn("FILE_TYPE", typeof(string)));
                    dsFileTypes.Tables[0].Columns.Add(new DataColumn("ERROR", typeof(string)));
                    dsFileTypes.Tables[0].Columns.Add(new DataColumn("ERROR_INDEX", typeof(int)));
                    dsFileTypes.AcceptChanges();

                    for (int iCount = 0; iCount < dlgOpenFile.FileNames.Length; iCount++)
                    {
                        dr1 = null;
                        dr1 = dsFileTypes.Tables["FILE_TYPES"].NewRow();
                        dr1["PATH"] = dlgOpenFile.FileNames[iCount];
                        dr1["FILE_TYPE"] = System.IO.Path.GetExtension(dlgOpenFile.FileNames[iCount]).ToUpper();
                        dsFileTypes.Tables["FILE_TYPES"].Rows.Add(dr1);
                        dsFileTypes.Tables["FILE_TYPES"].AcceptChanges();

                    }
                    // The restricted types are looked up for the selected genealogy and this
                    // correspondence type. A -1 result ends the method silently.
                    iRetValStatus = oTools.GetRestrictedFileTypes(ref oDs, iSelectedGenealogy, NucleusEnumerators.Document.Objects.CORRESPONDENCE, NucleusEnumerators.Document.ObjectSubType.WRENCH_CORRESPONDENCE, ref restrictedFile);
                    // Returning here adds none of the selected files and shows nothing to the
                    // user.
                    if (iRetValStatus == -1) return;

                    if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                    {
                        for (int iCount = 0; iCount < dsFileTypes.Tables[0].Rows.Count; iCount++)
                        {
                            // Matches each chosen extension against the FILE_TYPE column of the
                            // restricted list.
                            oRow = oDs.Tables[0].Select("FILE_TYPE ='" + dsFileTypes.Tables[0].Rows[iCount]["FILE_TYPE"].ToString() + "'");
                            if (oRow.Length > 0)
                            {
                                // A match shows message M_17647 when IS_MODULE_RESTRICTION_EXIST
                                // is "1", and M_17649 otherwise. Either way, no files are
                                // attached.
                                if (oRow[0]["IS_MODULE_RESTRICTION_EXIST"].ToString() == "1")
                                {
                                    MessageBox.Show(WMsg.MsgManager.GetMessage("M_17647"), oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                    return;
                                }
                                else
                                {
                                    MessageBox.Show(WMsg.MsgManager.GetMessage("M_17649"), oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                    return;
                                }
                            }
                        }

                    }

                    string sTmpError = string.Empty;
                    long lActualFileSize = -1;
                    // The sizes are checked for all files before any file is added, so an oversize
                    // file blocks the whole selection.
                    for (int iCounter = 0; iCounter < dlgOpenFile.FileNames.Length; iCounter++)
                    {
                        sTmpError = string.Empty;
                        lActualFileSize = new System.IO.FileInfo(dlgOpenFile.FileNames[iCounter]).Length;
                        // Any result other than 1 shows the error text returned by
                        // CheckFileSizeExceedsAllowedSize and stops.
                        if (oTools.CheckFileSizeExceedsAllowedSize(lActualFileSize, false, ref sTmpError) != 1)
                        {
                            MessageBox.Show(sTmpError, oTools.ApplicationName, System.Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information);
                            return;
                        }
                    }
                    // The selected files are appended in the order the dialog returned them.
                    for (int iCount = 0; iCount < dlgOpenFile.FileNames.Length; iCount++)
                    {
                        dr = oDsAttachments.Tables[0].NewRow();
                        oRow = null;
                        // A file whose FILE_TYPES row has ERROR_INDEX -1 is skipped. The new row
                        // created above is then never added.
                        oRow = dsFileTypes.Tables["FILE_TYPES"].Select("ERROR_INDEX = -1 AND PATH = '" + oTools.CompileSQL(dlgOpenFile.FileNames[iCount].ToString()) + "'");
                        if (oRow != null && oRow.Length > 0)
                        {
                            continue;
                        }
                        FromFile = dlgOpenFile.FileNames[iCount].ToString();
                        FileName = Path.GetFileName(FromFile);
                        FileType = System.IO.Path.GetExtension(FileName);

                        // New disk files carry ASSO_ID 0, ROW_STATUS "A" and ATTACH_TYPE "DISK".
                        // IDOC_ID and the version columns stay empty.
                        dr["SOURCE_LOCATION"] = FromFile;
                        dr["FILE_NAME"] = FileName;
                        dr["FILE_TYPE"] = FileType;
                        dr["ASSO_ID"] = 0;
                        dr["ROW_STATUS"] = "A";
                        dr["ATTACH_TYPE"] = "DISK";
                        oDsAttachments.Tables[0].Rows.Add(dr);



                        AttachToList(FileType, FileName);
                    }
                    // Saves 0 as the CORR_ATTACH_TYPE user setting, and only after the dialog was
                    // confirmed and the files were processed.
                    SaveUserCacheSettings("CORR_ATTACH_TYPE", 0);
                }
                // The attachment panel is shown whenever any attachment row exists, including rows
                // added by earlier calls.
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0
                && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    splitContainer2.Panel1Collapsed = false;
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// The table is built only when oDsAttachments is null or has no tables, so an existing
        /// list and its rows survive.
        /// </summary>
        private void CreateAttachmentDataset()
        {
            // Both cases rebuild the set with the nine columns that AttachFromDisk and the other
            // attachment code use.
            if ((oDsAttachments == null) || (oDsAttachments.Tables.Count == 0))
            {
                oDsAttachments = new DataSet();

                oDsAttachments.Tables.Add();
                oDsAttachments.Tables[0].Columns.Add("SOURCE_LOCATION", typeof(System.String));
                oDsAttachments.Tables[0].Columns.Add("FILE_NAME", typeof(System.String));
                oDsAttachments.Tables[0].Columns.Add("FILE_TYPE", typeof(System.String));
                oDsAttachments.Tables[0].Columns.Add("ASSO_ID", typeof(System.Int32));
                oDsAttachments.Tables[0].Columns.Add("IDOC_ID", typeof(System.Int32));
                oDsAttachments.Tables[0].Columns.Add("ATTACH_TYPE", typeof(System.String));
                oDsAttachments.Tables[0].Columns.Add("ROW_STATUS", typeof(System.String));
                oDsAttachments.Tables[0].Columns.Add("VERSION_NO", typeof(System.Int32));
                oDsAttachments.Tables[0].Columns.Add("REVISION_NO", typeof(System.Int32));
                // AcceptChanges leaves the new empty table with no pending changes.
                oDsAttachments.AcceptChanges();
            }
        }
        #endregion File Operations - Belsano/Disk END


        #region DragnDrop

        /// <summary>
        /// Returns true unless an exception occurs. Exceptions are rethrown to the caller. A drop
        /// carrying the "FileGroupDescriptor" format sets bDropfromApplication to true, and any
        /// other drop sets it to false.
        /// </summary>
        private bool HandleDragAndDrop(DragEventArgs e)
        {
            bool retVal = false;
            try
            {
                // The effect is Copy in both branches. Only the bDropfromApplication flag differs.
                if (e.Data.GetDataPresent("FileGroupDescriptor"))
                {

                    e.Effect = DragDropEffects.Copy;
                    bDropfromApplication = true;

                }
                else
                {
                    e.Effect = DragDropEffects.Copy;
                    bDropfromApplication = false;
                }

                #region Get Project Number Value property from Genealogy Number

                int iValue = 0;
                DataSet dsRetDtSet = null;
                string strErr = null;
                string[] strQuery = new string[1];
                // ISNULL returns 0 for a null GENO_CORRES, and TryParse also leaves 0 when the
                // value is not numeric.
                strQuery[0] = "*,SELECT ISNULL(GENO_CORRES,0) GENO_CORRES FROM DP_LEVEL_DOC WHERE GENO_KEY = " + iSelectedGenealogy.ToString();
                iRet = oTools.GetData(oTools.Native, strQuery, ref dsRetDtSet, ref strErr);
                // When GetData returns -1, the lookup is skipped and iValue stays 0. The method
                // still returns true.
                if (iRet != -1)
                {
                    if (dsRetDtSet != null && dsRetDtSet.Tables.Count > 0 && dsRetDtSet.Tables[0].Rows.Count > 0)
                        int.TryParse(dsRetDtSet.Tables[0].Rows[0]["GENO_CORRES"].ToString(), out iValue);

                }

                #endregion Get Project Number Value property from Genealogy Number

                // Assigns true to retVal and returns it, so any successful pass returns true.
                return retVal = true;
            }
            catch (Exception)
            {

                // The exception is rethrown without change, so the drag-drop event caller must
                // handle it.
                throw;
            }

        }

        #endregion DragnDrop
        #region Correspondence Code

        /// <summary>
        /// Reads GENEALOGY_STRING for the selected genealogy only when iSelectedGenealogy is above
        /// 0. On a failed query it throws into its own catch.
        /// </summary>
        private void Genealogy()
        {
            string[] strQuery = new string[1];
            DataSet dsRetDtSet = new DataSet();
            try
            {
                // A genealogy key of zero or less makes no query at all.
                if (iSelectedGenealogy > 0)
                {
                    strQuery[0] = "*,SELECT GENEALOGY_STRING FROM GENEALOGY WHERE GENO_KEY=" + iSelectedGenealogy;
                    // Only a GetData result of exactly 1 counts as success. Anything else raises
                    // sErr as an exception.
                    if (oTools.GetData(oTools.Native, strQuery, ref dsRetDtSet, ref sErr) == 1)
                    {
                        if (dsRetDtSet != null && dsRetDtSet.Tables.Count > 0 && dsRetDtSet.Tables[0].Rows.Count > 0)
                        {
                        }
                    }
                    else
                        throw new Exception(sErr);

                }

            }
            catch (Exception eee)
            {
                // Errors are logged and not rethrown. A failure while logging is also swallowed,
                // so this method never throws to its caller.
                try
                {
                    oTools.ErrorLog(eee.ToString(), eee.Message, "Genealogy", this.Name, " Workflow");
                }
                catch { }
            }
        }
        #endregion Correspondence Code
    }
}
