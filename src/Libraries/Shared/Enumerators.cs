namespace Shared
{
    /// <summary>The enumerations of the correspondence module's own forms (reached through "using Shared;").</summary>
    public class Enumerators
    {
        /// <summary>Reply priority of a correspondence, by its text in the property grid (the AGEING_DAYS_PRIORITY value that
        /// the compose form reads back as setting 1 High, 2 Medium, 3 Low): the settings P0..P3 (0 = none, Normal) and the
        /// names the grid offers.</summary>
        public sealed class eAgeingDaysPriority
        {
            readonly string sText;

            eAgeingDaysPriority(string sText)
            {
                this.sText = sText;
            }

            public static readonly eAgeingDaysPriority P0 = new eAgeingDaysPriority("Normal"), P1 = new eAgeingDaysPriority("High"),
                                                       P2 = new eAgeingDaysPriority("Medium"), P3 = new eAgeingDaysPriority("Low"),
                                                       Normal = P0, Medium = P2, High = P1;

            public override string ToString()
            {
                return sText;
            }
        }

        /// <summary>What a dropped or chosen attachment is.</summary>
        public enum AddFileType { File, Folder }

        public class Mail
        {
            /// <summary>Which external addresses of a mail's list it goes to: To, Cc, or both (3, as the compose form passes).</summary>
            [System.Flags]
            public enum ExternalMailList { To = 1, Cc = 2 }
        }
    }

    /// <summary>Column names of a document row.</summary>
    public enum DocumentConstantsEnum { IDOC_ID, DOC_NO, VERSION_NO }

    /// <summary>Results and module numbers of the gateway's schema datasets.</summary>
    public class Enums
    {
        /// <summary>Same values as the GetData status.</summary>
        public enum ReturnType { Success = 1, Failure = -1 }

        public enum GALAXY_MODULES { Nucleus = 1 }
    }

    /// <summary>ASSOCIATION_TYPE of a document association: an attachment added by a user
    /// (the value that NucleusEnumerators.DocAssociation.Attachment reads back).</summary>
    public enum eAssociationType { AttachedBy = 1 }

    /// <summary>CACHE_TYPE of a user cache entry.</summary>
    public enum CacheTypes { UserSettings = 1 }

    /// <summary>CACHE_ITEM_TYPE of a user cache entry.</summary>
    public enum CatCodes { cCorresCopyReplyGenealogyID = 1 }
}
