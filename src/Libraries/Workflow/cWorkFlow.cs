using Shared;

namespace Workflow
{
    /// <summary>The workflow of a document (the send job makes one and calls nothing on it).</summary>
    public class cWorkFlow
    {
        Tools oTools;

        public cWorkFlow(ref Tools roTools)
        {
            oTools = roTools;
        }
    }
}
