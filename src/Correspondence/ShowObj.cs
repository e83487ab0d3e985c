/*
 * Gives the forms three shared callbacks: an administrator check against the group tables, adding
 * a file through the file manager, and running a list of file transfers. The transfer runner works
 * from the rows of the transport table. Each row goes through one helper that either copies a
 * stored file out to a client path or uploads a client file and registers it. The collected
 * failure texts decide the 1 or -1 result. With NoNeedToShowProgress the rows run without a
 * window; otherwise they run one by one after a modal list window appears, each row's status cell
 * being updated as it finishes.
 */
#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Nucleus_GateWay;
using Shared;

#endregion

namespace Correspondence
{
    /// <summary>
    /// What the suite's main program does for the forms (Tools.oIShowObj); the start creates it.
    /// </summary>
    public class ShowObj : IShowObj
    {
        /// <summary>USER_GROUP_MSTR.GROUP_DESC of the administrators' group.</summary>
        const string sAdminGroup = "Administrators";

        Tools oTools;

        public ShowObj(ref Tools roTools)
        {
            oTools = roTools;
        }

        /// <summary>
        /// Sets bAdmin to whether the current login belongs to a group whose description equals
        /// sAdminGroup; one joined row is enough. When the query does not return 1 it returns -1
        /// and leaves bAdmin as it was; otherwise it returns 1.
        /// </summary>
        public int UserInAdminGroup(ref bool bAdmin, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT 1 FROM USERS_IN_GROUP UIG INNER JOIN USER_GROUP_MSTR UGM ON UGM.GROUP_CODE = UIG.GROUP_CODE " +
                             "WHERE UIG.LOGIN_NAME = @p0 AND UGM.GROUP_DESC = @p1", new object[] { oTools.LoginName, sAdminGroup }, ref oDs, ref sErr) != 1)
                return -1;
            bAdmin = oDs.Tables[0].Rows.Count > 0;
            return 1;
        }

        /// <summary>
        /// Hands the path to a new FileManager for this session and returns its result and file id
        /// as they come back.
        /// </summary>
        public int Add_File(ref int iFileId, string sFilePath, ref string sErr, NucleusEnumerators.Document.DocumentType eDocumentType)
        {
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            return oFileManager.Add(ref iFileId, sFilePath, ref sErr);
        }

        /// <summary>
        /// The upload manager: a window listing the transfers of oDsFileTransport.Tables[0] (Tools.CreateDSFileTransport)
        /// with their status while it performs them: FILE_OPERATION_TYPE 0 uploads the new file CLIENT_FILE_PATH into the
        /// store as FILE_ID (cFileManager.UploadFile, cDocument.ManageFile), another fetches FILE_ID to CLIENT_FILE_PATH.
        /// It stays open until closed; with Tools.NoNeedToShowProgress nothing is shown. 1, or -1 when a transfer failed.
        /// </summary>
        public int ShowDownload(ref Tools roTools, DataSet oDsFileTransport)
        {
            // Local copy of the session so the lambdas below can pass it by ref, since a ref
            // parameter cannot be captured by a lambda.
            Tools oSession = roTools;
            List<string> lstErrors = new List<string>();
            // Runs one row and returns "Done" on success or the error text. A non-zero
            // FILE_OPERATION_TYPE copies FILE_ID out to CLIENT_FILE_PATH. Zero uploads the client
            // file under the row's GENO_KEY and then registers it with ManageFile; the && keeps
            // ManageFile from running after a failed upload.
            Func<DataRow, string> Transfer = oRow =>
            {
                string sErr = string.Empty;
                int iFileId = Convert.ToInt32(oRow["FILE_ID"]);
                string sPath = oRow["CLIENT_FILE_PATH"].ToString();
                if (Convert.ToInt32(oRow["FILE_OPERATION_TYPE"]) != 0)
                    return new FileManager.FileManager(ref oSession).Copy(iFileId, sPath, ref sErr) == 1 ? "Done" : sErr;
                string sUrl = string.Empty;
                int iVersionNo = 0;
                return new cFileManager(ref oSession).UploadFile(sPath, ref sUrl, ref iVersionNo, ref sErr, Convert.ToInt32(oRow["GENO_KEY"])) == 1
                       && new cDocument(ref oSession).ManageFile(ref iFileId, System.IO.Path.GetFileName(sPath), sUrl, sPath, iVersionNo, ref sErr, oRow["ORIGINAL_F_NAME"].ToString())
                          == NucleusEnumerators.ReturnCode_Nucleus.Success ? "Done" : sErr;
            };
            // Wraps Transfer so that a row which throws becomes an error entry instead of stopping
            // the rest. Every status other than "Done" counts as a failure, and the list cell is
            // updated only when the row has a list item.
            Action<DataRow, ListViewItem> Perform = (oRow, oItem) =>
            {
                string sStatus;
                try { sStatus = Transfer(oRow); }
                catch (Exception ex) { sStatus = ex.Message; }
                if (sStatus != "Done")
                    lstErrors.Add(sStatus);
                if (oItem != null)
                    oItem.SubItems[1].Text = sStatus;
            };
            // Without progress display, rows run in table order with no window, and the result
            // comes straight from the error list.
            if (oSession.NoNeedToShowProgress)
            {
                foreach (DataRow oRow in oDsFileTransport.Tables[0].Rows)
                    Perform(oRow, null);
                return lstErrors.Count == 0 ? 1 : -1;
            }
            using (Form oManager = new Form { Text = "Upload Manager", Width = 460, Height = 260, StartPosition = FormStartPosition.CenterScreen, MinimizeBox = false, MaximizeBox = false })
            {
                ListView lsvTransfers = new ListView { Name = "lsvTransfers", View = View.Details, Dock = DockStyle.Fill, FullRowSelect = true };
                lsvTransfers.Columns.Add("File", 260);
                lsvTransfers.Columns.Add("Status", 170);
                Button btnClose = new Button { Name = "btnClose", Text = "Close", Dock = DockStyle.Bottom, Enabled = false, DialogResult = DialogResult.OK };
                oManager.Controls.Add(lsvTransfers);
                oManager.Controls.Add(btnClose);
                // Each row is listed as Waiting before the window opens and is kept in the item's
                // Tag, so the Shown handler can find the row behind each item.
                foreach (DataRow oRow in oDsFileTransport.Tables[0].Rows)
                    lsvTransfers.Items.Add(new ListViewItem(new[] { oRow["ORIGINAL_F_NAME"].ToString(), "Waiting" }) { Tag = oRow });
                // Transfers start only once the dialog is on screen. DoEvents after each row lets
                // the status cell repaint, and Close stays disabled until every row has run.
                oManager.Shown += delegate
                {
                    foreach (ListViewItem oItem in lsvTransfers.Items)
                    {
                        Perform((DataRow)oItem.Tag, oItem);
                        Application.DoEvents();
                    }
                    btnClose.Enabled = true;
                };
                oManager.ShowDialog();
            }
            return lstErrors.Count == 0 ? 1 : -1;
        }
    }
}
