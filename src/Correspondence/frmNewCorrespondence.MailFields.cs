/*
 * Holds the string names for the mail tables and their columns that the correspondence form works
 * with. There is one table of message details and one of attachments, and each table has a MailID
 * column. Nesting them as private static classes keeps the names in one place inside the form.
 */
using System.Windows.Forms;

namespace Correspondence
{
    public partial class frmNewCorrespondence : System.Windows.Forms.Form
    {
        /// <summary>
        /// Column names of the attachments table. MailID ties each attachment row to its mail.
        /// </summary>
        private static class Fields_Attachments
        {
            internal const string MailID = "MailID";
            internal const string FileName = "FileName";
            internal const string AttachmentFilePath = "AttachmentFilePath";
            internal const string SelectAttachment = "SelectAttachment";
        }

        /// <summary>
        /// Column names of the mail details table, covering sender, recipients, subject, body,
        /// size, received time and file path.
        /// </summary>
        private static class Fields_MailDetails
        {
            internal const string MailID = "MailID";
            internal const string ReceivedTime = "ReceivedTime";
            internal const string SenderEmailAddress = "SenderEmailAddress";
            internal const string SenderName = "SenderName";
            internal const string Size = "Size";
            internal const string Subject = "Subject";
            internal const string MailFilePath = "MailFilePath";
            internal const string SelectMail = "SelectMail";
            internal const string CC = "CC";
            internal const string Body = "Body";
            internal const string To = "To";
        }

        /// <summary>
        /// Names of the two tables whose columns are listed above.
        /// </summary>
        private static class MailTables
        {
            internal const string MailDetails = "MailDetails";
            internal const string Attachments = "Attachments";
        }
    }
}
