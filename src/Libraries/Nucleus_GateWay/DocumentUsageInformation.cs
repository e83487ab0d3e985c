/*
 * Holds the result codes of the usage query; 1 means success.
 */
namespace Nucleus_GateWay
{
    /// <summary>Results of cDocument.GetUsageInformation.</summary>
    public class DocumentUsageInformation
    {
        public enum ReturnValues { OK = 1 }
    }
}
