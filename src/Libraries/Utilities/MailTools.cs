#region |Using directives|

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net.Mail;
using Nucleus_GateWay;
using Shared;

#endregion

namespace Utilities
{
    /// <summary>
    /// The recipient lists of mails and correspondence, and mails to external addresses. A list holds entries parted by
    /// ";": a login (written "login(User Name)" or alone), "+GROUP" (a user group, USER_GROUP_MSTR.GROUP_DESC) or an
    /// e-mail address; the lists' placeholder texts (captions M_8509, M_8510) count as empty.
    /// </summary>
    public class MailTools
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public MailTools(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Recipients|

        /// <summary>
        /// The recipients of the lists sTo, sCc and sBcc in oDs.Tables[0]: LOGIN_NAME, USER_NAME, CC (0 To, 1 Cc, 2 Bcc),
        /// NO_OF_COPIES, EXT_MAIL_ID (1: an e-mail address, in LOGIN_NAME and USER_NAME; 0: a user), USER_SL_NO; each
        /// once per list. bExpandGroups: a +GROUP stands for its members (else it is left out); bIncludeDisabled: disabled
        /// users count; bCheckMailIds: addresses must be well formed. -1 with sErr naming the entries that are none of
        /// these (message M_1613), 1 otherwise.
        /// </summary>
        public int ValidateLoginAndMailId(ref DataSet oDs, string sTo, string sCc, string sBcc, bool bExpandGroups, bool bIncludeDisabled, bool bCheckMailIds, ref string sErr)
        {
            List<string> lstInvalid = new List<string>();
            oDs = new DataSet();
            DataTable oRecipients = NewRecipientTable(oDs);
            DataSet oUsers = null;
            if (oTools.Query(sUsers, new object[0], ref oUsers, ref sErr) != 1)
                return -1;
            string[] sLists = { sTo, sCc, sBcc };
            for (int iCC = 0; iCC < sLists.Length; iCC++)
                AddRecipients(oRecipients, oUsers, sLists[iCC], iCC, bExpandGroups, bIncludeDisabled, bCheckMailIds, lstInvalid);
            if (lstInvalid.Count == 0)
                return 1;
            sErr = WMsg.MsgManager.GetMessage("M_1613") + string.Join("; ", lstInvalid);
            return -1;
        }

        /// <summary>
        /// The users of list sList (one of a mail's lists, sListName "To" or "CC"; each gets CC iCC) in oDs.Tables[0] as
        /// ValidateLoginAndMailId gives them; a +GROUP is expanded when bExpandGroups, else left out. sMailIds: the list as
        /// the box shows it, each entry ("login(User Name)", "+GROUP", address) followed by ";". -1 with sErr naming the
        /// entries that are not valid (M_1614 for To, M_1608 for Cc).
        /// </summary>
        public int ValidateLoginAndMailIdInList(string sList, ref DataSet oDs, ref string sMailIds, int iCC, string sListName, bool bExpandGroups, ref string sErr)
        {
            List<string> lstInvalid = new List<string>(), lstEntries = new List<string>();
            oDs = new DataSet();
            DataTable oRecipients = NewRecipientTable(oDs);
            DataSet oUsers = null;
            if (oTools.Query(sUsers, new object[0], ref oUsers, ref sErr) != 1)
                return -1;
            AddRecipients(oRecipients, oUsers, sList, iCC, bExpandGroups, false, true, lstInvalid, lstEntries);
            if (lstInvalid.Count > 0)
            {
                sErr = WMsg.MsgManager.GetMessage(sListName == "To" ? "M_1614" : "M_1608") + string.Join("; ", lstInvalid);
                return -1;
            }
            sMailIds = string.Concat(lstEntries.Select(o => o + ";"));
            DataRow[] oMailIds = oRecipients.Select("EXT_MAIL_ID = 1");
            foreach (DataRow oRow in oMailIds)
                oRecipients.Rows.Remove(oRow);
            oRecipients.AcceptChanges();
            return 1;
        }

        static DataTable NewRecipientTable(DataSet oDs)
        {
            DataTable oRecipients = oDs.Tables.Add();
            oRecipients.Columns.Add("LOGIN_NAME", typeof(string));
            oRecipients.Columns.Add("USER_NAME", typeof(string));
            foreach (string sColumn in new[] { "CC", "NO_OF_COPIES", "EXT_MAIL_ID", "USER_SL_NO" })
                oRecipients.Columns.Add(sColumn, typeof(int));
            return oRecipients;
        }

        /// <summary>What the lists are checked against: the users with their groups, and the groups.</summary>
        const string sUsers = "SELECT U.LOGIN_NAME, U.USER_NAME, U.USERDISABLED, G.GROUP_DESC FROM USER_MSTR U " +
                              "LEFT JOIN USERS_IN_GROUP UIG ON UIG.LOGIN_NAME = U.LOGIN_NAME LEFT JOIN USER_GROUP_MSTR G ON G.GROUP_CODE = UIG.GROUP_CODE; " +
                              "SELECT GROUP_DESC FROM USER_GROUP_MSTR";

        /// <summary>The entries of list sList as rows of oRecipients (CC iCC), checked against oDs (sUsers); the invalid ones
        /// go to lstInvalid, the valid ones as the lists show them to lstEntries.</summary>
        static void AddRecipients(DataTable oRecipients, DataSet oDs, string sList, int iCC, bool bExpandGroups, bool bIncludeDisabled, bool bCheckMailIds, List<string> lstInvalid,
                                  List<string> lstEntries = null)
        {
            string[] sPlaceholders = { WMsg.MsgManager.GetCaptions("M_8509"), WMsg.MsgManager.GetCaptions("M_8510") };
            foreach (string sItem in (sList ?? string.Empty).Split(';'))
            {
                string sEntry = sItem.Trim();
                if (sEntry.Length == 0 || sPlaceholders.Contains(sEntry))
                    continue;
                int iInvalid = lstInvalid.Count;
                if (sEntry.StartsWith("+"))
                {
                    string sGroup = sEntry.Substring(1).Trim();
                    if (!oDs.Tables[1].Rows.Cast<DataRow>().Any(o => string.Equals(o[0].ToString(), sGroup, StringComparison.OrdinalIgnoreCase)))
                        lstInvalid.Add(sEntry);
                    else if (bExpandGroups)
                        foreach (DataRow oUser in oDs.Tables[0].Rows.Cast<DataRow>().Where(o => string.Equals(o["GROUP_DESC"].ToString(), sGroup, StringComparison.OrdinalIgnoreCase)))
                            if (bIncludeDisabled || Convert.ToInt32(oUser["USERDISABLED"]) == 0)
                                AddRecipient(oRecipients, oUser["LOGIN_NAME"].ToString(), oUser["USER_NAME"].ToString(), iCC, 0);
                }
                else if (sEntry.Contains("@"))
                {
                    if (bCheckMailIds && !IsMailId(sEntry))
                        lstInvalid.Add(sEntry);
                    else
                        AddRecipient(oRecipients, sEntry, sEntry, iCC, 1);
                }
                else
                {
                    string sLogin = sEntry.Split('(')[0].Trim();
                    DataRow oUser = oDs.Tables[0].Rows.Cast<DataRow>().FirstOrDefault(o => string.Equals(o["LOGIN_NAME"].ToString(), sLogin, StringComparison.OrdinalIgnoreCase)
                                                                                        && (bIncludeDisabled || Convert.ToInt32(o["USERDISABLED"]) == 0));
                    if (oUser == null)
                        lstInvalid.Add(sLogin);
                    else
                    {
                        AddRecipient(oRecipients, oUser["LOGIN_NAME"].ToString(), oUser["USER_NAME"].ToString(), iCC, 0);
                        sEntry = oUser["LOGIN_NAME"] + "(" + oUser["USER_NAME"] + ")";
                    }
                }
                if (lstEntries != null && lstInvalid.Count == iInvalid)
                    lstEntries.Add(sEntry);
            }
        }

        static void AddRecipient(DataTable oRecipients, string sLogin, string sName, int iCC, int iMailId)
        {
            if (oRecipients.Rows.Cast<DataRow>().Any(o => (int)o["CC"] == iCC && string.Equals(o["LOGIN_NAME"].ToString(), sLogin, StringComparison.OrdinalIgnoreCase)))
                return;
            oRecipients.Rows.Add(sLogin, sName, iCC, 1, iMailId, oRecipients.Rows.Count + 1);
        }

        static bool IsMailId(string sEntry)
        {
            try
            {
                return new MailAddress(sEntry).Address == sEntry;
            }
            catch (FormatException)
            {
                return false;
            }
        }

        #endregion

        #region |Mails|

        /// <summary>
        /// Mails sSubject with the HTML body sHtml from the signed-in user (sLoginName) to the e-mail addresses among the
        /// recipients oDsTo (rows of ValidateLoginAndMailId with EXT_MAIL_ID 1) of the lists eLists names (To, Cc), with the
        /// files of oDsAttachments (IDOC_ID: the FILE_ID of each, as the compose form fills it; ORIGINAL_F_NAME): queued and
        /// sent through cMail. The users among the recipients have the correspondence in their inbox already. iObjectId,
        /// sObjectType: what the mail is about (a number of Nucleus_Objects); iPriority. 1, or -1 with the error text.
        /// </summary>
        public int SendMail(string sLoginName, DataSet oDsTo, string sSubject, string sHtml, DataSet oDsAttachments, int iObjectId, string sObjectType,
                            int iPriority, Enumerators.Mail.ExternalMailList eLists, ref string sErr)
        {
            DataRow[] oMailIds = oDsTo.Tables[0].Select("EXT_MAIL_ID = 1").Where(o => (int)o["CC"] == 0 ? (eLists & Enumerators.Mail.ExternalMailList.To) != 0
                                                                                                        : (eLists & Enumerators.Mail.ExternalMailList.Cc) != 0).ToArray();
            if (oMailIds.Length == 0)
                return 1;
            cMail oMail = new cMail(ref oTools);
            DataSet oDs = null;
            string[] sErrors = null;
            int iObjectType;
            oMail.GetSchema(NucleusEnumerators.Mail.Operations.SEND_EMAIL_MAIN, ref oDs, ref sErrors);
            oDs.Tables["INPUT_MAIN"].Rows.Add(1, sSubject, sHtml, iObjectId, int.TryParse(sObjectType, out iObjectType) ? (object)iObjectType : DBNull.Value, iPriority, DBNull.Value);
            foreach (DataRow oTo in oMailIds)
                oDs.Tables["INPUT_MAIL_RECIPIENTS_EXTERNAL"].Rows.Add(1, oTo["LOGIN_NAME"], oTo["CC"]);
            if (oDsAttachments != null && oDsAttachments.Tables.Count > 0)
                foreach (DataRow oFile in oDsAttachments.Tables[0].Rows)
                    if (oTools.ConvertToInt(oFile["IDOC_ID"].ToString()) > 0)
                        oDs.Tables["INPUT_MAIL_ATTACHMENTS"].Rows.Add(1, oFile["IDOC_ID"], oFile["ORIGINAL_F_NAME"]);
            if (oMail.MailOperations(NucleusEnumerators.Mail.Operations.SEND_EMAIL_MAIN, ref oDs, ref sErrors) == NucleusEnumerators.ReturnCode_Nucleus.Success)
            {
                DataSet oSend = null;
                oMail.GetSchema(NucleusEnumerators.Mail.Operations.SEND_MAIL, ref oSend, ref sErrors);
                oSend.Tables["INPUT_MAIN"].Rows.Add(1, oDs.Tables["INPUT_MAIN"].Rows[0]["MAIL_ID"], 1, 0);
                if (oMail.MailOperations(NucleusEnumerators.Mail.Operations.SEND_MAIL, ref oSend, ref sErrors) == NucleusEnumerators.ReturnCode_Nucleus.Success)
                    return 1;
            }
            sErr = string.Join(Environment.NewLine, sErrors);
            return -1;
        }

        /// <summary>
        /// The notification mail of correspondence iDocId from mail template iTemplateId (MAIL_TEMPLATE_MSTR): sSubject and
        /// sMessage with each {FIELD} replaced by the correspondence's value, {ATTACHMENTS} by the names of the files of
        /// oDsAttachments (ORIGINAL_F_NAME). iReserved: -1 in every call. 1, or -1 with the error text.
        /// </summary>
        public int GenerateMessageandSubjectforWrenchCorresMail(DataSet oDsAttachments, int iReserved, int iDocId, int iTemplateId, ref string sMessage, ref string sSubject, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT SUBJECT, MESSAGE FROM MAIL_TEMPLATE_MSTR WHERE TEMPLATE_ID = @p0", new object[] { iTemplateId }, ref oDs, ref sErr) != 1)
                return -1;
            if (oDs.Tables[0].Rows.Count == 0)
            {
                sErr = "Mail template " + iTemplateId + " does not exist.";
                return -1;
            }
            string sFiles = oDsAttachments == null || oDsAttachments.Tables.Count == 0 ? string.Empty
                            : string.Join(", ", oDsAttachments.Tables[0].Rows.Cast<DataRow>().Select(o => o["ORIGINAL_F_NAME"].ToString()));
            string[] sTexts = { oDs.Tables[0].Rows[0]["SUBJECT"].ToString().Replace("{ATTACHMENTS}", sFiles),
                                oDs.Tables[0].Rows[0]["MESSAGE"].ToString().Replace("{ATTACHMENTS}", sFiles) };
            int iFileId = 0;
            if (new Document.DocumentTools(ref oTools).FillDocumentFields(iDocId, sTexts, ref iFileId, ref sErr) != 1)
                return -1;
            sSubject = sTexts[0];
            sMessage = sTexts[1];
            return 1;
        }

        #endregion
    }
}
