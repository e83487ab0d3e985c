/*
 * Backs a Windows Forms dialog for composing a correspondence item. Callers pass a Shared.Tools
 * instance to the constructor, and they can preset mail, document, order, folder and inheritance
 * data through the public properties and fields before showing the form. The To and Cc buttons
 * follow one pattern: the text box contents are validated into a recipient DataSet (oDsTo or
 * oDsCC) and a user search is opened, seeded with that set and the ORDER_ID default from
 * oDsCorrespondenceProperties. Rows whose ROW_STATUS is 'D' are then dropped, and the box is
 * rewritten as login(user name) entries followed by plain e-mail addresses and '+'-prefixed
 * entries. The To path also fills the REPLAY_EXPECTED_FROM and REPLY_REQUIRED defaults from the
 * first recipient when no expected-from value is set. oMailTools and oCommonSearch are created on
 * first use and reused by both buttons, so flags left on the search object by one click carry into
 * the next.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using System.Drawing;





using Microsoft.Win32;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid;
using System.ComponentModel;
using System.Web;




using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraEditors.DXErrorProvider;
using System.Reflection.Emit;
using System.Net.NetworkInformation;
namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        public DateTime odttime;
        #region Variable domain
        #region Private Fields
        /// <summary>
        /// Flag kept with the other form state; none of the handlers shown here read or change it.
        /// </summary>
        private bool bBrowseButtonClicked = false;
        private Shared.Tools oTools;
        private Search.CommomSearch oCommonSearch;
        private Shared.CacheManager oCacheManager;
        /// <summary>
        /// Public so the caller can tell the form the item being composed is a reply; the handlers
        /// shown here do not consult it.
        /// </summary>
        public bool IsReplied = false;
        private Utilities.MailTools oMailTools;
        /// <summary>
        /// Shared result code: the To handler leaves it at -1 when the search returns no users, and
        /// the Cc handler sets it to 1 after a successful rebuild, so its meaning depends on which
        /// button ran last.
        /// </summary>
        private int iRet;
        private int iNumTemplate;
        /// <summary>
        /// Receives error text from the mail validation and the user search; both buttons reuse it,
        /// so it can still hold text from an earlier call.
        /// </summary>
        private string sErr = string.Empty;
        private string sToLoginNames;
        private string sCcLoginNames;
        private string sTempDocNo;
        private bool bSendMail;
        private DataSet oDsDocumentSchema;
        private DataSet oDsPrsnlFldr;
        private DataSet oDsPFProperties2Inherit;
        private DataSet oDsRef = new DataSet();
        private int iParent_Doc_id = 0;
        private int iAssociatedDocuments;
        private int iDocObjectType = 0;
        private int iISForwarded = 0;
        private int iReadUnread = 0;
        private int iCorrId = 0;
        private int iWrenchDocumentId = 0;
        private int iReviewRelease = 0;
        private int iMailDirection = 0;
        private int iCorrespondencCommentId = 0;
        private int iLinkCorrespondence = 0;
        private int iMailDragDropOption = 2;
        private int iSelectedGenealogy = 0;
        private int iDefReplyGenealogy = 0;
        private int iDocID = 0;
        private int iDocNumberTemplateId = 0;
        private int iDefaultNumTemplateID = 0;
        private int iDocumentAdded = 0;
        private int iFolderID = 0;
        private int iCalledFromExplore = 0;
        private int iCalledFromWS = 0;
        /// <summary>
        /// Exposed through MailID; stays at -1 unless a caller assigns a mail id before the form is
        /// used.
        /// </summary>
        private int imail_ID = -1;
        private int iOperation = -1;
        private int iRevId = 0;
        private int iIsCustom = 0;
        private int iLov = 0;
        private int iDocDescriptionMap = 0;
        private int iViewselectAddDoc = 0;
        private int iPersonalizeViewID = 0;
        private int iViewType = 0;
        private int iTempVariable = 0;
        private int iPropertyViewValue = 0;
        private int iCorrespNumberingOption;
        private int iTaksID = -1;
        private string sSubject = string.Empty;
        private string sStampImageFilePath = string.Empty;
        private string sMainCorrespondencePath = string.Empty;
        private string sCorrespondenceAttachmentPath = string.Empty;
        private string sStampImgPath = string.Empty;
        private string sOrderNo = string.Empty;
        private string sSelectedTemplateName = string.Empty;
        private string sDocumentNum = string.Empty;
        private string sFilePath = string.Empty;
        private string sPropertyFieldName = string.Empty;
        private string sParentContent = string.Empty;
        private string sHtmlCss = string.Empty;
        private string sParentDocNo = string.Empty;
        private string sDate = string.Empty;
        private string sCacheItemId = string.Empty;
        private bool bHasSpectre = false;
        private bool bClickedOnSend = false;
        private bool bCheckCc = false;
        private bool bCheckToUser = false;
        private bool bDropfromApplication = false;
        private bool bChance2Inherit_PFDocProp_Exist = true;
        private DataTable oDtPersonalize = null;
        private DataTable oDtDefaultData = null;
        private DataSet oDsActiveUsers = new DataSet();
        private DataSet oDsActiveGroupUsers = new DataSet();
        private DataSet oDocDetails = new DataSet();
        private DataSet oDsRouting = new DataSet();
        private DataSet oDsMapFields = new DataSet();
        private DataSet oDsAttachments = new DataSet();
        /// <summary>
        /// Recipient set behind the To box; btnTo_Click rebuilds it on every click and keys its
        /// first table on LOGIN_NAME.
        /// </summary>
        private DataSet oDsTo = new DataSet();
        private DataSet oDsToCopy = new DataSet();
        /// <summary>
        /// Recipient set behind the Cc box, maintained by btnCc_Click in the same way as oDsTo.
        /// </summary>
        private DataSet oDsCC = new DataSet();
        private DataSet oDsCustom = new DataSet();
        private DataSet oDsCustomCharValues = new DataSet();
        private DataSet oDsAttachOriginal = new DataSet();
        private DataSet oDsOutlookMail;
        /// <summary>
        /// Property rows looked up by FIELD_NAME (ORDER_ID, REPLAY_EXPECTED_FROM, REPLY_REQUIRED).
        /// Both buttons read Tables[0], so a table must be loaded before either is clicked;
        /// otherwise the outer catch reports the failure.
        /// </summary>
        private DataSet oDsCorrespondenceProperties = new DataSet();
        private DataSet oDsCustomLov = new DataSet();
        private DataSet oDsDocRevSeries = new DataSet();
        private DataSet oDsTemplateInfo = new DataSet();
        private DataSet oDsUpdateFlag;
        private DataSet oDsDOCpropCommon = new DataSet();
        private DataSet oDsCorrRecepients = new DataSet();
        private DataSet oDsViewsCommon;
        private DataSet oDsUserRevMapping;
        /// <summary>
        /// Scratch column reused by both buttons each time a LOGIN_NAME or USER_NAME column has to
        /// be added; it is replaced with a new instance before every use.
        /// </summary>
        private DataColumn oDcol = new DataColumn();
        private DataRow[] oSelectedDataRows;

        #endregion

        #region Public Feilds
        public bool bForward = false;
        public bool bReply = false;
        public bool bReplyAll = false;
        public bool bHasSameGenealogy = true;
        internal const string msMailBeeLicenseCode = "YOUR-MAILBEE-LICENSE-KEY";
        public bool bCanchangeNumbering = true;
        public bool bOrderFromPFExist = false;
        public bool bGenoFromPFExist = false;
        public DataSet oDsCorrespondence = null;
        public string sEXPTREPLYDATEPublic = string.Empty;
        public int isReplyMail = 0;
        public int iFromMom = 0;
        public int iOrder_id = 0;
        public int iParentCorMailId = -1;
        public int iMomId = 0;
        public int iGroupCorMailId = -1;
        public int iTaskDocument = 0;
        public string sGroupCaption = string.Empty;
        /// <summary>
        /// Starts as an empty list rather than null, so callers can add file names without creating
        /// it first.
        /// </summary>
        public List<string> sFileNameArray = new List<string>();
        #endregion
        #endregion

        #region Variables for Correspondence

        DataSet oDsAddLovID = new DataSet();
        private int iTRACKMAIL = -1;
        private int iCONFIDENTIALMAIL = -1;
        private int FileID = 0;
        private int iEmptyFile = 0;
        private int iUSER_REV_SERICES_ID = -1;
        private int iUSER_INT_REV_NO = -1;
        private int ORGIN_TYPE = -1;
        private int iSHEETSIZE = -1;
        private int iNUMBEROFSHEETS = -1;
        private int iINTREVNO = -1;
        private int iREVID = 0;
        private int iAGEINGDAYSPRIORITY = -1;
        private int iMAILDIRECTION = -1;
        private int iREPLYREQUIRED = -1;
        private int iEMPTYFILE = 0;
        private int iTEMPLATEID = 0;
        private int iWFTEAMID = -1;
        string sFileUrl = string.Empty;
        string sOriginalName = string.Empty;
        string sDOCNUMBER = string.Empty;
        string sDOCDESCRIPTION = string.Empty;
        string sSHEETSIZE = string.Empty;
        string sORDERNO = string.Empty;
        string sENDOFLIFE = string.Empty;
        string sUSERREVNUMBER = string.Empty;
        string sCLIENTDOCNUMBER = string.Empty;
        string sVENDERDOCNUMBER = string.Empty;
        string sLCSUSERREVNO = string.Empty;
        string sEXTERNALAGENCYTRANSNO = string.Empty;
        string sEXTERNALAGENCYTRANSDATE = string.Empty;
        string ORGINNAMECODE = string.Empty;
        string sLIFECYCLESTATUS = string.Empty;
        string sSTATUSCODE = string.Empty;
        string sSHEETNO = "-1";
        string sREVNUMBER = string.Empty;
        string sSOURRCELOCATION = string.Empty;
        string sREVBACKDATE = string.Empty;
        string sGROUPCAPTION = string.Empty;
        string sCORRESPONDENCEREFNUMBER = string.Empty;
        string sREPLAYRECEIPTDATE = string.Empty;
        string sREPLYEXPECTEDFROM = string.Empty;
        string sREPLYEXPECTEDFROMUSERNAME = string.Empty;
        string sLETTERDATE = string.Empty;
        string sISSUERECEDATE = string.Empty;
        string sREPLIEDRECEIVEDBY = string.Empty;
        string sRECEIPTDATE = string.Empty;
        string sTOBEREPLIEDBY = string.Empty;
        string sTOBEREPLIEDBYUSERNAME = string.Empty;
        string sEXPTREPLYDATE = string.Empty;
        string sFILENAME = string.Empty;
        string sFILETYPE = string.Empty;
        string sFILEFULLNAME = string.Empty;
        string sFILEEXTENSION = string.Empty;
        string sLINKNAME = string.Empty;
        string sAPPROVETYPE = string.Empty;
        string sWFTEAMNAME = string.Empty;
        string sTypedDocumentNo = string.Empty;
        string sMainFile = string.Empty;
        string sWORKFLOWCOMMENT = string.Empty;
        string sGENEALOGYSTRING = string.Empty;
        private bool bSelectWithOutfile = false;
        private DataSet oDsOutGoingBackUp = null;
        private DataSet oDsIncomingBackUp = null;
        #endregion

        #region Controls
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Panel panel1;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit rpiCheckTrack;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private CustomizedControls.WRichTextBox txtSubject;
        /// <summary>
        /// Cc recipients, rewritten by btnCc_Click as login(user name) entries separated by ';',
        /// followed by e-mail addresses and '+' entries.
        /// </summary>
        private CustomizedControls.WRichTextBox txtcC;
        private CustomizedControls.WRichTextBox txtTo;
        private DevExpress.XtraEditors.Repository.RepositoryItemTextEdit rpiText;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbSave;
        private System.Windows.Forms.ToolStripButton tsbSend;
        private System.Windows.Forms.Button btnTo;
        private System.Windows.Forms.Button btnCc;
        private DevExpress.XtraEditors.Repository.RepositoryItemComboBox rpiCombo;
        private DevExpress.XtraEditors.Repository.RepositoryItemDateEdit rpiDate;
        private DevExpress.XtraEditors.Repository.RepositoryItemComboBox rpiCmbYesNo;
        private System.Windows.Forms.Label lblSubject;
        private DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit rpiNumeric;
        private System.Windows.Forms.ComboBox cmbTemplates;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ToolStripButton tsbShowDetails;
        private DevExpress.XtraNavBar.NavBarControl nbcProperties;
        private DevExpress.XtraNavBar.NavBarGroup nbgCorrProp;
        private DevExpress.XtraNavBar.NavBarGroupControlContainer navBarGroupControlContainer1;
        private System.Windows.Forms.Panel panel2;
        private DevExpress.XtraGrid.GridControl grdDocProperties;
        private DevExpress.XtraGrid.Views.Grid.GridView grdviewDoc;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn9;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn10;
        private DevExpress.XtraGrid.Columns.GridColumn gcPropertyValue;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn12;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn13;
        private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit rpiButton;
        private System.Windows.Forms.ToolStripButton tsbEmailSign;
        private DevExpress.XtraEditors.Repository.RepositoryItemComboBox rpiComboAuto;
        private DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox rpicboPublish;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevExpress.ExpressApp.HtmlPropertyEditor.Win.HtmlEditor htmlMessage;
        private DevExpress.XtraGrid.Views.Grid.GridView gridView2;
        private System.Windows.Forms.ToolStripButton tsbCancel;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private DevExpress.XtraEditors.Repository.RepositoryItemComboBox rpiIncomingOutgoin;
        private System.Windows.Forms.ToolStripSplitButton tsmsbNewItems;
        private System.Windows.Forms.ToolStripMenuItem tsmbFileFromDisk;
        private System.Windows.Forms.ToolStripMenuItem tsmsbWrenchDocument;
        private System.Windows.Forms.ToolStripMenuItem tsmbNewDocument;
        private System.Windows.Forms.ListView lsvAttachment;
        private System.Windows.Forms.ImageList imgAttach;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.CheckBox chkbxTrackThisMail;
        private System.Windows.Forms.CheckBox chkIsConfidential;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit rpiCheckConfidential;
        #endregion

        #region Property Declaration
        /// <summary>
        /// Read and write access to the reference dataset oDsRef, which starts as an empty DataSet
        /// rather than null.
        /// </summary>
        public DataSet ODsRef
        {
            get { return oDsRef; }
            set { oDsRef = value; }
        }
        public int LinkCorrespodence
        {
            get { return iLinkCorrespondence; }
            set { iLinkCorrespondence = value; }
        }
        public int MailID
        {
            get { return imail_ID; }
            set { imail_ID = value; }
        }
        public int Operation
        {
            get { return iOperation; }
            set { iOperation = value; }
        }
        public int DocumentID
        {
            get { return iDocID; }
            set { iDocID = value; }
        }
        public int MailDirection
        {
            get { return iMailDirection; }
            set { iMailDirection = value; }
        }
        public int ParentDocId
        {
            get { return iParent_Doc_id; }
            set { iParent_Doc_id = value; }
        }

        public int OrderID
        {
            get { return iOrder_id; }
            set { iOrder_id = value; }
        }

        public int CallingFromWorksspace
        {
            get { return iCalledFromWS; }
            set { iCalledFromWS = value; }
        }

        public int FolderID
        {
            get { return iFolderID; }
            set { iFolderID = value; }
        }

        public int DocGenKey
        {
            get { return iSelectedGenealogy; }
            set { iSelectedGenealogy = value; }
        }

        /// <summary>
        /// Write-only: a caller can set iCalledFromExplore, but there is no getter to read it back.
        /// </summary>
        public int CallingFromExplore
        {
            set { iCalledFromExplore = value; }
        }

        public string OrderNo
        {
            get { return sOrderNo; }
            set { sOrderNo = value; }
        }

        public string DocumentNo
        {
            get { return sDocumentNum; }
            set { sDocumentNum = value; }
        }

        public string FilePath
        {
            get { return sFilePath; }
            set { sFilePath = value; }
        }

        /// <summary>
        /// Write-only entry point for the personal folder data; the form keeps the caller's DataSet
        /// reference in oDsPrsnlFldr.
        /// </summary>
        public DataSet InheritPrsnlFolder
        {
            set
            {
                oDsPrsnlFldr = value;
            }
        }

        /// <summary>
        /// Write-only entry point for the personal-folder properties to inherit, stored in
        /// oDsPFProperties2Inherit.
        /// </summary>
        public DataSet PFProperties2Inherit
        {
            set
            {
                oDsPFProperties2Inherit = value;
            }
        }

        #endregion

        /// <summary>
        /// Stores the tools object before InitializeComponent runs. The ref parameter only passes
        /// the reference in: the field keeps the object, and reassigning the caller's variable
        /// afterwards does not change it.
        /// </summary>
        public frmNewCorrespondence(ref Shared.Tools roTools)
        {
            oTools = roTools; InitializeComponent();
        }
        DataSet oDsFileTransport = null;

        private void gvAttachment_FocusedRowChanged(object sender, DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs e)
        {
            try
            {
            }
            catch
            {
            }
        }

        /// <summary>
        /// Opens the user search for the To field and rewrites txtTo from the result. Typed
        /// addresses containing '@' and entries starting with '+' are carried through the search
        /// and appended after the selected users. Any exception is reported in a message box and is
        /// not rethrown.
        /// </summary>
        private void btnTo_Click(object sender, EventArgs e)
        {
            string sMail = string.Empty;
            string ExtResources = string.Empty;
            try
            {
                // Validation runs only when the box has text and CompileSQL returns a non-empty
                // string; otherwise oDsTo is replaced with an empty set, dropping any earlier
                // selection.
                if (txtTo.Text != string.Empty && oTools.CompileSQL(txtTo.Text.ToString()) != string.Empty)
                {
                    // Created on first use and kept for later clicks of either button.
                    if (oMailTools == null)
                        oMailTools = new Utilities.MailTools(ref oTools);
                    // Mode 0 with the "To" label. sMail comes back holding the address part of the
                    // typed text, and a -1 result turns sErr into an exception handled by the
                    // outer catch.
                    if (oMailTools.ValidateLoginAndMailIdInList(txtTo.Text.ToString(), ref oDsTo, ref sMail, 0, "To", false, ref sErr) == -1)
                        throw new Exception(sErr);
                    sMail = string.Join(";", sMail.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Where(x => x.Contains("@")));
                    try
                    {
                        // Collects entries whose first character is '+', e.g. "jdoe(John);+Vendor"
                        // yields "+Vendor". A piece with a leading space, such as " +Vendor", does
                        // not match because IndexOf must be 0.
                        var getExtResources = txtTo.Text.Split(new char[] { ';' }).Where(x => x.IndexOf("+") == 0);
                        if (getExtResources != null)
                        {
                            List<string> lstExtRes = getExtResources.ToList();
                            ExtResources = string.Join(";", lstExtRes);
                        }
                    }
                    catch
                    { }
                }
                else
                    oDsTo = new DataSet();

                // The search and the key below need a first table with string LOGIN_NAME and
                // USER_NAME columns, so an empty or fresh set gets a blank table and the missing
                // columns.
                if (oDsTo.Tables.Count == 0)
                {
                    DataTable otableTemp = new DataTable();
                    oDsTo.Tables.Add(otableTemp);
                    oDsTo.AcceptChanges();
                }

                if (!oDsTo.Tables[0].Columns.Contains("LOGIN_NAME"))
                {
                    oDcol = new DataColumn();
                    oDcol.ColumnName = "LOGIN_NAME";
                    oDcol.DataType = Type.GetType("System.String");
                    oDsTo.Tables[0].Columns.Add(oDcol);
                    oDsTo.AcceptChanges();
                }
                if (!oDsTo.Tables[0].Columns.Contains("USER_NAME"))
                {
                    oDcol = new DataColumn();
                    oDcol.ColumnName = "USER_NAME";
                    oDcol.DataType = Type.GetType("System.String");
                    oDsTo.Tables[0].Columns.Add(oDcol);
                    oDsTo.AcceptChanges();
                }
                // Keys the table on LOGIN_NAME. Setting the key fails if rows repeat a login name
                // or hold null there, and the outer catch then shows the error.
                oDsTo.Tables[0].PrimaryKey = new DataColumn[] { oDsTo.Tables[0].Columns["LOGIN_NAME"] };

                // One search object serves both buttons, so oDsExternalRes read after the search
                // reflects the most recent search.
                if (oCommonSearch == null)
                    oCommonSearch = new Search.CommomSearch(ref oTools);

                int iOrderCorInd = -1;
                try
                {
                    // Reads the internal ORDER_ID default; a missing table, row or value leaves
                    // iOrderCorInd at -1 because the inner catch swallows the failure.
                    DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                    if (dr != null && dr.Length > 0)
                    {
                        iOrderCorInd = oTools.ConvertToInt(dr[0]["DEFAULT_VALUE_INTERNAL"].ToString());
                    }
                }
                catch
                { }

                DataSet ods = new DataSet();
                // A positive order id switches the search into correspondence mode. Nothing here
                // sets bFromCorr back to false, so it stays true on the reused object for later
                // clicks.
                if (iOrderCorInd > 0)
                    oCommonSearch.bFromCorr = true;

                oCommonSearch.iCorrOrderId = iOrderCorInd;

                // Passes oDsTo in by ref; the search returns the chosen users in it, and -1
                // signals failure or cancel with the reason in sErr.
                iRet = oCommonSearch.Get_SelectUsers(ref oDsTo, ref sErr, false);

                if (iRet == -1)
                {
                    // The message is only shown when sErr has text; either way the method returns
                    // and leaves txtTo as it was.
                    if (sErr != string.Empty && sErr.Length > 0)
                        MessageBox.Show(oTools.GetMessage(WMsg.MsgManager.GetMessage("M_4297"), WMsg.ErrMsgEnum.ENS_0000001, true) + Environment.NewLine + sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return;
                }
                // When no users come back, the box keeps just the typed addresses (or is cleared).
                // The '+' entries gathered above are not written back on this path, and iRet is
                // left at -1.
                if (oDsTo.Tables[0].Rows.Count == 0)
                {
                    if (sMail != string.Empty)
                    {
                        txtTo.Text = sMail.ToString();
                        ExternalResourcesToTextboxes(oCommonSearch.oDsExternalRes);
                    }
                    else
                    {
                        txtTo.Text = "";
                        ExternalResourcesToTextboxes(oCommonSearch.oDsExternalRes);
                    }
                    iRet = -1;
                    return;
                }

                txtTo.Text = "";

                // Row count before filtering, compared below to decide whether deleted rows have
                // to be removed.
                int iCount = oDsTo.Tables[0].Rows.Count;

                // Hides rows marked 'D'; ToTable then copies only the visible rows, e.g. 3 rows
                // with one marked 'D' give a 2-row table.
                oDsTo.Tables[0].DefaultView.RowFilter = "ROW_STATUS<>'D'";
                DataView OView = oDsTo.Tables[0].DefaultView;
                DataTable OTable = OView.ToTable();
                int iFilteredRows = OTable.Rows.Count;
                if (iFilteredRows < iCount)
                {
                    // With two tables, the second is copied first. Both are then removed (each
                    // Remove takes index 0 after the previous one shifted the list) and re-added
                    // in the same order, so the filtered table stays first.
                    if (oDsTo.Tables.Count == 2)
                    {
                        DataTable ODatatable = oDsTo.Tables[1].Copy();
                        oDsTo.Tables.Remove(oDsTo.Tables[0]);
                        oDsTo.Tables.Remove(oDsTo.Tables[0]);
                        oDsTo.AcceptChanges();
                        oDsTo.Tables.Add(OTable);
                        oDsTo.Tables.Add(ODatatable);
                        oDsTo.AcceptChanges();
                    }
                    else if (oDsTo.Tables.Count == 1)
                    {
                        oDsTo.Tables.Remove(oDsTo.Tables[0]);
                        oDsTo.AcceptChanges();
                        oDsTo.Tables.Add(OTable);
                        oDsTo.AcceptChanges();
                    }
                }
                // Rebuilds the text as "login(user name);" per row, e.g. "jdoe(John
                // Doe);asmith(Ann Smith);".
                for (int iRow = 0; iRow < oDsTo.Tables[0].Rows.Count; iRow++)
                {
                    txtTo.Text = txtTo.Text + oDsTo.Tables[0].Rows[iRow]["LOGIN_NAME"].ToString() + "(" + oDsTo.Tables[0].Rows[iRow]["USER_NAME"].ToString() + ");";
                }
                ExternalResourcesToTextboxes(oCommonSearch.oDsExternalRes);

                // When the expected-from default is empty, the first recipient becomes it. Without
                // '@' the text is split on '(' so "jdoe(John Doe);" gives "JDOE"; with '@' it is
                // split on ';' so the whole first entry, upper-cased, is used.
                DataRow[] ExptReply = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLAY_EXPECTED_FROM'");
                if (ExptReply.Length > 0)
                {
                    if (ExptReply[0]["DEFAULT_VALUE"].ToString() == string.Empty)
                    {
                        string[] strTo;
                        if (!txtTo.Text.Contains("@"))
                        {
                            strTo = txtTo.Text.ToUpper().Split(new Char[] { '(' }, StringSplitOptions.RemoveEmptyEntries);

                        }
                        else
                        {
                            strTo = txtTo.Text.ToUpper().Split(new Char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

                        }

                        // An empty box gives no pieces and leaves both defaults untouched;
                        // otherwise REPLY_REQUIRED is also set to "Yes" with internal value 1.
                        if (strTo.Length > 0)
                        {
                            ExptReply[0]["DEFAULT_VALUE"] = strTo[0].ToString();
                            DataRow[] ReplyReq = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='REPLY_REQUIRED'");
                            if (ReplyReq.Length > 0)
                            {
                                ReplyReq[0]["DEFAULT_VALUE"] = "Yes";
                                ReplyReq[0]["DEFAULT_VALUE_INTERNAL"] = 1;
                            }
                        }
                    }
                }


                // Drops the trailing ';' left by the loop above: "jdoe(John Doe);" becomes
                // "jdoe(John Doe)".
                if (!txtTo.Text.ToString().Equals(""))
                {
                    string sTemp = txtTo.Text.ToString();
                    txtTo.Text = sTemp.Substring(0, sTemp.Length - 1);
                }
                if (sMail != string.Empty && !txtTo.Text.ToString().Equals(""))
                {
                    txtTo.Text += ";" + sMail.ToString();
                }
                else if (sMail != string.Empty)
                    txtTo.Text += sMail.ToString();
                if (!string.IsNullOrWhiteSpace(txtTo.Text) && !string.IsNullOrWhiteSpace(ExtResources))
                {
                    txtTo.Text += ";" + ExtResources;
                }
                else if (!string.IsNullOrWhiteSpace(ExtResources))
                    txtTo.Text += ExtResources;
                ExternalResourcesToTextboxes(oCommonSearch.oDsExternalRes);
                txtTo.ForeColor = System.Drawing.Color.Black;
                txtTo.Font = new System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Regular);
            }
            catch (Exception ex)
            {
                // Shows message M_1025 with the exception text; the method then ends without
                // rethrowing, and the box keeps whatever was written before the failure.
                MessageBox.Show(oTools.GetMessage(WMsg.MsgManager.GetMessage("M_1025"), WMsg.ErrMsgEnum.ENS_0000004, true) + Environment.NewLine + ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        /// <summary>
        /// Cc counterpart of btnTo_Click, using validation mode 1 with the "CC" label. Before
        /// keying, it also copies MAILFROM and MAIL_TO into LOGIN_NAME, and it always rebuilds the
        /// table set after the search rather than only when rows were dropped.
        /// </summary>
        private void btnCc_Click(object sender, EventArgs e)
        {
            string sMail1 = string.Empty;
            string ExtResources = string.Empty;
            DataTable otable;
            try
            {
                // Same gate as the To path: an empty box or an empty CompileSQL result resets
                // oDsCC to an empty set.
                if (txtcC.Text != string.Empty && oTools.CompileSQL(txtcC.Text.ToString()) != string.Empty)
                {
                    if (oMailTools == null)
                        oMailTools = new Utilities.MailTools(ref oTools);
                    if (oMailTools.ValidateLoginAndMailIdInList(txtcC.Text.ToString(), ref oDsCC, ref sMail1, 1, "CC", false, ref sErr) == -1)
                        throw new Exception(sErr);
                    // Same '@' filter as in btnTo_Click, applied to the Cc addresses.
                    sMail1 = string.Join(";", sMail1.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Where(x => x.Contains("@")));
                    try
                    {
                        var getExtResources = txtcC.Text.Split(new char[] { ';' }).Where(x => x.IndexOf("+") == 0);
                        if (getExtResources != null)
                        {
                            List<string> lstExtRes = getExtResources.ToList();
                            ExtResources = string.Join(";", lstExtRes);
                        }
                    }
                    catch
                    { }
                }
                else
                    oDsCC = new DataSet();
                // Guarantees a first table with LOGIN_NAME and USER_NAME before the columns are
                // remapped and the key is set.
                if (oDsCC.Tables.Count == 0)
                {
                    DataTable ottableTemp = new DataTable();
                    oDsCC.Tables.Add(ottableTemp);
                    oDsCC.AcceptChanges();
                }
                if (!oDsCC.Tables[0].Columns.Contains("LOGIN_NAME"))
                {
                    oDcol = new DataColumn();
                    oDcol.ColumnName = "LOGIN_NAME";
                    oDcol.DataType = Type.GetType("System.String");
                    oDsCC.Tables[0].Columns.Add(oDcol);
                    oDsCC.AcceptChanges();
                }
                if (!oDsCC.Tables[0].Columns.Contains("USER_NAME"))
                {
                    oDcol = new DataColumn();
                    oDcol.ColumnName = "USER_NAME";
                    oDcol.DataType = Type.GetType("System.String");
                    oDsCC.Tables[0].Columns.Add(oDcol);
                    oDsCC.AcceptChanges();
                }
                if (oDsCC.Tables[0].Rows.Count > 0)
                {
                    // When the rows carry MAILFROM, that value replaces LOGIN_NAME in every row.
                    if (oDsCC.Tables[0].Columns.Contains("MAILFROM"))
                    {
                        foreach (DataRow Dr in oDsCC.Tables[0].Rows)
                        {
                            Dr["LOGIN_NAME"] = Dr["MAILFROM"];
                            oDsCC.AcceptChanges();
                        }
                    }
                    // A non-empty MAIL_TO is copied afterwards, so it overrides MAILFROM for that
                    // row; rows with an empty MAIL_TO keep the earlier value.
                    if (oDsCC.Tables[0].Columns.Contains("MAIL_TO"))
                    {
                        foreach (DataRow Dr in oDsCC.Tables[0].Rows)
                        {
                            if (Dr["MAIL_TO"].ToString() != "")
                            {
                                Dr["LOGIN_NAME"] = Dr["MAIL_TO"];
                                oDsCC.AcceptChanges();
                            }
                        }
                    }
                }
                // Key on LOGIN_NAME after the remapping, so duplicate or null values copied from
                // MAILFROM or MAIL_TO make this assignment fail into the outer catch.
                oDsCC.Tables[0].PrimaryKey = new DataColumn[] { oDsCC.Tables[0].Columns["LOGIN_NAME"] };
                if (oCommonSearch == null)
                    oCommonSearch = new Search.CommomSearch(ref oTools);

                // Same ORDER_ID lookup as the To path, with -1 kept on any failure.
                int iOrderCorInd = -1;
                try
                {
                    DataRow[] dr = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                    if (dr != null && dr.Length > 0)
                    {
                        iOrderCorInd = oTools.ConvertToInt(dr[0]["DEFAULT_VALUE_INTERNAL"].ToString());
                    }
                }
                catch
                { }

                // As in btnTo_Click, this only ever sets bFromCorr to true on the shared search
                // object.
                if (iOrderCorInd > 0)
                    oCommonSearch.bFromCorr = true;

                oCommonSearch.iCorrOrderId = iOrderCorInd;

                iRet = oCommonSearch.Get_SelectUsers(ref oDsCC, ref sErr, false);

                // With an error message the exception goes to the outer catch, which shows M_1025
                // with sErr rather than the exception text; with no message it returns silently.
                if (iRet == -1)
                {
                    if (sErr.Trim().Length > 0)
                        throw new Exception(oTools.GetMessage("Unable to open user Search.", WMsg.ErrMsgEnum.ENS_0000003, true) + Environment.NewLine + sErr);
                    return;
                }
                txtcC.Text = "";
                // Unlike the To path, this rebuild runs every time: table 0 is replaced by its
                // 'D'-filtered copy, and the second table is kept only when exactly two tables
                // exist.
                oDsCC.Tables[0].DefaultView.RowFilter = "ROW_STATUS<>'D'";
                otable = oDsCC.Tables[0].DefaultView.ToTable();
                DataTable oOtherTable = oDsCC.Tables.Count == 2 ? oDsCC.Tables[1].Copy() : null;
                oDsCC.Tables.Remove(oDsCC.Tables[0]);
                if (oOtherTable != null)
                    oDsCC.Tables.Remove(oDsCC.Tables[0]);
                oDsCC.AcceptChanges();
                oDsCC.Tables.Add(otable);
                if (oOtherTable != null)
                    oDsCC.Tables.Add(oOtherTable);
                oDsCC.AcceptChanges();
                txtcC.Text = "";
                for (int iRow = 0; iRow < oDsCC.Tables[0].Rows.Count; iRow++)
                {
                    // Skips rows still marked 'D' and rows with an empty LOGIN_NAME, so remapped
                    // rows without an address add nothing.
                    if (oDsCC.Tables[0].Rows[iRow]["ROW_STATUS"].ToString() != "D" && oDsCC.Tables[0].Rows[iRow]["LOGIN_NAME"].ToString() != "")
                    {
                        txtcC.Text = txtcC.Text + oDsCC.Tables[0].Rows[iRow]["LOGIN_NAME"].ToString() + "(" + oDsCC.Tables[0].Rows[iRow]["USER_NAME"].ToString() + ");";
                    }
                }
                if (!txtcC.Text.ToString().Equals(""))
                {
                    // The text is trimmed before the last character is cut, so only the final ';'
                    // is removed.
                    string sTemp = txtcC.Text.ToString().Trim();
                    txtcC.Text = sTemp.Substring(0, sTemp.Length - 1);
                }
                txtcC.ForeColor = System.Drawing.Color.Black;
                txtcC.Font = new System.Drawing.Font("Tahoma", 8, System.Drawing.FontStyle.Regular);
                // Addresses and then '+' entries are appended with ';' separators, in the same
                // order as the To path, but after the font reset rather than before it.
                if (sMail1 != string.Empty && !txtcC.Text.ToString().Equals(""))
                {
                    txtcC.Text += ";" + sMail1.ToString();
                }
                else if (sMail1 != string.Empty)
                    txtcC.Text += sMail1.ToString();
                if (!string.IsNullOrWhiteSpace(txtcC.Text) && !string.IsNullOrWhiteSpace(ExtResources))
                {
                    txtcC.Text += ";" + ExtResources;
                }
                else if (!string.IsNullOrWhiteSpace(ExtResources))
                    txtcC.Text += ExtResources;

                ExternalResourcesCcTextboxes(oCommonSearch.oDsExternalRes);

                // Marks a completed Cc update in the shared result code.
                iRet = 1;
            }

            catch (Exception)
            {
                // Any failure in the Cc flow ends here; the text shown comes from sErr, which can
                // be empty or left over from an earlier call.
                MessageBox.Show(oTools.GetMessage(WMsg.MsgManager.GetMessage("M_1025"), WMsg.ErrMsgEnum.ENS_0000004, true) + Environment.NewLine + sErr, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

            }
        }
        /// <summary>
        /// Hands the window caption and the form to the shared close routine. Any exception from it
        /// is swallowed, so it never propagates out of the closing event.
        /// </summary>
        private void frmNewCorrespondence_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                Shared.UIOperations.Close(this.Text, this);
            }
            catch
            { }
        }
    }
}
