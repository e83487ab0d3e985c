/*
 * Lets a user view, save and remove HTML mail signatures for one login name, with one signature
 * for each correspondence mode. On load the form makes sure a per-user template folder exists,
 * decides whether the edit buttons stay enabled, and reads the login's signature rows into
 * oDsSignDetails. Picking a mode in cmbSignFor finds that mode's row, copies its stored file into
 * the template folder and shows the HTML in the editor. Saving writes the editor HTML to a file,
 * inlines local images as base64, stores the file and inserts or updates the signature row. The
 * iFileId field links these steps: the mode handler sets it, and save reads it to choose between
 * overwriting a stored file and adding a new one.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.IO;
using Shared;
using HtmlAgilityPack;

namespace Correspondence
{
    public partial class frmSignatures : Form
    {
        private Tools oTools;
        /// <summary>
        /// Table 0 holds the rows from the GetSignDetails query (SIGN_ID, SIGN_NAME, CORR_MODE,
        /// FILE_ID). The table is refilled on each call to GetSignDetails and is also edited in
        /// memory.
        /// </summary>
        DataSet oDsSignDetails = new DataSet();
        /// <summary>
        /// Built only once, as the list of modes bound to cmbSignFor. While it has tables, later
        /// refreshes leave the combo binding alone.
        /// </summary>
        DataSet oDsSignFor = new DataSet();
        string sSignFor = string.Empty;
        string sErr = string.Empty;
        int iRet = 0;
        /// <summary>
        /// While true, cmbSignName_SelectedIndexChanged returns without loading anything.
        /// </summary>
        bool bLoad = false;
        /// <summary>
        /// The login whose signatures are shown. When bUserMaster is false, Load replaces it with
        /// the current login.
        /// </summary>
        public string sLoginName = string.Empty;
        public bool bUserMaster = false;
        /// <summary>
        /// Stored file id for the signature of the selected mode. A value of 0 means none, so
        /// SaveSignature adds a new file instead of overwriting one.
        /// </summary>
        int iFileId = 0; 
        public frmSignatures(ref Tools roTools)
        {
            // Keeps the shared Tools before InitializeComponent runs, so handlers wired there can
            // use it.
            oTools = roTools;            
            InitializeComponent();
        }

        private void frmSignatures_Load(object sender, EventArgs e)
        {
            tsbNew.Visible = false;
            label1.Visible = false;
            cmbSignName.Visible = false;

            bool bAdmin = false;
            // bAdmin stays false unless UserInAdminGroup sets it.
            oTools.oIShowObj.UserInAdminGroup(ref bAdmin, ref sErr);

            // The template folder is per current login, not per sLoginName. Both save and load
            // write their working .html files here.
            if (!Directory.Exists(oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\"))
                Directory.CreateDirectory(oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\");

            // A caller that sets bUserMaster can preset sLoginName before showing the form, to
            // view another user's signatures.
            if (!bUserMaster) sLoginName = oTools.LoginName;

            // A non-admin looking at another login's signatures gets the form read-only: save,
            // remove and new are all disabled.
            if (!bAdmin && sLoginName != oTools.LoginName)
            {
                tspSave.Enabled = false;
                tsbRemove.Enabled = false;
                tsbNew.Enabled = false;
            }

            // Seed HTML: a line break plus a style block that zeroes paragraph margins and defines
            // a MailHeader paragraph style. The handlers reset the editor to this same string
            // before appending a stored signature.
            htmlEditor1.Html = "<br /><style type='text/css'>p{margin:0;} p.MailHeader{margin-bottom:.0001pt;font-size:11pt;font-family:'Calibri',\r\n                'sans-serif';margin-left:0;margin-right:0;margin-top:0}</style>";

            // Leaves cmbSignFor with no selection, so no signature file is loaded until the user
            // picks a mode.
            GetSignDetails();

            #region AccessPrivileges
            CWEIManager clsAccess = null;
            object o = null;
            clsAccess = new CWEIManager(ref oTools);
            o = this;
            string sAccessErr = string.Empty;
            // The access manager gets the module name, the form name and the form itself.
            clsAccess.Initialise(System.Reflection.Assembly.GetExecutingAssembly().ManifestModule.Name, this.Name, ref o, ref sAccessErr);
            #endregion
        }

        private void tsbNew_Click(object sender, EventArgs e)
        {
            AddNewSignName();
        }

        /// <summary>
        /// Shows the name dialog and adds a row with the returned name and id to table 0 in memory
        /// only; nothing is written to the database here. The editor is then cleared for the new
        /// signature.
        /// </summary>
        private void AddNewSignName()
        {
            string sName = string.Empty;
            string sErr = string.Empty;
            int iId = 0;

            try
            {
                using (frmSignName oSignName = new frmSignName(ref oTools))
                {
                    oSignName.sLoginName = sLoginName;
                    oSignName.ShowDialog();
                    sName = oSignName.sSignName;
                    iId = oSignName.iSignId;
                }

                DataRow oRow = oDsSignDetails.Tables[0].NewRow();
                oRow["SIGN_NAME"] = sName;
                oRow["SIGN_ID"] = iId;
                oDsSignDetails.Tables[0].Rows.Add(oRow);

                htmlEditor1.ResetText();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                   MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void GetSignDetails()
        {
            string[] sSQL = new string[1];
            string sErr = string.Empty;
            int iRet = 0;
            
            try
            {
                // The login passes through CompileSQL before it is joined into the query text.
                sSQL[0] = "*,SELECT SIGN_ID,SIGN_NAME,CORR_MODE,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE LOGIN_NAME=N'" + oTools.CompileSQL(sLoginName) + "'";
                iRet = oTools.GetData(oTools.Native, sSQL, ref oDsSignDetails, ref sErr);

                // Mode ids are the CORR_MODE values stored with each signature: All=0, New
                // Correspondence=1, Replies=2, Forward=3.
                if (oDsSignFor == null || oDsSignFor.Tables.Count == 0)
                {
                    oDsSignFor = new DataSet();
                    oDsSignFor.Tables.Add();
                    oDsSignFor.Tables[0].Columns.Add("CORR_MODE", typeof(string));
                    oDsSignFor.Tables[0].Columns.Add("CORR_MODE_ID", typeof(int));

                    DataRow oRow = oDsSignFor.Tables[0].NewRow();
                    oRow["CORR_MODE"] = "All";
                    oRow["CORR_MODE_ID"] = (int)0;
                    oDsSignFor.Tables[0].Rows.Add(oRow);

                    oRow = oDsSignFor.Tables[0].NewRow();
                    oRow["CORR_MODE"] = "New Correspondence";
                    oRow["CORR_MODE_ID"] = (int)1;
                    oDsSignFor.Tables[0].Rows.Add(oRow);

                    oRow = oDsSignFor.Tables[0].NewRow();
                    oRow["CORR_MODE"] = "Replies";
                    oRow["CORR_MODE_ID"] = (int)2;
                    oDsSignFor.Tables[0].Rows.Add(oRow);

                    oRow = oDsSignFor.Tables[0].NewRow();
                    oRow["CORR_MODE"] = "Forward";
                    oRow["CORR_MODE_ID"] = (int)3;
                    oDsSignFor.Tables[0].Rows.Add(oRow);
                    
                    // Detached so that binding the data source and clearing the selection don't
                    // fire the handler and load a file during setup.
                    cmbSignFor.SelectedIndexChanged -= new System.EventHandler(this.cmbSignFor_SelectedIndexChanged); 
                    cmbSignFor.DataSource = oDsSignFor.Tables[0];
                    cmbSignFor.DisplayMember = "CORR_MODE";
                    cmbSignFor.ValueMember = "CORR_MODE_ID";
                    cmbSignFor.SelectedIndex = -1;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                   MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            finally
            {
                // Removing before adding leaves exactly one subscription, whether or not the
                // handler was detached above. This keeps repeated calls from SaveSignature from
                // attaching it twice.
                this.cmbSignFor.SelectedIndexChanged -= new System.EventHandler(this.cmbSignFor_SelectedIndexChanged);
                this.cmbSignFor.SelectedIndexChanged += new System.EventHandler(this.cmbSignFor_SelectedIndexChanged);
            }
        }

        private void tspSave_Click(object sender, EventArgs e)
        {
            SaveSignature();
        }

        private void SaveSignature()
        {
            string[] sSQL = new string[1];
            string[] sErrId = new string[1];
            string sErr = string.Empty;
            int iId = 0;
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            byte[] Data = new byte[1];
            try
            {
                if (!Directory.Exists(oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates"))
                {
                    Directory.CreateDirectory(oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates");
                }

                // sSignFor is set from the list position: 1 gives New, 2 gives ReplyMail, and
                // other positions leave it unchanged.
                if (cmbSignFor.SelectedIndex > 0)
                {
                    if (cmbSignFor.SelectedIndex == 1) sSignFor = NucleusEnumerators.Correspondence.CorrespondenceMode.New.ToString();
                    if (cmbSignFor.SelectedIndex == 2) sSignFor = NucleusEnumerators.Correspondence.CorrespondenceMode.ReplyMail.ToString();
                }

                int iSignFor = 0;
                // SelectedValue is null while nothing is selected (index -1). In that case the
                // user is asked to pick a purpose and nothing is saved. Otherwise iSignFor is the
                // CORR_MODE_ID, for example 2 for Replies.
                if (cmbSignFor.SelectedValue != null)
                {
                    iSignFor = Convert.ToInt32(cmbSignFor.SelectedValue);
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show("Please select signature purpose.", oTools.ApplicationName,
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    cmbSignFor.Focus();
                    return;
                }

                // With empty editor HTML, nothing is written or stored.
                if (htmlEditor1.Html.Length > 0)
                {
                    // One file per login and mode, for example "<login>_2.html" for Replies. The
                    // mode handler reads the same path, so the two stay in step.
                    string sFileName = oTools.LoginName + "_" + iSignFor.ToString();
                    string FilePathSave = oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\" + sFileName + ".html";
                    using (FileStream Strm = File.Create(FilePathSave, 1024))
                    {
                        Byte[] ByteArray = new System.Text.UTF8Encoding(true).GetBytes(htmlEditor1.Html);
                        Strm.Write(ByteArray, 0, ByteArray.Length);
                    }

                    HtmlAgilityPack.HtmlDocument html = new HtmlAgilityPack.HtmlDocument();
                    html.OptionFixNestedTags = true;
                    html.Load(FilePathSave);

                    // Only the first meta element is removed. The file is saved again only when
                    // one was found.
                    HtmlAgilityPack.HtmlNodeCollection oMeta_Colln = html.DocumentNode.SelectNodes("//meta");
                    if (oMeta_Colln != null)
                    {
                        oMeta_Colln[0].Remove();
                        html.Save(FilePathSave);
                    }

                    if (html.DocumentNode != null)
                    {
                        HtmlAgilityPack.HtmlNodeCollection oImg_Colln = html.DocumentNode.SelectNodes("//img");
                        if (oImg_Colln != null)
                        {
                            foreach (HtmlAgilityPack.HtmlNode oImg in oImg_Colln)
                            {
                                // Each img src is treated as a local image path, loaded,
                                // re-encoded as JPEG and written back inline as a data URI. A src
                                // that can't be opened as a bitmap (for example one that is
                                // already a data URI) throws, and the empty catch leaves it
                                // unchanged.
                                string sSrc = oImg.Attributes["src"].Value;
                                try
                                {
                                    Bitmap oBitmap = new Bitmap(sSrc);
                                    string sBase64 = null;
                                    using (MemoryStream oImgMs = new MemoryStream())
                                    {
                                        oBitmap.Save(oImgMs, System.Drawing.Imaging.ImageFormat.Jpeg);
                                        sBase64 = Convert.ToBase64String(oImgMs.ToArray());
                                    }
                                    oImg.Attributes["src"].Value = "data:image/png;base64," + sBase64;
                                }
                                catch
                                {
                                }
                            }
                        }
                        // The saved file is read back so the editor shows the inlined version that
                        // is about to be stored.
                        html.Save(FilePathSave);
                        Data = File.ReadAllBytes(FilePathSave);
                        htmlEditor1.Html = Encoding.UTF8.GetString(Data);
                    }

                    MemoryStream oMs = new MemoryStream();
                    using (FileStream fs = new FileStream(FilePathSave, FileMode.Open, FileAccess.Read))
                    {
                        byte[] byteFile = new byte[fs.Length];
                        fs.Read(byteFile, 0, (int)fs.Length);
                        oMs.Write(byteFile, 0, (int)fs.Length);
                    }

                    String base64String = Convert.ToBase64String(oMs.ToArray());

                    // iFileId comes from the last mode selection. A positive id overwrites that
                    // stored file; otherwise Add_File fills iFileId with a new id, and a value
                    // below 1 counts as failure.
                    if (iFileId > 0)
                    {
                        FileManager.FileManager objFileM = new FileManager.FileManager(ref oTools);
                        if (objFileM.Overwrite(iFileId, FilePathSave, ref sErr) < 1) throw new Exception(sErr);
                    }
                    else
                    {
                        oTools.oIShowObj.Add_File(ref iFileId, FilePathSave, ref sErr, NucleusEnumerators.Document.DocumentType.DigitalSignature);
                        if (iFileId < 1) throw new Exception(sErr);
                    }

                    // A new signature id is fetched on every save, but only the INSERT branch
                    // below uses it.
                    oTools.GetNextID("NEXT_SIGN_ID", "SYS_COUNTERS", ref iId, ref sErr);

                    // A single batch: if a row exists for this mode and login, only its FILE_ID is
                    // updated; otherwise a row is inserted. Saving through here therefore keeps at
                    // most one row per login and mode.
                    sSQL[0] = "IF EXISTS (SELECT * FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE= " + iSignFor +
                    " AND LOGIN_NAME= N'" + oTools.CompileSQL(sLoginName) + "') UPDATE CORRESPONDENCE_SIGNATURE SET FILE_ID=" + iFileId +
                      " WHERE  CORR_MODE= " + iSignFor + " AND LOGIN_NAME= N'" + oTools.CompileSQL(sLoginName) + "'" +
                    "ELSE INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (" + iId + ",N'" +
                    oTools.CompileSQL(sLoginName) + "'," + iFileId + "," + iSignFor + ")";

                    // On success the rows are re-queried so the checks below see the inserted or
                    // updated row. On failure sErr is raised and shown by the catch.
                    iRet = oTools.ExecuteSQL(oTools.Native, sSQL, ref sErrId, ref sErr);
                    if (iRet > 0)
                    {
                        GetSignDetails();
                    }

                    if (iRet < 1) throw new Exception(sErr);

                    // iId is replaced by the SIGN_ID of the refreshed row for this mode, when one
                    // exists. That row's FILE_ID and CORR_MODE are then set in memory, and
                    // AcceptChanges stops them from counting as pending edits.
                    DataRow[]  orows = oDsSignDetails.Tables[0].Select("CORR_MODE=" + Convert.ToInt32(cmbSignFor.SelectedValue));
                    if (orows != null && orows.Length > 0)
                        iId = oTools.ConvertToInt(orows[0]["SIGN_ID"].ToString());

                    DataRow[] oRow = oDsSignDetails.Tables[0].Select("SIGN_ID=" + iId);
                    if (oRow.Length > 0)
                    {
                        oRow[0]["FILE_ID"] = iFileId;
                        oRow[0]["CORR_MODE"] = iSignFor;
                    }
                    oDsSignDetails.AcceptChanges();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

            // Sits outside the try, so the cursor is restored after a caught error too.
            System.Windows.Forms.Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Loads the signature chosen by id. It finds the row by SIGN_ID and moves cmbSignFor to
        /// that row's mode, which may fire the mode handler first. It then sets iFileId, copies the
        /// stored file under the signature name and appends its HTML to the seed. FileManager.Copy
        /// must return 1, or its error is shown.
        /// </summary>
        private void cmbSignName_SelectedIndexChanged(object sender, EventArgs e)
        {
            string sErr = string.Empty;

            try
            {
                if (bLoad) return;
                if (cmbSignName.SelectedValue != null && Convert.ToInt32(cmbSignName.SelectedValue) >= 0)
                {
                    htmlEditor1.Html = "<br /><style type='text/css'>p{margin:0;} p.MailHeader{margin-bottom:.0001pt;font-size:11pt;font-family:'Calibri',\r\n                'sans-serif';margin-left:0;margin-right:0;margin-top:0}</style>";

                    string sFilePath = string.Empty;
                    DataRow[] oRow = oDsSignDetails.Tables[0].Select("SIGN_ID=" + Convert.ToInt32(cmbSignName.SelectedValue));
                    if (oRow.Length > 0)
                    {
                        if (oRow[0]["CORR_MODE"] != null && oRow[0]["CORR_MODE"].ToString() != string.Empty)
                            cmbSignFor.SelectedValue = Convert.ToInt32(oRow[0]["CORR_MODE"].ToString());
                        string sSignName = oRow[0]["SIGN_NAME"].ToString();
                        int.TryParse(oRow[0]["FILE_ID"].ToString(), out iFileId);

                        string sFile = string.Empty;
                        if (iFileId > 0)
                        {
                            sFile = oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\" + sSignName + ".html";
                            FileManager.FileManager objFileM = new FileManager.FileManager(ref oTools);
                            if (objFileM.Copy(iFileId, sFile, ref sErr) != 1) throw new Exception(sErr);
                            Byte[] Data = File.ReadAllBytes(sFile);
                            htmlEditor1.Html += Encoding.UTF8.GetString(Data);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void cmbSignFor_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Reset first, so a mode with no stored signature leaves iFileId at 0 and the next
            // save adds a new file.
            iFileId = 0;
            try
            {
                if (cmbSignFor.SelectedIndex > 0)
                {
                    if (cmbSignFor.SelectedIndex == 1) sSignFor = NucleusEnumerators.Correspondence.CorrespondenceMode.New.ToString();
                    if (cmbSignFor.SelectedIndex == 2) sSignFor = NucleusEnumerators.Correspondence.CorrespondenceMode.ReplyMail.ToString();
                }

                // The test is >= 0, so the All mode (0) also loads.
                if (cmbSignFor.SelectedValue != null && Convert.ToInt32(cmbSignFor.SelectedValue) >= 0)
                {
                    htmlEditor1.Html = "<br /><style type='text/css'>p{margin:0;} p.MailHeader{margin-bottom:.0001pt;font-size:11pt;font-family:'Calibri',\r\n                'sans-serif';margin-left:0;margin-right:0;margin-top:0}</style>";

                    string sFilePath = string.Empty;
                    int iSignId = 0;
                    if (oDsSignDetails != null && oDsSignDetails.Tables[0].Rows.Count > 0 && oDsSignDetails.Tables.Count > 0)
                    {
                        // Takes the first row whose CORR_MODE matches the selected id. The local
                        // name "<login>_<mode>" matches the path SaveSignature writes, so the
                        // copied file replaces any local working copy.
                        DataRow[] oRow = oDsSignDetails.Tables[0].Select("CORR_MODE=" + Convert.ToInt32(cmbSignFor.SelectedValue));
                        if (oRow.Length > 0)
                        {
                            int.TryParse(oRow[0]["SIGN_ID"].ToString(), out iSignId);
                            int.TryParse(oRow[0]["FILE_ID"].ToString(), out iFileId);
                            string sSignName = oTools.LoginName + "_" + oRow[0]["CORR_MODE"].ToString();
                            string sFile = string.Empty;
                            if (iFileId > 0)
                            {
                                sFile = oTools.ApplicationPath + "\\" + oTools.LoginName + "_SignTemplates\\" + sSignName + ".html";
                                FileManager.FileManager objFileM = new FileManager.FileManager(ref oTools);
                                if (objFileM.Copy(iFileId, sFile, ref sErr) != 1) throw new Exception(sErr);

                                Byte[] Data = File.ReadAllBytes(sFile);
                                htmlEditor1.Html += Encoding.UTF8.GetString(Data);
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Deletes the signature row of the selected mode. A mode with no row returns without
        /// asking.
        /// </summary>
        private void tsbRemove_Click(object sender, EventArgs e)
        {
            try
            {
                if (cmbSignFor.SelectedIndex >= 0)
                {
                    DataRow[] oRow = oDsSignDetails.Tables[0].Select("CORR_MODE=" + Convert.ToInt32(cmbSignFor.SelectedValue));
                    if (oRow == null || oRow.Length == 0) return;

                    if (MessageBox.Show("Do you want to remove the selected signature?", oTools.ApplicationName,
                       MessageBoxButtons.YesNo, MessageBoxIcon.Information) == System.Windows.Forms.DialogResult.No)
                    {
                        return;
                    }

                    int iSignId = 0;
                    int.TryParse(oRow[0]["SIGN_ID"].ToString(), out iSignId);

                    string[] sSQL = new string[1];
                    string[] sSQLId = new string[1];
                    string sErr = string.Empty;

                    // Only the database row is deleted here. FILE_ID is not used in this step.
                    sSQL[0] = "DELETE FROM CORRESPONDENCE_SIGNATURE WHERE SIGN_ID=" + iSignId;
                    iRet = oTools.ExecuteSQL(oTools.Native, sSQL, ref sSQLId, ref sErr);
                    if (iRet < 1) throw new Exception(sErr);

                    // The row is also dropped in memory, so re-running the mode handler finds no
                    // row. That resets iFileId to 0 and leaves just the seed HTML in the editor.
                    oDsSignDetails.Tables[0].Rows.Remove(oRow[0]);
                    oDsSignDetails.Tables[0].AcceptChanges(); 

                    cmbSignFor_SelectedIndexChanged(sender, e);
                    MessageBox.Show("Successfully removed", oTools.ApplicationName,
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, oTools.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void tsbClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
