/*
 * Shows, for one correspondence item, each recipient and when they read it. The constructor stores
 * the shared Tools object and the correspondence id. The form's Load event runs LoadData, which
 * reads the issue date through Tools.GetData and the tracking rows through
 * cDocument.GetMailTrackingDetails. It then adds a READ_ON_STRING text column, which the Read On
 * grid column binds to, and writes a sent-date and read-count summary into the label. Every
 * handler shows errors in a message box and passes them to ErrorLog, ignoring any failure of the
 * logging itself.
 */
#region |Using directives|

using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using System.Linq;

using Shared;

#endregion

namespace Correspondence
{
    public partial class frmCorrespondenceTracking : Form
    {
        #region |Class level variables|

        /// <summary>
        /// Shared Tools instance from the caller; supplies ApplicationName, ErrorLog, GetData and
        /// the connection passed as Native.
        /// </summary>
        Tools oTools;
        int iCorrID = 0;
        /// <summary>
        /// Filled by GetMailTrackingDetails; its first table becomes the grid's data source.
        /// </summary>
        DataSet oDsCorrTracking = new DataSet();
        string sErr = string.Empty;
        int iRet = -1;
        DataSet oDsCorrDetails = new DataSet();
        /// <summary>
        /// One-element query array passed to GetData; LoadData overwrites element 0 on each call.
        /// </summary>
        string[] sSql = new string[1];

        #endregion 

        #region |Constructor|

        public frmCorrespondenceTracking(ref Tools roTools, int iCorr_ID)
        {
            InitializeComponent();
            oTools = roTools;
            iCorrID = iCorr_ID;
        }

        #endregion

        #region |Event Handlers|

        /// <summary>
        /// LoadData catches its own exceptions, so this catch only sees ones that escape that
        /// handler.
        /// </summary>
        private void frmCorrespondenceTracking_Load(object sender, EventArgs e)
        {
            try
            {
                LoadData();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                // Wrapped separately so that a failing ErrorLog does not raise a second error out
                // of the handler.
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "frmCorrespondenceTracking_Load", this.Name, "Correspondence");
                }
                catch
                {
                }
            }//catch
        }//frmCorrespondenceTracking_Load

        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                this.Close();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "btnOK_Click", this.Name, "Correspondence");
                }
                catch
                {
                }
            }
        }//btnOK_Click

        #endregion 

        #region |Methods|

        private void LoadData()
        {
            try
            {
                string sIssueDate = string.Empty;
                DataRow[] foundRows = null;

                // The query text carries a "*," prefix as handed to GetData; iCorrID is an int, so
                // only digits are appended.
                sSql[0] = "*," + "SELECT CORR_ISSUE_DATE FROM DOC_CORRESPONDENCE WHERE CORR_ID = " + iCorrID;

                iRet = oTools.GetData(oTools.Native,
                                      sSql,
                                      ref oDsCorrDetails,
                                      ref sErr);

                // GetData returns 1 on success; any other value turns sErr into an exception for
                // the catch below.
                if (iRet != 1)
                    throw new Exception(sErr);

                // An empty or missing issue date leaves sIssueDate empty, so the label reads "sent
                // on" with no date after it.
                if (oDsCorrDetails != null && oDsCorrDetails.Tables.Count > 0 && oDsCorrDetails.Tables[0].Rows.Count > 0 && oDsCorrDetails.Tables[0].Rows[0]["CORR_ISSUE_DATE"].ToString() != "")
                {
                    // Formats as a two-digit day, the full month name and a four-digit year, e.g.
                    // day 5 becomes "05".
                    sIssueDate = Convert.ToDateTime(oDsCorrDetails.Tables[0].Rows[0]["CORR_ISSUE_DATE"].ToString().Trim()).ToString("dd-MMMM-yyyy");
                }

                Nucleus_GateWay.cDocument oDocs = new Nucleus_GateWay.cDocument(ref oTools);

                Shared.NucleusEnumerators.ReturnCode_Nucleus iRetCode = Shared.NucleusEnumerators.ReturnCode_Nucleus.Error;

                iRetCode = oDocs.GetMailTrackingDetails(iCorrID, ref oDsCorrTracking, ref sErr);

                // Only the Error code counts as a failure; every other return code carries on.
                if (iRetCode == Shared.NucleusEnumerators.ReturnCode_Nucleus.Error)
                {
                    throw new System.Exception(sErr);
                }

                if (oDsCorrTracking != null && oDsCorrTracking.Tables.Count > 0 && oDsCorrTracking.Tables[0].Rows.Count > 0)
                {
                    // Added only when absent, because gcReadOn binds to READ_ON_STRING rather than
                    // to READ_ON.
                    if (!oDsCorrTracking.Tables[0].Columns.Contains("READ_ON_STRING"))
                    {
                        oDsCorrTracking.Tables[0].Columns.Add("READ_ON_STRING", typeof(string));
                    }

                    // Unread rows are collected once; the loop below tests each row against this
                    // array by reference.
                    foundRows = oDsCorrTracking.Tables[0].Select("READ_ON IS NULL");

                    for (int i = 0; i < oDsCorrTracking.Tables[0].Rows.Count; i++)
                    {
                        if (foundRows.Contains(oDsCorrTracking.Tables[0].Rows[i]))
                        {
                            oDsCorrTracking.Tables[0].Rows[i]["READ_ON_STRING"] = "UNREAD";
                        }
                        else
                        {
                            // A non-null READ_ON is parsed from its text and shown with the
                            // default date-time format of the current culture.
                            oDsCorrTracking.Tables[0].Rows[i]["READ_ON_STRING"] = Convert.ToDateTime(oDsCorrTracking.Tables[0].Rows[i]["READ_ON"].ToString().Trim()).ToString();
                        }
                    }
                }

                // Marks the filled READ_ON_STRING values as unchanged, so the table carries no
                // pending edits.
                oDsCorrTracking.AcceptChanges();

                if (oDsCorrTracking != null && oDsCorrTracking.Tables.Count > 0 && oDsCorrTracking.Tables[0].Rows.Count > 0)
                {
                    // Read count is total rows minus unread rows, e.g. 5 rows with 2 null READ_ON
                    // gives "Read by 3 recipients".
                    lblInfo.Text = "This Message was sent on " + sIssueDate + "\n" + "Status Totals : " + "Read by " + (oDsCorrTracking.Tables[0].Rows.Count - foundRows.Length) + " recipients";

                    this.grdCorrTracking.DataSource = oDsCorrTracking.Tables[0];
                }
                else
                {
                    // With no tracking rows, only the sent date is shown.
                    lblInfo.Text = "This Message was sent on " + sIssueDate;

                    this.grdCorrTracking.DataSource = oDsCorrTracking.Tables[0];
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                try
                {
                    oTools.ErrorLog(ex.ToString(), ex.Message, "LoadData", this.Name, "Correspondence");
                }
                catch
                {
                }
            }//catch                
        }//LoadData

        #endregion
    }
}
