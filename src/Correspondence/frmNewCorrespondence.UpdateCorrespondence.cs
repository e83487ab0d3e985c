/*
 * Manages the attachment list and the database update for a correspondence that already exists.
 * The form keeps attachment rows in `oDsAttachments`, where `ROW_STATUS` 'O' marks a row already
 * stored for the document and 'A' marks one still to be stored. `BindAttachments` fills that table
 * from stored associations as 'O' rows. `WrenchDocument` adds picked reference documents as 'A'
 * rows. `ReplaceFile` overwrites the main HTML file, stores every 'A' row and switches it to 'O',
 * and `UpdateDocCorres` sends header, recipient and custom-property rows through the gateway and
 * can then release the document.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Data;
using Shared;
using Nucleus_GateWay;
using FileManager;
using Search;
using System.Linq;
using NumberGenerator;
using System.Globalization;
using System.Text.RegularExpressions;
using HtmlAgilityPack;
using DevExpress.Utils;


namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        #region Attachments

        /// <summary>
        /// Method to bind Attachments
        /// </summary>
        /// <param name="oDsAttach">DataSet of Attachments</param>
        /// <param name="rsErr">Error String</param>
        private void BindAttachments(DataSet oDsAttach, ref string rsErr)
        {
            // Rebuilds the attachment grid from a dataset of stored associations in two passes,
            // disk attachments first and wrench links second. Both kinds go into `oDsAttachments`
            // as rows with status 'O', so `ReplaceFile` will not store them again. Each one is
            // also passed to `AttachToList` for display.
            try
            {
                //--- Disk Attachements
                DataRow[] odrAttach = oDsAttach.Tables[0].Select("ASSOCIATION_TYPE=" + (int)Shared.NucleusEnumerators.DocAssociation.Attachment);
                // `Select` returns an empty array when nothing matches, so the Length test decides
                // whether the attachment panel is shown and this pass runs at all.
                if (odrAttach != null && odrAttach.Length > 0)
                {
                    // Shows the attachment pane only when there is at least one stored attachment
                    // to list.
                    splitContainer2.Panel1Collapsed = false;
                    CreateAttachmentDataset();
                    for (int count = 0; count < odrAttach.Length; count++)
                    {
                        DataRow oDr = oDsAttachments.Tables[0].NewRow();
                        // The grid row takes its name from the stored original file name, and
                        // `FILE_TYPE` is the extension taken from that name, for example ".pdf"
                        // for "report.pdf".
                        oDr["FILE_NAME"] = odrAttach[count]["ORIGINAL_F_NAME"].ToString();
                        oDr["FILE_TYPE"] = Path.GetExtension(odrAttach[count]["ORIGINAL_F_NAME"].ToString());
                        oDr["ASSO_ID"] = odrAttach[count]["DOC_ID_ASSO"].ToString();
                        // For disk attachments the grid's `IDOC_ID` comes from `LINK_OBJECT_ID`,
                        // the document the file is linked to. The wrench pass below reads the
                        // source's own `IDOC_ID` column instead.
                        oDr["IDOC_ID"] = odrAttach[count]["LINK_OBJECT_ID"].ToString();
                        oDr["ATTACH_TYPE"] = "DISK";
                        // Status 'O' means the row already exists in storage. `ReplaceFile` only
                        // selects rows with status 'A', so these rows are skipped when the
                        // correspondence is saved.
                        oDr["ROW_STATUS"] = Shared.NucleusEnumerators.DataStatusType.O.ToString();
                        // This tests the form-level `sErr` field, not the `rsErr` parameter. While
                        // that field is empty each row is added. A non-empty value is copied to
                        // the caller through `rsErr`, and the loop stops before any later rows.
                        if (sErr != null)
                        {
                            if (sErr.Length == 0)
                                oDsAttachments.Tables[0].Rows.Add(oDr);
                            else
                            {
                                rsErr = sErr;
                                break;
                            }
                        }
                        // Disk entries are listed under their file extension, so the list can tell
                        // file kinds apart. Wrench entries below are listed under the fixed type
                        // "WRENCH".
                        AttachToList(Path.GetExtension(odrAttach[count]["ORIGINAL_F_NAME"].ToString()), odrAttach[count]["ORIGINAL_F_NAME"].ToString());
                    }
                }
                odrAttach = null;
                // The second pass picks up associations of the Wrench kind, which link other
                // documents rather than carry files. They are mapped like disk rows but tagged
                // "WRENCH".
                odrAttach = oDsAttach.Tables[0].Select("ASSOCIATION_TYPE=" + (int)Shared.NucleusEnumerators.DocAssociation.Wrench);
                if (odrAttach != null && odrAttach.Length > 0)
                {
                    splitContainer2.Panel1Collapsed = false;
                    CreateAttachmentDataset();
                    for (int count = 0; count < odrAttach.Length; count++)
                    {
                        DataRow oDr = oDsAttachments.Tables[0].NewRow();
                        oDr["FILE_NAME"] = odrAttach[count]["ORIGINAL_F_NAME"].ToString();
                        oDr["FILE_TYPE"] = Path.GetExtension(odrAttach[count]["ORIGINAL_F_NAME"].ToString());
                        oDr["ASSO_ID"] = odrAttach[count]["DOC_ID_ASSO"].ToString();
                        // Wrench rows keep the linked document's own `IDOC_ID`, which is the value
                        // `ReplaceFile` would pass to `LinkDocument` if such a row were ever
                        // pending.
                        oDr["IDOC_ID"] = odrAttach[count]["IDOC_ID"].ToString();
                        oDr["ATTACH_TYPE"] = "WRENCH";
                        oDr["ROW_STATUS"] = Shared.NucleusEnumerators.DataStatusType.O.ToString();
                        if (sErr != null)
                        {
                            if (sErr.Length == 0)
                                oDsAttachments.Tables[0].Rows.Add(oDr);
                            else
                            {
                                rsErr = sErr;
                                break;
                            }
                        }
                        // The display name passed here is the original file name stored for the
                        // linked document.
                        AttachToList("WRENCH", odrAttach[count]["ORIGINAL_F_NAME"].ToString());
                    }
                }
            }
            catch (Exception ex)
            {
            }
            finally
            {

            }

        }

        #region Methods

        /// <summary>
        /// Method to Replace HTML (Main Correspondence ) File
        /// </summary>
        /// <returns></returns>
        private int ReplaceFile()
        {
            // Saves the correspondence. It returns 1 on success, -1 after showing an error box, or
            // the non-positive result of `LinkDocument` when linking a wrench document fails.
            // Steps run in order: main HTML file, then pending disk attachments, then pending
            // wrench links. A failure midway leaves earlier rows already switched to 'O'.
            string sXmlData = string.Empty;
            string sCorrBody = string.Empty;
            string[] sSQL = new string[1];

            string sErr = string.Empty;
            string[] sDesc = new string[1];
            // This is a local copy of the form's path field, passed by ref to `SaveEditors`, so
            // whatever path it writes is used below without changing the field.
            string sMainCorrespondencePath = this.sMainCorrespondencePath;
            string localdate = string.Empty;
            try
            {
                // When `bHasSpectre` is true the editor content is not saved and the stored main
                // file is left as it is. Only the attachment steps run.
                if (!bHasSpectre)
                {
                    SaveEditors(ref sMainCorrespondencePath, ref sErr);
                    if (sMainCorrespondencePath.Length > 0 && File.Exists(sMainCorrespondencePath))
                    {
                        FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
                        // The main file is overwritten in place under the existing `FileID` only
                        // when `SaveEditors` produced a path that exists on disk. A result of zero
                        // or less is raised as an exception carrying `sErr`.
                        if (oFileManager.OverwriteCorrespondence(FileID, sMainCorrespondencePath, ref sErr) <= 0) throw (new Exception(sErr));
                    }
                }
                string sAtttachmentpath = string.Empty;
                // With no attachment table or no rows there is nothing pending, and the method
                // goes straight to returning 1.
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    #region Disk Attachments
                    // Only rows added in this session (status 'A') and of type DISK are uploaded.
                    // Rows loaded by `BindAttachments` carry 'O' and are excluded.
                    DataRow[] oDrRow = oDsAttachments.Tables[0].Select("ROW_STATUS='A' and ATTACH_TYPE='DISK'");
                    if (oDrRow.Length > 0)
                    {
                        DataSet dsAttachRec = new DataSet();
                        Utilities.DocumentTools oDcTools = new Utilities.DocumentTools(ref oTools);
                        // `Get_Associated` fills `dsAttachRec` with the association table layout
                        // that `Add_Associated` expects. Any result other than 1 aborts the save.
                        iRet = oDcTools.Get_Associated(ref dsAttachRec, ref sErr);
                        if (iRet != 1)
                        {
                            throw (new Exception(sErr));
                        }
                        // The server date is fetched once and reused in the description of every
                        // attachment added in this call.
                        oTools.GetDate(ref localdate, ref sErr);
                        for (int count = 0; count < oDrRow.Length; count++)
                        {
                            // Each association links the file to this correspondence (`DocumentID`
                            // at internal revision `iINTREVNO`) as a plain document attachment.
                            // Version, run and routing ids are set to zero.
                            DataRow oNewRow = dsAttachRec.Tables[0].NewRow();
                            oNewRow["ASSOCIATION_TYPE"] = (int)Shared.NucleusEnumerators.DocAssociation.Attachment;
                            oNewRow["LINK_OBJECT_ID"] = DocumentID;
                            oNewRow["LINK_OBJECT_INT_REV_NO"] = iINTREVNO;
                            oNewRow["LINK_OBJECT_TYPE"] = (int)Shared.NucleusEnumerators.Document.ObjectType.DOCUMENT;
                            // For example, a login of "user1" and a date string of "2020/01/02
                            // 10:00" give the description "Attached by user1 at 2020/01/02
                            // 10:00.".
                            oNewRow["DESCRIPTION"] = "Attached by " + oTools.LoginName + " at " + localdate + ".";
                            oNewRow["LINK_OBJECT_VER_NO"] = 0;
                            oNewRow["ASSOC_PURPOSE"] = "Correspondence Attachments.";
                            oNewRow["RUN_ID"] = 0;
                            oNewRow["ROUTING_ID"] = 0;
                            oNewRow["ROUTING_SUB_ID"] = 0;
                            dsAttachRec.Tables[0].Rows.Add(oNewRow);

                            // The new row is committed with `AcceptChanges` before the dataset is
                            // handed to `Add_Associated` together with the file's source path.
                            dsAttachRec.AcceptChanges();
                            sAtttachmentpath = oDrRow[count]["SOURCE_LOCATION"].ToString();
                            // `SOURCE_LOCATION` holds the local path of the file chosen by the
                            // user. Its content is stored through `Add_Associated`.
                            iRet = oDcTools.Add_Associated(sAtttachmentpath, ref dsAttachRec, ref sErr);

                            if (iRet <= 0) throw (new Exception(sErr));
                            // Marking the row 'O' after a successful add means a repeated save
                            // will not upload the same file again.
                            oDrRow[count]["ROW_STATUS"] = Shared.NucleusEnumerators.DataStatusType.O.ToString();
                        }

                    }

                    // Commits the status changes so the attachment table no longer reports these
                    // rows as modified.
                    oDsAttachments.AcceptChanges();
                    #endregion

                    #region Wrench Documents

                    // Pending wrench rows are those added by `WrenchDocument` with status 'A'.
                    oDrRow = oDsAttachments.Tables[0].Select("ROW_STATUS='A' and ATTACH_TYPE='WRENCH'");
                    if (oDrRow.Length > 0)
                    {
                        #region Variables

                        int iDocId = 0;
                        int iVersionNo = 0;
                        int iRevisionNo = 0;
                        #endregion

                        Document.DocumentTools oDcTools = new Document.DocumentTools(ref oTools);
                        for (int count = 0; count < oDrRow.Length; count++)
                        {
                            // `TryParse` leaves 0 in any id whose cell is empty or not numeric,
                            // and that 0 is then passed to `LinkDocument`.
                            int.TryParse(oDrRow[count]["IDOC_ID"].ToString(), out iDocId);
                            int.TryParse(oDrRow[count]["VERSION_NO"].ToString(), out iVersionNo);
                            int.TryParse(oDrRow[count]["REVISION_NO"].ToString(), out iRevisionNo);
                            // Links the referenced document, at the version and revision recorded
                            // when it was picked, to this correspondence.
                            iRet = oDcTools.LinkDocument(ref sErr, DocumentID, iDocId, iVersionNo, iRevisionNo);
                            // Unlike the other steps, a failed link returns its result directly,
                            // without an exception or a message box. Wrench rows already linked
                            // stay marked 'O'.
                            if (!(iRet > 0)) return iRet;
                            oDrRow[count]["ROW_STATUS"] = Shared.NucleusEnumerators.DataStatusType.O.ToString();
                        }
                    }
                    #endregion
                    // Commits the wrench status changes, in the same way as the disk pass above.
                    oDsAttachments.AcceptChanges();

                }

                // Reached only when every step above succeeded, or when there were no pending
                // attachments.
                return 1;
            }
            catch (Exception ex)
            {
                // Any exception from the steps above is shown to the user with the application
                // name as caption, and the caller receives -1.
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return -1;
            }
            finally { }
        }           

        /// <summary>
        /// Method to Update Document
        /// </summary>
        /// <param name="iRelease">Indicates whether the correspondence is to be release or not</param>
        /// <param name="sErr">OutPut Error String</param>
        /// <returns>-1 (or) 1</returns>
        private int UpdateDocCorres(int iRelease, ref string sErr)
        {
            // Builds one update dataset for the gateway, then calls `UpdateDocument`, and releases
            // the document when `iRelease` is 1. The dataset holds the main document row, the
            // correspondence header row, one row per To/CC recipient (groups expanded into their
            // members), and custom-property rows. It returns 1 on success, or -1 with the
            // exception message in `sErr`.
            try
            {
                string sDateLocal = string.Empty;
                string sCcUsers = string.Empty;
                string sToUsers = string.Empty;
                Nucleus_GateWay.cDocument oDcTools = new Nucleus_GateWay.cDocument(ref oTools);
                DataSet odsInsert = new DataSet();
                // The schema call creates the empty gateway tables (`INPUT_MAIN`,
                // `INPUT_DOC_CORRESPONDENCE`, `CORRESPONDENCE_RECIPIENTS`,
                // `DOCUMENT_CUSTOM_PROPERTY`) that the rows below are added to.
                if (oDcTools.GetSchemaUpdateDocument(ref odsInsert, ref sErr) == -1) throw (new Exception(sErr));

                DataRow oDr = odsInsert.Tables[Shared.GatewaySchema.INPUT_MAIN].NewRow();
                // `SHORT_MESSAGE` stores a plain-text preview of the HTML body. The HTML stays as
                // it is when it is null or empty.
                string sShortMessage = htmlMessage.Html;
                //To extarct only text from html to save data in database
                if (htmlMessage.Html != null && htmlMessage.Html.Length > 0)
                {
                    // `HtmlAgilityPack` parses the body so that `InnerText` returns the visible
                    // text without tags, and Windows line breaks are then turned into spaces.
                    HtmlAgilityPack.HtmlDocument htmlSnippet = new HtmlAgilityPack.HtmlDocument();
                    htmlSnippet.LoadHtml(sShortMessage);
                    sShortMessage = htmlSnippet.DocumentNode.InnerText;
                    sShortMessage = sShortMessage.Replace("\r\n", " ");
                    // The preview is capped at 250 characters plus " ..", so it never exceeds 253.
                    // For example, 300 characters of text become the first 250 followed by " ..".
                    if (sShortMessage.Length > 250)
                    {
                        sShortMessage = sShortMessage.Substring(0, 250);
                        sShortMessage = sShortMessage + " ..";
                    }

                }

                oDr["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                oDr["IDOC_ID"] = DocumentID;
                oDr["DOC_NO"] = sDOCNUMBER;

                // The description column is only set when a description exists, so an empty one
                // does not overwrite the stored value with blank.
                if (sDOCDESCRIPTION != "")
                {
                    oDr["DOC_DESCRIPTION"] = sDOCDESCRIPTION;
                }

                oDr["ORDER_ID"] = iOrder_id;
                oDr["TEMPLATE_ID"] = iTEMPLATEID;
                // A genealogy key is sent only when one is selected (greater than zero). Otherwise
                // the column gets an empty string.
                if (iSelectedGenealogy > 0)
                    oDr["GENO_KEY"] = iSelectedGenealogy;
                else
                    oDr["GENO_KEY"] = string.Empty;
                odsInsert.Tables[Shared.GatewaySchema.INPUT_MAIN].Rows.Add(oDr);
                string sCcUsersTypes = string.Empty;
                string sToUsersTypes = string.Empty;
                string sHasAttachment = "";
                int iReplyRequired = 0;
                string sCreationDate = string.Empty;
                int iIgnoreNotification = 0;
                iIgnoreNotification = -1;//removed this option instead forced to ignore
                // The server date is used below as the mail receipt date when the user clicked
                // Send.
                oTools.GetDate(ref sDateLocal, ref sErr);

                oDr = null;
                // The correspondence header row reuses `oDr` and carries the sender, subject,
                // recipients text, dates, flags and mode for the same `DocumentID`.
                oDr = odsInsert.Tables[Shared.GatewaySchema.INPUT_DOC_CORRESPONDENCE].NewRow();
                oDr["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                oDr["IDOC_ID"] = DocumentID;
                oDr["MAIL_FROM"] = oTools.LoginName;
                oDr["SHORT_MESSAGE"] = sShortMessage;
                // When the To box still shows its placeholder prompt, the stored recipient list is
                // empty.
                if (txtTo.Text.Trim() == "Type User(s) for Action here.") oDr["MAIL_TO"] = string.Empty;
                else
                {
                    if (txtTo.Text.Length > 0 && txtTo.Text.Contains("("))
                    {
                        // The regex strips every parenthesised part, which drops display names.
                        // For example, "u1 (Name One);u2 (Name Two)" becomes "u1 ;u2 " before it
                        // is passed to `CompileSQL`.
                        sToUsers = System.Text.RegularExpressions.Regex.Replace(txtTo.Text.ToString(), @"\(([^)]*)\)", "");
                        oDr["MAIL_TO"] = oTools.CompileSQL(sToUsers);
                    }
                    else
                        oDr["MAIL_TO"] = oTools.CompileSQL(txtTo.Text);
                }

                if (txtcC.Text.Trim() == "Type User(s) for Information here.") oDr["MAIL_CC"] = string.Empty;
                else
                {
                    if (txtcC.Text.Length > 0 && txtcC.Text.Contains("("))
                    {
                        sCcUsers = System.Text.RegularExpressions.Regex.Replace(txtcC.Text.ToString(), @"\(([^)]*)\)", "");
                        oDr["MAIL_CC"] = oTools.CompileSQL(sCcUsers);
                    }
                    else
                        oDr["MAIL_CC"] = oTools.CompileSQL(txtcC.Text);
                }
                // The receipt date is only stamped when the save comes from the Send action.
                if (bClickedOnSend) oDr["MAIL_RECEIPT_DATE"] = sDateLocal;

                oDr["MAIL_SUBJECT"] = oTools.CompileSQL(txtSubject.Text);

                oDr["TO_BE_REPLIED_BY"] = string.Empty;
                oDr["EXPECTED_REPLY_DATE"] = string.Empty;
                oDr["CORR_RECEIPT_DATE"] = string.Empty;
                // Both the receipt date and the issue date come from `sISSUERECEDATE`. The receipt
                // date is written as "yyyy/MM/dd HH:mm:ss" and the issue date as "yyyy-MM-dd
                // HH:mm:ss", both under the en-US culture so the text does not depend on the
                // user's locale.
                if (sISSUERECEDATE != string.Empty) oDr["CORR_RECEIPT_DATE"] = Convert.ToDateTime(sISSUERECEDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                oDr["EXPECTED_REPLY_RECEIPT_DATE"] = string.Empty;
                if (sREVBACKDATE != string.Empty) oDr["EXPECTED_REPLY_RECEIPT_DATE"] = Convert.ToDateTime(sREVBACKDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US")) + " ";
                oDr["CORR_ISSUE_DATE"] = string.Empty;
                if (sISSUERECEDATE != string.Empty) oDr["CORR_ISSUE_DATE"] = Convert.ToDateTime(sISSUERECEDATE).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                oDr["REPLAY_EXPECTED_FROM"] = string.Empty;
                if (sREPLYEXPECTEDFROM != string.Empty) oDr["REPLAY_EXPECTED_FROM"] = sREPLYEXPECTEDFROM;

                // An update always writes the NEW mail direction, whatever the correspondence was
                // before.
                int iMailDirection = (int)Shared.NucleusEnumerators.DocCorrEnum.MailDirection.NEW;

                oDr["MAIL_DIRECTION"] = iMailDirection;
                oDr["REPLY_REQUIRED"] = iREPLYREQUIRED;

                // `HAS_ATTACHMENT` is YES when the attachment table has any row, whether stored
                // ('O') or pending ('A'). Otherwise it is an empty string.
                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                    oDr["HAS_ATTACHMENT"] = (int)Shared.NucleusEnumerators.DocCorrEnum.HasAttachment.YES;
                else
                    oDr["HAS_ATTACHMENT"] = string.Empty;
                oDr["REPLY_STATUS"] = DBNull.Value;
                oDr["GROUP_CAPTION"] = DBNull.Value;            
                // When no letter date was set, the current local time is used, in the same en-US
                // format as the other dates.
                if (sLETTERDATE != "") oDr["LETTER_DATE"] = Convert.ToDateTime(sLETTERDATE).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                else
                {
                    oDr["LETTER_DATE"] = Convert.ToDateTime(DateTime.Now).ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.CreateSpecificCulture("en-US"));
                }

                oDr["TRACK_MAIL"] = iTRACKMAIL;
                oDr["IS_CONFIDENTIAL"] = iCONFIDENTIALMAIL;

                oDr["CORR_SOURCE"] = (int)NucleusEnumerators.DocCorrEnum.MailSource.NUCLEUS;
                oDr["IS_READ"] = (int)iReadUnread;

                // Forward is tested after reply, so if both flags are set the mode ends up
                // FORWARD. With none set, `CORR_MODE` is left untouched.
                if (bReply || bReplyAll) oDr["CORR_MODE"] = (int)NucleusEnumerators.DocCorrEnum.CorrespondenceMode.REPLY;
                if (bForward) oDr["CORR_MODE"] = (int)NucleusEnumerators.DocCorrEnum.CorrespondenceMode.FORWARD;
                odsInsert.Tables[Shared.GatewaySchema.INPUT_DOC_CORRESPONDENCE].Rows.Add(oDr);


                // Recipient rows are built only when the To box holds real input and not the
                // placeholder prompt.
                if (txtTo.Text.Trim() != "Type User(s) for Action here.")
                {
                    // Entries are separated by ';'. Empty pieces from doubled or trailing
                    // separators are dropped, so "a;;b;" yields two entries.
                    string[] sToRecepients = oTools.CompileSQL(txtTo.Text).Trim().Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                    for (int count = 0; count < sToRecepients.Count(); count++)
                    {
                        // An entry containing '+' names a group, which is expanded into its
                        // members. Any other entry becomes a single recipient row.
                        if (!sToRecepients[count].Contains("+"))
                        {
                            DataRow insert_row = odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].NewRow();
                            insert_row["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                            insert_row["IDOC_ID"] = DocumentID;
                            insert_row["RECIPIENTS_TYPE"] = (int)Shared.NucleusEnumerators.DocCorrEnum.CorrespondenceReceipientType.USER;
                            // The recipient is the text before the first '('. For example, "u1
                            // (Name One)" gives "u1 ".
                            string[] sTo = oTools.CompileSQL(sToRecepients[count].ToString()).Trim().Split(new char[] { '(' }, StringSplitOptions.RemoveEmptyEntries);
                            insert_row["RECIPIENTS"] = sTo[0].ToString();
                            insert_row["READ_STATUS"] = (int)NucleusEnumerators.DocCorrEnum.RecipientReadStatus.UNREAD;
                            insert_row["GROUP_TYPE"] = (int)Shared.NucleusEnumerators.GroupType.To;
                            // An address containing '@' is recorded as a single e-mail recipient.
                            // Any other name is recorded with the register-group mode.
                            if (sToRecepients[count].Contains("@"))
                                insert_row["RECIPIENTS_MODE"] = (int)NucleusEnumerators.DocCorrEnum.RecipientMode.SINGLE_EMAIL;
                            else
                                insert_row["RECIPIENTS_MODE"] = (int)NucleusEnumerators.DocCorrEnum.RecipientMode.NUCLEUS_REGISTER_GROUP;

                            odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].Rows.Add(insert_row);
                        }
                        else
                        {
                            // Every '+' is removed to get the group name, for example "+Team"
                            // gives "Team". That name is then looked up in `oDsCorrRecepients`.
                            string group_name = sToRecepients[count].ToString().Replace("+", "");
                            DataSet ToGroupdetails = oDsCorrRecepients;
                            if (oDsCorrRecepients != null && oDsCorrRecepients.Tables.Count > 0 && oDsCorrRecepients.Tables[0].Rows.Count > 0)
                            {
                                // Each member row stored under that group name becomes a To
                                // recipient, with the group's id and type copied over. A name with
                                // no stored members adds no rows.
                                DataRow[] odRow = oDsCorrRecepients.Tables[0].Select("GROUP_NAME='" + group_name + "'");
                                if (odRow != null && odRow.Length > 0)
                                {
                                    for (int index = 0; index < odRow.Length; index++)
                                    {
                                        DataRow insert_row = odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].NewRow();
                                        insert_row["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                                        insert_row["IDOC_ID"] = DocumentID;
                                        insert_row["RECIPIENTS_TYPE"] = (int)Shared.NucleusEnumerators.DocCorrEnum.CorrespondenceReceipientType.USER;
                                        insert_row["RECIPIENTS"] = odRow[index]["RECIPIENTS"].ToString();
                                        insert_row["READ_STATUS"] = (int)NucleusEnumerators.DocCorrEnum.RecipientReadStatus.UNREAD;
                                        insert_row["GROUP_ID"] = Convert.ToInt32(odRow[index]["GROUP_ID"]);
                                        insert_row["GROUP_TYPE"] = Convert.ToInt32(odRow[index]["GROUP_TYPE"]);
                                        insert_row["RECIPIENTS_MODE"] = (int)NucleusEnumerators.DocCorrEnum.RecipientMode.NUCLEUS_REGISTER_GROUP;

                                        odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].Rows.Add(insert_row);
                                    }
                                }
                            }

                        }
                    }
                }

                // The CC box is handled like the To box, with the information placeholder and the
                // CC recipient type.
                if (txtcC.Text.Trim() != "Type User(s) for Information here.")
                {
                    string[] sCcRecepients = oTools.CompileSQL(txtcC.Text).Trim().Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                    for (int count = 0; count < sCcRecepients.Count(); count++)
                    {                    
                        #region For user

                        if (!sCcRecepients[count].Contains("+"))
                        {
                            DataRow insert_row = odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].NewRow();
                            insert_row["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                            insert_row["IDOC_ID"] = DocumentID;
                            // The recipient type is CC here, while `GROUP_TYPE` is set as in the
                            // To branch.
                            insert_row["RECIPIENTS_TYPE"] = (int)Shared.NucleusEnumerators.DocCorrEnum.CorrespondenceReceipientType.CC;
                            string[] sTo = oTools.CompileSQL(sCcRecepients[count].ToString()).Trim().Split(new char[] { '(' }, StringSplitOptions.RemoveEmptyEntries);
                            insert_row["RECIPIENTS"] = sTo[0].ToString();
                            insert_row["READ_STATUS"] = (int)NucleusEnumerators.DocCorrEnum.RecipientReadStatus.UNREAD;
                            insert_row["GROUP_TYPE"] = (int)Shared.NucleusEnumerators.GroupType.To;


                            if (sCcRecepients[count].Contains("@"))
                                insert_row["RECIPIENTS_MODE"] = (int)NucleusEnumerators.DocCorrEnum.RecipientMode.SINGLE_EMAIL;
                            else
                                insert_row["RECIPIENTS_MODE"] = (int)NucleusEnumerators.DocCorrEnum.RecipientMode.NUCLEUS_REGISTER_GROUP;

                            odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].Rows.Add(insert_row);
                        }
                        #endregion
                        #region For Group
                        else
                        {
                            // Group entries in CC are expanded from `oDsCorrRecepients` in the
                            // same way as To groups, but each member is typed CC.
                            string group_name = sCcRecepients[count].ToString().Replace("+", "");
                            if (oDsCorrRecepients != null && oDsCorrRecepients.Tables.Count > 0 && oDsCorrRecepients.Tables[0].Rows.Count > 0)
                            {
                                DataRow[] odRow = oDsCorrRecepients.Tables[0].Select("GROUP_NAME='" + group_name + "'");
                                if (odRow != null && odRow.Length > 0)
                                {
                                    for (int index = 0; index < odRow.Length; index++)
                                    {
                                        DataRow insert_row = odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].NewRow();
                                        insert_row["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                                        insert_row["IDOC_ID"] = DocumentID;
                                        insert_row["RECIPIENTS_TYPE"] = (int)Shared.NucleusEnumerators.DocCorrEnum.CorrespondenceReceipientType.CC;
                                        insert_row["RECIPIENTS"] = odRow[index]["RECIPIENTS"].ToString();
                                        insert_row["READ_STATUS"] = (int)NucleusEnumerators.DocCorrEnum.RecipientReadStatus.UNREAD;
                                        insert_row["GROUP_ID"] = Convert.ToInt32(odRow[index]["GROUP_ID"]);
                                        insert_row["GROUP_TYPE"] = Convert.ToInt32(odRow[index]["GROUP_TYPE"]);
                                        insert_row["RECIPIENTS_MODE"] = (int)NucleusEnumerators.DocCorrEnum.RecipientMode.NUCLEUS_REGISTER_GROUP;

                                        odsInsert.Tables[Shared.GatewaySchema.CORRESPONDENCE_RECIPIENTS].Rows.Add(insert_row);
                                    }
                                }
                            }
                        }

                        #endregion

                    }
                }

                #region Inserting Custom Properties
                // Adds a `LOV_IDs` column to the custom-property table when it is missing, so the
                // default-value copy below can store list ids for each field.
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    if (!oDsCustom.Tables[0].Columns.Contains("LOV_IDs"))
                    {
                        oDsCustom.Tables[0].Columns.Add("LOV_IDs", typeof(string));
                    }
                }
                //Updating default value instead Character value...
                DataRow[] oDrCorrespondenceProperty = oDsCorrespondenceProperties.Tables[0].Select("IS_CUSTOM=1");
                // For every property flagged `IS_CUSTOM`, the default from the correspondence
                // property definition is copied into the matching custom row by `FIELD_NAME`,
                // replacing whatever value that row held.
                if (oDrCorrespondenceProperty.Length > 0)
                {
                    DataRow[] oDrValues = null;
                    if (oDrCorrespondenceProperty != null && oDrCorrespondenceProperty.Length > 0)
                    {
                        for (int count = 0; count < oDrCorrespondenceProperty.Length; count++)
                        {
                            // `FIELD_NAME` is passed through `CompileSQL` before it goes into the
                            // `Select` filter. Only the first matching row is updated.
                            oDrValues = oDsCustom.Tables[0].Select("FIELD_NAME='" + oTools.CompileSQL(oDrCorrespondenceProperty[count]["FIELD_NAME"].ToString()) + "'");
                            if (oDrValues != null && oDrValues.Length > 0)
                            {
                                // Data type "3" is treated as a date. A non-empty default is
                                // reformatted to "yyyy/MM/dd HH:mm " under en-US. If it does not
                                // parse, the error is logged and the raw text is kept.
                                if (oDrValues[0]["DATA_TYPE"].ToString() == "3")
                                {
                                    try
                                    {
                                        if (oDrCorrespondenceProperty[count]["DEFAULT_VALUE"].ToString().Length > 0)
                                            oDrValues[0]["CHAR_VALUE"] = Convert.ToDateTime(oDrCorrespondenceProperty[count]["DEFAULT_VALUE"].ToString()).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US"));

                                    }
                                    catch (Exception sysex)
                                    {
                                        // Logging is wrapped in its own try so that a logging
                                        // failure cannot stop the raw default from being stored on
                                        // the next line.
                                        try { oTools.ErrorLog(sysex.ToString(), sysex.Message, "MappDocumentPropertiestoNuclues", this.Name, "Document"); }
                                        catch { }
                                        oDrValues[0]["CHAR_VALUE"] = oDrCorrespondenceProperty[count]["DEFAULT_VALUE"].ToString();
                                    }
                                }
                                else
                                {
                                    // Non-date defaults copy both the display text and the
                                    // internal list ids, which the multi-value branch later pairs
                                    // up by position.
                                    oDrValues[0]["CHAR_VALUE"] = oDrCorrespondenceProperty[count]["DEFAULT_VALUE"].ToString();
                                    oDrValues[0]["LOV_IDs"] = oDrCorrespondenceProperty[count]["DEFAULT_VALUE_INTERNAL"].ToString();
                                }
                            }
                        }

                        oDsCustom.AcceptChanges();
                    }
                }
                // Each custom row becomes one or more `DOCUMENT_CUSTOM_PROPERTY` rows, depending
                // on whether it is a multi-value list (`LOV_TYPE` "1") or a single value.
                if (oDsCustom != null && oDsCustom.Tables.Count > 0 && oDsCustom.Tables[0].Rows.Count > 0)
                {
                    for (int count = 0; count < oDsCustom.Tables[0].Rows.Count; count++)
                    {
                        string[] sValueArray = null; string[] ListInternalValues = null;
                        {
                            // For multi-value lists, the comma-separated display values and
                            // internal ids are split so that one property row can be written per
                            // value.
                            if (oDsCustom.Tables[0].Rows[count]["LOV_TYPE"].ToString().Equals("1"))
                            {
                                // For example, `CHAR_VALUE` "Red, Blue" with `LOV_IDS` "4,7" gives
                                // two rows: "Red" with id "4", and "Blue" with id "7". `TrimStart`
                                // removes the space after the comma.
                                sValueArray = oDsCustom.Tables[0].Rows[count]["CHAR_VALUE"].ToString().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                                ListInternalValues = oDsCustom.Tables[0].Rows[count]["LOV_IDS"].ToString().Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                                if (sValueArray.Length > 0)
                                {
                                    for (int valueindex = 0; valueindex < sValueArray.Length; valueindex++)
                                    {
                                        oDr = odsInsert.Tables[Shared.GatewaySchema.DOCUMENT_CUSTOM_PROPERTY].NewRow();

                                        oDr["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                                        oDr["OBJECT_ID"] = DocumentID;
                                        oDr["OBJECT_TYPE"] = (int)NucleusEnumerators.Document.ObjectType.DOCUMENT;
                                        oDr["CHAR_FIELD"] = oDsCustom.Tables[0].Rows[count]["FIELD_NAME"].ToString();
                                        if (oDsCustom.Tables[0].Rows[count]["DATA_TYPE"].ToString().Trim() == "3" && sValueArray[valueindex].Length > 0)
                                            oDr["CHAR_VALUE"] = Convert.ToDateTime(sValueArray[valueindex]).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US"));
                                        else
                                            oDr["CHAR_VALUE"] = sValueArray[valueindex].TrimStart();

                                        // The id at the same index as the value is used, so the id
                                        // list is expected to be at least as long as the value
                                        // list.
                                        if (ListInternalValues != null && ListInternalValues.Length > 0)
                                        {
                                            oDr["LOV_ID"] = ListInternalValues[valueindex].TrimStart();
                                        }

                                        odsInsert.Tables[Shared.GatewaySchema.DOCUMENT_CUSTOM_PROPERTY].Rows.Add(oDr);

                                    }
                                }
                                else
                                {
                                    //case : values are null but attribute should insert
                                    oDr = odsInsert.Tables[Shared.GatewaySchema.DOCUMENT_CUSTOM_PROPERTY].NewRow();

                                    // A list with no values still gets one row with an empty
                                    // `CHAR_VALUE`, so the field itself is recorded on the
                                    // document.
                                    oDr["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                                    oDr["OBJECT_ID"] = DocumentID;
                                    oDr["OBJECT_TYPE"] = (int)NucleusEnumerators.Document.ObjectType.DOCUMENT;
                                    oDr["CHAR_FIELD"] = oDsCustom.Tables[0].Rows[count]["FIELD_NAME"].ToString();
                                    oDr["CHAR_VALUE"] = string.Empty;
                                    odsInsert.Tables[Shared.GatewaySchema.DOCUMENT_CUSTOM_PROPERTY].Rows.Add(oDr);
                                }
                            }
                            else
                            {
                                // Single-value fields are keyed by the row's `OBJ_TYPE_ID` under
                                // the `DOCUMENT_PROPERTIES_VALUES` object type, not by
                                // `DocumentID`.
                                oDr = odsInsert.Tables[Shared.GatewaySchema.DOCUMENT_CUSTOM_PROPERTY].NewRow();

                                oDr["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                                oDr["OBJECT_ID"] = oDsCustom.Tables[0].Rows[count]["OBJ_TYPE_ID"].ToString();
                                oDr["OBJECT_TYPE"] = (int)NucleusEnumerators.Document.ObjectType.DOCUMENT_PROPERTIES_VALUES;
                                oDr["CHAR_FIELD"] = oDsCustom.Tables[0].Rows[count]["FIELD_NAME"].ToString();
                                // Dates (data type "3") that are not multi-value lists and are not
                                // blank are reformatted to "yyyy/MM/dd HH:mm " under en-US before
                                // sending.
                                if (oDsCustom.Tables[0].Rows[count]["DATA_TYPE"].ToString().Trim() == "3" && !oDsCustom.Tables[0].Rows[count]["LOV_TYPE"].ToString().Trim().Equals("1") && oDsCustom.Tables[0].Rows[count]["CHAR_VALUE"].ToString().Trim().Length > 0)
                                    oDr["CHAR_VALUE"] = Convert.ToDateTime(oDsCustom.Tables[0].Rows[count]["CHAR_VALUE"].ToString()).ToString("yyyy/MM/dd HH:mm ", CultureInfo.CreateSpecificCulture("en-US"));
                                else
                                {
                                    // A blank value leaves `CHAR_VALUE` unset on the new row,
                                    // while the row itself is still added.
                                    if (oDsCustom.Tables[0].Rows[count]["CHAR_VALUE"].ToString().Trim().Length > 0)
                                    {
                                        oDr["CHAR_VALUE"] = oDsCustom.Tables[0].Rows[count]["CHAR_VALUE"].ToString();
                                    }
                                }
                                odsInsert.Tables[Shared.GatewaySchema.DOCUMENT_CUSTOM_PROPERTY].Rows.Add(oDr);


                            }
                        }
                    }
                    // Commits every row built above before the dataset is handed to the gateway
                    // update.
                    odsInsert.AcceptChanges();
                }
                #endregion

                // One gateway call applies the header, recipient and property rows together. A
                // result of -1 becomes an exception whose message is returned through `sErr`.
                if (oDcTools.UpdateDocument(ref odsInsert, ref sErr, false) == -1) throw (new Exception(sErr));

                // Release is a separate gateway operation and runs only after the update above
                // succeeded.
                if (iRelease == 1)
                {
                    #region Require For Release Documents
                    odsInsert = null;
                    odsInsert = new DataSet();
                    oDr = null;
                    // A fresh dataset with the RELEASE_DOC schema is needed because the release
                    // call expects a different table layout from the update.
                    if ((int)oDcTools.GetSchema_Document(NucleusEnumerators.Document.Operations.RELEASE_DOC, ref odsInsert, ref sErr) == -1) throw (new Exception(sErr));
                    oDr = odsInsert.Tables[Shared.GatewaySchema.INPUT_MAIN].NewRow();
                    oDr["PROCESS_ID"] = (int)Shared.NucleusEnumerators.BusinessLogics.UPDATE_OBJECT;
                    oDr["IDOC_ID"] = DocumentID;
                    odsInsert.Tables[Shared.GatewaySchema.INPUT_MAIN].Rows.Add(oDr);
                    // The release request carries just the document id in a single `INPUT_MAIN`
                    // row.
                    if (oDcTools.ReleaseDocs(ref odsInsert, ref sErr) == -1) throw (new Exception(sErr));
                    #endregion
                }

                return 1;
            }
            catch (Exception ex)
            {
                // Errors are not shown here. The caller gets -1 and the message in `sErr`.
                sErr = ex.Message;
                return -1;
            }
        }
        #endregion

        /// <summary>
        /// Methos to Load Signature Templates
        /// </summary>
        private void LoadSignTemplates()
        {
            // The signature dialog is modal, so the template is only read after the user closes
            // it.
            frmSignatures oSignature = new frmSignatures(ref oTools);
            oSignature.ShowDialog();
            // The buffer starts as a single zero byte. If `GetSignatureTemplate` leaves it that
            // way, or returns an empty buffer, no signature is added.
            byte[] PresentHtmlBuffer = new byte[1];
            GetSignatureTemplate(ref PresentHtmlBuffer);
            string htmlMessageCaption = htmlMessage.Html;                   
            // A buffer whose first byte is 0 counts as no signature. For example, the untouched
            // one-byte buffer {0} adds nothing.
            if (PresentHtmlBuffer.Length != 0 && PresentHtmlBuffer[0] != 0)
            {
                // The signature bytes are decoded as UTF-8 and appended after the existing HTML
                // body, not inserted at the cursor.
                htmlMessageCaption += System.Text.Encoding.UTF8.GetString(PresentHtmlBuffer);                
            }           
            htmlMessage.Html = htmlMessageCaption;
        }

        /// <summary>
        /// Method to Insert CC and To Recepients
        /// </summary>
        /// <param name="iCorrId">Correspondence Id</param>
        /// <param name="oDsUsers">DataSet of the User Correspondence Details</param>
        private void InsertReceipients(int iCorrId, DataSet oDsUsers)
        {
            // One INSERT statement per user row is collected so that all of them go to
            // `ExecuteSQL` as a single batch.
            List<string> lstQuery = new List<string>();
            try
            {
                if (oDsUsers != null && oDsUsers.Tables.Count > 0 && oDsUsers.Tables[0].Rows.Count > 0)
                {
                    for (int count = 0; count < oDsUsers.Tables[0].Rows.Count; count++)
                    {
                        // The `CC` column must hold an integer, which becomes `RECIPIENTS_TYPE`.
                        // The login name goes through `CompileSQL` and is written as an N''
                        // Unicode literal.
                        lstQuery.Add("INSERT INTO CORRESPONDENCE_RECIPIENTS (CORR_ID,RECIPIENTS_TYPE,RECIPIENTS) VALUES(" + iCorrId + "," + Convert.ToInt32(oDsUsers.Tables[0].Rows[count]["CC"].ToString()) + ",N'" + oTools.CompileSQL(oDsUsers.Tables[0].Rows[count]["LOGIN_NAME"].ToString()) + "')");
                    }
                    string[] sSQL = new string[lstQuery.Count];
                    string[] sDesc = new string[lstQuery.Count];
                    if (sSQL.Length > 0)
                    {
                        lstQuery.CopyTo(sSQL);
                        // Any result other than 1 is turned into an exception using the form's
                        // `sErr`, and its message is shown in the error box below.
                        if (oTools.ExecuteSQL(oTools.Native, sSQL, ref sDesc, ref sErr) != 1)
                            throw (new Exception(sErr));
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures, including a `CC` value that is not numeric, are only reported to the
                // user. Nothing is returned to the caller.
                MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
       
        /// <summary>
        /// Method to Wrench a document
        /// </summary>
        private void WrenchDocument()
                {
            // Lets the user pick reference documents to wrench onto this correspondence and adds
            // each one to the attachment table as a pending 'A' row, so the next `ReplaceFile`
            // links it.
            DataSet oDsReferenceDocuments = new DataSet();
            try
            {
                Document.DocumentTools WrenchTools = new Document.DocumentTools(ref oTools);
                DataSet odsIn = new DataSet();
                // The input table describes the current document (id, revision 0 and number) for
                // `AddReferenceForCorres`.
                odsIn.Tables.Add();
                odsIn.Tables[0].Columns.Add("IDOC_ID", typeof(Int32));
                odsIn.Tables[0].Columns.Add("REVISION_NO", typeof(Int32));
                odsIn.Tables[0].Columns.Add("DOC_NO", typeof(string));
                DataRow oDr = odsIn.Tables[0].NewRow();
                oDr["IDOC_ID"] = DocumentID;
                oDr["REVISION_NO"] = 0;
                oDr["DOC_NO"] = sDOCNUMBER;
                odsIn.Tables[0].Rows.Add(oDr);
                bool bNotAddedDocNos = false;
                // With the Wrench add type, `AddReferenceForCorres` fills `oDsReferenceDocuments`
                // with the documents chosen to reference. An empty result adds no attachment rows.
                iRet = WrenchTools.AddReferenceForCorres(odsIn,(Document.DocumentTools.ReferenceAddType.Wrench) , ref oDsReferenceDocuments, ref bNotAddedDocNos, ref sErr);
                if (oDsReferenceDocuments != null && oDsReferenceDocuments.Tables.Count > 0 && oDsReferenceDocuments.Tables[0].Rows.Count > 0)
                {
                    CreateAttachmentDataset();
                    if (oDsAttachments != null && oDsAttachments.Tables.Count > 0)
                    {
                        for (int count = 0; count < oDsReferenceDocuments.Tables[0].Rows.Count; count++)
                        {
                            // `iWrenchDocumentId` is a form field overwritten on each pass, so
                            // after the loop it holds the id of the last referenced document.
                            int.TryParse(oDsReferenceDocuments.Tables[0].Rows[count][Shared.DocumentConstantsEnum.IDOC_ID.ToString()].ToString(), out iWrenchDocumentId);
                            oDr = oDsAttachments.Tables[0].NewRow();
                            oDr["FILE_NAME"] = oDsReferenceDocuments.Tables[0].Rows[count][Shared.DocumentConstantsEnum.DOC_NO.ToString()].ToString();
                            // Status 'A' marks the row as pending, which is what `ReplaceFile`
                            // selects when it links wrench documents.
                            oDr["ROW_STATUS"] = Shared.NucleusEnumerators.DataStatusType.A.ToString();
                            oDr["ASSO_ID"] = Convert.ToInt32(oDsReferenceDocuments.Tables[0].Rows[count]["FILE_ID"].ToString());
                            oDr["IDOC_ID"] = iWrenchDocumentId;
                            oDr["VERSION_NO"] = int.Parse(oDsReferenceDocuments.Tables[0].Rows[count][Shared.DocumentConstantsEnum.VERSION_NO.ToString()].ToString());
                            // `REVISION_NO` takes the reference's `INT_REV_NO`. Together with
                            // `VERSION_NO` and `IDOC_ID`, it is what `ReplaceFile` passes to
                            // `LinkDocument`.
                            oDr["REVISION_NO"] =  int.Parse(oDsReferenceDocuments.Tables[0].Rows[count]["INT_REV_NO"].ToString());
                            oDr["ATTACH_TYPE"] = "WRENCH";
                            oDr["FILE_TYPE"] = oDsReferenceDocuments.Tables[0].Rows[count]["FILE_TYPE"].ToString();
                            oDsAttachments.Tables[0].Rows.Add(oDr);

                            string sType = "WRENCH";
                            // The list shows the referenced document's number under the "WRENCH"
                            // type.
                            AttachToList(sType, oDsReferenceDocuments.Tables[0].Rows[count]["DOC_NO"].ToString());
                        }
                    }
                }

                if (oDsAttachments != null && oDsAttachments.Tables.Count > 0 && oDsAttachments.Tables[0].Rows.Count > 0)
                {
                    // The attachment pane is shown whenever the table has any rows, including rows
                    // that existed before this call.
                    splitContainer2.Panel1Collapsed = false;
                }
                // Remembers in the user cache, under `CORR_ATTACH_TYPE`, the value 1 after a
                // wrench attach.
                SaveUserCacheSettings("CORR_ATTACH_TYPE", 1);
            }
            catch (Exception ex) { 
            }
            finally { }
            }

        #endregion
    }
}
