/*
 * Displays one stored correspondence item, chosen by iCorrespondenceId, and lets the user act on
 * it. Load fills the header from the first row of a document-details DataSet, downloads the main
 * file into a per-login temp folder and shows it in the embedded browser, then builds an
 * attachment list from associated disk files and referenced documents. Each list item's text
 * equals the FILE_NAME of a row in oDsAttachments, and the View, Copy Out and double-click
 * handlers find their row through that text. Fields filled during Load, such as oDocDetails,
 * FileID, iIsForwarded, iGenoKey and iOrderId, are read later by the reply, forward, tracking and
 * copy-out handlers, so iCorrespondenceId and bIsCreator must be set before the form is shown.
 */
using Shared;
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using DevExpress.ExpressApp;
using System.Data;
using Utilities;
using WSecurity;
using Nucleus_GateWay;
using System.ComponentModel;
using WMsg;
using Document;

namespace Correspondence
{
    public partial class frmMailPreview : Form
    {
        /// <summary>
        /// Shared tools object. Every helper built here receives it by reference, and it supplies
        /// data access, the login name and the application name used in message boxes.
        /// </summary>
        Tools oTools;
        /// <summary>
        /// Id of the correspondence document to show. Load and every query below read it, so the
        /// caller sets it before ShowDialog or Show.
        /// </summary>
        public int iCorrespondenceId = 0;
        /// <summary>
        /// When true, Load hides Reply and Reply All.
        /// </summary>
        public bool bIsCreator = false;
        /// <summary>
        /// Last return code, overwritten by the review, copy-out and attachment handlers. Load and
        /// CopyCorrespondence declare locals with the same name, which hide this field inside them.
        /// </summary>
        int iRet = 0;
        /// <summary>
        /// File id used by the Copy Out toolbar button. It is set from FILE_ID of the details row
        /// and then replaced by the id that CopyDocument returns once the main file downloads.
        /// </summary>
        int FileID = 0;
        /// <summary>
        /// CORR_MODE parsed from the details row, or 0 if it does not parse. The value 3 shows the
        /// main-correspondence button and changes how referenced documents are keyed and opened.
        /// </summary>
        int iIsForwarded = 0;
        /// <summary>
        /// Result of DocumentDetailsLoad. Reply, Forward and CopyCorrespondence read Rows[0] of its
        /// first table directly, so they rely on Load having returned at least one row.
        /// </summary>
        DataSet oDocDetails = new DataSet();
        /// <summary>
        /// Error text shared across methods. LoadCorrespondenceDetails and the user lookups write
        /// into it, and Load closes the form when it is non-empty afterwards.
        /// </summary>
        string sErr = string.Empty;
        /// <summary>
        /// Original file name of the main correspondence, set in CopyCorrespondence after the copy
        /// request succeeds.
        /// </summary>
        string sOriginalName = string.Empty;
        string sFILETYPE = string.Empty;
        string sSOURRCELOCATION = string.Empty;
        string sFILENAME = string.Empty;
        string sDOCDESCRIPTION = string.Empty;
        /// <summary>
        /// Per-login folder ending in a backslash, set by CreateDirectory. It stays empty until
        /// that call, so CreateDirectory must run before any download path is built.
        /// </summary>
        string sMainCorrespondencePath = string.Empty;
        /// <summary>
        /// Per-login attachments folder ending in a backslash. DownloadAttachment writes opened
        /// attachments here.
        /// </summary>
        string sCorrespondenceAttachmentPath = string.Empty;
        /// <summary>
        /// Backing table for the attachment list view. It starts with no tables, and
        /// CreateAttachmentDataset adds the schema the first time a binder needs it.
        /// </summary>
        DataSet oDsAttachments = new DataSet();
        /// <summary>
        /// Taken from GENO_KEY and ORDER_ID of the details row. CopyOut passes both to
        /// ValidateCommonCopyOutPath for every file, including attachments.
        /// </summary>
        int iGenoKey = 0;
        int iOrderId = 0;
        /// <summary>
        /// Tracking values filled by CorrespondenceTrackingDetails. They keep -1, -1 and an empty
        /// string when no DOC_CORRESPONDENCE row is found or the query fails.
        /// </summary>
        int iCorr_ID = -1;
        int iTrackMail = -1;
        string sMailFrom = string.Empty;
        /// <summary>
        /// Result of the last DownloadAttachment in the non-forwarded double-click path. A file is
        /// opened only when it is true.
        /// </summary>
        bool bOpenSuccess = 
            true;

        /// <summary>
        /// Stores the tools object before InitializeComponent, so everything built afterwards can
        /// use it.
        /// </summary>
        public frmMailPreview(ref Tools roTools)
        {
            oTools = roTools;
            InitializeComponent();
        }

        private void frmMailPreview_Load(object sender, EventArgs e)
        {
            // Changes only the caption of the date label; the date value itself is filled later
            // from MAIL_RECEIPT_DATE.
            if (oTools.CRITERIAID == 2) //Show Communications Only
            {
                label3.Text = "Sent On :";
            }
            if (bIsCreator)
            {
                tsbReply.Visible = false;
                tsbReplyAll.Visible = false;
            }
            // Folder creation must come first, because LoadCorrespondenceDetails builds its
            // download target from sMainCorrespondencePath.
            CreateDirectory();
            LoadCorrespondenceDetails(ref sErr);
            // Close is requested when loading reported an error. The tracking and initialisation
            // steps below still execute in this call.
            if (sErr.Length > 0)
            {
                Close();
            }
            // The tracking button starts hidden and is shown only when TRACK_MAIL parses to 1 and
            // MAIL_FROM equals the login name passed through CompileSQL. For example, TRACK_MAIL 0
            // keeps it hidden whoever sent the mail.
            tsbTracking.Visible = false;
            CorrespondenceTrackingDetails();
            if (iTrackMail == 1 && sMailFrom == oTools.CompileSQL(oTools.LoginName))
            {
                tsbTracking.Visible = true;
            }
            // Hands this form and the executing module name to CWEIManager.Initialise, together
            // with the form's Name.
            CWEIManager oCWEIManager = null;
            object oForm = null;
            int iRet = 0;
            string sMsg = string.Empty;
            oCWEIManager = new CWEIManager(ref oTools);
            oForm = this;
            iRet = oCWEIManager.Initialise(System.Reflection.Assembly.GetExecutingAssembly().ManifestModule.Name, Name, ref oForm, ref sMsg);
            if (iRet == 1)
            {
            }
        }

        /// <summary>
        /// Fills every header control from row 0 of the details, resolves To and CC names to
        /// display text, sets the window caption, downloads the main file, and finally binds
        /// attachments. Any exception is shown as a warning and is not passed to Load. Only error
        /// text already written into the shared string, for example by a failed user lookup, makes
        /// Load close the form.
        /// </summary>
        private void LoadCorrespondenceDetails(ref string rsErr)
        {
            string sDocNo = string.Empty;
            string sFileName = string.Empty;
            string sFileType = string.Empty;
            string sToUser = string.Empty;
            string sCCUser = string.Empty;
            string[] saTemp = new string[2];
            DataSet oToUserDetails = new DataSet();
            DataSet oCCUserDetails = new DataSet();
            int iFileID = 0;

            try
            {
                Document.DocumentTools oDocTool = new Document.DocumentTools(ref oTools);
                oDocTool.bFromDocDetailsLoad = true;
                // The bFromDocDetailsLoad flag is set on the helper before the load call; its
                // return code goes into the iRet field.
                iRet = oDocTool.DocumentDetailsLoad(iCorrespondenceId, ref oDocDetails, ref sErr);

                if (oDocDetails != null && oDocDetails.Tables.Count > 0 && oDocDetails.Tables[0].Rows.Count > 0)
                {
                    sDOCDESCRIPTION = oDocDetails.Tables[0].Rows[0]["DOC_DESCRIPTION"].ToString();
                    txtTo.ReadOnly = true;
                    lblDocNo.Text = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();
                    lblFrom.Text = oDocDetails.Tables[0].Rows[0]["MAIL_FROM"].ToString();
                    lblDate.Text = oDocDetails.Tables[0].Rows[0]["MAIL_RECEIPT_DATE"].ToString();
                    // Trailing separators are trimmed so the split below yields no empty last
                    // name, e.g. "alice;bob;" becomes "alice;bob".
                    sToUser = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString().TrimEnd(';');
                    sCCUser = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString().TrimEnd(';');
                    string[] saTo = null;
                    string[] saCc = null;

                    string sToUserFullName = string.Empty;
                    string sCCUserfullName = string.Empty;
                    string sFullName = string.Empty;

                    //To Users
                    if (sToUser.Length > 0)
                    {
                        // For several names, "; " is normalised to ";" before splitting. Each name
                        // has single quotes doubled and the names are joined with "','" to fit
                        // inside the surrounding N'...' literal. "alice; bob" gives saCc
                        // {"alice","bob"} and the clause IN (N'alice','bob'). Here saCc holds the
                        // To names.
                        if (sToUser.Contains(';'))
                        {
                            saCc = sToUser.Replace("; ", ";").Split(';');
                            sToUser = string.Join("','", saCc.Select(sName => sName.Replace("'", "''"))).Trim();
                        }
                        else
                        {
                            // A single name is re-read from MAIL_TO and kept as a one-element
                            // array, so the merge loop below handles both cases the same way.
                            sToUser = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString().TrimEnd(';');
                            saCc = new string[1];
                            saCc[0] = sToUser.ToString();
                            sToUser = sToUser.Replace("'", "''");
                        }
                        // Returns "LOGIN_NAME(USER_NAME)" as DISPLAY_TEXT for each recipient that
                        // matches a user, ordered by login.
                        saTemp[0] = "*, SELECT LOGIN_NAME + '(' + USER_NAME + ')'  AS DISPLAY_TEXT , LOGIN_NAME FROM USER_MSTR U  WHERE U.LOGIN_NAME IN (N'" + sToUser + "' ) ORDER BY U.LOGIN_NAME ";
                        // GetData must return 1. Otherwise its error, already written into the
                        // shared sErr, is thrown and shown by the catch below.
                        if (oTools.GetData(oTools.Native, saTemp, ref oToUserDetails, ref sErr) != 1) throw new System.ApplicationException(sErr);
                        // Display names are built only when at least one user matched and the
                        // first display text is non-empty; otherwise the raw MAIL_TO text is
                        // shown.
                        if (oToUserDetails != null && oToUserDetails.Tables.Count > 0 && oToUserDetails.Tables[0].Rows.Count > 0 && oToUserDetails.Tables[0].Rows[0]["DISPLAY_TEXT"].ToString() != "")
                        {
                            // Recipients without a matching LOGIN_NAME, such as external
                            // addresses, are appended with their raw text in both columns. They
                            // therefore appear after the matched users, unchanged.
                            foreach (string s in saCc)
                            {
                                if (oToUserDetails.Tables[0].Select("LOGIN_NAME = '" + s.ToString().Replace("'", "''") + "'").Length == 0)
                                {
                                    string sFullname = s.ToString();
                                    oToUserDetails.Tables[0].Rows.Add(new Object[] { sFullname, sFullname });
                                }
                            }
                            // Each display text is joined with a trailing ";", e.g. "alice(Alice
                            // A);ext@host;".
                            foreach (DataRow dRow in oToUserDetails.Tables[0].Rows)
                            {
                                sToUserFullName = sToUserFullName + dRow["DISPLAY_TEXT"].ToString() + ";";
                            }
                            txtTo.Text = sToUserFullName.ToString();
                            lblTo.Text = sToUserFullName.ToString();
                        }
                        else
                        {
                            // No user matched, so the stored MAIL_TO value is shown as is, with
                            // its separators untouched.
                            txtTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                            lblTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                        }
                    }
                    else
                    {
                        // An empty or separator-only MAIL_TO is shown as stored.
                        txtTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                        lblTo.Text = oDocDetails.Tables[0].Rows[0]["MAIL_TO"].ToString();
                    }

                    //CC Users
                    if (sCCUser.Length > 0)
                    {
                        // The CC list follows the same steps as the To list above. Note that saTo
                        // holds the CC names here.
                        if (sCCUser.Contains(';'))
                        {
                            saTo = sCCUser.Replace("; ", ";").Split(';');
                            sCCUser = string.Join("','", saTo.Select(sName => sName.Replace("'", "''"))).Trim();
                        }
                        else
                        {
                            sCCUser = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString().TrimEnd(';');
                            saTo = new string[1];
                            saTo[0] = sCCUser.ToString();
                            sCCUser = sCCUser.Replace("'", "''");
                        }
                        saTemp[0] = "*, SELECT LOGIN_NAME + '(' + USER_NAME + ')'  AS DISPLAY_TEXT , LOGIN_NAME FROM USER_MSTR U  WHERE U.LOGIN_NAME IN (N'" + sCCUser + "' ) ORDER BY U.LOGIN_NAME ";
                        if (oTools.GetData(oTools.Native, saTemp, ref oCCUserDetails, ref sErr) != 1) throw new System.ApplicationException(sErr);
                        if (oCCUserDetails != null && oCCUserDetails.Tables.Count > 0 && oCCUserDetails.Tables[0].Rows.Count > 0 && oCCUserDetails.Tables[0].Rows[0]["DISPLAY_TEXT"].ToString() != "")
                        {
                            foreach (string s in saTo)
                            {
                                if (oCCUserDetails.Tables[0].Select("LOGIN_NAME = '" + s.ToString().Replace("'", "''") + "'").Length == 0)
                                {
                                    string sFullname = s.ToString();
                                    oCCUserDetails.Tables[0].Rows.Add(new Object[] { sFullname, sFullname });
                                }
                            }
                            foreach (DataRow dRow in oCCUserDetails.Tables[0].Rows)
                            {
                                sCCUserfullName = sCCUserfullName + dRow["DISPLAY_TEXT"].ToString() + ";";
                            }
                            txtCC.Text = sCCUserfullName.ToString();
                            lblCC.Text = sCCUserfullName.ToString();
                        }
                        else
                        {
                            txtCC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                            lblCC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                        }
                    }
                    else
                    {
                        txtCC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                        lblCC.Text = oDocDetails.Tables[0].Rows[0]["MAIL_CC"].ToString();
                    }

                    // lblSubject is hidden, but its text is reused for the caption as
                    // "DOC_NO-SUBJECT".
                    lblSubject.Text = oDocDetails.Tables[0].Rows[0]["MAIL_SUBJECT"].ToString();
                    txtSub.Text = oDocDetails.Tables[0].Rows[0]["MAIL_SUBJECT"].ToString();

                    sDocNo = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();
                    this.Text = sDocNo + "-" + lblSubject.Text;
                    sFileName = oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString();
                    // File type is the extension of ORIGINAL_F_NAME including its dot, or empty if
                    // the name has none.
                    sFileType = Path.GetExtension(oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString());
                    sFILETYPE = sFileType;
                    // TryParse leaves 0 when CORR_MODE is empty or not numeric, which counts as
                    // not forwarded.
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["CORR_MODE"].ToString(), out iIsForwarded);

                    FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
                    // Each TryParse leaves 0 on an empty or non-numeric column.
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["FILE_ID"].ToString(), out iFileID);
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iGenoKey);
                    int.TryParse(oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString(), out iOrderId);

                    string sCorrespondencePath = sMainCorrespondencePath + oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString();
                    // FileID is first set to the stored file id; CopyCorrespondence may replace it
                    // with the id returned by the document service.
                    FileID = iFileID;
                    // Downloads the main file and shows it. Errors it reports are copied into the
                    // caller's string so that Load can react.
                    CopyCorrespondence(iFileID, ref sErr);
                    if (sErr.Length > 0)
                    {
                        rsErr = sErr;
                    }

                    // The main-correspondence button is shown only when CORR_MODE is 3 and hidden
                    // for every other value.
                    if (iIsForwarded == 3)
                    {
                        tsbMainCorres.Visible = true;
                    }
                    else
                    {
                        tsbMainCorres.Visible = false;
                    }
                }
                // Attachments are bound even when no details row was found, because this call sits
                // outside the row check.
                LinkedFilesDownload();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Requests a copy of the given file through the document service, downloads it into the
        /// per-login folder under a cleaned local name, and points the browser at it. Errors are
        /// shown as information messages here. rErr is set only for copy failures other than a file
        /// not yet uploaded.
        /// </summary>
        private void CopyCorrespondence(int iFileid, ref string rErr)
        {
            string sErr = string.Empty;
            cDocument oNucDoc;
            Shared.NucleusEnumerators.ReturnCode_Nucleus iRet = (Shared.NucleusEnumerators.ReturnCode_Nucleus)(-1);
            CSecurity oSec = new CSecurity(ref oTools);
            DataSet oNucParameters = new DataSet();
            DataRow oRow = null;
            string sPath = string.Empty;
            string sPath2 = string.Empty;
            try
            {
                oNucDoc = new cDocument(ref oTools);
                // Gets the parameter schema for COPY_DOCUMENT; anything other than OK aborts with
                // the service's error.
                iRet = oNucDoc.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.COPY_DOCUMENT, ref oNucParameters, ref sErr);
                if (iRet != (Shared.NucleusEnumerators.ReturnCode_Nucleus)(Shared.NucleusEnumerators.Document.ReturnValues.OK))
                {
                    throw new Exception(sErr);
                }
                // One INPUT_MAIN row with PROCESS_ID 1 asks for a copy of this single file.
                oRow = oNucParameters.Tables["INPUT_MAIN"].NewRow();
                oRow["PROCESS_ID"] = 1;
                oRow["FILE_ID"] = iFileid;
                oNucParameters.Tables["INPUT_MAIN"].Rows.Add(oRow);
                oNucParameters.AcceptChanges();
                FileID = Convert.ToInt32(oDocDetails.Tables[0].Rows[0]["FILE_ID"]);

                iRet = oNucDoc.CopyDocument(ref oNucParameters, ref sErr);
                // A -1 result whose message is exactly "Physical file not yet uploaded." returns
                // quietly, leaving the browser empty and rErr unchanged. Any other -1 result sets
                // rErr and is shown.
                if ((int)iRet == -1)
                {
                    if (sErr != "Physical file not yet uploaded.")
                    {
                        rErr = sErr;
                        throw new Exception(sErr);
                    }
                    return;
                }
                if ((oNucParameters != null) && (oNucParameters.Tables.Count >= 1) && (oNucParameters.Tables[0].Rows.Count >= 1))
                {
                    // CopyDocument fills the first result table with the download URL and the file
                    // id to use.
                    string sFileURL = oNucParameters.Tables[0].Rows[0]["FILE_URL"].ToString();

                    System.Int32 fileId = 0;
                    Int32.TryParse(oNucParameters.Tables[0].Rows[0]["FILE_ID"].ToString(), out fileId);

                    sOriginalName = oDocDetails.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString();
                    // Target is the per-login folder plus the cleaned original name, e.g.
                    // "...\<login>_Correspondence\memo.pdf".
                    sPath2 = sMainCorrespondencePath + GetLocalFileName(sOriginalName);
                    cFileManager oNucMgr = new cFileManager(ref oTools);
                    // DownloadFile must return 1; anything else is shown through the catch.
                    if (oNucMgr.DownloadFile(sFileURL, sPath2, ref sErr, fileId) != 1)
                    {
                        throw new Exception(sErr);
                    }
                    else
                    {
                        
                        // The Copy Out button later uses this id returned by the service rather
                        // than the stored FILE_ID.
                        FileID = fileId;

                        // The browser navigates only if the download actually produced the file;
                        // the absolute path becomes a file URI.
                        if (File.Exists(sPath2))
                        {
                            FileInfo fInfo = new FileInfo(sPath2);
                            Uri uri = new Uri(sPath2);
                            wbFile.Navigate(uri);
                        }

                    }
                }
                else
                    throw new Exception("Failed to get document details");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void tsbShowDetails_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Type 1 marks the new correspondence as a reply.
        /// </summary>
        private void tsbReply_Click(object sender, EventArgs e)
        {
            Reply(1);
        }

        /// <summary>
        /// Opens the new-correspondence form modally, linked to this item and prefilled from row 0
        /// of the details. iType 1 sets bReply and 2 sets bReplyAll; any other value sets neither.
        /// The preview closes once the dialog returns, whatever the user did in it.
        /// </summary>
        private void Reply(int iType)
        {
            int iOrderId = 0;
            string sOrderNo = string.Empty;
            int iCorrId = 0;
            int iDirection = 0;
            int iGenoKey = 0;
            string sDocumentNo = string.Empty;

            // Each TryParse leaves 0 for an empty or non-numeric column.
            int.TryParse(oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString(), out iOrderId);
            sOrderNo = oDocDetails.Tables[0].Rows[0]["ORDER_NO"].ToString();
            int.TryParse(oDocDetails.Tables[0].Rows[0]["CORR_ID"].ToString(), out iCorrId);
            int.TryParse(oDocDetails.Tables[0].Rows[0]["MAIL_DIRECTION"].ToString(), out iDirection);
            int.TryParse(oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iGenoKey);
            sDocumentNo = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();

            using (frmNewCorrespondence oReply = new frmNewCorrespondence(ref oTools))
            {
                oReply.iOrder_id = iOrderId;
                oReply.OrderNo = sOrderNo;
                // LinkCorrespodence 1, together with ParentDocId and iParentCorMailId, ties the
                // new mail to this one.
                oReply.LinkCorrespodence = 1;
                oReply.iParentCorMailId = iCorrId;
                oReply.MailDirection = iDirection;
                oReply.DocGenKey = iGenoKey;
                if (iType == 1)
                    oReply.bReply = true;
                else if(iType == 2)
                    oReply.bReplyAll = true;
                oReply.ParentDocId = iCorrespondenceId;
                oReply.DocumentNo = sDocumentNo;
                oReply.BringToFront();
                oReply.ShowDialog();
                oReply.Activate();
                oReply.Focus();
                oReply.Dispose();
            }
            // Closing here means that any of the reply actions ends the preview.
            Close();
        }

        /// <summary>
        /// Same setup as Reply, but it sets bForward instead of a reply flag, and it also closes
        /// the preview afterwards.
        /// </summary>
        private void tsbForward_Click(object sender, EventArgs e)
        {
            int iOrderId = 0;
            string sOrderNo = string.Empty;
            int iCorrId = 0;
            int iDirection = 0;
            int iGenoKey = 0;
            string sDocumentNo = string.Empty;

            int.TryParse(oDocDetails.Tables[0].Rows[0]["ORDER_ID"].ToString(), out iOrderId);
            sOrderNo = oDocDetails.Tables[0].Rows[0]["ORDER_NO"].ToString();
            int.TryParse(oDocDetails.Tables[0].Rows[0]["CORR_ID"].ToString(), out iCorrId);
            int.TryParse(oDocDetails.Tables[0].Rows[0]["MAIL_DIRECTION"].ToString(), out iDirection);
            int.TryParse(oDocDetails.Tables[0].Rows[0]["GENO_KEY"].ToString(), out iGenoKey);
            sDocumentNo = oDocDetails.Tables[0].Rows[0]["DOC_NO"].ToString();

            using (frmNewCorrespondence oForward = new frmNewCorrespondence(ref oTools))
            {
                oForward.iOrder_id = iOrderId;
                oForward.OrderNo = sOrderNo; 
                oForward.LinkCorrespodence = 1;
                oForward.iParentCorMailId = iCorrId;
                oForward.MailDirection = iDirection;
                oForward.DocGenKey = iGenoKey;
                oForward.ParentDocId = iCorrespondenceId;
                oForward.DocumentNo = sDocumentNo;
                oForward.BringToFront();
                oForward.bForward = true;

                oForward.ShowDialog();
                oForward.Activate();
                oForward.Focus();
                oForward.Dispose();
            }
            Close();
        }

        /// <summary>
        /// Starts a workflow for this document with the second argument false. The return code goes
        /// into iRet, and exceptions are caught without a message.
        /// </summary>
        private void tsbReview_Click(object sender, EventArgs e)
        {
            try
            {
                Document.DocumentTools oDocTools = new Document.DocumentTools(ref oTools);
                iRet = oDocTools.AssignWorkflow(iCorrespondenceId, false,ref sErr);
            }
            catch (Exception ex)
            {
            }
        }

        private void tsbAction_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Only for CORR_MODE 3. It reads usage information for this document, takes the smallest
        /// idoc_id in the correspondence_info table, and opens a second preview of that document
        /// modally. For example, ids 57 and 41 open 41. An empty table makes Compute return DBNull,
        /// the conversion throws, and the catch ends the handler without a message.
        /// </summary>
        private void tsbMainCorres_Click(object sender, EventArgs e)
        {
            try
            {
                if (iIsForwarded == 3)
                {
                    DataSet oDsTemp = new DataSet();
                    cDocument oDoc = new cDocument(ref oTools);
                    if (oDoc.GetUsageInformation(ref oDsTemp, iCorrespondenceId, 0, ref sErr) != (Shared.NucleusEnumerators.ReturnCode_Nucleus)(Nucleus_GateWay.DocumentUsageInformation.ReturnValues.OK))
                    {
                        throw new Exception(sErr);
                    }
                    int idocID = Convert.ToInt32(oDsTemp.Tables["correspondence_info"].Compute("min(idoc_id)", string.Empty));
                    // The nested preview keeps bIsCreator false, so its Reply buttons stay
                    // visible.
                    frmMailPreview oMail = new Correspondence.frmMailPreview(ref oTools);
                    oMail.iCorrespondenceId = idocID;
                    oMail.ShowDialog();
                }
            }
            catch (Exception)
            {
            }
        }

        private void tsbReplyAll_Click(object sender, EventArgs e)
        {
            // Type 2 marks the new correspondence as reply-all.
            Reply(2);
        }

        /// <summary>
        /// Creates, level by level, StartupPath\WRENCH
        /// TEMP\&lt;login&gt;_Correspondence\Attachments and stores the two folder paths with
        /// trailing backslashes. Existing folders are left as they are. If creation throws, the
        /// assignments below are skipped, the paths stay empty, and downloads then target relative
        /// names.
        /// </summary>
        private void CreateDirectory()
        {
            try
            {
                if (!System.IO.Directory.Exists(Application.StartupPath + "\\WRENCH TEMP"))
                    System.IO.Directory.CreateDirectory(Application.StartupPath + "\\WRENCH TEMP");
                if (!System.IO.Directory.Exists(Application.StartupPath + "\\WRENCH TEMP\\" + oTools.LoginName + "_Correspondence"))
                    System.IO.Directory.CreateDirectory(Application.StartupPath + "\\WRENCH TEMP\\" + oTools.LoginName + "_Correspondence");
                if (!System.IO.Directory.Exists(Application.StartupPath + "\\WRENCH TEMP\\" + oTools.LoginName + "_Correspondence\\Attachments"))
                    System.IO.Directory.CreateDirectory(Application.StartupPath + "\\WRENCH TEMP\\" + oTools.LoginName + "_Correspondence\\Attachments");
                sMainCorrespondencePath = Application.StartupPath + "\\WRENCH TEMP\\" + oTools.LoginName + "_Correspondence\\";
                sCorrespondenceAttachmentPath = Application.StartupPath + "\\WRENCH TEMP\\" + oTools.LoginName + "_Correspondence\\Attachments\\";
            }
            catch
            {
            }
        }

        /// <summary>
        /// Binds associated disk files, then referenced documents, into oDsAttachments and the list
        /// view. It then collapses the attachment strip when no rows were added. A Get_Associated
        /// result other than 1 throws; the catch then skips the referenced documents and the
        /// collapse, leaving the strip as the designer set it.
        /// </summary>
        private void LinkedFilesDownload()
        {
            DataSet oDsAttach = new DataSet();
            Utilities.DocumentTools oTools1 = new Utilities.DocumentTools(ref oTools);
            string sErr = string.Empty;
            try
            {
                // The numeric arguments are passed to Get_Associated as given, with this
                // document's id in the third position.
                if (oTools1.Get_Associated(-999, 100, iCorrespondenceId, -1, -1, ref oDsAttach, ref sErr) != 1)
                {
                    throw new Exception(sErr);
                }
                if ((oDsAttach != null) && (oDsAttach.Tables.Count > 0) && (oDsAttach.Tables[0].Rows.Count > 0))
                {
                    BindAttachments(oDsAttach);
                }
                GetReferencedDocs();
                // The strip above the viewer is shown only when at least one attachment row
                // exists.
                if (oDsAttachments != null & oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    splitContainer2.Panel1Collapsed = false;
                }
                else splitContainer2.Panel1Collapsed = true;
            }
            catch (Exception ex1)
            {
            }
        }

        /// <summary>
        /// Copies associations of the IDOC linked type into DISK rows and list items. ASSO_ID holds
        /// DOC_ID_ASSO, which the copy-out and open paths later map to a FILE_ID through
        /// DOC_INFO_ASSO. ASSO_ID is an Int32 column, so a value that will not convert throws, and
        /// the catch stops binding the rows that remain.
        /// </summary>
        private void BindAttachments(DataSet oDsAttach)
        {
            try
            {
                DataRow[] oTempRows = oDsAttach.Tables[0].Select("ASSOCIATION_TYPE=" + Convert.ToString((int)Shared.NucleusEnumerators.LinkedType.IDOC));
                if (oTempRows.Length > 0)
                {
                    CreateAttachmentDataset();
                    DataRow oRow;
                    for (int iCounter = 0; iCounter < oTempRows.Length; iCounter++)
                    {
                        oRow = oDsAttachments.Tables[0].NewRow();
                        oRow["FILE_NAME"] = oTempRows[iCounter]["ORIGINAL_F_NAME"].ToString();
                        oRow["FILE_TYPE"] = Path.GetExtension(oTempRows[iCounter]["ORIGINAL_F_NAME"].ToString());
                        oRow["ASSO_ID"] = oTempRows[iCounter]["DOC_ID_ASSO"].ToString();
                        oRow["ROW_STATUS"] = "O";
                        oRow["ATTACH_TYPE"] = "DISK";
                        oDsAttachments.Tables[0].Rows.Add(oRow);
                        AttachToList(Path.GetExtension(oTempRows[iCounter]["ORIGINAL_F_NAME"].ToString()), oTempRows[iCounter]["ORIGINAL_F_NAME"].ToString());
                    }
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Picks an icon by case-insensitive extension, with "WRENCH" as the pseudo type for
        /// referenced documents. An unmatched extension keeps index 0, which is the "pdf.png" image
        /// in imgAttach. The item text is the file name, and the handlers use it to find the row,
        /// so two attachments with the same name resolve to the first row.
        /// </summary>
        private void AttachToList(string sFileType, string sFileName)
        {

            int iRetVal = 0;
            string sFileID = string.Empty;
            int iDocID = 0;

            try
            {
                switch (sFileType.ToUpper())
                {
                    case ".DOC":
                    case ".DOCX":
                    case ".RTF":
                        iRetVal = imgAttach.Images.IndexOfKey("msword.png");
                        break;
                    case ".XLS":
                    case ".XLSX":
                        iRetVal = imgAttach.Images.IndexOfKey("excel.png");
                        break;
                    case ".PPT":
                    case ".PPTX":
                        iRetVal = imgAttach.Images.IndexOfKey("msp.png");
                        break;
                    case ".PDF":
                        iRetVal = imgAttach.Images.IndexOfKey("pdf.png");
                        break;
                    case ".JPG":
                        iRetVal = imgAttach.Images.IndexOfKey("jpg.png");
                        break;
                    case ".PNG":
                        iRetVal = imgAttach.Images.IndexOfKey("png.png");
                        break;
                    case ".MSG":
                        iRetVal = imgAttach.Images.IndexOfKey("mail.png");
                        break;
                    case ".TXT":
                        iRetVal = imgAttach.Images.IndexOfKey("text.png");
                        break;
                    case "WRENCH":
                        iRetVal = imgAttach.Images.IndexOfKey("App.ico");
                        break;
                    default:
                        break;
                }
                ListViewItem oItem = new ListViewItem(sFileName, iRetVal);
                // The sub-item Tag holds iDocID, which stays 0 here; lookups go through the item
                // text, not the Tag.
                oItem.SubItems[0].Name = sFileName + " ;";
                oItem.SubItems[0].Tag = iDocID;
                oItem.SubItems[0].Font = new System.Drawing.Font(lsvAttachment.Font, System.Drawing.FontStyle.Underline);
                lsvAttachment.Items.AddRange(new ListViewItem[] { oItem });
            }
            catch
            {

            }
        }

        /// <summary>
        /// Builds the attachment table schema only once. Both binders call this method, so the
        /// second call reuses the table and appends to it. SOURCE_LOCATION is declared but nothing
        /// here fills it.
        /// </summary>
        private void CreateAttachmentDataset()
        {
            if (oDsAttachments == null || oDsAttachments.Tables.Count == 0)
            {
                oDsAttachments = new DataSet();
                oDsAttachments.Tables.Add();
                oDsAttachments.Tables[0].Columns.Add("SOURCE_LOCATION", typeof(String));
                oDsAttachments.Tables[0].Columns.Add("FILE_NAME", typeof(String));
                oDsAttachments.Tables[0].Columns.Add("FILE_TYPE", typeof(String));
                oDsAttachments.Tables[0].Columns.Add("ASSO_ID", typeof(Int32));
                oDsAttachments.Tables[0].Columns.Add("ATTACH_TYPE", typeof(String));
                oDsAttachments.Tables[0].Columns.Add("ROW_STATUS", typeof(String));
                oDsAttachments.Tables[0].Columns.Add("IS_LATEST_REVISION_VERSION", typeof(Int32));
                this.oDsAttachments.AcceptChanges();
            }
        }

        /// <summary>
        /// Adds one WRENCH row per document this correspondence references, as recorded in
        /// DOC_REF_DOC. For each reference it looks up the exact revision and version referenced in
        /// the current, revision and version tables and picks which id to store as ASSO_ID. All
        /// failures are swallowed, so missing references simply do not appear.
        /// </summary>
        private void GetReferencedDocs()
        {
            try
            {
                string[] sSql = new string[1];
                DataSet oDs = new DataSet();
                DataSet oDsTemp = new DataSet();
                DataSet oDsTemp2 = new DataSet();
                Int32 iReferencedFileID = -1;
                Int32 iRetVal = 0;
                string sErr = string.Empty;
                string sFileType = string.Empty;
                string sFromTable = string.Empty;

                sSql[0] = "*," +
                          " SELECT DI.DOC_NO,DI.FILE_ID,DRD.REF_INT_REV_NO,DRD.REF_VERSION_NO,DI.VERSION_NO," +
                            "FI.FILE_TYPE,DRD.REF_IDOC_ID,DRD.IDOC_ID FROM DOC_REF_DOC DRD " +
                            "INNER JOIN DOC_INFO DI ON DI.IDOC_ID=DRD.REF_IDOC_ID " +
                            "INNER JOIN FILE_INDEX FI ON FI.FILE_ID =DI.FILE_ID WHERE DRD.IDOC_ID=" + iCorrespondenceId + "";

                // GetData must return a positive value before any row is read; otherwise nothing
                // is added.
                iRetVal = oTools.GetData(oTools.Native, sSql, ref oDs, ref sErr);
                if (iRetVal > 0)
                {
                    if ((oDs != null) && (oDs.Tables.Count > 0) && (oDs.Tables[0].Rows.Count > 0))
                    {
                        CreateAttachmentDataset();
                        DataRow oRow;
                        for (int i = 0; i < oDs.Tables[0].Rows.Count; i++)
                        {
                            // Reset for each reference, so a failed lookup cannot reuse the
                            // previous reference's file id or source table.
                            iReferencedFileID = -1;
                            sFromTable = string.Empty;

                            // The UNION searches the current, revision and version tables for the
                            // referenced IDOC_ID, INT_REV_NO and VERSION_NO, and FROM_TABLE
                            // records which table matched.
                            sSql[0] = "*," +
                           " SELECT DOC_INFO.FILE_ID, 'DOC_INFO' AS FROM_TABLE, FILE_INDEX.FILE_TYPE FROM DOC_INFO " +
                           " LEFT JOIN FILE_INDEX ON FILE_INDEX.FILE_ID=DOC_INFO.FILE_ID " +
                           " WHERE DOC_INFO.IDOC_ID=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_IDOC_ID"].ToString()) + " AND DOC_INFO.INT_REV_NO=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_INT_REV_NO"].ToString()) + " AND DOC_INFO.VERSION_NO=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_VERSION_NO"].ToString()) + "" +
                           " UNION" +
                           " SELECT DOC_INFO_REV.FILE_ID, 'DOC_INFO_REV' AS FROM_TABLE, FILE_INDEX.FILE_TYPE FROM DOC_INFO_REV " +
                           " LEFT JOIN FILE_INDEX ON FILE_INDEX.FILE_ID=DOC_INFO_REV.FILE_ID " +
                           " WHERE DOC_INFO_REV.IDOC_ID=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_IDOC_ID"].ToString()) + " AND DOC_INFO_REV.INT_REV_NO=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_INT_REV_NO"].ToString()) + " AND DOC_INFO_REV.VERSION_NO=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_VERSION_NO"].ToString()) + "" +
                           " UNION" +
                           " SELECT DOC_INFO_VER.FILE_ID, 'DOC_INFO_VER' AS FROM_TABLE, FILE_INDEX.FILE_TYPE " +
                           " FROM DOC_INFO_VER LEFT JOIN FILE_INDEX ON FILE_INDEX.FILE_ID=DOC_INFO_VER.FILE_ID " +
                           " WHERE DOC_INFO_VER.IDOC_ID=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_IDOC_ID"].ToString()) + " AND DOC_INFO_VER.INT_REV_NO=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_INT_REV_NO"].ToString()) + " AND DOC_INFO_VER.VERSION_NO=" + Convert.ToInt32(oDs.Tables[0].Rows[i]["REF_VERSION_NO"].ToString()) + "";

                            iRetVal = oTools.GetData(oTools.Native, sSql, ref oDsTemp, ref sErr);
                            if (iRetVal > 0)
                            {
                                if ((oDsTemp != null) && (oDsTemp.Tables.Count > 0) && (oDsTemp.Tables[0].Rows.Count > 0))
                                {
                                    // Only the first returned row is used; TryParse leaves -1 if
                                    // its FILE_ID is empty.
                                    Int32.TryParse(oDsTemp.Tables[0].Rows[0]["FILE_ID"].ToString(), out iReferencedFileID);
                                    sFromTable = oDsTemp.Tables[0].Rows[0]["FROM_TABLE"].ToString();
                                    sFileType = oDsTemp.Tables[0].Rows[0]["FILE_TYPE"].ToString();
                                }
                            }
                            oRow = oDsAttachments.Tables[0].NewRow();
                            oRow["FILE_NAME"] = oDs.Tables[0].Rows[i]["DOC_NO"].ToString();
                            // For CORR_MODE 3, ASSO_ID stores the referenced document id and the
                            // row counts as latest. In the double-click path that id goes to
                            // LoadCorrespondenceDetails instead of being downloaded.
                            if (iIsForwarded == 3)
                            {
                                oRow["ASSO_ID"] = oDs.Tables[0].Rows[i]["REF_IDOC_ID"].ToString();
                                oRow["IS_LATEST_REVISION_VERSION"] = 1;
                                oRow["FILE_TYPE"] = oDs.Tables[0].Rows[i]["FILE_TYPE"].ToString();
                            }
                            else
                            {
                                // Otherwise the resolved file id is used when it is positive.
                                // IS_LATEST_REVISION_VERSION becomes 1 only when the match came
                                // from DOC_INFO; a match from DOC_INFO_REV or DOC_INFO_VER gives
                                // 0, and DownloadAttachment then shows message M_17422 before
                                // downloading.
                                if (iReferencedFileID > 0)
                                {
                                    oRow["ASSO_ID"] = iReferencedFileID.ToString();
                                    oRow["FILE_TYPE"] = sFileType;
                                    if (sFromTable != "DOC_INFO")
                                    {
                                        oRow["IS_LATEST_REVISION_VERSION"] = 0;
                                    }
                                    else
                                    {
                                        oRow["IS_LATEST_REVISION_VERSION"] = 1;
                                    }
                                }
                                else
                                {
                                    // With no resolved file, the row falls back to the FILE_ID and
                                    // FILE_TYPE of the document's current record.
                                    oRow["ASSO_ID"] = oDs.Tables[0].Rows[i]["FILE_ID"].ToString();
                                    oRow["IS_LATEST_REVISION_VERSION"] = 1;
                                    oRow["FILE_TYPE"] = oDs.Tables[0].Rows[i]["FILE_TYPE"].ToString();
                                }
                            }
                            oRow["ATTACH_TYPE"] = "WRENCH";
                            oRow["ROW_STATUS"] = "O";
                            oDsAttachments.Tables[0].Rows.Add(oRow);
                            // Passing "WRENCH" as the type selects the App.ico icon, and DOC_NO
                            // becomes both the item text and FILE_NAME.
                            AttachToList("WRENCH", oDs.Tables[0].Rows[i]["DOC_NO"].ToString());
                        }
                    }
                }

            }
            catch
            {
            }
        }

        /// <summary>
        /// The context menu's View simply runs the double-click handler.
        /// </summary>
        private void viewToolStripMenuItem_Click(object sender, EventArgs e)
        {
            lsvAttachment_DoubleClick(sender, e);
        }

        /// <summary>
        /// Copies the selected attachment out through CopyOut. WRENCH rows pass ASSO_ID directly,
        /// and DISK rows first map ASSO_ID to FILE_ID through DOC_INFO_ASSO. With no selection
        /// nothing happens, and any exception is caught without a message.
        /// </summary>
        private void saveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                if (lsvAttachment.SelectedItems.Count > 0)
                {
                    DataRow[] oDRow = oDsAttachments.Tables[0].Select("FILE_NAME='" + lsvAttachment.SelectedItems[0].Text.Replace("'", "''") + "'");
                    // If no row matches the item text, indexing throws and the catch ends the
                    // handler silently.
                    DataRow oRow = oDRow[0];
                    if (oRow != null)
                    {
                        if (oRow["ROW_STATUS"] != null)
                        {
                            int fileID = 0;
                            int.TryParse(oRow["ASSO_ID"].ToString(), out fileID);
                            if (oRow["ATTACH_TYPE"].ToString() == "WRENCH")
                            {
                                CopyOut(fileID);
                            }
                            else if (oRow["ATTACH_TYPE"].ToString() == "DISK")
                            {
                                string[] sSql1 = new string[1];
                                string sErr1 = string.Empty;
                                DataSet oDs1 = new DataSet();
                                int fileID2 = 0;
                                // A DISK row's ASSO_ID is a DOC_ID_ASSO, so the real file id comes
                                // from DOC_INFO_ASSO. If no row comes back, CopyOut is not called.
                                sSql1[0] = "*,SELECT FILE_ID FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO=" + fileID;
                                iRet = oTools.GetData(oTools.Native, sSql1, ref oDs1, ref sErr1);
                                if ((oDs1 != null) && (oDs1.Tables.Count > 0) && (oDs1.Tables[0].Rows.Count > 0))
                                {
                                    int.TryParse(oDs1.Tables[0].Rows[0]["FILE_ID"].ToString(),out fileID2);
                                    CopyOut(fileID2);
                                }
                            }

                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Downloads one attachment row into the attachments folder and reports the local path
        /// through sTargetPath. It returns false only when the service says the physical file is
        /// not yet uploaded. Other failures throw to the caller, and an unknown ATTACH_TYPE returns
        /// true with the path unchanged.
        /// </summary>
        private bool DownloadAttachment(DataRow oRow, ref string sTargetPath)
        {
            string sErr = string.Empty;
            Int32 iReferenceId = 0;
            string sName = string.Empty;
            string sFileType = string.Empty;
            int iIsLatestRevisionVersion = -1;

            Int32.TryParse(oRow["ASSO_ID"].ToString(), out iReferenceId);
            Int32.TryParse(oRow["IS_LATEST_REVISION_VERSION"].ToString(), out iIsLatestRevisionVersion);
            sName = oRow["FILE_NAME"].ToString();
            sFileType = Convert.ToString(oRow["FILE_TYPE"]);
            if (oRow["ATTACH_TYPE"].ToString() == "DISK")
            {
                // DISK files are saved under their cleaned FILE_NAME. Their FILE_ID comes from
                // DOC_INFO_ASSO and stays 0 when no row is found.
                sTargetPath = sCorrespondenceAttachmentPath + GetLocalFileName(sName);

                string[] sSql1 = new string[1];
                DataSet oDs1 = new DataSet();
                Int32 fileId2 = 0;
                sSql1[0] = "*,SELECT FILE_ID FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO=" + iReferenceId;
                iRet = oTools.GetData(oTools.Native, sSql1, ref oDs1, ref sErr);
                if ((oDs1 != null) && (oDs1.Tables.Count > 0) && (oDs1.Tables[0].Rows.Count > 0))
                {
                    Int32.TryParse(oDs1.Tables[0].Rows[0]["FILE_ID"].ToString(), out fileId2);
                }
                FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
                oFileManager.Copy(fileId2, sTargetPath, ref sErr, 0);
            }
            else if (oRow["ATTACH_TYPE"].ToString() == "WRENCH")
            {
                // A non-latest referenced version only triggers an information message; the
                // download still goes ahead.
                if (iIsLatestRevisionVersion != 1)
                {
                    MessageBox.Show(WMsg.MsgManager.GetMessage("M_17422"), oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                sName = GetLocalFileName(sName);
                // WRENCH rows are named after DOC_NO plus their FILE_TYPE, e.g. "DOC-001" and
                // ".pdf" give "...\Attachments\DOC-001.pdf".
                sTargetPath = sCorrespondenceAttachmentPath + sName + GetLocalFileName(sFileType);

                DataSet oNucParameters = new DataSet();
                Nucleus_GateWay.cDocument oNucDoc = new Nucleus_GateWay.cDocument(ref oTools);
                Shared.NucleusEnumerators.ReturnCode_Nucleus iRetNuc = (Shared.NucleusEnumerators.ReturnCode_Nucleus)(-1);
                if (oNucDoc.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.COPY_DOCUMENT, ref oNucParameters, ref sErr) != (Shared.NucleusEnumerators.ReturnCode_Nucleus)(Shared.NucleusEnumerators.Document.ReturnValues.OK))
                {
                    throw new Exception(sErr);
                }
                DataRow oRow2 = oNucParameters.Tables["INPUT_MAIN"].NewRow();
                oRow2["PROCESS_ID"] = 1;
                // Here ASSO_ID is used as the file id to copy.
                oRow2["FILE_ID"] = iReferenceId;
                oNucParameters.Tables["INPUT_MAIN"].Rows.Add(oRow2);
                oNucParameters.AcceptChanges();
                iRetNuc = oNucDoc.CopyDocument(ref oNucParameters, ref sErr);
                if ((int)iRetNuc == -1)
                {
                    if (sErr != "Physical file not yet uploaded.")
                        throw new Exception(sErr);
                    else
                        return false;
                }
                if ((oNucParameters != null) && (oNucParameters.Tables.Count >= 1) && (oNucParameters.Tables[0].Rows.Count >= 1))
                {
                    string sFileURL = oNucParameters.Tables[0].Rows[0]["FILE_URL"].ToString();

                    cFileManager oNucMgr = new cFileManager(ref oTools);

                    try
                    {
                        // An older copy is deleted first; if deletion fails, the error is ignored
                        // and the download still writes to the same path.
                        if (System.IO.File.Exists(sTargetPath))
                            System.IO.File.Delete(sTargetPath);
                    }
                    catch
                    {

                    }

                    // DownloadFile must return 1; otherwise its error is thrown to the caller,
                    // which shows it.
                    if (oNucMgr.DownloadFile(sFileURL, sTargetPath, ref sErr, iReferenceId) != 1)
                    {
                        throw new Exception(sErr);
                    }
                }
                else
                    throw new Exception("Failed to get document details");
            }
            return true;
        }

        private void gvAttachments_DoubleClick(object sender, EventArgs e)
        {
            bool bRet = false;
        }

        /// <summary>
        /// Strips characters that are illegal in file names through the tools object, then keeps
        /// only the last path segment. The result is a bare name to append to the temp folders.
        /// </summary>
        private string GetLocalFileName(string sName)
        {
            return Path.GetFileName(oTools.RemoveIllegalCharacters_In_FileNames(sName));
        }

        /// <summary>
        /// Returns CREATED_BY for the given document. It returns an empty string when the query
        /// does not return 1, when no row exists, or after an exception, which is logged. Query
        /// errors go into the shared sErr field.
        /// </summary>
        private string CheckCreator(int iObjId)
        {
            string sCreater = string.Empty;
            try
            {
                string[] sSql = new string[1];
                DataSet oDs = new DataSet();
                sSql[0] = "*,SELECT CREATED_BY FROM DOC_INFO WHERE IDOC_ID=" + iObjId;
                if (oTools.GetData(oTools.Native, sSql, ref oDs, ref sErr) == 1)
                {
                    if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                    {
                        sCreater = oDs.Tables[0].Rows[0]["CREATED_BY"].ToString();
                    }
                    else sCreater = string.Empty;
                }
                return sCreater;
            }
            catch (Exception ex)
            {
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "CheckCreator", this.Name, "Correspondence");
                }
                catch
                {
                }
                return sCreater = string.Empty;
            }
        }

        /// <summary>
        /// Copies one file to a location the user picks. It gathers file names and the user's
        /// default copy-out path, lets ValidateCommonCopyOutPath adjust that path, asks the service
        /// for a copy, and shows a save dialog when exactly one row can be copied. It then
        /// downloads the file. Rows that could not be copied are summarised in a status window when
        /// the service returned 2. Exceptions are shown as warnings.
        /// </summary>
        private void CopyOut(int iFileId)
        {
            string[] sSQLs = new string[3];
            string sErr = string.Empty;
            DataSet oDs = new DataSet();
            string sRelFolder = string.Empty;
            string sCopyOutPath1 = string.Empty;
            string sCopyOutPath = string.Empty;
            try
            {
                // The four SELECTs look up the file as a version, a revision, a current document
                // and an association. Each returns FILE_ID, ORIGINAL_F_NAME and FILE_TYPE, ordered
                // with the highest GENO_KEY first.
                sSQLs[0] = "*, SELECT DIV.IDOC_ID,0 GENO_KEY,0 ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION,FI.FILE_TYPE " +
                                  "FROM FILE_INDEX FI " +
                                  "LEFT JOIN DOC_INFO_VER DIV ON FI.FILE_ID = DIV.FILE_ID " +
                                  "WHERE FI.FILE_ID IN (" + iFileId + ")AND FILE_COMPOSITION IS NOT NULL " +
                                 "UNION " +
                                 "SELECT  DIR.IDOC_ID,GENO_KEY,ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION,FI.FILE_TYPE " +
                                  "FROM FILE_INDEX FI " +
                                  "LEFT JOIN DOC_INFO_REV DIR ON FI.FILE_ID = DIR.FILE_ID " +
                                  "WHERE FI.FILE_ID IN ( " + iFileId + ")AND FILE_COMPOSITION IS NOT NULL " +
                                 "UNION " +
                                 "SELECT DI.IDOC_ID,GENO_KEY,ORDER_ID, FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION,FI.FILE_TYPE " +
                                  "FROM FILE_INDEX FI " +
                                  "LEFT JOIN DOC_INFO DI ON FI.FILE_ID = DI.FILE_ID " +
                                  "WHERE FI.FILE_ID IN (" + iFileId + ")AND FILE_COMPOSITION IS NOT NULL " +
                                 "UNION " +
                                 "SELECT DIA.LINK_OBJECT_ID as IDOC_ID,0 GENO_KEY,0 ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION=NULL,FI.FILE_TYPE " +
                                 "FROM FILE_INDEX FI " +
                                 "INNER JOIN DOC_INFO_ASSO DIA ON FI.FILE_ID = DIA.FILE_ID " +
                                 "WHERE FI.FILE_ID IN (" + iFileId + ") order by GENO_KEY desc";
                sSQLs[1] = "*,SELECT S_COPY_OPT,DEFAULT_COPY_OUT_PATH FROM USER_MSTR WHERE LOGIN_NAME = N'" + oTools.LoginName.Trim().Replace("'", "''") + " '";
                sSQLs[2] = "*,SELECT M__COPY_OPT FROM USER_MSTR WHERE LOGIN_NAME = N'" + oTools.LoginName.Trim().Replace("'", "''") + " '";
                // A GetData result other than 1 shows the error and stops before anything is
                // copied.
                iRet = oTools.GetData(oTools.Native, sSQLs, ref oDs, ref sErr);
                if (iRet != 1)
                {
                    MessageBox.Show(sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }

                // The default path is read from the second result table, which is the one holding
                // the user's copy-out settings.
                if (oDs != null && oDs.Tables.Count > 1 && oDs.Tables[1].Rows.Count > 0)
                    sCopyOutPath1 = oDs.Tables[1].Rows[0]["DEFAULT_COPY_OUT_PATH"].ToString().Trim();

                bool bRetVal = false;
                Utilities.DocumentTools oTools1 = new Utilities.DocumentTools(ref oTools);
                // The validator may replace the path and sets bRetVal. A -1 result stops the copy
                // only when it also returns error text.
                iRet = oTools1.ValidateCommonCopyOutPath(iGenoKey, iOrderId, ref bRetVal, ref sCopyOutPath1, ref sErr);
                if (iRet == -1)
                {
                    if (sErr.Length > 0)
                    {
                        throw new Exception(sErr);
                    }
                }

                int iRetFileId = -1;
                string sRetError = string.Empty;
                string sRetFileURL = "";
                string sErrMessage1 = string.Empty;
                DataSet oNucParameters = new DataSet();
                DataSet oSucessFailResult = new DataSet();
                DataRow oRow1 = null;

                Nucleus_GateWay.cDocument oNucDoc = new Nucleus_GateWay.cDocument(ref oTools);
                Shared.NucleusEnumerators.ReturnCode_Nucleus iRetNuc1 = (Shared.NucleusEnumerators.ReturnCode_Nucleus)(-1);

                if (oNucDoc.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.COPY_DOCUMENT, ref oNucParameters, ref sRetError) != (Shared.NucleusEnumerators.ReturnCode_Nucleus)(Shared.NucleusEnumerators.Document.ReturnValues.OK))
                {
                    throw new Exception(sRetError);
                }
                oRow1 = oNucParameters.Tables["INPUT_MAIN"].NewRow();
                oRow1["PROCESS_ID"] = 1;
                oRow1["FILE_ID"] = iFileId;
                oNucParameters.Tables["INPUT_MAIN"].Rows.Add(oRow1);
                oNucParameters.AcceptChanges();

                // Unlike CopyCorrespondence, any -1 result here aborts, including a file that is
                // not yet uploaded.
                iRetNuc1 = oNucDoc.CopyDocument(ref oNucParameters, ref sRetError);
                if ((int)iRetNuc1 == -1)
                {
                    throw new Exception(sRetError);
                }
                if ((oNucParameters != null) && (oNucParameters.Tables.Count >= 1) && (oNucParameters.Tables[0].Rows.Count >= 1))
                {
                    // The primary key on FILE_ID makes Merge match rows by file id and add
                    // ORIGINAL_F_NAME to them, rather than append new rows. ToTable with distinct
                    // collapses the repeated FILE_ID and name pairs that the UNION produces for
                    // different IDOC_IDs.
                    oNucParameters.Tables["INPUT_MAIN"].PrimaryKey = new DataColumn[] { oNucParameters.Tables["INPUT_MAIN"].Columns["FILE_ID"] };
                    oNucParameters.Tables["INPUT_MAIN"].Merge(new DataView(oDs.Tables[0]).ToTable(true, "FILE_ID", "ORIGINAL_F_NAME"));
                }
                else
                    throw new Exception("Failed to get document details");

                cUtilities oUtils;
                cFileManager oNucMgr;
                DataRow[] oDRows = oNucParameters.Tables[0].Select(" _PROCESS_STATUS_=1 AND CAN_COPY = 1");
                // The dialog and download run only when exactly one row was processed and may be
                // copied; zero or several such rows skip straight to the failure summary.
                if (oDRows != null && oDRows.Length == 1)
                {
                    // sRelFolder is still empty at this point, so the suggested name is always the
                    // original file name, cleaned of illegal characters.
                    if (sRelFolder == string.Empty)
                    {
                        sRelFolder = oDRows[0]["ORIGINAL_F_NAME"].ToString();
                    }
                    sRelFolder = oTools.RemoveIllegalCharacters_In_FileNames(sRelFolder);
                    SaveFileDialog dlgSave = new SaveFileDialog();
                    dlgSave.Filter = "All files (*.*)|*.*";
                    dlgSave.OverwritePrompt = true;
                    // The dialog opens in the default copy-out folder only if that folder exists.
                    if (System.IO.Directory.Exists(sCopyOutPath1))
                        dlgSave.InitialDirectory = sCopyOutPath1;
                    dlgSave.FileName = sRelFolder;
                    dlgSave.AddExtension = true;
                    if (dlgSave.ShowDialog() == DialogResult.OK)
                    {
                        // When the validator leaves bRetVal false, the chosen path must start with
                        // the default folder, and the comparison is case-sensitive. For example, a
                        // default of "D:\Out" rejects "E:\x.pdf". An empty default passes every
                        // path, because every string starts with the empty string.
                        if (bRetVal == false)
                        {
                            if (!dlgSave.FileName.StartsWith(sCopyOutPath1))
                            {
                                sErr = "Copy Out path should begin with " + sCopyOutPath1;
                                MessageBox.Show(sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                return;
                            }
                        }
                        sCopyOutPath1 = dlgSave.FileName;

                        sCopyOutPath = System.IO.Path.GetFileName(sCopyOutPath1);

                        // If the chosen leaf differs from the original name, FILE_TYPE is
                        // appended. For example, picking "summary" for "report.pdf" saves as
                        // "summary" followed by the FILE_TYPE value.
                        if (oDs.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString() != sCopyOutPath)
                        {
                            sCopyOutPath1 = sCopyOutPath1 + oDs.Tables[0].Rows[0]["FILE_TYPE"].ToString();
                        }
                    }
                    else
                    {
                        // Cancelling ends the copy without downloading. The message text is only
                        // stored in the local error string.
                        sErr = WMsg.MsgManager.GetMessage("M_6610");
                        return;
                    }
                    // The URL comes from INPUT_MAIN, and the file id from the first parameter
                    // table replaces the argument for the download.
                    sRetFileURL = oNucParameters.Tables["INPUT_MAIN"].Rows[0]["FILE_URL"].ToString();

                    Int32.TryParse(oNucParameters.Tables[0].Rows[0]["FILE_ID"].ToString(), out iFileId);

                    oNucMgr = new cFileManager(ref oTools);

                    if (oNucMgr.DownloadFile(sRetFileURL, sCopyOutPath1, ref sRetError, iFileId) != 1)
                    {
                        throw new Exception(sRetError);
                    }
                }

                // Selects rows that were not processed or that were processed but may not be
                // copied; ISNULL treats a missing CAN_COPY as 0.
                DataRow[] oDRows1 = oNucParameters.Tables[0].Select(" _PROCESS_STATUS_<>1 OR (_PROCESS_STATUS_ = 1 AND ISNULL(CAN_COPY, 0) <> 1)");
                if (oDRows1 == null || oDRows1.Length == 0)
                {
                }
                else
                {
                    oUtils = new cUtilities(ref oTools);
                    if ((int)iRetNuc1 == -1 && oNucParameters != null && oNucParameters.Tables.Count > 1 && oNucParameters.Tables[1].Rows.Count > 1)
                    {
                        oSucessFailResult = new DataSet();
                        oSucessFailResult.Merge(oNucParameters.Tables[1]);
                        sErrMessage1 = "Copy Out operation failed for the following documents";
                        iRet = oUtils.CreateErrorTable(ref oSucessFailResult, ref sErr);
                        if (iRet == -1 && sErr.Length > 0)
                        {
                            MessageBox.Show(sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }
                        if (oSucessFailResult != null && oSucessFailResult.Tables.Count > 0 && oSucessFailResult.Tables[0].Rows.Count > 0)
                        {
                            oUtils.ShowHelpWindow(oSucessFailResult, sErrMessage1, 0, ref iRetFileId);
                        }
                        return;
                    }
                    else if (iRetNuc1 == (Shared.NucleusEnumerators.ReturnCode_Nucleus)2 && oNucParameters != null && oNucParameters.Tables.Count > 1 && oNucParameters.Tables[1].Rows.Count > 0)
                    {
                        oSucessFailResult = new DataSet();
                        oSucessFailResult.Merge(oNucParameters.Tables[1]);
                        sErrMessage1 = "Copy Out operation status for the following documents.";
                        iRet = oUtils.CreateErrorTable(ref oSucessFailResult, ref sErr);
                        if (iRet == -1 && sErr.Length > 0)
                        {
                            MessageBox.Show(sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }
                        if (oSucessFailResult != null && oSucessFailResult.Tables.Count > 0 && oSucessFailResult.Tables[0].Rows.Count > 0)
                        {
                            oUtils.ShowHelpWindow(oSucessFailResult, sErrMessage1, 0, ref iRetFileId);
                        }
                    }
                    else if ((int)iRetNuc1 == -1 && sRetError.Length > 0)
                    {
                        MessageBox.Show(sRetError, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Copies out the main correspondence using FileID as Load left it, which is the service's
        /// file id when the main download succeeded.
        /// </summary>
        private void tsbCopyCorres_Click(object sender, EventArgs e)
        {
            string sErr = string.Empty;
            CopyOut(FileID);
            if (sErr != string.Empty)
            {

            }
        }

        /// <summary>
        /// Passes the caption and the form to UIOperations.Close; exceptions are ignored, so
        /// closing is never blocked.
        /// </summary>
        private void frmMailPreview_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                UIOperations.Close(this.Text, this);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Opens the selected attachment. In CORR_MODE 3, rows other than DISK are shown through
        /// oTools.oICorrObj.LoadCorrespondenceDetails with ASSO_ID, and DISK rows are downloaded
        /// and opened. In other modes the row is downloaded, and it is opened only when the
        /// download returned true. Errors, including no matching row, are shown and logged.
        /// </summary>
        private void lsvAttachment_DoubleClick(object sender, EventArgs e)
        {
            string sTargetPath = string.Empty;
            DataSet oCorrDetails = new DataSet();
            int iReturn = 0;
            try
            {
                if (lsvAttachment.SelectedItems.Count > 0)
                {
                    if (iIsForwarded == 3)
                    {
                        DataRow[] oRow = oDsAttachments.Tables[0].Select("FILE_NAME='" + lsvAttachment.SelectedItems[0].Text.Replace("'", "''") + "'");
                        int iID = 0;
                        string sAttachType = string.Empty;
                        if (oRow.Length != 0)
                        {
                            sAttachType = oRow[0]["ATTACH_TYPE"].ToString();
                            if (sAttachType != "DISK")
                            {
                                int.TryParse(oRow[0]["ASSO_ID"].ToString(), out iID);
                                // In this mode ASSO_ID holds the referenced document id stored by
                                // GetReferencedDocs.
                                oTools.oICorrObj.LoadCorrespondenceDetails(iID, 0, oCorrDetails, ref iReturn, iReturn, ref sErr);
                            }
                            else if (sAttachType == "DISK")
                            {
                                DataRow oRow1 = oRow[0];
                                if (oRow1 != null)
                                {
                                    DownloadAttachment(oRow1, ref sTargetPath);
                                }

                                Utilities.DocumentTools oUtilDocTools = new Utilities.DocumentTools(ref oTools);
                                // The file opens even though DownloadAttachment's result is not
                                // checked here, using whatever path it reported.
                                oUtilDocTools.OpenFile(sTargetPath, ref sErr);
                            }
                        }
                    }
                    else
                    {
                        DataRow[] oRow = oDsAttachments.Tables[0].Select("FILE_NAME='" + lsvAttachment.SelectedItems[0].Text.Replace("'", "''") + "'");
                        // Indexing the first match throws when no row has this item text; the
                        // catch below then shows and logs the error.
                        DataRow oRow1 = oRow[0];
                        if (oRow1 != null)
                        {
                            bOpenSuccess = DownloadAttachment(oRow1, ref sTargetPath);
                        }

                        // bOpenSuccess is a field, so it keeps its last value until the next
                        // download in this branch.
                        if (bOpenSuccess)
                        {
                            Utilities.DocumentTools oUtilDocTools = new Utilities.DocumentTools(ref oTools);
                            oUtilDocTools.OpenFile(sTargetPath, ref sErr);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "lsvAttachment_DoubleClick", this.Name, "Correspondence");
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
        /// Hover tooltips repeat the full text, which may be cut off in the single-line layout.
        /// </summary>
        private void lblTo_MouseHover(object sender, EventArgs e)
        {
            toolTip1.SetToolTip(lblTo, lblTo.Text);
        }

        private void lblCC_MouseHover(object sender, EventArgs e)
        {
            toolTip1.SetToolTip(lblCC, lblCC.Text);
        }

        /// <summary>
        /// iCorr_ID is always loaded when this button is visible, because visibility needs
        /// TRACK_MAIL from the same row.
        /// </summary>
        private void tsbTracking_Click(object sender, EventArgs e)
        {
            try
            {
                frmCorrespondenceTracking oTrack = new frmCorrespondenceTracking(ref oTools, iCorr_ID);
                oTrack.ShowDialog();
            }
            catch (Exception ex)
            {
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "tsbTracking_Click", this.Name, "Correspondence");
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Method to Get Correspondence Tracking Details based on Correspondence ID
        /// </summary>
        private void CorrespondenceTrackingDetails()
        {
            try
            {
                string[] sSql = new string[1];
                DataSet oDs = new DataSet();
                string sErr = string.Empty;
                int iRet = -1;
                // Only the first row of DOC_CORRESPONDENCE for this document is read.
                sSql[0] = "*, SELECT CORR_ID,TRACK_MAIL,MAIL_FROM FROM DOC_CORRESPONDENCE WHERE IDOC_ID = " + iCorrespondenceId;
                iRet = oTools.GetData(oTools.Native, sSql, ref oDs, ref sErr);
                // A result other than 1 throws and is only logged, so the tracking fields keep
                // their defaults and the button stays hidden.
                if (iRet != 1)
                {
                    throw new Exception(sErr);
                }
                if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
                {
                    // TryParse leaves 0 on an empty column, and a TRACK_MAIL of 0 keeps the
                    // tracking button hidden.
                    int.TryParse(oDs.Tables[0].Rows[0]["CORR_ID"].ToString(), out iCorr_ID);
                    int.TryParse(oDs.Tables[0].Rows[0]["TRACK_MAIL"].ToString(), out iTrackMail);
                    sMailFrom = oDs.Tables[0].Rows[0]["MAIL_FROM"].ToString();
                }
            }
            catch (Exception ex)
            {
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "CorrespondenceTrackingDetails", this.Name, "Correspondence");
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Shows the full subject, which may not fit on the subject line.
        /// </summary>
        private void txtSub_MouseHover(object sender, EventArgs e)
        {
            toolTip1.SetToolTip(txtSub, txtSub.Text);
        }

        private void txtTo_MouseHover(object sender, EventArgs e)
        {
            toolTip1.SetToolTip(txtTo, txtTo.Text);
        }

        private void txtCC_MouseHover(object sender, EventArgs e)
        {
            toolTip1.SetToolTip(txtCC, txtCC.Text);
        }
    }
}
