/*
 * Queues and sends the gateway's mails. GetSchema gives callers the empty input tables.
 * MailOperations, or MailOperationsAsync on a copy in the background, routes SEND_MAIL to Send
 * once per MAIL_ID and every other operation to Queue, gathering each error into one list that
 * becomes sMessages. Queue writes each mail with its recipients and attachments as one batch
 * through Tools.Execute, stamping internal recipients as delivered at once and leaving external
 * ones with no SENT_ON. Send later reads only those unsent external recipients, mails them with
 * the stored files attached, and records the outcome on MAIL_QUEUE as STATUS 1 or 2.
 */
#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Threading.Tasks;
using Shared;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>
    /// The gateway's mails: SEND_EMAIL_MAIN queues a mail (MAIL_QUEUE): its internal recipients find it in their inbox at
    /// once (unread; a mail about a correspondence, OBJECT_TYPE 19, also makes them recipients of the correspondence), its
    /// external ones get it by e-mail when SEND_MAIL sends it with System.Net.Mail to the SMTP server of SYS_CONFIG, or
    /// into the folder Tools.MailPickupDirectory when that is set. Errors come back in the string array.
    /// </summary>
    public class cMail
    {
        #region |Class level variables|

        /// <summary>
        /// The caller's Tools, used for every query, counter, login name, error log and the mail
        /// pickup folder below.
        /// </summary>
        Tools oTools;

        #endregion

        #region |Constructor|

        public cMail(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Operations|

        /// <summary>
        /// The empty input of eOperation. SEND_EMAIL_MAIN: INPUT_MAIN (PROCESS_ID, SUBJECT, MESSAGE (HTML), OBJECT_ID,
        /// OBJECT_TYPE, PRIORITY, OPERATION_ID), a row per mail, and its recipients and files by PROCESS_ID:
        /// INPUT_MAIL_RECIPIENTS_INTERNAL (LOGIN_NAME, MAIL_MODE 0 To, 1 Cc), INPUT_MAIL_RECIPIENTS_EXTERNAL
        /// (EXTERNAL_MAIL_ID, MAIL_MODE), INPUT_MAIL_ATTACHMENTS (FILE_ID of the file store, FILE_NAME). SEND_MAIL:
        /// INPUT_MAIN (PROCESS_ID, MAIL_ID, EXT_MAIL_TYPE, SEND_RECEIVE), a row per queued mail to send.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetSchema(NucleusEnumerators.Mail.Operations eOperation, ref DataSet oDs, ref string[] sMessages)
        {
            // A fresh DataSet replaces whatever oDs held, and sMessages is left as passed in.
            oDs = new DataSet();
            // Only SEND_MAIL gets the one-table layout; every other operation value gets the four
            // queueing tables, matching the routing in MailOperations.
            if (eOperation == NucleusEnumerators.Mail.Operations.SEND_MAIL)
                AddTable(oDs, "INPUT_MAIN", "PROCESS_ID", "MAIL_ID", "EXT_MAIL_TYPE", "SEND_RECEIVE");
            else
            {
                AddTable(oDs, "INPUT_MAIN", "PROCESS_ID", "SUBJECT", "MESSAGE", "OBJECT_ID", "OBJECT_TYPE", "PRIORITY", "OPERATION_ID");
                AddTable(oDs, "INPUT_MAIL_RECIPIENTS_INTERNAL", "PROCESS_ID", "LOGIN_NAME", "MAIL_MODE");
                AddTable(oDs, "INPUT_MAIL_RECIPIENTS_EXTERNAL", "PROCESS_ID", "EXTERNAL_MAIL_ID", "MAIL_MODE");
                AddTable(oDs, "INPUT_MAIL_ATTACHMENTS", "PROCESS_ID", "FILE_ID", "FILE_NAME");
            }
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        /// <summary>A table of sColumns: numbers, but for the text columns.</summary>
        static void AddTable(DataSet oDs, string sName, params string[] sColumns)
        {
            DataTable oTable = oDs.Tables.Add(sName);
            // Only the columns in the text array become string and every other one becomes int, so
            // PROCESS_ID and MAIL_MODE are int and Rows compares PROCESS_ID as boxed ints.
            foreach (string sColumn in sColumns)
                oTable.Columns.Add(sColumn, new[] { "SUBJECT", "MESSAGE", "LOGIN_NAME", "EXTERNAL_MAIL_ID", "FILE_NAME" }.Contains(sColumn) ? typeof(string) : typeof(int));
        }

        /// <summary>
        /// SEND_EMAIL_MAIN: queues the mails of oDs (schema of GetSchema), each in one transaction, and gives INPUT_MAIN
        /// the MAIL_ID of each. SEND_MAIL: sends the queued mails INPUT_MAIN.MAIL_ID to their external recipients (the
        /// queue keeps when, or why not). Failure with the errors in sMessages.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus MailOperations(NucleusEnumerators.Mail.Operations eOperation, ref DataSet oDs, ref string[] sMessages)
        {
            // Errors from every mail collect here, so one failing mail does not stop the others
            // unless an exception escapes Queue or Send.
            List<string> lstErrors = new List<string>();
            try
            {
                if (eOperation == NucleusEnumerators.Mail.Operations.SEND_MAIL)
                    foreach (DataRow oRow in oDs.Tables["INPUT_MAIN"].Rows)
                        Send(Convert.ToInt32(oRow["MAIL_ID"]), lstErrors);
                else
                    Queue(oDs, lstErrors);
            }
            catch (Exception ex)
            {
                // An exception that escapes ends the remaining loop, but it is still returned as a
                // message.
                lstErrors.Add(ex.Message);
            }
            // sMessages is always replaced, with an empty array on success; a single error makes
            // the whole call Failure even if other mails went through.
            sMessages = lstErrors.ToArray();
            return lstErrors.Count == 0 ? NucleusEnumerators.ReturnCode_Nucleus.Success : NucleusEnumerators.ReturnCode_Nucleus.Failure;
        }

        /// <summary>MailOperations in the background: returns at once; errors are kept in the queue and the error log.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus MailOperationsAsync(NucleusEnumerators.Mail.Operations eOperation, ref DataSet oDs, ref string[] sMessages)
        {
            // The copy lets the caller reuse oDs once this returns. The MAIL_IDs that Queue writes
            // go into the copy, so the caller never sees them.
            DataSet oInput = oDs.Copy();
            Task.Run(() =>
            {
                string[] sErrors = null;
                // A Failure result always carries at least one error, so sErrors[0] exists; the
                // empty catch keeps a failing error log from escaping the background task.
                if (MailOperations(eOperation, ref oInput, ref sErrors) != NucleusEnumerators.ReturnCode_Nucleus.Success)
                    try { oTools.ErrorLog(string.Join(Environment.NewLine, sErrors), sErrors[0], "MailOperationsAsync", "cMail", "Nucleus_GateWay"); }
                    catch { }
            });
            // Success here only means the work was started.
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }

        #endregion

        #region |Queue and send|

        void Queue(DataSet oDs, List<string> lstErrors)
        {
            DataTable oMain = oDs.Tables["INPUT_MAIN"];
            // MAIL_ID is added as text because the input schema has no such column; it receives
            // the new id of each mail that was stored.
            if (!oMain.Columns.Contains("MAIL_ID"))
                oMain.Columns.Add("MAIL_ID", typeof(string));
            foreach (DataRow oMail in oMain.Rows)
            {
                string sErr = string.Empty;
                int iMailId = 0;
                // Without an id the mail is skipped and its row keeps a null MAIL_ID.
                if (oTools.GetNextID("NEXT_MAIL_ID", "SYS_COUNTERS", ref iMailId, ref sErr) != 1)
                {
                    lstErrors.Add(sErr);
                    continue;
                }
                List<string> lstSql = new List<string> { "INSERT INTO MAIL_QUEUE (MAIL_ID, MAIL_FROM, SUBJECT, MESSAGE, OBJECT_ID, OBJECT_TYPE, PRIORITY, OPERATION_ID, CREATED_ON) " +
                                                         "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, LOCALTIMESTAMP)" };
                List<object[]> lstValues = new List<object[]> { new[] { iMailId, oTools.LoginName, oMail["SUBJECT"], oMail["MESSAGE"], oMail["OBJECT_ID"], oMail["OBJECT_TYPE"], oMail["PRIORITY"], oMail["OPERATION_ID"] } };
                foreach (DataRow oTo in Rows(oDs, "INPUT_MAIL_RECIPIENTS_INTERNAL", oMail))
                {
                    // Internal recipients get SENT_ON at once, which marks them delivered and
                    // keeps them out of Send, which reads only rows with a null SENT_ON and an
                    // external address. A null MAIL_MODE counts as 0 (To).
                    lstSql.Add("INSERT INTO MAIL_QUEUE_RECIPIENTS (MAIL_ID, LOGIN_NAME, MAIL_MODE, SENT_ON) VALUES (@p0, @p1, @p2, LOCALTIMESTAMP)");
                    lstValues.Add(new[] { iMailId, oTo["LOGIN_NAME"], oTo["MAIL_MODE"] == DBNull.Value ? 0 : oTo["MAIL_MODE"] });
                    // Equals matches only when the cell holds a boxed int equal to the enum value,
                    // which is what the int OBJECT_TYPE column of GetSchema gives.
                    if (oMail["OBJECT_TYPE"].Equals((int)NucleusEnumerators.Nucleus_Objects.Correspondence))
                    {
                        // Adds the recipient, unread, to every correspondence whose IDOC_ID is the
                        // mail's OBJECT_ID. NOT EXISTS skips a correspondence that already lists
                        // this login, so queuing a second mail to it adds no duplicate.
                        lstSql.Add("INSERT INTO CORRESPONDENCE_RECIPIENTS (CORR_ID, RECIPIENTS_TYPE, RECIPIENTS, READ_STATUS, RECIPIENTS_MODE) " +
                                   "SELECT DC.CORR_ID, @p2, @p1, 0, @p3 FROM DOC_CORRESPONDENCE DC WHERE DC.IDOC_ID = @p0 AND NOT EXISTS " +
                                   "(SELECT 1 FROM CORRESPONDENCE_RECIPIENTS CR WHERE CR.CORR_ID = DC.CORR_ID AND CR.RECIPIENTS = @p1)");
                        // Order matters: @p0 is OBJECT_ID, @p1 is LOGIN_NAME, @p2 is the mail mode
                        // stored as RECIPIENTS_TYPE, and @p3 is the register-group recipient mode.
                        lstValues.Add(new[] { oMail["OBJECT_ID"], oTo["LOGIN_NAME"], oTo["MAIL_MODE"] == DBNull.Value ? 0 : oTo["MAIL_MODE"],
                                              (int)NucleusEnumerators.DocCorrEnum.RecipientMode.NUCLEUS_REGISTER_GROUP });
                    }
                }
                foreach (DataRow oTo in Rows(oDs, "INPUT_MAIL_RECIPIENTS_EXTERNAL", oMail))
                {
                    // External recipients are stored without SENT_ON, which is what puts them on
                    // Send's list.
                    lstSql.Add("INSERT INTO MAIL_QUEUE_RECIPIENTS (MAIL_ID, EXTERNAL_MAIL_ID, MAIL_MODE) VALUES (@p0, @p1, @p2)");
                    lstValues.Add(new[] { iMailId, oTo["EXTERNAL_MAIL_ID"], oTo["MAIL_MODE"] == DBNull.Value ? 0 : oTo["MAIL_MODE"] });
                }
                foreach (DataRow oFile in Rows(oDs, "INPUT_MAIL_ATTACHMENTS", oMail))
                {
                    lstSql.Add("INSERT INTO MAIL_QUEUE_ATTACHMENTS (MAIL_ID, FILE_ID, FILE_NAME) VALUES (@p0, @p1, @p2)");
                    lstValues.Add(new[] { iMailId, oFile["FILE_ID"], oFile["FILE_NAME"] });
                }
                // On failure only the error is kept and the row gets no MAIL_ID, so callers can
                // tell stored mails from failed ones.
                if (oTools.Execute(lstSql.ToArray(), lstValues.ToArray(), ref sErr) != 1)
                    lstErrors.Add(sErr);
                else
                    oMail["MAIL_ID"] = iMailId.ToString();
            }
            // Commits the MAIL_ID edits so the DataSet carries no pending row changes.
            oMain.AcceptChanges();
        }

        /// <summary>The rows of table sTable that belong to mail oMail (its PROCESS_ID).</summary>
        static IEnumerable<DataRow> Rows(DataSet oDs, string sTable, DataRow oMail)
        {
            // Static object.Equals compares the boxed values, so a PROCESS_ID of 3 matches 3, and
            // a null PROCESS_ID matches other nulls. A missing table gives no rows.
            return oDs.Tables.Contains(sTable) ? oDs.Tables[sTable].Rows.Cast<DataRow>().Where(o => Equals(o["PROCESS_ID"], oMail["PROCESS_ID"])) : new DataRow[0];
        }

        /// <summary>
        /// Runs one query with three result sets: the header (the mail joined to its sender's user
        /// and the SMTP settings), the external recipients not yet sent, and the attachments. A
        /// mail with no such recipients sends nothing but is still marked sent.
        /// </summary>
        void Send(int iMailId, List<string> lstErrors)
        {
            string sErr = string.Empty;
            DataSet oMail = null;
            if (oTools.Query("SELECT MQ.SUBJECT, MQ.MESSAGE, U.USER_NAME, SC.SMTP_SERVER_NAME, SC.SMTP_PORT, SC.SMTP_SENDER_ID, SC.EMAIL_PASSWORD, SC.IS_SMTP_AUTH_ENABLED " +
                             "FROM MAIL_QUEUE MQ LEFT JOIN USER_MSTR U ON U.LOGIN_NAME = MQ.MAIL_FROM CROSS JOIN SYS_CONFIG SC WHERE MQ.MAIL_ID = @p0; " +
                             "SELECT EXTERNAL_MAIL_ID, MAIL_MODE FROM MAIL_QUEUE_RECIPIENTS WHERE MAIL_ID = @p0 AND EXTERNAL_MAIL_ID IS NOT NULL AND SENT_ON IS NULL; " +
                             "SELECT FILE_ID, FILE_NAME FROM MAIL_QUEUE_ATTACHMENTS WHERE MAIL_ID = @p0",
                             new object[] { iMailId }, ref oMail, ref sErr) != 1 || oMail.Tables[0].Rows.Count == 0)
            {
                // A failing query reports its own error; a query that works but finds no header
                // row gets a generated message instead.
                lstErrors.Add(sErr.Length > 0 ? sErr : "Mail " + iMailId + " is not in the queue.");
                return;
            }
            DataRow oHeader = oMail.Tables[0].Rows[0];
            // A new folder per call, named with the mail id and a new GUID, keeps two sends of the
            // same mail from sharing attachment files.
            string sFolder = Path.Combine(Path.GetTempPath(), "Mail_" + iMailId + "_" + Guid.NewGuid().ToString("N"));
            try
            {
                if (oMail.Tables[1].Rows.Count > 0)
                    using (MailMessage oMessage = new MailMessage())
                    using (SmtpClient oSmtp = new SmtpClient())
                    {
                        // The address is the configured sender. The queued sender's USER_NAME is
                        // only the display name, and it is blank when the left join finds no user.
                        oMessage.From = new MailAddress(oHeader["SMTP_SENDER_ID"].ToString(), oHeader["USER_NAME"].ToString());
                        // MAIL_MODE 1 goes to Cc and every other value to To; for example, modes
                        // 0, 1 and 2 put the first and third addresses in To.
                        foreach (DataRow oTo in oMail.Tables[1].Rows)
                            (Convert.ToInt32(oTo["MAIL_MODE"]) == 1 ? oMessage.CC : oMessage.To).Add(oTo["EXTERNAL_MAIL_ID"].ToString());
                        oMessage.Subject = oHeader["SUBJECT"].ToString();
                        oMessage.Body = oHeader["MESSAGE"].ToString();
                        oMessage.IsBodyHtml = true;
                        Directory.CreateDirectory(sFolder);
                        FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
                        foreach (DataRow oFile in oMail.Tables[2].Rows)
                        {
                            // The stored FILE_NAME, stripped of characters a file name cannot
                            // hold, becomes the attachment's file name.
                            string sPath = Path.Combine(sFolder, oTools.RemoveIllegalCharacters_In_FileNames(oFile["FILE_NAME"].ToString()));
                            // A file that cannot be fetched aborts the whole mail, and the catch
                            // then marks the mail as failed.
                            if (oFileManager.Copy(Convert.ToInt32(oFile["FILE_ID"]), sPath, ref sErr) != 1)
                                throw new ApplicationException(sErr);
                            oMessage.Attachments.Add(new Attachment(sPath));
                        }
                        // With a pickup folder set, the message is written there as a file and
                        // none of the SMTP settings are read.
                        if (!string.IsNullOrEmpty(oTools.MailPickupDirectory))
                        {
                            Directory.CreateDirectory(oTools.MailPickupDirectory);
                            oSmtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory;
                            oSmtp.PickupDirectoryLocation = Path.GetFullPath(oTools.MailPickupDirectory);
                        }
                        else
                        {
                            oSmtp.Host = oHeader["SMTP_SERVER_NAME"].ToString();
                            // A null port falls back to 25.
                            oSmtp.Port = oHeader["SMTP_PORT"] == DBNull.Value ? 25 : Convert.ToInt32(oHeader["SMTP_PORT"]);
                            // Only the text "1" enables authentication. In that case the stored
                            // password is decrypted, and SSL is switched on along with the
                            // credentials.
                            if (oHeader["IS_SMTP_AUTH_ENABLED"].ToString() == "1")
                            {
                                string sPassword = string.Empty;
                                if (Cryptography.Decrypt_String(oHeader["EMAIL_PASSWORD"].ToString(), ref sPassword, ref sErr) != 1)
                                    throw new ApplicationException(sErr);
                                oSmtp.EnableSsl = true;
                                oSmtp.Credentials = new NetworkCredential(oHeader["SMTP_SENDER_ID"].ToString(), sPassword);
                            }
                        }
                        // Leaving the using blocks right after sending disposes the attachments,
                        // which releases the copied files before finally deletes their folder.
                        oSmtp.Send(oMessage);
                    }
                // Marks only recipients that are still unsent, and sets STATUS 1 with the error
                // cleared, so a mail that failed before and now succeeds no longer shows its old
                // message.
                oTools.Execute(new[] { "UPDATE MAIL_QUEUE_RECIPIENTS SET SENT_ON = LOCALTIMESTAMP WHERE MAIL_ID = @p0 AND SENT_ON IS NULL",
                                       "UPDATE MAIL_QUEUE SET STATUS = 1, SENT_ON = LOCALTIMESTAMP, ERROR_MESSAGE = NULL WHERE MAIL_ID = @p0" },
                               new[] { new object[] { iMailId }, new object[] { iMailId } }, ref sErr);
            }
            catch (Exception ex)
            {
                // A failure at any step, from fetching a file to the SMTP send, is returned and
                // also stored on the queue as STATUS 2 with its text. The recipients keep a null
                // SENT_ON, so a later SEND_MAIL for this id tries them again.
                lstErrors.Add(ex.Message);
                DataSet oDs = null;
                oTools.Query("UPDATE MAIL_QUEUE SET STATUS = 2, ERROR_MESSAGE = @p1 WHERE MAIL_ID = @p0", new object[] { iMailId, ex.Message }, ref oDs, ref sErr);
            }
            finally
            {
                // This runs on every path, but the folder exists only when a mail with external
                // recipients reached CreateDirectory.
                if (Directory.Exists(sFolder))
                    Directory.Delete(sFolder, true);
            }
        }

        #endregion
    }
}
