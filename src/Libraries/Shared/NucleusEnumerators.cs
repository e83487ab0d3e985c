namespace Shared
{
    /// <summary>
    /// The enumerations of the suite's Nucleus gateway. A class holding nested types, so that
    /// NucleusEnumerators.X is reached through "using Shared;" and its classes by "using static".
    /// </summary>
    public class NucleusEnumerators
    {
        /// <summary>Result of a gateway call; Success is 1 like the GetData status.</summary>
        public enum ReturnCode_Nucleus
        {
            Success = 1,
            SUCCESS = 1,
            PROCESS_IN_PROGRESS = 2,
            Failure = -1,
            Failed = -1,
            FAILED = -1,
            Error = -1
        }

        public enum Nucleus_Objects
        {
            Document = 1,
            GENEALOGY = 2,
            User_Access_Group_Role_Custom_Properties = 10,
            Correspondence = 19
        }

        public enum SecurityAccess { AllowNone = 0 }

        /// <summary>ROW_STATUS of a data row: A added, O original.</summary>
        public enum DataStatusType { A, O }

        public enum BusinessLogics { UPDATE_OBJECT = 2 }

        /// <summary>How a file belongs to a document: attached (DOC_INFO_ASSO.ASSOCIATION_TYPE), or a stored document it refers
        /// to (13, as the compose form marks its references).</summary>
        public enum DocAssociation { Attachment = 1, Wrench = 13 }

        public enum GroupType { To = 1 }

        public enum LinkedType { IDOC = 1 }

        public class DocCorrEnum
        {
            public enum CorrespondenceReceipientType { USER = 0, CC = 1 }
            public enum HasAttachment { YES = 1 }
            public enum MailDirection { NEW = 1 }
            public enum CorrespondenceMode { REPLY = 2, FORWARD = 3 }
            public enum MailSource { NUCLEUS = 1 }
            public enum RecipientMode { SINGLE_EMAIL = 1, NUCLEUS_REGISTER_GROUP = 2 }
            public enum RecipientReadStatus { UNREAD = 0 }
        }

        public class Document
        {
            /// <summary>AGEING_DAYS_PRIORITY settings 1, 2, 3 as the property grid shows them (High, Medium, Low).</summary>
            public sealed class AgeingDaysPriority
            {
                public static readonly Enumerators.eAgeingDaysPriority P = Enumerators.eAgeingDaysPriority.P1, Q = Enumerators.eAgeingDaysPriority.P2,
                                                                       R = Enumerators.eAgeingDaysPriority.P3;
            }
            public enum DocumentProperties { All, Relationship_Structure, NotForm_DocumentReferences, CorrRecepients, ID, ASSO_ATTACHMENT, DOC_REFERENCES }
            public enum ObjectType { DOCUMENT = 0, DOCUMENT_PROPERTIES_VALUES = 10 }
            public enum Operations { AddDocument, COPY_DOCUMENT, COPYOUT, CopyNative, Copy, Delete, RELEASE_DOC, RemoveAll }
            public enum ReturnValues { OK = 1 }
            public enum DocumentType { DigitalSignature = 1 }
            public enum Objects { CORRESPONDENCE = 19 }
            public enum ObjectSubType { WRENCH_CORRESPONDENCE = 1 }
        }

        public class Mail
        {
            public enum Operations { SEND_EMAIL_MAIN, SEND_MAIL }
        }

        public class Project
        {
            public enum ProjectProperties { ExtResources }
        }

        public class Correspondence
        {
            public enum CorrespondenceMode { New, ReplyMail }
        }

        public class Group
        {
        }
    }
}
