namespace WBizLogics
{
    public class CEnum
    {
        /// <summary>How a document picked among several is opened.</summary>
        public enum MultipleDocumentAccessMode { View }
    }
}
