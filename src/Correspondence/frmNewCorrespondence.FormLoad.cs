/*
 * Sets up and drives the compose form for a correspondence. On load it prepares a per-login
 * temporary folder and fills the To and CC suggestion boxes from active users merged with external
 * e-mail addresses. It also builds the property grid's dataset with the genealogy row and any
 * custom fields, then loads reply, forward or saved details. Attachments live in the shared
 * oDsAttachments table, tagged 'DISK' or 'WRENCH'. DownloadAttachmentToLocalDisk puts their files
 * into sCorrespondenceAttachmentPath, which CreateDirectory sets, and SendExternal attaches every
 * file found in that folder to an SMTP message. Per-user preferences are read from and written to
 * USER_PERSONAL_SETTINGS, keyed by login name.
 */
using System;
using System.IO;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Data;
using System.Collections.Generic;

using Shared;
using Document;
using WSecurity;
using FileManager;
using Nucleus_GateWay;
using Search;

using MailBee;
using MailBee.Security;
using MailBee.Mime;
using MailBee.SmtpMail;
using System.Web;
using HtmlAgilityPack;
namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        #region - - - - - - PRIVATE FUNCTION DECLARATIONS - - - - - -
        /// <summary>
        /// Registers the saved correspondence as a document reference, then records the referenced
        /// document as a 'WRENCH' attachment row and shows it in the attachment list. Every
        /// failure, including an unsaved correspondence, ends in an information message box rather
        /// than an exception to the caller.
        /// </summary>
        private void AddNewDocument()
        {
            try
            {
                // DocumentID must be positive, which means the correspondence has already been
                // saved. Otherwise this throws, and the catch below shows the text to the user.
                if (DocumentID <= 0) throw new Exception("Please save the correspondence");
                // Builds a one-row input table with id, revision and number, in the shape that
                // AddReferenceForCorres reads.
                DataSet oDataSetInput = new DataSet();
                oDataSetInput.Tables.Add();
                oDataSetInput.Tables[0].Columns.Add("IDOC_ID", typeof(int));
                oDataSetInput.Tables[0].Columns.Add("REVISION_NO", typeof(int));
                oDataSetInput.Tables[0].Columns.Add("DOC_NO", typeof(string));
                DataRow oDrInput = oDataSetInput.Tables[0].NewRow();
                oDrInput["IDOC_ID"] = DocumentID;
                oDrInput["REVISION_NO"] = 0;
                oDrInput["DOC_NO"] = sDOCNUMBER;
                oDataSetInput.Tables[0].Rows.Add(oDrInput);
                string sMessage = string.Empty;
                bool bAllAttachmentsAreCopied = false;
                DataSet oDataSet = new DataSet();
                DocumentTools oDocuments = new DocumentTools(ref oTools);
                // The result code goes into the shared iRet field. The output oDataSet is expected
                // to hold the referenced document in its first row, with IDOC_ID, DOC_NO and
                // FILE_ID read below.
                iRet = oDocuments.AddReferenceForCorres(oDataSetInput, Document.DocumentTools.ReferenceAddType.Customized, ref oDataSet, ref bAllAttachmentsAreCopied, ref sMessage);
                if (oDataSet != null && oDataSet.Tables.Count > 0 && oDataSet.Tables[0].Rows.Count > 0)
                {
                   // Called before the new row is built. The next check still guards against
                   // oDsAttachments being null or having no table.
                   CreateAttachmentDataset();
                    // If the IDOC_ID text is not numeric, TryParse leaves iWrenchDocumentId at 0.
                    int.TryParse(oDataSet.Tables[0].Rows[0]["IDOC_ID"].ToString(), out iWrenchDocumentId);
                    if (oDsAttachments != null && oDsAttachments.Tables.Count > 0)
                    {
                        DataRow oDRAttachment = oDsAttachments.Tables[0].NewRow();
                        oDRAttachment["FILE_NAME"] = oDataSet.Tables[0].Rows[0]["DOC_NO"].ToString();
                        oDRAttachment["ROW_STATUS"] = "A";
                        // ASSO_ID carries the file id. DownloadAttachmentToLocalDisk sends it as
                        // FILE_ID to the copy call and finds rows again by it. Non-numeric FILE_ID
                        // text makes Convert.ToInt32 throw, which the catch reports.
                        oDRAttachment["ASSO_ID"] = Convert.ToInt32(oDataSet.Tables[0].Rows[0]["FILE_ID"].ToString());
                        oDRAttachment["ATTACH_TYPE"] = "WRENCH";
                        oDRAttachment["IDOC_ID"] = iWrenchDocumentId;
                        oDsAttachments.Tables[0].Rows.Add(oDRAttachment);
                        // Shows the new attachment in the visible list under its document number.
                        AttachToList("WRENCH", oDataSet.Tables[0].Rows[0]["DOC_NO"].ToString());
                    }
                }
                // Opens the attachment panel whenever at least one attachment row exists, counting
                // rows added earlier as well as the new one. Load starts with the panel collapsed.
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    splitContainer2.Panel1Collapsed = false;
                }
                // Stores 2 in this login's CORR_ATTACH_TYPE setting. This runs even when
                // AddReferenceForCorres returned no row.
                SaveUserCacheSettings("CORR_ATTACH_TYPE", 2);
            }
            catch (Exception oExcep)    
            {
                MessageBox.Show(oExcep.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Sends the correspondence as an external e-mail through the MailBee SMTP component.
        /// Sender, server and account details come from one batched GetData call. Recipients come
        /// from oDsTo and oDsCC, and attachments are all files in the correspondence attachment
        /// folder. Any exception, including a send failure, is shown in a message box, and nothing
        /// is returned.
        /// </summary>
        private void SendExternal()
        {
            List<string> lstQueries = new List<string>();
            string[] sQueryArray = new string[1];
            DataSet oDataSet = new DataSet();
            int iRowsAffected = 0;
            string sMessage = string.Empty;
            string sUserExternalMailId = string.Empty, sMailSeverName = string.Empty, sMailSenderId = string.Empty;
            int iSmtpPort = 0;
            string sPassWord = string.Empty;
            int iIsSmtpAuthEnabled = 0;
            // The logon server id selects the single SERVER_MST row in the third query.
            int iServerId = oTools.LogOnServerID;
            string sServerInternalIP = string.Empty;
            string sServerExternalIP = string.Empty;
            string sAtomHostUrl = string.Empty;
            try
            {
                //This part will get the data which is needed to send mail

                lstQueries.Add("*,SELECT EXT_MAIL_ID FROM USER_MSTR WHERE LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "'");
                lstQueries.Add("*,SELECT SMTP_SERVER_NAME, SMTP_PORT, SMTP_SENDER_ID,EMAIL_PASSWORD,IS_SMTP_AUTH_ENABLED FROM SYS_CONFIG");
                lstQueries.Add("*,SELECT SERVER_INTERNAL_IP, SERVER_EXTERNAL_IP, ATOM_HOST_URL FROM SERVER_MST WHERE SERVER_ID =" + iServerId);
                // The three results come back as Tables[0], Tables[1] and Tables[2] in the order
                // the queries were added. The code below reads them by those indexes.
                sQueryArray = new string[lstQueries.Count];
                lstQueries.CopyTo(sQueryArray);
                // If nothing comes back, every value keeps its empty-string or zero default, and
                // the code still goes on to build and send the message.
                iRowsAffected = oTools.GetData(oTools.Native, sQueryArray, ref oDataSet, ref sMessage);
                if (iRowsAffected > 0)
                {
                    if (oDataSet != null && oDataSet.Tables.Count > 0)
                    {
                        if (oDataSet.Tables[0].Rows.Count > 0)
                            sUserExternalMailId = oDataSet.Tables[0].Rows[0]["EXT_MAIL_ID"].ToString();
                        if (oDataSet.Tables.Count > 1 && oDataSet.Tables[1].Rows.Count > 0)
                        {
                            sMailSeverName = oDataSet.Tables[1].Rows[0]["SMTP_SERVER_NAME"].ToString();
                            int.TryParse(oDataSet.Tables[1].Rows[0]["SMTP_PORT"].ToString(), out iSmtpPort);
                            sMailSenderId = oDataSet.Tables[1].Rows[0]["SMTP_SENDER_ID"].ToString();
                            // The stored password is decrypted into sPassWord, which becomes the
                            // SMTP account password below.
                            Shared.Cryptography.Decrypt_String(oDataSet.Tables[1].Rows[0]["EMAIL_PASSWORD"].ToString(), ref sPassWord, ref sMessage);
                            int.TryParse(oDataSet.Tables[1].Rows[0]["IS_SMTP_AUTH_ENABLED"].ToString(), out iIsSmtpAuthEnabled);
                        }
                        // Third table: the logon server's internal and external addresses and host
                        // URL.
                        if (oDataSet.Tables.Count > 2 && oDataSet.Tables[2].Rows.Count > 0)
                        {
                            sServerInternalIP = oDataSet.Tables[2].Rows[0]["SERVER_INTERNAL_IP"].ToString();
                            sServerExternalIP = oDataSet.Tables[2].Rows[0]["SERVER_EXTERNAL_IP"].ToString();
                            sAtomHostUrl = oDataSet.Tables[2].Rows[0]["ATOM_HOST_URL"].ToString();
                        }
                    }
                }

                //this part will send mail through mailbee dll

                MailBee.SmtpMail.Smtp.LicenseKey = msMailBeeLicenseCode;
                MailBee.SmtpMail.Smtp oSmtp = new MailBee.SmtpMail.Smtp();
                // Both lists are cleared, so the server list holds only the entry added further
                // down.
                oSmtp.DnsServers.Clear();
                oSmtp.SmtpServers.Clear();
                System.Text.RegularExpressions.Regex rxIsMail = new System.Text.RegularExpressions.Regex(@"^[A-Z0-9._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,4}$", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                EmailAddress oEmailAddressFrom = new EmailAddress(sUserExternalMailId);
                oSmtp.From = oEmailAddressFrom;
                // In oDsTo, EXT_MAIL_ID is read as a numeric flag, and rows with 0 are skipped. CC
                // decides placement: 0 goes to To, 1 goes to Cc, and any other value is ignored.
                // LOGIN_NAME is used as the address, which for external users Load set equal to
                // their e-mail. Empty or non-numeric flag text makes Convert.ToInt32 throw, so
                // nothing is sent.
                for (int j = 0; j < oDsTo.Tables[0].Rows.Count; j++)
                {
                    if (Convert.ToInt32(oDsTo.Tables[0].Rows[j]["EXT_MAIL_ID"].ToString()) == 0)
                        continue;
                    if (Convert.ToInt32(oDsTo.Tables[0].Rows[j]["CC"].ToString()) == 0)
                        oSmtp.To.Add(oDsTo.Tables[0].Rows[j]["LOGIN_NAME"].ToString());
                    if (Convert.ToInt32(oDsTo.Tables[0].Rows[j]["CC"].ToString()) == 1)
                        oSmtp.Cc.Add(oDsTo.Tables[0].Rows[j]["LOGIN_NAME"].ToString());
                }
                // Same rule for oDsCC. Placement follows each row's CC value, not the table it
                // sits in, so an oDsCC row with CC 0 is added to To.
                for (int j = 0; j < oDsCC.Tables[0].Rows.Count; j++)
                {
                    if (Convert.ToInt32(oDsCC.Tables[0].Rows[j]["EXT_MAIL_ID"].ToString()) == 0)
                        continue;
                    if (Convert.ToInt32(oDsCC.Tables[0].Rows[j]["CC"].ToString()) == 0)
                        oSmtp.To.Add(oDsCC.Tables[0].Rows[j]["LOGIN_NAME"].ToString());
                    if (Convert.ToInt32(oDsCC.Tables[0].Rows[j]["CC"].ToString()) == 1)
                        oSmtp.Cc.Add(oDsCC.Tables[0].Rows[j]["LOGIN_NAME"].ToString());
                }
                // The attachment table is only checked for having rows. After that, every file now
                // in the folder is attached, whether or not a row lists it, so the folder must
                // already have been filled by DownloadAttachmentToLocalDisk. Directory.GetFiles
                // throws if the folder is missing.
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    string[] arrAttachmentFilesInPath;
                    arrAttachmentFilesInPath = Directory.GetFiles(sCorrespondenceAttachmentPath);
                    if (arrAttachmentFilesInPath.Length > 0)
                    {
                        for (int iIndex = 0; iIndex < arrAttachmentFilesInPath.Length; iIndex++)
                        {
                            oSmtp.AddAttachment(arrAttachmentFilesInPath[iIndex]);
                        }
                    }
                }
                // Subject comes from the subject box, and the HTML body from the editor's current
                // HTML.
                oSmtp.Subject = txtSubject.Text;
                oSmtp.BodyHtmlText = htmlMessage.Html;
                // The server entry is created from the configured name, then given the port,
                // account name and decrypted password.
                SmtpServer oServer = oSmtp.SmtpServers.Add(sMailSeverName);
                oServer.Port = iSmtpPort;
                oServer.AuthMethods = AuthenticationMethods.None;
                oServer.AccountName = sMailSenderId;
                oServer.Password = sPassWord;
                // This later assignment replaces None, so SASL PLAIN authentication is what the
                // server entry ends up with.
                oServer.AuthMethods = AuthenticationMethods.SaslPlain;

                oSmtp.SmtpServers.Add(oServer);
                // Send raises on failure, and the catch below shows the message.
                oSmtp.Send();
            }
            catch (Exception Ex)
            {
              MessageBox.Show(Ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
        /// <summary>
        /// Fills sCorrespondenceAttachmentPath with the files for the outgoing message. 'DISK' rows
        /// are copied from their SOURCE_LOCATION. 'WRENCH' rows go through the gateway's copy
        /// operation: get the input schema, list each FILE_ID, call CopyDocument to get download
        /// URLs, then download each URL. The first error stops the rest and is shown as a warning.
        /// Files already written stay in the folder.
        /// </summary>
        private void DownloadAttachmentToLocalDisk()
        {
            string sSourceLocation = string.Empty;
            string sDestinationLocation = string.Empty;
            try
            {
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    //Select here only disk type attachments
                    DataRow[] arrDrAttachmentTypeDisk = oDsAttachments.Tables[0].Select("ATTACH_TYPE='DISK'");
                    //Loop through each row and copy it form source to destination in local disk
                    if (arrDrAttachmentTypeDisk.Length > 0)
                    {
                        for (int iIndex = 0; iIndex < arrDrAttachmentTypeDisk.Length; iIndex++)
                        {
                            sSourceLocation = arrDrAttachmentTypeDisk[iIndex]["SOURCE_LOCATION"].ToString();
                            // The destination is the attachment folder plus FILE_NAME, which works
                            // because the folder path ends with a backslash. File.Copy does not
                            // overwrite, so a name already in the folder throws. Missing source
                            // files are skipped without notice.
                            sDestinationLocation = sCorrespondenceAttachmentPath + (arrDrAttachmentTypeDisk[iIndex]["FILE_NAME"].ToString());
                            if (File.Exists(sSourceLocation))
                                File.Copy(sSourceLocation, sDestinationLocation);
                        }
                    }
                    //Select here only wrench type attachments
                    arrDrAttachmentTypeDisk = oDsAttachments.Tables[0].Select("ATTACH_TYPE='WRENCH'");
                    if (arrDrAttachmentTypeDisk.Length > 0)
                    {
                        //step#1 Create a dataset to call Nucleus function 
                        DataSet oDataSetIn = new DataSet();
                        string sMessage = string.Empty;
                        DataRow oDR = null;
                        Nucleus_GateWay.cDocument oNucleusDocument = new cDocument(ref oTools);
                        NucleusEnumerators.ReturnCode_Nucleus oNucleusReturnCode = NucleusEnumerators.ReturnCode_Nucleus.Failure;
                        // Asks the gateway for the Copy input schema, which provides the
                        // INPUT_MAIN table filled below. Any result other than Success aborts with
                        // the gateway's message.
                        oNucleusReturnCode = oNucleusDocument.GetSchema_Document(NucleusEnumerators.Document.Operations.Copy, ref oDataSetIn, ref sMessage);
                        if (oNucleusReturnCode != NucleusEnumerators.ReturnCode_Nucleus.Success)
                        {
                            throw new Exception(sMessage);
                        }
                        //Creating a dataset to copy document from nucleus
                        for (int iRow = 0; iRow < arrDrAttachmentTypeDisk.Length; iRow++)
                        {
                            oDR = oDataSetIn.Tables["INPUT_MAIN"].NewRow();
                            // PROCESS_ID numbers the rows 1, 2, 3 and so on. FILE_ID takes the
                            // ASSO_ID set when the attachment row was created.
                            oDR["PROCESS_ID"] = iRow + 1;// Send Rows Identityer
                            oDR["FILE_ID"] = arrDrAttachmentTypeDisk[iRow]["ASSO_ID"];
                            oDataSetIn.Tables["INPUT_MAIN"].Rows.Add(oDR);
                        }
                        oDataSetIn.AcceptChanges();
                        //Step#2 call nucleus copy function
                        oNucleusReturnCode = oNucleusDocument.CopyDocument(ref oDataSetIn, ref sMessage);
                        if (oNucleusReturnCode == NucleusEnumerators.ReturnCode_Nucleus.Failure)
                        {
                            // A Failure whose message is exactly "Physical file not yet uploaded."
                            // is passed over: no 'WRENCH' file is downloaded and no warning is
                            // shown. Any other Failure message is thrown. Every non-Failure code
                            // takes the else branch.
                            if (sMessage != "Physical file not yet uploaded.")
                                throw new Exception(sMessage);
                        }
                        else
                        {
                            //step#3 check whether the dataset is valid
                            if (!(oDataSetIn != null && oDataSetIn.Tables.Count >= 1 && oDataSetIn.Tables[0].Rows.Count >= 1))
                            {
                                // After a non-Failure result, Tables[0] must hold at least one
                                // row.
                                throw new Exception("Failed to get document details");
                            }
                            //step#4 declare required variables
                            int iFileId = 0;
                            string sFileName = string.Empty;
                            string sFilePath = string.Empty;
                            string sFileUrl = string.Empty;
                            //step#5 create instance of class and HTTP server must be enabled for HTTP file copy to work
                            Nucleus_GateWay.cFileManager oCopyFile = new Nucleus_GateWay.cFileManager(ref oTools);
                            // Each returned row is matched back to its attachment row by ASSO_ID
                            // to form the local file name. For example, FILE_NAME "Plan" with
                            // FILE_TYPE ".pdf" is saved as Attachments\Plan.pdf.
                            for (int i = 0; i < oDataSetIn.Tables[0].Rows.Count; i++)
                            {
                                int.TryParse(oDataSetIn.Tables[0].Rows[i]["FILE_ID"].ToString(), out iFileId);

                                //Get the file name to fetch   which  we have to copy to temp folder.
                                DataRow[] oDr = oDsAttachments.Tables[0].Select("ASSO_ID=" + iFileId);
                                //As Url is calculated at server side We can make use of directly.
                                //But here We need to extract filename from URL and save it as the File Name.
                                // FileName will have file Name along with extension (Eg. ABC.TXT)
                                sFileUrl = oDataSetIn.Tables[0].Rows[i]["FILE_URL"].ToString();
                                sFileName = oDr[0]["FILE_NAME"].ToString() + oDr[0]["FILE_TYPE"].ToString();
                                sFilePath = sCorrespondenceAttachmentPath + sFileName;
                                // DownloadFile returns 1 on success. Any other value throws with
                                // the message it filled.
                                if (oCopyFile.DownloadFile(sFileUrl, sFilePath, ref sMessage, iFileId, null) != 1)
                                {
                                    throw new Exception(sMessage);
                                }
                            }
                        }
                    }
                   
                }
            }
            catch (Exception exp)
            {
                // Shown as a warning. Files copied or downloaded before the error remain in the
                // folder.
                MessageBox.Show(exp.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        /// <summary>
        /// Prepares StartupPath\WRENCH TEMP\&lt;login&gt;_Correspondence\Attachments, creating each
        /// missing level. Folders that already exist have their files deleted, so every load starts
        /// empty. It then sets sMainCorrespondencePath and sCorrespondenceAttachmentPath, both
        /// ending in a backslash. All exceptions are swallowed, so a failure before the last two
        /// lines leaves both paths with their earlier values.
        /// </summary>
        private void CreateDirectory()
        {
            try
            {
                
                // The shared parent folder is created once for all logins on the machine.
                if (!Directory.Exists(Application.StartupPath + @"\WRENCH TEMP"))
                    Directory.CreateDirectory(Application.StartupPath + @"\WRENCH TEMP");
                //Create a folder with supervisor name as we may have issue with two supervisors login from a single machine
                if (!Directory.Exists(Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName+"_Correspondence"))
                    Directory.CreateDirectory(Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName + "_Correspondence");
                else
                {
                    // Deletes files only, not subfolders, so Attachments survives here and is
                    // emptied in its own step below.
                    foreach (string strFile in Directory.GetFiles(Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName + "_Correspondence"))
                    {
                        File.Delete(strFile);
                    } 
                }
                
                if (!Directory.Exists(Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName + "_Correspondence" + @"\Attachments"))
                    Directory.CreateDirectory(Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName + "_Correspondence" + @"\Attachments");
                else
                {
                    foreach (string strFile in Directory.GetFiles(Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName + "_Correspondence" + @"\Attachments"))
                    {
                        File.Delete(strFile);
                    }
                }
                // The trailing backslashes let other methods build file paths by appending a file
                // name directly.
                sMainCorrespondencePath = Application.StartupPath + @"\WRENCH TEMP\" + oTools.LoginName + "_Correspondence" + @"\";
                sCorrespondenceAttachmentPath = sMainCorrespondencePath + @"Attachments\";
            }
            catch {}
        }
        /// <summary>
        /// This function is used  to get the usercache settings based upon the desired active folder
        /// </summary>
        /// <param name="sColumnName">Tthis is the ColumnName we have to collect</param>
        /// <param name="iCacheOption">This is the cache value which will be collected based upon the sColumnMame</param>
        private void GetUserCacheSettings(string sColumnName, ref int iCacheOption)
        {
            // Reads one integer column for this login. iCacheOption is -1 when there is no row or
            // the query throws. It becomes 0 when the value is NULL or not numeric, because
            // int.TryParse writes 0 on failure. sColumnName goes straight into the SQL text, so it
            // must be an existing column name.
            string[] sQueryArray = null;
            DataSet oDataSet = null;
            string sErr = string.Empty;
            iCacheOption = -1;
            try
            {
                sQueryArray = new string[1];
                sQueryArray[0] = "*, SELECT " + sColumnName + " FROM USER_PERSONAL_SETTINGS WHERE LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "'";
                oDataSet = new DataSet();
                oTools.GetData(oTools.Native, sQueryArray, ref oDataSet, ref sErr);
                if (oDataSet != null && oDataSet.Tables.Count > 0 && oDataSet.Tables[0].Rows.Count > 0)
                {
                    // Only the first row is used. For example, a stored "3" yields 3, while an
                    // empty value yields 0.
                    int.TryParse(oDataSet.Tables[0].Rows[0][sColumnName].ToString(), out iCacheOption);
                   
                }
            }
            catch (Exception exp)
            {
                try
                {
                    // Errors are logged with the method and form name. A failure of logging itself
                    // is ignored.
                    oTools.ErrorLog(exp.ToString(), exp.Message, "GetUserCacheSettings", this.Name, "Correspondence");
                }
                catch { }
            }
        }

        /// <summary>
        /// Function to update the user Cache Settings
        /// </summary>
        /// <param name="sColumnName">Column Name where the value is need to be updated</param>
        /// <param name="iCacheOption">Value to be update</param>
        private void SaveUserCacheSettings(string sColumnName, int iCacheOption)
        {
            // Saves in one batch: if this login already has a row, only the named column is
            // updated; otherwise a new row is inserted with the login and that value. For example,
            // ("CORR_ATTACH_TYPE", 2) sets that column to 2 either way. Failures are only logged.
            string[] sQueryArray = null;
            string[] sQueryOut = null;
            string sErr = string.Empty;
            try
            {
                sQueryArray = new string[1];
                sQueryOut = new string[1];
                sQueryArray[0] = "IF EXISTS (SELECT 1 FROM USER_PERSONAL_SETTINGS WHERE LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "') UPDATE USER_PERSONAL_SETTINGS SET " + sColumnName + "=" + iCacheOption + " WHERE LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "'  ELSE INSERT INTO USER_PERSONAL_SETTINGS (LOGIN_NAME," + sColumnName + ") VALUES (N'" + oTools.CompileSQL(oTools.LoginName) + "'," + iCacheOption + ")";
                oTools.ExecuteSQL(oTools.Native, sQueryArray, ref sQueryOut, ref sErr);
            }
            catch (Exception exp)
            {
                try
                {
                    oTools.ErrorLog(exp.ToString(), exp.Message, "SaveUserCacheSettings", this.Name, "Correspondence");
                }
                catch { }
            }
            finally
            {
                sQueryArray = null;
                sQueryOut = null;
            }
        }
        /// <summary>
        /// This function is used  to create a simple dataset with "GENEALOGY" fiedl populated in it used for the propertygrid
        /// </summary>
        private int CreateCorrespondenceDataset()
        {
            // Builds the property-grid dataset only when none exists with a table. Later calls
            // just rebind the existing table and expand its groups. It always returns 1, and
            // exceptions are swallowed.
            try
            {
                if (oDsCorrespondenceProperties == null || oDsCorrespondenceProperties.Tables.Count == 0)
                {
                    oDsCorrespondenceProperties = new DataSet();
                    oDsCorrespondenceProperties.Tables.Add();
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("GROUP_DESCRIPTION", typeof(string));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("FIELD_DESCRIPTION", typeof(string));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("FIELD_NAME", typeof(string));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("DEFAULT_VALUE", typeof(string));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("DEFAULT_VALUE_INTERNAL", typeof(string));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("IS_LOV", typeof(int));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("IS_MANDATORY", typeof(int));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("IS_CUSTOM", typeof(int));
                    oDsCorrespondenceProperties.Tables[0].Columns.Add("DATA_TYPE", typeof(int));

                    // The first row is the genealogy selector, with FIELD_NAME 'GENO_KEY'. Load
                    // later finds it by that name to set a default genealogy.
                    DataRow oDr = oDsCorrespondenceProperties.Tables[0].NewRow();
                    oDr["GROUP_DESCRIPTION"] = "A.Basic Details";
                    oDr["FIELD_DESCRIPTION"] = "Correspondence Genealogy";
                    oDr["FIELD_NAME"] = "GENO_KEY";
                    oDsCorrespondenceProperties.Tables[0].Rows.Add(oDr);
                    CreateCustomProperty(iSelectedGenealogy);
                }
                // Rebinding runs on every call, so the grid picks up rows added or removed since
                // the last one.
                grdDocProperties.DataSource = oDsCorrespondenceProperties.Tables[0];
                grdviewDoc.ExpandAllGroups();
            }
            catch { }
            return 1;
        }

        //Purpose: This function accepts genealogy and creates a dataset with all the custome properties of the properties and adds it internally to the Gridcontrol
        private int CreateCustomProperty(int iGenoKey)
        {
            // Replaces the custom rows of the property table with the custom fields of iGenoKey.
            // It returns early, without changes, when the table has no rows, when the key is zero
            // or negative, or when the key equals iSelectedGenealogy. The query result is kept in
            // the shared oDsCustom, which Load later extends with a LOV_IDs column. Errors are
            // swallowed and 1 is returned.
            try
            {
                if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                {
                    if (iGenoKey <= 0)
                        return (int)NucleusEnumerators.ReturnCode_Nucleus.Success;
                    if (iGenoKey == iSelectedGenealogy)
                        return (int)NucleusEnumerators.ReturnCode_Nucleus.Success;
                    //Get the Custom fields here
                    string[] sQueryArray = new string[1];
                    //  //Pass 0 IF You want All Custom Properties(Correspondence Only or Correspondence and Document) other wise pass 1 for Document Only
                    sQueryArray[0] = " *,GET_CUSTOM_CHAR_DETAILS " + iGenoKey + " ,0,N'" + oTools.CompileSQL(oTools.LoginName) + "'";
                    oDsCustom = new DataSet();//just init the outer level dataset
                    iRet = oTools.GetData(oTools.Native, sQueryArray, ref oDsCustom, ref sErr);//This table contains columns   CHAR_ID,CHAR_NAME,FIELD_NAME,LOV_TYPE,SQL_TEXT,DEFAULT_VALUE,DEFAULT_VALUE_INTERNAL,USER_INTERNAL,IS_MANDATORY,IS_LOV
                    // A non-positive result throws into the silent catch. Existing custom rows
                    // then stay as they were, but oDsCustom has already been replaced.
                    if (iRet <= 0) throw new Exception(sErr);
                    //CHECK IF THE LAST SELECTED GENEALOGY'S CUSTOM FIELDS IS PRESENT IN THE CURRENT ROW SET, IF YES THEN RETURN
                    //LOOP THROUGH WHOLE LIST AND DELETE ALL THE IS_CUSTOM=1
                    DataRow[] oDr = oDsCorrespondenceProperties.Tables[0].Select("IS_CUSTOM=1");
                    for (int i = 0; i < oDr.Length; i++)
                    {
                        oDsCorrespondenceProperties.Tables[0].Rows.Remove(oDr[i]);
                    }
                    // If the new genealogy has no custom fields, the table keeps only the
                    // non-custom rows.
                    if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                    {
                        DataRow oDrCustom;
                        for (int i = 0; i < oDsCustom.Tables[0].Rows.Count; i++)
                        {
                            oDrCustom = oDsCorrespondenceProperties.Tables[0].NewRow();
                            oDrCustom["GROUP_DESCRIPTION"] = "Custom Details";
                            // Mandatory fields are marked with a trailing star. For example,
                            // CHAR_NAME "Ref No" with IS_MANDATORY "1" shows as "Ref No*".
                            if (oDsCustom.Tables[0].Rows[i]["IS_MANDATORY"].ToString().Length > 0 && oDsCustom.Tables[0].Rows[i]["IS_MANDATORY"].ToString() == "1")
                                oDrCustom["FIELD_DESCRIPTION"] = oDsCustom.Tables[0].Rows[i]["CHAR_NAME"].ToString() + "*";
                            else
                                oDrCustom["FIELD_DESCRIPTION"] = oDsCustom.Tables[0].Rows[i]["CHAR_NAME"].ToString();
                            oDrCustom["FIELD_NAME"] = oDsCustom.Tables[0].Rows[i]["FIELD_NAME"].ToString();
                            oDrCustom["DEFAULT_VALUE"] = oDsCustom.Tables[0].Rows[i]["DEFAULT_VALUE"].ToString();
                            oDrCustom["IS_MANDATORY"] = oDsCustom.Tables[0].Rows[i]["IS_MANDATORY"];
                            oDrCustom["IS_CUSTOM"] = 1;
                            // The grid's IS_LOV column is filled from the source's LOV_TYPE value.
                            oDrCustom["IS_LOV"] = oDsCustom.Tables[0].Rows[i]["LOV_TYPE"];
                            oDrCustom["DATA_TYPE"] = oDsCustom.Tables[0].Rows[i]["DATA_TYPE"];
                            oDsCorrespondenceProperties.Tables[0].Rows.Add(oDrCustom);
                        }
                    }
                }
            }
            catch { }
            return 1;
        }

        #endregion

        #region - - - - - - EVENT HANDLERS - - - - - -
        /// <summary>
        /// Prepares the compose form in order. First it sets up the temp folder, lookup values and
        /// recipient sources. Next it builds the property dataset and loads reply, forward, saved
        /// or blank content. Then it applies a single default genealogy and adds any order mail
        /// address to CC. Any exception skips every remaining step and shows a warning.
        /// </summary>
        private void frmNewCorrespondence_Load(object sender, EventArgs e)
        {
            int iRows = -1;
            string[] strQuery = new string[1];
            DataSet oDataSetQuery = new DataSet();
            CSecurity oSecurity = new CSecurity(ref oTools);
            bool bControlled = false;
            DataRow oDrActiveUsers = null;
            string sMessage = string.Empty;
            DataSet oDataSetExteranlUsers = null;
            try
            {   //Get the External Users mail id's as well
                // CSS with zero paragraph margins and a MailHeader paragraph style, kept in
                // sHtmlCss for the message HTML.
                sHtmlCss = "<br /><style type='text/css'>p{margin:0;} p.MailHeader{margin-bottom:.0001pt;font-size:11pt;font-family:'Calibri',\r\n                'sans-serif';margin-left:0;margin-right:0;margin-top:0}</style>";
                RunningTextToCcUser(false, 0, 0);
                // Collapsed until there are attachments. AddNewDocument reopens it.
                splitContainer2.Panel1Collapsed = true;
                // Must run before anything reads or writes the attachment folder path.
                CreateDirectory();
                LoadCorresPondenceLovValue();
                LoadActiveUser(ref oDsActiveUsers);
                Nucleus_GateWay.cUtilities oUtilities = new Nucleus_GateWay.cUtilities(ref oTools);
                Shared.NucleusEnumerators.ReturnCode_Nucleus iReturnCode = NucleusEnumerators.ReturnCode_Nucleus.Failure;
                // If fetching external addresses returns Failure, the rest of the load is skipped
                // and the message is shown.
                iReturnCode = oUtilities.GetExternalEMailIds(oTools.LoginName, 19, ref oDataSetExteranlUsers, ref sMessage, null, null, 0, 0, null);
                if (iReturnCode == NucleusEnumerators.ReturnCode_Nucleus.Failure)
                    throw new Exception(sMessage);
                if (oDataSetExteranlUsers != null && oDataSetExteranlUsers.Tables.Count > 0 && oDataSetExteranlUsers.Tables[0].Rows.Count > 0)
                {
                    if (oDataSetExteranlUsers.Tables[0].Columns.Contains("LOGIN_NAME"))
                        oDataSetExteranlUsers.Tables[0].Columns.Remove("LOGIN_NAME");
                    oDataSetExteranlUsers.Tables[0].Columns.Add("LOGIN_NAME", typeof(string));
                    // If EMAIL_ADDRESS is missing, the column lookup returns null and this line
                    // throws.
                    oDataSetExteranlUsers.Tables[0].Columns["EMAIL_ADDRESS"].ColumnName = "DISPLAY_NAME";
                    for (int iRow = 0; iRow < oDataSetExteranlUsers.Tables[0].Rows.Count; iRow++)
                    {
                        oDrActiveUsers = oDataSetExteranlUsers.Tables[0].Rows[iRow];
                        oDrActiveUsers["LOGIN_NAME"] = oDrActiveUsers["DISPLAY_NAME"].ToString();
                    }
                    if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0)
                    {
                        // DataTable.Merge matches columns by name. External rows are added only
                        // when oDsActiveUsers already has a table.
                        oDsActiveUsers.Tables[0].Merge(oDataSetExteranlUsers.Tables[0]);
                    }
                }

                //Configuring To txt control
                txtTo.SuggestionBoxLeft = 0;
                txtTo.SuggestionBoxWidth = 0;
                txtcC.SuggestionBoxLeft = 0;
                txtcC.SuggestionBoxWidth = 0;

                LoadActiveGroupUser(ref oDsActiveGroupUsers);
                // The suggestion box stores LOGIN_NAME as the value and shows DISPLAY_NAME.
                txtTo.ValueMember = "LOGIN_NAME";
                txtTo.DisplayMember = "DISPLAY_NAME";
                // Each suggestion source is attached only when it has rows.
                if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
                    txtTo.SuggestionData = oDsActiveUsers.Tables[0];
                //Here we will check whether the user has got access to the users who are currently ACTIVE for this account .
                //  if yes then combosuggest box should be populated (to get user to user mail id's(for the divisions in in which the user is getting involved as of now))
                if (oDsActiveGroupUsers != null && oDsActiveGroupUsers.Tables.Count > 0 && oDsActiveGroupUsers.Tables[0].Rows.Count > 0)
                    txtTo.SuggestionUserData = oDsActiveGroupUsers.Tables[0];
                //KEYS TO POP UP THE DROP DOWN
                txtTo.HookedKeys.Add(Keys.OemSemicolon);
                txtTo.HookedKeys.Add(Keys.Return);
                txtTo.HookedKeys.Add(Keys.Tab);
                //KEY TO POne UP THE SUGGESTION BOX
                txtTo.HookedKeys.Add(Keys.Return);
                // Semicolon, Return and Tab trigger the drop-down, and ";" separates several
                // recipients in the text.
                txtTo.KeySeparator = ";";

                //CC
                txtcC.ValueMember = "LOGIN_NAME";
                txtcC.DisplayMember = "DISPLAY_NAME";
                if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
                    txtcC.SuggestionData = oDsActiveUsers.Tables[0];
                if (oDsActiveGroupUsers != null && oDsActiveGroupUsers.Tables.Count > 0 && oDsActiveGroupUsers.Tables[0].Rows.Count > 0)
                    txtcC.SuggestionUserData = oDsActiveGroupUsers.Tables[0];
                //KEYS TO POP UP THE DROP DOWN
                txtcC.HookedKeys.Add(Keys.OemSemicolon);
                txtcC.HookedKeys.Add(Keys.Return);
                txtcC.HookedKeys.Add(Keys.Tab);
                //KEY TO POne UP THE SUGGESTION BOX
                txtcC.HookedKeys.Add(Keys.Return);
                txtcC.KeySeparator = ";";
                // Must run before the GENO_KEY default lookup further down, which selects from
                // this table.
                CreateCorrespondenceDataset();//this will create a dataset with genealogy optiona dn insert it into grid

                // Three modes. A new correspondence with a parent is a reply or forward. A new one
                // without a parent starts blank. An existing one (DocumentID > 0) loads its saved
                // details.
                if (DocumentID <= 0)
                {
                    tsbShowDetails.Visible = false;
                    GetTemplateDetails(0, 0);
                    if (ParentDocId > 0)
                    {
                        if (bReply || bReplyAll)
                        {
                            // Reply and forward each report trouble as a non-empty message, which
                            // is thrown to end the load.
                            OnReply(sMessage);
                            if (sMessage != null && sMessage.Length > 0)
                                throw new Exception(sMessage);
                        }
                        if (bForward)
                        {
                            sMessage = OnForward(sMessage);
                            if (sMessage != null && sMessage.Length > 0)
                                throw new Exception(sMessage);
                        }
                    }
                    else
                    {
                        // A blank editor, plus the property view for DocGenKey when one was given.
                        HandleHtmlEditor(false, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty);
                        if (DocGenKey > 0)
                        {
                            ShowObjectProperties(DocGenKey, 0);
                        }
                    }
                }
                else
                {
                    // For a saved correspondence the properties pane is collapsed. A non-empty
                    // message from loading the details aborts the load.
                    nbcProperties.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Collapsed;
                    GetTemplateDetails(0, 0);
                    LoadCorrespondenceDetails(ref sMessage);
                    if (sMessage != null)
                        if (sMessage.Length > 0)
                            throw new Exception(sMessage);
                }

                //get the sourec level id from the registration

                string[] strSourceQuery = new string[2];
                string strErrorMessage = string.Empty;
                DataSet oDataSetSource = new DataSet();
                int iRowCount = -1;

                int iCorrespSourceLevelId = -1;
                int iAmazonEMailSubscribed = -1;
                int iGenoKey = -1;
                // DocGenKey takes priority, then iFolderID, otherwise -1. For example, DocGenKey 0
                // and iFolderID 12 query genealogy 12.
                if (DocGenKey > 0)
                    iGenoKey = DocGenKey;
                else if (iFolderID > 0)
                    iGenoKey = iFolderID;
                strSourceQuery[0] = "*,SELECT CORR_SOURCE FROM DP_LEVEL_DOC WHERE GENO_KEY = " + iGenoKey;
                strSourceQuery[1] = "*,SELECT  TRACK_MAIL FROM USER_PERSONAL_SETTINGS WHERE LOGIN_NAME = N'" + oTools.CompileSQL(oTools.LoginName) + "'";

                // Both queries run in one call, and the result must equal the Success code
                // exactly. Table 0 gives CORR_SOURCE and table 1 gives TRACK_MAIL, each from the
                // first row only.
                iRowCount = oTools.GetData(oTools.Native, strSourceQuery, ref oDataSetSource, ref strErrorMessage);
                if (iRowCount != (int)NucleusEnumerators.ReturnCode_Nucleus.Success)
                {
                    throw new Exception(strErrorMessage);
                }
                if (oDataSetSource != null)
                {
                    if (oDataSetSource.Tables.Count > 0 && oDataSetSource.Tables[0].Rows.Count > 0)
                    {
                        int.TryParse(oDataSetSource.Tables[0].Rows[0]["CORR_SOURCE"].ToString(), out iCorrespSourceLevelId);
                    }

                    if (oDataSetSource.Tables.Count > 1 && oDataSetSource.Tables[1].Rows.Count > 0)
                    {
                        int.TryParse(oDataSetSource.Tables[1].Rows[0]["TRACK_MAIL"].ToString(), out iAmazonEMailSubscribed);
                    }
                }
                // Lists genealogies flagged for correspondence whose CORR_SOURCE is 1, with their
                // display string.
                strQuery[0] = "*, SELECT DP.GENO_KEY,PARENT_GENO_KEY,GENEALOGY_STRING, CORR_SOURCE FROM DP_LEVEL_DOC DP\r\n                                INNER JOIN GENEALOGY G ON G.GENO_KEY = DP.GENO_KEY\t\t\t\t\t\t\t\t\r\n                                WHERE GENO_CORRES = 1 AND CORR_SOURCE = 1";

                iRet = oTools.GetData(oTools.Native, strQuery, ref oDataSetQuery, ref sMessage);
                if (iRowCount != (int)NucleusEnumerators.ReturnCode_Nucleus.Success)
                {
                    throw new Exception(strErrorMessage);
                }
                if (oDataSetQuery != null && oDataSetQuery.Tables.Count > 0 && oDataSetQuery.Tables[0].Rows.Count > 0)
                {
                    // Adds CAN_ADD as an untyped column when the query did not return one. This
                    // code assigns it no values.
                    if (!oDataSetQuery.Tables[0].Columns.Contains("CAN_ADD"))
                        oDataSetQuery.Tables[0].Columns.Add("CAN_ADD");

                }
                oDataSetQuery.AcceptChanges();

                //This is added for templates to have default value
                DataRow[] arrGenealogies = oDataSetQuery.Tables[0].Select("CAN_ADD=True");
                // A default genealogy is applied only when exactly one row has CAN_ADD True. With
                // zero or several matches the selector stays empty.
                if (arrGenealogies.Length == 1)
                {
                    // Relies on the GENO_KEY row created in CreateCorrespondenceDataset. The
                    // display string and internal key are written to it, and the change is
                    // accepted.
                    DataRow[] arrDataRowGenoKey = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                    arrDataRowGenoKey[0]["DEFAULT_VALUE"] = arrGenealogies[0]["GENEALOGY_STRING"];
                    arrDataRowGenoKey[0]["DEFAULT_VALUE_INTERNAL"] = arrGenealogies[0]["GENO_KEY"];
                    oDsCorrespondenceProperties.AcceptChanges();
                    if (iCorrespNumberingOption == 0)
                    {
                        // When the numbering option is 0, the properties of that single genealogy
                        // are also shown.
                        ShowObjectProperties(Convert.ToInt32(arrGenealogies[0]["GENO_KEY"].ToString()), 0);
                    }
                    grdDocProperties.RefreshDataSource();
                }
                
                // When the form is opened for an order, that order's MAIL_ID is added to CC.
                if (iOrder_id > 0)
                {
                    string[] strQry = new string[1];
                    DataSet ODataset = new DataSet();
                    strQry[0] = "*,Select MAIL_ID from ORDER_MASTER where ORDER_ID =" + iOrder_id;
                    if (oTools.GetData(oTools.Native, strQry, ref ODataset, ref sMessage) < 0)
                        throw new ApplicationException(sMessage);
                    if (ODataset != null && ODataset.Tables.Count > 0 && ODataset.Tables[0].Rows.Count > 0)
                    {
                        // ToString never returns null, so this in effect requires a non-empty
                        // MAIL_ID.
                        if (ODataset.Tables[0].Rows[0]["MAIL_ID"].ToString() != null && ODataset.Tables[0].Rows[0]["MAIL_ID"].ToString() != "")
                        {
                            if (!txtcC.Text.ToString().Contains(ODataset.Tables[0].Rows[0]["MAIL_ID"].ToString()))
                                if(txtcC.Text !="Type User(s) for Information here.")
                                    txtcC.Text = txtcC.Text + ";" + ODataset.Tables[0].Rows[0]["MAIL_ID"].ToString() + ";";
                                else
                                    txtcC.Text = ODataset.Tables[0].Rows[0]["MAIL_ID"].ToString();

                            // The text style is reset whenever the order has a MAIL_ID, even if
                            // the address was already present.
                            txtcC.ForeColor = System.Drawing.Color.Black;
                            txtcC.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
                       }
                   }
                }

                Shared.CWEIManager oWEIManager = null;
                object oForm = null;
                oWEIManager = new CWEIManager(ref oTools);
                oForm = this;

                string sError = string.Empty;
                // Initialises the manager with this assembly's module name and the form name. Its
                // return code is not acted on.
                if (oWEIManager.Initialise(System.Reflection.Assembly.GetExecutingAssembly().ManifestModule.Name, this.Name, ref oForm, ref sError) != (int)NucleusEnumerators.ReturnCode_Nucleus.Success) { }
                // Gives the custom-field table a string LOV_IDs column, but only when custom
                // fields were loaded.
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    if (!oDsCustom.Tables[0].Columns.Contains("LOV_IDs"))
                    {
                        oDsCustom.Tables[0].Columns.Add("LOV_IDs",typeof(string));
                    }
                }
            }
            catch (Exception exp)
            {
                // Every failure above ends the load here, and the steps after the failing one do
                // not run.
                MessageBox.Show(exp.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
        #endregion
    }
}
