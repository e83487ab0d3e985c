namespace Shared
{
    /// <summary>The enumerations of the correspondence module's own forms (reached through "using Shared;").</summary>
    public class Enumerators
    {
        /// <summary>Reply priority of a correspondence: the P0..P3 settings (0-3) and the names the
        /// property grid offers.</summary>
        public enum eAgeingDaysPriority { P0, P1, P2, P3, Normal, Medium, High }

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
