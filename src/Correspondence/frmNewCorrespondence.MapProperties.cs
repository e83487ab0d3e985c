/*
 * Copies the values of the new-correspondence form into a caller-supplied schema DataSet and saves
 * the form's HTML message body to disk. MappDocumentPropertiestoNucleus fills INPUT_MAIN,
 * INPUT_DOC_CORRESPONDENCE, ADDITIONAL_VALUES and DOC_LCS_HISTORY only when each table is present,
 * and adds one CORRESPONDENCE_RECIPIENTS row per To or Cc entry. It then stores the DataSet in the
 * shared oDsDocumentSchema field and copies custom-property defaults into oDsCustom. The
 * INPUT_MAIN section must run first: the correspondence row reads its MAIL_DIRECTION and subject
 * fallback from it, and the LCS section rewrites its row 0. SaveEditors writes htmlMessage.Html to
 * a file named after the document number, inlines its images as base64, and reloads the editor
 * from that file.
 */
#region NameSpaces

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using System.Data.SqlClient;

using Workflow;
using Shared;
using DevExpress.XtraEditors;
using Search;
using DevExpress.XtraGrid.Views.Grid;
using NumberGenerator;
using System.Globalization;
using FileManager;
using DevExpress.Utils;
using System.Text.RegularExpressions;
using System.IO;
using System.Drawing.Imaging;
using System.Drawing;
using MailBee.Mime;
using SmtpMail = MailBee.SmtpMail;
using HtmlAgilityPack;
using XmlHtmlDocument = MailBee.XmlHtmlDocument;
using Document;
using CustomizedControls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.ExpressApp.HtmlPropertyEditor.Win;
#endregion

namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {

        #region Transfer data from EditForm to NucleusDataSet

        /// <summary>
        /// Fills the schema DataSet in place from form fields and returns 1 on success or -1 on
        /// failure. rsErr is set only when no revision series is defined. Any exception is logged
        /// and shown in a message box, and the method returns -1; rows added before the failure
        /// stay in the DataSet.
        /// </summary>
        int MappDocumentPropertiestoNucleus(ref DataSet oDsNucleus_DocumentSchema, ref string rsErr)
        {
            string sMesg = string.Empty;
            string sMesgString = string.Empty;
            int iFlag = 0;
            int iError = -1;
            int iCount = 0;
            string sToLst = string.Empty; string sCCLst = string.Empty;
            string sbody = string.Empty;
            string sErrMsg = string.Empty;
            string sUserBox = string.Empty;
            string sDocNo = string.Empty;
            string sCorrespondenceId = "NULL";
            DateTime LetterDate;
            DateTime IssueDate;

            System.Data.DataTable dtIPDetails;
            System.Data.DataTable oTable;
            System.Data.DataSet dsNucleusList = null;

            try
            {
                // Commits any value still held by the grid's active editor to its data source, so
                // the reads below see the latest edit.
                grdviewDoc.PostEditor();

                //Main Form
                if (oDsNucleus_DocumentSchema != null && oDsNucleus_DocumentSchema.Tables.Contains("INPUT_MAIN"))
                {
                    try
                    {
                        // oTools.GetDate fills the sDate field, and any result other than 1 raises
                        // with the returned message. The value is then reformatted as "yyyy/MM/dd
                        // HH:mm " (with a trailing space) in en-US culture. A failure here is only
                        // logged, and mapping continues with whatever sDate already holds.
                        iError = oTools.GetDate(ref sDate, ref sErrMsg);
                        if (!(iError == 1)) { throw new Exception(sErrMsg); }
                        sDate = Convert.ToDateTime(sDate).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US"));
                    }
                    catch (Exception err)
                    {

                        try
                        {
                            oTools.ErrorLog(err.ToString(), err.Message, "MappDocumentPropertiestoNuclues", this.Name, "Correspondence");
                        }
                        catch
                        { }

                    }

                    // Resets per-call form state before building the row; iDocObjectType is reset
                    // to 0 and is later written as FILE_COMPOSITION.
                    iCount = 0;
                    sCorrespondenceId = "NULL";
                    iFlag = 0;
                    bSendMail = false;
                    LetterDate = new DateTime();
                    IssueDate = new DateTime();
                    iDocObjectType = 0;
                    DataRow oDRMain = oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].NewRow();
                    oDRMain["PROCESS_ID"] = 1;
                    // DOC_NO is capped at 100 characters: a 120-character number keeps characters
                    // 0 to 99 only.
                    if (sDOCNUMBER.Length > 100)
                    {
                        sDocNo = sDOCNUMBER.Substring(0, 100);
                        oDRMain["DOC_NO"] = sDocNo;
                    }
                    else
                    { 
                        oDRMain["DOC_NO"] = sDOCNUMBER; 
                    }
                    // DOC_DESCRIPTION is left unset when empty, so the MAIL_SUBJECT fallback
                    // further down reads it as an empty string.
                    if (sDOCDESCRIPTION != "")
                    {
                        oDRMain["DOC_DESCRIPTION"] = sDOCDESCRIPTION;
                    }
                    oDRMain["SHEET_NO"] = sSHEETNO;
                    // A zero or negative iOrder_id is stored as -2.
                    if (!(iOrder_id > 0))
                        oDRMain["ORDER_ID"] = -2;
                    else
                        oDRMain["ORDER_ID"] = iOrder_id;

                    if (iSHEETSIZE > 0)
                        oDRMain["SHEET_SIZE"] = iSHEETSIZE;
                    
                    // Date fields held as strings treat both "" and the literal text "NULL" as no
                    // value and leave the column unset; the correspondence dates below follow the
                    // same convention.
                    if (sENDOFLIFE.Length > 0 && sENDOFLIFE != "NULL")
                        oDRMain["END_OF_LIFE"] = sENDOFLIFE;
                    // A positive iREVID is required. Without it the method returns -1 before
                    // adding any row, and no later section runs. The user revision series and
                    // index are written only when sUSERREVNUMBER is non-empty and each value is
                    // non-negative; for example, -1 leaves that column unset.
                    if (iREVID > 0)
                    {
                        oDRMain["REV_SERIES_ID"] = iREVID;
                        if (sUSERREVNUMBER.Length > 0)
                        {
                            oDRMain["USER_REV_NO_VALUE"] = sUSERREVNUMBER;
                            if (!(iUSER_REV_SERICES_ID < 0)) oDRMain["USER_REV_SERIES_ID"] = iUSER_REV_SERICES_ID;
                            if (!(iUSER_INT_REV_NO < 0)) oDRMain["USER_REV_NO_INDEX"] = iUSER_INT_REV_NO;
                        }
                        oDRMain["REV_NO_INDEX"] = iINTREVNO;

                    }
                    else
                    {
                        rsErr = "Revision series is not defined in the document genealogy. Please contact administrator.";
                        return -1;

                    }
                    oDRMain["CLIENT_DOC_NO"] = sCLIENTDOCNUMBER;
                    oDRMain["VENDOR_DOC_NO"] = sVENDERDOCNUMBER;
                    // An iEMPTYFILE of 1 marks the document as having no physical file; any other
                    // value leaves the column untouched.
                    if (iEMPTYFILE == 1) oDRMain["IS_PHYSICAL_FILE_AVAILABLE"] = 0;
                    // The template file name is recorded only with a positive template id and a
                    // non-empty file name.
                    if (iTEMPLATEID > 0)
                    {
                        if (sFILENAME.Length > 0) oDRMain["TEMPLATE_FILE_NAME"] = sFILENAME;
                    }
                    oDRMain["DOC_TYPE"] = 2;
                    if (iTEMPLATEID > 0) oDRMain["TEMPLATE_ID"] = iTEMPLATEID;
                    oDRMain["FILE_COMPOSITION"] = iDocObjectType;
                    oDRMain["GENO_KEY"] = iSelectedGenealogy;

                    if (sEXTERNALAGENCYTRANSNO.ToString().Length > 0)
                    {
                        oDRMain["EXT_AGENCY_TRN_NO"] = sEXTERNALAGENCYTRANSNO;
                    }
                    if (sEXTERNALAGENCYTRANSDATE.Length > 0 && sEXTERNALAGENCYTRANSDATE != "NULL")
                    {
                        oDRMain["EXT_AGENCY_TRN_RCPT_DATE"] = sEXTERNALAGENCYTRANSDATE;
                    }
                    oDRMain["DOC_ORIGIN_TYPE"] = ORGIN_TYPE;
                    oDRMain["DOC_ORIGIN"] = ORGINNAMECODE;
                    if (sSTATUSCODE.Length > 0)
                        oDRMain["LCS_CODE"] = sSTATUSCODE.ToString();

                    oDRMain["DOC_WF_TEAM_ID"] = iWFTEAMID;
                    oDRMain["IS_RELEASED"] = 0;

                    DocumentTools ODocTool = new DocumentTools(ref oTools);

                    // When the user revision number does not belong to the chosen user series, the
                    // series and index set above are cleared back to DBNull and USER_REV_NO_STATUS
                    // becomes 1. USER_REV_NO_VALUE is kept.
                    if (iUSER_REV_SERICES_ID > 0 &&  sUSERREVNUMBER.Length>0 && !ODocTool.CheckRevNoBelongsToSeries(sUSERREVNUMBER, iUSER_REV_SERICES_ID))
                    {
                        oDRMain["USER_REV_SERIES_ID"] = DBNull.Value;
                        oDRMain["USER_REV_NO_INDEX"] = DBNull.Value;

                        oDRMain["USER_REV_NO_STATUS"] = 1;
                    }
                    // AcceptChanges leaves the new row in the Unchanged state rather than Added.
                    oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows.Add(oDRMain);
                    oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].AcceptChanges();
                    // This value feeds MAIL_DIRECTION on the correspondence row; when INPUT_MAIN
                    // is absent, the field keeps whatever it held before.
                    iMAILDIRECTION = 1;
                }
                //Correspondence Form


                if (oDsNucleus_DocumentSchema != null && oDsNucleus_DocumentSchema.Tables.Contains("INPUT_DOC_CORRESPONDENCE"))
                {
                    // Builds the plain-text SHORT_MESSAGE preview from the HTML body. Script and
                    // style blocks are removed first, then all remaining tags, then
                    // whitespace-only lines and "&nbsp;" entities; each CRLF becomes a space.
                    // "&nbsp;" is deleted rather than replaced, so "a&nbsp;b" becomes "ab". Text
                    // over 250 characters is cut to 250 and gets " .." appended, so 300 characters
                    // of text become 253.
                    string sMsg = htmlMessage.Html;
                    if (htmlMessage.Html != null && htmlMessage.Html.Length > 0)
                    {
                        string sRegexTag = "<.*?>";
                        Regex styleRegex = new Regex(@"(\<script(.+?)\</script\>)|(\<style(.+?)\</style\>)", RegexOptions.Singleline | RegexOptions.IgnoreCase);
                        sMsg = styleRegex.Replace(sMsg, string.Empty);
                        sMsg = Regex.Replace(sMsg, sRegexTag, string.Empty);
                        sMsg = Regex.Replace(sMsg, @"^\s+$[\r\n]*", "", RegexOptions.Multiline);
                        sMsg = sMsg.Replace("&nbsp;", string.Empty);
                        sMsg = sMsg.Replace("\r\n", " ");
                        if (sMsg.Length > 250)
                        {
                            sMsg = sMsg.Substring(0, 250);
                            sMsg += " ..";
                        }
                    }
                    DataRow oDRMain = oDsNucleus_DocumentSchema.Tables["INPUT_DOC_CORRESPONDENCE"].NewRow();

                    // The placeholder text means no recipient was entered, and the column becomes
                    // DBNull. Otherwise every parenthesised segment is removed before escaping
                    // through CompileSQL, so "user1 (Display Name);" becomes "user1 ;".
                    if (txtTo.Text.Trim() == "Type User(s) for Action here.") oDRMain["MAIL_TO"] = DBNull.Value;
                    else
                    {
                        if (txtTo.Text.Length > 0 && txtTo.Text.Contains("("))
                        {
                            sToLst = System.Text.RegularExpressions.Regex.Replace(txtTo.Text.ToString(), @"\(([^)]*)\)", "");
                            oDRMain["MAIL_TO"] = oTools.CompileSQL(sToLst);
                        }
                        else oDRMain["MAIL_TO"] = oTools.CompileSQL(txtTo.Text);
                    }

                    // Same treatment as MAIL_TO, checked against the Cc box's own placeholder
                    // text.
                    if (txtcC.Text.Trim() == "Type User(s) for Information here.") oDRMain["MAIL_CC"] = DBNull.Value;
                    else
                    {
                        if (txtcC.Text.Length > 0 && txtcC.Text.Contains("("))
                        {
                            sCCLst = System.Text.RegularExpressions.Regex.Replace(txtcC.Text.ToString(), @"\(([^)]*)\)", "");
                            oDRMain["MAIL_CC"] = oTools.CompileSQL(sCCLst);
                        }
                        else oDRMain["MAIL_CC"] = oTools.CompileSQL(txtcC.Text);
                    }

                    oDRMain["MAIL_SUBJECT"] = oTools.CompileSQL(txtSubject.Text);

                    oDRMain["MAIL_FROM"] = oTools.LoginName;
                    oDRMain["PROCESS_ID"] = 1;
                    oDRMain["MAIL_DIRECTION"] = iMAILDIRECTION;
                    // An iREPLYREQUIRED of -1 is stored as 0; other values are stored as they are.
                    // A negative ageing priority is clamped to 0 before being written further
                    // down.
                    if (iREPLYREQUIRED == -1) oDRMain["REPLY_REQUIRED"] = 0;
                    else oDRMain["REPLY_REQUIRED"] = iREPLYREQUIRED;
                    if (iAGEINGDAYSPRIORITY < 0) iAGEINGDAYSPRIORITY = 0;
                    
                    // Reply fields are written only when iREPLYREQUIRED is 1. Each date string is
                    // parsed with Convert.ToDateTime in the current culture and rewritten as
                    // yyyy/MM/dd HH:mm:ss in en-US. An unparseable string throws into the outer
                    // catch, and the method returns -1.
                    if (iREPLYREQUIRED == 1)
                    {
                        if (sREVBACKDATE.Length > 0 && sREVBACKDATE!="NULL") oDRMain["EXPECTED_REPLY_RECEIPT_DATE"] = Convert.ToDateTime(sREVBACKDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                        oDRMain["REPLY_RECEIVED_BY"] = sREPLIEDRECEIVEDBY;
                        oDRMain["REPLAY_EXPECTED_FROM"] = sREPLYEXPECTEDFROM;
                        if (sEXPTREPLYDATE.Length > 0 && sEXPTREPLYDATE!="NULL") oDRMain["EXPECTED_REPLY_DATE"] = Convert.ToDateTime(sEXPTREPLYDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                        if (sTOBEREPLIEDBY.Length > 0) oDRMain["TO_BE_REPLIED_BY"] = sTOBEREPLIEDBY;
                    }

                    // LETTER_DATE, CORR_ISSUE_DATE and CORR_RECEIPT_DATE use the same
                    // parse-and-reformat step, so an unparseable string here also ends the method
                    // with -1.
                    if (sLETTERDATE.Length > 0 && sLETTERDATE != "NULL")
                        oDRMain["LETTER_DATE"] = Convert.ToDateTime(sLETTERDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                    if (sISSUERECEDATE.Length > 0 && sISSUERECEDATE!= "NULL") 
                    {
                        oDRMain["CORR_ISSUE_DATE"] = Convert.ToDateTime(sISSUERECEDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                    }
                    
                    if (sRECEIPTDATE.Length > 0 && sRECEIPTDATE!="NULL") oDRMain["CORR_RECEIPT_DATE"] = Convert.ToDateTime(sRECEIPTDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));

                    // An empty or whitespace subject falls back to the DOC_DESCRIPTION of the
                    // first INPUT_MAIN row, if that table has a row.
                    if (oDRMain["MAIL_SUBJECT"].ToString().Trim() == string.Empty)
                    {
                        if (oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows.Count > 0)
                            oDRMain["MAIL_SUBJECT"] = oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["DOC_DESCRIPTION"].ToString();
                    }

                    oDRMain["AGEING_DAYS_PRIORITY"] = iAGEINGDAYSPRIORITY;
                    oDRMain["TRACK_MAIL"] = iTRACKMAIL;
                    oDRMain["IS_CONFIDENTIAL"] = iCONFIDENTIALMAIL;
                    oDRMain["SHORT_MESSAGE"] = sMsg;
                    oDRMain["IS_READ"] = 0;

                    oDRMain["CORR_SOURCE"] = 1;
                    // Reply and reply-all give CORR_MODE 2 and forward gives 3. Forward is checked
                    // last, so it wins if both flags are set; with neither flag set, the column is
                    // left untouched.
                    if (bReply || bReplyAll) oDRMain["CORR_MODE"] = 2;
                    if (bForward) oDRMain["CORR_MODE"] = 3;

                    //Code For Email Backup Settings
                    if (oDsNucleus_DocumentSchema.Tables["INPUT_DOC_CORRESPONDENCE"].Columns.Contains("FETCH_MODE"))
                        oDRMain["FETCH_MODE"] = 1;  //Manual

                    oDsNucleus_DocumentSchema.Tables["INPUT_DOC_CORRESPONDENCE"].Rows.Add(oDRMain);
                    oDsNucleus_DocumentSchema.Tables["INPUT_DOC_CORRESPONDENCE"].AcceptChanges();

                }

                // The To text is escaped, trimmed and split on ';', dropping empty entries; each
                // entry becomes a recipient row with RECIPIENTS_TYPE 0. Entries without "@" keep
                // only the text before the first '(', with RECIPIENTS_MODE 1 and READ_STATUS 0.
                // Entries with "@" are stored whole with mode 2 and no READ_STATUS. Only the full
                // string is trimmed, so "user1 (Name); ext@host" stores "user1 " and " ext@host".
                if (txtTo.Text.Trim() != "Type User(s) for Action here.")
                {
                    string[] sToArray = oTools.CompileSQL(txtTo.Text).Trim().Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries);
                    for (int i = 0; i < sToArray.Count(); i++)
                    {
                        if (!sToArray[i].Contains("@"))
                        {
                            string[] sToName = oTools.CompileSQL(sToArray[i].ToString()).Trim().Split(new char[] { '(' }, System.StringSplitOptions.RemoveEmptyEntries);
                            if (sToName != null && sToName.Length != 0)
                            {
                                DataRow oDRRecipients = oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].NewRow();
                                oDRRecipients["PROCESS_ID"] = 1;
                                oDRRecipients["RECIPIENTS_TYPE"] = 0;
                                oDRRecipients["RECIPIENTS"] = sToName[0].ToString();
                                oDRRecipients["READ_STATUS"] = 0;
                                oDRRecipients["RECIPIENTS_MODE"] = 1;
                                oDRRecipients["GROUP_TYPE"] = 1;
                                oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].Rows.Add(oDRRecipients);
                            }
                        }
                        else 
                        {
                            DataRow oDRRecipientsExt = oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].NewRow();
                            oDRRecipientsExt["PROCESS_ID"] = 1;
                            oDRRecipientsExt["RECIPIENTS_TYPE"] = 0;
                            oDRRecipientsExt["RECIPIENTS"] = sToArray[i].ToString();
                            oDRRecipientsExt["RECIPIENTS_MODE"] = 2;
                            oDRRecipientsExt["GROUP_TYPE"] = 1;
                            oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].Rows.Add(oDRRecipientsExt);
                        }
                    }
                }
                // The Cc list follows the same rules as the To list, but its rows get
                // RECIPIENTS_TYPE 1.
                if (txtcC.Text.Trim() != "Type User(s) for Information here.")
                {
                    string[] sCcArray = oTools.CompileSQL(txtcC.Text).Trim().Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries);
                    for (int j = 0; j < sCcArray.Count(); j++)
                    {
                        if (!sCcArray[j].Contains("@"))
                        {

                            string[] sToName = oTools.CompileSQL(sCcArray[j].ToString()).Trim().Split(new char[] { '(' }, System.StringSplitOptions.RemoveEmptyEntries);
                            if (sToName != null && sToName.Length != 0)
                            {
                                DataRow oDRRecipients = oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].NewRow();
                                oDRRecipients["PROCESS_ID"] = 1;
                                oDRRecipients["RECIPIENTS_TYPE"] = 1;
                                oDRRecipients["RECIPIENTS"] = sToName[0].ToString();
                                oDRRecipients["READ_STATUS"] = 0;
                                oDRRecipients["RECIPIENTS_MODE"] = 1;
                                oDRRecipients["GROUP_TYPE"] = 1;
                                oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].Rows.Add(oDRRecipients);
                            }
                        }
                        else
                        {
                            DataRow oDRRecipientsExt = oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].NewRow();
                            oDRRecipientsExt["PROCESS_ID"] = 1;
                            oDRRecipientsExt["RECIPIENTS_TYPE"] = 1;
                            oDRRecipientsExt["RECIPIENTS"] = sCcArray[j].ToString();
                            oDRRecipientsExt["RECIPIENTS_MODE"] = 2;
                            oDRRecipientsExt["GROUP_TYPE"] = 1;
                            oDsNucleus_DocumentSchema.Tables["CORRESPONDENCE_RECIPIENTS"].Rows.Add(oDRRecipientsExt);
                        }
                    }
                }                           
                // From here on, oDsDocumentSchema and oDsNucleus_DocumentSchema refer to the same
                // DataSet object.
                oDsDocumentSchema = oDsNucleus_DocumentSchema;
                // Requires a row 0 in ADDITIONAL_VALUES. A non-empty reference number is resolved
                // by AddasReply into a parent correspondence id, which goes into PARENT_CORR_ID. A
                // result other than 1 throws with sErrMsg into the outer catch.
                if (oDsNucleus_DocumentSchema != null && oDsNucleus_DocumentSchema.Tables.Contains("ADDITIONAL_VALUES"))
                {
                    int iOutCorrId = 0;
                    oDsDocumentSchema.Tables["ADDITIONAL_VALUES"].Rows[0]["CORRESPONDENCE_REF_NO"] = sCORRESPONDENCEREFNUMBER;
                    if (oDsDocumentSchema.Tables["ADDITIONAL_VALUES"].Rows[0]["CORRESPONDENCE_REF_NO"].ToString().Length > 0)
                    {
                        if (!(AddasReply(oDsDocumentSchema.Tables["ADDITIONAL_VALUES"].Rows[0]["CORRESPONDENCE_REF_NO"].ToString(), ref iOutCorrId, ref sErrMsg) == 1)) throw new Exception(sErrMsg);
                        oDsDocumentSchema.Tables["ADDITIONAL_VALUES"].Rows[0]["PARENT_CORR_ID"] = iOutCorrId;
                    }
                    // This DataSet-wide AcceptChanges also marks the recipient rows added above as
                    // Unchanged.
                    oDsDocumentSchema.AcceptChanges();
                }

                //LCS
                if (oDsNucleus_DocumentSchema != null && oDsNucleus_DocumentSchema.Tables.Contains("DOC_LCS_HISTORY"))
                {
                    // History is written only with a status code. The user revision values on
                    // INPUT_MAIN row 0 are overwritten, and each one falls back to the base
                    // revision: the series to iREVID when the user series is not positive, the
                    // index to iINTREVNO when iUSER_INT_REV_NO is -1, and the value to sREVNUMBER
                    // when the user number is empty. For example, a user series of 0 and an iREVID
                    // of 5 write 5 to both rows. INPUT_MAIN gets the raw value, while the history
                    // row gets the trimmed, escaped one.
                    if (sSTATUSCODE.Length > 0)
                    {
                        DataRow oDRLCSHist = oDsDocumentSchema.Tables["DOC_LCS_HISTORY"].NewRow();
                        if (iUSER_REV_SERICES_ID > 0)
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_SERIES_ID"] = iUSER_REV_SERICES_ID;
                            oDRLCSHist["USER_REV_SERIES_ID"] = iUSER_REV_SERICES_ID;

                        }
                        else
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_SERIES_ID"] = iREVID;
                            oDRLCSHist["USER_REV_SERIES_ID"] = iREVID;
                        }
                        if (iUSER_INT_REV_NO != -1)
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_NO_INDEX"] = iUSER_INT_REV_NO;
                            oDRLCSHist["USER_REV_NO_INDEX"] = iUSER_INT_REV_NO;
                        }
                        else
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_NO_INDEX"] = iINTREVNO;
                            oDRLCSHist["USER_REV_NO_INDEX"] = iINTREVNO;
                        }
                        if (sUSERREVNUMBER.Length > 0)
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_NO_VALUE"] = sUSERREVNUMBER;
                            oDRLCSHist["USER_REV_NO_VALUE"] = oTools.CompileSQL(sUSERREVNUMBER.Trim());
                        }
                        else
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_NO_VALUE"] = sREVNUMBER;
                            oDRLCSHist["USER_REV_NO_VALUE"] = oTools.CompileSQL(sREVNUMBER.Trim());
                        }

                        DocumentTools ODocTool = new DocumentTools(ref oTools);

                        // The membership check is repeated because the writes above undo the
                        // clearing done on INPUT_MAIN. Only INPUT_MAIN is cleared here; the
                        // history row keeps its values.
                        if (iUSER_REV_SERICES_ID > 0 && sUSERREVNUMBER.Length > 0 && !ODocTool.CheckRevNoBelongsToSeries(sUSERREVNUMBER, iUSER_REV_SERICES_ID))
                        {
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_SERIES_ID"] = DBNull.Value;
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_NO_INDEX"] = DBNull.Value;
                            oDsNucleus_DocumentSchema.Tables["INPUT_MAIN"].Rows[0]["USER_REV_NO_STATUS"] = 1;
                        }


                        // Only the history table is accepted here, so the INPUT_MAIN edits in this
                        // block leave its row in the Modified state.
                        oDsDocumentSchema.Tables["DOC_LCS_HISTORY"].Rows.Add(oDRLCSHist);
                        oDsDocumentSchema.Tables["DOC_LCS_HISTORY"].AcceptChanges();
                    }
                }

                //Code Added to skip Empty LOV_IDs Column if Correspondence Used Gridview (i.e Document only used)
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    // The LOV_IDs column is added when missing so the "LOV_IDS" write below can
                    // resolve it, since DataColumnCollection name lookup falls back to a
                    // case-insensitive match.
                    if (!oDsCustom.Tables[0].Columns.Contains("LOV_IDs"))
                    {
                        oDsCustom.Tables[0].Columns.Add("LOV_IDs", typeof(System.String));
                    }
                }

                //Custom Tab
                DataRow[] foundRows = oDsCorrespondenceProperties.Tables[0].Select("IS_CUSTOM=1");
                if (foundRows.Length > 0)
                {
                    DataRow[] NewfoundRows = null;
                    if (foundRows != null && foundRows.Length != 0)
                    {
                        for (int i = 0; i < foundRows.Length; i++)
                        {
                            NewfoundRows = oDsCustom.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(foundRows[i]["FIELD_NAME"].ToString()) + "'");
                            if (NewfoundRows != null && NewfoundRows.Length != 0)
                            {

                                // For DATA_TYPE "3", the default is parsed as a date and written
                                // as "yyyy/MM/dd HH:mm " in en-US; an empty default leaves
                                // CHAR_VALUE unchanged. If parsing fails, the raw text is stored
                                // after logging. This branch never sets LOV_IDS.
                                if (NewfoundRows[0]["DATA_TYPE"].ToString() == "3")
                                {
                                    try
                                    {
                                        if (foundRows[i]["DEFAULT_VALUE"].ToString().Length > 0) NewfoundRows[0]["CHAR_VALUE"] = Convert.ToDateTime(foundRows[i]["DEFAULT_VALUE"].ToString()).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US"));
                                    }
                                    catch (Exception err)
                                    {

                                        try
                                        {
                                            oTools.ErrorLog(err.ToString(), err.Message, "MappDocumentPropertiestoNuclues", this.Name, "Document");
                                        }
                                        catch
                                        { }
                                        NewfoundRows[0]["CHAR_VALUE"] = foundRows[i]["DEFAULT_VALUE"].ToString();
                                    }
                                }
                                else
                                {
                                    // For every other data type, both the display value and
                                    // DEFAULT_VALUE_INTERNAL are copied, the latter into LOV_IDS.
                                    NewfoundRows[0]["CHAR_VALUE"] = foundRows[i]["DEFAULT_VALUE"].ToString();
                                    NewfoundRows[0]["LOV_IDS"] = foundRows[i]["DEFAULT_VALUE_INTERNAL"].ToString();
                                }

                            }
                        }
                        oDsCustom.AcceptChanges();
                    }
                }

                return 1;
            }
            catch (Exception err)
            {
                // Logging failures are swallowed so that the message box is still shown and -1 is
                // still returned.
                try
                {
                    oTools.ErrorLog(err.ToString(), err.Message, "Mapp", this.Name, " Workflow");
                }
                catch { }
                MessageBox.Show(err.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return -1;
            }
            finally
            {
                oTable = null;
                dtIPDetails = null;
            }
        }

        #region Save Editors

        /// <summary>
        /// Returns 1 both when there is no HTML (the path is left unchanged) and after a successful
        /// save; returns -1 with sErr set on any exception. On input, sCommentTargetPath is a
        /// directory prefix joined directly to the file name, so it needs its trailing separator.
        /// On success it holds the full saved path.
        /// </summary>
        private int SaveEditors(ref string sCommentTargetPath, ref string sErr)
        {
            string sFilePath = string.Empty;
            string sFileName = string.Empty;

            try
            {
                // The file name comes from the document number with '/' and '\' replaced by '_',
                // so "A/B\C" is saved as "A_B_C.html". File.Create overwrites any existing file,
                // and Encoding.GetBytes writes no byte-order mark.
                sFileName = sDOCNUMBER;
                if (htmlMessage.Html != null && htmlMessage.Html.Length > 0)
                {
                    if (sFileName.Contains("/")) sFileName = sFileName.Replace("/", "_");
                    if (sFileName.Contains(@"\")) sFileName = sFileName.Replace("\\", "_");
                    sFilePath = sCommentTargetPath + sFileName + ".html";
                    using (FileStream fs = File.Create(sFilePath, 1024))
                    {
                        Byte[] title = new UTF8Encoding(true).GetBytes(htmlMessage.Html);
                        fs.Write(title, 0, title.Length);
                    }
                }
                else return 1;

                // The saved file is reloaded with HtmlAgilityPack, with nested-tag fixing enabled,
                // so that it can be edited as a node tree.
                HtmlAgilityPack.HtmlDocument mdoc = new HtmlAgilityPack.HtmlDocument();
                mdoc.OptionFixNestedTags = true;

                mdoc.Load(sFilePath);

                // Only the first meta element is removed before the file is saved again.
                HtmlNodeCollection nodes = mdoc.DocumentNode.SelectNodes("//meta");
                if (nodes != null)
                {
                    nodes[0].Remove();
                    mdoc.Save(sFilePath);
                }

                if (mdoc.DocumentNode != null)
                {
                    // Each img src is loaded as a Bitmap path, re-encoded as JPEG and written back
                    // as a base64 data URI. Sources that fail to load, such as an existing data
                    // URI or a missing file, are left as they are by the empty catch. An img with
                    // no src attribute throws outside that inner try and makes the method return
                    // -1.
                    HtmlNodeCollection cells = mdoc.DocumentNode.SelectNodes("//img");
                    if (cells != null)
                    {
                        foreach (HtmlNode oNode in cells)
                        {
                            string path = oNode.Attributes["src"].Value;
                            try
                            {
                                Bitmap bitmap = new Bitmap(path);
                                string base64String = null;
                                using (MemoryStream ms = new MemoryStream())
                                {
                                    bitmap.Save(ms, ImageFormat.Jpeg);
                                    base64String = Convert.ToBase64String(ms.ToArray());
                                }

                                oNode.Attributes["src"].Value = "data:image/png;base64," + base64String;
                            }
                            catch { }
                        }

                    }

                    // Saves the inlined images, returns the full file path to the caller, and
                    // reloads the editor from the file so that it shows the rewritten HTML.
                    mdoc.Save(sFilePath);
                    sCommentTargetPath = sFilePath;

                    htmlMessage.Html = File.ReadAllText(sFilePath, Encoding.UTF8);

                }
                else sCommentTargetPath = string.Empty;
                return 1;
            }
            catch (Exception err)
            {
                sErr = err.Message;
                return -1;
            }
        }

        #endregion

        #endregion
    }
}
