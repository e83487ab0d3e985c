namespace Shared
{
    /// <summary>Names of the tables of the gateway's schema datasets.</summary>
    public static class GatewaySchema
    {
        public const string INPUT_MAIN = "INPUT_MAIN";
        public const string INPUT_DOC_CORRESPONDENCE = "INPUT_DOC_CORRESPONDENCE";
        public const string CORRESPONDENCE_RECIPIENTS = "CORRESPONDENCE_RECIPIENTS";
        public const string DOCUMENT_CUSTOM_PROPERTY = "DOCUMENT_CUSTOM_PROPERTY";
    }
}
